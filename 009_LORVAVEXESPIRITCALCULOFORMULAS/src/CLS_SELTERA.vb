' Computes payroll concept amounts for one worker in one period, writing each result into the
' shared concept collection under its concept code. Each public method reads a concept's captured
' inputs (Capturado, Cap1, Cap2, Cap3), sets its Total, then splits it into Exento and Gravado,
' where Gravado = Total − Exento. Several methods also add to running accumulators held in the
' same collection: PGR1, EXEN and DVIG. Because of these, each method must run once per
' calculation and in a set order; for example, p_02 reads the DVIG days that p_01 leaves behind.
' Errors are caught and shown in a message box instead of being passed to the caller.
Imports System.Windows.Forms

Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO

#Region "PAGINA1"

    ''' <summary>
    ''' Base salary. The result goes only into the collection; the function itself returns nothing.
    ''' If Cap1 is captured, it counts days paid at SueldoDiario. For example, a SueldoDiario of 300
    ''' and a Cap1 of 7 give a Total of 2100 and set DVIG to 7. If Cap2 is captured, it is taken as
    ''' a ready amount.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal modo As String) As Object
        Try

            ' Inside the nested With blocks, ".Item" binds to the innermost one, mCONCEPTOS, so
            ' the worker and the period are always referenced by name.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 Then
                                .Item("DVIG").Total() = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        ' When salary was not captured but the DVIG days were, those days drive
                        ' the salary at the daily wage.
                        ElseIf .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' With nothing captured, Cap1 takes whatever DVIG already holds before
                            ' the kardex is loaded. The validity check below depends on that load.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And does not short-circuit, so
                            ' GetValidaSueldosVigenciaMovimiento runs even when modo is not "N".
                            ' The per-period wage is read from vig_sueldo_diario only after
                            ' MovimientoEnPeriodoActualVigenciasSueldoDiario has been called.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else

                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If

                        ' Salary is fully taxable, so Gravado always equals Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Seventh-day pay. It must run after p_01, because it reads DVIG and then adds its own days to
    ''' it. Any nonzero Cap value counts as true.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 Then
                        ' A captured Cap1 is paid at the daily wage and is also counted into
                        ' DVIG. Cap2 and Cap3 are used only as amounts.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from DVIG times the constant. For example,
                    ' a DVIG of 6 gives a Cap1 of about 1.0, which pays 300 at a SueldoDiario of
                    ' 300 and raises DVIG to about 7.
                    Dim dvig = mCONCEPTOS.Item("DVIG").Total
                    .Cap1 = dvig * (0.16666666666666674)
                    .Total = .Cap1 * (mTRABAJADOR.SueldoDiario)
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If

                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave. A captured Cap1 is used directly as the amount. Otherwise the days in DPXP
    ''' are paid at the daily wage, so 5 days at 300 gives 1500. Unlike concepts 03 to 08, this one
    ''' adds nothing to PGR1.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 Then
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
    ''' Commissions. The first nonzero value among Cap1, Cap2 and Cap3 becomes Total. If all three
    ''' are zero, Total keeps the value it already had, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 Then : .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 Then : .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 Then : .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 only accumulates, so calling this method twice in one calculation would
                ' count the commission twice.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a count multiplied by the global CuartosExtras rate, and Cap2 is an extra amount
    ''' added on top. For example, 4 at a rate of 50 plus a Cap2 of 20 gives 220. If the concept is
    ''' not captured, Total is left unchanged.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then : .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras) + .Item("04").Cap2
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days. DPEND holds the day count and concept 05 holds the amount paid at the daily
    ''' wage.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' DPEND is cleared first so that a count from an earlier run cannot carry over.
                ' Concept 05 is not cleared, so it keeps its old value when neither branch below
                ' sets it.
                .Item("DPEND").Total = 0

                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else

                    ' The days are computed only when nothing was paid in the previous period, the
                    ' last movement is "A" or "R", and that movement falls inside the previous
                    ' period's date range.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' DayOfYear in DateDiff counts whole days between the two dates. A
                            ' movement on day 10 and a period starting on day 15 give 5 pending
                            ' days, which pay 1500 at a SueldoDiario of 300.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If

                    End If
                End If

                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Piecework. It follows the same rule as p_03: the first nonzero capture wins, the old Total
    ''' stays if all captures are zero, and the result is added to PGR1.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 Then : .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 Then : .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 Then : .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the amount. Otherwise the existing Total is kept and still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then : .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the amount. Otherwise the existing Total is kept and still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then : .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function
