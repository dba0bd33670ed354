' Computes one worker's payroll concepts for a period. Each function reads the captured inputs of
' one entry in the concept collection (Capturado, Cap1 to Cap3), sets its Total, and splits Total
' into Exento and Gravado. Several functions also add into shared accumulator entries such as
' PGR1, EXEN, EX17 and EX19, or set EX21 and DVAC. Order matters: the proportional vacation
' premium reads the 20 and 20A totals, and 20 and 20A read DVAC.Total. p_21 picks between a
' captured amount and two computed variants, and exempt limits come from the global gPARAMS02
' values SalarioMinimoDf or UMA_Diario.
Imports MinetraCore.v5._2._5._2
Imports Procnasa.v5._2._5._2
Imports MinetraLogic.v5._2._5._2
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Espirit_INVERT
Imports System.Windows.Forms

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO


#Region "P_13_GRATIFICACIONES_"
    ''' <summary>
    ''' When the concept is captured, Total takes the first nonzero of Cap1, Cap2 and Cap3. If all
    ''' three are zero, Total keeps whatever value it already had. When it is not captured, Total is
    ''' forced to 0. Example: Cap1 = 0 and Cap2 = 500 give Total 500 and Gravado 500.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 13 "GRATIFICACION DE VACACIONES"
                If .Item("13").Capturado = True Then
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1
                    ElseIf .Item("13").Cap2 <> 0 Then
                        .Item("13").Total = .Item("13").Cap2
                    ElseIf .Item("13").Cap3 <> 0 Then
                        .Item("13").Total = .Item("13").Cap3
                    End If
                Else
                    .Item("13").Total = 0
                End If
                ' Uses += rather than assignment, so PGR1 gathers the totals of every concept that
                ' adds to it in this class.
                .Item("PGR1").Total += .Item("13").Total
                ' A zero exempt part makes the whole Total taxable.
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With
        Catch ex As Exception
            ' The exception is shown and not rethrown. The caller carries on with whatever entries
            ' were updated before the failure.
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_13A_GRATIFICACION_ESPECIAL_"
    ''' <summary>
    ''' Picks the first nonzero capture in the same way as concept 13, but without checking
    ''' Capturado. If all captures are zero, the previous Total is kept and added to PGR1 again.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 13A "GRATIFICACION ESPECIAL"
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
#End Region
#Region "p_14_RETROACTIVO_"
    ''' <summary>
    ''' Cap1 is the taxable part and Cap2 the exempt part, and Cap3 is ignored. Example: Cap1 = 1000
    ''' and Cap2 = 300 give Total 1300, PGR1 +1000, EXEN +300, Gravado 1000 and Exento 300.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 14 "RETROACTIVO"
                Dim C14_1YCap1 As Double
                Dim C14_1YCap2 As Double
                Dim C14_1YCap3 As Double

                If .Item("14").Cap1 <> 0 Then
                    C14_1YCap1 = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    C14_1YCap2 = .Item("14").Cap2
                End If
                ' Total is assigned from the captures and does not depend on any earlier Total,
                ' unlike concepts 13A and 16.
                .Item("14").Total = C14_1YCap1 + C14_1YCap2
                .Item("PGR1").Total += C14_1YCap1
                .Item("EXEN").Total += C14_1YCap2
                .Item("14").Exento = C14_1YCap2
                .Item("14").Gravado = C14_1YCap1
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_15_TURNOS_DOBLES_"
    ''' <summary>
    ''' Pays the captured days at twice the daily salary. Example: Cap1 = 2 and SueldoDiario = 400
    ''' give 2 × 800 = 1600. A captured entry with Cap1 = 0 takes Cap2 as a direct amount.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 15 "TRABAJO EN DIA DE DESCANSO"
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = .Item("15").Cap2
                    End If
                Else
                    ' An uncaptured entry still uses the Cap1 day formula, so Cap1 = 0 gives Total
                    ' 0.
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
#End Region
#Region "P_16_COMPENSACIONES_"
    ''' <summary>
    ''' Same first-nonzero selection as 13A. If Cap1 to Cap3 are all zero, the earlier Total is kept
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 16 "COMPENSACIONES DIRECTIVO OP."
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_17B_FESTIVOTRABAJADOCAPTURADO_"
    ''' <summary>
    ''' The exempt part is half of Total, capped at 5 daily bases when Cap1 &lt; 2 and at 10 bases
    ''' otherwise. Example: base 100 and Cap1 = Total = 1500 use the 10-base cap of 1000. Half of
    ''' Total is 750, which is below the cap, so Exento is 750 and Gravado is 750.
    ''' </summary>
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 17B "FESTIVO TRABAJADO CAPTURADO"
                Dim SalarioMinimo As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' An uncaptured entry keeps its existing Total, so the exempt split below applies
                ' to that value.
                If .Item("17B").Capturado = True Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                ' Clearing both parts first means a zero Total leaves Exento and Gravado at 0
                ' instead of old values.
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0

                If .Item("17B").Total <> 0 Then
                    If .Item("17B").Cap1 < 2 Then
                        If .Item("17B").Total / 2 > (SalarioMinimo * 5) Then
                            .Item("17B").Exento = SalarioMinimo * 5
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    Else
                        If .Item("17B").Total / 2 > (SalarioMinimo * 10) Then
                            .Item("17B").Exento = SalarioMinimo * 10
                        Else
                            .Item("17B").Exento = .Item("17B").Total / 2
                        End If
                    End If
                    ' EX17 accumulates the exempt part.
                    .Item("EX17").Total += .Item("17B").Exento
                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Runs only when Cap1 or Cap2 is nonzero or the entry is captured. Or evaluates all three
    ''' tests. Total is days × SueldoDiario × PrimaDominical, and the exempt part is capped at one
    ''' daily base per day. Example: 2 days, salary 500, PrimaDominical 0.25 and base 100 give Total
    ''' 250 and a cap of 200, so Exento and EX19 are 200 and Gravado is 50.
    ''' </summary>
    Public Overridable Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado = True Then
                        'ANDA BUSCANDO QUE TRABAJADORES NO DEBEN SER PAGADOS
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            Dim SalarioMinimoPD As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > (SalarioMinimoPD * .Item("19").Cap2) Then
                                ' EX19 is assigned here, not added to, so it holds only this
                                ' calculation.
                                .Item("EX19").Total = (SalarioMinimoPD * .Item("19").Cap2)
                                .Item("19").Exento = SalarioMinimoPD * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ' Only the Cap1 path applies the worker-type, department, job and rest-day
                        ' exclusions, in that order.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            'VALIDA ELIJE LOS TIPOS DE TRABAJADOR A LOS QUE NO SE LES DA PRIMA DOMINICAL EN EL PARAMETRO 1
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & (mTRABAJADOR.TipoTrabajador.Trim & ",")) <> 0 Then
                                ' An excluded worker only loses Capturado. Total, Exento, Gravado
                                ' and EX19 keep their previous values because the jump skips every
                                ' assignment.
                                .Item("19").Capturado = False
                                GoTo SIGUIENTE
                            End If
                            'VALIDA ELIJE EL DEPARTAMENTO A LOS QUE NO SE LES DA PRIMA DOMINICAL EN EL PARAMETRO 1
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & (mTRABAJADOR.ClaveDepartamento.Trim & ",")) <> 0 Then
                                .Item("19").Capturado = False
                                GoTo SIGUIENTE
                            End If
                            'VALIDA ELIJE EL PUESTO A LOS QUE NO SE LES DA PRIMA DOMINICAL EN EL PARAMETRO 1
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & (mTRABAJADOR.ClavePuesto.Trim & ",")) <> 0 Then
                                .Item("19").Capturado = False
                                GoTo SIGUIENTE
                            End If
                            'VALIDA QUE NO PAGUE DOMINGO COMO PRIMEER O SEGUNDO DESCANSO
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                GoTo SIGUIENTE
                            End If
                            .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            Dim SalarioMinimoPD As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (SalarioMinimoPD * .Item("19").Cap1) Then
                                .Item("EX19").Total = (SalarioMinimoPD * .Item("19").Cap1)
                                .Item("19").Exento = SalarioMinimoPD * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
