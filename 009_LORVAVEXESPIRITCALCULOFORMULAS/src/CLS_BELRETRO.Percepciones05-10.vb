' Computes payroll perception concepts for one worker by reading and writing items of the concept
' collection, keyed by concept codes such as "05", "06", "10", "PGR1" and "EXEN". Each public
' routine sets a concept's Total and splits it into Exento and Gravado, and most of them add the
' total to a running accumulator such as PGR1 or PGR2. The overtime routine first groups time
' records by week. It then works out, per week, double and triple hours, holiday, rest-day and
' fixed-hour pay through private helpers that return amount arrays, with one weekly exempt cap
' shared across those items. Errors go to a message box and the calculation carries on.
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_INTEGRACION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays pending days at the worker's daily wage. Results are written into concepts DPEND and
    ''' 05. The function itself returns no value.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' The reset means an uncaptured or zero DPEND always ends with a zero total.
                .Item("DPEND").Total = 0
                ' Only a captured, nonzero day count rewrites concept 05. Otherwise 05 keeps the
                ' Cap1 and Total it already held, and that total is still added to PGR1 below.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        ' Example: 3 days at a SueldoDiario of 400 gives 05.Total = 1200.
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' PGR1 is accumulated, not assigned, so running this routine twice on the same
                ' collection adds 05 twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("05").Total
                ' Pending days are treated as fully taxable, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            ' The error is only shown. Any concept values already written stay as they are.
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the captured amount as the total for concept 06 and treats all of it as exempt. Unlike
    ''' 05, 07 and 08, nothing is added to PGR1.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                ' An uncaptured 06 keeps whatever Total it already had.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' Exento is set from Total after the capture step, so the exempt part always
                ' matches the final total.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Copies the captured amount into concept 07, adds it to PGR1 and makes it fully taxable.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("07").Capturado Then
                    ' An uncaptured 07 keeps its previous Total, which is still added to PGR1.
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept 07, applied to concept 08: the captured amount becomes Total, is
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try

    End Function



    ''' <summary>
    ''' Computes concept 08A. It uses the captured amount when there is one, otherwise a 16-day base
    ''' less concept 31. The result is added to PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' The reset means that when nothing is captured and concept 31 is zero, 08A ends
                ' at zero.
                .Item("08A").Total = 0
                Dim Trabaj = mTRABAJADOR
                ' The kardex load runs on every call, including when the captured amount is used.
                Trabaj.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The daily base is UMA_Diario when 08A.AplicaUma is "SI", otherwise
                    ' SalarioMinimoDf. Example: a daily base of 100 gives Sueldo = 1600.
                    Dim Sueldo = CDbl(IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                    ' Only a nonzero concept 31 triggers the difference. Example: 1600 − 1200 =
                    ' 400. The result is not limited at zero.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = Sueldo - .Item("31").Total
                    End If
                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("08A").Total
                ' 08A is fully taxable.
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculates overtime, holiday and rest-day pay from time records in two passes. The first
    ''' pass sums the records into one entry per week. The second pass pays each non-truncated week
    ''' and splits every item against a weekly exempt cap. Doubles consume that cap first, then
    ''' holiday, then rest day, then fixed hours.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no time collection, the routine leaves every concept untouched.
        If Not IsNothing(mCONCEPTOSHrs) Then
            Try
                With mPERIODO
                    With mCONCEPTOS
                        Dim cHRSDBLES() As Double
                        Dim cDescan() As Double
                        Dim cFestivo() As Double
                        Dim cHRSFIJA() As Double
                        Dim cHRSTriples() As Double
                        '---------------------------------------------------------
                        Dim mSemana As Integer
                        Dim nSemana As Integer
                        Dim A_Dbls_Pagar As Double
                        Dim nExentosRes As Double
                        '---------------------------------------------------------   
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        '---------------------------------------------------------
                        nSemana = 0                                     'PARA DETECTAR CAMBIO DE SEMANA
                        nExentosRes = 0
                        '---------------------------------------------------------------------------------
                        Dim mHorasExtras10 As CLS_TIEMPoEXTRA
                        Dim mConceptos_ As CLS_TIEMPoEXTRA

                        ' Holds one combined entry per week, keyed by the week number as text.
                        Dim MyConceptos_ As New CLS_TIEMPoEXTRA_COLLECTION

                        ' nCont counts raw input records, not weeks. It is later passed to the
                        ' rest-day helper as nExentos.
                        Dim nCont = 0
                        For Each mHorasExtras10 In mCONCEPTOSHrs

                            nCont += 1

                            ' A new group starts only when the week differs from the previous
                            ' record's week, so records of one week must be consecutive. Because
                            ' nSemana starts at 0, a first record with week 0 goes to the lookup
                            ' branch.
                            If mHorasExtras10.Semana <> nSemana Then
                                'CREA UN ITEM NUEVO EN LA COLECCION
                                mConceptos_ = New CLS_TIEMPoEXTRA
                                mConceptos_.ClaveConcepto = mHorasExtras10.Semana.ToString()
                                'TRABAJAR SOBRE EL OBJETO AGREGADO
                            Else
                                'SUMA DIAS O HORAS AL MISMO REGISTRO
                                mConceptos_ = MyConceptos_.Item(mHorasExtras10.Semana.ToString())
                            End If

                            mConceptos_.DescansoActuales += mHorasExtras10.DescansoActuales
                            mConceptos_.DescansoAnteriores += mHorasExtras10.DescansoAnteriores
                            mConceptos_.DescansoTotal += mHorasExtras10.DescansoTotal

                            mConceptos_.FestivoActual += mHorasExtras10.FestivoActual
                            mConceptos_.FestivoAnteriores += mHorasExtras10.FestivoAnteriores
                            mConceptos_.FestivoTotal += mHorasExtras10.FestivoTotal

                            mConceptos_.HorasExtraActuales += mHorasExtras10.HorasExtraActuales
                            mConceptos_.HorasExtraAnteriores += mHorasExtras10.HorasExtraAnteriores
                            mConceptos_.HorasExtraTotales += mHorasExtras10.HorasExtraTotales

                            mConceptos_.HorasExtra_fijas += mHorasExtras10.HorasExtra_fijas
                            ' A week is truncated if any of its records is truncated.
                            mConceptos_.IsSemanaTrunca = mConceptos_.IsSemanaTrunca Or mHorasExtras10.IsSemanaTrunca
                            mConceptos_.ClavePeriodo = mHorasExtras10.ClavePeriodo
                            mConceptos_.Semana = mHorasExtras10.Semana
                            '--------------------------------------------------------------------------------
                            MyConceptos_.Add(mConceptos_)
                            '--------------------------------------------------------------------------------

                            nSemana = mHorasExtras10.Semana
                            '--------------------------------------------------------------------------------
                        Next mHorasExtras10
                        '-------------------------------------------------------------------------------------
                        mSemana = 0
                        'Colocar el monto que se utilizara de uma o salario minimo
                        Dim parsueldoMin As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each mHorasExtras10 In MyConceptos_

                            'Verifica el sueldo para saber si paga con 10 uma o salarios minimos
                            Dim numeroSalariosMin As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' The cap is recomputed for each week. Example: a base of 250 gives
                            ' 1250 for a category not starting with "Q", or 2500 with 10 multiples
                            ' for "Q".
                            Dim A_Hrs_Exentas = parsueldoMin * numeroSalariosMin

                            ' mSemana advances only inside the non-truncated branch. A truncated
                            ' week therefore does not update it.
                            If mHorasExtras10.Semana <> mSemana Then
                                nExentosRes = 0
                            End If

                            ' The record count is handed to the helpers. The doubles and fixed
                            ' helpers take it as Integer and do not read it.
                            Dim nExentos As Double = nCont
                            'SI PERIODOS, el numero de salarios se calcula con esta linea 
                            Dim nExentosPE As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            'PERIODO
                            mHorasExtras10.HorasExtraDobles += IIf(mHorasExtras10.HorasExtraActuales >= nExentosPE, nExentosPE, mHorasExtras10.HorasExtraActuales)
                            mHorasExtras10.HorasExtraTriples += IIf(mHorasExtras10.HorasExtraActuales >= nExentosPE, mHorasExtras10.HorasExtraActuales - nExentosPE, 0)


                            'Horas dobles y triples diferente a semana trunca
                            If Not mHorasExtras10.IsSemanaTrunca Then

                                ' The helper returns an array: (0) pay, (1) exempt part, (2)
                                ' taxable part, (3) accumulated exempt. The caller adds (3) to
                                ' nExentosRes.
                                cHRSDBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasExtras10.HorasExtraDobles, 0, nExentos, nExentosRes, .Item("10").Exento_UMA)
                                mCONCEPTOS.Item("10").Cap1 += mHorasExtras10.HorasExtraDobles
                                'Respecto a la RENTA
                                mCONCEPTOS.Item("10").Total += cHRSDBLES(0)
                                nExentosRes += cHRSDBLES(3)

                                A_Dbls_Pagar = cHRSDBLES(1)

                                ' When the exempt part reaches the remaining cap, only the cap is
                                ' exempted and the cap is used up. This branch adds nothing to
                                ' PGR1.
                                If A_Dbls_Pagar >= A_Hrs_Exentas Then
                                    'SI EXENTO LO ANTERIOR PARA EXENTAR EL RESTO
                                    mCONCEPTOS.Item("EX10").Total += A_Hrs_Exentas
                                    mCONCEPTOS.Item("10").Exento += A_Hrs_Exentas
                                    mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                    A_Hrs_Exentas = 0
                                Else
                                    ' Otherwise the whole exempt part is taken, the taxable part
                                    ' goes to PGR1, and the cap shrinks, never below zero.
                                    mCONCEPTOS.Item("EX10").Total += cHRSDBLES(1)
                                    mCONCEPTOS.Item("PGR1").Total += cHRSDBLES(2)


                                    mCONCEPTOS.Item("10").Exento += cHRSDBLES(1)
                                    mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                                    A_Hrs_Exentas -= cHRSDBLES(1)
                                    A_Hrs_Exentas = IIf(A_Hrs_Exentas <= 0, 0, A_Hrs_Exentas)
                                End If
                                '-------------------------------------------------------------------------------------------------
                                cHRSTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasExtras10.HorasExtraTriples)
                                mCONCEPTOS.Item("11").Cap1 += mHorasExtras10.HorasExtraTriples
                                mCONCEPTOS.Item("11").Total += cHRSTriples(0)
                                mCONCEPTOS.Item("PGR1").Total += cHRSTriples(2)
                                mCONCEPTOS.Item("11").Exento = 0
                                mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                                '-------------------------------------------------------------------------------------------------
                                cFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHorasExtras10.FestivoActual, 0, nExentos, nExentosRes, mCONCEPTOS.Item("17").AplicaUma)
                                mCONCEPTOS.Item("17").Cap1 += mHorasExtras10.FestivoActual
                                mCONCEPTOS.Item("17").Total += cFestivo(0)
                                nExentosRes += cFestivo(3)

                                A_Dbls_Pagar = cFestivo(1)
                                ' If the cap is already zero but 17 has a total, a token 0.01 is
                                ' recorded as exempt instead of the cap.
                                If A_Dbls_Pagar >= A_Hrs_Exentas Then
                                    If A_Hrs_Exentas > 0 Then
                                        mCONCEPTOS.Item("EX17").Total += A_Hrs_Exentas
                                        mCONCEPTOS.Item("17").Exento += A_Hrs_Exentas
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        A_Hrs_Exentas = 0
                                    Else
                                        If mCONCEPTOS.Item("17").Total <> 0 Then
                                            mCONCEPTOS.Item("EX17").Total += 0.01
                                            mCONCEPTOS.Item("17").Exento += 0.01
                                            mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                            A_Hrs_Exentas = 0
                                        End If

                                    End If

                                ElseIf A_Dbls_Pagar <> 0 Then

                                    mCONCEPTOS.Item("EX17").Total += A_Dbls_Pagar
                                    mCONCEPTOS.Item("17").Exento += A_Dbls_Pagar
                                    mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                    A_Hrs_Exentas -= A_Dbls_Pagar
                                    A_Hrs_Exentas = IIf(A_Hrs_Exentas <= 0, 0, A_Hrs_Exentas)
                                Else

                                    If Not mCONCEPTOS.Item("17").Total = 0 And A_Dbls_Pagar > 0 Then
                                        mCONCEPTOS.Item("EX17").Total += 0.01
                                        mCONCEPTOS.Item("17").Exento += 0.01
                                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                                        A_Hrs_Exentas = 0
                                    End If
                                End If
                                'DESCANSO DEL ACTUAL--------------------------------------------------------------------------------
                                cDescan = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHorasExtras10.DescansoActuales, 0, nExentos, nExentosRes, mCONCEPTOS.Item("18").AplicaUma)
                                mCONCEPTOS.Item("18").Cap1 += mHorasExtras10.DescansoActuales
                                mCONCEPTOS.Item("18").Total += cDescan(0)
                                nExentosRes += cDescan(3)

                                A_Dbls_Pagar = cDescan(1)
                                ' Same cap logic as the doubles: either the cap is exhausted, or
                                ' the exempt part is taken and the taxable part goes to PGR1.
                                If A_Dbls_Pagar >= A_Hrs_Exentas Then
                                    mCONCEPTOS.Item("EX18").Total += A_Hrs_Exentas
                                    mCONCEPTOS.Item("18").Exento += A_Hrs_Exentas
                                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                    A_Hrs_Exentas = 0
                                Else
                                    mCONCEPTOS.Item("EX18").Total += cDescan(1)
                                    mCONCEPTOS.Item("PGR1").Total += cDescan(2)
                                    mCONCEPTOS.Item("18").Exento += cDescan(1)
                                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                                    A_Hrs_Exentas -= cDescan(1)
                                    A_Hrs_Exentas = IIf(A_Hrs_Exentas <= 0, 0, A_Hrs_Exentas)
                                End If

                                '----------------------------------------------------------------------------------------------------  
                                'HRSFIJA10 DEL ACTUAL
                                cHRSFIJA = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mHorasExtras10.HorasExtra_fijas, 0, nExentos, nExentosRes, mCONCEPTOS.Item("10C").Exento_UMA)
                                mCONCEPTOS.Item("10C").Cap1 += mHorasExtras10.HorasExtra_fijas
                                mCONCEPTOS.Item("10C").Total += cHRSFIJA(0)
                                nExentosRes += cHRSFIJA(1)
                                A_Dbls_Pagar = cHRSFIJA(1)

                                ' The cap is applied only while it is still positive.
                                If A_Dbls_Pagar >= A_Hrs_Exentas And A_Hrs_Exentas > 0 Then
                                    mCONCEPTOS.Item("EX10").Total += A_Hrs_Exentas
                                    mCONCEPTOS.Item("10C").Exento += A_Hrs_Exentas
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                    A_Hrs_Exentas = 0
                                ElseIf A_Dbls_Pagar > 0 And A_Hrs_Exentas > 0 And A_Dbls_Pagar < A_Hrs_Exentas Then
                                    mCONCEPTOS.Item("EX10").Total += cHRSFIJA(1)
                                    mCONCEPTOS.Item("10C").Exento += cHRSFIJA(1)
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                    A_Hrs_Exentas -= cHRSFIJA(1)
                                    A_Hrs_Exentas = IIf(A_Hrs_Exentas <= 0, 0, A_Hrs_Exentas)

                                ElseIf Not mCONCEPTOS.Item("10C").Total = 0 And A_Dbls_Pagar >= 0 Then

                                    mCONCEPTOS.Item("EX10").Total += 0
                                    mCONCEPTOS.Item("10C").Exento += 0
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento

                                    A_Hrs_Exentas = 0
                                End If

                                mSemana = mHorasExtras10.Semana
                                '-------------------------------------------------------------------------------------------
                            End If
                        Next mHorasExtras10

                        'TOTAL DE EXENTOS POR EXTRAS 10 Y 17 Y 18
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX10").Total
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX17").Total
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX18").Total

                    End With
                End With
            Catch ex As Exception
                ' A failed helper returns Nothing, and indexing its result lands here. Later weeks
                ' are not processed.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If

    End Function



    ''' <summary>
    ''' Returns a 4-slot array: (0) pay, (2) the same amount as taxable, with (1) and (3) left at 0.
    ''' Zero or negative hours return all zeros. On an exception the function ends without Return,
    ''' so the caller gets Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim CANTIDAD_A_PAGAR(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    'Calculo de horas extras     
                    CANTIDAD_A_PAGAR(0) = (.SueldoDiario / 8 * 3) * Horas
                    CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0)
                    'SI NO APLICA BAJAR
                    CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0)
                End If
            End With
            Return CANTIDAD_A_PAGAR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values double overtime hours. It returns (0) pay, (1) exempt, (2) taxable and (3) the exempt
    ''' total so far, with AcumEx as the running amount. Zero hours return zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                     , ByVal mPERIODO As CLS_PERIODO _
                     , ByVal Horas As Double _
                     , ByVal MontoAnterior As Double _
                     , ByVal nExentos As Integer _
                     , ByVal AcumEx As Double _
                     , ByVal ExentoUMA As Boolean) As Double()

        Dim CANTIDAD_A_PAGAR(4) As Double
        Try

            With mTRABAJADOR
                ' Inside this inner With, .Categoria refers to the period, not the worker.
                With mPERIODO
                    Dim oHrsExm1 As Double

                    Dim ValorDiasExentos As Double

                    If Horas > 0 Then

                        Dim parsueldoMin As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim numeroSalariosMin As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)

                        ' Cap example: a base of 250 × 5 = 1250, or × 10 = 2500 for a "Q"
                        ' category.
                        oHrsExm1 = parsueldoMin * numeroSalariosMin

                        ValorDiasExentos = oHrsExm1


                        ' Example: 500 / 8 × 2 × 9 hours = 1125.
                        CANTIDAD_A_PAGAR(0) = (mTRABAJADOR.SueldoDiario / 8 * 2) * Horas
                        'SI NO APLICA BAJAR
                        'Para menores a 1SM No Pagan extraordinarias
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            ' menor exento TODO EXENTO
                            CANTIDAD_A_PAGAR(1) = CANTIDAD_A_PAGAR(0)
                            CANTIDAD_A_PAGAR(3) = CANTIDAD_A_PAGAR(0)
                        Else

                            'menor a exento total mitad

                            If CANTIDAD_A_PAGAR(0) / 2 <= ValorDiasExentos Then
                                'menor exento totales
                                CANTIDAD_A_PAGAR(1) = CANTIDAD_A_PAGAR(0) / 2
                                CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0) / 2
                                CANTIDAD_A_PAGAR(3) = CANTIDAD_A_PAGAR(0) / 2
                            Else
                                'mayores a exentos totales
                                CANTIDAD_A_PAGAR(1) = ValorDiasExentos
                                CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0) - ValorDiasExentos
                                CANTIDAD_A_PAGAR(3) = ValorDiasExentos
                            End If
                        End If

                        ' This clamps the exempt part to what remains of the cap. Example: AcumEx
                        ' 1000 + 562.5 exceeds 1250, so exempt becomes 250 and (3) becomes 1250.
                        ' Note that (2) is not recomputed.
                        If AcumEx + CANTIDAD_A_PAGAR(3) > ValorDiasExentos Then 'EXEN TOTAL Acum
                            CANTIDAD_A_PAGAR(1) = ValorDiasExentos - AcumEx
                            If CANTIDAD_A_PAGAR(1) < 0 Then CANTIDAD_A_PAGAR(1) = 0
                            CANTIDAD_A_PAGAR(3) = ValorDiasExentos
                        Else
                            CANTIDAD_A_PAGAR(3) = AcumEx + CANTIDAD_A_PAGAR(3)
                        End If

                    End If

                End With
            End With

            Return CANTIDAD_A_PAGAR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Values fixed overtime hours. Unlike the doubles, it divides the daily wage by 7, always uses
    ''' 5 multiples regardless of category, and applies no AcumEx clamp.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                 , ByVal mPERIODO As CLS_PERIODO _
                 , ByVal Horas As Double _
                 , ByVal MontoAnterior As Double _
                 , ByVal nExentos As Integer _
                 , ByVal AcumEx As Double _
                 , ByVal ExentoUMA As Boolean) As Double()

        Dim CANTIDAD_A_PAGAR(4) As Double
        Try

            With mTRABAJADOR
                If Horas > 0 Then

                    Dim parsueldoMin = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    Dim ValorDiasExentos As Double = parsueldoMin


                    ' Example: 500 / 7 × 2 × 7 hours = 1000. Half is 500, which is within a 1250
                    ' cap, so 500 is exempt.
                    CANTIDAD_A_PAGAR(0) = (mTRABAJADOR.SueldoDiario / 7 * 2) * Horas

                    'SI NO APLICA BAJAR
                    ' menor exento TODO EXENTO
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then ' Para sueldo menor de 1sm no gravado
                        CANTIDAD_A_PAGAR(1) = CANTIDAD_A_PAGAR(0)
                        CANTIDAD_A_PAGAR(3) = CANTIDAD_A_PAGAR(0)
                    Else

                        If CANTIDAD_A_PAGAR(0) / 2 <= ValorDiasExentos Then
                            'menor exento totales
                            CANTIDAD_A_PAGAR(1) = CANTIDAD_A_PAGAR(0) / 2
                            CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0) / 2
                            CANTIDAD_A_PAGAR(3) = CANTIDAD_A_PAGAR(0) / 2
                            'mayores a exentos totales
                        Else
                            CANTIDAD_A_PAGAR(1) = ValorDiasExentos
                            CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0) - ValorDiasExentos
                            CANTIDAD_A_PAGAR(3) = ValorDiasExentos
                        End If
                    End If
                End If

            End With
            Return CANTIDAD_A_PAGAR
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Values rest days at twice the daily wage per day. The cap is 5 multiples of the chosen base
    ''' times nExentos, which the caller passes as the raw record count.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                   , ByVal mPERIODO As CLS_PERIODO _
                   , ByVal Dias As Double _
                   , ByVal MontoAnterior As Double _
                   , ByVal nExentos As Double _
                   , ByVal AcumEx As Double _
                   , ByVal AplicaUMA As String) As Double()

        Dim CANTIDAD_A_PAGAR(4) As Double
        Try

            With mTRABAJADOR
                Dim oHrsExm1, Sueldo As Double

                Dim ValorDiasExentos As Double

                If Dias > 0 Then

                    'MANEJO COMO UMAS POR SER 1ST  6 DIAS DE DESCANSO
                    Sueldo = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    oHrsExm1 = Sueldo * 5
                    ' Example: a base of 250 with nExentos 2 gives 2500.
                    ValorDiasExentos = oHrsExm1 * nExentos
                    CANTIDAD_A_PAGAR(0) = (.SueldoDiario * 2) * Dias
                    'SI NO APLICA BAJAR
                    If .SueldoDiario <= Sueldo Then
                        ' menor exento TODO EXENTO
                        CANTIDAD_A_PAGAR(1) = CANTIDAD_A_PAGAR(0)
                        CANTIDAD_A_PAGAR(3) = CANTIDAD_A_PAGAR(0)
                    Else

                        If CANTIDAD_A_PAGAR(0) / 2 <= ValorDiasExentos Then
                            'menor exento totales
                            CANTIDAD_A_PAGAR(1) = CANTIDAD_A_PAGAR(0) / 2
                            CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0) / 2
                            CANTIDAD_A_PAGAR(3) = CANTIDAD_A_PAGAR(0) / 2
                        Else
                            'mayores a exentos totales
                            CANTIDAD_A_PAGAR(1) = ValorDiasExentos
                            CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0) - ValorDiasExentos
                            CANTIDAD_A_PAGAR(3) = ValorDiasExentos
                        End If
                    End If

                    ' Same accumulated clamp as the doubles: exempt is cut to the cap minus
                    ' AcumEx, never below zero.
                    If AcumEx + CANTIDAD_A_PAGAR(3) > ValorDiasExentos Then 'EXEN TOTAL Acum
                        CANTIDAD_A_PAGAR(1) = ValorDiasExentos - AcumEx
                        If CANTIDAD_A_PAGAR(1) < 0 Then CANTIDAD_A_PAGAR(1) = 0
                        CANTIDAD_A_PAGAR(3) = ValorDiasExentos
                    Else
                        CANTIDAD_A_PAGAR(3) = AcumEx + CANTIDAD_A_PAGAR(3)
                    End If

                End If

            End With
            Return CANTIDAD_A_PAGAR
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Values holiday days the same way as rest days, except that the cap multiplier is recomputed
    ''' from the number of days rather than taken from the caller.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
     , ByVal mPERIODO As CLS_PERIODO _
     , ByVal Dias As Double _
     , ByVal MontoAnterior As Double _
     , ByVal nExentos As Double _
     , ByVal AcumEx As Double _
     , ByVal AplicaUMA As String) As Double()

        Dim CANTIDAD_A_PAGAR(4) As Double
        Try

            With mTRABAJADOR
                Dim oHrsExm1, Sueldo As Double

                Dim ValorDiasExentos As Double

                If Dias > 0 Then

                    'MANEJO COMO UMAS POR SER 1ST  6 DIAS DE DESCANSO
                    Sueldo = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds days up to whole days. Example: 1.5 gives 2, and 3 gives 3. Dias is
                    ' converted to Decimal for the truncation.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, (Decimal.Truncate(Dias)) + 1, (Decimal.Truncate(Dias)))

                    oHrsExm1 = Sueldo * 5


                    ValorDiasExentos = oHrsExm1 * nExentos

                    ' Example: 500 × 2 × 1.5 = 1500. With a base of 250 the cap is 250 × 5 × 2 =
                    ' 2500, so the half of 750 is exempt.
                    CANTIDAD_A_PAGAR(0) = (.SueldoDiario * 2) * Dias
                    'SI NO APLICA BAJAR
                    If .SueldoDiario <= Sueldo Then
                        ' menor exento TODO EXENTO
                        CANTIDAD_A_PAGAR(1) = CANTIDAD_A_PAGAR(0)
                        CANTIDAD_A_PAGAR(3) = CANTIDAD_A_PAGAR(0)
                    Else

                        If CANTIDAD_A_PAGAR(0) / 2 <= ValorDiasExentos Then
                            'menor exento totales
                            CANTIDAD_A_PAGAR(1) = CANTIDAD_A_PAGAR(0) / 2
                            CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0) / 2
                            CANTIDAD_A_PAGAR(3) = CANTIDAD_A_PAGAR(0) / 2
                        Else
                            'mayores a exentos totales
                            CANTIDAD_A_PAGAR(1) = ValorDiasExentos
                            CANTIDAD_A_PAGAR(2) = CANTIDAD_A_PAGAR(0) - ValorDiasExentos
                            CANTIDAD_A_PAGAR(3) = ValorDiasExentos
                        End If
                    End If


                    ' Clamps the exempt part against AcumEx exactly as the rest-day helper does.
                    If AcumEx + CANTIDAD_A_PAGAR(3) > ValorDiasExentos Then 'EXEN TOTAL Acum
                        CANTIDAD_A_PAGAR(1) = ValorDiasExentos - AcumEx
                        If CANTIDAD_A_PAGAR(1) < 0 Then CANTIDAD_A_PAGAR(1) = 0
                        CANTIDAD_A_PAGAR(3) = ValorDiasExentos
                    Else
                        CANTIDAD_A_PAGAR(3) = AcumEx + CANTIDAD_A_PAGAR(3)
                    End If
                End If

            End With
            Return CANTIDAD_A_PAGAR
        Catch ex As Exception
            ' After the message the function returns Nothing, which fails the caller's indexing.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

End Class