#Region ""
    ''' <summary>
    ''' Overtime, holidays and rest days. The time records are first summed per week, then each week
    ''' is split and priced through the private helpers. Only the totals of 10, EX10 and 11 are
    ''' reset here. The Cap1 fields and the 17, 18, EX17 and EX18 values are added to, so they must
    ''' already be zero before the call.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' With no time records there is nothing to do, and the concepts are left untouched.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try
                Dim TMP_La As CLS_TIEMPoEXTRA
                Dim TMP_Lb As CLS_TIEMPoEXTRA
                Dim TMP_CnceptosHrs As CLS_TIEMPoEXTRA_COLLECTION
                Dim arrResultado01() As Double
                Dim arrResultado02() As Double
                Dim arrResultado03() As Double
                Dim arrResultado04() As Double
                Dim nExentos As Double


                Dim lSemana As Integer
                With mCONCEPTOS
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    TMP_CnceptosHrs = New CLS_TIEMPoEXTRA_COLLECTION
                    ' Each record is compared only with the week of the record just before it, so
                    ' records of the same week must be adjacent. Because lSemana starts at 0, a
                    ' first record with week 0 would be looked up by key instead of being created.
                    For Each TMP_La In mCONCEPTOSHrs
                        If TMP_La.Semana <> lSemana Then : TMP_Lb = New CLS_TIEMPoEXTRA : TMP_Lb.ClaveConcepto = TMP_La.Semana.ToString
                        Else : TMP_Lb = TMP_CnceptosHrs.Item(TMP_La.Semana.ToString)
                        End If
                        With TMP_Lb
                            .DescansoActuales += TMP_La.DescansoActuales
                            .DescansoAnteriores += TMP_La.DescansoAnteriores
                            .DescansoTotal += TMP_La.DescansoTotal
                            .FestivoActual += TMP_La.FestivoActual
                            .FestivoAnteriores += TMP_La.FestivoAnteriores
                            .FestivoTotal += TMP_La.FestivoTotal
                            .HorasExtraActuales += TMP_La.HorasExtraActuales
                            .HorasExtraAnteriores += TMP_La.HorasExtraAnteriores
                            .HorasExtraTotales += TMP_La.HorasExtraTotales
                            .ClavePeriodo = TMP_La.ClavePeriodo
                            .Semana = TMP_La.Semana
                            ' A week counts as truncated if any of its records is truncated.
                            .IsSemanaTrunca = .IsSemanaTrunca Or TMP_La.IsSemanaTrunca
                        End With
                        If TMP_La.Semana <> lSemana Then TMP_CnceptosHrs.Add(TMP_Lb)
                        lSemana = TMP_La.Semana

                    Next


                    For Each TMP_La In TMP_CnceptosHrs
                        ' Truncated weeks are skipped entirely below, so none of their hours or
                        ' days are paid here.
                        nExentos = 1
                        With TMP_La
                            ' The first 9 hours of each week are paid double and the rest triple.
                            ' For example, 12 hours give 9 double and 3 triple. After this inner
                            ' With closes, ".Item" refers to mCONCEPTOS again.
                            .HorasExtraDobles += IIf(TMP_La.HorasExtraActuales >= 9, 9, TMP_La.HorasExtraActuales)
                            .HorasExtraTriples += IIf(TMP_La.HorasExtraActuales >= 9, TMP_La.HorasExtraActuales - 9, 0)
                        End With
                        '“Actualización No 01, diciembre de 2019 al Convenio Colectivo de Trabajo Vigente.” 
                        If Not TMP_La.IsSemanaTrunca Then
                            ' Index 0 of the result is the amount, index 1 the exempt part and
                            ' index 2 the taxable part. Only the taxable part goes into PGR1,
                            ' while the exempt part goes into EX10 and into the concept's Exento.
                            arrResultado01 = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, TMP_La.HorasExtraDobles, 0, nExentos, .Item("10").Exento_UMA)

                            .Item("10").Cap1 += TMP_La.HorasExtraDobles
                            .Item("10").Total += arrResultado01(0)
                            .Item("EX10").Total += arrResultado01(1)
                            .Item("PGR1").Total += arrResultado01(2)
                            .Item("10").Exento += arrResultado01(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            ' Triple hours have no exempt part, so index 2 equals the whole
                            ' amount.
                            arrResultado02 = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, TMP_La.HorasExtraTriples)

                            .Item("11").Cap1 += TMP_La.HorasExtraTriples
                            .Item("11").Total += arrResultado02(0)
                            .Item("PGR1").Total += arrResultado02(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' The holiday helper sets its own exemption count from the number of
                            ' days, so the nExentos passed in has no effect there.
                            arrResultado03 = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, TMP_La.FestivoActual, 0, nExentos, .Item("17").Exento_UMA)
                            .Item("17").Cap1 += TMP_La.FestivoActual
                            .Item("17").Total += arrResultado03(0)
                            .Item("EX17").Total += arrResultado03(1)
                            .Item("PGR1").Total += arrResultado03(2)
                            .Item("17").Exento += arrResultado03(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                            ' Rest days use the same split, with the exemption cap based on the
                            ' nExentos of 1 passed in.
                            arrResultado04 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, TMP_La.DescansoActuales, 0, nExentos, .Item("18").Exento_UMA)
                            .Item("18").Cap1 += TMP_La.DescansoActuales
                            .Item("18").Total += arrResultado04(0)
                            .Item("EX18").Total += arrResultado04(1)
                            .Item("PGR1").Total += arrResultado04(2)
                            .Item("18").Exento += arrResultado04(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                        End If

                    Next

                    ' The exempt totals reach EXEN only after all weeks are processed.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function
#End Region
#Region "Metodos auxialires "
    ''' <summary>
    ''' Each hour is paid at SueldoDiario / 8 times 3, and the whole amount is taxable. For example,
    ''' a wage of 400 and 2 hours give 300. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim TMP_DATOS_TRABA As CLS_TRABAJADORc
        Dim arrResultado04() As Double
        ReDim arrResultado04(3)
        Try
            TMP_DATOS_TRABA = mTRABAJADOR
            With TMP_DATOS_TRABA
                If Horas > 0 Then
                    arrResultado04(0) = (.SueldoDiario / 8) * 3 * Horas
                    arrResultado04(2) = arrResultado04(0)

                    arrResultado04(2) = arrResultado04(0)
                End If
            End With
            Return arrResultado04
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double overtime, paid at SueldoDiario / 8 times 2 per hour. Half of the amount is exempt, up
    ''' to a cap. A worker earning the minimum wage or less is fully exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal ExentoUMA As Boolean) As Double()
        Dim TMP_DATOS_TRABA As CLS_TRABAJADORc
        Dim arrResultado03() As Double
        Dim MontoMaximo As Double
        ReDim arrResultado03(3)
        Try
            TMP_DATOS_TRABA = mTRABAJADOR
            With TMP_DATOS_TRABA
                If Horas > 0 Then
                    ' The cap is five daily bases times nExentos, with UMA_Diario or
                    ' SalarioMinimoDf chosen as the base by ExentoUMA.
                    MontoMaximo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    arrResultado03(0) = (.SueldoDiario / 8) * 2 * Horas
                    ' This test always uses SalarioMinimoDf, even when the cap is based on UMA.
                    ' For example, a wage of 400 and 9 hours give 900, and half of that is 450.
                    ' With a base of 100 the cap is 500, so 450 is exempt and 450 taxable. With a
                    ' base of 80 the cap is 400, so 400 is exempt and 500 taxable.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrResultado03(1) = arrResultado03(0)
                    ElseIf arrResultado03(0) / 2 <= MontoMaximo Then
                        arrResultado03(1) = arrResultado03(0) / 2
                        arrResultado03(2) = arrResultado03(0) / 2
                    Else
                        arrResultado03(1) = MontoMaximo
                        arrResultado03(2) = arrResultado03(0) - MontoMaximo
                    End If
                End If
            End With
            Return arrResultado03
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rest-day pay is SueldoDiario times 2 per day, and the exempt split is the same as for double
    ''' hours. For example, a wage of 400 and 1 day give 800; half of that, 400, is exempt if the
    ''' cap allows it.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TMP_DATOS_TRABA As CLS_TRABAJADORc
        Dim arrResultado03() As Double
        Dim MontoMaximo As Double
        ReDim arrResultado03(3)
        Try
            TMP_DATOS_TRABA = mTRABAJADOR
            With TMP_DATOS_TRABA
                If Dias > 0 Then
                    MontoMaximo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    arrResultado03(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrResultado03(1) = arrResultado03(0)
                    ElseIf arrResultado03(0) / 2 <= MontoMaximo Then
                        arrResultado03(1) = arrResultado03(0) / 2
                        arrResultado03(2) = arrResultado03(0) / 2
                    Else
                        arrResultado03(1) = MontoMaximo
                        arrResultado03(2) = arrResultado03(0) - MontoMaximo
                    End If
                End If
            End With
            Return arrResultado03
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Holiday pay is SueldoDiario times 2 per day, with the same exempt split as the other
    ''' helpers. The cap here grows with the number of days worked.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal ExentoUMA As Boolean) As Double()
        Dim TMP_DATOS_TRABA As CLS_TRABAJADORc
        Dim arrResultado03() As Double
        Dim MontoMaximo As Double
        ReDim arrResultado03(3)
        Try
            TMP_DATOS_TRABA = mTRABAJADOR
            With TMP_DATOS_TRABA
                If Dias > 0 Then
                    Dim Montodiario As Double
                    Montodiario = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Fractional days round up, so 1.5 days give 2 caps and 2 days give 2. This
                    ' replaces the nExentos the caller passed in.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    MontoMaximo = Montodiario * 5 * nExentos

                    arrResultado03(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        arrResultado03(1) = arrResultado03(0)
                    ElseIf arrResultado03(0) / 2 <= MontoMaximo Then
                        arrResultado03(1) = arrResultado03(0) / 2
                        arrResultado03(2) = arrResultado03(0) / 2
                    Else
                        arrResultado03(1) = MontoMaximo
                        arrResultado03(2) = arrResultado03(0) - MontoMaximo
                    End If
                End If
            End With
            Return arrResultado03
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

#End Region
    ''' <summary>
    ''' Salary advance. A nonzero Cap1 is a number of days at the daily wage, and Cap2 is added on
    ''' top. For example, 2 days at 300 plus a Cap2 of 100 give 700.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 Then : .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' When Cap1 is zero, Total is not reset, so Cap2 is added to whatever Total
                    ' already holds.
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

#End Region
End Class
