' Calculates a worker's termination settlement on top of the regular payroll formulas in
' CLS_SOLRADOR. ProcesarCalculoFiniquito runs everything in a fixed sequence over one concept
' collection: day counters first, then perception formulas, then totals, deductions, tax,
' provisions and electronic-payroll totals. The perception formulas split amounts into Exento and
' Gravado parts. They push the taxable part into the PGR1, PGR2 or PGR3 accumulators and the
' exempt part into EX concepts, and the tax step later reads PGR1. Several formulas read totals
' left by earlier ones, so reordering calls changes results: EX10 before 17 and 18, 20A before 21,
' 44 before 44A, 45 before 53. Annual and monthly accumulations come from a second concept
' collection, balances from a saldos collection, and settlement keys, dates and indemnity inputs
' from CLS_FINIQUITO.
Imports LORVAVEX.ESPIRIT.CALCULO.COLLECTIONS
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
''' <summary>
''' Termination-settlement formulas layered on CLS_SOLRADOR. Each method reads and writes concepts
''' in the shared collection by code ("10", "EX10", "PGR1" and so on). A concept marked
''' Capturado takes its manual Cap1, Cap2 or Cap3 values instead of the calculated ones. Every
''' method catches its own exceptions and shows them in a MessageBox, so a failure leaves that
''' concept's totals as far as they got and the run goes on.
''' </summary>
Public Class CLS_SOLRADOR_fin
    Inherits CLS_SOLRADOR
    Private OPERACION As String
    '-----------------------------------------------------------------------------
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 10 sets an exemption budget that concepts 17 and 18 then share, each taking only
        ' what EX10, and later EX17, left of it, so the blocks must stay in this order.
        ' mCONCEPTOSHrs and mPERIODO are not read in this method.
        Try
            With mCONCEPTOS
                Dim mTRA As CLS_TRABAJADOR = mTRABAJADOR
                ' Only 10, 11 and EX10 are zeroed here. 17, 18, EX17 and EX18 keep whatever totals
                ' they already hold when their concept is not captured, and the 18 block reads
                ' EX17 as it stands.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' The multiplier doubles the exemption limit when concept 10's Cap1 is 9 or more,
                ' and the same value is reused for the 17 and 18 limits. Example: Cap1 = 6 gives
                ' 1, Cap1 = 12 gives 2.
                Dim mVECES As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                ' Concept 10 is only computed when captured; otherwise its total stays at the zero
                ' set above and EX10 stays 0 for the later blocks.
                If .Item("10").Capturado = True Then
                    ' Cap1 is an hour count and Cap2 a direct amount. When both or neither are
                    ' non-zero, neither branch runs and Total stays 0.
                    If .Item("10").Cap1 <> 0 And _
                        .Item("10").Cap2 = 0 Then
                        ' The hourly rate is an eighth of the daily wage, paid double. Example:
                        ' SueldoDiario 400 gives 50 per hour and 100 per overtime hour, so Cap1 =
                        ' 6 gives 600.
                        .Item("10").Total = (mTRA.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And _
                        .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The limit base is UMA_Diario when the concept is flagged Exento_UMA,
                    ' otherwise the minimum-wage parameter SalarioMinimoDf.
                    Dim mUMA As Double = IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Five days of the base times the multiplier. Example: mUMA 100 and mVECES 1
                    ' give a limit of 500; mVECES 2 gives 1000.
                    Dim mLIMITE10 As Double = mUMA * 5 * mVECES
                    ' A worker whose daily wage does not exceed the base gets the whole amount
                    ' exempt, and nothing is added to PGR1.
                    If mTRA.SueldoDiario <= mUMA Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Otherwise half the amount is exempt while that half fits the limit. Example:
                    ' Total 600 and limit 500: half is 300, which fits, so EX10 = 300, Exento 300,
                    ' Gravado 300, and PGR1 grows by 300.
                    ElseIf .Item("10").Total / 2 <= mLIMITE10 Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' When half exceeds the limit, the exemption is capped at the limit.
                        ' Example: Total 1200 and limit 500: EX10 = 500, Gravado 700, and PGR1
                        ' grows by 700.
                        .Item("EX10").Total = mLIMITE10
                        .Item("PGR1").Total += (.Item("10").Total - mLIMITE10)
                        .Item("10").Exento = mLIMITE10
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If 'If .Item("10").Capturado = True Then

                ' Concept 11 gets no exemption at all: its whole total is added to PGR1 and
                ' reported as taxable.
                If .Item("11").Capturado = True Then
                    ':11  = (1/8 * salario diario) * 300% por cada hora extra laborada.
                    .Item("11").Total = (mTRA.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                ' Concept 17 pays the full daily wage doubled per Cap1 unit, not an hourly eighth,
                ' and then competes with concept 10 for the same exemption limit.
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And _
                        .Item("17").Cap2 = 0 Then
                        ' Example: SueldoDiario 400 and Cap1 = 2 give 400 × 2 × 2 = 1600.
                        .Item("17").Total = mTRA.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And _
                        .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim mUMA As Double = IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mLIMITE10 As Double = mUMA * 5 * mVECES
                    If mTRA.SueldoDiario <= mUMA Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' The half to exempt is tested together with what EX10 already used. Example:
                    ' limit 500, EX10 300, Total 300: 150 + 300 = 450 fits, so EX17 = 150 and PGR1
                    ' grows by 150.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= mLIMITE10 Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' Only the part of the limit that EX10 did not use is exempt. Example:
                        ' limit 500, EX10 300, Total 600: EX17 = 200 and PGR1 grows by 400. If
                        ' EX10 already reached the limit, EX17 becomes 0.
                        .Item("EX17").Total = mLIMITE10 - .Item("EX10").Total
                        .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                        .Item("17").Exento = mLIMITE10 - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If 'If .Item("17").Capturado = True Then
                ' Concept 18 follows the same pattern as 17, but now deducts both EX10 and EX17
                ' from the shared limit.
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And _
                        .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRA.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And _
                        .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim mUMA As Double = IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim mLIMITE10 As Double = mUMA * 5 * mVECES
                    If mTRA.SueldoDiario <= mUMA Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Example: limit 500, EX10 300, EX17 150, Total 80: 40 + 450 = 490 fits,
                        ' so EX18 = 40 and PGR1 grows by 40.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mLIMITE10 Then

                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' This remainder can be zero or negative when 10 and 17 have already
                            ' used the limit.
                            .Item("EX18").Total = mLIMITE10 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = mLIMITE10 - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' A non-positive EX18 is replaced by 0.01. Concept 18's own Exento and
                        ' Gravado keep the values computed above, and PGR1 has already received
                        ' the total less the unadjusted EX18.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If
                End If 'If .Item("18").Capturado = True Then

            End With 'With mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
    '---------------------------------------------------------------------------------------------------------------------
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Both names refer to the same collection: mCON and mCONCEPTOS are used interchangeably
        ' below, including in the concept 21 hand-off at the end.
        Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            ':20A= (Días de vacaciones que debe por antigüedad) * (Salario diario)
            If mCON.Item("20A").Capturado = True Then
                ' For a captured 20A, Cap1 is a day count paid at the daily wage and Cap2 a direct
                ' amount; with neither set the total is 0. Either way the result is fully taxable
                ' and added to PGR1.
                If mCON.Item("20A").Cap1 <> 0 Then
                    mCON.Item("20A").Total = mCON.Item("20A").Cap1 * mTRA.SueldoDiario
                ElseIf mCON.Item("20A").Cap2 <> 0 Then
                    mCON.Item("20A").Total = mCON.Item("20A").Cap2
                Else
                    mCON.Item("20A").Total = 0
                End If

                mCON.Item("PGR1").Total += mCON.Item("20A").Total
                mCON.Item("20A").Exento = 0
                mCON.Item("20A").Gravado = mCON.Item("20A").Total - mCON.Item("20A").Exento
            Else
                ' Any trimmed settlement key other than F09 uses proportional days since the last
                ' anniversary plus the stored pending balance. F09 instead looks up a day count by
                ' completed years of service.
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                    ' Vacation days already owed to the worker, added to the proportional days
                    ' below.
                    Dim mSALDO As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRA.Clave.Trim)

                    Dim mANIVERSARIO As Date = fnUltimoAniversario(mTRA.FechaIngreso)
                    Dim mDIFMES As Integer
                    ' When the termination date falls before the anniversary computed from the
                    ' hire date, the count starts one year earlier instead.
                    If mTRA.FechaBaja < mANIVERSARIO Then
                        mANIVERSARIO = DateAdd(DateInterval.Year, -1, mANIVERSARIO)
                    End If
                    ' Inclusive day count. Example: anniversary 1 March and termination 30 March
                    ' give 29 + 1 = 30 days.
                    mDIFMES = DateDiff(DateInterval.Day, mANIVERSARIO, mTRA.FechaBaja) + 1

                    Dim mFACTOR As Double
                    Dim mDIAS As Integer
                    Dim mVACACIONES As Double
                    Dim mIMPORTE As Double
                    Dim mMONTO As Double
                    Dim mPRIMA As Double

                    ' Days accrued per day of service. Example: PrestacionVacaciones 12, 30 days,
                    ' pending balance 2 and SueldoDiario 400 give 12/365 × 30 ≈ 0.986, plus 2 ≈
                    ' 2.986 days, times 400 ≈ 1194.52.
                    mFACTOR = mTRA.PrestacionVacaciones / 365
                    mDIAS = mDIFMES
                    mVACACIONES = mFACTOR * mDIAS
                    mVACACIONES = mSALDO + mVACACIONES
                    mIMPORTE = mVACACIONES * mTRA.SueldoDiario
                    mMONTO = mCON.Item("20A").Total
                    mPRIMA = mTRA.PrestacionPrimaVacacional / 100
                    ' Cap1 keeps the day count so concept 21 can take it as its base. Total is
                    ' replaced, not added to, and the full amount is added to PGR1 as taxable.
                    mCON.Item("20A").Cap1 = mVACACIONES
                    mCON.Item("20A").Total = mIMPORTE
                    mCON.Item("PGR1").Total += mIMPORTE
                    mCON.Item("20A").Exento = 0
                    mCON.Item("20A").Gravado = mCON.Item("20A").Total - mCON.Item("20A").Exento
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                    '----------------------------------------------------------------------------
                    Dim mREGISTROS As DataTable
                    Dim mREGISTRO As DataRow
                    ' The F09 branch counts inclusive days between the settlement's own hire and
                    ' termination dates, not the worker record's dates.
                    Dim mANIVERSARIO As Double = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                    Dim mANIOS As Integer
                    Dim mDIAS As Double = 0

                    ' The quotient is truncated to whole years before it is stored in the
                    ' Integer. 548 days is 1.50 years and gives 1; 730 days gives 2.
                    mANIOS = Math.Truncate(mANIVERSARIO / 365)
                    mANIOS = CInt(Decimal.Truncate(mANIOS))

                    ' Service under one full year is treated as one year, so the lookup is never
                    ' asked for fewer than 1.
                    mANIOS = IIf(mANIOS <= 0, 1, mANIOS)

                    ' One row of day factors is fetched by company key, the fixed codes shown and
                    ' the year count. A Nothing result leaves mDIAS at 0, so 20A becomes 0.
                    mREGISTROS = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mANIOS)
                    If (Not (mREGISTROS Is Nothing)) Then
                        ' Only the first row is used. An empty table makes Rows(0) throw, and the
                        ' catch reports it with 20A's Cap1 and Total left unchanged and the
                        ' concept 21 hand-off skipped.
                        mREGISTRO = mREGISTROS.Rows(0)
                        ' A DBNull factor counts as 0 days.
                        mDIAS = IIf(Not IsDBNull(mREGISTRO("VACACIONES_DIF")), mREGISTRO("VACACIONES_DIF"), 0)
                    End If

                    ' Unlike the other two branches, F09 does not add this amount to PGR1,
                    ' although the concept is still marked fully taxable.
                    mCON.Item("20A").Cap1 = mDIAS
                    mCON.Item("20A").Total = mDIAS * mTRA.SueldoDiario
                    mCON.Item("20A").Exento = 0
                    mCON.Item("20A").Gravado = mCON.Item("20A").Total - mCON.Item("20A").Exento


                End If
            End If
            ' Hands the vacation day count to concept 21 when 21 has neither a manual flag nor a
            ' day value, and marks 21 captured so p_21_PRIMA_VACACIONAL_FIN_ takes its captured
            ' path. When 20A was captured by amount, its Cap1 is 0, so 21 is marked captured with
            ' 0 days.
            If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                mCONCEPTOS.Item("21").Cap1 = mCON.Item("20A").Cap1
                mCONCEPTOS.Item("21").Capturado = True
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try

    End Function
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRA = mTRABAJADOR
                Dim mPER = mPERIODO
                Dim mANU = mCONCEPTOSANUALES
                ' A captured 21, including one marked by p_20A_VacacionesProporcion, gets Cap2
                ' from the worker's f_pvaca and is computed by p_21_PRIMA_VACACIONAL_CAPTURADA_.
                ' Otherwise the base class's proportional formula runs on the same collections.
                If .Item("21").Capturado = True Then
                    .Item("21").Cap2 = mTRA.f_pvaca
                    Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRA, mPER, mCONCEPTOS, mANU)
                Else
                    Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRA, mPER, mCONCEPTOS, mANU)
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------------------------------------------
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRA As CLS_TRABAJADOR = mTRABAJADOR
                ' For a captured 30, Cap1 and Cap2 are both read as amounts and the first non-zero
                ' wins. The exemption cap further down still applies to captured amounts.
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' The count starts on 1 January of the current system year, not of the
                        ' payroll period. It is moved to the hire date when the worker joined
                        ' later in that year.
                        Dim mFECHA As Date = CDate("01/01/" & Date.Now.Year.ToString)

                        If mTRA.FechaIngreso >= mFECHA Then
                            mFECHA = mTRA.FechaIngreso
                        End If

                        ' Absences of types F, P, X and S between the start and the termination
                        ' date are counted one day per row and taken off the days. With no absence
                        ' table, mDiasCapital stays 0.
                        Dim mAusentismos As DataTable = mTRA.GetAusentismos
                        Dim mDiasCapital As Integer
                        Dim mFiltro As String
                        Dim mDATOWHERE() As DataRow
                        If Not mAusentismos Is Nothing Then
                            mFiltro = "(fecha_ausentismo>=#" & Format(mFECHA, "MM/dd/yyyy") & "#)" & _
                                     " AND (fecha_ausentismo<=#" & Format(mTRA.FechaBaja, "MM/dd/yyyy") & "#)" & _
                                     " AND (tipo_ausentismo IN ('F','P','X','S'))"
                            mDATOWHERE = mAusentismos.Select(mFiltro)
                            mDiasCapital = mDATOWHERE.Length
                        End If

                        Dim mDIAS As Integer
                        Dim mFACTOR As Double
                        Dim mDIFMES As Integer
                        Dim mMONTO As Double
                        Dim mIMPORTE As Double

                        mDIFMES = DateDiff(DateInterval.Day, mFECHA, mTRA.FechaBaja)
                        mDIFMES -= mDiasCapital
                        ' Inclusive count after absences; a termination date before the start
                        ' gives 0. Example: 1 January to 31 March of a non-leap year is 89 days,
                        ' less 4 absences is 85, plus 1 is 86.
                        mDIFMES = IIf(mTRA.FechaBaja >= mFECHA, mDIFMES + 1, 0)
                        ' Example: PrestacionAguinaldo 15 and 86 days give 15/365 × 86 ≈ 3.534
                        ' days, and at SueldoDiario 400 that is ≈ 1413.70.
                        mFACTOR = mTRA.PrestacionAguinaldo / 365
                        mDIAS = mDIFMES
                        mIMPORTE = mFACTOR * mDIAS
                        mMONTO = mIMPORTE * mTRA.SueldoDiario

                        ' Cap1 holds the fractional proportional day count and Total the amount,
                        ' replacing any earlier total.
                        .Item("30").Cap1 = mFACTOR * mDIAS
                        .Item("30").Total = mMONTO
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' Same year-of-service lookup as the F09 vacation branch, reading
                        ' AGUINALDO_DIF instead. CInt rounds a fractional factor to a whole day
                        ' before it is multiplied by the wage.
                        Dim mANIVERSARIO As Double = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1
                        Dim mANIOS As Integer
                        Dim mDIAS As Integer = 0
                        Dim mREGISTROS As DataTable
                        Dim mREGISTRO As DataRow

                        mANIOS = Math.Truncate(mANIVERSARIO / 365)
                        mANIOS = CInt(Decimal.Truncate(mANIOS))

                        mANIOS = IIf(mANIOS <= 0, 1, mANIOS)

                        mREGISTROS = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mANIOS)
                        If (Not (mREGISTROS Is Nothing)) Then
                            ' First row only. An empty table throws into the catch before the
                            ' exemption split below runs, leaving EX30 and PGR2 untouched.
                            mREGISTRO = mREGISTROS.Rows(0)
                            mDIAS = CInt(IIf(Not IsDBNull(mREGISTRO("AGUINALDO_DIF")), mREGISTRO("AGUINALDO_DIF"), 0))
                        End If

                        .Item("30").Cap1 = mDIAS
                        .Item("30").Total = mDIAS * mTRA.SueldoDiario
                    End If
                End If

                ' The exempt room is 30 days of minimum wage minus what EX30 has already
                ' accumulated this year, floored at zero. Example: minimum 100 gives 3000, and
                ' with 1000 already accumulated the room is 2000.
                Dim mMaxExento As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30) - mANUALES.Item("EX30").AcumuladoAnual
                mMaxExento = IIf(mMaxExento < 0, 0, mMaxExento)

                ' Example: with room 2000 and Total 2500, EX30 and Exento become 2000, Gravado
                ' 500, and PGR2 grows by 500. Total 1500 is wholly exempt and PGR2 grows by 0.
                If .Item("30").Total > mMaxExento Then
                    .Item("EX30").Total = mMaxExento
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mMaxExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With 'With mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------------------------
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mFINIQUITO As CLS_FINIQUITO)


        Try
            ' The With block targets the single concept 32, so every bare member below belongs to
            ' it.
            With mCONCEPTOS("32")
                ' The captured path applies only when the settlement key is not F05. An F05
                ' settlement goes to the data-driven branch even when captured, and uses Cap3 as
                ' its daily rate.
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    ' For a captured 32, Cap1 is a day count paid at the daily wage while Cap2 and
                    ' Cap3 are direct amounts; the first non-zero one wins.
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
                    If mFINIQUITO.ClaveFiniquito <> "F05" Then
                        ' Settlement data is tried in this order: fixed amount, months, indemnity
                        ' days, seniority days. The first non-zero one sets both the day count in
                        ' Cap1 and the Total; if all are zero, 32 keeps its previous values.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            ' Cap1 is back-computed from the amount. Example: AntiguedadMonto
                            ' 36000 at SueldoDiario 400 gives 90 days.
                            .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            ' A month counts as 30 days. Example: 3 months at SueldoDiario 400
                            ' give Cap1 90 and Total 36000.
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        ' F05 uses the concept's own Cap3 as the daily rate in place of the
                        ' worker's wage, so Cap3 must already hold that rate when this runs.
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                            .Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                            .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Total = mFINIQUITO.IndemnizacionMeses * 30 * .Cap3
                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Cap1 = mFINIQUITO.IndeminizacionDias
                            .Total = mFINIQUITO.IndeminizacionDias * .Cap3
                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Cap1 = mFINIQUITO.AntiguedadDias
                            .Total = mFINIQUITO.AntiguedadDias * .Cap3
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mSal_Min As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                ' A captured 32A reads Cap1 or Cap2 as an amount, not as days.
                If mCONCEPTOS.Item("32A").Capturado = True Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' The /365 and ×365 cancel, so Cap1 is AntiguedadDias times Antiguedad.
                    ' Example: 20 days per year and Antiguedad 5 give 100 days, and at
                    ' SueldoDiario 400 Total is 40000.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
                ' Every path, captured or not, adds 32A to PGR3 and reports it as fully taxable.
                ' PGR3 is added to, not set.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' 32B is set from Cap1 only when captured. Otherwise its total is left as found,
                ' and no exempt or taxable split is made here.
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function


    '-------------------------------------------------------------------------------------------
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ' The daily base for the seniority premium is capped at twice the minimum wage
            ' returned by GetSalarioMinimo_.
            Dim mSAL_MIN As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
            If mCONCEPTOS.Item("33").Capturado = True Then
                ' A captured Cap1 is a total day count, paid at the lower of the wage and the cap
                ' and not multiplied by seniority. Cap2 is a direct amount.
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (mSAL_MIN * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mSAL_MIN * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else

                ' The calculated premium is PrimaAntiguedad days per year of Antiguedad at the
                ' capped wage. Example: minimum 100 gives a cap of 200; SueldoDiario 400,
                ' PrimaAntiguedad 12 and Antiguedad 5 give 200 × 12 × 5 = 12000. Cap1 stores the
                ' per-year days, not the total.
                If mTRABAJADOR.SueldoDiario > (mSAL_MIN * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = ((mSAL_MIN * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Below the cap the worker's own wage is used. Example: SueldoDiario 150,
                    ' PrimaAntiguedad 12 and Antiguedad 5 give 9000.
                    mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("44")
                ' For a captured 44, the first non-zero Cap becomes the total. The whole amount is
                ' exempt and EX44 is set to it.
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
                    .Exento = .Total
                    ' EX44 is assigned here and then added to by
                    ' p_44A_LiquidacionFondoAhorroEmpresa. 44 must therefore run first for EX44 to
                    ' end as the sum of both.
                    mCONCEPTOS("EX44").Total = .Exento
                Else
                    ' Uncaptured 44 is the opening balance 54 plus this run's concept 42, all
                    ' exempt. Example: balance 5000 and 42 of 200 give 5200. When the saldos
                    ' collection yields Nothing for 54, Total and Exento are not reset and concept
                    ' 42 is added to whatever they held.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------------------------
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            '-------------------------------------------------------------------
            With mCONCEPTOS("44A")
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
                    .Exento = .Total
                    ' EX44 is added to rather than replaced, so the 44 and 44A exempt amounts
                    ' accumulate in one concept.
                    mCONCEPTOS("EX44").Total += .Exento
                Else
                    ' Same as 44 but from balance 54A. Concept 42 is added here as well, so it
                    ' counts once in each of 44 and 44A.
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------------------------------------------------------------------
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRA As CLS_TRABAJADORc
        Try
            '
            '============================================================
            'ENTERO INFERIOR ---> TRUNCATE
            'ENTERO SUPERIOR ---> TRUNCATE + 1
            'Salario Minimo ---> PARÁMETROS DE OPERACIÓN
            '============================================================
            '=== P_45_ValesDespensa_FIN - LIMITADA POR EL TOPE MÁXIMO DE EXENCION DE DESPENSA
            Dim mPER As CLS_PERIODO = mPERIODO
            mTRA = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTotalDespensa, mTotalExento As Double
            Dim mSalMin As Double
            Dim mDias As Integer
            Dim mPorcentaje As Double
            Dim mMontoDespensa As Double

            ' Two counts for the previous and current accumulation month are taken from the
            ' worker's key, exercise and month. Their sum is used as the day count for the voucher
            ' amount.
            Dim mMONTO_DESPENSA_MES_ANTERIOR As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRA.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
            Dim mMONTO_DESPENSA_MES_ACTUAL As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRA.Clave.Trim, mPER.Ejercicio, mPER.MesAcumula)
            Dim mTOTAL_MES As Double = mMONTO_DESPENSA_MES_ANTERIOR + mMONTO_DESPENSA_MES_ACTUAL
            ' The implicit Double-to-Integer conversion rounds to the nearest whole number, with
            ' halves going to even.
            mDias = mTOTAL_MES
            ' The cap is 30 days of minimum wage rounded to a whole amount. Example: minimum
            ' 103.74 gives 3112.2, which rounds to 3112.
            mSalMin = GetSalarioMinimo_(mTRA, mPER) * 30

            mSalMin = Math.Round(mSalMin, 0)

            mMontoDespensa = 0
            ' Total starts at 0. A captured Cap1 of 0, or an uncaptured worker with no days,
            ' therefore leaves 45 at 0 and skips the exempt split.
            mCON.Item("45").Total = 0
            If mCON.Item("45").Capturado = True Then
                mMontoDespensa = mCON.Item("45").Cap1
            ElseIf mTOTAL_MES <> 0 Then
                ' Worker types starting with S use ValesDespensaSp and all others ValesDespensaCp.
                ' Example: SueldoDiario 400, 30 days and a rate of 0.1 give 1200.
                If Mid(mTRA.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mPorcentaje = gPARAMS02.ValesDespensaSp
                    mMontoDespensa = (mTRA.SueldoDiario * mDias) * mPorcentaje
                Else
                    mPorcentaje = gPARAMS02.ValesDespensaCp
                    mMontoDespensa = (mTRA.SueldoDiario * mDias) * mPorcentaje
                End If
            End If
            If mMontoDespensa <> 0 Then
                ' The amount, captured or calculated, is capped at the monthly limit. Example:
                ' 3500 against a cap of 3112 becomes 3112.
                If mMontoDespensa > mSalMin Then
                    mMontoDespensa = mSalMin
                End If

                ' Rounds to a whole amount, with fractions above .5 going up and exactly .5 or
                ' less going down. Example: 1200.5 gives 1200 and 1200.6 gives 1201.
                If (mMontoDespensa - Decimal.Truncate(mMontoDespensa)) > 0.5 Then
                    mMontoDespensa = Decimal.Add(Decimal.Truncate(mMontoDespensa), 1)
                Else
                    mMontoDespensa = Decimal.Truncate(mMontoDespensa)
                End If
                mCON.Item("45").Total = mMontoDespensa

                ' The amount was already capped at the whole-number mSalMin, so mDesTop equals
                ' Total here and the PGR1 addition below is 0.
                Dim mDesTop As Double = IIf(mCON.Item("45").Total <= mSalMin, mCON.Item("45").Total, mSalMin)
                '   [EX49] = R1C2 + R1C4  ( VALE DE DESPENSA = EXENTO )
                mCON.Item("EX49").Total = mDesTop
                ' The voucher's exempt part is also added to the EXEN accumulator, besides being
                ' set in EX49.
                mCON.Item("EXEN").Total += mCON.Item("EX49").Total
                '   [PGR1] = R2C2 + R1C5  ( COLOCA EXCEDENTE EN PERCEPCIÓN GRAVADA )
                mCON.Item("PGR1").Total += (mCON.Item("45").Total - mCON.Item("EX49").Total)
                mCON.Item("45").Exento = mDesTop
                mCON.Item("45").Gravado = mCON.Item("45").Total - mCON.Item("45").Exento
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------------------------------------------------------------------------------
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            '---------------------------------------------------
            With mCONCEPTOS("49Y")
                ' For a captured 49Y, the first non-zero Cap becomes the total. Otherwise the
                ' total comes from balance 64 and stays as found when that balance is Nothing; no
                ' exempt split is made here.
                If .Capturado = True Then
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
                    If Not mSALDOS("64") Is Nothing Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    '=========================================================================================================================================
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            '---------------------------------------------------
            With mCONCEPTOS("49Z")
                ' 49Z changes only when captured; otherwise its total is left as found.
                If .Capturado = True Then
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

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    '=========================================================================================================================================
    '                               ISPT
    '=========================================================================================================================================
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                              ByVal mPERIODO As CLS_PERIODO, _
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            '-----------------------------------------------------------------------------------------------------
            'OBTENER TABLA DE IMPUESTOS
            'IMP1 = LIMITE_INFERIOR + ( BASE_GRAVABLE * PORCENTAJE_EXCEDENTE ) + CUOTA_FIJA
            'CRED = TABLA DE IMPUESTOS
            '-------------------------------------------------------------
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mANU As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mSECUENCIASRESTANTES As Integer = mPER.SecuenciasMes - mPER.SecuenciaActual + 1

            Dim mTABLA113 As CLS_TABLAS_IMPUESTOS
            Dim mTABLA114 As CLS_TABLAS_IMPUESTOS
            Dim mTABLA115 As CLS_TABLAS_IMPUESTOS
            Dim mLimInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mImp1 As Double
            Dim mCre1 As Double
            Dim mBaseGravable As Double
            Dim mISPT As Double

            '-----------------------
            If mCON.Item("PGR1").Capturado = True Then
                ' A captured PGR1 replaces the accumulated taxable total with Cap1, and the tax
                ' base then excludes this month's earlier accumulation.
                mCON.Item("PGR1").Total = mCON.Item("PGR1").Cap1
                mBaseGravable = mCON.Item("PGR1").Total
            Else
                ' The base is this run's taxable perceptions plus what was already taxed this
                ' month. Example: PGR1 6000 and 4000 accumulated give a base of 10000.
                mBaseGravable = mCON.Item("PGR1").Total + mANU.Item("PGR1").AcumuladoMensual
            End If
            ' Rows of tax tables 113 and 115 are selected for the base before the tax and the
            ' credit are computed.
            mTABLA113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravable)
            mTABLA114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravable)
            mTABLA115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravable)

            If mCON.Item("IMP1").Capturado = True Then
                mCON.Item("IMP1").Total = mCON.Item("IMP1").Cap1
            Else
                mLimInferior = mTABLA113.LimiteInferior
                mCuotaFija = mTABLA113.CuotaFija
                mExcedente = mTABLA113.Excedente / 100
                ' Tax is (base − lower limit) × rate + fixed fee, less tax already withheld this
                ' month. Example: base 10000, lower limit 8000, rate 20 and fixed fee 500 give
                ' 2000 × 0.20 + 500 = 900; with 300 already in IMP1 this month the result is 600.
                mImp1 = mBaseGravable - mLimInferior
                mImp1 = mImp1 * mExcedente
                mImp1 = mImp1 + mCuotaFija
                mCON.Item("IMP1").Total = mImp1 - mANU.Item("IMP1").AcumuladoMensual
            End If

            If mCON.Item("CRED").Capturado = True Then
                mCON.Item("CRED").Total = mCON.Item("CRED").Cap1
            Else
                ' The credit is the fixed amount in the table 115 row, less credit already applied
                ' this month.
                mCre1 = mTABLA115.CuotaFija
                mCON.Item("CRED").Total = mCre1 - mANU.Item("CRED").AcumuladoMensual
            End If

            ' Example: IMP1 600 and CRED 250 leave 350, which goes to 51.
            mISPT = mCON.Item("IMP1").Total - mCON.Item("CRED").Total

            mCON.Item("IMP1").Total = mCON.Item("IMP1").Total
            mCON.Item("CRED").Total = mCON.Item("CRED").Total
            ' A positive result goes to 51 with 51A at 0. A zero or negative result is put in 51A
            ' and then, if non-zero, both are cleared, so a negative result leaves 51 and 51A at
            ' 0.
            If mISPT > 0 Then
                mCON.Item("51").Total = mISPT
                mCON.Item("51A").Total = 0
            Else
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = mISPT
            End If
            If mCON.Item("51A").Total <> 0 Then
                mCON.Item("51").Total = 0
                mCON.Item("51A").Total = 0
            End If

            '----------------------------CAPTURA MANUAL ISPT----------------------------------
            If mCON.Item("51").Capturado Then
                ' Manual captures override the computed tax. 51A is checked last, so it wins when
                ' both 51 and 51A are captured.
                mCON.Item("51").Total = mCON.Item("51").Cap1
                mCON.Item("51A").Total = 0
            End If

            If mCON.Item("51A").Capturado Then
                mCON.Item("51A").Total = mCON.Item("51A").Cap1
                mCON.Item("51").Total = 0
            End If
            '------------------------------------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '-------------------------------------------------------------
            With mCONCEPTOS
                ' Uncaptured 53 copies the voucher total of 45, so it has to run after
                ' p_45_ValesDespensa_FIN.
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '-------------------------------------------------------------------------------------------------------------------------------
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' The saving-fund amount already returned this year is read from the annual
            ' accumulation of 54B.
            Dim mFONDO_A_FAVOR As Double = mANUALES("54B").AcumuladoAnual
            With mCONCEPTOS("54B")
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                If .Capturado = True Then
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
                    If Not mSALDOS("54") Is Nothing Then
                        ' Balances 54 and 54A, plus twice this run's concept 42, less what was
                        ' already returned this year. Example: 5000 + 5000 + 2 × 200 − 1000 =
                        ' 9400. When 54 is Nothing the total is left unchanged, even if 54A
                        ' exists.
                        .Total = (mSALDOS("54").Saldo + If(mSALDOS("54A") Is Nothing, 0, mSALDOS("54A").Saldo)) + (mCON.Item("42").Total * 2) - (mFONDO_A_FAVOR)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '---------------------------------------------------------------------------------------------------------------------------
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' 99 changes only when captured; otherwise it keeps its total.
                If .Item("99").Capturado = True Then
                    .Item("99").Total = .Item("99").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------------------------------------------------------
    '=========================================================================================================================================
    '                                       MÉTODOS DE LA CONTROLADORA
    '=========================================================================================================================================
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRA As CLS_TRABAJADORc
        Try
            mTRA = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured DVIG takes Cap1 directly; the non-negative floor at the end still
            ' applies.
            If mCON.Item("DVIG").Capturado = True Then
                mCON.Item("DVIG").Total = mCON.Item("DVIG").Cap1
            Else

                ' With PagoConfianza on, a worker type other than SA in a month-end period is
                ' limited to 15 days. That limit applies when the period has at least 15 days and
                ' the worker more than 15.
                If gPARAMS02.PagoConfianza = True Then
                    'PAGO X SEMANA
                    If mTRA.TipoTrabajador.Trim <> "SA" And mPER.IsMesFin = True Then

                        ' Example: period Dias 16, DiasTrabajados 20 and DVAC 2 give 15 − 2 = 13.
                        ' DiasTrabajados 15 falls to the else branch and gives 15 − 2 = 13 as
                        ' well.
                        If mPER.Dias >= 15 And mTRA.DiasTrabajados > 15 Then
                            mCON.Item("DVIG").Total = 15 - mCON.Item("DVAC").Total
                        Else
                            mCON.Item("DVIG").Total = (mTRA.DiasTrabajados) - mCON.Item("DVAC").Total
                        End If
                    Else
                        'PAGO DIARIO
                        mCON.Item("DVIG").Total = (mTRA.DiasTrabajados) - mCON.Item("DVAC").Total
                    End If

                Else
                    mCON.Item("DVIG").Total = (mTRA.DiasTrabajados) - mCON.Item("DVAC").Total
                End If
            End If
            ' Vacation days larger than worked days would make DVIG negative, so it is floored at
            ' 0.
            If mCON.Item("DVIG").Total < 0 Then
                mCON.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '=
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim mYEAR As Integer = CInt(mPER.FechaCorteFinal.Month.ToString) - 1
            Dim mMON As Integer = CInt(mPER.FechaCorteFinal.Year.ToString)
            If mYEAR <= 0 Then
                mYEAR = 12
                mMON -= 1
            End If
            Dim mFECHAINICIAL As Date = CDate("23/" & mYEAR & "/" & mMON)
            Dim mFECHAFINAL As Date = CDate("22" & "/" & mPER.FechaCorteFinal.Month.ToString & "/" & mPER.FechaCorteFinal.Year.ToString)
            Dim mAusentismos As DataTable = mTRA.GetAusentismos
            Dim mFiltro As String
            Dim mDIASAU As DataRow()
            Dim mDIAFAU As Integer
            If Not mAusentismos Is Nothing Then
                ' Absences of types F, I, O, P, R, S and PE within the period's cut dates count
                ' one day per row. With no absence table, the count stays 0.
                mFiltro = "(fecha_ausentismo>=#" & Format(mPER.FechaCorteInicial, "MM/dd/yyyy") & "#)" & _
                              " AND (fecha_ausentismo<=#" & Format(mPER.FechaCorteFinal, "MM/dd/yyyy") & "#)" & _
                              " AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                mDIASAU = mAusentismos.Select(mFiltro)
                mDIAFAU = mDIASAU.Length
            End If
            mCON.Item("DAUS").Total = 0
            mCON.Item("DAUS").Total = mDIAFAU
            ' Absence days are taken from DVIG, so DVIG must already be computed, and the result
            ' is floored at 0.
            mCON.Item("DVIG").Total -= mCON.Item("DAUS").Total
            If mCON.Item("DVIG").Total < 0 Then
                mCON.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    '-------------------------------------------------------------------------------------------------------------------------

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Cantidad entera inferior [TOTA] = INT(R2C3)
            'Redondeo                 [REDO] = R2C3 - R2C4
            'Nueva deducción          [DEDU] = R2C5 + R2C6
            '-------------------------------------------------------------
            With mCONCEPTOS
                ' The net is rounded to a whole amount, and the rounding difference is booked as a
                ' deduction so PERC − DEDU still equals TOTA. Example: PERC 10000.37 and DEDU 1500
                ' give TOTA 8500, REDO 0.37, DEDU 1500.37.
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round with no mode rounds halves to even, so 8500.5 gives 8500. Example: a
                ' net of 8500.62 gives 8501, REDO −0.38 and DEDU 1499.62.
                Dim mTOTA As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mREDO As Double = .Item("TOTA").Total - mTOTA
                mREDO = Math.Round(mREDO, 2)
                .Item("REDO").Total = mREDO
                .Item("TOTA").Total = mTOTA
                ' Adding REDO back into DEDU keeps the totals balanced; a negative REDO lowers the
                ' deductions.
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function


    '-------------------------------------------------------------------------------------------
    '==============================================================================================================================================
    '-------------------------------------------------------------------------------------------------------------------------
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates to the base calculation and reports any exception under this method's
            ' name.
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    '=========================================================================================================================================
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        ' The sequence is day counters, then perceptions, PERC, EXEN and PGR1 totals, then
        ' deductions and tax, mode-dependent IMSS and provisions, and finally electronic-payroll
        ' totals. Formulas that read another concept's total must keep their place in it.
        Try
            '===========================================================================================================================
            '                       INICIALIZA IMPORTES Y DIAS DE LA COLLECCIÓN DE CONCEPTOS
            '===========================================================================================================================
            Me.c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '===========================================================================================================================
            '                       CALCULA PERCEPCIONES
            '===========================================================================================================================
            'Sueldo, Retardos, Faltas Injustificadas, Incapacidades,Suspensiones


            Me.p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'p_02_SeptimoDia
            Me.p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'p_04_CuartosExtras
            Me.p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Me.p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'p_06_Destajos
            Me.p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'p_07_Nivelacion Puesto
            Me.p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'p_08_DescDespensa
            Me.p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            'p_10_HORAS_EXTRAS_FIN
            Me.p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            'P_12_ANTICIPO_SUELDO
            Me.p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_13_GRATIFICACIONES
            Me.p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_14_RETROACTIVO
            Me.p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_15_TURNOS_DOBLES
            Me.p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_16_COMPENSACIONES
            Me.p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_19_PRIMA_DOMINICAL_
            Me.p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_20_VACACIONES
            Me.p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_20A_VacacionesProporcion
            Me.p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'p_21_PRIMA_VACACIONAL_FIN
            Me.p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            Me.p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_29_OTRAS_PERCEPCIONES
            Me.p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_30_AguinaldoProporcion
            Me.p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_32_Indemnizacion
            Me.p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            ' 32 and 33 set no Exento or Gravado of their own here. c_EXENTOS_INDEMNIZACION_ runs
            ' only after 32, 32A, 32B and 33 have all set their totals.
            Me.p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            Me.p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_33_PRIMA_ANTIGUEDAD
            Me.p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'c_EXENTOS_INDEMNIZACION_
            Me.c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_40_PremioPuntualidad
            Me.p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'p_41_PremioAsistencia
            Me.p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'p_42_FondoAhorro
            Me.p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            'p_44_LiquidacionFondoAhorroTrabajador
            Me.p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            'p_44A_LiquidacionFondoAhorroEmpresa
            Me.p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            'p_45_ValesDespensa_FIN
            Me.p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'p_46_SubsidioPorIncap
            Me.p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_49Z_LiquidacionIntereses Caja
            Me.p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            'p_49Y_LiquidacionCajaAhorro
            Me.p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            'p_50_AjusteSueldosNetos
            Me.p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'p_56B_Rembolso Infonavit
            Me.p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'fnAplicaPercepciones
            Me.fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            'c_PERC_PERCEPCIONES
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'c_EXEN_EXENTOS_NOMINA
            Me.c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'c_PGR1_PERCEPCION_GRAVADA_
            Me.c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '===========================================================================================================================
            '         CALCULA DEDUCCIONES APLICABLES A FINIQUITOS Y LIQUIDACIONES
            '===========================================================================================================================
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            'p_51_ISPT
            Select Case gPARAMS02.ISPTProyectaPeriodo
                ' ISPTProyectaPeriodo selects the tax method. Any value other than 1, 2 or 3
                ' computes no ISPT in this run, and the later adjustments work on whatever 51
                ' holds.
                Case 1
                    Me.d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    Me.d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    ' d_51_ISPT_ProyectaSUBSMen_FIN is Overridable, so a subclass's version runs
                    ' here in its place. It reads the PGR1 built by the perceptions above.
                    Me.d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            'd_51x_REGLAMENTO_86
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'd_51xx_REGLAMENTO_79
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            'd_51C_AJUSTE_CREDITO
            Call d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            'IMSS
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                'd_52_Imss
                Me.d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            'd_53_VALES_DESPENSA
            Me.d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'd_54_FONDO_AHORRO
            Me.d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            'd_55_PENSION_ALIMENTICIA_
            Call Me.d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'd_56_INFONAVIT
            Me.d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            'd_56A_AJUSTE_INFONAVIT
            Call Me.d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'd_58_CUOTA_SINDICAL_
            Call Me.d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call Me.d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            'd_59_COMEDOR
            Call Me.d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'd_60A_SEGVIDAMONT_
            Call Me.d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'd_61_ANTICIPO_SUELDO
            Call Me.d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'd_66_SEGURO_VIVIENDA
            Me.d_66_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            'd_99_SOBRE GIRO
            Me.d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Provisions are computed only when the operation mode starts with A, the same test
            ' that gates IMSS above.
            If Mid(gPARAMS02.Modo_Operacion, 1, 1) = "A" Then
                'c_PIMSP_PROVISION_IMSS_
                Call Me.c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'c_PINFP_PROVISION_INFONAVIT_
                Call Me.c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'c_AGUI_PROVISION_AGUINALDO_
                Call Me.c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'c_PVAC_PROVISION_VACACIONES_
                Call Me.c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'c_SAR_PROVISION_SAR_
                Call Me.c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                'c_PROPV_PROVISION_PRIMA_VACACIONES_
                Call Me.c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            '=========================================================================================================================================
            '                                       MÉTODOS DE CÁLCULO PARA NOMINA ELECTRÓNICA
            '=========================================================================================================================================
            'c_AYDE_Deportes
            Me.c_AYDE_Deportes_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'c_PERC_PERCEPCIONES
            Me.c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' c_PERC_PERCEPCIONES_ runs a second time just before this, after all deductions and
            ' provisions. The net and remainder steps that follow then use both fresh totals.
            Me.c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Me.c_REMA_REMANENTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AEAD_APOYO_ACT_DEPORTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AEBE_APOYO_BECAS_ESTUDIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AEDE_APOYO_DESAYUNO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AERE_APOYO_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_AGMD_APOYO_GASTOS_MEDICOS_DENTALES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Me.c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " + ex.Message)
            ' Unlike the individual formulas, this method rethrows after showing the message, so
            ' the caller sees the failure. A bare Throw keeps the original stack trace.
            Throw
        End Try
        '---terminan operaciones
    End Sub
End Class
