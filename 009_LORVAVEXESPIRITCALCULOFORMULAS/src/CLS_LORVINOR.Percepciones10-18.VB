Option Strict Off
Imports Microsoft.VisualBasic.DateAndTime
Imports System.Windows.Forms
Imports System.Math
Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO


    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TIEMPOEXTRA As CLS_TIEMPoEXTRA
        Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA
        Dim TIEMPOEXTRAS_COLLECTION As CLS_TIEMPoEXTRA_COLLECTION
        Dim mCONCEPTOS_COL As CLS_COLLECTION_CONCEPTOS
        Dim RET10() As Double
        Dim RET11() As Double
        Dim RET17() As Double
        Dim RET18() As Double
        Dim MAXIMOS_EXENTO As Integer
        Dim MINIMOS_EXENTO As Double
        Dim SEMANA_ANTERIOR As Integer
        Dim EXENTO_ACUM As Double

        If mCONCEPTOSHrs Is Nothing = False Then
            Try

                mCONCEPTOS_COL = mCONCEPTOS
                With mCONCEPTOS_COL
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    EXENTO_ACUM = 0
                    TIEMPOEXTRAS_COLLECTION = New CLS_TIEMPoEXTRA_COLLECTION

                    For Each mTIEMPOEXTRA In mCONCEPTOSHrs
                        If mTIEMPOEXTRA.Semana <> SEMANA_ANTERIOR Then
                            TIEMPOEXTRA = New CLS_TIEMPoEXTRA
                            TIEMPOEXTRA.ClaveConcepto = mTIEMPOEXTRA.Semana.ToString
                        Else
                            TIEMPOEXTRA = TIEMPOEXTRAS_COLLECTION.Item(mTIEMPOEXTRA.Semana.ToString)
                        End If

                        With TIEMPOEXTRA
                            .DescansoActuales = .DescansoActuales + mTIEMPOEXTRA.DescansoActuales
                            .DescansoAnteriores = .DescansoAnteriores + mTIEMPOEXTRA.DescansoAnteriores
                            .DescansoTotal = .DescansoTotal + mTIEMPOEXTRA.DescansoTotal

                            .FestivoActual = .FestivoActual + mTIEMPOEXTRA.FestivoActual
                            .FestivoAnteriores = .FestivoAnteriores + mTIEMPOEXTRA.FestivoAnteriores
                            .FestivoTotal = .FestivoTotal + mTIEMPOEXTRA.FestivoTotal

                            .HorasExtraActuales = .HorasExtraActuales + mTIEMPOEXTRA.HorasExtraActuales
                            .HorasExtraAnteriores = .HorasExtraAnteriores + mTIEMPOEXTRA.HorasExtraAnteriores
                            .HorasExtraTotales = .HorasExtraTotales + mTIEMPOEXTRA.HorasExtraTotales

                            .ClavePeriodo = mTIEMPOEXTRA.ClavePeriodo
                            .Semana = mTIEMPOEXTRA.Semana
                        End With

                        TIEMPOEXTRAS_COLLECTION.Add(TIEMPOEXTRA)
                        SEMANA_ANTERIOR = mTIEMPOEXTRA.Semana
                    Next


                    For Each mTIEMPOEXTRA In TIEMPOEXTRAS_COLLECTION

                        MINIMOS_EXENTO = 1 'DIAS DEL PERIODO 1 SEMANA CADA SEMANA

                        MAXIMOS_EXENTO = 9 * MINIMOS_EXENTO

                        With mTIEMPOEXTRA
                            .HorasExtraDobles = .HorasExtraDobles + IIf(mTIEMPOEXTRA.HorasExtraActuales >= MAXIMOS_EXENTO, MAXIMOS_EXENTO, mTIEMPOEXTRA.HorasExtraActuales)
                            .HorasExtraTriples = .HorasExtraTriples + IIf(mTIEMPOEXTRA.HorasExtraActuales >= MAXIMOS_EXENTO, mTIEMPOEXTRA.HorasExtraActuales - MAXIMOS_EXENTO, 0)
                        End With

                        If TIEMPOEXTRA.IsSemanaTrunca = False Then
                            RET10 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR,
                                                               mPERIODO, _
                                       mTIEMPOEXTRA.HorasExtraDobles, 0, _
                                       MINIMOS_EXENTO, _
                                       EXENTO_ACUM)

                            Dim CONC10 As CLS_CONCEPTO = .Item("10")
                            CONC10.Cap1 = CONC10.Cap1 + mTIEMPOEXTRA.HorasExtraDobles

                            Dim CONC10EX As CLS_CONCEPTO = .Item("10")
                            CONC10EX.Total = CONC10EX.Total + RET10(0)

                            Dim CONC10EXEN As CLS_CONCEPTO = .Item("EX10")
                            CONC10EXEN.Total = CONC10EXEN.Total + RET10(1)

                            Dim conc10PGR1 As CLS_CONCEPTO = .Item("PGR1")
                            conc10PGR1.Total = conc10PGR1.Total + RET10(2)

                            Dim CONC10EXEN1 As CLS_CONCEPTO = .Item("10")
                            CONC10EXEN1.Exento = CONC10EXEN1.Exento + RET10(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            EXENTO_ACUM = EXENTO_ACUM + RET10(3)

                            RET11 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, _
                                       mTIEMPOEXTRA.HorasExtraTriples)

                            Dim CONC11 As CLS_CONCEPTO = .Item("11")
                            CONC11.Cap1 = CONC11.Cap1 + mTIEMPOEXTRA.HorasExtraTriples

                            Dim CONC11EX As CLS_CONCEPTO = .Item("11")
                            CONC11EX.Total = CONC11EX.Total + RET11(0)

                            Dim conc11PGR1 As CLS_CONCEPTO = .Item("PGR1")
                            conc11PGR1.Total = conc11PGR1.Total + RET11(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            RET17 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, _
                                       mTIEMPOEXTRA.FestivoActual, 0, _
                                       MINIMOS_EXENTO, _
                                       EXENTO_ACUM)

                            Dim CONC17 As CLS_CONCEPTO = .Item("17")
                            CONC17.Cap1 = CONC17.Cap1 + mTIEMPOEXTRA.FestivoActual

                            Dim CONC17EX As CLS_CONCEPTO = .Item("17")
                            CONC17EX.Total = CONC17EX.Total + RET17(0)

                            Dim CONC17EXEN As CLS_CONCEPTO = .Item("EX17")
                            CONC17EXEN.Total = CONC17EXEN.Total + RET17(1)

                            Dim conc17PGR1 As CLS_CONCEPTO = .Item("PGR1")
                            conc17PGR1.Total = conc17PGR1.Total + RET17(2)

                            Dim CONC17EXEN1 As CLS_CONCEPTO = .Item("17")
                            CONC17EXEN1.Exento = CONC17EXEN1.Exento + RET17(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            EXENTO_ACUM = EXENTO_ACUM + RET17(3)

                            RET18 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, _
                                       mTIEMPOEXTRA.DescansoActuales, 0, _
                                       MINIMOS_EXENTO, _
                                       EXENTO_ACUM)

                            Dim CONC18 As CLS_CONCEPTO = .Item("18")
                            CONC18.Cap1 = CONC18.Cap1 + mTIEMPOEXTRA.DescansoActuales

                            Dim CONC18EX As CLS_CONCEPTO = .Item("18")
                            CONC18EX.Total = CONC18EX.Total + RET18(0)

                            Dim CONC18EXEN As CLS_CONCEPTO = .Item("EX18")
                            CONC18EXEN.Total = CONC18EXEN.Total + RET18(1)

                            Dim conc18PGR1 As CLS_CONCEPTO = .Item("PGR1")
                            conc18PGR1.Total = conc18PGR1.Total + RET18(2)

                            Dim CONC18EXEN1 As CLS_CONCEPTO = .Item("18")
                            CONC18EXEN1.Exento = CONC18EXEN1.Exento + RET18(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                            EXENTO_ACUM = EXENTO_ACUM + RET18(3)

                        End If
                    Next
                    Dim concEXEN10 As CLS_CONCEPTO = .Item("EXEN")
                    concEXEN10.Total = concEXEN10.Total + .Item("EX10").Total
                    Dim concEXEN17 As CLS_CONCEPTO = .Item("EXEN")
                    concEXEN17.Total = concEXEN17.Total + .Item("EX17").Total

                    Dim conc28EXEN2 As CLS_CONCEPTO = .Item("EXEN")
                    conc28EXEN2.Total = conc28EXEN2.Total + .Item("EX18").Total

                End With


            Catch ex As System.Exception
                Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function


    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal Horas As Double) As Double()
        Dim retorno(3) As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then
                    retorno(0) = .SueldoDiario / 8 * 3 * Horas
                    retorno(2) = retorno(0)
                    retorno(2) = retorno(0)
                End If
                SUB_HORAS_EXTRAS_TRIPLES_01_ = retorno

            End With
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function


    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim retorno(4) As Double
        Dim MINIMO As Double
        Dim EXENTO As Double
        Try
            With mTRABAJADOR

                If Horas > 0 Then

                    MINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    EXENTO = MINIMO * 5 * nExentos

                    retorno(0) = .SueldoDiario / 8 * 2 * Horas

                    If .SueldoDiario <= MINIMO Then
                        retorno(1) = retorno(0)
                        retorno(3) = retorno(0)

                    ElseIf retorno(0) / 2 <= EXENTO Then
                        retorno(1) = retorno(0) / 2
                        retorno(2) = retorno(0) / 2
                        retorno(3) = retorno(0) / 2

                    Else
                        retorno(1) = EXENTO
                        retorno(2) = retorno(0) - EXENTO
                        retorno(3) = EXENTO

                    End If

                    If AcumEx + retorno(3) > EXENTO Then
                        retorno(1) = EXENTO - AcumEx
                        If retorno(1) < 0 Then
                            retorno(1) = 0
                        End If
                        retorno(3) = EXENTO
                    Else
                        retorno(3) = AcumEx + retorno(3)
                    End If
                End If

                SUB_HORAS_EXTRAS_DOBLES_P_ = retorno



            End With
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim retorno(4) As Double
        Dim MINIMO As Double
        Dim EXENTO As Double
        Try
            With mTRABAJADOR

                If Dias > 0 Then

                    MINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    EXENTO = MINIMO * 5 * nExentos

                    retorno(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= MINIMO Then
                        retorno(1) = retorno(0)
                        retorno(3) = retorno(0)

                    ElseIf retorno(0) / 2 <= EXENTO Then
                        retorno(1) = retorno(0) / 2
                        retorno(2) = retorno(0) / 2
                        retorno(3) = retorno(0) / 2

                    Else
                        retorno(1) = EXENTO
                        retorno(2) = retorno(0) - EXENTO
                        retorno(3) = EXENTO

                    End If

                    If AcumEx + retorno(3) > EXENTO Then
                        retorno(1) = EXENTO - AcumEx
                        If retorno(1) < 0 Then
                            retorno(1) = 0
                        End If
                        retorno(3) = EXENTO
                    Else
                        retorno(3) = AcumEx + retorno(3)
                    End If
                End If

                SUB_DESCANSO_ = retorno

            End With
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim retorno(4) As Double
        Dim MINIMO As Double
        Dim EXENTO As Double
        Try
            With mTRABAJADOR

                If Dias > 0 Then

                    MINIMO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    EXENTO = MINIMO * 5 * nExentos

                    retorno(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= MINIMO Then
                        retorno(1) = retorno(0)
                        retorno(3) = retorno(0)

                    ElseIf retorno(0) / 2 <= EXENTO Then
                        retorno(1) = retorno(0) / 2
                        retorno(2) = retorno(0) / 2
                        retorno(3) = retorno(0) / 2

                    Else
                        retorno(1) = EXENTO
                        retorno(2) = retorno(0) - EXENTO
                        retorno(3) = EXENTO

                    End If

                    If AcumEx + retorno(3) > EXENTO Then
                        retorno(1) = EXENTO - AcumEx
                        If retorno(1) < 0 Then
                            retorno(1) = 0
                        End If
                        retorno(3) = EXENTO
                    Else
                        retorno(3) = AcumEx + retorno(3)
                    End If
                End If

                SUB_FESTIVO_ = retorno

            End With
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With
        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TOT_EXENTO As Double, TOT_GRAVADO As Double

                If .Item("14").Cap1 <> 0 Then
                    TOT_GRAVADO = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    TOT_EXENTO = .Item("14").Cap2
                End If

                .Item("14").Total = TOT_GRAVADO + TOT_EXENTO
                .Item("PGR1").Total += TOT_GRAVADO

                .Item("EXEN").Total += TOT_EXENTO
                .Item("14").Exento = TOT_EXENTO
                .Item("14").Gravado = TOT_GRAVADO
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

#Region "CONCEPTOS DE DESCANSO"
#Region "17"
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MINIMO_EXENTO As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    MINIMO_EXENTO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > MINIMO_EXENTO * 5 Then
                            .Item("17").Exento = MINIMO_EXENTO * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > (MINIMO_EXENTO * 10) Then
                            .Item("17").Exento = MINIMO_EXENTO * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "18"

    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim MINIMO_EXENTO As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    MINIMO_EXENTO = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > MINIMO_EXENTO * 5 Then
                            .Item("18").Exento = MINIMO_EXENTO * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > (MINIMO_EXENTO * 10) Then
                            .Item("18").Exento = MINIMO_EXENTO * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With

        Catch ex As System.Exception
            Windows.Forms.MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region


End Class