' Common exit reached by the exclusion jumps and by normal flow.
SIGUIENTE:
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
#Region "P_20_VACACIONES_"
    ''' <summary>
    ''' A captured entry with nonzero Cap1 pays Cap1 days × SueldoDiario and copies the day count
    ''' into DVAC.Cap1. With Cap1 = 0 it pays Cap2 as a direct amount. An uncaptured entry pays
    ''' DVAC.Total days, e.g. 6 × 400 = 2400, and keeps its earlier Total when DVAC.Total is not
    ''' positive. No accumulator is updated here.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        End If
                    End If
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_20A_VAC_NO_DISF_"
    ''' <summary>
    ''' Mirrors concept 20 but has no positive check on DVAC.Total, and it adds the result to PGR1.
    ''' A captured entry with Cap1 = 0 sets Total and DVAC.Cap1 to 0. Because both 20 and 20A write
    ''' DVAC.Cap1, the one that runs later decides its value.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 20A "PAGO VACACIONES NO DISFRUTADAS" 
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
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
#End Region
#Region "P_21_PRIMA_VACACIONAL_"
    ''' <summary>
    ''' A captured entry takes Cap2 as the amount and limits the exempt part to what remains of the
    ''' yearly limit. Example: 500 remaining and Cap2 = 800 give Exento 500 and Gravado 300. An
    ''' uncaptured entry is delegated by TipoPrimaVacacional, and any value other than "P" or "A"
    ''' leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 21 "PRIMA VACACIONAL"
                Dim EXENTO_21 As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' This subtracts the year-to-date exempt amount from the yearly limit of 15 days
                ' of UMA or minimum wage. For example, 15 × 100 = 1,500 minus 1,000 already used
                ' leaves 500. When mCONCEPTOSANUALES is Nothing the whole limit is kept, and a
                ' used amount above the limit leaves 0.
                If mCONCEPTOSANUALES IsNot Nothing Then
                    EXENTO_21 -= mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual
                End If
                If EXENTO_21 < 0 Then
                    EXENTO_21 = 0
                End If
                ' Unlike the two variants, the captured path does not add EX21 to EXEN.
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    ' EX21 is cleared first, so a zero Total leaves EX21 at 0 while the old Exento
                    ' and Gravado of 21 stay as they were.
                    .Item("EX21").Total = 0
                    If .Item("21").Total > 0 Then
                        ' Equality falls to the Else branch, which gives the same split because
                        ' the limit then equals Total.
                        If EXENTO_21 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = EXENTO_21
                            .Item("21").Exento = EXENTO_21
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_21_PRIMA_VACACIONAL_PROPORCIONAL_"
    ''' <summary>
    ''' Cap1 gives days × salary × 25%, Cap2 a direct amount, and Cap3 a percentage of the 20 plus
    ''' 20A totals. Uncaptured, it takes 25% of 20 plus 20A, so those concepts must be computed
    ''' first. Example: 20 = 2400 and 20A = 0 give 600.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'EMPIEZA EL CONCEPTO 21 "PRIMA VACACIONAL PROPORCIONAL"
                Dim EXENTO_21 As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * 0.25
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If
                If mCONCEPTOSANUALES IsNot Nothing Then
                    Dim COinsAcumuladoAnual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim Disponible As Double

                    ' In the year's first period the full 15-day limit is available and the annual
                    ' accumulation is ignored.
                    If mPERIODO.IsAnioInicio Then
                        Disponible = EXENTO_21

                    ElseIf EXENTO_21.ToString = COinsAcumuladoAnual.AcumuladoAnual.ToString Then
                        Disponible = 0
                    Else
                        Disponible = EXENTO_21 - COinsAcumuladoAnual.AcumuladoAnual
                    End If

                    If Disponible < 0 Then
                        Disponible = 0
                    End If

                    If Disponible > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    ElseIf Disponible > 0 Then
                        .Item("EX21").Total = Disponible
                        .Item("21").Exento = Disponible
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ' When nothing is available and Total is not positive, none of the entries are
                    ' touched.
                    ElseIf .Item("21").Total > 0 Then
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If EXENTO_21 > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = EXENTO_21
                        .Item("21").Exento = EXENTO_21
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' EXEN receives EX21. If no branch above set EX21, the value from before this call
                ' is added.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_21_PRIMA_VACACIONAL_ANIVERSARIO_"
    ''' <summary>
    ''' Pays the premium only when the work anniversary in the current fiscal year falls inside the
    ''' chosen window. The day count comes from the dbTIPOSINTEGRACION row for the worker type and
    ''' seniority year, and the exempt part follows the same annual-limit rules as the proportional
    ''' variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DiasVac As Integer = 0
                Dim PorcPrimaVac As Integer = 0
                Dim PrimaVacacAn As Double

                Dim EXENTO_21 As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' FechaIngreso is used unless it holds the default date, in which case FechaAlta
                ' is used.
                Dim FechaIngr As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' In a non-leap year, a 29 February hire date moves to 28 February so the
                ' anniversary string below forms a valid date.
                If mPERIODO.IsBisiesto = False And CStr(FechaIngr.Day) = "29" And CStr(FechaIngr.Month) = "2" Then
                    FechaIngr = FechaIngr.AddDays(-1)
                End If
                ' The anniversary is built as day/month/year text. CDate parses it with the
                ' current culture, so that culture must read the day first.
                Dim Fechaingr21Str As String = FechaIngr.Day.ToString + "/" + FechaIngr.Month.ToString + "/" + mPERIODO.Ejercicio.ToString.Trim
                Dim FecIniPeriod21 As Date
                Dim FecFinPeriod21 As Date
                Dim DentroPeriodo As Boolean = False

                ' With "PA" the window is the period itself and always counts. With "IM" or "FM"
                ' the window is the whole accumulation month, counted only in that month's first
                ' or last period. Any other value leaves DentroPeriodo False and skips the
                ' calculation.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    FecIniPeriod21 = mPERIODO.FechaInicial
                    FecFinPeriod21 = mPERIODO.FechaFinal
                    DentroPeriodo = True
                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    FecIniPeriod21 = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    FecFinPeriod21 = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        DentroPeriodo = True
                    End If
                    If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        DentroPeriodo = True
                    End If
                End If

                ' Requires hiring before the window start and an anniversary inside the window.
                ' Example: hired 15/3/2019, fiscal year 2024 and a "PA" period from 11/3 to
                ' 17/3/2024 place the anniversary 15/3/2024 inside it.
                If DentroPeriodo = True And FechaIngr < FecIniPeriod21 And FecIniPeriod21 <= CDate(Fechaingr21Str) And FecFinPeriod21 >= CDate(Fechaingr21Str) Then

                    ' Seniority is the days from hiring to two months before the period start,
                    ' divided by 365, truncated and plus one. Example: 15/3/2019 to 11/1/2024 is
                    ' 1763 days, 1763 / 365 = 4.83, truncated to 4, so seniority is 5.
                    PrimaVacacAn = DateAndTime.DateDiff(DateInterval.Day, FechaIngr, mPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday) / 365
                    PrimaVacacAn = Decimal.Truncate(PrimaVacacAn)
                    PrimaVacacAn += 1

                    Dim registro() As System.Data.DataRow

                    ' Single quotes in the worker type are doubled so the filter expression stays
                    ' valid. Seniority is matched as quoted text.
                    registro = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & PrimaVacacAn & "'")

                    ' With no matching row, DiasVac and PorcPrimaVac stay 0, so Total becomes 0.
                    If registro.Length > 0 Then
                        DiasVac = registro(0).Item("dias_vacaciones")
                        PorcPrimaVac = registro(0).Item("porcentaje_prima")
                    End If

                    ' Example: 14 days at 400 with a 25% rate give 14 × 400 × 0.25 = 1400.
                    .Item("21").Total = DiasVac * mTRABAJADOR.SueldoDiario * (PorcPrimaVac / 100)

                    If mCONCEPTOSANUALES IsNot Nothing Then
                        Dim COinsAcumuladoAnual As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        Dim Disponible As Double

                        If mPERIODO.IsAnioInicio Then
                            Disponible = EXENTO_21

                        ElseIf EXENTO_21.ToString.Trim = COinsAcumuladoAnual.AcumuladoAnual.ToString.Trim Then
                            Disponible = 0
                        Else
                            Disponible = EXENTO_21 - COinsAcumuladoAnual.AcumuladoAnual
                        End If

                        If Disponible < 0 Then
                            Disponible = 0
                        End If

                        If Disponible > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        ElseIf Disponible > 0 Then
                            .Item("EX21").Total = Disponible
                            .Item("21").Exento = Disponible
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf Disponible = 0 And .Item("21").Total > 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else

                        If EXENTO_21 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = EXENTO_21
                            .Item("21").Exento = EXENTO_21
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even outside the window, so EXEN then receives the EX21 left from earlier.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_21A_PRIMA_VACACIONAL_CAPTURADA_"
    ''' <summary>
    ''' When both Cap1 and Cap2 are nonzero, the premium is Cap1 days × salary × Cap2 percent, e.g.
    ''' 10 × 300 × 25% = 750. Otherwise a nonzero Cap3 is the amount. In every other case, captured
    ''' or not, the earlier Total is kept and still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado = True Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = (.Item("21A").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
