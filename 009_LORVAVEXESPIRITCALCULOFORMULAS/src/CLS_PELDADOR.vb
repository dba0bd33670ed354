' Payroll formulas that fill in income concepts for one worker and one period by writing Total,
' Cap1, Exento and Gravado on items of the concept collection, keyed by code strings such as "01",
' "06" or "DVIG". Each formula first checks whether the concept was captured by hand and then uses
' the Cap1, Cap2 or Cap3 figure; otherwise it derives the amount from a day-count concept and the
' worker's daily wage. Day-count concepts such as DVIG, DAUS and DPEND are shared between
' formulas, so one formula can read a value that another has set. The public formulas assign no
' return value and give back Nothing, because their results live only in the collection. Errors
' are caught in each formula and shown in a message box, so a failure leaves the concepts as far
' as they were computed.
#Region "Imports"

Imports LORVAVEX.ESPIRIT
Imports PriteLio

#End Region

Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

#Region "Formulas de INGRESOS"

    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal modo As String) As Object
        ' Computes salary concept "01" from days worked times SueldoDiario, or from a captured
        ' amount, and keeps DVIG (days in force) in step with the days used; on one path it also
        ' sets SUNE and SDN and clears concept "50".
        With mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO

                    Try
                        ' A captured "01" takes priority over every derived value: Cap1 is read as
                        ' days, and Cap2 only when Cap1 is zero, as a ready amount.
                        If mCONCEPTOS("01").Capturado Then
                            If mCONCEPTOS("01").Cap1 <> 0 Then
                                ' Captured days are written back into DVIG so that later formulas
                                ' such as p_01C_Sueldo_Contingencia use the same day count; for
                                ' example, Cap1 = 15 with SueldoDiario = 300 gives DVIG 15 and
                                ' Total 4500.
                                mCONCEPTOS("DVIG").Total = mCONCEPTOS("01").Cap1
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                            ElseIf mCONCEPTOS("01").Cap2 <> 0 Then
                                ' Cap2 is taken as the amount itself, with no wage multiplication,
                                ' and DVIG is left unchanged.
                                mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                            Else
                                mCONCEPTOS("01").Total = 0
                            End If
                        Else
                            ' When only the day count was captured, Cap1 copies it so that the
                            ' stored days and the total agree.
                            If (mCONCEPTOS("DVIG").Capturado) Then
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                            Else
                                ' Neither concept was captured: the days already in DVIG are
                                ' recorded in Cap1 before a total is chosen.
                                mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total


                                ' The worker's movement history is loaded before the vigencia
                                ' check and the per-period recalculation below are called.
                                mTRABAJADOR.LoadKardexBasico()
                                ' Because And does not short-circuit,
                                ' GetValidaSueldosVigenciaMovimiento is evaluated even when modo
                                ' is not "N"; only modo "N" with a true result takes the vigencia
                                ' path.
                                If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N") Then
                                    ' On this path the total is vig_sueldo_diario as set on the
                                    ' worker by the call above, not SueldoDiario times days, and
                                    ' SUNE, SDN and concept "50" are not touched.
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                    mCONCEPTOS("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else
                                    mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1

                                    ' Workers with CategoriaFactor "C" get SUNE = SueldoMensual
                                    ' times the net days in DNETO, so DNETO must already be
                                    ' filled; for example, 10000 × 14 gives 140000, and SDN stores
                                    ' SueldoMensual itself.
                                    If (mTRABAJADOR.CategoriaFactor = "C") Then
                                        mCONCEPTOS("SUNE").Total = mTRABAJADOR.SueldoMensual * mCONCEPTOS("DNETO").Total
                                        mCONCEPTOS("SDN").Total = mTRABAJADOR.SueldoMensual
                                    Else
                                        ' Any other category zeroes SUNE and SDN and fully resets
                                        ' concept "50", including its Capturado flag, so a
                                        ' hand-entered value there is discarded.
                                        mCONCEPTOS("SUNE").Total = 0.00
                                        mCONCEPTOS("SDN").Total = 0.00
                                        mCONCEPTOS("50").Cap1 = 0
                                        mCONCEPTOS("50").Cap3 = 0
                                        mCONCEPTOS("50").Total = 0
                                        mCONCEPTOS("50").Gravado = 0
                                        mCONCEPTOS("50").Capturado = False
                                    End If
                                End If
                            End If
                        End If

                        ' Salary has no exempt part, so the whole total, whichever branch produced
                        ' it, is taxable.
                        mCONCEPTOS("01").Exento = 0
                        mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento
                    Catch ex As Exception
                        ' The message names the formula; the With blocks end normally and the
                        ' function returns Nothing.
                        MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
                    End Try
                End With
            End With

        End With
    End Function

    ''' <summary>
    ''' Contingency salary "01C": a captured Cap1 is the amount itself; otherwise the Mexico City
    ''' minimum wage parameter is multiplied by the DVIG days.
    ''' </summary>
    Public Function p_01C_Sueldo_Contingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal modo As String) As Object
        With mCONCEPTOS

            Try
                If mCONCEPTOS("01C").Capturado Then
                    mCONCEPTOS("01C").Total = mCONCEPTOS("01C").Cap1
                Else
                    ' DVIG must already hold the days, as p_01_Sueldo leaves it; for example,
                    ' SalarioMinimoDf 200 × 15 days gives 3000, and zero days gives 0.
                    mCONCEPTOS("01C").Total = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * mCONCEPTOS("DVIG").Total
                End If

                mCONCEPTOS("01C").Exento = 0.0R
                mCONCEPTOS("01C").Gravado = mCONCEPTOS("01C").Total - mCONCEPTOS("01C").Exento
            Catch ex As Exception
                MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Seventh-day concept "02" is only recomputed when captured; when it is not, the Total already
    ''' on the item is kept and only its tax split is refreshed.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS("02")


            Try
                If .Capturado Then
                    ' The first nonzero of Cap1, Cap2 and Cap3, in that order, becomes the amount
                    ' as entered, with no wage multiplication; all three zero gives 0.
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

                .Exento = 0.00R
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Paternity leave "02P": a captured Cap1 is taken as the amount, while the derived path pays
    ''' DPXP days at the daily wage and stores the days in Cap1, so Cap1 means an amount in one
    ''' branch and days in the other.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        With mCONCEPTOS("02P")


            Try
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    ' For example, 5 DPXP days with SueldoDiario 300 gives 1500; the extra
                    ' collection parameters are not read here.
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0.00R
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
            End Try
        End With
    End Function
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Commissions "03" follow the same first-nonzero capture rule as "02"; an uncaptured item
        ' keeps its prior Total and is fully taxed.
        With mCONCEPTOS("03")

            Try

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
                .Exento = 0.00R
                .Gravado = .Total - .Exento

            Catch ex As Exception
                MessageBox.Show("p_03_Comisiones : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_03A_CompensacionExtra(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Extra compensation "03A" takes Cap1 as the amount when captured, even when Cap1 is zero;
        ' otherwise the prior Total stays and is all taxable.
        With mCONCEPTOS("03A")
            Try


                If .Capturado Then
                    .Total = .Cap1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_03A_CompensacionExtra: " & ex.Message)
            End Try
        End With
    End Function

    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    Public Function p_04_FondoAhorroDic(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept "04" multiplies the captured Cap1 by the global CuartosExtras parameter; for
        ' example, Cap1 1000 with a parameter of 0.5 gives 500, and an uncaptured item keeps its
        ' Total.
        With mCONCEPTOS("04")
            Try


                If .Capturado Then
                    .Total = .Cap1 * MOD_GLOBAL.gPARAMS02.CuartosExtras
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_04_FondoAhorroDic : " & ex.Message)
            End Try
        End With
    End Function

    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Pending-days concept "05" pays DPEND days at the daily wage and adds those days to the
        ' net days in DNETO, so running it twice in one calculation adds the days to DNETO twice.
        With mCONCEPTOS("05")

            Try


                If .Capturado Then
                    ' Captured days replace DPEND before they are added to DNETO, which keeps the
                    ' two counts the same.
                    mCONCEPTOS("DPEND").Total = .Cap1
                    mCONCEPTOS("DNETO").Total += mCONCEPTOS("DPEND").Total
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' The movement date must fall within the prior period's start and end dates,
                    ' both inclusive, for the pending days to be recounted from dates.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And
                     mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' Days run from the movement date to the current period's first day; for
                        ' example, a movement on the 10th and a period starting on the 16th gives
                        ' 6 days.
                        mCONCEPTOS("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after the period start gives a negative difference,
                        ' which is clamped to zero so the pay is never negative.
                        If mCONCEPTOS("DPEND").Total < 0 Then
                            mCONCEPTOS("DPEND").Total = 0
                        End If
                        .Cap1 = mCONCEPTOS("DPEND").Total
                        .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                    Else
                        ' Outside the prior period the DPEND already present is paid unchanged.
                        .Cap1 = mCONCEPTOS("DPEND").Total
                        .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                    mCONCEPTOS("DNETO").Total += mCONCEPTOS("DPEND").Total

                Else
                    ' Every other worker is paid whatever DPEND already holds, which may be zero.
                    .Cap1 = mCONCEPTOS("DPEND").Total
                    .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS("DNETO").Total += mCONCEPTOS("DPEND").Total

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_05_DiasPendientes : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Absences "06" produce a negative amount so that they reduce income; DAUS holds the absent
    ''' days.
    ''' </summary>
    Public Function p_06_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS("06")

            Try

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days overwrite DAUS; for example, 2 days × 300 gives -600,
                        ' while Cap2 or Cap3 are stored with the sign they were entered with.
                        mCONCEPTOS("DAUS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' Without capture, DAUS days are recorded in Cap1 and charged as a negative
                    ' amount, so zero DAUS gives zero.
                    .Cap1 = mCONCEPTOS("DAUS").Total
                    .Total = mCONCEPTOS("DAUS").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Total = .Total
                .Exento = 0.00R
                ' Gravado follows the negative total, which lowers taxable income by the
                ' deduction.
                .Gravado = .Total - .Exento

            Catch ex As Exception
                MessageBox.Show("p_06_Faltas : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Unpaid leave "06A" mirrors absences: days in DIPE are charged negatively at the daily wage,
    ''' and a captured Cap1 overwrites DIPE.
    ''' </summary>
    Public Function p_06A_PermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS("06A")

            Try

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIPE").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIPE").Total
                    ' For example, 3 DIPE days × 250 gives -750, with Cap1 set to 3.
                    .Total = mCONCEPTOS("DIPE").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Total = .Total
                .Exento = 0.00R
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_06_PermisoSinGoce : " & ex.Message)
            End Try
        End With
    End Function

    '*****************************************************************************************************************
    Public Function p_06B_PermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Paid leave "06B" uses the same capture rules with days in DICG, but the amount stays
        ' positive because the leave is paid.
        With mCONCEPTOS("06B")

            Try

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DICG").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DICG").Total
                    ' For example, 2 DICG days × 300 gives 600.
                    .Total = mCONCEPTOS("DICG").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0.00R
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_06B_PermisoConGoce : " & ex.Message)
            End Try
        End With
    End Function
    '*****************************************************************************************************************
    Public Function p_06C_Suspension(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                ByVal mPERIODO As CLS_PERIODO,
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Suspension "06C" always charges Cap1 days negatively when captured, even when Cap1 is
        ' zero, and copies those days into DIASS; otherwise DIASS drives Cap1 and the charge.
        With mCONCEPTOS("06C")

            Try


                If .Capturado Then
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    mCONCEPTOS("DIASS").Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0.00R
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_06C_Suspension : " & ex.Message)
            End Try
        End With
    End Function
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    Public Function p_07_IncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' General disability is stored under key "02B" with day count DINCAP and is deducted as a
        ' negative amount, with the same capture rules as the other day-based deductions.
        With mCONCEPTOS("02B")

            Try


                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Total = .Total
                .Exento = 0.00R
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_07_IncapacidadGeneral : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_07B_IncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Maternity disability writes key "02C" and uses DIASM days as a negative charge at the
        ' daily wage.
        With mCONCEPTOS("02C")


            Try
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Total = .Total
                .Exento = 0.00R
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_07B_IncapacidadMaternidad : " & ex.Message)
            End Try
        End With
    End Function

    Public Function p_07C_IncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Occupational-risk disability writes key "02D" and uses DIAST days as a negative charge;
        ' for example, 4 days × 300 gives -1200.
        With mCONCEPTOS("02D")


            Try

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Total = .Total
                .Exento = 0.00R
                .Gravado = .Total - .Exento
            Catch ex As Exception
                MessageBox.Show("p_07C_IncapacidadRiesgo : " & ex.Message)
            End Try
        End With
    End Function

#End Region

#Region "Formulas de PERCEPCIONES DOBLES"
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    '******************************************************************************************************
    'formula para el manejo de horas extras para percepciones dobles
    Public Overridable Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Overtime for double-pay payrolls: hours, holidays and rest days from the overtime
        ' entries are summed per week, and each week that is not truncated is paid through the
        ' helper functions, with results added to concepts 10, 11, 17, 18 and their exempt
        ' counterparts; when the overtime collection is Nothing nothing is computed.
        If mCONCEPTOSHrs Is Nothing = False Then
            Try
                With mCONCEPTOS
                    ' Only 10, EX10 and 11 are zeroed here; 17, 18, EX17, EX18, PGR1 and EXEN are
                    ' added to from their current values, so another run in the same calculation
                    ' would add to them again.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0

                    Dim mCONCEPTOSHRS_AUX As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim mCONCEPTOSHRS_ACTUAL As CLS_TIEMPoEXTRA
                    Dim mCONCEPTOSHRS_AUX_ACTUAL As CLS_TIEMPoEXTRA
                    Dim mSEM1 As Integer

                    ' Grouping relies on entries of the same week being consecutive: a change of
                    ' week number starts a new accumulator, while the same week as the previous
                    ' entry is looked up in the auxiliary collection by its week text.
                    For Each mCONCEPTOSHRS_ACTUAL In mCONCEPTOSHrs

                        If mCONCEPTOSHRS_ACTUAL.Semana <> mSEM1 Then
                            mCONCEPTOSHRS_AUX_ACTUAL = New CLS_TIEMPoEXTRA
                            ' The week number as text is the accumulator's key in the auxiliary
                            ' collection.
                            mCONCEPTOSHRS_AUX_ACTUAL.ClaveConcepto = mCONCEPTOSHRS_ACTUAL.Semana.ToString
                        Else
                            mCONCEPTOSHRS_AUX_ACTUAL = mCONCEPTOSHRS_AUX(mCONCEPTOSHRS_ACTUAL.Semana.ToString)
                        End If

                        mCONCEPTOSHRS_AUX_ACTUAL.DescansoActuales += mCONCEPTOSHRS_ACTUAL.DescansoActuales
                        mCONCEPTOSHRS_AUX_ACTUAL.DescansoAnteriores += mCONCEPTOSHRS_ACTUAL.DescansoAnteriores
                        mCONCEPTOSHRS_AUX_ACTUAL.DescansoTotal += mCONCEPTOSHRS_ACTUAL.DescansoTotal

                        mCONCEPTOSHRS_AUX_ACTUAL.FestivoActual += mCONCEPTOSHRS_ACTUAL.FestivoActual
                        mCONCEPTOSHRS_AUX_ACTUAL.FestivoAnteriores += mCONCEPTOSHRS_ACTUAL.FestivoAnteriores
                        mCONCEPTOSHRS_AUX_ACTUAL.FestivoTotal += mCONCEPTOSHRS_ACTUAL.FestivoTotal

                        mCONCEPTOSHRS_AUX_ACTUAL.HorasExtraActuales += mCONCEPTOSHRS_ACTUAL.HorasExtraActuales
                        mCONCEPTOSHRS_AUX_ACTUAL.HorasExtraAnteriores += mCONCEPTOSHRS_ACTUAL.HorasExtraAnteriores
                        mCONCEPTOSHRS_AUX_ACTUAL.HorasExtraTotales += mCONCEPTOSHRS_ACTUAL.HorasExtraTotales

                        mCONCEPTOSHRS_AUX_ACTUAL.ClavePeriodo = mCONCEPTOSHRS_ACTUAL.ClavePeriodo
                        mCONCEPTOSHRS_AUX_ACTUAL.Semana = mCONCEPTOSHRS_ACTUAL.Semana
                        ' One truncated entry marks the whole week as truncated, and truncated
                        ' weeks are then left out of payment.
                        mCONCEPTOSHRS_AUX_ACTUAL.IsSemanaTrunca = mCONCEPTOSHRS_AUX_ACTUAL.IsSemanaTrunca Or mCONCEPTOSHRS_ACTUAL.IsSemanaTrunca

                        ' The accumulator is added only when it is created; later entries of the
                        ' same week change the object already in the collection.
                        If mCONCEPTOSHRS_ACTUAL.Semana <> mSEM1 Then mCONCEPTOSHRS_AUX.Add(mCONCEPTOSHRS_AUX_ACTUAL)
                        mSEM1 = mCONCEPTOSHRS_ACTUAL.Semana
                    Next

                    For Each mCONCEPTOSHRS_ACTUAL In mCONCEPTOSHRS_AUX

                        Dim mFACTOR_DIAS = 1.0R
                        ' The weekly threshold is 9 hours at a day factor of 1.
                        Dim decanso = CInt(9 * mFACTOR_DIAS)
                        ' Up to 9 weekly hours are double and the rest triple; for example, 12
                        ' hours gives 9 double and 3 triple, and 7 hours gives 7 double and 0
                        ' triple.
                        mCONCEPTOSHRS_ACTUAL.HorasExtraDobles += IIf(mCONCEPTOSHRS_ACTUAL.HorasExtraActuales >= decanso, decanso, mCONCEPTOSHRS_ACTUAL.HorasExtraActuales)
                        mCONCEPTOSHRS_ACTUAL.HorasExtraTriples += IIf(mCONCEPTOSHRS_ACTUAL.HorasExtraActuales >= decanso, mCONCEPTOSHRS_ACTUAL.HorasExtraActuales - decanso, 0)

                        If mCONCEPTOSHRS_ACTUAL.IsSemanaTrunca = False Then

                            Dim mRESULTADOS_ACT() As Double
                            Dim mRESULTADOS_EXE() As Double
                            Dim mRESULTADOS_FES() As Double
                            Dim mRESULTADOS_DES() As Double
                            ' Each helper returns an array in which index 0 is the amount, index 1
                            ' is the exempt part and index 2 is added to PGR1; the current
                            ' Exento_UMA of the concept is passed in.
                            mRESULTADOS_ACT = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mCONCEPTOSHRS_ACTUAL.HorasExtraDobles, 0, CInt(mFACTOR_DIAS), .Item("10").Exento_UMA)
                            .Item("10").Cap1 += mCONCEPTOSHRS_ACTUAL.HorasExtraDobles
                            .Item("10").Total += mRESULTADOS_ACT(0)

                            .Item("EX10").Total += mRESULTADOS_ACT(1)
                            .Item("PGR1").Total += mRESULTADOS_ACT(2)

                            .Item("10").Exento += mRESULTADOS_ACT(1)
                            ' Gravado is recomputed from running totals after each week, so it
                            ' stays consistent with the accumulated amount and exemption.
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' Triple hours return no exempt part, and concept 11 is reset to fully
                            ' taxable after each week.
                            mRESULTADOS_EXE = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mCONCEPTOSHRS_ACTUAL.HorasExtraTriples)
                            .Item("11").Cap1 += mCONCEPTOSHRS_ACTUAL.HorasExtraTriples
                            .Item("11").Total += mRESULTADOS_EXE(0)
                            .Item("PGR1").Total += mRESULTADOS_EXE(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' Holiday pay uses only the current holiday count and adds its exempt
                            ' part both to EX17 and to 17's own Exento.
                            mRESULTADOS_FES = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOSHRS_ACTUAL.FestivoActual, 0, mFACTOR_DIAS, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += mCONCEPTOSHRS_ACTUAL.FestivoActual
                            .Item("17").Total += mRESULTADOS_FES(0)
                            .Item("EX17").Total += mRESULTADOS_FES(1)
                            .Item("PGR1").Total += mRESULTADOS_FES(2)
                            .Item("17").Exento += mRESULTADOS_FES(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento


                            ' Rest-day pay works the same way for concept 18 and EX18, using the
                            ' current rest-day count.
                            mRESULTADOS_DES = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOSHRS_ACTUAL.DescansoActuales, 0, mFACTOR_DIAS, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += mCONCEPTOSHRS_ACTUAL.DescansoActuales
                            .Item("18").Total += mRESULTADOS_DES(0)
                            .Item("EX18").Total += mRESULTADOS_DES(1)
                            .Item("PGR1").Total += mRESULTADOS_DES(2)
                            .Item("18").Exento += mRESULTADOS_DES(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If
                    Next

                    ' After all weeks, the three exempt totals are added to EXEN, the overall
                    ' exempt total.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Pays triple-time hours at three times the hourly wage, taken as SueldoDiario / 8; for
    ''' example, a daily wage of 400 gives 50 per hour and 150 per triple hour, so 3 hours gives
    ''' 450.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' The array has four elements; index 0 holds the amount, index 2 repeats it for PGR1, and
        ' index 1 stays 0 because triple hours carry no exempt part.
        Dim mRESULTADOS(3) As Double
        With mTRABAJADOR
            Try
                mRESULTADOS(0) = ((.SueldoDiario / 8) * 3) * Horas
                mRESULTADOS(2) = mRESULTADOS(0)
                mRESULTADOS(2) = mRESULTADOS(0)
                ' The array is returned only when the calculation succeeds; if an error occurs
                ' first, the function returns Nothing and the caller's indexing fails inside its
                ' own Try.
                SUB_HORAS_EXTRAS_TRIPLES_01_ = mRESULTADOS

            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function

#End Region

End Class
