Option Strict Off
Option Explicit On

Imports System.Windows.Forms


Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO

    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                .item("DPEND").Total = 0
                .item("05").Total = 0
                If .item("DPEND").Capturado Then
                    If .item("DPEND").Cap1 Then
                        .item("DPEND").Total = .item("DPEND").Cap1
                        .item("05").Cap1 = .item("DPEND").Total
                        .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .item("05").Capturado Then
                    If .item("05").Cap1 Then
                        .item("05").Total = .item("05").Cap1
                    End If
                ElseIf Operacion.Trim() = "N" Then
                    If (mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                        If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                            .item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            If (.item("DPEND").Total < 0) Then
                                .item("DPEND").Total = 0
                            End If
                            .item("05").Cap1 = .item("DPEND").Total
                            .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf (mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim() = "") Then
                        If (mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                            .item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                            If (.item("DPEND").Total < 0) Then
                                .item("DPEND").Total = 0
                            End If
                            .item("05").Cap1 = .item("DPEND").Total
                            .item("05").Total = .item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End If
                .item("05").Exento = 0
                .item("05").Gravado = .item("05").Total - .item("05").Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("06").Capturado Then
                    .item("06").Total = .item("06").Cap1
                End If
                .item("06").Exento = .item("06").Total
                .item("06").Gravado = 0
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("07").Capturado Then
                    .item("07").Total = .item("07").Cap1
                End If
                .item("PGR1").Total += .item("07").Total
                .item("07").Exento = 0
                .item("07").Gravado = .item("07").Total - .item("07").Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("08").Capturado Then
                    .item("08").Total = .item("08").Cap1
                End If
                .item("PGR1").Total += .item("08").Total
                .item("08").Exento = 0
                .item("08").Gravado = .item("08").Total - .item("08").Exento
            End With

        Catch ex As System.Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.item("08A").Total = 0
                    .LoadKardexBasico()
                End With
                If (.item("08A").Capturado) Then
                    .item("08A").Total = .item("08A").Cap1
                Else
                    Dim Monto_Uma As Double = CDbl(IIf(.item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    If Not .item("31").Total = 0 Then
                        .item("08A").Total = Monto_Uma - .item("31").Total
                    End If
                End If
                .item("PGR2").Total += .item("08A").Total
                .item("08A").Exento = 0
                .item("08A").Gravado = .item("08A").Total - .item("08A").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        Dim xHORA As CLS_TIEMPoEXTRA
                        Dim xHORANUEVA As CLS_TIEMPoEXTRA
                        Dim xHORASOLD As CLS_TIEMPoEXTRA_COLLECTION
                        Dim nTriples() As Double
                        Dim Festivo() As Double
                        Dim Descanso() As Double
                        Dim nFijas() As Double
                        Dim nExentos As Double
                        Dim cEx As Integer
                        Dim LimiteDobles As Integer
                        Dim AcumEx As Double
                        Dim Monto As Double
                        Dim isExento As Double
                        Dim Factor As Integer
                        Dim AcumSemana As Integer
                        .item("10").Total = 0
                        .item("EX10").Total = 0
                        .item("11").Total = 0
                        AcumEx = 0
                        xHORASOLD = New CLS_TIEMPoEXTRA_COLLECTION
                        cEx = 0
                        For Each xHORA In mCONCEPTOSHrs
                            cEx += 1
                            If Not xHORA.Semana = AcumSemana Then
                                xHORANUEVA = New CLS_TIEMPoEXTRA With {.ClaveConcepto = xHORA.Semana.ToString()}
                            Else
                                xHORANUEVA = xHORASOLD(xHORA.Semana.ToString())
                            End If
                            xHORANUEVA.DescansoActuales += xHORA.DescansoActuales
                            xHORANUEVA.DescansoAnteriores += xHORA.DescansoAnteriores
                            xHORANUEVA.DescansoTotal += xHORA.DescansoTotal

                            xHORANUEVA.FestivoActual += xHORA.FestivoActual
                            xHORANUEVA.FestivoAnteriores += xHORA.FestivoAnteriores
                            xHORANUEVA.FestivoTotal += xHORA.FestivoTotal

                            xHORANUEVA.HorasExtraActuales += xHORA.HorasExtraActuales
                            xHORANUEVA.HorasExtraAnteriores += xHORA.HorasExtraAnteriores
                            xHORANUEVA.HorasExtraTotales += xHORA.HorasExtraTotales

                            xHORANUEVA.HorasExtra_fijas += xHORA.HorasExtra_fijas
                            xHORANUEVA.IsSemanaTrunca = xHORANUEVA.IsSemanaTrunca Or xHORA.IsSemanaTrunca

                            xHORANUEVA.ClavePeriodo = xHORA.ClavePeriodo
                            xHORANUEVA.Semana = xHORA.Semana
                            If Not xHORA.Semana = AcumSemana Then xHORASOLD.Add(xHORANUEVA)
                            AcumSemana = xHORA.Semana

                        Next

                        AcumSemana = 0
                        Dim PrimaDominical_Mto As Double = IIf(.item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each xHORA In xHORASOLD
                            Factor = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            Monto = PrimaDominical_Mto * Factor
                            If Not xHORA.Semana = AcumSemana Then
                                AcumEx = 0
                            End If
                            nExentos = cEx
                            LimiteDobles = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            xHORA.HorasExtraDobles += IIf(xHORA.HorasExtraActuales >= LimiteDobles, LimiteDobles, xHORA.HorasExtraActuales)
                            xHORA.HorasExtraTriples += IIf(xHORA.HorasExtraActuales >= LimiteDobles, xHORA.HorasExtraActuales - LimiteDobles, 0)

                            If Not xHORA.IsSemanaTrunca Then
                                'Sub_horas_extras_dobles
                                nTriples = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, xHORA.HorasExtraDobles, 0, nExentos, AcumEx, .item("10").Exento_UMA)
                                .item("10").Cap1 += xHORA.HorasExtraDobles
                                .item("10").Total += nTriples(0)
                                AcumEx += nTriples(3)
                                isExento = nTriples(1)
                                If isExento >= Monto Then
                                    .item("EX10").Total += Monto
                                    .item("10").Exento += Monto
                                    .item("10").Gravado = .item("10").Total - .item("10").Exento
                                    Monto = 0
                                Else
                                    .item("EX10").Total += nTriples(1)
                                    .item("PGR1").Total += nTriples(2)
                                    .item("10").Exento += nTriples(1)
                                    .item("10").Gravado = .item("10").Total - .item("10").Exento
                                    Monto -= nTriples(1)
                                    Monto = IIf(Monto <= 0, 0, Monto)
                                End If

                                'Sub_horas_extras_Triples
                                nTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, xHORA.HorasExtraTriples)
                                .item("11").Cap1 += xHORA.HorasExtraTriples
                                .item("11").Total += nTriples(0)
                                .item("PGR1").Total += nTriples(2)
                                .item("11").Exento = 0
                                .item("11").Gravado = .item("11").Total - .item("11").Exento

                                'Festivos
                                Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, xHORA.FestivoActual, 0, nExentos, AcumEx, .item("17").Exento_UMA)
                                .item("17").Cap1 += xHORA.FestivoActual
                                .item("17").Total += Festivo(0)
                                AcumEx += Festivo(3)
                                isExento = Festivo(1)
                                If isExento >= Monto Or (Monto > 0 And Not .item("17").Total = 0 And xHORA.FestivoActual > 0) Then
                                    If Monto > 0 Then
                                        .item("EX17").Total += Math.Min(Festivo(1), Monto)
                                        .item("17").Exento += Math.Min(Festivo(1), Monto)
                                        .item("17").Gravado = .item("17").Total - .item("17").Exento
                                        Monto = 0
                                    ElseIf (Not .item("17").Total = 0 And isExento > 0) Then
                                        .item("EX17").Total += 0
                                        .item("17").Exento += 0
                                        .item("17").Gravado = .item("17").Total - .item("17").Exento
                                        Monto = 0
                                    End If
                                Else
                                    If Not isExento = 0 Then
                                        .item("EX17").Total += isExento
                                        .item("17").Exento += isExento
                                        .item("17").Gravado = .item("17").Total - .item("17").Exento
                                        Monto -= isExento
                                        Monto = IIf(Monto <= 0, 0, Monto)
                                    ElseIf (Not .item("17").Total = 0 And isExento > 0) Then
                                        .item("EX17").Total += 0
                                        .item("17").Exento += 0
                                        .item("17").Gravado = .item("17").Total - .item("17").Exento
                                        Monto = 0
                                    End If
                                End If
                                'Descanso
                                Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, xHORA.DescansoActuales, 0, nExentos, AcumEx, .item("18").Exento_UMA)
                                .item("18").Cap1 += xHORA.DescansoActuales
                                .item("18").Total += Descanso(0)
                                AcumEx += Descanso(3)
                                isExento = Descanso(1)
                                If isExento >= Monto Then
                                    .item("EX18").Total += Monto
                                    .item("18").Exento += Monto
                                    .item("18").Gravado = .item("18").Total - .item("18").Exento
                                    Monto = 0
                                Else
                                    .item("EX18").Total += Descanso(1)
                                    .item("PGR1").Total += Descanso(2)
                                    .item("18").Exento += Descanso(1)
                                    .item("18").Gravado = .item("18").Total - .item("18").Exento
                                    Monto -= Descanso(1)
                                    Monto = IIf(Monto <= 0, 0, Monto)
                                End If


                                nFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, xHORA.HorasExtra_fijas, 0, nExentos, AcumEx, .item("10C").Exento_UMA)
                                .item("10C").Cap1 += xHORA.HorasExtra_fijas
                                .item("10C").Total += nFijas(0)
                                AcumEx += nFijas(1)
                                isExento = nFijas(1)

                                If isExento >= Monto And Monto > 0 Then
                                    .item("EX10").Total += Monto
                                    .item("10C").Exento += Monto
                                    .item("10C").Gravado = .item("10C").Total - .item("10C").Exento
                                    Monto = 0
                                ElseIf (isExento > 0 And Monto > 0) And isExento < Monto Then
                                    .item("EX10").Total += nFijas(1)
                                    .item("10C").Exento += nFijas(1)
                                    .item("10C").Gravado = .item("10C").Total - .item("10C").Exento
                                    Monto -= Descanso(1)
                                    Monto = IIf(Monto <= 0, 0, Monto)
                                ElseIf (Not .item("10C").Total = 0 And isExento >= 0) Then
                                    .item("EX10").Total += 0
                                    .item("10C").Exento += 0
                                    .item("10C").Gravado = .item("10C").Total - .item("10C").Exento
                                    Monto = 0
                                End If
                                AcumSemana = xHORA.Semana
                            End If
                        Next
                        .item("EXEN").Total += .item("EX10").Total
                        .item("EXEN").Total += .item("EX17").Total 'Festivos
                        .item("EXEN").Total += .item("EX18").Total 'Descanso
                    End With
                End With
            Catch ex As System.Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function


    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mHoras_Extras_Triples(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mHoras_Extras_Triples(0) = ((.SueldoDiario / 8) * 3) * Horas
                    mHoras_Extras_Triples(2) = mHoras_Extras_Triples(0)

                    mHoras_Extras_Triples(2) = mHoras_Extras_Triples(0)
                End If
            End With
            Return mHoras_Extras_Triples
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHoras_Extras_Dobles(4) As Double
        Dim mPrimaDominical_Monto As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    If Horas > 0 Then
                        Dim PrimaDominical_Mto As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim PrimaDominical_Dias As Integer = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        mPrimaDominical_Monto = PrimaDominical_Mto * PrimaDominical_Dias
                        mHoras_Extras_Dobles(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * Horas
                        If (mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                            mHoras_Extras_Dobles(1) = mHoras_Extras_Dobles(0)
                            mHoras_Extras_Dobles(3) = mHoras_Extras_Dobles(0)
                        ElseIf (mHoras_Extras_Dobles(0) / 2) <= mPrimaDominical_Monto Then
                            mHoras_Extras_Dobles(1) = mHoras_Extras_Dobles(0) / 2
                            mHoras_Extras_Dobles(2) = mHoras_Extras_Dobles(0) / 2
                            mHoras_Extras_Dobles(3) = mHoras_Extras_Dobles(0) / 2
                        Else
                            mHoras_Extras_Dobles(1) = mPrimaDominical_Monto
                            mHoras_Extras_Dobles(2) = mHoras_Extras_Dobles(0) - mPrimaDominical_Monto
                            mHoras_Extras_Dobles(3) = mPrimaDominical_Monto
                        End If
                        ' SE VALIDA QUE EL ACUMULADO DE EXENTOS NO SEA MAYOR A LO PERMITIDO POR LA LEY

                        If AcumEx + mHoras_Extras_Dobles(3) > mPrimaDominical_Monto Then
                            mHoras_Extras_Dobles(1) = mPrimaDominical_Monto - AcumEx
                            If mHoras_Extras_Dobles(1) < 0 Then
                                mHoras_Extras_Dobles(1) = 0
                            End If
                            mHoras_Extras_Dobles(3) = mPrimaDominical_Monto
                        Else
                            mHoras_Extras_Dobles(3) = AcumEx + mHoras_Extras_Dobles(3)
                        End If
                    End If
                End With
            End With

            Return mHoras_Extras_Dobles
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim mHoras_Extras_Fijas(4) As Double
        Dim mPrimaDominical_Monto As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    Dim PrimaDominical_Mto As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    mPrimaDominical_Monto = PrimaDominical_Mto * 5
                    mHoras_Extras_Fijas(0) = ((.SueldoDiario / 7) * 2) * Horas
                    If (.SueldoDiario <= gPARAMS02.SalarioMinimoDf) Then
                        mHoras_Extras_Fijas(1) = mHoras_Extras_Fijas(0)
                        mHoras_Extras_Fijas(3) = mHoras_Extras_Fijas(0)

                    ElseIf (mHoras_Extras_Fijas(0) / 2) <= mPrimaDominical_Monto Then
                        mHoras_Extras_Fijas(1) = mHoras_Extras_Fijas(0) / 2
                        mHoras_Extras_Fijas(2) = mHoras_Extras_Fijas(0) / 2
                        mHoras_Extras_Fijas(3) = mHoras_Extras_Fijas(0) / 2
                    Else
                        mHoras_Extras_Fijas(1) = mPrimaDominical_Monto
                        mHoras_Extras_Fijas(2) = mHoras_Extras_Fijas(0) - mPrimaDominical_Monto
                        mHoras_Extras_Fijas(3) = mPrimaDominical_Monto
                    End If

                End If
            End With
            Return mHoras_Extras_Fijas
        Catch ex As System.Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function
End Class
