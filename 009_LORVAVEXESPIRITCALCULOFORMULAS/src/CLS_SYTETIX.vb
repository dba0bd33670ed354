' Computes payroll perception concepts for one worker and one period by writing Total, Cap1,
' Exento and Gravado into entries of the concept collection, which is keyed by short codes. Most
' p_ methods follow one shape. If the entry is marked Capturado, its captured values are used
' directly: usually the first nonzero of Cap1, Cap2 and Cap3. Otherwise the amount is derived from
' a day-count entry such as DVIG, DAUS or DPEND times the worker's SueldoDiario, and absences and
' leaves are stored as negative totals. p_05 and p_12 add into DNETO and PGR1, so each should run
' once per calculation. The SUB_ helpers return arrays of total, exempt and taxable parts, split
' against a cap derived from UMA or minimum wage.
Imports System.Windows.Forms

Partial Public Class CLS_SYTETIX : Implements I_FORMULARIO

#Region "METODOS_PERCEPCIONES_ASIMILABLES_"

#Region "SUELDOS_"

    ''' <summary>
    ''' Fills concept 01 from captured values, or from DVIG days times SueldoDiario, or from the
    ''' worker's wage-validity data. It also refreshes SUNE on every call and, in one branch, SDN.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' SUNE is assigned before any branch is chosen, so it is refreshed even when
                    ' concept 01 was captured by hand.
                    .Item("SUNE").Total = CLS_TRABAJADORc.GetTotalPagoReversa(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.Clave.Trim.Trim(), mTRABAJADOR.Clave.Trim)
                    ' For a captured 01, Cap1 wins when nonzero, then Cap2; when both are zero the
                    ' total is forced to 0 rather than left as it was.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("01").Total = .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If

                    Else

                        ' When only the day count DVIG was captured, it is copied into Cap1 so the
                        ' stored concept shows the days that the amount was multiplied by.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else

                            ' Cap1 is filled from DVIG before the kardex is loaded, so it holds
                            ' the day count in both sub-branches below, even when the total comes
                            ' from vig_sueldo_diario instead.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            mTRABAJADOR.LoadKardexBasico()

                            ' VB's And evaluates both sides, so GetValidaSueldosVigenciaMovimiento
                            ' is called even when modo is not "N". The wage-validity path is taken
                            ' only when that call returns True and modo is exactly "N".
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) = True And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' vig_sueldo_diario is stored as the whole total here, not
                                ' multiplied by Cap1, so it must already be the amount for the
                                ' period after the call above.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' With SueldoDiario 300 and DVIG 15, Cap1 is 15 and the total is
                                ' 300 * 15 = 4500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                ' SDN is written only on this path; the other branches leave
                                ' whatever value it held before.
                                .Item("SDN").Total = mTRABAJADOR.SueldoMensual
                            End If

                        End If

                    End If

                    ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                    .Item("01").Exento = 0
                    ' With Exento fixed at 0, Gravado always equals Total. The same two lines
                    ' close most methods below, so those concepts are wholly taxable, and negative
                    ' totals give negative Gravado.
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 01C from its captured Cap1, or else from minimum wage times the DVIG day
    ''' count. Unlike p_01, a captured zero Cap1 is kept as a zero total.
    ''' </summary>
    Public Function p_01C_Sueldo_Contingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String)
        Try

            With mCONCEPTOS
                If .Item("01C").Capturado Then
                    .Item("01C").Total = .Item("01C").Cap1
                Else
                    ' With SalarioMinimoDf 200 and DVIG 15, the total is 200 * 15 = 3000;
                    ' SueldoDiario plays no part here.
                    .Item("01C").Total = gPARAMS02.SalarioMinimoDf * .Item("DVIG").Total
                End If
                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Item("01C").Exento = 0
                .Item("01C").Gravado = .Item("01C").Total - .Item("01C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " + ex.Message)
        End Try
    End Function

#End Region

#Region "SEPTIMO_"

    ''' <summary>
    ''' Uses the first nonzero of Cap1, Cap2 and Cap3 when concept 02 is captured. When it is not
    ''' captured, Total keeps whatever value it already had, and only Exento and Gravado are
    ''' recomputed from it.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 02P takes Cap1 as an amount when captured. Otherwise it takes the DPXP day count
    ''' into Cap1 and pays that many days at SueldoDiario. Only mCONCEPTOS and mTRABAJADOR are read;
    ''' the other collections are accepted but not used here.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' With DPXP 5 and SueldoDiario 300, Cap1 becomes 5 and the total 1500.
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function


#End Region

#Region "COMISIONES_"

    ''' <summary>
    ''' Same precedence as p_02 for concept 03. An uncaptured 03 keeps its previous Total, so any
    ''' value placed there by an earlier step survives into Gravado.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("03")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_Comisiones : " + ex.Message)
        End Try
    End Function

