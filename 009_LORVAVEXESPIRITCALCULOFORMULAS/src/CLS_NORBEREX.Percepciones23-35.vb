' Computes the perception concepts from 23 to 35 of a payroll or settlement run for one worker,
' each function reading and writing entries of a CLS_COLLECTION_CONCEPTOS keyed by concept code.
' Most functions share one rule: a captured concept takes the first nonzero of Cap1, Cap2 and Cap3
' as Total, then Exento and Gravado are set so that Gravado equals Total minus Exento. The
' aguinaldo and PTU functions instead cap the exempt part with a number of daily bases taken from
' gPARAMS02. They record it in EX30 or EX31, and p_30, p_30A and p_31 add the taxed rest to PGR2
' or PGR3 with +=, while p_31B adds into PGR1. Settlement functions take amounts, months or days
' from a CLS_FINIQUITO. Each function returns no value and reports any exception in a MessageBox,
' keeping whatever it already wrote.
Imports System.Data.SqlClient

Imports Procesos.ProcesosDatos
Imports Procesos.Control

Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports PriteLio


Partial Public Class CLS_NORBEREX
        Implements I_FORMULARIO

        ''' <summary>
        ''' Resolves concept 23 in place and returns no value, so the caller reads the result from
        ''' mCONCEPTOS. mTRABAJADOR and mPERIODO are accepted to keep a common signature but are not
        ''' read here.
        ''' </summary>
        Function p_23_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTO As CLS_CONCEPTO

                mCONCEPTO = mCONCEPTOS.Item("23")
                ' Only a captured concept is overwritten. The first nonzero capture wins, so Cap1
                ' 0, Cap2 500 and Cap3 800 give Total 500. An uncaptured concept keeps whatever
                ' Total it already had.
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        ' All three captures at zero clear the Total, even if an earlier step had
                        ' set one.
                        mCONCEPTO.Total = 0
                    End If
                End If
                ' Exento is forced to zero so the whole Total is taxed. Gravado is recomputed
                ' after Total is settled, which keeps Gravado equal to Total minus Exento on both
                ' paths.
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Catch ex As Exception
                ' Any failure, such as a missing concept key, is only shown to the user. The
                ' function then returns and the run goes on with whatever was already written.
                MessageBox.Show("p_23_Comisiones : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Applies the same capture priority and fully taxed split as p_23_Comisiones to concept
        ''' 24.
        ''' </summary>
        Function p_24_AyudaRenta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTO As CLS_CONCEPTO

                mCONCEPTO = mCONCEPTOS.Item("24")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Catch ex As Exception
                MessageBox.Show("p_24_AyudaRenta : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Concept 26 is either taken from capture or computed as paid days times a daily base
        ''' times 0.215. Its exempt part is always zero.
        ''' </summary>
        Function p_26_Inscentivo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTO As CLS_CONCEPTO

                With mCONCEPTOS
                    Dim mDias As Integer

                    ' Paid days are the DVIG and DICG totals less the worker's incapacity and
                    ' absence days, so those two concepts must be computed before this one. For
                    ' example, 7 + 0 - 1 - 0 = 6.
                    mDias = .Item("DVIG").Total + .Item("DICG").Total
                    mDias = mDias - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                    ' A negative day count, where deductions exceed paid days, is clamped to zero
                    ' so the incentive cannot go negative.
                    mDias = IIf(mDias < 0, 0, mDias)

                    Dim mSalario As Double

                    mCONCEPTO = .Item("26")
                    ' The daily base is UMA_Diario when AplicaUma is the string SI and
                    ' SalarioMinimoDf otherwise, so any other spelling falls to the minimum wage.
                    mSalario = IIf(.Item("26").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    'Fecha: 02/04/2024
                    'Residencia: FT_G4_12-
                    'Descripción: Que no calcule el incentivo de puntualidad al personal de Chofer
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        ' Workers whose trimmed ClaveSucursal starts with 29 get zero. Mid with
                        ' start 1 and length 2 returns the whole string when it is shorter, so a
                        ' one-character key never matches.
                        If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                            mCONCEPTOS.Item("26").Total = 0
                        Else
                            ' With 6 days and a base of 100, this gives 6 * 100 * 0.215 = 129.
                            mCONCEPTOS.Item("26").Total = mDias * mSalario * 0.215
                        End If
                    End If

                    ' Runs after both branches, so Gravado always ends equal to the full Total.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_26_Inscentivo : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept 27 uses the same capture priority and fully taxed split as p_23_Comisiones, and
        ''' an uncaptured bono keeps its prior Total.
        ''' </summary>
        Function p_27_Bono(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTO As CLS_CONCEPTO

                mCONCEPTO = mCONCEPTOS.Item("27")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Catch ex As Exception
                MessageBox.Show("p_27_Bono : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept 28 follows the capture priority and zero exemption of p_23_Comisiones.
        ''' </summary>
        Function p_28_BonoFidelidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTO As CLS_CONCEPTO

                mCONCEPTO = mCONCEPTOS.Item("28")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Catch ex As Exception
                MessageBox.Show("p_28_BonoFidelidad : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Concept 29 follows the capture priority and zero exemption of p_23_Comisiones.
        ''' </summary>
        Function p_29_GratificacionUA(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTO As CLS_CONCEPTO

                mCONCEPTO = mCONCEPTOS.Item("29")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Catch ex As Exception
                MessageBox.Show("p_29_GratificacionUA : " & ex.Message)
            End Try

        End Function
        ''' <summary>
        ''' Computes aguinaldo concept 30 and splits it against a yearly exemption cap of 30 daily
        ''' bases. It stores the exempt part in EX30 and adds the taxed part to the running PGR2
        ''' total.
        ''' </summary>
        Function p_30_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                If mCONCEPTOS.Item("30").Capturado Then
                    ' A captured Cap1 is a number of days and is multiplied by SueldoDiario, while
                    ' Cap2 is an amount used as it stands. Cap3 is ignored here.
                    If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                Else
                    ' When the concept is not captured, Cap1 is still read as days, so it must be
                    ' filled before this call.
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                'valores del aguinaldo exento
                Dim mEXENTO30 As Double
                ' Exento_UMA selects UMA_Diario instead of SalarioMinimoDf as the daily base for
                ' the 30-day cap.
                mEXENTO30 = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                'obtener el acumulado anual del tope de lo exento del aguinaldo
                mEXENTO30 = mEXENTO30 - mANUALES.Item("EX30").AcumuladoAnual
                ' Subtracting what EX30 already accumulated this year leaves the remaining
                ' exemption, floored at zero. With base 100 the cap is 3000, and with 1000 already
                ' exempt, 2000 remains.
                mEXENTO30 = IIf(mEXENTO30 <= 0, 0, mEXENTO30)

                ' With Total 15 * 300 = 4500 and 2000 remaining, EX30 becomes 2000, PGR2 grows by
                ' 2500 and Gravado is 2500.
                If mCONCEPTOS.Item("30").Total > mEXENTO30 Then
                    mCONCEPTOS.Item("EX30").Total = mEXENTO30
                    ' PGR2 is accumulated rather than assigned, so it keeps contributions made by
                    ' other functions before this one.
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                    mCONCEPTOS.Item("30").Exento = mEXENTO30
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                Else
                    ' At or below the remaining cap the whole aguinaldo is exempt, so the PGR2
                    ' increment is zero.
                    mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total

                    mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                    mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Performs the same calculation as p_30_Aguinaldo for concept 30A, but the base is chosen
        ''' by AplicaUma equal to SI rather than by Exento_UMA.
        ''' </summary>
        Function p_30A_Aguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                If mCONCEPTOS.Item("30A").Capturado Then
                    If mCONCEPTOS.Item("30A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("30A").Total = mCONCEPTOS.Item("30A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS.Item("30A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30A").Total = mCONCEPTOS.Item("30A").Cap2
                    Else
                        mCONCEPTOS.Item("30A").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("30A").Total = mCONCEPTOS.Item("30A").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                'valores del aguinaldo exento
                Dim mEXENTO30 As Double
                mEXENTO30 = IIf(mCONCEPTOS.Item("30A").AplicaUma = "SI", gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                'obtener el acumulado anual del tope de lo exento del aguinaldo
                mEXENTO30 = mEXENTO30 - mANUALES.Item("EX30").AcumuladoAnual
                mEXENTO30 = IIf(mEXENTO30 < 0, 0, mEXENTO30)

                If mCONCEPTOS.Item("30A").Total > mEXENTO30 Then
                    ' EX30 is shared with concept 30. If both functions run, the later call
                    ' overwrites EX30 while both add to PGR2, and each is compared against the
                    ' same annual EX30 accumulation.
                    mCONCEPTOS.Item("EX30").Total = mEXENTO30
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30A").Total - mCONCEPTOS.Item("EX30").Total

                    mCONCEPTOS.Item("30A").Exento = mEXENTO30
                    mCONCEPTOS.Item("30A").Gravado = mCONCEPTOS.Item("30A").Total - mCONCEPTOS.Item("30A").Exento
                Else
                    mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30A").Total
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30A").Total - mCONCEPTOS.Item("EX30").Total

                    mCONCEPTOS.Item("30A").Exento = mCONCEPTOS.Item("30A").Total
                    mCONCEPTOS.Item("30A").Gravado = mCONCEPTOS.Item("30A").Total - mCONCEPTOS.Item("30A").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_30A_AGUINALDO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Settlement variant of concept 30. When not captured, it prorates the worker's yearly
        ''' aguinaldo days over the days counted in the termination year, less counted absences, and
        ''' then applies the 30-day exemption cap. It writes EX30 but does not touch PGR2.
        ''' </summary>
        Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mFINIQUITO As CLS_FINIQUITO)
            Try
                '-- CALCULO MANUAL
                With mCONCEPTOS
                    Dim mTRAB As CLS_TRABAJADOR = mTRABAJADOR
                    If .Item("30").Capturado Then
                        ' In this variant a captured Cap1 is an amount, not days, so it is not
                        ' multiplied by SueldoDiario.
                        If .Item("30").Cap1 <> 0 Then
                            .Item("30").Total = .Item("30").Cap1
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    Else
                        ' The start is January 1 of the termination year. Day and month are both 01,
                        ' so the date parses the same under any culture.
                        Dim mAAIni As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        '-- FECHA DE INICIO DE AÑO: 01/01/2020
                        '-- FECHA DE INGRESO DEL EMPLEADO: 07/03/2023
                        If mFINIQUITO.FechaIngreso >= mAAIni Then mAAIni = mTRAB.FechaIngreso

                        ' The start date begins as January 1 of the termination year. It is moved
                        ' to the worker's FechaIngreso when the settlement's FechaIngreso falls on
                        ' or after that day, so a hire during the year is prorated from hire.
                        Dim CHistorial4 As Data.DataTable = mTRAB.GetAusentismos
                        Dim mFiltroA As String, mRowsAusentismos As Integer
                        mRowsAusentismos = 0
                        If CHistorial4 IsNot Nothing Then
                            ' DataTable.Select reads dates between # signs in month/day/year
                            ' order, which is why the MM/dd/yyyy format is used. Only absence
                            ' types F, P, X and S inside the inclusive range count, and each
                            ' matching row counts as one day. A missing table leaves the count at
                            ' zero.
                            mFiltroA = "(fecha_ausentismo>=#" & Format(mAAIni, "MM/dd/yyyy") & "#) AND " & _
                                       "(fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                       "(tipo_ausentismo IN ('F','P','X','S'))"
                            mRowsAusentismos = CHistorial4.Select(mFiltroA).Length
                        End If

                        ' The +1 makes the range inclusive. A termination on day 90 of the year
                        ' gives 89 + 1 = 90 days, and two matching absences leave 88.
                        Dim mDias As Integer = DateDiff(DateInterval.Day, mAAIni, mFINIQUITO.FechaBaja) + 1

                        mDias = mDias - mRowsAusentismos

                        ' PrestacionAguinaldo is spread per calendar day over 365. With 15 days a
                        ' year and 88 days counted, 15 / 365 * 88 is about 3.62 aguinaldo days.
                        Dim mPrestacionAguinaldo As Double = mTRAB.PrestacionAguinaldo / 365
                        Dim mCantidad As Integer = mDias
                        Dim JMontoTemp As Double = mPrestacionAguinaldo * mCantidad * mTRAB.SueldoDiario

                        ' Cap1 keeps the prorated days and Cap3 keeps the daily rate, while Total
                        ' is those days times SueldoDiario, about 3.62 * 300 = 1085 at a daily
                        ' wage of 300.
                        .Item("30").Cap1 = _
                        mPrestacionAguinaldo * mCantidad
                        .Item("30").Cap3 = mPrestacionAguinaldo
                        .Item("30").Total = JMontoTemp

                    End If

                    ''''' exento 
                    Dim JEXENTO30 As Double
                    ' Uses the same remaining-exemption rule as p_30_Aguinaldo: a 30-day cap on
                    ' the base Exento_UMA selects, less the annual EX30 accumulation, floored at
                    ' zero.
                    JEXENTO30 = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30 _
                                                       , gPARAMS02.SalarioMinimoDf * 30)
                    JEXENTO30 -= mANUALES.Item("EX30").AcumuladoAnual
                    JEXENTO30 = IIf(JEXENTO30 < 0, 0, JEXENTO30)

                    ' Above a positive remaining cap only the cap is exempt, below it the whole
                    ' Total is exempt, and with no cap left nothing is exempt. A Total exactly
                    ' equal to a positive cap matches none of these branches and leaves EX30,
                    ' Exento and Gravado as they were.
                    If .Item("30").Total > JEXENTO30 And JEXENTO30 > 0 Then
                        .Item("EX30").Total = JEXENTO30
                        .Item("30").Exento = JEXENTO30
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf .Item("30").Total < JEXENTO30 And JEXENTO30 > 0 Then
                        .Item("EX30").Total = .Item("30").Total
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    ElseIf JEXENTO30 = 0 Then
                        .Item("EX30").Total = 0
                        .Item("30").Exento = 0
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("CLS_NORBEREX_fin.p_30_AguinaldoProporcion : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Resolves PTU concept 31 from capture and exempts up to 15 daily bases. It records the
        ''' exempt part in EX31 and adds the taxed rest to the running PGR3.
        ''' </summary>
        Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    ' An uncaptured PTU keeps the Total it already had, so the amount must be
                    ' placed there beforehand.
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
                    'valores de la PTU exenta
                    Dim mEXENT31 As Double
                    ' Unlike the aguinaldo, this cap is not reduced by any annual accumulation, so
                    ' each call gets the full 15 days. With base 100 the cap is 1500, and a PTU of
                    ' 4000 yields EX31 1500 and PGR3 += 2500.
                    mEXENT31 = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15 _
                                                         , gPARAMS02.SalarioMinimoDf * 15)

                    If .Item("31").Total > mEXENT31 Then
                        .Item("EX31").Total = mEXENT31
                        .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total

                        .Item("31").Exento = mEXENT31
                        .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                    Else
                        .Item("EX31").Total = .Item("31").Total
                        .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total

                        .Item("31").Exento = .Item("31").Total
                        .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Concept 31A changes only when captured, with Total set to Cap1 and everything taxed.
        ''' Otherwise Total, Exento and Gravado are left as they were.
        ''' </summary>
        Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("31A").Capturado Then
                        .Item("31A").Total = .Item("31A").Cap1
                        .Item("31A").Exento = 0
                        .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
                    End If

                End With

            Catch ex As Exception
                MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Unlike the other concepts, 31B has no Capturado check. The first nonzero capture sets
        ''' Total, and when all three are zero the prior Total stays.
        ''' </summary>
        Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("31B").Cap1 <> 0 Then
                        .Item("31B").Total = .Item("31B").Cap1
                    ElseIf .Item("31B").Cap2 <> 0 Then
                        .Item("31B").Total = .Item("31B").Cap2
                    ElseIf .Item("31B").Cap3 <> 0 Then
                        .Item("31B").Total = .Item("31B").Cap3
                    End If

                    ' The full 31B Total is added to PGR1 with +=, so running this twice in one
                    ' calculation counts it twice.
                    .Item("PGR1").Total += .Item("31B").Total

                    .Item("31B").Exento = 0
                    .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
                End With

            Catch ex As Exception
                MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Settlement concept 32. A captured Cap1 is days at SueldoDiario, and Cap2 or Cap3 is an
        ''' amount. Otherwise the settlement's indemnity amount, months and days are tried in that
        ''' order, and Cap1 is filled with the equivalent days.
        ''' </summary>
        Function p_32_GratificacionRetiro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
            Try

                With mCONCEPTOS.Item("32")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        If mFINIQUITO.IndemnizacionMonto <> 0 Then
                            ' An amount is turned back into days: 9000 at a daily wage of 300
                            ' gives Cap1 30.
                            .Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.IndemnizacionMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' A month counts as 30 days, so 3 months at 300 a day gives Cap1 90
                            ' and Total 27000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            ' Days are used as given. When the amount, months and days are all
                            ' zero, Cap1 and Total keep their prior values.
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                    ' Both parts are set to zero whatever the Total, so this concept's tax split
                    ' is not derived here.
                    .Exento = 0
                    .Gravado = 0
                End With


            Catch ex As Exception
                MessageBox.Show("p_32_GratificacionRetiro : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Settlement concept 32A, resolved like p_32_GratificacionRetiro but from the settlement's
        ''' Antiguedad amount, months or days. Only the days path also multiplies by whole years of
        ''' service.
        ''' </summary>
        Function p_32A_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mFINIQUITO As CLS_FINIQUITO)
            Try

                With mCONCEPTOS.Item("32A")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        Dim JD As Double
                        JD = mTRABAJADOR.Antiguedad
                        ' Both branches truncate the fractional years, so 4.7 and 4.2 both become
                        ' 4, with CDec applied before Fix.
                        If JD - Fix(CDec(JD)) > 0.5 Then
                            JD = Fix(CDec(JD))
                        Else
                            JD = Fix(CDec(JD))
                        End If

                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            ' Days are multiplied by the daily wage and by whole years, so 20 days
                            ' at 300 with 4 years give 24000, while Cap1 holds just the 20 days.
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario * JD
                        End If
                    End If
                    .Exento = 0
                    .Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("p_32A_Indemnizacion : " & ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Settlement concept 33. The daily wage used is capped at twice the daily base. When not
        ''' captured, Total is that wage times the settlement's PrimaAntiguedad days times whole
        ''' years of service.
        ''' </summary>
        Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
            Try
                With mCONCEPTOS.Item("33")
                    Dim mJ As Double
                    ' The base is UMA_Diario when AplicaUma is SI and SalarioMinimoDf otherwise.
                    ' Twice that base is the wage ceiling in both branches.
                    mJ = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario _
                                                                 , gPARAMS02.SalarioMinimoDf)
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' A captured Cap1 is days and is subject to the ceiling, while Cap2
                            ' and Cap3 are amounts that bypass it.
                            If mTRABAJADOR.SueldoDiario > mJ * 2 Then
                                .Total = .Cap1 * (mJ * 2)
                            Else
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        Dim JD As Double
                        JD = mTRABAJADOR.Antiguedad
                        ' Truncates to whole years exactly as in p_32A_Indemnizacion.
                        If JD - Fix(CDec(JD)) > 0.5 Then
                            JD = Fix(CDec(JD))
                        Else
                            JD = Fix(CDec(JD))
                        End If
                        ' With base 100 and a wage of 350 the ceiling of 200 applies, so 12 days
                        ' and 5 years give 200 * 12 * 5 = 12000. Cap1 and Cap3 keep the days and
                        ' years.
                        If mTRABAJADOR.SueldoDiario > mJ * 2 Then
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Cap3 = JD
                            .Total = mJ * 2 * mFINIQUITO.PrimaAntiguedad * JD
                        Else
                            .Cap1 = mFINIQUITO.PrimaAntiguedad
                            .Cap3 = JD
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * JD
                        End If
                    End If
                    ' Both parts are forced to zero, as in the other settlement concepts.
                    .Exento = 0
                    .Gravado = 0
                End With

            Catch ex As Exception
                MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Concept 32B only copies Cap1 into Total when captured. Exento and Gravado are never set
        ''' here, so they keep their prior values.
        ''' </summary>
        Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                With mCONCEPTOS
                    If .Item("32B").Capturado Then
                        .Item("32B").Total = .Item("32B").Cap1
                    End If
                End With

            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept 35 follows the capture priority and zero exemption of p_23_Comisiones.
        ''' </summary>
        Function p_35_Compensaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTO = mCONCEPTOS.Item("35")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

            Catch ex As Exception
                MessageBox.Show("p_35_Compensaciones : " & ex.Message)
            End Try

        End Function
    End Class
