' Computes payroll earning concepts for one worker in one period by reading and writing entries of
' a concept collection that is keyed by short codes. Most methods take a captured value when the
' concept is flagged as captured: Cap1 is either days or a quantity, and Cap2 or Cap3 is a direct
' amount. Otherwise they derive the total from a companion day-count concept multiplied by the
' worker's daily salary. Day-count entries such as DVIG, DAUS or DPEND must already hold values
' before the matching method runs, and p_01C reads the DVIG value that p_01_Sueldo may overwrite.
' Accumulators such as PGR1 and EXEN are only added to, never cleared. Every exception is shown in
' a message box and swallowed, and the As Object methods return Nothing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.I_FORMULARIO
Partial Public Class CLS_GARDAZO
    Implements I_FORMULARIO
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String) As Object
        'modo = N -> Nomina tiene validaciones para sueldos vigentes y movimientos
        'modo = A -> Aguinaldos no tiene validaciones para sueldos vigentes y movimientos
        Try
            With mTRABAJADOR
                ' In this nested With, each leading dot resolves against mCONCEPTOS, the innermost
                ' target, so worker fields are reached through the explicit mTRABAJADOR name.
                With (mCONCEPTOS)
                    ' Order of precedence: captured 01, then captured DVIG, then uncaptured.
                    ' Within captured 01, a nonzero Cap1 (days) wins over Cap2 (an amount). For
                    ' example, Cap1 = 7 with SueldoDiario = 300 gives Total 2100 and sets
                    ' DVIG.Total to 7.
                    If (.Item("01").Capturado) Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Writing the captured days into DVIG keeps the day concept in step
                            ' with the captured figure, so later readers of DVIG.Total, such as
                            ' p_01C, see the same days.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = (.Item("01").Cap1 * mTRABAJADOR.SueldoDiario)

                        ' Cap2 is taken as a finished amount and is not multiplied by the salary;
                        ' it is used only when Cap1 is zero.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2

                        Else
                            .Item("01").Total = 0

                        End If
                    ElseIf (.Item("DVIG").Capturado = True) Then
                        ' A captured DVIG supplies the day count, and that count is copied into
                        ' Cap1 so the earning shows the days it was paid for.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = (.Item("01").Cap1 * mTRABAJADOR.SueldoDiario)
                    Else
                        ' Cap1 is set from DVIG before branching, so it holds DVIG.Total even when
                        ' the total below comes from the validity calculation instead of days ×
                        ' salary.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        'CALCULA SUELDO POR VIGENCIAS
                        mTRABAJADOR.LoadKardexBasico()
                        ' VB's And does not short-circuit, so the validation query runs even when
                        ' modo is "A"; only its combination with modo = "N" picks the validity
                        ' branch.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then

                            ' This call must come first because the next line reads
                            ' vig_sueldo_diario, which is taken as the whole amount for the period
                            ' and is not multiplied by days.
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())

                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            .Item("01").Total = (.Item("01").Cap1 * mTRABAJADOR.SueldoDiario)
                        End If
                    End If
                    ' Exento is fixed at 0, so Gravado always equals Total for the base salary.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' PGR1 is only added to, so running this method twice on the same collection
                    ' counts the 01 total twice.
                    .Item("PGR1").Total += .Item("01").Total

                End With
            End With
        Catch ex As Exception
            ' Exceptions are reported and swallowed; any totals assigned before the failure remain
            ' in the collection.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
  
  
    ''' <summary>
    ''' Unlike concept 01, a captured Cap1 here is the amount itself. When it is not captured, a
    ''' value is computed only for CategoriaFactor "S"; otherwise Total keeps whatever it held.
    ''' Nothing is added to PGR1.
    ''' </summary>
    Public Function p_01C_Sueldo_Contingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal modo As String) As Object
        'modo = N -> Nomina tiene validaciones para sueldos vigentes y movimientos
        'modo = A -> Aguinaldos no tiene validaciones para sueldos vigentes y movimientos
        Try
            With mTRABAJADOR
                With (mCONCEPTOS)

                    If (.Item("01C").Capturado) Then
                        .Item("01C").Total = .Item("01C").Cap1
                    ElseIf mTRABAJADOR.CategoriaFactor = "S" Then
                        ' Uses DVIG.Total as days, so it reflects days captured through
                        ' p_01_Sueldo if that ran first; for example, 15 days × 250 gives 3750.
                        .Item("01C").Total = (mTRABAJADOR.SueldoDiario * .Item("DVIG").Total)
                    End If
                    .Item("01C").Exento = 0
                    .Item("01C").Gravado = .Item("01C").Total - .Item("01C").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01C_Sueldo_Contingencia : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only captured values are used: the first nonzero of Cap1, Cap2 or Cap3 is taken as the
    ''' amount. When the concept is not captured, Total is left untouched.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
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
                ' Runs in both paths, so Gravado is refreshed from the existing Total even when
                ' nothing was captured.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' A captured Cap1 is an amount, and Cap2 and Cap3 are ignored. Otherwise the days in DPXP are
    ''' paid at the daily salary; for example, 5 days × 400 gives 2000, and Cap1 records the 5 days.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pending days come from captured days (stored into DPEND), captured amounts, or an automatic
    ''' count. The count applies when the worker had no earnings in the previous period and the last
    ''' movement, "A" or "R", fell inside that previous period. Every other case pays the
    ''' DPEND.Total already present.
    ''' </summary>
    Public Function p_03_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("03")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPEND").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' VB's And and Or evaluate every operand, so all worker fields are read even
                    ' when the first test already fails.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                            ' DateDiff with DayOfYear counts whole days between the two dates. A
                            ' movement six days before the current period starts gives 6.
                            mCONCEPTOS.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' A movement on or after the current period start gives zero or a
                            ' negative count, which is clamped to 0 so no negative pay results.
                            If mCONCEPTOS.Item("DPEND").Total > 0 Then
                                mCONCEPTOS.Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            Else
                                mCONCEPTOS.Item("DPEND").Total = 0
                            End If

                            .Cap1 = mCONCEPTOS.Item("DPEND").Total
                            .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        Else
                            .Cap1 = mCONCEPTOS.Item("DPEND").Total
                            .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        .Cap1 = mCONCEPTOS.Item("DPEND").Total
                        .Total = mCONCEPTOS.Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_DiasPendientes : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a count multiplied by the global gPARAMS02.CuartosExtras rate, while Cap2 and Cap3
    ''' are direct amounts. When the concept is not captured, Total is kept as it was.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("04")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * gPARAMS02.CuartosExtras
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CuartosExtras : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Absences use the day-based pattern shared with 06A, 06B, 06C, 02B, 02C and 02D. Captured
    ''' Cap1 days are copied into the paired day concept (DAUS here) and paid at the daily salary.
    ''' Without capture, the paired concept's days feed Cap1 and Total; for example, 2 days × 300
    ''' gives 600. The result is positive and is not added to PGR1.
    ''' </summary>
    Public Function p_06_Faltas(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("06")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DAUS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DAUS").Total
                    .Total = mCONCEPTOS.Item("DAUS").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_Faltas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same day-based pattern, paired with the day concept DIPE: captured days are written to DIPE,
    ''' and otherwise DIPE's days are paid at the daily salary.
    ''' </summary>
    Public Function p_06A_PermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("06A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIPE").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIPE").Total
                    .Total = mCONCEPTOS.Item("DIPE").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_PermisoSinGoce : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same day-based pattern, paired with the day concept DICG.
    ''' </summary>
    Public Function p_06B_PermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("06B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DICG").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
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
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06B_PermisoConGoce : " & ex.Message)
        End Try
    End Function
   
    ''' <summary>
    ''' Same day-based pattern, paired with the day concept DSOL.
    ''' </summary>
    Public Function p_06C_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("06C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DSOL").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DSOL").Total
                    .Total = mCONCEPTOS.Item("DSOL").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06C_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 02B, not a 07 key, and pairs it with the day concept DINCAP, using the same
    ''' captured-days or stored-days logic as the absence methods.
    ''' </summary>
    Public Function p_07_IncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_IncapacidadGeneral : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 02C from or into the day concept DIASM, using the same day-based pattern.
    ''' </summary>
    Public Function p_07B_IncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07B_IncapacidadMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills concept 02D from or into the day concept DIAST, using the same day-based pattern.
    ''' </summary>
    Public Function p_07C_IncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario
                End If
                .Total = .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07C_IncapacidadRiesgo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Does nothing when no overtime collection is given. Otherwise it merges the records into one
    ''' entry per week, then for each full week pays double, triple, holiday (17) and rest-day (18)
    ''' time. Exempt parts go to the EX concepts and taxable parts to PGR1.
    ''' </summary>
    Public Overridable Function p_10_HorasExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mHORASEXTRAS As CLS_TIEMPoEXTRA
        Dim Reg As CLS_TIEMPoEXTRA
        Dim mHORASEXTRASCString As CLS_TIEMPoEXTRA_COLLECTION
        Dim Dobles() As Double
        Dim Triples() As Double
        Dim Festivo() As Double
        Dim Descanso() As Double
        Dim NumeroExentosUMA As Double

        Dim Semana As Integer

        If mCONCEPTOSHrs Is Nothing Then
        Else
            Try
                With mCONCEPTOS
                    ' Only the 10, EX10 and 11 totals are reset. Cap1 and Exento of 10 and 11, and
                    ' every 17, 18, EX17 and EX18 field, keep prior values and are added to below.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    mHORASEXTRASCString = New CLS_TIEMPoEXTRA_COLLECTION
                    For Each Reg In mCONCEPTOSHrs
                        ' A new weekly entry is started only when Semana differs from the previous
                        ' record's, so only consecutive records of the same week are merged.
                        If Reg.Semana <> Semana Then
                            mHORASEXTRAS = New CLS_TIEMPoEXTRA
                            mHORASEXTRAS.ClaveConcepto = Reg.Semana.ToString
                        Else
                            mHORASEXTRAS = mHORASEXTRASCString.Item(Reg.Semana.ToString)
                        End If
                        With mHORASEXTRAS
                            .DescansoActuales += Reg.DescansoActuales
                            .DescansoAnteriores += Reg.DescansoAnteriores
                            .DescansoTotal += Reg.DescansoTotal
                            .FestivoActual += Reg.FestivoActual
                            .FestivoAnteriores += Reg.FestivoAnteriores
                            .FestivoTotal += Reg.FestivoTotal
                            .HorasExtraActuales += Reg.HorasExtraActuales
                            .HorasExtraAnteriores += Reg.HorasExtraAnteriores
                            .HorasExtraTotales += Reg.HorasExtraTotales
                        End With
                        mHORASEXTRAS.ClavePeriodo = Reg.ClavePeriodo
                        mHORASEXTRAS.Semana = Reg.Semana
                        ' A week counts as truncated if any of its merged records is flagged.
                        mHORASEXTRAS.IsSemanaTrunca = mHORASEXTRAS.IsSemanaTrunca Or Reg.IsSemanaTrunca
                        ' The entry is added only when it was just created; otherwise it was
                        ' fetched from the collection and already sits there.
                        If Reg.Semana <> Semana Then mHORASEXTRASCString.Add(mHORASEXTRAS)
                        Semana = Reg.Semana
                    Next

                    For Each Reg In mHORASEXTRASCString
                        NumeroExentosUMA = 1
                        With Reg
                            ' The first 9 actual hours of the week are paid double and the rest
                            ' triple. For example, 12 hours gives 9 double and 3 triple. Hours
                            ' from previous periods are not split here.
                            .HorasExtraDobles += IIf(Reg.HorasExtraActuales >= 9, 9, Reg.HorasExtraActuales)
                            .HorasExtraTriples += IIf(Reg.HorasExtraActuales >= 9, Reg.HorasExtraActuales - 9, 0)
                        End With
                        ' Truncated weeks pay nothing for that week in any of the four concepts.
                        If Reg.IsSemanaTrunca Then

                        Else
                            ' The result array holds the total at index 0, the exempt part at 1
                            ' and the taxable part at 2, with one weekly exemption allowance
                            ' (NumeroExentosUMA = 1).
                            Dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Reg.HorasExtraDobles, 0, NumeroExentosUMA, mCONCEPTOS.Item("10").Exento_UMA)
                            With .Item("10")
                                .Cap1 += Reg.HorasExtraDobles
                                .Total += Dobles(0)
                            End With
                            .Item("EX10").Total += Dobles(1)
                            ' Only the taxable part goes to PGR1; the exempt part is tracked in
                            ' EX10 and in 10.Exento, so Gravado is Total minus the cumulative
                            ' exemption.
                            .Item("PGR1").Total += Dobles(2)
                            With .Item("10")
                                .Exento += Dobles(1)
                            End With
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' Triple hours are fully taxable: index 2 equals the total and
                            ' 11.Exento is forced to 0.
                            Triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Reg.HorasExtraTriples)
                            With .Item("11")
                                .Cap1 += Reg.HorasExtraTriples
                                .Total += Triples(0)
                            End With
                            .Item("PGR1").Total += Triples(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' Holiday results are used with the same index layout as the doubles,
                            ' and Cap1 accumulates the holiday hours.
                            Festivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, Reg.FestivoActual, 0, NumeroExentosUMA, mCONCEPTOS.Item("17").Exento_UMA)
                            With .Item("17")
                                .Cap1 += Reg.FestivoActual
                                .Total += Festivo(0)
                            End With
                            .Item("EX17").Total += Festivo(1)
                            .Item("PGR1").Total += Festivo(2)
                            With .Item("17")
                                .Exento += Festivo(1)
                            End With
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            ' Rest-day results follow the same layout, feeding 18, EX18 and PGR1.
                            Descanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, Reg.DescansoActuales, 0, NumeroExentosUMA, mCONCEPTOS.Item("18").Exento_UMA)
                            With .Item("18")
                                .Cap1 += Reg.DescansoActuales
                                .Total += Descanso(0)
                            End With
                            .Item("EX18").Total += Descanso(1)
                            .Item("PGR1").Total += Descanso(2)
                            With .Item("18")
                                .Exento += Descanso(1)
                            End With
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                    Next
                    ' EX17 and EX18 were not reset at the start, so any value they held before
                    ' this call is also added into EXEN.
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
    ''' Triple pay is the hourly rate (SueldoDiario / 8) × 3 × hours. For example, 400 / 8 = 50, ×3
    ''' = 150, × 3 hours = 450. Index 1 stays 0 and index 2 repeats the total as taxable. On an
    ''' exception it returns Nothing.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim mRES(3) As Double
        Try
            With mTRABAJADOR
                mRES(0) = ((.SueldoDiario / 8) * 3) * Horas
                mRES(2) = mRES(0)
                mRES(2) = mRES(0)
                Return mRES
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double pay is the hourly rate × 2 × hours. The exemption cap is 5 times the daily UMA (when
    ''' ExentoUMA is set) or the minimum wage, times nExentos. A worker at or below the minimum wage
    ''' is fully exempt; otherwise half the pay is exempt up to the cap. On an exception it returns
    ''' Nothing.
    ''' </summary>
    Public Overridable Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Dim mRES(3) As Double
        Dim Exenciones As Double
        Try
            With mTRABAJADOR
                ' IIf evaluates both parameters, and CDbl converts its Object result. For example,
                ' a cap value of 100 with nExentos 1 gives a limit of 500.
                Exenciones = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                mRES(0) = ((.SueldoDiario / 8) * 2) * Horas
                ' In the minimum-wage case, index 2 stays 0, so nothing taxable reaches PGR1 from
                ' these hours.
                If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mRES(1) = mRES(0)
                Else
                    ' Example with SueldoDiario 400 and 6 hours: the pay is 600 and half is 300.
                    ' With a limit of 500, 300 is exempt and 300 taxable. With a limit of 200, 200
                    ' is exempt and 400 taxable.
                    If mRES(0) / 2 <= Exenciones Then
                        mRES(1) = mRES(0) / 2
                        mRES(2) = mRES(0) / 2
                    Else
                        mRES(1) = Exenciones
                        mRES(2) = mRES(0) - Exenciones
                    End If
                End If
                Return mRES
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
  
   
End Class
