' Computes a set of payroll perceptions for one worker and one period, each public method reading
' and writing entries of the concepts collection by string key. Every method follows the same
' pattern. A captured value (Capturado/Cap1) takes priority over automatic calculation. Then
' Exento is set, and Gravado is derived as Total minus Exento. Several methods add their result
' into the running concepts "PGR1", "PGR2" or "EXEN", so those accumulators depend on the order
' and number of calls. The overtime method groups time records by week and calls the private
' helpers below, which return arrays of amounts. Each method catches its own errors and shows them
' in a message box, keeping any totals already written.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Array


Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO
#Region "Eventos del Periodo / 10 - 100"
    ''' <summary>
    ''' Computes pending days in "DPEND" and their pay in "05", in this order of priority: a
    ''' captured DPEND day count, then a captured 05 amount, then an automatic calculation that runs
    ''' only when Operacion trimmed is "N". The function has no Return, so callers get the default
    ''' value.
    ''' </summary>
    Public Function p_05_DiasPendientes( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
, ByVal Operacion As String)
        Try
            With mCONCEPTOS
                ' Both totals are reset first, so any path that sets nothing (for example, a
                ' captured zero, or a date outside the previous period) leaves them at 0 rather
                ' than at a prior run's value.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        ' 05 keeps the day count in Cap1 and the money amount in Total. For
                        ' example, 3 days at a SueldoDiario of 400 gives 05.Total 1200.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Reached only when DPEND is not captured. Here 05.Cap1 is taken directly as an
                ' amount, not as days.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    'PROCESOS AUTOMATICOS
                    If Operacion.Trim = "N" Then
                        ' Automatic case for a worker with no perception in the previous period
                        ' whose last movement is "A" or "R". This comparison does not trim
                        ' UltimoMovimiento, unlike the ElseIf below.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then


                            ' The movement date must fall inside the previous period, with both
                            ' bounds inclusive.
                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' Counts calendar days from the movement date to the start of the
                                ' current period. For example, a movement on the 10th and a period
                                ' starting on the 16th gives 6 days.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                                ' A movement dated after the period start gives a negative
                                ' difference, which is clipped to 0 days.
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Same calculation for a worker with no movement code, using the hire
                            ' date in place of the movement date.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then
                                    .Item("DPEND").Total = 0
                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If

                ' 05 is fully taxable, so Gravado always equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "06" from its captured amount when there is one. Otherwise it leaves the
    ''' incoming Total untouched, and in both cases the whole amount is treated as exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            With mCONCEPTOS

                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' Making Exento equal Total forces Gravado to zero whatever the amount.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "07": a captured amount replaces Total, and the result is fully taxable. Its Total
    ''' is added to "PGR1" without resetting PGR1, so each call adds it again.
    ''' </summary>
    Public Function p_07_CompensacionRET( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "08", handled exactly like 07: a captured amount wins, the Total is added into
    ''' "PGR1", and the whole amount is taxable.
    ''' </summary>
    Public Function p_08_CompensacionEXT( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "08A" tops concept "31" up to sixteen daily units, unless an amount was captured.
    ''' The result is added to "PGR2" and is fully taxable.
    ''' </summary>
    Public Function p_08A_CompensacionCCT( _
ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mSalarioMinimo As Double
        Try


            With mCONCEPTOS


                With mTRABAJADOR

                    ' Reset first, so when nothing is captured and concept 31 is zero, 08A ends at
                    ' 0.
                    mCONCEPTOS.Item("08A").Total = 0

                    .LoadKardexBasico()
                    If mCONCEPTOS.Item("08A").Capturado Then
                        mCONCEPTOS.Item("08A").Total = mCONCEPTOS.Item("08A").Cap1
                    Else
                        ' The daily base is UMA_Diario when AplicaUma is "SI", otherwise
                        ' SalarioMinimoDf. For example, a base of 200 × 16 gives 3200; with
                        ' 31.Total of 2500, 08A becomes 700. The result is not clipped, so a 31
                        ' total above the target gives a negative 08A.
                        mSalarioMinimo = CDbl(IIf(mCONCEPTOS.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 16
                        If mCONCEPTOS.Item("31").Total <> 0 Then
                            mCONCEPTOS.Item("08A").Total = mSalarioMinimo - mCONCEPTOS.Item("31").Total
                        End If
                    End If

                    ' PGR2 is accumulated, not reset here, so the order and repetition of calls
                    ' affect it.
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("08A").Total
                    mCONCEPTOS.Item("08A").Exento = 0
                    mCONCEPTOS.Item("08A").Gravado = mCONCEPTOS.Item("08A").Total - mCONCEPTOS.Item("08A").Exento
                End With


            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays overtime ("10", "11"), festive days ("17"), rest days ("18") and fixed overtime ("10C")
    ''' from the time-extra records, and does nothing when that collection is Nothing. The first
    ''' loop merges records into one object per week. The second loop prices each week and spends a
    ''' weekly exemption cap across the categories in a fixed order: doubles, festive, rest, then
    ''' fixed.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_( _
 ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs IsNot Nothing Then


            Try

                Dim mHExtrasCol As CLS_TIEMPoEXTRA_COLLECTION
                Dim JObjHr As CLS_TIEMPoEXTRA

                Dim mHorasExtras_PgoSemanal() As Double
                Dim mHorasExtrasTriples() As Double
                Dim mHorasFestivos() As Double
                Dim mDescansos() As Double
                Dim mHrsExtrasFijos() As Double
                Dim AcumExentos As Double
                Dim UMASemanal As Double
                Dim nExentos As Integer
                Dim nRegistros As Double
                Dim SemanaAnterior As Integer
                Dim nReg As Integer
                Dim gMontoGravable As Double


                With mPERIODO

                    With mCONCEPTOS

                        ' Only these three totals are reset. The Cap1 and Exento values of 10, and
                        ' the entries for 17, 18, 10C, EX17 and EX18, are added to with += and
                        ' keep whatever they held on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0
                        AcumExentos = 0
                        mHExtrasCol = New CLS_TIEMPoEXTRA_COLLECTION
                        nReg = 0
                        ' Grouping merges only consecutive records that share a Semana. The week
                        ' number as a string becomes the collection key.
                        For Each mHrsEx1 As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                            ' nReg counts raw records, not weeks. It is later passed to the
                            ' helpers as their nExentos argument.
                            nReg += 1
                            If mHrsEx1.Semana <> SemanaAnterior Then
                                JObjHr = New CLS_TIEMPoEXTRA
                                JObjHr.ClaveConcepto = mHrsEx1.Semana.ToString
                            Else
                                ' Same week as the previous record: fetch the group object already
                                ' added and keep summing into it.
                                JObjHr = mHExtrasCol.Item(mHrsEx1.Semana.ToString)
                            End If
                            With JObjHr
                                .DescansoActuales += mHrsEx1.DescansoActuales
                                .DescansoAnteriores += mHrsEx1.DescansoAnteriores
                                .DescansoTotal += mHrsEx1.DescansoTotal

                                .FestivoActual += mHrsEx1.FestivoActual
                                .FestivoAnteriores += mHrsEx1.FestivoAnteriores
                                .FestivoTotal += mHrsEx1.FestivoTotal
                                .HorasExtraActuales += mHrsEx1.HorasExtraActuales
                                .HorasExtraAnteriores += mHrsEx1.HorasExtraAnteriores

                                .HorasExtraTotales += mHrsEx1.HorasExtraTotales

                                .HorasExtra_fijas += mHrsEx1.HorasExtra_fijas
                                ' A week counts as truncated if any of its records is truncated.
                                .IsSemanaTrunca = .IsSemanaTrunca Or mHrsEx1.IsSemanaTrunca
                                .ClavePeriodo = mHrsEx1.ClavePeriodo
                                .Semana = mHrsEx1.Semana
                            End With
                            ' Only new group objects are added. Existing ones were already changed
                            ' in place through the key lookup.
                            If mHrsEx1.Semana <> SemanaAnterior Then mHExtrasCol.Add(JObjHr)

                            SemanaAnterior = mHrsEx1.Semana


                        Next
                        SemanaAnterior = 0
                        ' The daily base for the weekly cap is chosen by concept 10's Exento_UMA
                        ' flag. That same cap then limits 17, 18 and 10C, even though those
                        ' concepts pass their own flags to their helpers.
                        UMASemanal = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        For Each mHr1 As CLS_TIEMPoEXTRA In mHExtrasCol
                            ' Periods whose category starts with "Q" get 10 days, all others 5.
                            ' For example, a daily base of 100 gives a cap of 1000 or 500.
                            Dim isum As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' The cap is rebuilt for each week, so every week starts with its full
                            ' exempt allowance, which the four categories below then spend.
                            Dim SalarioMinimoSemanal As Double = UMASemanal * isum
                            ' The running exempt amount restarts whenever the week differs from
                            ' the last week processed.
                            If mHr1.Semana <> SemanaAnterior Then
                                AcumExentos = 0
                            End If
                            nRegistros = nReg
                            ' Hour threshold for double pay: 18 for "Q" categories, 9 otherwise.
                            nExentos = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                            ' Hours up to the threshold are doubles and any excess are triples.
                            ' For example, 12 hours with a threshold of 9 gives 9 doubles and 3
                            ' triples; 6 hours gives 6 doubles and 0 triples.
                            mHr1.HorasExtraDobles = mHr1.HorasExtraDobles + IIf(mHr1.HorasExtraActuales >= nExentos, nExentos, mHr1.HorasExtraActuales)
                            mHr1.HorasExtraTriples = mHr1.HorasExtraTriples + IIf(mHr1.HorasExtraActuales >= nExentos, mHr1.HorasExtraActuales - nExentos, 0)
                            ' Truncated weeks are skipped entirely: nothing is paid for them and
                            ' SemanaAnterior is not updated.
                            If Not mHr1.IsSemanaTrunca Then
                                'Horas Extras dobles  
                                mHorasExtras_PgoSemanal = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHr1.HorasExtraDobles, 0, CInt(nRegistros), AcumExentos, .Item("10").Exento_UMA)
                                ' The doubles helper returns the full pay in (0), the exempt part
                                ' in (1), the taxable part in (2) and the running exempt total in
                                ' (3).
                                .Item("10").Cap1 += mHr1.HorasExtraDobles
                                .Item("10").Total += mHorasExtras_PgoSemanal(0)
                                AcumExentos += mHorasExtras_PgoSemanal(3)
                                gMontoGravable = mHorasExtras_PgoSemanal(1)
                                ' If the exempt part reaches the remaining cap, only the cap is
                                ' exempt and the allowance is used up. In this branch nothing is
                                ' added to PGR1.
                                If gMontoGravable >= SalarioMinimoSemanal Then
                                    .Item("EX10").Total += SalarioMinimoSemanal
                                    .Item("10").Exento += SalarioMinimoSemanal
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    SalarioMinimoSemanal = 0
                                Else
                                    .Item("EX10").Total += mHorasExtras_PgoSemanal(1)
                                    .Item("PGR1").Total += mHorasExtras_PgoSemanal(2)
                                    .Item("10").Exento += mHorasExtras_PgoSemanal(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    SalarioMinimoSemanal -= mHorasExtras_PgoSemanal(1)
                                    SalarioMinimoSemanal = IIf(SalarioMinimoSemanal <= 0, 0, SalarioMinimoSemanal)

                                End If
                                'Horas extras Triples
                                mHorasExtrasTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHr1.HorasExtraTriples)
                                ' Triple hours are fully taxable: their pay goes to PGR1 and
                                ' 11.Exento is kept at 0.
                                .Item("11").Cap1 += mHr1.HorasExtraTriples
                                .Item("11").Total += mHorasExtrasTriples(0)
                                .Item("PGR1").Total += mHorasExtrasTriples(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                                'Horas Extras festivas/Descansos/Fijas 
                                mHorasFestivos = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHr1.FestivoActual, 0, nRegistros, AcumExentos, .Item("17").Exento_UMA)
                                ' The festive result is used as: index 0 is added to 17.Total,
                                ' index 3 is added to the running exempt total, and index 1 is the
                                ' candidate exempt amount.
                                .Item("17").Cap1 += mHr1.FestivoActual
                                .Item("17").Total += mHorasFestivos(0)
                                AcumExentos += mHorasFestivos(3)
                                gMontoGravable = mHorasFestivos(1)
                                ' Entered when the candidate reaches the remaining cap, or when
                                ' cap remains and there is festive pay for festive hours. With cap
                                ' left, the whole candidate becomes exempt and the cap is closed,
                                ' even if the candidate was smaller than the cap.
                                If gMontoGravable >= SalarioMinimoSemanal Or (SalarioMinimoSemanal > 0 And .Item("17").Total <> 0 And mHr1.FestivoActual > 0) Then
                                    If SalarioMinimoSemanal > 0 Then
                                        'Solo duplicamos , si es una nueva exención autorizada / aplicada
                                        .Item("EX17").Total += mHorasFestivos(1)
                                        .Item("17").Exento += mHorasFestivos(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SalarioMinimoSemanal = 0
                                    ElseIf .Item("17").Total <> 0 And gMontoGravable > 0 Then
                                        .Item("EX17").Total += 0
                                        .Item("17").Exento += 0
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SalarioMinimoSemanal = 0
                                    End If
                                Else
                                    ' Here the candidate is below the cap. A zero candidate
                                    ' changes nothing. Otherwise it is exempted and subtracted
                                    ' from the cap, so 120 against a cap of 500 leaves 380.
                                    If gMontoGravable = 0 Then
                                        If .Item("17").Total <> 0 And gMontoGravable > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            SalarioMinimoSemanal = 0
                                        End If
                                    Else

                                        .Item("EX17").Total += gMontoGravable
                                        .Item("17").Exento += gMontoGravable
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        SalarioMinimoSemanal -= gMontoGravable
                                        SalarioMinimoSemanal = IIf(SalarioMinimoSemanal <= 0, 0, SalarioMinimoSemanal)
                                    End If
                                End If

                                ' The rest-day result is used the same way, except that the
                                ' comparison below uses index 3 (the running exempt total) while
                                ' the amount exempted is either the cap or index 1.
                                mDescansos = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHr1.DescansoActuales, 0, nRegistros, AcumExentos, .Item("18").Exento_UMA)
                                .Item("18").Cap1 += mHr1.DescansoActuales
                                .Item("18").Total += mDescansos(0)
                                AcumExentos += mDescansos(3)
                                gMontoGravable = mDescansos(3)
                                ' For example, a cap of 300 and a compared value of 350 exempts
                                ' 300 and closes the cap.
                                If gMontoGravable >= SalarioMinimoSemanal And SalarioMinimoSemanal > 0 Then
                                    'Solo duplicamos , si es una nueva exención autorizada / aplicada
                                    .Item("EX18").Total += SalarioMinimoSemanal
                                    .Item("18").Exento += SalarioMinimoSemanal
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SalarioMinimoSemanal = 0
                                ElseIf gMontoGravable > 0 And SalarioMinimoSemanal > 0 And gMontoGravable < SalarioMinimoSemanal Then
                                    .Item("EX18").Total += mDescansos(1)
                                    .Item("18").Exento += mDescansos(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SalarioMinimoSemanal -= mDescansos(1)
                                    SalarioMinimoSemanal = IIf(SalarioMinimoSemanal <= 0, 0, SalarioMinimoSemanal)
                                ' Cap already spent but the rest-day pay is nonzero: only Gravado
                                ' is refreshed, and the cap stays 0.
                                ElseIf .Item("18").Total <> 0 And gMontoGravable >= 0 Then
                                    .Item("EX18").Total += 0
                                    .Item("18").Exento += 0
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    SalarioMinimoSemanal = 0
                                End If
                                ' Fixed overtime adds its index 1 to the running total. Its exempt
                                ' amount is recorded in EX10, shared with the double hours, and in
                                ' 10C.Exento.
                                mHrsExtrasFijos = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, mHr1.HorasExtra_fijas, 0, CInt(nRegistros), AcumExentos, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += mHr1.HorasExtra_fijas
                                .Item("10C").Total += mHrsExtrasFijos(0)
                                AcumExentos += mHrsExtrasFijos(1)
                                gMontoGravable = mHrsExtrasFijos(1)
                                If gMontoGravable >= SalarioMinimoSemanal And SalarioMinimoSemanal > 0 Then
                                    'Solo duplicamos , si es una nueva exención autorizada / aplicada
                                    .Item("EX10").Total += SalarioMinimoSemanal
                                    .Item("10C").Exento += SalarioMinimoSemanal
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SalarioMinimoSemanal = 0
                                ElseIf gMontoGravable > 0 And SalarioMinimoSemanal > 0 And gMontoGravable < SalarioMinimoSemanal Then
                                    .Item("EX10").Total += mHrsExtrasFijos(1)
                                    .Item("10C").Exento += mHrsExtrasFijos(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SalarioMinimoSemanal -= mHrsExtrasFijos(1)
                                    SalarioMinimoSemanal = IIf(SalarioMinimoSemanal <= 0, 0, SalarioMinimoSemanal)
                                ElseIf .Item("10C").Total <> 0 And gMontoGravable >= 0 Then
                                    .Item("EX10").Total += 0
                                    .Item("10C").Exento += 0
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    SalarioMinimoSemanal = 0
                                End If
                                ' Marks this week as processed, so the next different week resets
                                ' the running exempt total.
                                SemanaAnterior = mHr1.Semana
                            End If
                        Next
                        With mCONCEPTOS

                            ' EXEN accumulates the three exempt totals. Because EX17 and EX18 are
                            ' not reset in this method, their incoming values are included as
                            ' well.
                            .Item("EXEN").Total += .Item("EX10").Total
                            .Item("EXEN").Total += .Item("EX17").Total
                            .Item("EXEN").Total += .Item("EX18").Total
                        End With

                    End With

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)

            End Try
        End If

    End Function


    ''' <summary>
    ''' Prices triple hours at three times the hourly rate, taken as SueldoDiario / 8. The
    ''' four-element array returns the pay in (0) and the same value as the taxable part in (2),
    ''' while (1) and (3) stay 0. For example, 400 / 8 × 3 × 3 hours = 450. Zero or negative hours
    ''' give all zeros. After an exception the function returns Nothing, so the caller's indexing
    ''' throws into the caller's own handler.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim MontoExtrasTriples(3) As Double

        With mTRABAJADOR
            Try
                If Horas > 0 Then
                    MontoExtrasTriples(0) = (.SueldoDiario / 8) * 3 * Horas
                    MontoExtrasTriples(2) = MontoExtrasTriples(0)
                    MontoExtrasTriples(2) = MontoExtrasTriples(0)
                End If
                Return MontoExtrasTriples


            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)

            End Try
        End With
    End Function
    ''' <summary>
    ''' Prices double hours at SueldoDiario / 8 × 2 × hours and splits the result into exempt (1),
    ''' taxable (2) and running exempt total (3). Index 4 is never set. For example, 400 / 8 × 2 × 9
    ''' hours = 900.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim MontoExtrasDobles(4) As Double

        Dim UMADiario As Double
        Dim SalarioMinimoSemanal As Double
        With mTRABAJADOR
            Try
                With mPERIODO
                    If Horas > 0 Then
                        ' The daily base is chosen by the caller's flag. The cap uses 10 days for
                        ' "Q" categories and 5 otherwise, matching the caller.
                        UMADiario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim isum As Double = IIf(Mid(.Categoria, 1, 1) = "Q", 10, 5)
                        SalarioMinimoSemanal = UMADiario * isum
                        MontoExtrasDobles(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' This test compares against SalarioMinimoDf whatever the flag says. A
                        ' worker paid at or below it has the whole pay exempt and 0 taxable.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                            MontoExtrasDobles(1) = MontoExtrasDobles(0)
                            MontoExtrasDobles(3) = MontoExtrasDobles(0)
                        ElseIf MontoExtrasDobles(0) / 2 <= SalarioMinimoSemanal Then
                            MontoExtrasDobles(1) = MontoExtrasDobles(0) / 2
                            MontoExtrasDobles(2) = MontoExtrasDobles(0) / 2
                            MontoExtrasDobles(3) = MontoExtrasDobles(0) / 2
                        Else
                            ' Half the pay exceeds the cap: only the cap is exempt and the rest of
                            ' the full pay is taxable.
                            MontoExtrasDobles(1) = SalarioMinimoSemanal
                            MontoExtrasDobles(2) = MontoExtrasDobles(0) - SalarioMinimoSemanal
                            MontoExtrasDobles(3) = SalarioMinimoSemanal
                        End If
                        ' El que sobra es gravado
                        If AcumEx + MontoExtrasDobles(3) > SalarioMinimoSemanal Then
                            MontoExtrasDobles(1) = SalarioMinimoSemanal - AcumEx
                            If MontoExtrasDobles(1) < 0 Then
                                MontoExtrasDobles(1) = 0
                            End If
                            MontoExtrasDobles(3) = SalarioMinimoSemanal
                        Else
                            MontoExtrasDobles(3) = AcumEx + MontoExtrasDobles(3)
                        End If
                    End If
                End With
                Return MontoExtrasDobles

            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

            End Try
        End With
    End Function
    ''' <summary>
    ''' Prices fixed overtime at SueldoDiario / 7 × 2 × hours with the same three-way split as the
    ''' doubles helper. The cap is always five daily units whatever the category, and no
    ''' running-total limit is applied. For example, 350 / 7 × 2 × 4 hours = 400, and half of that
    ''' (200) against a cap of 500 gives 200 exempt and 200 taxable.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim MontoExtrasDobles(4) As Double

        Dim SalarioMinimoOMG As Double
        With mTRABAJADOR
            Try


                If Horas > 0 Then

                    SalarioMinimoOMG = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5

                    MontoExtrasDobles(0) = (.SueldoDiario / 7) * 2 * Horas
                    ' As in the doubles helper, this compares against SalarioMinimoDf regardless
                    ' of ExentoUMA. At or below it, the whole amount is exempt.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        MontoExtrasDobles(1) = MontoExtrasDobles(0)
                        MontoExtrasDobles(3) = MontoExtrasDobles(0)
                    ElseIf MontoExtrasDobles(0) / 2 <= SalarioMinimoOMG Then
                        MontoExtrasDobles(1) = MontoExtrasDobles(0) / 2
                        MontoExtrasDobles(2) = MontoExtrasDobles(0) / 2
                        MontoExtrasDobles(3) = MontoExtrasDobles(0) / 2
                    Else
                        MontoExtrasDobles(1) = SalarioMinimoOMG
                        MontoExtrasDobles(2) = MontoExtrasDobles(0) - SalarioMinimoOMG
                        MontoExtrasDobles(3) = SalarioMinimoOMG
                    End If
                End If
                Return MontoExtrasDobles


            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)

            End Try
        End With
    End Function

#End Region

End Class
