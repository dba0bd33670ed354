' Computes payroll perception amounts on a shared collection of concepts keyed by code, splitting
' each amount into exempt and taxable parts and adding the paid amounts to the running totals
' "PGR1" and "EXEN". The overtime routine first merges time records by week, splits each week's
' hours at 9 into double and triple hours, then passes each week's hours and days to helper
' functions. Each helper returns an array of total, exempt, taxable-to-PGR1 and accumulator
' values. A running exempt accumulator (AcumEx) is threaded through every helper call, so the
' order of weeks and of concepts within a week affects the exempt split. The remaining routines
' price captured quantities (Cap1 in days or amount, Cap2 as an extra amount) against the worker's
' daily salary.
Imports System.Windows.Forms
Imports CapaNegocios


Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

#Region "1-10 10A"
    ''' <summary>
    ''' Fills concepts 10 (double hours), 11 (triple hours), 17 and 18 from the weekly time records
    ''' and their exempt mirrors EX10, EX17 and EX18. It then adds those exempt totals to EXEN;
    ''' exceptions are shown in a message box after any partial updates have already been applied.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' With no time collection the method returns without touching any concept.
        If Not mCONCEPTOSHrs Is Nothing Then
            Try

                With mCONCEPTOS
                    ' Only 10, EX10 and 11 totals are reset here; 17, 18, EX17, EX18, PGR1, EXEN
                    ' and every Cap1 keep whatever they already held and are added to below.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0
                    ' Running exempt accumulator shared across all weeks and across the double,
                    ' holiday and rest-day helpers, so earlier exemptions shrink what later ones
                    ' may exempt.
                    Dim AcumEx As Double = 0
                    Dim NewHorasExtras As New CLS_TIEMPoEXTRA_COLLECTION
                    Dim mHorasSemNew As CLS_TIEMPoEXTRA
                    Dim SemanaAnterior As Integer

                    ' Merges consecutive records of the same week into one record keyed by the
                    ' week number as text; records of the same week that are not adjacent are not
                    ' merged into the first run.
                    For Each mHorasSem As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        ' SemanaAnterior starts at 0, so the first record opens a new group unless
                        ' its week is 0.
                        If mHorasSem.Semana <> SemanaAnterior Then
                            mHorasSemNew = New CLS_TIEMPoEXTRA
                            mHorasSemNew.ClaveConcepto = mHorasSem.Semana.ToString
                        Else
                            mHorasSemNew = NewHorasExtras.Item(mHorasSem.Semana.ToString)
                        End If

                        mHorasSemNew.DescansoActuales = mHorasSemNew.DescansoActuales + mHorasSem.DescansoActuales
                        mHorasSemNew.DescansoAnteriores = mHorasSemNew.DescansoAnteriores + mHorasSem.DescansoAnteriores
                        mHorasSemNew.DescansoTotal = mHorasSemNew.DescansoTotal + mHorasSem.DescansoTotal

                        mHorasSemNew.FestivoActual = mHorasSemNew.FestivoActual + mHorasSem.FestivoActual
                        mHorasSemNew.FestivoAnteriores = mHorasSemNew.FestivoAnteriores + mHorasSem.FestivoAnteriores
                        mHorasSemNew.FestivoTotal = mHorasSemNew.FestivoTotal + mHorasSem.FestivoTotal

                        mHorasSemNew.HorasExtraActuales = mHorasSemNew.HorasExtraActuales + mHorasSem.HorasExtraActuales
                        mHorasSemNew.HorasExtraAnteriores = mHorasSemNew.HorasExtraAnteriores + mHorasSem.HorasExtraAnteriores
                        mHorasSemNew.HorasExtraTotales = mHorasSemNew.HorasExtraTotales + mHorasSem.HorasExtraTotales
                        ' The merged record keeps the period key of the last record in the run,
                        ' and is flagged truncated if any record in the run is truncated.
                        mHorasSemNew.ClavePeriodo = mHorasSem.ClavePeriodo
                        mHorasSemNew.IsSemanaTrunca = mHorasSemNew.IsSemanaTrunca Or mHorasSem.IsSemanaTrunca
                        mHorasSemNew.Semana = mHorasSem.Semana
                        ' Only the first record of a run adds the group; later records update the
                        ' same object fetched by key.
                        If mHorasSem.Semana <> SemanaAnterior Then NewHorasExtras.Add(mHorasSemNew)
                        SemanaAnterior = mHorasSem.Semana
                    Next

                    For Each mHorasSem As CLS_TIEMPoEXTRA In NewHorasExtras
                        Dim salarioDiario As Double = 1
                        ' With salarioDiario fixed at 1, nExentos is 9, the weekly limit of double
                        ' hours.
                        Dim nExentos As Integer = 9 * salarioDiario
                        ' Example: 12 current hours give 9 double and 3 triple hours; 7 hours give
                        ' 7 double and 0 triple. The values are added to whatever the merged
                        ' record already holds.
                        mHorasSem.HorasExtraDobles += IIf(mHorasSem.HorasExtraActuales >= nExentos, nExentos, mHorasSem.HorasExtraActuales)
                        mHorasSem.HorasExtraTriples += IIf(mHorasSem.HorasExtraActuales >= nExentos, mHorasSem.HorasExtraActuales - nExentos, 0) 'ojo con las horas triples se iban alas dobles
                        ' Truncated weeks pay nothing here: no doubles, triples, holidays or rest
                        ' days are added for them.
                        If Not mHorasSem.IsSemanaTrunca Then
                            ' salarioDiario (1) is passed as nExentos, so the helper caps the
                            ' exemption at 5 minimum wages per call.
                            Dim HEDobles() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHorasSem.HorasExtraDobles, 0, salarioDiario, AcumEx)
                            mCONCEPTOS.Item("10").Cap1 += mHorasSem.HorasExtraDobles
                            mCONCEPTOS.Item("10").Total += HEDobles(0)
                            mCONCEPTOS.Item("EX10").Total += HEDobles(1)
                            ' PGR1 receives element 2, which stays 0 when the daily salary is at
                            ' or below the minimum wage, so in that case nothing of the doubles
                            ' reaches PGR1.
                            mCONCEPTOS.Item("PGR1").Total += HEDobles(2)

                            mCONCEPTOS.Item("10").Exento += HEDobles(1)
                            ' Gravado is recomputed from the running totals each week rather than
                            ' accumulated.
                            mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                            AcumEx = AcumEx + HEDobles(3)

                            ' Triple hours are fully taxable: element 2 equals the whole amount
                            ' and Exento is forced to 0.
                            Dim HETriples() As Double = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHorasSem.HorasExtraTriples)
                            mCONCEPTOS.Item("11").Cap1 += mHorasSem.HorasExtraTriples
                            mCONCEPTOS.Item("11").Total += HETriples(0)
                            mCONCEPTOS.Item("PGR1").Total += HETriples(2)
                            mCONCEPTOS.Item("11").Exento = 0
                            mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento

                            ' The holiday helper ignores the 0 and salarioDiario passed here and
                            ' derives its own cap from the number of days.
                            Dim FestivoT() As Double = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHorasSem.FestivoActual, 0, salarioDiario, AcumEx)
                            mCONCEPTOS.Item("17").Cap1 += mHorasSem.FestivoActual
                            mCONCEPTOS.Item("17").Total += FestivoT(0)
                            mCONCEPTOS.Item("EX17").Total += FestivoT(1)
                            mCONCEPTOS.Item("PGR1").Total += FestivoT(2)
                            mCONCEPTOS.Item("17").Exento += FestivoT(1)
                            mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                            AcumEx = AcumEx + FestivoT(3)

                            ' Rest days are priced per day with a cap of 5 minimum wages per call,
                            ' using the accumulator as updated by the holiday step.
                            Dim DescansoT() As Double = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHorasSem.DescansoActuales, 0, salarioDiario, AcumEx)
                            mCONCEPTOS.Item("18").Cap1 += mHorasSem.DescansoActuales
                            mCONCEPTOS.Item("18").Total += DescansoT(0)
                            mCONCEPTOS.Item("EX18").Total += DescansoT(1)
                            mCONCEPTOS.Item("PGR1").Total += DescansoT(2)
                            mCONCEPTOS.Item("18").Exento += DescansoT(1)
                            mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                            AcumEx = AcumEx + DescansoT(3)

                        End If
                    Next

                    ' EXEN gains the exempt totals of 10, 17 and 18; EX17 and EX18 include any
                    ' value they held before this method ran.
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX10").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX17").Total
                    .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX18").Total


                End With

            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Prices triple hours at the hourly rate (daily salary / 8) times 3. It returns a 4-element
    ''' array where element 0 is the amount, element 2 mirrors it, and elements 1 and 3 stay 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim Total(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    ' Example: daily salary 400 and 3 hours give 400 / 8 = 50, times 3 = 150,
                    ' times 3 hours = 450.
                    Total(0) = .SueldoDiario / 8 * 3 * Horas
                    Total(2) = Total(0)
                    Total(2) = Total(0)
                End If
                ' Zero or negative hours return the all-zero array; on an exception the function
                ' falls through and returns Nothing.
                Return Total
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double hours and splits them against the minimum-wage cap SalarioMinimo * 5 *
    ''' nExentos, with AcumEx limiting what may still be exempted. The returned array holds element
    ''' 0 as amount, 1 as exempt part, 2 as part added to PGR1, and 3 as the accumulator value;
    ''' element 4 is never set.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, _
                                            ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim DatosDblAnt(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    ' With no hours every element stays 0 and the cap check is skipped.
                    If Horas > 0 Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExentoP As Double = SalarioMinimo * 5 * nExentos

                        ' Example: daily salary 400 and 9 hours give 400 / 8 * 2 * 9 = 900.
                        DatosDblAnt(0) = mTRABAJADOR.SueldoDiario / 8 * 2 * Horas
                        ' At or below the minimum wage the whole amount is exempt and element 2
                        ' stays 0; above it, half the amount is exempt up to the cap.
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            DatosDblAnt(1) = DatosDblAnt(0)
                            DatosDblAnt(3) = DatosDblAnt(0)
                        Else

                            ' Example: minimum 200 and nExentos 1 give a cap of 1000; half of 900
                            ' is 450, which is under 1000, so 450 is exempt and 450 taxable.
                            If DatosDblAnt(0) / 2 <= MontoExentoP Then
                                DatosDblAnt(1) = DatosDblAnt(0) / 2
                                DatosDblAnt(2) = DatosDblAnt(0) / 2
                                DatosDblAnt(3) = DatosDblAnt(0) / 2
                            Else
                                DatosDblAnt(1) = MontoExentoP                     ' cambio unicamente para el cliente
                                DatosDblAnt(2) = DatosDblAnt(0) - MontoExentoP
                                DatosDblAnt(3) = MontoExentoP
                            End If

                        End If
                        ' Example with cap 1000: AcumEx 700 plus 450 exceeds 1000, so the exempt
                        ' part drops to 300 and element 3 becomes 1000. With AcumEx 400 element 3
                        ' becomes 850 and the exempt part stays 450. Element 2 is not adjusted
                        ' here.
                        If AcumEx + DatosDblAnt(3) > MontoExentoP Then
                            DatosDblAnt(1) = MontoExentoP - AcumEx
                            If DatosDblAnt(1) < 0 Then DatosDblAnt(1) = 0
                            DatosDblAnt(3) = MontoExentoP
                        Else
                            DatosDblAnt(3) = AcumEx + DatosDblAnt(3)
                        End If
                    End If
                    Return DatosDblAnt
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and cap logic as the double-hours helper, but priced per day at twice the daily
    ''' salary instead of per hour.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                            ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim DatosDblAnt(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        Dim MontoExentoP As Double = SalarioMinimo * 5 * nExentos

                        ' Example: daily salary 400 and 1.5 days give 400 * 2 * 1.5 = 1200.
                        DatosDblAnt(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            DatosDblAnt(1) = DatosDblAnt(0)
                            DatosDblAnt(3) = DatosDblAnt(0)
                        Else

                            If DatosDblAnt(0) / 2 <= MontoExentoP Then
                                DatosDblAnt(1) = DatosDblAnt(0) / 2
                                DatosDblAnt(2) = DatosDblAnt(0) / 2
                                DatosDblAnt(3) = DatosDblAnt(0) / 2
                            Else

                                DatosDblAnt(1) = MontoExentoP                     ' cambio unicamente para el cliente
                                DatosDblAnt(2) = DatosDblAnt(0) - MontoExentoP
                                DatosDblAnt(3) = MontoExentoP
                            End If

                        End If

                        If AcumEx + DatosDblAnt(3) > MontoExentoP Then
                            DatosDblAnt(1) = MontoExentoP - AcumEx
                            If DatosDblAnt(1) < 0 Then DatosDblAnt(1) = 0
                            DatosDblAnt(3) = MontoExentoP
                        Else
                            DatosDblAnt(3) = AcumEx + DatosDblAnt(3)
                        End If
                    End If
                    Return DatosDblAnt
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Holiday version of the per-day helper; it replaces the nExentos argument with the number of
    ''' days rounded up before building the cap.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                            ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim DatosDblAnt(4) As Double
        Try
            With mTRABAJADOR
                With mPERIODO

                    If Dias > 0 Then
                        Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Rounds days up: 1.5 truncates to 1 and has a fraction, giving 2, so the
                        ' cap is 10 minimum wages; exactly 2 days stays 2.
                        nExentos = IIf(Dias - CType(Math.Truncate(CDec(Dias)), Double) > 0, ((Math.Truncate(CDec(Dias))) + 1), (Math.Truncate(CDec(Dias))))
                        Dim MontoExentoP As Double = SalarioMinimo * 5 * nExentos

                        DatosDblAnt(0) = mTRABAJADOR.SueldoDiario * 2 * Dias

                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            DatosDblAnt(1) = DatosDblAnt(0)
                            DatosDblAnt(3) = DatosDblAnt(0)
                        Else

                            If DatosDblAnt(0) / 2 <= MontoExentoP Then
                                DatosDblAnt(1) = DatosDblAnt(0) / 2
                                DatosDblAnt(2) = DatosDblAnt(0) / 2
                                DatosDblAnt(3) = DatosDblAnt(0) / 2
                            Else

                                DatosDblAnt(1) = MontoExentoP                     ' cambio unicamente para el cliente
                                DatosDblAnt(2) = DatosDblAnt(0) - MontoExentoP
                                DatosDblAnt(3) = MontoExentoP
                            End If

                        End If

                        ' The accumulator check uses the day-based cap, so longer holiday runs
                        ' allow a larger combined exemption.
                        If AcumEx + DatosDblAnt(3) > MontoExentoP Then


                            DatosDblAnt(1) = MontoExentoP - AcumEx
                            If DatosDblAnt(1) < 0 Then DatosDblAnt(1) = 0
                            DatosDblAnt(3) = MontoExentoP
                        Else
                            DatosDblAnt(3) = AcumEx + DatosDblAnt(3)
                        End If
                    End If
                    Return DatosDblAnt
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region



#Region "10A Horas Extras Dobles Acumuladas"
    ''' <summary>
    ''' Fully taxable concept 10A: when captured, its amount is taken from Cap1; otherwise it keeps
    ''' its existing Total. Either way that Total is added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("10A").Capturado Then .Item("10A").Total = .Item("10A").Cap1
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function
#End Region

#Region "12-20"
    ''' <summary>
    ''' Concepts 12, 13 and 16 share one pattern: Cap1 days are priced at the daily salary, Cap2 is
    ''' added as a flat amount, everything goes to PGR1 and nothing is exempt.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    ' Example: Cap1 2, daily salary 400, Cap2 100 give 900. When Cap1 is 0 the
                    ' previous Total is kept and Cap2 is added to it, so a repeated call adds Cap2
                    ' again.
                    If .Item("12").Cap1 <> 0 Then .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("12").Total += .Item("12").Cap2

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("12").Total

                    .Item("12").Exento = 0

                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same days-times-salary plus Cap2 rule as concept 12, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("13").Cap1 <> 0 Then .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("13").Total += .Item("13").Cap2

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("13").Total

                    .Item("13").Exento = 0

                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is the taxable part and Cap2 the exempt part. Their sum is the total, with Cap1 going
    ''' to PGR1 and Cap2 to EXEN.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim CAP1, CAP2 As Double
                If .Item("14").Cap1 <> 0 Then CAP1 = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then CAP2 = .Item("14").Cap2

                .Item("14").Total = CAP1 + CAP2

                .Item("PGR1").Total = .Item("PGR1").Total + CAP1

                .Item("EXEN").Total = .Item("EXEN").Total + CAP2

                .Item("14").Exento = CAP2
                .Item("14").Gravado = CAP1


            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Cap1 shifts at twice the daily salary plus Cap2, fully taxable. Both branches yield
    ''' Cap1 * 2 * daily salary, which is 0 when Cap1 is 0. Example: Cap1 1, salary 400, Cap2 0 give
    ''' 800.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario * 2))
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * ((mTRABAJADOR.SueldoDiario * 2))
                End If
                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("15").Total

                .Item("15").Exento = 0

                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same days-times-salary plus Cap2 rule as concept 12, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("16").Cap1 <> 0 Then .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("16").Total += .Item("16").Cap2

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("16").Total

                    .Item("16").Exento = 0

                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the captured Cap1 as the amount itself, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("16A").Total = .Item("16A").Cap1

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as 16A for concept 16B: Cap1 is the amount, fully taxable.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("16B").Total = .Item("16B").Cap1

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices Cap1 days at twice the daily salary plus Cap2, then exempts half the total, capped at
    ''' 5 minimum wages below 2 days and at 10 from 2 days on. It assigns rather than adds to Total
    ''' and EX17, and does not add to EXEN.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("17").Total

                    .Item("17").Exento = 0
                    ' Example with salary 400 and minimum 200: Cap1 1 gives 800, half 400 under
                    ' 1000, so 400 is exempt. With salary 1000, Cap1 3 gives 6000, half 3000 over
                    ' 2000, so 2000 is exempt.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > SalarioMinimo * 5 Then
                            .Item("17").Exento = SalarioMinimo * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > SalarioMinimo * 10 Then
                            .Item("17").Exento = SalarioMinimo * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If
                    ' EX17 is overwritten with this exempt amount, replacing anything the overtime
                    ' routine accumulated there.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rest-day counterpart of concept 17 with the same pricing and exemption caps. It writes
    ''' concepts 18 and EX18, overwriting rather than accumulating, and leaves EXEN unchanged.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("18").Total

                    .Item("18").Exento = 0
                    ' Below 2 days the cap is 5 minimum wages, otherwise 10; the exempt part is
                    ' half the total when that half is under the cap.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > SalarioMinimo * 5 Then
                            .Item("18").Exento = SalarioMinimo * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > SalarioMinimo * 10 Then
                            .Item("18").Exento = SalarioMinimo * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function


#End Region


#End Region
End Class