#End Region

#Region "FONDO_AHORRO_"

    ''' <summary>
    ''' Concept 04 is computed only when captured; otherwise its existing Total is kept and merely
    ''' split into Exento 0 and Gravado.
    ''' </summary>
    Public Function p_04_FondoAhorroDic(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("04")
                If .Capturado Then
                    ' Cap1 is scaled by the global CuartosExtras, so with Cap1 1000 and
                    ' CuartosExtras 2 the total is 2000.
                    .Total = .Cap1 * gPARAMS02.CuartosExtras
                End If

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_FondoAhorroDic : " + ex.Message)
        End Try
    End Function

#End Region

#Region "DIAS_PENDIENTES_"


    ''' <summary>
    ''' Fills concept 05 and the day count DPEND, and adds DPEND into DNETO. The captured case
    ''' returns at once with Cap1 as the amount and does not touch DPEND or DNETO.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("05")

                ' The colon-separated statements all belong to the single-line If, so Exit
                ' Function runs only for a captured 05 and everything after this line handles the
                ' uncaptured case.
                If .Capturado Then .Total = .Cap1 : .Exento = 0 : .Gravado = .Total - .Exento : Exit Function


                ''////DIAS PENDIENTES///////
                '// CAPTURA //////////////////////////////////////////////////////////
                If .Capturado Then
                    mCONCEPTOS.Item("DPEND").Total = .Cap1
                    mCONCEPTOS.Item("DNETO").Total += mCONCEPTOS.Item("DPEND").Total
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf ((mTRABAJADOR.PercPeriodoAnt = 0) And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) Then
                    If (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                        ' DateDiff counts whole days from the last movement to the start of the
                        ' current period: a movement on the 10th and a period starting on the 16th
                        ' give 6 pending days.
                        mCONCEPTOS.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after the period start would give a negative count, so
                        ' it is clamped to 0 rather than producing a deduction.
                        If mCONCEPTOS.Item("DPEND").Total < 0 Then mCONCEPTOS.Item("DPEND").Total = 0
                        .Cap1 = mCONCEPTOS.Item("DPEND").Total
                        .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    Else
                        ' A movement outside the previous period's date range falls back to
                        ' whatever DPEND already holds, exactly as the final Else branch does.
                        .Cap1 = mCONCEPTOS.Item("DPEND").Total
                        .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                    ' DNETO is increased, not set, so calling this method twice for the same
                    ' calculation adds the pending days twice.
                    mCONCEPTOS.Item("DNETO").Total += mCONCEPTOS.Item("DPEND").Total
                Else
                    .Cap1 = mCONCEPTOS.Item("DPEND").Total
                    .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DNETO").Total += mCONCEPTOS.Item("DPEND").Total

                End If


                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DiasPendientes : " + ex.Message)
        End Try
    End Function
#End Region

#Region "FALTAS_"

    ''' <summary>
    ''' Absences reduce pay, so the uncaptured total is the DAUS day count times SueldoDiario made
    ''' negative. A captured Cap1 is used as given, so it must already carry its own sign.
    ''' </summary>
    Public Function p_06_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("06")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DAUS").Total
                    ' With DAUS 2 and SueldoDiario 300, Cap1 becomes 2 and the total -600.
                    .Total = mCONCEPTOS.Item("DAUS").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If

                .Total = .Total

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_Faltas : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 06A uses the Cap1, Cap2, Cap3 precedence when captured, or else deducts the DIPE day
    ''' count at SueldoDiario as a negative total.
    ''' </summary>
    Public Function p_06A_PermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("06A")
                If .Capturado Then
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
                    .Cap1 = mCONCEPTOS.Item("DIPE").Total
                    ' With DIPE 3 and SueldoDiario 250 the total is -750; Cap1 keeps the positive
                    ' day count.
                    .Total = mCONCEPTOS.Item("DIPE").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If

                .Total = .Total

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_PermisoSinGoce : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 06B mirrors 06A but uses the DICG day count and keeps the result positive, so those
    ''' days are paid rather than deducted.
    ''' </summary>
    Public Function p_06B_PermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("06B")
                If .Capturado Then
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
                    .Cap1 = mCONCEPTOS.Item("DICG").Total
                    .Total = mCONCEPTOS.Item("DICG").Total * mTRABAJADOR.SueldoDiario

                End If


                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06B_PermisoConGoce : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 06C deducts the DIASS day count at SueldoDiario as a negative total unless Cap1 was
    ''' captured, in which case Cap1 is the total.
    ''' </summary>
    Public Function p_06C_Suspension(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("06C")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If


                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_06C_Suspension : " + ex.Message)
        End Try
    End Function
#End Region

#Region "INCAPACIDADES_"

    ''' <summary>
    ''' The entry written is keyed "02B", not "07". Uncaptured, it deducts the DINCAP day count at
    ''' SueldoDiario as a negative amount.
    ''' </summary>
    Public Function p_07_IncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    .Total = .Cap1

                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If

                .Total = .Total
                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07_IncapacidadGeneral : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the "02C" entry, deducting the DIASM day count at SueldoDiario as a negative total
    ''' unless Cap1 was captured.
    ''' </summary>
    Public Function p_07B_IncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    .Total = .Cap1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If
                .Total = .Total

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07B_IncapacidadMaternidad : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the "02D" entry, deducting the DIAST day count at SueldoDiario as a negative total
    ''' unless Cap1 was captured.
    ''' </summary>
    Public Function p_07C_IncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    .Total = .Cap1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If


                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_07C_IncapacidadRiesgo : " + ex.Message)
        End Try
    End Function

#End Region

#Region "HORAS_EXTRAS"

    ''' <summary>
    ''' Overtime concepts 10, 17 and 18 are taken only from captured values: Cap1 is the total and
    ''' Cap3 the exempt part. The EX entries mirror each exempt amount. mCONCEPTOSHrs is only
    ''' checked for Nothing.
    ''' </summary>
    Public Overridable Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' This check sits outside the Try, and when the collection is Nothing it returns before
        ' any concept, including the resets below, is touched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function


        Try

            With mCONCEPTOS

                ' Totals of 10, EX10 and 11 are cleared on every run, so an uncaptured concept 10
                ' ends at 0. Concepts 17 and 18 are not cleared and keep earlier totals when
                ' uncaptured.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                Dim mTIEMPoEXTRA As New CLS_TIEMPoEXTRA_COLLECTION()

                '/CONCEPTO 10//////////////////////////////////////////////////////////////////////////////////////////////
                If .Item("10").Capturado Then
                    ' With Cap1 900 and Cap3 400, concept 10 gets Total 900, Exento 400 and
                    ' Gravado 500, and EX10 holds 400.
                    .Item("10").Total = .Item("10").Cap1
                    .Item("10").Exento = .Item("10").Cap3
                    .Item("EX10").Total = .Item("10").Exento
                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                End If

                '/CONCEPTO 17//////////////////////////////////////////////////////////////////////////////////////////////
                If .Item("17").Capturado Then
                    ' Concept 17 follows the same captured split as 10, but Gravado is computed
                    ' before EX17 is filled; the order does not matter because EX17 only copies
                    ' Exento.
                    .Item("17").Total = .Item("17").Cap1
                    .Item("17").Exento = .Item("17").Cap3
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    .Item("EX17").Total = .Item("17").Exento

                End If

                '/CONCEPTO 18//////////////////////////////////////////////////////////////////////////////////////////////
                If .Item("18").Capturado Then
                    ' Concept 18 repeats the same captured split, with EX18 receiving its exempt
                    ' part.
                    .Item("18").Total = .Item("18").Cap1
                    .Item("18").Exento = .Item("18").Cap3
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    .Item("EX18").Total = .Item("18").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Pays triple time at the hourly rate SueldoDiario / 8. The array holds the total in index 0
    ''' and the same amount in index 2, while index 1 stays 0, so triple hours come out fully
    ''' taxable.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim _Montos(3) As Double
        Try
            With mTRABAJADOR

                ' With SueldoDiario 400 and 2 hours, the amount is 400 / 8 * 3 * 2 = 300.
                _Montos(0) = .SueldoDiario / 8 * 3 * Horas

                'CALCULO Y RESULTADO'
                _Montos(2) = _Montos(0)
                ''''''''''''''''''''''
                _Montos(2) = _Montos(0)

            End With

            Return _Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Pays double time at SueldoDiario / 8 per hour and splits it into exempt index 1 and taxable
    ''' index 2. MontoAnterior carries exempt amounts already used, so successive calls share one
    ''' cap. Errors show a message box and the caller receives Nothing.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AplicaUMA As String) As Double()
        Dim _Montos(3) As Double


        Try
            With mTRABAJADOR
                Dim UMA As Double
                ' Only the trimmed text "SI" selects the daily UMA; any other value uses
                ' SalarioMinimoDf as the reference amount for both the cap and the low-wage test.
                UMA = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoCalculo As Double = 0
                ' The exempt cap is five reference amounts per exempt unit: with UMA 100 and
                ' nExentos 2 the cap is 1000.
                ExentoCalculo = UMA * 5 * nExentos
                'CALCULO Y RESULTADO'
                _Montos(0) = .SueldoDiario / 8 * 2 * Horas 'genera el calculo
                ' Workers earning at or below the reference amount get the whole sum exempt; index
                ' 2 stays 0 and MontoAnterior is not consulted.
                If .SueldoDiario <= UMA Then
                    _Montos(1) = _Montos(0) 'exento
                Else

                    ' Half of the amount is exempt while that half, plus the exempt amount
                    ' already counted in MontoAnterior, fits under the cap. Past the cap, only
                    ' the room left under the cap is exempt and the rest is taxable. With a
                    ' daily wage of 400 and 6 hours, the amount is 400 / 8 * 2 * 6 = 600. Half
                    ' is 300, which with MontoAnterior 0 is within a cap of 1000, so 300 is
                    ' exempt and 300 taxable.
                    If _Montos(0) / 2 + MontoAnterior <= ExentoCalculo Then
                        _Montos(1) = _Montos(0) / 2
                        _Montos(2) = _Montos(0) / 2
                    Else
                        ' With amount 1200, cap 500 and MontoAnterior 200, half plus prior is 800,
                        ' over the cap, so exempt is 500 - 200 = 300 and taxable 1200 - 500 + 200
                        ' = 900, still summing to 1200.
                        _Montos(1) = ExentoCalculo - MontoAnterior
                        _Montos(2) = _Montos(0) - ExentoCalculo + MontoAnterior

                    End If
                End If

            End With

            Return _Montos
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Pays double daily wage for rest days worked, splitting it into exempt and taxable parts with
    ''' the same reference amount, cap and MontoAnterior rules as SUB_HORAS_EXTRAS_DOBLES_P_. Here
    ''' nExentos is a Double.
    ''' </summary>
    Public Overridable Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AplicaUMA As String) As Double()
        Dim _Montos(3) As Double

        Try
            With mTRABAJADOR
                Dim UMA As Double
                UMA = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim ExentoCalculo As Double = 0


                ' With UMA 100 and nExentos 1 the cap is 500. One day at SueldoDiario 400 gives
                ' 400 * 2 * 1 = 800, whose half of 400 fits under that cap with MontoAnterior 0.
                ExentoCalculo = UMA * 5 * nExentos

                'CALCULO Y RESULTADO'

                _Montos(0) = .SueldoDiario * 2 * Dias
                If .SueldoDiario <= UMA Then
                    _Montos(1) = _Montos(0)
                Else
                    If _Montos(0) / 2 + MontoAnterior <= ExentoCalculo Then
                        _Montos(1) = _Montos(0) / 2
                        _Montos(2) = _Montos(0) / 2
                    Else

                        ' Continuing that case with MontoAnterior 300, half plus prior is 700,
                        ' over 500, so exempt is 200 and taxable 800 - 500 + 300 = 600.
                        _Montos(1) = ExentoCalculo - MontoAnterior
                        _Montos(2) = _Montos(0) - ExentoCalculo + MontoAnterior
                    End If
                End If

            End With

            Return _Montos
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_( : " & ex.Message())
        End Try
    End Function


    ''' <summary>
    ''' Holiday pay uses the same formula as SUB_DESCANSO_: double daily wage per day, fully exempt
    ''' at or below the reference amount. Otherwise half is exempt until the cap, less
    ''' MontoAnterior, runs out.
    ''' </summary>
    Public Overridable Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AplicaUMA As String) As Double()
        Dim _Montos(3) As Double

        Try
            With mTRABAJADOR
                Dim UMA As Double
                UMA = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ExentoCalculo As Double = 0


                ExentoCalculo = UMA * 5 * nExentos

                'CALCULO Y RESULTADO'

                _Montos(0) = .SueldoDiario * 2 * Dias
                If .SueldoDiario <= UMA Then
                    _Montos(1) = _Montos(0)
                Else
                    If _Montos(0) / 2 + MontoAnterior <= ExentoCalculo Then
                        _Montos(1) = _Montos(0) / 2
                        _Montos(2) = _Montos(0) / 2
                    Else
                        _Montos(1) = ExentoCalculo - MontoAnterior
                        _Montos(2) = _Montos(0) - ExentoCalculo + MontoAnterior
                    End If
                End If

            End With

            Return _Montos
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message())
        End Try
    End Function

#End Region


#Region "PREMIOS_"

    ''' <summary>
    ''' Concept 12 uses Cap1, then Cap2, when captured, or 0 if both are zero; an uncaptured 12
    ''' keeps its prior Total. Either way that Total is added into PGR1.
    ''' </summary>
    Public Function p_12_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1
                    ElseIf .Item("12").Cap2 <> 0 Then
                        .Item("12").Total = .Item("12").Cap2
                    Else
                        .Item("12").Total = 0
                    End If

                End If

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                ' PGR1 accumulates rather than being set, so it must be cleared by the caller
                ' before a calculation, and running this method twice counts the bonus twice.
                .Item("PGR1").Total += .Item("12").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_BONO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function

#End Region

#Region "GRATIFICACIONES_"
    ''' <summary>
    ''' For concept 13, a nonzero Cap1 is a number of days paid at twice SueldoDiario, while Cap2 or
    ''' Cap3 are taken as ready amounts.
    ''' </summary>
    Public Function p_13_Gratificaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("13")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' With Cap1 3 and SueldoDiario 300, the total is 3 * 600 = 1800.
                        .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_Gratificaciones : " + ex.Message)
        End Try
    End Function

#End Region
#Region "RETRO-ACTIVO-SUELDO_"
    ''' <summary>
    ''' Concept 14 takes the first nonzero of Cap1, Cap2 and Cap3 when captured, otherwise keeps its
    ''' existing Total, and is wholly taxable.
    ''' </summary>
    Public Function p_14_RetroActivo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS.Item("14")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RetroActivo : " + ex.Message)
        End Try
    End Function

#End Region


#Region "COMPENSACIONES_AL_SALARIO"
    ''' <summary>
    ''' Concept 16 follows the same Cap1, Cap2, Cap3 precedence, leaves an uncaptured Total
    ''' unchanged, and fixes Exento at 0 so Gravado equals Total.
    ''' </summary>
    Public Function p_16_Compensaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS.Item("16")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                ''''''' MONTOS EXENTOS Y GRAVADOS '''''''''
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_Compensaciones : " + ex.Message)
        End Try
    End Function

#End Region
#End Region

End Class
