' Computes the pay, deductions and totals of a worker's exit settlement, working on one shared
' concept collection keyed by concept codes such as "10", "20A", "30" or "PGR1".
' ProcesarCalculoFiniquito is the entry point: it first fills the day counters, then prices each
' perception, then builds the perception, exempt and taxed totals, then runs taxes and deductions,
' provisions and the final totals, in a fixed order. Many steps read values an earlier step wrote,
' such as DVIG, EX10, 42, 45 or the 21 capture, and several add to running sums such as PGR1, EX44
' and PSGR, so moving or repeating a call changes the result. Rates and ceilings come from
' gPARAMS02, and vacation balances and unexcused absences come from gdtVACACIONESSALDOS and
' gdtFALTAS. Each calculation method catches its own exceptions and only shows a message box; only
' the entry point rethrows.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Concept entries carry captured inputs in Cap1, Cap2 and Cap3, a Capturado flag that in most
''' methods takes priority over the computed path, the amount in Total, and an exempt and taxed
''' split in Exento and Gravado, where Gravado is kept as Total minus Exento. EXnn entries mirror
''' the exempt part of concept nn. PGR1, PSGR and EX44 are running sums: methods that add to them
''' must run exactly once per calculation, or the amount is counted twice.
''' </summary>
Public Class CLS_CRYSTAL_LANRANIA_fin
    Inherits CLS_CRYSTAL_LANRANIA
    Dim OPERACION As String

#Region " CALCULO DE PERCEPCIONES  "
    ''' <summary>
    ''' Prices overtime concepts 10, 11, 17 and 18 and splits each into exempt and taxed parts.
    ''' Concepts 10, 17 and 18 share one exemption ceiling: 17 only gets what EX10 leaves, and 18
    ''' only what EX10 and EX17 leave, so the three blocks must stay in this order. Workers earning
    ''' at or below SalarioMinimoDf get the full amount exempt, and in that case nothing is added to
    ''' PGR1. Concept 11 is taxed in full.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTrabajadorCalc As CLS_TRABAJADOR = mTRABAJADOR

                ' Zeroed first so a repeat run starts from nothing; later blocks read EX10, so it
                ' must be current before concepts 17 and 18 are priced.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The ceiling multiplier depends on concept 10's Cap1 alone. Cap1 = 8 gives 1 and
                ' Cap1 = 12 gives 2, which doubles every ceiling computed below, including the
                ' ones for 17 and 18.
                Dim mHrsExtras As Integer = CInt(IIf(.Item("10").Cap1 < 9, 1, 2))
                Dim mTopeHrsExtas As Double = 0


                'Calculo de Horas Extras Dobles
                If .Item("10").Capturado Then
                    ' Cap1 is a count of hours, each priced at twice the hourly rate SueldoDiario
                    ' / 8; Cap2 is a direct amount. If both are nonzero or both are zero, neither
                    ' branch runs and Total keeps the zero set above. Example: SueldoDiario 400
                    ' and Cap1 4 give 50 × 2 × 4 = 400.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = (mTrabajadorCalc.SueldoDiario / 8 * 2) * .Item("10").Cap1
                    End If

                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The ceiling uses UMA_Diario or SalarioMinimoDf, depending on the concept's
                    ' Exento_UMA flag. With a base of 100 it is 500 when the multiplier is 1 and
                    ' 1000 when it is 2.
                    mTopeHrsExtas = CDbl(IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mHrsExtras
                    If mTrabajadorCalc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Half of the amount is exempt until that half passes the ceiling; any
                        ' excess stays taxed. Example with a ceiling of 500: Total 400 gives 200
                        ' exempt and 200 added to PGR1, while Total 1400 has a half of 700, so 500
                        ' is exempt and 900 goes to PGR1.
                        If (.Item("10").Total / 2) <= mTopeHrsExtas Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = mTopeHrsExtas
                            .Item("PGR1").Total += .Item("10").Total - mTopeHrsExtas
                            .Item("10").Exento = mTopeHrsExtas
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                'Calculo de Horas Extras Triples
                If .Item("11").Capturado Then
                    ' Triple time is Cap1 hours at three times SueldoDiario / 8, and Cap2 is not
                    ' read here. Example: SueldoDiario 400 and Cap1 2 give 50 × 3 × 2 = 300, all
                    ' of it taxed and added to PGR1.
                    .Item("11").Total = (mTrabajadorCalc.SueldoDiario / 8 * 3) * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, Cap1 here is multiplied by twice the full
                        ' SueldoDiario, not by an hourly rate. Cap2 again gives a direct amount
                        ' when Cap1 is zero.
                        .Item("17").Total = mTrabajadorCalc.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    mTopeHrsExtas = CDbl(IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mHrsExtras

                    If mTrabajadorCalc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The half of 17 is checked together with what concept 10 already used.
                        ' Example with a ceiling of 500, EX10 200 and Total 800: 400 + 200 = 600
                        ' is over 500, so EX17 = 300 and the other 500 is taxed.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= mTopeHrsExtas Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = mTopeHrsExtas - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mTopeHrsExtas - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTrabajadorCalc.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    mTopeHrsExtas = CDbl(IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mHrsExtras
                    If mTrabajadorCalc.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 may only use the part of the ceiling left after both EX10 and
                        ' EX17. Example with a ceiling of 500, EX10 200 and EX17 100: half of 18
                        ' up to 200 stays fully exempt, and anything above is taxed.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= mTopeHrsExtas Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mTopeHrsExtas - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mTopeHrsExtas - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                    End If
                End If
            End With

        Catch ex As Exception
            ' Like every calculation method in this class, the error is only shown and not passed
            ' on, so the run goes on with whatever concept values were written before the failure.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    'Actualizado Octubre 21 de 2011
    'Ajueste en calculos 08_08_13
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Prices the Sunday premium as number of primas × SueldoDiario × PrimaDominical, then
        ' exempts up to one UMA or minimum-wage base per prima. Cap2 is a count that is paid
        ' without further checks. Cap1 is a count that is first filtered by the worker-type,
        ' department and position exclusion lists and by a Sunday rest day; an excluded worker has
        ' Capturado cleared and gets no amount.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' The method leaves only when all three inputs are empty. A captured entry
                    ' with both counts at zero passes this line but matches neither branch below,
                    ' so its Total is left unchanged.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then Exit Function
                    If .Item("19").Cap2 <> 0 Then
                        'Prima Dominical = (Sueldo diario * 25%) * Número de primas
                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                        ' The exempt limit scales with the number of primas. Example: SueldoDiario
                        ' 300, Cap2 2 and PrimaDominical 0.25 give a Total of 150; with a base of
                        ' 100 the limit is 200, so all 150 is exempt. With SueldoDiario 600, the
                        ' Total of 300 leaves 200 exempt and 100 added to PGR1.
                        Dim mTope As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        If .Item("19").Total > (mTope * .Item("19").Cap2) Then
                            .Item("EX19").Total = mTope * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (mTope * .Item("19").Cap2)
                            .Item("19").Exento = mTope * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' InStr returns a nonzero position whenever the trimmed key appears
                        ' anywhere inside the parameter string, so the lists match by substring
                        ' and not by whole item. Clearing Capturado lets later steps see the
                        ' premium as not captured.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        'SI EL TRABAJADOR TIENE COMO DESCANSO EL DOMINGO 27_04_2019
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        'Prima Dominical = (Sueldo diario * 25%) * Número de primas
                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical

                        Dim mTope As Double = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        If .Item("19").Total > (mTope * .Item("19").Cap1) Then
                            .Item("EX19").Total = mTope * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (mTope * .Item("19").Cap1)
                            .Item("19").Exento = (mTope * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the proportional vacation concept 20A in one of three ways: from the capture, by
    ''' accrual from the last work anniversary to the exit date, or, for settlement key F09, from
    ''' the VACACIONES_DIF factor table. It then copies the day count into DVACF and, when the user
    ''' did not capture concept 21, into 21's Cap1 with Capturado set. That is what sends
    ''' p_21_PRIMA_VACACIONAL_FIN_ down its captured path using these days.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTrabajadorCalc As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOSFIN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        Try
            If mCONCEPTOSFIN.Item("20A").Capturado Then
                ' A nonzero Cap1 is a number of days priced at SueldoDiario; otherwise Cap2 is
                ' used as the amount itself.
                If mCONCEPTOSFIN.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOSFIN.Item("20A").Total = mCONCEPTOSFIN.Item("20A").Cap1 * mTrabajadorCalc.SueldoDiario
                Else
                    mCONCEPTOSFIN.Item("20A").Total = mCONCEPTOSFIN.Item("20A").Cap2
                End If

                ' A captured 20A is fully taxed but is not added to PGR1 here; only the accrual
                ' path below adds to it.
                mCONCEPTOSFIN.Item("20A").Exento = 0
                mCONCEPTOSFIN.Item("20A").Gravado = mCONCEPTOSFIN.Item("20A").Total - mCONCEPTOSFIN.Item("20A").Exento
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    ' Concept 21 is reset in both computed paths, so the block at the end of this
                    ' method fills it again with the newly computed days.
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim mSalarioVacaciones As Double
                    Dim mTotalVacaciones As Double = 0

                    Dim mFechaAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    ' If the computed anniversary falls after the exit date, accrual starts one
                    ' year earlier, so the period counted never starts after the exit date.
                    If mFINIQUITO.FechaBaja < mFechaAniversario Then
                        mFechaAniversario = DateAdd(DateInterval.Year, -1, mFechaAniversario)
                    End If

                    ' Both end dates are counted, so an exit on the anniversary day itself gives 1
                    ' day, not 0.
                    Dim mdias As Integer = DateDiff(DateInterval.Day, mFechaAniversario, mFINIQUITO.FechaBaja, vbSunday, FirstWeekOfYear.Jan1) + 1
                    ' Accrual is linear over a 365-day year. Example: PrestacionVacaciones 12 and
                    ' 146 days give 12 / 365 × 146 = 4.8 days, which at SueldoDiario 300 is 1440.
                    Dim mVacacionesDia As Double = mTRABAJADOR.PrestacionVacaciones / 365
                    Dim mVacaciones As Double = mTotalVacaciones
                    mVacaciones += (mVacacionesDia * mdias)

                    mSalarioVacaciones = mVacaciones * mTRABAJADOR.SueldoDiario
                    Dim mPrima As Double = mCONCEPTOSFIN.Item("20A").Total * mTrabajadorCalc.PrestacionPrimaVacacional / 100

                    ' Cap1 is overwritten with the fractional day count, so DVACF and concept 21
                    ' receive 4.8 in the example, not a whole number.
                    mCONCEPTOSFIN.Item("20A").Cap1 = mVacaciones
                    mCONCEPTOSFIN.Item("20A").Total = mSalarioVacaciones
                    mCONCEPTOSFIN.Item("PGR1").Total += mSalarioVacaciones
                    mCONCEPTOSFIN.Item("20A").Exento = 0
                    mCONCEPTOSFIN.Item("20A").Gravado = mCONCEPTOSFIN.Item("20A").Total - mCONCEPTOSFIN.Item("20A").Exento

                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    mCONCEPTOS.Item("21").Cap1 = 0
                    mCONCEPTOS.Item("21").Capturado = False

                    Dim mAniversariosTranscurridos As Integer
                    Dim mVacacionesPendientes As Double
                    ' Years of service are days from hire to exit, inclusive, over 365. The
                    ' quotient is stored back into an Integer, so VB rounds it there (584 days
                    ' give 1.6, stored as 2; 547 days give 1.49, stored as 1), and
                    ' Decimal.Truncate then only sees a whole number. Results of 0 are raised to
                    ' 1.
                    mAniversariosTranscurridos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, vbSunday, FirstWeekOfYear.Jan1) + 1
                    mAniversariosTranscurridos = mAniversariosTranscurridos / 365
                    mAniversariosTranscurridos = Convert.ToInt32(Decimal.Truncate(mAniversariosTranscurridos))
                    mAniversariosTranscurridos = CInt(IIf(mAniversariosTranscurridos <= 0, 1, mAniversariosTranscurridos))


                    mVacacionesPendientes = 0
                    ' Looks up factors by company, the fixed keys "SAE" and "SA", and the years of
                    ' service, reading only the first row. A missing table leaves zero pending
                    ' days. A table with no rows makes Rows(0) throw, which the Catch shows,
                    ' leaving 20A as it was before.
                    Dim mDtFactoresDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniversariosTranscurridos)
                    If Not mDtFactoresDiferentes Is Nothing Then
                        With mDtFactoresDiferentes.Rows(0)
                            mVacacionesPendientes = CDbl(IIf(Not IsDBNull(.Item("VACACIONES_DIF")), .Item("VACACIONES_DIF"), 0))
                        End With
                    End If

                    ' For F09 the pending days are priced at SueldoDiario, fully taxed, and not
                    ' added to PGR1.
                    mCONCEPTOS.Item("20A").Cap1 = mVacacionesPendientes
                    mCONCEPTOS.Item("20A").Total = mVacacionesPendientes * mTRABAJADOR.SueldoDiario

                    mCONCEPTOS.Item("20A").Exento = 0
                    mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento
                End If
            End If

            ' Runs on every path, including the captured one, so DVACF always reflects whatever
            ' Cap1 holds once 20A is settled.
            mCONCEPTOS.Item("DVACF").Total = mCONCEPTOSFIN.Item("20A").Cap1

            ' Concept 21 gets the days only if the user neither captured it nor gave it a Cap3.
            ' The inner test repeats the Capturado check and adds that Cap1 must also be zero.
            If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    mCONCEPTOS.Item("21").Cap1 = mCONCEPTOSFIN.Item("20A").Cap1
                    mCONCEPTOS.Item("21").Capturado = True
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the remaining vacation balance of concept 20B as balance days × SueldoDiario, fully
    ''' taxed. The balance comes from the capture, or, when the settlement allows vacation pay
    ''' ("SI"), from the first gdtVACACIONESSALDOS row for this worker. With neither source the
    ''' balance is 0 and so is the Total.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mFINIQUITO
                        Dim mSaldo As Integer = 0
                        Dim mPrestacion As Integer = 0
                        Dim mDuracion As Integer = 0

                        If mCONCEPTOS.Item("20B").Capturado Then
                            ' CType to Integer rounds half to even, so a captured 2.5 becomes 2
                            ' and 3.5 becomes 4.
                            mSaldo = CType(mCONCEPTOS.Item("20B").Cap1, Integer)
                        Else
                            If mFINIQUITO.PagaVac = "SI" Then
                                Dim mRowsSaldos() As Data.DataRow

                                ' Single quotes in the worker key are doubled so the key stays one
                                ' literal inside the DataTable.Select filter.
                                mRowsSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                                If mRowsSaldos.Length > 0 Then
                                    mSaldo = CInt(mRowsSaldos(0)("SALDO"))
                                    mPrestacion = CInt(mRowsSaldos(0)("PRESTACION"))
                                    mDuracion = CInt(mRowsSaldos(0)("DURACION"))

                                    mCONCEPTOS.Item("20B").Cap1 = mSaldo
                                    mCONCEPTOS.Item("20B").Cap2 = mPrestacion
                                    mCONCEPTOS.Item("20B").Cap3 = mDuracion
                                End If
                            End If

                        End If

                        ' These writes run on every path. A captured entry therefore has Cap2 and
                        ' Cap3 reset to 0, because mPrestacion and mDuracion are only read from
                        ' the balance table.
                        mCONCEPTOS.Item("20B").Cap1 = mSaldo
                        mCONCEPTOS.Item("20B").Cap2 = mPrestacion
                        mCONCEPTOS.Item("20B").Cap3 = mDuracion
                        ' Example: a balance of 6 days at SueldoDiario 350 gives 2100, recorded
                        ' with no exempt part.
                        mCONCEPTOS.Item("20B").Total = mSaldo * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("20B").Exento = 0
                        mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    'Actualizado OCTUBRE 21 DE 2011
    'Ajuste en calculos 08_08_13
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Chooses the captured or the proportional prima vacacional calculation. Because
        ' p_20A_VacacionesProporcion runs just before this and usually marks concept 21 as
        ' captured with the proportional days, the captured routine is the common path in a
        ' settlement; the proportional routine runs only when 21 ends up neither captured nor with
        ' a Cap3.
        Try
            With mCONCEPTOS
                If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the Christmas bonus concept 30 from the capture, by accrual from the later of 1
    ''' January of the exit year and the hire date, or, for F09, from the AGUINALDO_DIF factor. It
    ''' then splits the amount against a yearly exemption ceiling of 30 days of UMA or minimum wage,
    ''' less what EX30 has already accumulated this year.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTrabajadorCalc As CLS_TRABAJADOR
        Dim mCONCEPTOSFIN As CLS_COLLECTION_CONCEPTOS

        Try
            mCONCEPTOSFIN = mCONCEPTOS
            mTrabajadorCalc = mTRABAJADOR

            ' Here both Cap1 and Cap2 are amounts, not days; Cap1 wins when both are set. If both
            ' are zero the Total is 0.
            If mCONCEPTOSFIN.Item("30").Capturado Then
                If mCONCEPTOSFIN.Item("30").Cap1 <> 0 Then
                    mCONCEPTOSFIN.Item("30").Total = mCONCEPTOSFIN.Item("30").Cap1
                ElseIf mCONCEPTOSFIN.Item("30").Cap2 <> 0 Then
                    mCONCEPTOSFIN.Item("30").Total = mCONCEPTOSFIN.Item("30").Cap2
                Else
                    mCONCEPTOSFIN.Item("30").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                    Dim mFchAniversario As Date
                    ' 1 January of the exit year. This literal reads the
                    ' same whichever day/month order the culture uses.
                    mFchAniversario = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)

                    ' Someone hired during the exit year accrues only from the hire date, so days
                    ' worked before hiring are not counted.
                    If mFINIQUITO.FechaIngreso >= mFchAniversario Then
                        mFchAniversario = mFINIQUITO.FechaIngreso
                    End If
                    Dim mDiasSalario, mDias, mFaltas As Integer
                    Dim mSalarioDia, mSalario As Double


                    Dim mDtAusentismos As DataTable
                    Dim mSQLWhere As String

                    ' Absence types F, P, X and S within the accrual window reduce the paid days.
                    ' If GetAusentismos returns Nothing, mFaltas stays at its default of 0.
                    mDtAusentismos = mTrabajadorCalc.GetAusentismos
                    If Not mDtAusentismos Is Nothing Then
                        mSQLWhere = "(fecha_ausentismo>=#" & Format(mFchAniversario, "MM/dd/yyyy") & "#) AND" &
                                    " (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND" &
                                    " (tipo_ausentismo IN ('F','P','X','S'))"
                        mFaltas = mDtAusentismos.Select(mSQLWhere).Length
                    End If

                    ' Example: accrual from 1 January to 31 March of a non-leap year is 89 + 1 =
                    ' 90 days; with 3 absences that leaves 87 paid days.
                    mDiasSalario = DateDiff(DateInterval.Day, mFchAniversario, mFINIQUITO.FechaBaja, vbSunday, FirstWeekOfYear.Jan1) + 1 - mFaltas

                    mSalarioDia = (mTrabajadorCalc.PrestacionAguinaldo / 365)
                    mDias = mDiasSalario
                    mSalario = (mSalarioDia * mDias) * mTrabajadorCalc.SueldoDiario

                    ' Cap1 holds the fractional bonus days and Total their price. In the example,
                    ' PrestacionAguinaldo 15 gives 15 / 365 × 87 = 3.575 days, which at
                    ' SueldoDiario 300 is about 1072.60.
                    mCONCEPTOSFIN.Item("30").Cap1 = (mSalarioDia * mDias)
                    mCONCEPTOSFIN.Item("30").Total = mSalario
                ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                    Dim mAniversariosTranscurridos, mAguinaldoPendiente As Integer
                    mAguinaldoPendiente = 0
                    ' Years of service are worked out exactly as in p_20A_VacacionesProporcion: an
                    ' inclusive day count over 365, rounded when stored in an Integer, with a
                    ' floor of 1.
                    mAniversariosTranscurridos = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, vbSunday, FirstWeekOfYear.Jan1) + 1
                    mAniversariosTranscurridos = mAniversariosTranscurridos / 365
                    mAniversariosTranscurridos = Convert.ToInt32(Decimal.Truncate(mAniversariosTranscurridos))
                    mAniversariosTranscurridos = CInt(IIf(mAniversariosTranscurridos <= 0, 1, mAniversariosTranscurridos))

                    Dim mDtFactoresDiferentes As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mAniversariosTranscurridos)
                    If Not mDtFactoresDiferentes Is Nothing Then
                        With mDtFactoresDiferentes.Rows(0)
                            ' The factor is converted with CInt, so a fractional AGUINALDO_DIF is
                            ' rounded to whole days before pricing; DBNull counts as 0.
                            mAguinaldoPendiente = CInt(IIf(Not IsDBNull(.Item("AGUINALDO_DIF")), .Item("AGUINALDO_DIF"), 0))
                        End With
                    End If

                    mCONCEPTOSFIN.Item("30").Cap1 = mAguinaldoPendiente
                    mCONCEPTOSFIN.Item("30").Total = mAguinaldoPendiente * mTrabajadorCalc.SueldoDiario
                End If
            End If

            ' The ceiling uses UMA_Diario or SalarioMinimoDf, depending on the concept's
            ' Exento_UMA flag. Example: a base of 100 gives 3000; with 1000 already exempt this
            ' year, 2000 remains.
            Dim mTope As Double = CDbl(IIf(mCONCEPTOSFIN.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
            mTope -= mANUALES.Item("EX30").AcumuladoAnual

            ' A negative remainder means the yearly exemption was already used up; clamping to 0
            ' sends the amount to the branch that taxes all of it.
            mTope = CDbl(IIf(mTope < 0, 0, mTope))

            ' With 2000 of ceiling left, a Total of 2500 becomes 2000 exempt and 500 taxed, while
            ' a Total of 1500 is fully exempt in the next branch. None of these branches add to
            ' PGR1.
            If (mCONCEPTOSFIN.Item("30").Total > mTope) And (mTope > 0) Then
                mCONCEPTOSFIN.Item("EX30").Total = mTope
                mCONCEPTOSFIN.Item("30").Exento = mTope
                mCONCEPTOSFIN.Item("30").Gravado = mCONCEPTOSFIN.Item("30").Total - mCONCEPTOSFIN.Item("30").Exento

            ElseIf (mCONCEPTOSFIN.Item("30").Total <= mTope) And (mTope > 0) Then
                mCONCEPTOSFIN.Item("EX30").Total = mCONCEPTOSFIN.Item("30").Total
                mCONCEPTOSFIN.Item("30").Exento = mCONCEPTOSFIN.Item("30").Total
                mCONCEPTOSFIN.Item("30").Gravado = mCONCEPTOSFIN.Item("30").Total - mCONCEPTOSFIN.Item("30").Exento

            ElseIf mTope = 0 Then
                mCONCEPTOSFIN.Item("EX30").Total = 0
                mCONCEPTOSFIN.Item("30").Exento = 0
                mCONCEPTOSFIN.Item("30").Gravado = mCONCEPTOSFIN.Item("30").Total - mCONCEPTOSFIN.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices the indemnity concept 32. Settlement key F05 always takes the last branch, even when
    ''' the entry is captured, and prices days at the entry's own Cap3 rate instead of SueldoDiario.
    ''' Otherwise a capture wins, and the computed path takes the first nonzero of AntiguedadMonto,
    ''' IndemnizacionMeses, IndeminizacionDias and AntiguedadDias. If all four are zero, Cap1 and
    ''' Total keep their earlier values.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        ' A nonzero Cap1 is a number of days at SueldoDiario; Cap2 and then Cap3
                        ' are read as amounts.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' When a fixed amount is given, Cap1 is filled back as the equivalent
                        ' days, so 9000 at SueldoDiario 300 shows as 30 days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = (mFINIQUITO.AntiguedadMonto)
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. Example: 3 months at SueldoDiario 300 give
                        ' 90 days and 27000.
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = (mFINIQUITO.IndeminizacionDias)
                        .Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' In this branch Cap3 is the daily rate: 20 days with Cap3 at 400 give 8000,
                    ' and a fixed amount of 8000 gives Cap1 = 8000 / 400 = 20.
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadMonto / .Cap3
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        .Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        .Total = (mFINIQUITO.IndemnizacionMeses * 30) * .Cap3
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        .Cap1 = mFINIQUITO.IndeminizacionDias
                        .Total = (mFINIQUITO.IndeminizacionDias) * .Cap3
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        .Cap1 = mFINIQUITO.AntiguedadDias
                        .Total = (mFINIQUITO.AntiguedadDias) * .Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 32A from a quantity that comes from Cap1 when captured, or from
    ''' AntiguedadDias / 365 otherwise. The amount is recomputed only when the quantity is positive
    ''' and the settlement key is F03 or the worker's Antiguedad is at least 15; in that case it
    ''' replaces even a captured Total. The result is fully taxed.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mTope As Double = CDbl(IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim mCantidad As Double

            If mCONCEPTOS.Item("32A").Capturado Then
                mCantidad = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                mCantidad = mFINIQUITO.AntiguedadDias
                mCantidad /= 365
                ' A fraction of 0.49 or more rounds the years up; anything less keeps the exact
                ' quotient. Example: 2010 days give 5.507, which becomes 6, while 2000 days give
                ' 5.479, which stays 5.479.
                If (mCantidad - CInt(Decimal.Truncate(mCantidad))) >= 0.49 Then
                    mCantidad = CInt(Decimal.Truncate(mCantidad)) + 1
                Else
                    mCantidad = (mFINIQUITO.AntiguedadDias / 365)
                End If
            End If

            ' When both conditions hold, the second block repeats the first with the same inputs
            ' and gives the same values.
            If mCantidad > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS.Item("32A").Cap1 = mCantidad * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If

                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = mCantidad * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If

            ' Runs on every path, so any Total, captured or computed, ends up fully taxed with no
            ' exemption.
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the retirement bonus 32B straight from Cap1 when captured; otherwise Total is left as
    ''' it is, and Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes the seniority premium concept 33 with the daily wage capped at twice the UMA or
    ''' minimum-wage base. A capture gives days at the capped wage or a direct amount. Otherwise the
    ''' premium is computed only for settlement key F03 or when the worker's Antiguedad is at least
    ''' 15; if neither holds, the Total stays as it was.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            Dim mTope As Double = CDbl(IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The daily wage is the lower of SueldoDiario and twice the base. Example:
                    ' base 100 and SueldoDiario 500 price each day at 200, while SueldoDiario 180
                    ' prices it at 180.
                    If mTRABAJADOR.SueldoDiario > (mTope * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mTope * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    Dim mAniversariosTranscurridos As Double
                    mAniversariosTranscurridos = mFINIQUITO.Antiguedad
                    ' Years round up from a fraction of 0.49 and are otherwise cut to whole years:
                    ' 7.5 becomes 8 and 7.3 becomes 7. Unlike p_32A_INDEMNIZACION_20_DIAS_AÑO_,
                    ' the fraction is never kept.
                    If (mAniversariosTranscurridos - CInt(Decimal.Truncate(mAniversariosTranscurridos))) >= 0.49 Then
                        mAniversariosTranscurridos = CInt(Decimal.Truncate(mAniversariosTranscurridos)) + 1
                    Else
                        mAniversariosTranscurridos = Decimal.Truncate(mAniversariosTranscurridos)
                    End If

                    ' Cap1 records the PrimaAntiguedad days per year. Example: capped wage 200,
                    ' PrimaAntiguedad 12 and 8 years give 200 × 12 × 8 = 19200.
                    If mTRABAJADOR.SueldoDiario > (mTope * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mTope * 2) * mFINIQUITO.PrimaAntiguedad) * mAniversariosTranscurridos
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mAniversariosTranscurridos
                    End If
                End If

                ' The gate reads the worker's Antiguedad, but the years used in the formula come
                ' from the settlement's Antiguedad; when both this block and the F03 block run,
                ' this one rewrites the same values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Dim mAniversariosTranscurridos As Double
                    mAniversariosTranscurridos = mFINIQUITO.Antiguedad
                    If (mAniversariosTranscurridos - CInt(Decimal.Truncate(mAniversariosTranscurridos))) >= 0.49 Then
                        mAniversariosTranscurridos = CInt(Decimal.Truncate(mAniversariosTranscurridos)) + 1
                    Else
                        mAniversariosTranscurridos = Decimal.Truncate(mAniversariosTranscurridos)
                    End If
                    If mTRABAJADOR.SueldoDiario > (mTope * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = ((mTope * 2) * mFINIQUITO.PrimaAntiguedad) * mAniversariosTranscurridos
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad) * mAniversariosTranscurridos
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the punctuality bonus 40B from Cap1 when captured and otherwise keeps whatever Total it
    ''' already holds. Either way the Total is added to PGR1 and marked fully taxed, so this method
    ''' must run exactly once per calculation.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the attendance bonus 41A, taking Cap2 over Cap1 when captured, and copies it to 53E
    ''' only on the captured path. The Total is then added to PGR1 and marked fully taxed, whether
    ''' or not it was captured.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If

                .Item("PGR1").Total += .Item("41A").Total

                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
        End Try
    End Function

    'Actualizado 08_08_13
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Cap1 is a number of days at SueldoDiario. Besides folding the amount into 40B, the 41C
        ' Total itself is added to PGR1 on every call and marked fully taxed, so an uncaptured 41C
        ' contributes whatever Total it already held.
        Try
            With mCONCEPTOS
                Dim mTrabajadorCalc As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTrabajadorCalc.SueldoDiario
                    ' Adds this amount to 40B as fully taxable.
                    ' p_40B_PREMIO_PUNTUALIDAD_A_FIN_ runs earlier and has already added its own
                    ' total to PGR1; that addition is not redone here.
                    .Item("40B").Total = .Item("40B").Total + .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If

                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's savings fund as concept 44, treated as fully exempt. The amount is the
    ''' first nonzero capture, or the savings balance "54" plus the current period's contribution in
    ''' concept 42, so p_42_FondoAhorro must run first. EX44 is assigned here rather than added to,
    ''' which is why this method has to run before p_44A_LiquidacionFondoAhorroEmpresa.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44")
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
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' Without a "54" balance, Total and Exento are not reset, so the concept 42
                    ' amount is added on top of whatever they already hold.
                    If mSALDOS("54") Is Nothing = False Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If

                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the company side of the savings fund as concept 44A from the captures or from
    ''' balance "54A" plus concept 42, fully exempt. It adds to EX44, so EX44 ends up as the sum of
    ''' both sides only if p_44_LiquidacionFondoAhorroTrabajador has already set it in the same run.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("44A")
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
                    ' Example: an exempt 44 of 5000 followed by a 44A of 5000 leaves EX44 at
                    ' 10000.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If mSALDOS("54A") Is Nothing = False Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    'Actualizado Mayo 23 de 2012
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes the grocery vouchers concept 45 and mirrors them into 49 and EX49, with the
        ' exempt part capped at 30 days of UMA or minimum wage. A capture is copied as is and
        ' treated as fully exempt. Otherwise workers whose TipoTrabajador starts with "S" get a
        ' monthly amount prorated by days, and others get a factor of their daily wage per day;
        ' the taxed excess is added to PSGR.
        Dim mTrabajadorCalc As CLS_TRABAJADORc
        Dim mPeriodoCalc As CLS_PERIODO

        Try
            mPeriodoCalc = mPERIODO
            With mCONCEPTOS
                mTrabajadorCalc = mTRABAJADOR
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTrabajadorCalc.Clave.Trim, mPeriodoCalc.Ejercicio, mPeriodoCalc.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTrabajadorCalc.Clave.Trim, mPeriodoCalc.Ejercicio, mPeriodoCalc.MesAcumula)

                ' The proration uses the calendar length of the month in which the period starts,
                ' so the same days weigh differently in a 28-day and a 31-day month.
                Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPeriodoCalc.FechaInicial), Month(mPeriodoCalc.FechaInicial))
                Dim mDiasTrabajados As Integer
                ' Paid days are DVIG plus SEPD plus DPEND, so the day concepts must be computed
                ' before this method.
                mDiasTrabajados = CInt(.Item("DVIG").Total)
                mDiasTrabajados = CInt(mDiasTrabajados + .Item("SEPD").Total + .Item("DPEND").Total)
                Dim mTope As Double = CDbl(IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                Dim mDespensa As Double
                mDespensa = 0
                Dim mDespensaEx As Double
                Dim mSueldoDiario As Double

                .Item("45").Total = mDespensa


                ' The captured path sets no ceiling and writes all of it to EX49 as exempt; it
                ' also adds nothing to PSGR.
                If .Item("45").Capturado Then
                    mDespensa = .Item("45").Cap1
                    .Item("45").Total = mDespensa
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mDespensa
                    .Item("49").Exento = mDespensa
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                Else
                    ' Example: ValesDespensaSc 900 in a 30-day month with 20 paid days gives 900 /
                    ' 30 × 20 = 600.
                    If Mid(mTrabajadorCalc.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mSueldoDiario = gPARAMS02.ValesDespensaSp
                        mDespensa = (gPARAMS02.ValesDespensaSc / mDiasMes) * mDiasTrabajados
                    Else

                        ' Example: SueldoDiario 300, 15 paid days and ValesDespensaCp 0.1 give 300
                        ' × 15 × 0.1 = 450.
                        mSueldoDiario = gPARAMS02.ValesDespensaCp
                        mDespensa = ((mTrabajadorCalc.SueldoDiario * mDiasTrabajados) * mSueldoDiario)

                    End If
                    .Item("45").Total = mDespensa
                    ' The exempt part is the lower of the amount and the ceiling. With a base of
                    ' 100 the ceiling is 3000, so an amount of 3500 leaves 3000 exempt and 500
                    ' added to PSGR.
                    mDespensaEx = CDbl(IIf(.Item("45").Total <= mTope, .Item("45").Total, mTope))
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = mDespensaEx
                    .Item("49").Exento = mDespensaEx
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    .Item("PSGR").Total += .Item("49").Total - .Item("49").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTrabajadorCalc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    'Actualizado Mayo 23 de 2012
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes the voucher complement 45A as fully taxed pay added to PGR1. Total is reset to
        ' 0 first, so an uncaptured 45A adds nothing. A captured Cap2 is used as is; otherwise
        ' Cap1 is treated as a monthly amount, prorated over 30 days and capped at 30 days of UMA
        ' or minimum wage.
        Try

            With mCONCEPTOS
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim mDiasMes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Days counted are DVIG plus DVAC, SEPD and DPEND, less DAUS, plus DIASO.
                Dim mDiasTrabajados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDiasTrabajados = mDiasTrabajados - .Item("DAUS").Total
                mDiasTrabajados = mDiasTrabajados + .Item("DIASO").Total
                Dim mAcumDiasTrabajados As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mAcumDiasTrabajados = mAcumDiasTrabajados - mANUALES.Item("DAUS").AcumuladoMensual
                mAcumDiasTrabajados = mAcumDiasTrabajados + mANUALES.Item("DIASO").AcumuladoMensual

                ' Math.Round to 0 decimals rounds half to even, so a ceiling of 3000.5 becomes
                ' 3000.
                Dim mDespensa As Double = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                mDespensa = Math.Round(mDespensa, 0)

                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Example: Cap1 3000 and 15 days give 3000 / 30 × 15 = 1500, under a
                        ' ceiling of 3000, so 1500 is paid.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDiasTrabajados
                        If .Item("45A").Total > mDespensa Then
                            .Item("45A").Total = mDespensa
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("45A").Total
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings box payout 49Y from the first nonzero capture or, when it is not captured,
    ''' from the "64" balance. Without that balance the Total is left unchanged; no exempt or taxed
    ''' split is written here.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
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
                    If mSALDOS("64") Is Nothing = False Then
                        .Total = mSALDOS("64").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings box interest 49Z from the first nonzero capture; when it is not captured,
    ''' the Total is left as it is.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS.Item("49Z")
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
            End With

        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CALCULO DE DEDUCCIONES "

    ''' <summary>
    ''' Hands the whole income tax calculation to CalculaISRFiniquitoIncisoC with the same inputs
    ''' and the settlement's AplicaPagoSubs flag. Being Overridable, a derived class can replace
    ''' this step without touching ProcesarCalculoFiniquito.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the voucher deduction 53 from Cap1 when captured; otherwise it mirrors the 45
    ''' perception, with negative amounts set to 0. It therefore has to run after
    ''' p_45_ValesDespensa_FIN.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function


    'concepto 54 : Fondo de ahorro interno
    'Actualizado Julio 26 de 2012-------------------------
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Computes the savings fund return 54B, from the first nonzero capture or from both fund
        ' balances plus twice the current concept 42 contribution, less what 54B has already
        ' returned this year. The computed path runs only when a "54" balance exists; otherwise
        ' the Total is left unchanged.
        Try
            Dim mAcumFA As Double = mANUALES.Item("54B").AcumuladoAnual
            With mCONCEPTOS.Item("54B")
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
                    If mSALDOS("54") Is Nothing = False Then
                        ' Example: balances of 5000 and 5000, a concept 42 of 200 and 1000 already
                        ' returned give 5000 + 5000 + 400 − 1000 = 9400.
                        .Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOS.Item("42").Total * 2) - mAcumFA
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the union fee 58 only when captured or when the worker has paid days in DVIG. Total
    ''' is reset to 0 first, so any case that matches no rule ends with no fee.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTope As Double = CDbl(IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        With mTRABAJADOR
                            ' VB evaluates And before Or, so the fixed monto applies either to an
                            ' "S" category worker with a nonzero monto whose company is not in the
                            ' listed codes, or to any worker of company "005" whose branch is not
                            ' "005", whatever their category or the monto.
                            If .CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And
                                (.ClaveCompania.Trim <> "001" And
                                .ClaveCompania.Trim <> "002" And
                                .ClaveCompania.Trim <> "003" And
                                .ClaveCompania.Trim <> "004" And
                                .ClaveCompania.Trim <> "006" And
                                .ClaveCompania.Trim <> "012" And
                                .ClaveCompania.Trim <> "009") _
                                Or .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim <> "005" Then
                                mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            ElseIf .CategoriaFactor.Trim = "S" Then
                                If .ClaveCompania.Trim = "003" Then
                                    ' Example: SueldoDiario 300 and 15 days in DNOM give 300 ×
                                    ' 0.03 × 15 = 135.
                                    mCONCEPTOS.Item("58").Total = .SueldoDiario * 0.03 * mCONCEPTOS.Item("DNOM").Total
                                End If
                                If .ClaveCompania.Trim = "009" And mCONCEPTOS.Item("DNOM").Total > 0 Then
                                    ' Twice the fixed monto less what concept 58A has accumulated
                                    ' this month; it is not clamped, so a large 58A accumulation
                                    ' can make this negative.
                                    mCONCEPTOS.Item("58").Total = (gPARAMS02.CuotaSindicalMonto * 2) - mANUALES.Item("58A").AcumuladoMensual
                                End If
                            End If
                        End With
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For companies "009" and "012", an "S" category worker with at least one day in DNOM gets
    ''' concept 58A topped up to 69 for the month. Example: 40 already deducted this month gives 29.
    ''' When the monthly sum is already at 69 or more, Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTrabajadorCalc As CLS_TRABAJADORc

        Try
            With mCONCEPTOS
                mTrabajadorCalc = mTRABAJADOR
                If mTrabajadorCalc.ClaveCompania.Trim = "009" Or mTrabajadorCalc.ClaveCompania.Trim = "012" Then
                    If mTrabajadorCalc.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58A").Capturado Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            If CDbl(mANUALES.Item("58A").AcumuladoMensual) < 69 Then
                                .Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same rules as d_58A_SEGURO_VIDA_CROC_FIN_ with a monthly target of 5. Example: 2
    ''' already deducted gives 3. When the target is already met, Total is left unchanged.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTrabajadorCalc As CLS_TRABAJADORc

        Try
            With mCONCEPTOS
                mTrabajadorCalc = mTRABAJADOR
                If mTrabajadorCalc.ClaveCompania.Trim = "009" Or mTrabajadorCalc.ClaveCompania.Trim = "012" Then
                    If mTrabajadorCalc.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1 Then
                        If .Item("58B").Capturado Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            If CDbl(mANUALES.Item("58B").AcumuladoMensual) < 5 Then
                                .Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                            End If
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts the housing insurance 66 only while the credit deduction 56 is nonzero, so
    ''' d_56_CreditoInfonavit must run first. Without a capture it fills up the bimonthly
    ''' PolizaSeguroInfonavit: with a policy of 30 and 10 already deducted this bimester, it charges
    ''' 20.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' A zero 56 clears 66 even when it was captured.
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado Then
                        If .Item("66").Cap1 <> 0 Then
                            .Item("66").Total = .Item("66").Cap1
                        ElseIf .Item("66").Cap2 <> 0 Then
                            .Item("66").Total = .Item("66").Cap2
                        ElseIf .Item("66").Cap3 <> 0 Then
                            .Item("66").Total = .Item("66").Cap3
                        Else
                            .Item("66").Total = .Item("66").Cap1
                        End If
                    Else
                        If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                        Else
                            .Item("66").Total = 0
                        End If
                    End If
                Else
                    .Item("66").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the overdraft deduction 99 from Cap1 when captured; otherwise its Total is left as it
    ''' is.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("99").Capturado Then
                    .Item("99").Total = .Item("99").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiroFin_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region " CONCEPTOS A NIVEL TOTALES "

    ''' <summary>
    ''' Counts incapacity days as the ausentismo rows of type "I" inside the cutoff window when
    ''' TipoCorteIncapacidades is "A", or inside the period dates otherwise. A capture replaces the
    ''' count with Cap1. If GetAusentismos returns Nothing, the count is 0.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mfchI As Date
                        Dim mfchF As Date
                        Dim mDtAusentismos As DataTable
                        Dim mSQLWhere As String
                        Dim mIncapacidades As Integer
                        mIncapacidades = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mfchI = .FechaCorteInicial
                                mfchF = .FechaCorteFinal
                            Else
                                mfchI = .FechaInicial
                                mfchF = .FechaFinal
                            End If

                            ' A last movement (FechaUltimoMov) inside the window moves its start
                            ' there, so incapacities before that movement are not counted.
                            If mTRABAJADOR.FechaUltimoMov >= mfchI And mTRABAJADOR.FechaUltimoMov <= mfchF Then
                                mfchI = mTRABAJADOR.FechaUltimoMov
                            End If

                            mDtAusentismos = mTRABAJADOR.GetAusentismos
                            If Not mDtAusentismos Is Nothing Then
                                ' The filter writes dates as # literals in month/day/year order,
                                ' and each matching row counts as one day.
                                mSQLWhere = "(fecha_ausentismo>=#" & Format(mfchI, "MM/dd/yyyy") & "#) AND" & _
                                            " (fecha_ausentismo<=#" & Format(mfchF, "MM/dd/yyyy") & "#) AND" & _
                                            " (tipo_ausentismo IN ('I'))"
                                mIncapacidades = mDtAusentismos.Select(mSQLWhere).Length
                            End If

                            mCONCEPTOS.Item("DINCAP").Total = mIncapacidades

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unexcused absences for DIASF from a capture or, when PagoVigencia is "NO", from
    ''' gdtFALTAS. With any other PagoVigencia value and no capture, DIASF keeps its current value.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    With mPERIODO
                        Dim mfchI, mfchF As Date
                        Dim mSQL As String
                        Dim mfaltas As Integer

                        mfaltas = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    mfchI = .FechaCorteInicial
                                    mfchF = .FechaCorteFinal
                                Else
                                    mfchI = .FechaInicial
                                    mfchF = .FechaFinal
                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mfchI And mTRABAJADOR.FechaUltimoMov <= mfchF Then
                                    mfchI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The count is the number of gdtFALTAS rows whose cve146 equals
                                ' the worker's trimmed key, with single quotes doubled for the
                                ' Select filter.
                                mSQL = "(cve146='" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"
                                mfaltas = gdtFALTAS.Select(mSQL).Length
                                '------------------------------------------------------------------------
                                'INICIO_REVISION JULIO 2016
                                '------------------------------------------------------------------------
                                'Se define ajuste ya que el nuevo calculo no considera baja medica
                                '------------------------------------------------------------------------
                                '24-01-2018 -------------------------
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mfaltas > 6 Then
                                    mfaltas = 6
                                End If

                                '------------------------------------------------------------------------

                                mCONCEPTOS.Item("DIASF").Cap1 = mfaltas
                                mCONCEPTOS.Item("DIASF").Total = mfaltas
                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ' Funcion para calcular los dias trabajados
    ' Actualizada Julio 09 de 2012
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Sets DVIG, the paid days, from Cap1 when captured or when Cap1 is nonzero. Otherwise it
        ' is DiasTrabajados less vacation days in DVAC, so DVAC must be set first. With
        ' PagoConfianza on, for workers whose TipoTrabajador is not "SA" in a month-end period of
        ' 15 days or more, paid days are capped at 15. Negative results become 0.
        Dim mTrabajadorCalc As CLS_TRABAJADORc
        Try
            mTrabajadorCalc = mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    If .Item("DVIG").Cap1 = 0 And .Item("DVIG").Capturado = False Then
                        If gPARAMS02.PagoConfianza Then
                            '07_12_2017
                            If mTrabajadorCalc.TipoTrabajador.Trim <> "SA" And mPERIODO.IsMesFin Then
                                ' Example: Dias 16, DiasTrabajados 16 and DVAC 3 give 15 − 3 = 12;
                                ' with DiasTrabajados 14 the cap does not apply and the result is
                                ' 14 − 3 = 11.
                                If mPERIODO.Dias >= 15 And mTrabajadorCalc.DiasTrabajados > 15 Then

                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else

                                    .Item("DVIG").Total = mTrabajadorCalc.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else

                                .Item("DVIG").Total = mTrabajadorCalc.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else

                            .Item("DVIG").Total = mTrabajadorCalc.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else

                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    End If

                    If .Item("DVIG").Total < 0 Then
                        .Item("DVIG").Total = 0
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrabajadorCalc.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ' Funcion para calcular Ausentismos
    ' Actualizada Julio 09 de 2012
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Counts the absence rows of types F, I, O, P, R, S and PE between the period's cutoff
        ' dates into DAUS, then subtracts that count from DVIG, floored at 0. Because it subtracts
        ' instead of recomputing, it must run after DVIG is set and only once per calculation.
        Dim mPeriodoCalc As CLS_PERIODO
        Dim mConceptosCalc As CLS_COLLECTION_CONCEPTOS

        Try
            Dim mTrabajadorCalc As CLS_TRABAJADORc
            mTrabajadorCalc = mTRABAJADOR
            mPeriodoCalc = mPERIODO
            mConceptosCalc = mCONCEPTOS

            ' The previous month of the cutoff end is worked out here, with January stepping back
            ' to December of the year before.
            Dim mMes As Integer = CInt(mPeriodoCalc.FechaCorteFinal.Month.ToString) - 1
            Dim mAnio As Integer = CInt(mPeriodoCalc.FechaCorteFinal.Year.ToString)

            If mMes <= 0 Then
                mMes = 12
                mAnio = mAnio - 1
            End If

            Dim mFchI As Date = CDate(("23/" & mMes & "/" & mAnio))
            Dim mFchF As Date = CDate(("22/" & mPeriodoCalc.FechaCorteFinal.Month.ToString & "/" & mPeriodoCalc.FechaCorteFinal.Year.ToString))

            Dim mDtAusentismos As DataTable
            Dim mSQLWhere As String
            Dim mAusentismos As Integer

            mDtAusentismos = mTrabajadorCalc.GetAusentismos
            If Not mDtAusentismos Is Nothing Then
                mSQLWhere = "(fecha_ausentismo>=#" & Format(mPeriodoCalc.FechaCorteInicial, "MM/dd/yyyy") & "#) AND" & _
                            " (fecha_ausentismo<=#" & Format(mPeriodoCalc.FechaCorteFinal, "MM/dd/yyyy") & "#) AND" & _
                            " (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                ' mAusentismos stays at its default of 0 when GetAusentismos returns Nothing, so
                ' DAUS becomes 0 and DVIG is left unchanged.
                mAusentismos = mDtAusentismos.Select(mSQLWhere).Length
            End If

            mConceptosCalc("DAUS").Total = 0
            mConceptosCalc("DAUS").Total = mAusentismos

            With mConceptosCalc
                ' Example: DVIG 12 with 3 absences leaves 9; DVIG 2 with 3 absences leaves 0, not
                ' −1.
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay TOTA to whole units and books the cents difference in REDO as an extra
    ''' deduction, so PERC − DEDU equals the rounded TOTA again.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                'Redondeo el total
                Dim mTotal As Double = Math.Round(.Item("TOTA").Total, 0)
                ' Example: PERC 10000.40 and DEDU 1234.00 give 8766.40, so TOTA becomes 8766, REDO
                ' 0.40 and DEDU 1234.40. A net of 8766.60 gives TOTA 8767 and REDO −0.40.
                ' Math.Round rounds half to even, so 8766.50 becomes 8766.
                Dim mRedondeo As Double = .Item("TOTA").Total - mTotal
                mRedondeo = Math.Round(mRedondeo, 2)
                .Item("REDO").Total = mRedondeo
                .Item("TOTA").Total = mTotal
                .Item("DEDU").Total += .Item("REDO").Total
            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the exempt indemnity calculation to EXENTOS_INDEMNIZACION_G_; ProcesarCalculoFiniquito
    ''' calls it after concepts 32, 32A, 32B and 33 are priced.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " SACA TOTALES DE CONCEPTOS APLICADOS Y ARMA TOTAL NOMINA "

    ''' <summary>
    ''' Runs one full settlement calculation for a worker over the shared concept collection,
    ''' filling the day counts, then perceptions, then totals, taxes and deductions, provisions and
    ''' final totals. Every step reads values that earlier steps wrote, so the order of these calls
    ''' is part of the calculation, and several steps add to running sums, so none may be called
    ''' twice. LiqPrestamos is passed through to the deduction stage.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito( _
                                      ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mFINIQUITO As CLS_FINIQUITO, _
                                      ByVal LiqPrestamos As Boolean)

        ' The day concepts come first because the wage, voucher and deduction steps below read
        ' DVIG, DVAC, DAUS, DIASO, SEPD and DPEND.
        Try

            'Calculo de dias trabajados
            c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The seventh day concept is computed only for weekly periods whose payroll type is
            ' not "6"; otherwise SEPD keeps its existing value.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            ' The "F" argument passed here and to the other shared routines selects their
            ' settlement behaviour.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_CompensacionRET(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_CompensacionEXT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08A_CompensacionCCT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            '10_ HORAS EXTRAS, calcula horas extras de hrs extras capturadas
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            'Pago de compesacion salario
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '-------------------------------------------------------------------

            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_14_COMPENSACION_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_DEVOLUCION_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17B_FESTIVO_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Proportional vacation must run before the prima vacacional step, because it fills
            ' concept 21 with the vacation days that the prima uses.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27B_AYUDA_GASOLINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27E_UTILES_ESCOLARES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_28_AYUDA_DEFUNCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_BONO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after every indemnity and seniority concept is priced, so the exempt split sees
            ' their final amounts.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' The fund contribution 42 must be priced before the fund payouts and the fund return,
            ' which all add concept 42's Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The worker side sets EX44 and the company side adds to it, so these two calls must
            ' stay in this order.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Percepciones applied from balances are added after all individual perceptions and
            ' before the totals are built.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC, EXEN and PGR1 are totalled here so the tax step below sees every perception;
            ' PERC is totalled again near the end after the deductions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Income tax needs the perception totals just built, and the AplicaPagoSubs flag comes
            ' from the settlement record.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' Copies the voucher perception 45 into deduction 53, so it depends on
            ' p_45_ValesDespensa_FIN having run.
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53D_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Calculo de Fondo De Ahorro
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit and its insurance are deducted only when the worker has paid days
            ' in DVIG.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then
                d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            d_99_SobreGiroFin_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perceptions and deductions are totalled again after every deduction and provision
            ' step, so the payroll figures reflect all concepts.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'Calculo de Dos por ciento sobre nomina
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Shown and passed on to CLS_FINIQUITO, which then saves nothing of the run.
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try

    End Sub

#End Region

End Class
