' Computes earning concepts for one worker in one period. Each method reads captured values (Cap1,
' Cap2) from entries of the concept collection, keyed by concept code, and writes Total, Exento
' and Gravado back to those entries. Amounts are added into the running "PGR1" entry, and some
' exempt amounts into "EXEN"; because both are incremented rather than assigned, running a method
' twice counts its amounts twice. p_10_HORAS_EXTRAS_ groups overtime records by week and passes
' each week through four helpers that return Double arrays (0 total, 1 exempt, 2 taxable, 3
' accumulated exemption), threading AcumEx between calls. Errors are shown in a message box and
' the calculation goes on.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.INVERT.SGF
Imports Microsoft.VisualBasic
Imports DALP
Imports LORVAVEX.DAL
Imports LORVAVEX.DATA
Imports System.Math

Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns no value; results live in the collection. When captured, Total is Cap1 times the
    ''' daily salary plus Cap2, e.g. Cap1 2, SueldoDiario 300, Cap2 50 gives 650; the whole amount
    ''' is taxable.
    ''' </summary>
    Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' When not captured, Total keeps whatever value it already held, and that value is
                ' still added to PGR1 below.
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If
                ' PGR1 accumulates across every concept method, so this must run once per
                ' calculation.
                .Item("PGR1").Total += .Item("07").Total
                ' A zero exemption makes Gravado equal to Total.
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept 07, but Cap1 is valued at twice the daily salary: Cap1 1.5,
    ''' SueldoDiario 300, Cap2 0 gives 900, all taxable.
    ''' </summary>
    Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds overtime, holiday and rest-day pay from time records. Records are first merged into
    ''' one aggregate per week, then each non-truncated week is split into double and triple hours
    ''' and priced by the helpers. One AcumEx value carries the exemption already granted from
    ''' helper to helper and from week to week. Totals of 10, EX10 and 11 are zeroed first. The Cap1
    ''' fields and the 17, 18, EX17 and EX18 entries are only added to, so their starting values
    ''' carry into the result.
    ''' </summary>
    Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mHORAS_EXTRAS As CLS_TIEMPoEXTRA
        Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA
        Dim mTIEMPO As CLS_TIEMPoEXTRA_COLLECTION
        Dim mHRSDOBLES() As Double
        Dim mTRIPLES() As Double
        Dim nFestivo() As Double
        Dim nDescanso() As Double
        Dim NoExentos As Integer
        Dim NoTopeHoras As Double
        Dim nHrs As Double
        Dim AcumEx As Double

        ' With no time records the method leaves every concept untouched.
        If Not mCONCEPTOSHrs Is Nothing Then

            Try
                With mCONCEPTOS
                    .Item("10").Total = 0  'HORAS EXTRAS DOBLES
                    .Item("EX10").Total = 0  'HORAS DOBLES EXENTOS
                    .Item("11").Total = 0  'HORAS EXTRAS TRIPLES
                    AcumEx = 0
                    mTIEMPO = New CLS_TIEMPoEXTRA_COLLECTION
                    ' SemTmp holds the previous record's week, so only consecutive records of the
                    ' same week are merged; the records must arrive grouped by week.
                    Dim SemTmp As Integer

                    For Each mTIEMPOEXTRA In mCONCEPTOSHrs
                        If mTIEMPOEXTRA.Semana <> SemTmp Then
                            mHORAS_EXTRAS = New CLS_TIEMPoEXTRA
                            mHORAS_EXTRAS.ClaveConcepto = mTIEMPOEXTRA.Semana.ToString
                        Else
                            ' The later records of a week reuse the aggregate already stored for
                            ' it, looked up by the week number as text.
                            mHORAS_EXTRAS = mTIEMPO.Item(mTIEMPOEXTRA.Semana.ToString)
                        End If
                        mHORAS_EXTRAS.DescansoActuales = mHORAS_EXTRAS.DescansoActuales + mTIEMPOEXTRA.DescansoActuales
                        mHORAS_EXTRAS.DescansoAnteriores = mHORAS_EXTRAS.DescansoAnteriores + mTIEMPOEXTRA.DescansoAnteriores
                        mHORAS_EXTRAS.DescansoTotal = mHORAS_EXTRAS.DescansoTotal + mTIEMPOEXTRA.DescansoTotal
                        mHORAS_EXTRAS.FestivoActual = mHORAS_EXTRAS.FestivoActual + mTIEMPOEXTRA.FestivoActual
                        mHORAS_EXTRAS.FestivoAnteriores = mHORAS_EXTRAS.FestivoAnteriores + mTIEMPOEXTRA.FestivoAnteriores
                        mHORAS_EXTRAS.FestivoTotal = mHORAS_EXTRAS.FestivoTotal + mTIEMPOEXTRA.FestivoTotal
                        mHORAS_EXTRAS.HorasExtraActuales = mHORAS_EXTRAS.HorasExtraActuales + mTIEMPOEXTRA.HorasExtraActuales
                        mHORAS_EXTRAS.HorasExtraAnteriores = mHORAS_EXTRAS.HorasExtraAnteriores + mTIEMPOEXTRA.HorasExtraAnteriores
                        mHORAS_EXTRAS.HorasExtraTotales = mHORAS_EXTRAS.HorasExtraTotales + mTIEMPOEXTRA.HorasExtraTotales
                        mHORAS_EXTRAS.ClavePeriodo = mTIEMPOEXTRA.ClavePeriodo
                        mHORAS_EXTRAS.Semana = mTIEMPOEXTRA.Semana
                        ' A week counts as truncated if any one of its records is.
                        mHORAS_EXTRAS.IsSemanaTrunca = mHORAS_EXTRAS.IsSemanaTrunca Or mTIEMPOEXTRA.IsSemanaTrunca
                        ' Only the first record of a week adds the new object; later records
                        ' change it in place through the same reference.
                        If mTIEMPOEXTRA.Semana <> SemTmp Then mTIEMPO.Add(mHORAS_EXTRAS)
                        SemTmp = mTIEMPOEXTRA.Semana
                    Next

                    For Each mTIEMPOEXTRA In mTIEMPO
                        ' With nHrs 1 the weekly limit is 9 double hours, and the same 1 is passed
                        ' to the helpers as the multiplier of the exemption cap.
                        nHrs = 1
                        NoExentos = 9 * nHrs

                        ' Splits the week's current overtime: 12 hours gives 9 double and 3
                        ' triple; 6 hours gives 6 double and 0 triple.
                        mTIEMPOEXTRA.HorasExtraDobles += IIf(mTIEMPOEXTRA.HorasExtraActuales >= NoExentos, NoExentos, mTIEMPOEXTRA.HorasExtraActuales)
                        mTIEMPOEXTRA.HorasExtraTriples += IIf(mTIEMPOEXTRA.HorasExtraActuales >= NoExentos, mTIEMPOEXTRA.HorasExtraActuales - NoExentos, 0)

                        ' Truncated weeks produce no pay and no Cap1 on concepts 10, 11, 17 or 18,
                        ' even though their hours were split above.
                        If Not mTIEMPOEXTRA.IsSemanaTrunca Then
                            ' MontoAnterior is passed as 0; AcumEx tells the helper how much
                            ' exemption earlier weeks and concepts already used.
                            mHRSDOBLES = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.HorasExtraDobles, 0, nHrs, AcumEx)
                            .Item("10").Cap1 += mTIEMPOEXTRA.HorasExtraDobles
                            ' Total, the exempt part and the taxable part go to separate entries;
                            ' Gravado is recomputed from the running Total and Exento after each
                            ' week.
                            .Item("10").Total += mHRSDOBLES(0)
                            .Item("EX10").Total += mHRSDOBLES(1)
                            .Item("PGR1").Total += mHRSDOBLES(2)
                            .Item("10").Exento += mHRSDOBLES(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                            ' Index 3 already includes the earlier AcumEx, or equals the cap; Max
                            ' keeps AcumEx from ever decreasing.
                            AcumEx = Max(AcumEx, mHRSDOBLES(3))

                            ' Triple hours are fully taxable: the helper fills only indexes 0 and
                            ' 2, so nothing goes to EX entries.
                            mTRIPLES = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTIEMPOEXTRA.HorasExtraTriples)
                            .Item("11").Cap1 += mTIEMPOEXTRA.HorasExtraTriples
                            .Item("11").Total += mTRIPLES(0)
                            .Item("PGR1").Total += mTRIPLES(2)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            ' SUB_FESTIVO_ replaces the nHrs multiplier with its own count based
                            ' on the holiday days.
                            nFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.FestivoActual, 0, nHrs, AcumEx)
                            .Item("17").Cap1 += mTIEMPOEXTRA.FestivoActual
                            .Item("17").Total += nFestivo(0)
                            .Item("EX17").Total += nFestivo(1)
                            .Item("PGR1").Total += nFestivo(2)
                            .Item("17").Exento += nFestivo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            AcumEx = Max(AcumEx, nFestivo(3))

                            ' Rest days use the same shared AcumEx, so one cap covers double
                            ' hours, holidays and rest days together.
                            nDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTIEMPOEXTRA.DescansoActuales, 0, nHrs, AcumEx)
                            .Item("18").Cap1 += mTIEMPOEXTRA.DescansoActuales
                            .Item("18").Total += nDescanso(0)
                            .Item("EX18").Total += nDescanso(1)
                            .Item("PGR1").Total += nDescanso(2)
                            .Item("18").Exento += nDescanso(1)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                            AcumEx = Max(AcumEx, nDescanso(3))
                        End If
                    Next

                    ' Exempt totals reach EXEN only once, after every week is processed; any value
                    ' EX17 or EX18 held before the call is included.
                    .Item("EXEN").Total += .Item("EX10").Total
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            Catch ex As Exception
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try

        End If
    End Function
    ''' <summary>
    ''' Triple pay is the hourly rate (daily salary / 8) times 3 times the hours, e.g. 400 / 8 * 3 *
    ''' 2 = 300. Index 0 holds the total and index 2 the same amount as taxable; indexes 1 and 3
    ''' stay 0. Zero or negative hours return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim nTriples(3) As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then

                    nTriples(0) = .SueldoDiario / 8 * 3 * Horas
                    'calculo iz
                    nTriples(2) = nTriples(0)
                    nTriples(2) = nTriples(0)

                End If

            End With

            ' If an exception is caught, the result is never assigned and the function returns
            ' Nothing, so indexing it in the caller throws inside the caller's Try.
            SUB_HORAS_EXTRAS_TRIPLES_01_ = nTriples

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Double pay is the hourly rate times 2 times the hours. The exemption cap is the minimum wage
    ''' times 5 times nExentos. Example: SalMin 200 and nExentos 1 give a cap of 1000; salary 400
    ''' for 9 hours gives 900, half of it (450) is exempt, taxable 450, index 3 450. A later call
    ''' with AcumEx 700 gets only 300 exempt, and index 3 becomes 1000.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()

        Dim nDobles(4) As Double
        Dim SalMin As Double
        Dim Exentos As Double

        Try
            With mTRABAJADOR

                If Horas > 0 Then

                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Exentos = SalMin * 5 * nExentos
                    nDobles(0) = .SueldoDiario / 8 * 2 * Horas

                    ' A worker earning the minimum wage or less has the whole amount exempt, and
                    ' index 2 stays 0.
                    If .SueldoDiario <= SalMin Then
                        nDobles(1) = nDobles(0)
                        nDobles(3) = nDobles(0)
                    Else
                        ' Above the minimum wage, half the pay is exempt up to the cap and the
                        ' rest is taxable.
                        If nDobles(0) / 2 <= Exentos Then
                            nDobles(1) = nDobles(0) / 2
                            nDobles(2) = nDobles(0) / 2
                            nDobles(3) = nDobles(0) / 2
                        Else
                            nDobles(1) = Exentos
                            nDobles(2) = nDobles(0) - Exentos
                            nDobles(3) = Exentos
                        End If
                    End If

                    ' Applies the cap across calls: exemption is cut to what remains below the cap
                    ' (never negative), and the running total is pinned at the cap.
                    If AcumEx + nDobles(3) > Exentos Then
                        nDobles(1) = Exentos - AcumEx
                        If nDobles(1) < 0 Then nDobles(1) = 0
                        nDobles(3) = Exentos
                    Else
                        nDobles(3) = AcumEx + nDobles(3)
                    End If

                End If

            End With

            SUB_HORAS_EXTRAS_DOBLES_P_ = nDobles

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rest-day pay is twice the daily salary per day, e.g. 2 days at 300 gives 1200. The
    ''' minimum-wage test, the half-exempt split and the shared cap (SalMin * 5 * nExentos) work
    ''' exactly as for double hours.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim nDescanso(4) As Double
        Dim SalMin As Double
        Dim Exentos As Double

        Try
            With mTRABAJADOR

                If Dias > 0 Then

                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Exentos = SalMin * 5 * nExentos
                    nDescanso(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= SalMin Then
                        nDescanso(1) = nDescanso(0)
                        nDescanso(3) = nDescanso(0)
                    Else
                        If nDescanso(0) / 2 <= Exentos Then
                            nDescanso(1) = nDescanso(0) / 2
                            nDescanso(2) = nDescanso(0) / 2
                            nDescanso(3) = nDescanso(0) / 2
                        Else
                            nDescanso(1) = Exentos
                            nDescanso(2) = nDescanso(0) - Exentos
                            nDescanso(3) = Exentos
                        End If
                    End If

                    If AcumEx + nDescanso(3) > Exentos Then
                        nDescanso(1) = Exentos - AcumEx
                        If nDescanso(1) < 0 Then nDescanso(1) = 0
                        nDescanso(3) = Exentos
                    Else
                        nDescanso(3) = AcumEx + nDescanso(3)
                    End If

                End If

            End With

            SUB_DESCANSO_ = nDescanso

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Holiday pay is twice the daily salary per day. The exemption cap scales with the number of
    ''' holiday days, rounded up, instead of the multiplier passed in.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()

        Dim nFestivo(4) As Double
        Dim SalMin As Double
        Dim Exentos As Double

        Try
            With mTRABAJADOR
                If Dias > 0 Then

                    SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Rounds days up: 1.5 gives 2 and 2 stays 2, so with SalMin 200 a 1.5-day
                    ' holiday has a cap of 200 * 5 * 2 = 2000.
                    nExentos = IIf(Dias - Decimal.Truncate(Dias) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    Exentos = SalMin * 5 * nExentos
                    nFestivo(0) = .SueldoDiario * 2 * Dias

                    If .SueldoDiario <= SalMin Then
                        nFestivo(1) = nFestivo(0)
                        nFestivo(3) = nFestivo(0)
                    Else
                        If nFestivo(0) / 2 <= Exentos Then
                            nFestivo(1) = nFestivo(0) / 2
                            nFestivo(2) = nFestivo(0) / 2
                            nFestivo(3) = nFestivo(0) / 2
                        Else
                            nFestivo(1) = Exentos
                            nFestivo(2) = nFestivo(0) - Exentos
                            nFestivo(3) = Exentos
                        End If
                    End If

                    ' As with double hours, AcumEx from earlier weeks and concepts can reduce this
                    ' exemption down to zero.
                    If AcumEx + nFestivo(3) > Exentos Then
                        nFestivo(1) = Exentos - AcumEx
                        If nFestivo(1) < 0 Then nFestivo(1) = 0
                        nFestivo(3) = Exentos
                    Else
                        nFestivo(3) = AcumEx + nFestivo(3)
                    End If

                End If

            End With

            SUB_FESTIVO_ = nFestivo

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured 10A amount is used as the total directly, with no salary multiplier, and is fully
    ''' taxable.
    ''' </summary>
    Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then

                    .Item("10A").Total = .Item("10A").Cap1
                End If

                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0

                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap1 is valued at the daily salary. Cap2 is then always added; when Cap1 is zero,
    ''' Total is not reset, so Cap2 is added to whatever Total already holds.
    ''' </summary>
    Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("12").Cap1 <> 0 Then 'Capturado
                    .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                .Item("12").Total += .Item("12").Cap2

                .Item("PGR1").Total += .Item("12").Total

                .Item("12").Exento = 0  'calculo iz

                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento  'calculo iz

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " _
                                        & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 12: Cap1 times daily salary when nonzero, plus Cap2, all taxable.
    ''' </summary>
    Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("13").Cap1 <> 0 Then 'Capturado
                    .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                .Item("13").Total += .Item("13").Cap2

                .Item("PGR1").Total += .Item("13").Total

                .Item("13").Exento = 0  'calculo iz

                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento  'calculo iz

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " _
                                        & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is taken as the taxable part and Cap2 as the exempt part, e.g. 1000 and 200 give Total
    ''' 1200.
    ''' </summary>
    Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim gravado As Double
        Dim exento As Double

        Try

            With mCONCEPTOS

                If .Item("14").Cap1 <> 0 Then 'Capturado
                    gravado = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then 'Capturado
                    exento = .Item("14").Cap2
                End If

                .Item("14").Total = gravado + exento

                ' Unlike the other concepts, only the taxable part goes to PGR1; the exempt part
                ' goes to EXEN.
                .Item("PGR1").Total += gravado
                .Item("EXEN").Total += exento

                .Item("14").Exento = exento
                .Item("14").Gravado = gravado

            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " _
                                        & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Both branches end in Cap1 times twice the daily salary, because a captured Cap1 of zero
    ''' gives 0 either way; Total is therefore always recomputed here before Cap2 is added. Cap1 1,
    ''' salary 300, Cap2 0 gives 600.
    ''' </summary>
    Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Re-cálculo de la suma
                If .Item("15").Capturado Then
                    'Capturado

                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If

                Else
                    ' no capturado
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If


                ' Suma de Cap2
                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total

                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " _
                                        & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 12: Cap1 times daily salary when nonzero, plus Cap2, all taxable.
    ''' </summary>
    Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("16").Cap1 <> 0 Then 'Capturado

                    .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario

                End If

                .Item("16").Total += .Item("16").Cap2

                .Item("PGR1").Total += .Item("16").Total

                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " _
                                        & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The captured amount is the total as is, without Capturado or salary checks, and is fully
    ''' taxable.
    ''' </summary>
    Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                .Item("16A").Total = .Item("16A").Cap1

                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " _
                                        & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same as 16A: Cap1 is the total and is fully taxable.
    ''' </summary>
    Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                .Item("16B").Total = .Item("16B").Cap1

                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " _
                                        & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Values holidays from captured days rather than time records. It assigns the 17 and EX17
    ''' totals that p_10_HORAS_EXTRAS_ adds to, so which of the two runs last decides the result.
    ''' The whole Total is added to PGR1 even though part of it is exempt, and EXEN is not updated
    ''' here.
    ''' </summary>
    Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SalMin As Double
        Try

            SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            With mCONCEPTOS

                ' Total = Monto * sueldo
                .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                ' Remunerac Gravada
                .Item("PGR1").Total += .Item("17").Total
                'Exento = Salario minimo * 5
                .Item("17").Exento = 0
                ' Under 2 captured days the exemption is half the total capped at 5 minimum wages;
                ' from 2 days up the cap is 10. With SalMin 200 and salary 600, Cap1 1 gives 1200
                ' and 600 exempt; Cap1 3 gives 3600 and 1800 exempt.
                If .Item("17").Cap1 < 2 Then
                    If .Item("17").Total / 2 > SalMin * 5 Then
                        .Item("17").Exento = SalMin * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If .Item("17").Total / 2 > SalMin * 10 Then
                        .Item("17").Exento = SalMin * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                ' EX17 is assigned rather than accumulated, replacing any exemption it held.
                .Item("EX17").Total = .Item("17").Exento
                'Gravado = Total - exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " _
                                        & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same rules as concept 17 applied to entries 18 and EX18: twice the daily salary per day plus
    ''' Cap2, and half exempt capped at 5 or 10 minimum wages depending on whether Cap1 is below 2.
    ''' It also assigns totals that p_10_HORAS_EXTRAS_ adds to, so the calling order matters.
    ''' </summary>
    Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim SalMin As Double
        Try

            SalMin = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


            With mCONCEPTOS

                ' Total = Monto * sueldo
                .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                ' Remunerac Gravada
                .Item("PGR1").Total += .Item("18").Total
                'Exento = Salario minimo * 5
                .Item("18").Exento = 0

                If .Item("18").Cap1 < 2 Then
                    If .Item("18").Total / 2 > SalMin * 5 Then
                        .Item("18").Exento = SalMin * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If .Item("18").Total / 2 > SalMin * 10 Then
                        .Item("18").Exento = SalMin * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If

                ' EX18 is assigned here, and EXEN is not updated by this method.
                .Item("EX18").Total = .Item("18").Exento
                'Gravado = Total - exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " _
                                        & ex.Message)

        End Try


    End Function


End Class
