' Computes the finiquito for one worker by overriding and adding concept formulas and then
' chaining them in ProcesarCalculoFiniquito. Every formula reads and writes the one
' CLS_COLLECTION_CONCEPTOS the caller passes in. Each sets its own concept's Total, Exento and
' Gravado, and many also add into shared concepts such as PGR1, PERC, EXEN and the EX-prefixed
' ones, so the call order decides what later steps see. Most formulas first honour a captured
' override (Capturado with Cap1, Cap2 or Cap3). Otherwise they derive the amount from the worker's
' wages, the CLS_FINIQUITO record, the gPARAMS02 parameters and the yearly or monthly
' accumulations in mANUALES. Each formula shown here traps its own exceptions and reports them in
' a message box, so one failing formula does not stop the chain.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS.CONCEPTOS
Imports LORVAVEX.ESPIRIT.CONTABLE
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Inherits CLS_FLAMENCO_CV, and its p_10_HORAS_EXTRAS_ and d_51_ISPT_ replace the base versions
''' even when this object is held as the base type; the other methods here are new members used by
''' the finiquito chain.
''' </summary>
Public Class CLS_FLAMENCO_CV_fin
    Inherits CLS_FLAMENCO_CV

#Region "Proyeccion de Finiquitos"

    ''' <summary>
    ''' Splits overtime concepts 10, 11, 17 and 18 into exempt and taxable parts, with 10, 17 and 18
    ''' sharing one exemption cap that is spent in that order. Taxable parts are added to PGR1 and
    ''' exempt parts end up in EXEN. Only 10, 11 and EX10 are zeroed on entry; PGR1, EXEN, EX17,
    ''' EX18 and the Totals of 17 and 18 are only added to or overwritten conditionally, so their
    ''' starting values carry into the result.
    ''' </summary>
    Public Overloads Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                Dim tFAC As Integer

                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                'Formula que limita a "Categorias de Seguridad"
                tFAC = IIf(.Item("10").Cap1 < 9, 1, 2)

                ' The tFAC chosen just above doubles every cap in this method when 10's Cap1 is 9
                ' or more. Example: Cap1 = 10 gives tFAC = 2, so with a daily base of 200 the cap
                ' is 200 * 5 * 2 = 2000.
                If .Item("10").Capturado = True Then
                    'If cap 2 is different than zero then it means that this value shoul be used as hours extras not restantes...
                    If (.Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0) Then
                        ' Cap1 counts hours paid at double the hourly rate, which is the daily
                        ' wage over 8. Example: wage 400 and Cap1 = 3 give 400 / 8 * 2 * 3 = 300.
                        ' If Cap1 and Cap2 are both nonzero or both zero, neither branch runs and
                        ' Total stays at the 0 set on entry.
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * (.Item("10").Cap1)
                    End If
                    If (.Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0) Then
                        ' With Cap1 at zero, Cap2 is taken as a ready-made amount instead of an
                        ' hour count.
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    Dim mTOPE_X_TIEMPO As Double
                    ' The cap is 5 days of UMA_Diario when the concept is flagged Exento_UMA,
                    ' otherwise 5 days of SalarioMinimoDf, times tFAC.
                    mTOPE_X_TIEMPO = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * tFAC
                    ' A worker paid at or below the minimum wage gets all of concept 10 exempt, so
                    ' Gravado comes out 0 and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                    Else
                        ' Otherwise half of the amount is exempt up to the cap. Example: Total 300
                        ' and cap 1000 give 150 exempt and 150 to PGR1; Total 2400 and cap 1000
                        ' give 1000 exempt and 1400 to PGR1.
                        If (.Item("10").Total / 2) <= mTOPE_X_TIEMPO Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                        Else
                            .Item("EX10").Total = mTOPE_X_TIEMPO
                            .Item("PGR1").Total += (.Item("10").Total - mTOPE_X_TIEMPO)
                            .Item("10").Exento = mTOPE_X_TIEMPO
                            .Item("10").Gravado = (.Item("10").Total - .Item("10").Exento)
                        End If
                    End If

                End If
                ' Concept 11 is paid at triple the hourly rate and is fully taxable, with no Cap2
                ' amount mode and no exemption cap.
                If .Item("11").Capturado = True Then
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * (.Item("11").Cap1)
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = (.Item("11").Total - .Item("11").Exento)
                End If
                ' Concepts 17 and 18 price each Cap1 unit at twice the full daily wage rather than
                ' at an hourly rate; their Total is not reset on entry, so it keeps any earlier
                ' value when neither Cap branch applies.
                If .Item("17").Capturado = True Then

                    If (.Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0) Then
                        .Item("17").Total = (mTRABAJADOR.SueldoDiario) * 2 * (.Item("17").Cap1)
                    End If
                    If (.Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0) Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Dim mTOPE_X_TIEMPO As Double
                    mTOPE_X_TIEMPO = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * tFAC
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                    Else
                        ' The cap is shared: what EX10 already took is counted first. Example: cap
                        ' 1000, EX10 = 700 and 17's Total = 800 give 400 + 700 > 1000, so EX17 =
                        ' 300 and 800 - 300 = 500 goes to PGR1.
                        If ((.Item("17").Total / 2) + .Item("EX10").Total) <= mTOPE_X_TIEMPO Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        Else
                            .Item("EX17").Total = mTOPE_X_TIEMPO - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = (mTOPE_X_TIEMPO - .Item("EX10").Total)
                            .Item("17").Gravado = (.Item("17").Total - .Item("17").Exento)
                        End If
                    End If

                End If
                If .Item("18").Capturado = True Then
                    If (.Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0) Then
                        .Item("18").Total = (mTRABAJADOR.SueldoDiario) * 2 * (.Item("18").Cap1)
                    End If
                    If (.Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0) Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Dim mTOPE_X_TIEMPO As Double
                    mTOPE_X_TIEMPO = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * tFAC
                    If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                    Else
                        ' Concept 18 only gets what remains of the cap after both EX10 and EX17.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= mTOPE_X_TIEMPO Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        Else
                            .Item("EX18").Total = (mTOPE_X_TIEMPO - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = (mTOPE_X_TIEMPO - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("18").Gravado = (.Item("18").Total - .Item("18").Exento)
                        End If
                        ' The floor applies to EX18 alone, before it feeds EXEN; 18's own Exento
                        ' and Gravado keep the values computed above.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If

                ' EXEN receives all three exempt parts. EX17 and EX18 are added even when their
                ' concepts were not captured in this call, so whatever they already held is
                ' counted.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices proportional vacation pay as concept 20, fully taxable and added to PGR1. When
    ''' captured, Cap1 is a day count times the daily wage and Cap2 a direct amount. Otherwise the
    ''' accrued days since the last anniversary are computed and stored back into Cap1.
    ''' </summary>
    Public Function p_20_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim nAñosAntig As Integer
            Dim dFecUltAniver As Date
            If mCONCEPTOS.Item("20").Capturado = True Then
                If mCONCEPTOS.Item("20").Cap1 <> 0 Then
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("20").Cap2 <> 0 Then
                    mCONCEPTOS.Item("20").Total = mCONCEPTOS.Item("20").Cap2
                Else
                    mCONCEPTOS.Item("20").Total = 0
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("20").Total
                mCONCEPTOS.Item("20").Exento = 0
                mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento
            Else
                ' fnUltimoAniversario works from the hire date and the current date. If the worker
                ' left before that anniversary, the window is moved back one year so that it
                ' starts at the anniversary before the leave.
                dFecUltAniver = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                If mTRABAJADOR.FechaBaja < dFecUltAniver Then
                    dFecUltAniver = DateAdd(DateInterval.Year, -1, dFecUltAniver)
                End If
                ' Despite its name, nAñosAntig holds an inclusive day count. Example: anniversary
                ' 1 March and leave 30 March give DateDiff 29 + 1 = 30 days.
                nAñosAntig = DateDiff(DateInterval.Day, dFecUltAniver, mFINIQUITO.FechaBaja) + 1
                ' Prorates the yearly vacation entitlement by day. Example: 12 days a year over 73
                ' days gives 12 / 365 * 73 = 2.4 days, which at a daily wage of 500 is a Total of
                ' 1200.
                Dim FacAcum As Double = (mTRABAJADOR.PrestacionVacaciones / 365) * nAñosAntig
                Dim mVactotal As Double = FacAcum * mTRABAJADOR.SueldoDiario
                Dim mVacProTotal As Double = (mCONCEPTOS.Item("20").Total * (mTRABAJADOR.PrestacionPrimaVacacional / 100))
                mCONCEPTOS.Item("20").Cap1 = FacAcum
                mCONCEPTOS.Item("20").Total = mVactotal
                mCONCEPTOS.Item("PGR1").Total += mVactotal
                mCONCEPTOS.Item("20").Exento = 0
                mCONCEPTOS.Item("20").Gravado = mCONCEPTOS.Item("20").Total - mCONCEPTOS.Item("20").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_CV_fin.p_20_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation balance as days times the daily wage, fully exempt-free, without adding to
    ''' PGR1. A captured Cap1 is the day count. Otherwise, when the finiquito's PagaVac is "SI", the
    ''' first row for the worker in gdtVACACIONESSALDOS supplies SALDO, PRESTACION and DURACION.
    ''' With no capture, no "SI" or no row, the balance and the Total are 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim iSaldo As Integer = 0
                Dim iPrest As Integer = 0
                Dim iDurac As Integer = 0
                Dim mRows As DataRow()

                If .Item("20B").Capturado = True Then
                    ' Cap1 is stored into an Integer, so a fractional day count is rounded by the
                    ' Visual Basic conversion, which rounds halves to the even number.
                    iSaldo = .Item("20B").Cap1
                Else
                    If mFINIQUITO.PagaVac = "SI" Then

                        mRows = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFINIQUITO.ClaveTrabajador & "'")
                        ' Only the first matching row is read if the table holds several for the
                        ' same worker.
                        If mRows.Length > 0 Then
                            iSaldo = mRows(0)("SALDO")
                            iPrest = mRows(0)("PRESTACION")
                            iDurac = mRows(0)("DURACION")
                            mCONCEPTOS.Item("20B").Cap1 = iSaldo
                            mCONCEPTOS.Item("20B").Cap2 = iPrest
                            mCONCEPTOS.Item("20B").Cap3 = iDurac
                        End If
                    End If
                End If

                ' Writes back the values actually used, so after a captured run Cap2 and Cap3 are
                ' reset to 0.
                mCONCEPTOS.Item("20B").Cap1 = iSaldo
                mCONCEPTOS.Item("20B").Cap2 = iPrest
                mCONCEPTOS.Item("20B").Cap3 = iDurac

                mCONCEPTOS.Item("20B").Total = (iSaldo * mTRABAJADOR.SueldoDiario)
                mCONCEPTOS.Item("20B").Exento = 0
                mCONCEPTOS.Item("20B").Gravado = mCONCEPTOS.Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes aguinaldo as concept 30 and splits it against a yearly exemption cap. A captured
    ''' Cap1, or else Cap2, is a direct amount. Otherwise the yearly aguinaldo days are prorated
    ''' over the days worked from 1 January of the leave year, or from the hire date if later, to
    ''' the leave date, less unpaid absences and incapacity days.
    ''' </summary>
    Public Overloads Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    Dim mFechaInicial As Date
                    ' "01/01" reads the same day-first or month-first, so this parse does not
                    ' depend on culture. The year is the leave date's year.
                    mFechaInicial = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                    ' A worker hired within the leave year starts counting from the hire date
                    ' instead of 1 January.
                    If mFINIQUITO.FechaIngreso >= mFechaInicial Then
                        mFechaInicial = mFINIQUITO.FechaIngreso
                    End If

                    'Obtiene el # de dias del trabajador que no se pagaran
                    'Ya sea descontando las faltas, suspensiones, permisos y ausentimos no pagados, etc.....
                    Dim nDiasNoPagados As Integer = 0
                    Dim nDiasIncap As Integer = 0
                    Dim mtemp As DataTable = mTRABAJADOR.GetAusentismos

                    If Not mtemp Is Nothing Then
                        ' Absence types F, P, X and S inside the window count as unpaid, one row
                        ' per day. The #...# literals use MM/dd/yyyy because DataTable expressions
                        ' read such dates month first.
                        Dim expr = "(fecha_ausentismo>=#" & Format(mFechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        Dim mRows() As DataRow = mtemp.Select(expr)
                        nDiasNoPagados = mRows.Length
                    End If
                    If Not gdtINCAPACIDADES Is Nothing Then
                        ' Incapacity days come from the shared gdtINCAPACIDADES table, filtered by
                        ' this worker and by the same window, with the dates written as quoted
                        ' dd/MM/yyyy text.
                        Dim expr = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"
                        Dim rows() As DataRow = gdtINCAPACIDADES.Select(expr)
                        nDiasIncap = rows.Length
                    End If

                    ' Example: 1 January to 31 March of a non-leap year gives 89 + 1 = 90 days;
                    ' less 5 absences and 3 incapacity days gives 82; 15 days of aguinaldo gives
                    ' 15 / 365 * 82 ≈ 3.37 days, about 1347.95 at a daily wage of 400.
                    Dim nDiasTrab As Integer = (DateDiff(DateInterval.Day, mFechaInicial, mFINIQUITO.FechaBaja) + 1)
                    nDiasTrab = nDiasTrab - (nDiasNoPagados + nDiasIncap)
                    Dim FacAcum As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                    Dim fACT As Integer = nDiasTrab
                    Dim mTotal As Double = (FacAcum * fACT) * mTRABAJADOR.SueldoDiario
                    .Item("30").Cap1 = (FacAcum * fACT)
                    .Item("30").Total = mTotal
                End If

                Dim Db_AguiTopeExen As Double
                ' The cap is 30 days of UMA or minimum wage, minus the EX30 already exempted this
                ' year, floored at zero. Example: 30 * 100 = 3000 less 1000 prior leaves 2000, so
                ' a Total of 2500 has 2000 exempt and 500 taxable.
                Db_AguiTopeExen = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                Db_AguiTopeExen = Db_AguiTopeExen - (mANUALES.Item("EX30").AcumuladoAnual)
                Db_AguiTopeExen = IIf(Db_AguiTopeExen <= 0, 0, Db_AguiTopeExen)

                If .Item("30").Total > Db_AguiTopeExen And Db_AguiTopeExen > 0 Then
                    .Item("EX30").Total = Db_AguiTopeExen
                    .Item("30").Exento = Db_AguiTopeExen
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                ElseIf .Item("30").Total <= Db_AguiTopeExen And Db_AguiTopeExen > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                ElseIf Db_AguiTopeExen = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = (.Item("30").Total - .Item("30").Exento)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 32 from the finiquito's indemnization fields and leaves Exento and Gravado to
    ''' later steps. Captured Cap1 is days times the daily base and Cap2 a direct amount. Cap3
    ''' replaces the daily base, and then the same Monto, Meses, Dias priority as the uncaptured
    ''' path decides the Total. If every source is zero, Total is left as it was.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ' The daily base is the integrated wage when ClaveFiniquito trims to "F99", otherwise
            ' the daily wage.
            Dim mSueldoDiario As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)
            If mCONCEPTOS.Item("32").Capturado = True Then
                If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mSueldoDiario
                ElseIf mCONCEPTOS.Item("32").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                ElseIf mCONCEPTOS.Item("32").Cap3 <> 0 Then
                    mSueldoDiario = mCONCEPTOS.Item("32").Cap3
                    If mFINIQUITO.IndemnizacionMonto <> 0 Then
                        ' Cap1 keeps the equivalent day count. Example: Monto 30000 over a base of
                        ' 500 gives Cap1 = 60. Because this is Double division, a zero base gives
                        ' an infinite Cap1 instead of an exception.
                        mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mSueldoDiario
                        mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' A month counts as 30 days. Example: 3 months give Cap1 = 90 and Total =
                        ' 90 times the base.
                        mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                        mCONCEPTOS.Item("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mSueldoDiario
                    ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                        mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                        mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mSueldoDiario
                    End If
                End If
            Else
                ' Same priority without capture: a fixed amount first, then months at 30 days
                ' each, then days, each priced at the chosen daily base.
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mSueldoDiario
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTOS.Item("32").Total = (mFINIQUITO.IndemnizacionMeses * 30) * mSueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mSueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors p_32_GRATIFICACION_RETIRO_ for concept 32A but reads the Antiguedad amount, months
    ''' and days of the finiquito. Exento and Gravado are not set here, and when every source is
    ''' zero, Total keeps its earlier value.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mSueldoDiario As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)
            If mCONCEPTOS.Item("32A").Capturado = True Then
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1 * mSueldoDiario
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                ElseIf mCONCEPTOS.Item("32A").Cap3 <> 0 Then
                    mSueldoDiario = mCONCEPTOS.Item("32A").Cap3
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mSueldoDiario
                        mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                        mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                        mCONCEPTOS.Item("32A").Total = (mFINIQUITO.AntiguedadMeses * 30) * mSueldoDiario
                    ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                        mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                        mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mSueldoDiario
                    End If
                End If
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mSueldoDiario
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                    mCONCEPTOS.Item("32A").Total = (mFINIQUITO.AntiguedadMeses * 30) * mSueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mSueldoDiario
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 33 as daily base times PrimaAntiguedad times the worker's Antiguedad. The
    ''' base is held to twice the UMA when AplicaUma is "SI", otherwise to twice the minimum wage.
    ''' Example: base 600 against a limit of 2 * 250 = 500 uses 500, and with PrimaAntiguedad 12 and
    ''' Antiguedad 5 the Total is 500 * 12 * 5 = 30000.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mSueldoDiario As Double = IIf(mFINIQUITO.ClaveFiniquito.Trim = "F99", mTRABAJADOR.SueldoIntegrado, mTRABAJADOR.SueldoDiario)
            Dim mFactorPrimaAntig As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            If mCONCEPTOS.Item("33").Capturado = True Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' The cap test reads mSueldoDiario, which F99 makes the integrated wage.
                    If mSueldoDiario > (mFactorPrimaAntig * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mFactorPrimaAntig * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mSueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                ElseIf mCONCEPTOS.Item("33").Cap3 <> 0 Then
                    ' The Cap3 path takes Cap3 as the daily base without the double-wage limit.
                    mSueldoDiario = mCONCEPTOS.Item("33").Cap3
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (mSueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                End If
            Else
                If mSueldoDiario > (mFactorPrimaAntig * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = ((mFactorPrimaAntig * 2) * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = (mSueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 40, fully taxable and added to both PGR1 and PERC. Captured Cap1 is the
    ''' amount. Otherwise the TipoTrabajador group decides: the first group gets (01 + 05) *
    ''' PremioPuntualidadCp outright, the second only with fewer than 2 faltas, and SA or SB only
    ''' with zero faltas at a fixed rate per DVIG day. A type outside every group leaves Total
    ''' unchanged, and that value is still added to PGR1 and PERC.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim db_TOPE As Double
            Dim mFaltas As Integer

            With mCONCEPTOS
                If .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = (.Item("40").Total - .Item("40").Exento)
                Else
                    db_TOPE = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                        .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                        ' Faltas are counted between the period's cut dates, so this formula
                        ' depends on p_01 and p_05 having already set concepts 01 and 05.
                        mFaltas = fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                        If mFaltas < 2 Then
                            .Item("40").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioPuntualidadCp
                        End If
                    End If
                    ' This test stands apart from the If/ElseIf above. Puesto "0605" uses 9.33 per
                    ' DVIG day and every other puesto 6.66. Example: 15 DVIG days at 6.66 give
                    ' 99.90.
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        mFaltas = fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                        If mFaltas = 0 Then
                            If mTRABAJADOR.ClavePuesto.Trim = "0605" Then
                                .Item("40").Total = (9.33) * .Item("DVIG").Total
                            Else
                                .Item("40").Total = (6.66) * .Item("DVIG").Total
                            End If
                        End If
                    End If
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = (.Item("40").Total - .Item("40").Exento)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_FIN_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 41 with a different order of precedence from p_40. A nonzero Cap1 is used
    ''' even without Capturado, and a captured concept uses Cap1 even when it is zero. After that
    ''' comes Cap2, then Cap3, each as a direct amount. Only then is the TipoTrabajador formula
    ''' used, in which SA and SB apply PremioAsistenciaSp to 01 + 05.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim db_TOPE As Double

            With mCONCEPTOS
                If (.Item("41").Cap1 <> 0) Or (.Item("41").Capturado = True) Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = (.Item("41").Total - .Item("41").Exento)
                ElseIf .Item("41").Cap2 <> 0 Then
                    .Item("41").Total = .Item("41").Cap2
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = (.Item("41").Total - .Item("41").Exento)
                ElseIf .Item("41").Cap3 <> 0 Then
                    .Item("41").Total = .Item("41").Cap3
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = (.Item("41").Total - .Item("41").Exento)
                Else
                    db_TOPE = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CAA" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CBC" Or mTRABAJADOR.TipoTrabajador.Trim = "CDA" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CFA" Or mTRABAJADOR.TipoTrabajador.Trim = "CG" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CH" Or mTRABAJADOR.TipoTrabajador.Trim = "CI" Then
                        .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CBB" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CE" Or mTRABAJADOR.TipoTrabajador.Trim = "CF" Then
                        Dim mFaltas As Integer
                        mFaltas = fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                        If mFaltas < 2 Then
                            .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaCp
                        End If
                    End If
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        Dim mFaltas As Integer
                        mFaltas = fnGetFaltasPremioPuntualidadAsistencia(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                        If mFaltas = 0 Then
                            .Item("41").Total = (.Item("01").Total + .Item("05").Total) * gPARAMS02.PremioAsistenciaSp
                        End If
                    End If
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = (.Item("41").Total - .Item("41").Exento)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays out the worker's side of the saving fund as concept 44, fully exempt. Captured, the
    ''' first nonzero of Cap1 to Cap3 is the amount. Otherwise it is saldo "54" plus this run's
    ''' concept 42. EX44 is assigned here and p_44A adds to it, so this method has to run before
    ''' p_44A.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' With no "54" entry in mSALDOS, Total and Exento keep whatever they held
                    ' before concept 42 is added.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation for the employer side, with saldo "54A" and concept 42, adding into EX44
    ''' rather than assigning it.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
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

    ''' <summary>
    ''' Prices food vouchers as concept 45 for the days paid, rounds the result to whole pesos, and
    ''' splits it against a monthly cap of 30 days of UMA or minimum wage, rounded to a whole
    ''' amount. Captured Cap1 is the amount. Otherwise CategoriaFactor "S" chooses ValesDespensaSc
    ''' and any other value ValesDespensaCc. A monthly value of zero leaves mValor at 0.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_fin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TopeDespensa As Double
                Dim mValDespensa As Double
                Dim nTOTDIAS As Double
                Dim mValor As Double
                Dim mValDespensa2 As Double
                ' Days paid are DVIG + DIAS + DPEND, which the day-count steps at the start of the
                ' chain must already have set.
                nTOTDIAS = .Item("DVIG").Total + .Item("DIAS").Total
                nTOTDIAS += .Item("DPEND").Total
                TopeDespensa = (IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30)
                TopeDespensa = Math.Round(TopeDespensa, 0)

                If .Item("45").Capturado Then
                    mValor = .Item("45").Cap1
                Else
                    If mTRABAJADOR.CategoriaFactor = "S" Then
                        mValDespensa = gPARAMS02.ValesDespensaSc
                    Else
                        mValDespensa = gPARAMS02.ValesDespensaCc
                    End If
                    If mValDespensa <> 0 Then
                        ' The monthly value is spread over the calendar days of the period's start
                        ' month. Example: 3000 in a 30-day month over 12 days gives 3000 / 30 * 12
                        ' = 1200.
                        Dim vDiasMes As Integer
                        ' Calculamos los dias del mes 
                        vDiasMes = Date.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                        'vales de despensa en base a factor diaria 
                        mValor = (mValDespensa / vDiasMes) * nTOTDIAS
                    End If
                End If
                'Redondeamos de acuerdo a los pesos
                If mValor - Math.Truncate(mValor) > 0.5 Then
                    ' Rounds up only when the fraction is above one half, so 1200.5 stays 1200 and
                    ' 1200.51 becomes 1201; a negative value is simply cut toward zero.
                    mValor = Math.Truncate(mValor) + 1
                Else
                    mValor = Math.Truncate(mValor)
                End If
                .Item("45").Total = mValor
                ' Everything is exempt while this total plus the month's accumulated 45 stays
                ' within the cap. Otherwise the exempt part is what the month's accumulated 45
                ' left of the cap.
                mValDespensa2 = IIf(.Item("45").Total + mAnuales.Item("45").AcumuladoMensual <= TopeDespensa, .Item("45").Total, Math.Max(TopeDespensa - mAnuales.Item("45").AcumuladoMensual, 0))
                .Item("EX49").Total = mValDespensa2
                ' EXEN and PGR1 are assigned here, not added to, so they hold only this concept's
                ' exempt and taxable parts until later steps add to them.
                .Item("EXEN").Total = .Item("EX49").Total
                .Item("PGR1").Total = .Item("45").Total - .Item("EX49").Total

                .Item("45").Exento = mValDespensa2
                .Item("45").Gravado = .Item("45").Total - (.Item("45").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_fin_ " & "(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 70 is fully taxable. When not captured, its Total keeps whatever value it already
    ''' held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
                .Item("PGR1").Total += .Item("70").Total
                .Item("70").Exento = 0
                .Item("70").Gravado = (.Item("70").Total - .Item("70").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable entry point that ProcesarCalculoFiniquito uses for ISR. It hands everything,
    ''' including the finiquito's AplicaPagoSubs flag, to CalculaISRFiniquitoIncisoC instead of
    ''' d_51_ISPT_.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes monthly ISR into IMP1 and splits it between 51 (withheld) and 51A. A nonzero Cap1
    ''' on 51 skips the calculation: a positive value goes to 51 and a negative one to 51A.
    ''' Otherwise the taxable base is looked up in the tax table, the ISR already accumulated this
    ''' month is subtracted, and in the month's last period any negative result is either refunded
    ''' or cleared. A captured IMP1 is applied last.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("51").Cap1 <> 0 Then
                    If .Item("51").Cap1 > 0 Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51").Cap1
                    End If
                Else

                    Dim d_Dias_Act As Double = 0
                    Dim d_ISR_PagoMen As Double = 0

                    Dim d_BaseGravAnteriorBimensual As Double

                    d_Dias_Act = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total
                    Dim d_Dias_Acum As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual

                    ' In the month's first period the base is this run's PGR1 alone; later periods
                    ' add the PGR1 already accumulated this month.
                    If mPERIODO.IsMesInicio = True Then
                        d_BaseGravAnteriorBimensual = .Item("PGR1").Total
                    Else
                        d_BaseGravAnteriorBimensual = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                    End If

                    ' Overriding PGR1 through a Cap replaces the base with a monthly projection
                    ' from the days paid. Example: 6000 over 15 days gives 6000 / 15 * 30.4166 =
                    ' 12166.64. Zero days paid give a non-finite base.
                    If .Item("PGR1").Cap1 <> 0 Then ' Modificacion Directa del importe 
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        d_BaseGravAnteriorBimensual = ((.Item("PGR1").Total) / d_Dias_Act) * 30.4166
                    ElseIf .Item("PGR1").Cap2 <> 0 Then ' Modificacion por Formula 
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        d_BaseGravAnteriorBimensual = ((.Item("PGR1").Total) / d_Dias_Act) * 30.4166
                    ElseIf .Item("PGR1").Cap3 <> 0 Then  ' Modificacion por factor 
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        d_BaseGravAnteriorBimensual = ((.Item("PGR1").Total) / d_Dias_Act) * 30.4166
                    End If

                    Dim mTablaISR As CLS_TABLAS_IMPUESTOS
                    mTablaISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(d_BaseGravAnteriorBimensual)

                    Dim mLimInf, mCuotaFija, mExcedente As Double

                    mLimInf = mTablaISR.LimiteInferior
                    mCuotaFija = mTablaISR.CuotaFija
                    mExcedente = (mTablaISR.Excedente / 100)

                    ' Applies the table row: the excess over LimiteInferior times the rate, plus
                    ' CuotaFija. Example: with a row of 10000, 20 percent and 1000, a base of
                    ' 12166.64 gives 2166.64 * 0.2 + 1000 ≈ 1433.33.
                    Dim mISR As Double = (((d_BaseGravAnteriorBimensual - mLimInf) * mExcedente) + mCuotaFija)
                    ' After the month's first period, the ISR already charged this month is
                    ' subtracted, so a base that fell can give a negative IMP1.
                    If mPERIODO.IsMesInicio = True Then
                        .Item("IMP1").Total = (mISR)
                    Else
                        .Item("IMP1").Total = (mISR - mANUALES.Item("IMP1").AcumuladoMensual)
                    End If

                    d_ISR_PagoMen = .Item("IMP1").Total


                    ' Only a positive ISR is withheld in 51; a zero or negative one leaves 51 and
                    ' 51A at 0 until the month-end step.
                    If d_ISR_PagoMen > 0 Then
                        .Item("51").Total = d_ISR_PagoMen
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                    ' In the month's last period the days paid this month are totalled, current
                    ' plus accumulated, less absences and the absolute value of incapacity days.
                    If mPERIODO.IsMesFin = True Then

                        Dim nDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        Dim nDiasTotal As Double = 0

                        nDiasTotal += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIAS").Total

                        nDiasTotal -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                        nDiasTotal += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DIAS").AcumuladoMensual

                        nDiasTotal -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))

                        ' With refunds enabled, the negative ISR goes to 800 as a positive amount
                        ' and 51A carries CRED prorated by the days paid, as a negative. Example:
                        ' CRED 400, a 30-day month and 15 days give 51A = -200.
                        If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = ((.Item("CRED").Total / nDiasMes) * nDiasTotal) * -1

                            'Esto quiere decir que si es el Ultimo mes, y si el sueldo percibido es Cero y el iSR es Negativo 
                            'Dejamos el iSR a cero 
                            If .Item("PERC").Total <= 0 Then
                                ' If nothing was paid, IMP1, CRED and 800 are cleared, while 51A
                                ' keeps the prorated credit set just above.
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If
                End If
                ' A captured IMP1 takes effect after 51 and 51A were derived, so those two keep
                ' their computed values.
                If .Item("IMP1").Capturado = True Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ " & "(" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Hands the exempt split of the indemnization concepts to EXENTOS_INDEMNIZACION_G_, wrapped in
    ''' this method's own error report.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    'Total de las percepciones - las deducciones en efectivo
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Applies only when the trimmed pay type, in upper case, is "EFECTIVO"; any other
                ' type leaves FINI untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same net calculation for the "TARJETA" or "CHEQUE" pay types.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the latest anniversary of FechaIngreso before today, measured against the current
    ''' date and not against any leave date. A 29 February hire falls back to 28 February in
    ''' non-leap years. The date is built as day/month/year text, so Convert.ToDateTime gives the
    ''' right result only under a culture that reads the day first. Example: hired 15 June and today
    ''' 10 March, this year's 15 June is not yet past, so last year's 15 June is returned.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim strDate As String
        Dim dFechaFut As Date

        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day

        If mMes = 2 And mDia = 29 Then
            If Date.IsLeapYear(Now.Year) = False Then
                strDate = mDia - 1 & "/" & mMes & "/" & Now.Year.ToString
            Else
                strDate = mDia & "/" & mMes & "/" & Now.Year.ToString
            End If
        Else
            strDate = mDia & "/" & mMes & "/" & Now.Year.ToString
        End If

        dFechaFut = Convert.ToDateTime(strDate)
        ' A positive day difference means this year's anniversary has already passed. If it falls
        ' today or later, the same date one year earlier is built instead.
        If DateDiff(DateInterval.Day, dFechaFut, Now) > 0 Then
            Return dFechaFut
        Else
            If mMes = 2 And mDia = 29 Then
                If Date.IsLeapYear(Now.Year - 1) = False Then
                    strDate = mDia - 1 & "/" & mMes & "/" & Now.Year - 1
                Else
                    strDate = mDia & "/" & mMes & "/" & Now.Year - 1
                End If
            Else
                strDate = mDia & "/" & mMes & "/" & Now.Year - 1
            End If
            Return Convert.ToDateTime(strDate)

        End If

    End Function

    ''' <summary>
    ''' Runs the full finiquito over the shared collections in a fixed order: day counts,
    ''' percepciones, exemptions and totals, saldos and deductions, ISR, further deductions, and
    ''' finally totals and payment. Later formulas read concepts that earlier ones set, so moving a
    ''' call can change results. Any exception not trapped by a formula lands in this method's
    ''' handler and skips every call after it.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO,
                                        ByVal LiqPrestamos As Boolean)

        Try
            ' Day concepts come first because later formulas read DVIG, DIAS and DPEND, for
            ' example the voucher proration and ISR.
            c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Concepts 01 and 05 are set here, and both premium formulas later build on them.
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_BONIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Overtime runs after the wage because its rates come from SueldoDiario, and it adds
            ' taxable parts to PGR1.
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)

            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'NO PASA IMMS 24 MARZO 2023
            p_20_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' The balance payout runs after the proportional vacation concept, which fills concept
            ' 20 first.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Aguinaldo needs mANUALES for the EX30 already exempted this year.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            'NO PASA IMMS 24 MARZO 2023
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 32, 32A and 33 are all set before the indemnization exemption step that
            ' follows, which runs on the same collection.
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            'Esta formula se uso en finiquito2023 pag_200
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Both premium formulas read concepts 01 and 05, and SA or SB types also read DVIG,
            ' all set earlier in this chain.
            p_40_PREMIO_PUNTUALIDAD_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept 42 must be set before 44 and 44A add it, and 44 must run before 44A because
            ' 44 assigns EX44 and 44A adds to it.
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' This formula assigns EXEN and PGR1 outright, so it comes after every step above that
            ' adds to them, and the steps below add on top of its values.
            p_45_VALES_DESPENSA_fin_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'NO PASA IMMS 24 MARZO 2023
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC, EXEN and PGR1 are totalled only after every percepcion formula and
            ' fnAplicaPercepciones have run.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Saldos and deductions run before ISR. The ISR step right after uses the finiquito's
            ' AplicaPagoSubs flag through d_51_ISPT_ProyectaSUBSMen_FIN instead of the d_51_ISPT_
            ' override.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            '51 se quedan en el finiquito
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            ' These ISR and credit follow-ups run only after the ISR step above has filled its
            ' concepts.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51E_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60B_DEDUCCION_COMP_PTU_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_CLASES_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65G_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65H_POBLADO_APOYO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65J_CxC_TURIBONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_66A_CURSO_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66B_CURSO_FRANCES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_66C_DESC_CALZADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_68_DESC_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_69_OTROS_DESCUENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' PERC is totalled a second time after the ISR and deduction steps, and DEDU alongside
            ' it, before the payment and percentage steps read them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            ' An exception reaching here stops the chain, so concepts set so far stay in the
            ' collection and later ones keep their earlier values.
            MessageBox.Show("CLS_FLAMENCO_CV_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub
#End Region

End Class
