' Works out the settlement concepts for one worker by reading and writing entries of a shared
' concept collection, keyed by codes such as "10", "20A", "EX10", "EXEN" and "PGR1". In most
' methods a captured value in Cap1, Cap2 or Cap3 takes over from the computed one. Otherwise the
' amount comes from the daily wage, the hire and leave dates, stored balances, lookup tables or
' gPARAMS02, and is then split into exempt and taxed parts. Several methods add taxed amounts to
' PGR1 or exempt amounts to EXEN, and read totals that earlier methods wrote.
' ProcesarCalculoFiniquito therefore calls them in a fixed order. Most methods show their errors
' in a message box and do not pass them on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

Partial Public Class CLS_DISENOS_fin
    Inherits CLS_DISENOS
    Private OPERACION As String
#Region "Conceptos 2da Etapa"
    ''' <summary>
    ''' Splits overtime concepts 10 and 11 and extra concepts 17 and 18 into exempt and taxed parts.
    ''' Concepts 10, 17 and 18 share one cap: 17 and 18 subtract the exemptions already granted in
    ''' EX10 and EX17, so the three blocks must run in this order. Concept 11 is fully taxed.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTOPE As Double
                Dim mCAPTURADAS As Int32
                Dim mTRABAJADOR1 As CLS_TRABAJADOR = mTRABAJADOR

                ' These three are cleared first, so a concept that is not captured ends at zero
                ' and not at a value left from an earlier run on the same collection.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The multiplier for the cap is 1 when Cap1 of concept 10 is below 9, and 2
                ' otherwise. It is read whether or not 10 is captured, and the same value feeds
                ' the caps of 17 and 18. Example: Cap1 = 6 gives 1 and Cap1 = 10 gives 2.
                mCAPTURADAS = CInt(IIf(.Item("10").Cap1 < 9, 1, 2))

                If .Item("10").Capturado = True Then

                    ' Cap1 with no Cap2 is a count priced at SueldoDiario / 8 × 2 each. Example: a
                    ' wage of 400 and Cap1 = 3 give 50 × 2 × 3 = 300. If both Cap1 and Cap2 are
                    ' set, or neither is, Total stays at the zero set above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = mTRABAJADOR1.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    ' Cap2 alone is taken as a ready amount, with no wage involved.
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' The cap is the daily UMA or the minimum wage, chosen by Exento_UMA, times 5
                    ' times the multiplier. Example: a base of 100 and a multiplier of 1 give 500.
                    mTOPE = CDbl(IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mCAPTURADAS

                    ' There are three cases. A wage at or below the minimum wage makes the whole
                    ' amount exempt and adds nothing to PGR1. Otherwise half is exempt if that
                    ' half fits under the cap; if not, the cap is exempt. Example with a cap of
                    ' 500: Total 800 gives 400 exempt and 400 to PGR1. Total 1200 gives 500 exempt
                    ' and 700 to PGR1.
                    If mTRABAJADOR1.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ElseIf .Item("10").Total / 2 <= mTOPE Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = mTOPE
                        .Item("PGR1").Total += .Item("10").Total - mTOPE
                        .Item("10").Exento = mTOPE
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If

                End If


                ' Concept 11 uses a factor of 3 in place of 2 and has no exemption, so its whole
                ' amount goes to PGR1. Example: a wage of 400 and Cap1 = 2 give 50 × 3 × 2 = 300.
                If .Item("11").Capturado = True Then
                    .Item("11").Total = mTRABAJADOR1.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If



                ' Concept 17 prices Cap1 at twice the full daily wage, not the /8 rate. Its cap is
                ' rebuilt from its own Exento_UMA flag but with the same multiplier as concept 10.
                If .Item("17").Capturado = True Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = mTRABAJADOR1.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    mTOPE = CDbl(IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mCAPTURADAS

                    If mTRABAJADOR1.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ElseIf ((.Item("17").Total / 2) + .Item("EX10").Total) <= mTOPE Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = mTOPE - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = mTOPE - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If


                ' Concept 18 follows the pattern of 17, but both EX10 and EX17 are charged against
                ' its cap.
                If .Item("18").Capturado = True Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR1.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    mTOPE = CDbl(IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * mCAPTURADAS

                    If mTRABAJADOR1.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Example with a cap of 500, EX10 = 200, EX17 = 200 and Total = 400: 200 +
                        ' 200 + 200 exceeds 500, so EX18 = 100 and PGR1 grows by 300.
                        If ((.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total) <= mTOPE Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mTOPE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mTOPE - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' When the earlier exemptions have used up the cap, the subtraction goes
                        ' negative and only EX18 is raised back to zero; 18.Exento keeps the value
                        ' computed above.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the Sunday premium (concept 19) in one of three modes, with precedence Cap3, then
    ''' Cap2, then Cap1. Cap3 is a fixed amount, Cap2 is a number of Sundays, and Cap1 is a number
    ''' of Sundays that also passes through the exclusion checks. In each mode the exempt limit is
    ''' one daily UMA or minimum wage per Sunday. Whatever lands in EX19 is added to EXEN at the
    ''' end.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPRIMA As Double

            With mCONCEPTOS
                Dim mVIG As Double = .Item("DVIG").Total
                Dim mAUSEN As Double = .Item("DAUS").Total

                ' The block runs when any capture field is non-zero or the flag is set, so a
                ' filled Cap field alone is enough to compute the premium.
                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Cap3 <> 0 Or .Item("19").Capturado = True Then
                    If .Item("19").Cap3 <> 0 Then
                        ' por monto
                        .Item("19").Total = .Item("19").Cap3
                        mPRIMA = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        ' In amount mode the limit still uses Cap2 as the count. Example: Cap3 =
                        ' 1000, Cap2 = 3 and a base of 100 give a limit of 300, so 300 is exempt
                        ' and 700 goes to PGR1. If Cap2 is 0, the limit is 0 and the whole
                        ' positive amount is taxed.
                        If .Item("19").Total > mPRIMA * .Item("19").Cap2 Then
                            .Item("EX19").Total = mPRIMA * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (mPRIMA * .Item("19").Cap2)
                            .Item("19").Exento = mPRIMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap2 <> 0 Then
                        ' por días
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR1.SueldoDiario * gPARAMS02.PrimaDominical
                        mPRIMA = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        If .Item("19").Total > mPRIMA * .Item("19").Cap2 Then
                            .Item("EX19").Total = mPRIMA * .Item("19").Cap2
                            .Item("PGR1").Total += .Item("19").Total - (mPRIMA * .Item("19").Cap2)
                            .Item("19").Exento = mPRIMA * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' InStr looks for the worker's key anywhere inside the parameter string,
                        ' so a match on type, department or position ends the method. Exit
                        ' Function also skips the EXEN update at the end, and 19 keeps whatever it
                        ' held before.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR1.TipoTrabajador.Trim) <> 0 Then
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR1.ClaveDepartamento.Trim) <> 0 Then
                            Exit Function
                        End If

                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR1.ClavePuesto.Trim) <> 0 Then
                            Exit Function
                        End If

                        ' A worker with Sunday as either rest day gets no premium in this mode.
                        If mTRABAJADOR1.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR1.Descanso2.Trim = "DOMINGO" Then
                            Exit Function
                        End If

                        ' This is the same formula and split as the Cap2 mode, with Cap1 as the
                        ' count.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR1.SueldoDiario * gPARAMS02.PrimaDominical
                        mPRIMA = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        If .Item("19").Total > mPRIMA * .Item("19").Cap1 Then
                            .Item("EX19").Total = mPRIMA * .Item("19").Cap1
                            .Item("PGR1").Total += .Item("19").Total - (mPRIMA * .Item("19").Cap1)
                            .Item("19").Exento = mPRIMA * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If

                ' This runs on every path that does not exit early, including when nothing was
                ' captured. In that case EX19 still adds whatever value it already held.
                .Item("EXEN").Total += .Item("EX19").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_FIN_: " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Computes proportional vacation pay (concept 20A), which is fully taxed. A captured entry is
    ''' priced as days × wage (Cap1) or taken as an amount (Cap2). Otherwise, for a settlement key
    ''' other than F09, the days since the last anniversary earn PrestacionVacaciones/365 each. For
    ''' F09 the days come from a lookup by whole years of service. The resulting days are copied to
    ''' DVAC and may be passed to concept 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        With mCONCEPTOS1
            Dim mDiasTrabajados As Int32
            Dim mPrestacion As Double
            Dim mPor_Prima_Vacacional As Double
            Dim mDiasProporcionales As Double
            Dim mTotalVacaciones As Double
            Dim L As Double = 0
            Dim mTablaVACACIONESDIF As Data.DataTable
            Dim mSueldobase As Double
            Dim mAniversario As DateTime

            Try
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR1.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then

                        ' If the leave date is before the anniversary that came back, the start
                        ' moves back one year. The count then always starts at the anniversary on
                        ' or before the leave date.
                        mAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                        If mFINIQUITO.FechaBaja < mAniversario Then
                            mAniversario = DateAdd(DateInterval.Year, -1, mAniversario)
                        End If

                        ' The + 1 counts both end dates. Example: an anniversary on 1 March and
                        ' leave on 10 March give 9 + 1 = 10 days.
                        mDiasTrabajados = DateDiff(DateInterval.Day, mAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
                        mSueldobase = .Item("20A").Total

                        ' The entitlement is spread evenly over a 365-day year. Example: 12 days
                        ' of entitlement and 73 days worked give 12 / 365 × 73 = 2.4 days, and at
                        ' a wage of 400 that is 960.
                        mPrestacion = mTRABAJADOR1.PrestacionVacaciones / 365
                        mPor_Prima_Vacacional = mTRABAJADOR1.PrestacionPrimaVacacional / 100

                        ' L is zero, so the day count is just the entitlement share below.
                        mDiasProporcionales = L
                        mDiasProporcionales += (mPrestacion * mDiasTrabajados)
                        mTotalVacaciones = mDiasProporcionales * mTRABAJADOR1.SueldoDiario

                        .Item("20A").Cap1 = mDiasProporcionales
                        .Item("20A").Total = mTotalVacaciones
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                        ' Clearing 21 here lets the block after the If copy these computed days
                        ' into concept 21 as its captured days.
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False

                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        ' For F09 the count runs from the hire date, not from the last
                        ' anniversary.
                        mDiasTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                        ' Integer division keeps only the whole years, so the truncate has
                        ' nothing left to cut. For example, 547 days and 548 days both give
                        ' 1.
                        mDiasTrabajados = mDiasTrabajados \ 365
                        ' The value is already whole here. The next line forces at least one
                        ' year, so a settlement shorter than a year still looks up the row
                        ' for year 1.
                        mDiasTrabajados = Convert.ToInt32(Decimal.Truncate(mDiasTrabajados))
                        mDiasTrabajados = IIf(mDiasTrabajados <= 0, 1, mDiasTrabajados)

                        mDiasProporcionales = L

                        ' The first row's VACACIONES_DIF column gives the days. A null cell or a
                        ' table that is Nothing leaves 0 days. A table with no rows makes Rows(0)
                        ' fail, and the Catch below reports it.
                        mTablaVACACIONESDIF = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTrabajados)
                        If mTablaVACACIONESDIF IsNot Nothing Then
                            Dim mRegVacacionesDiferentes As DataRow

                            mRegVacacionesDiferentes = mTablaVACACIONESDIF.Rows(0)
                            mDiasProporcionales = IIf(Not IsDBNull(mRegVacacionesDiferentes("VACACIONES_DIF")), mRegVacacionesDiferentes("VACACIONES_DIF"), 0)

                        End If

                        ' The looked-up days are priced at the daily wage, and the result is fully
                        ' taxed.
                        .Item("20A").Cap1 = mDiasProporcionales
                        .Item("20A").Total = mDiasProporcionales * mTRABAJADOR1.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento


                    End If
                End If

                ' DVAC mirrors the vacation days. When only a Cap2 amount was captured, Cap1 is 0
                ' and DVAC becomes 0. DVAC is read later for worked-day counts.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1

                ' Concept 21 takes the vacation days only when it has no Cap3, no Cap1 and no
                ' capture flag. Marking it captured sends p_21_PRIMA_VACACIONAL_FIN_ down its
                ' captured path, priced on these days.
                If mCONCEPTOS.Item("21").Cap3 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                    If mCONCEPTOS.Item("21").Cap1 = 0 And mCONCEPTOS.Item("21").Capturado = False Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                End If


            Catch ex As Exception

                MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)

            End Try

        End With
        Exit Function

    End Function
    ''' <summary>
    ''' Pays out the remaining vacation balance (concept 20B) as balance days × daily wage, fully
    ''' taxed. A captured Cap1 is the balance. Otherwise, only when PagaVac is "SI", the first row
    ''' for this worker in the shared balances table gives the balance, entitlement and duration.
    ''' Without a match or without "SI", everything stays 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
        Dim ListFiniquito As CLS_FINIQUITO = mFINIQUITO
        Dim Saldo As Int32 = 0
        Dim Prestacion As Int32 = 0
        Dim Duracion As Int32 = 0

        Try
            With mCONCEPTOS

                If .Item("20B").Capturado = True Then
                    Saldo = .Item("20B").Cap1
                Else

                    If ListFiniquito.PagaVac = "SI" Then

                        Dim TrabajadorVacaciones() As Data.DataRow
                        ' Single quotes in the key are doubled, so a key that contains one cannot
                        ' break the DataTable filter expression.
                        TrabajadorVacaciones = MOD_TABLAS.gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(ListFiniquito.ClaveTrabajador, "'", "''") & "'")

                        If TrabajadorVacaciones.Length > 0 Then

                            Saldo = TrabajadorVacaciones(0).Item("SALDO")
                            Prestacion = TrabajadorVacaciones(0).Item("PRESTACION")
                            Duracion = TrabajadorVacaciones(0).Item("DURACION")

                            .Item("20B").Cap1 = Saldo
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion

                        End If
                    End If

                End If

                ' Cap1 to Cap3 are rewritten from the locals on every path. In the captured case
                ' Prestacion and Duracion are still 0, so Cap2 and Cap3 end at zero.
                .Item("20B").Cap1 = Saldo
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion

                .Item("20B").Total = Saldo * mTRABAJADOR1.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total

            End With

        Catch ex As Exception

            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)

        End Try

        Exit Function

    End Function
    ''' <summary>
    ''' Picks one of the two vacation-premium routines. A captured entry or a non-zero Cap3 first
    ''' gets Cap2 set from the worker's f_pvaca and then goes to the captured routine. Concept 21
    ''' can become captured through p_20A_VacacionesProporcion, which must run first for that to
    ''' happen.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mNOMINASANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            With mCONCEPTOS
                If .Item("21").Capturado = True Or .Item("21").Cap3 <> 0 Then
                    .Item("21").Cap2 = mTRABAJADOR1.f_pvaca
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mNOMINASANUALES)
                Else
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR1, mPERIODO1, mCONCEPTOS, mNOMINASANUALES)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Computes proportional year-end bonus (concept 30) and splits it against an annual exempt
    ''' cap. A captured entry is priced from Cap1 days or taken from a Cap2 amount. Otherwise, for a
    ''' key other than F09, the days from 1 January of the leave year (or from the hire date if
    ''' later) to the leave date, minus some absences, earn PrestacionAguinaldo/365 each. For F09
    ''' the days come from a lookup by whole years. The split adds nothing to PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADOR = mTRABAJADOR
            Dim mDiasTrabajados As Int32
            Dim mPrestacionDiaria As Double
            Dim mDiasProporcionales As Int32
            Dim mTotalAguinaldo As Double
            Dim mTope As Double
            Dim mTablaAUSENTISMOS As Data.DataTable
            Dim mDiasAusentismos As Int32
            Dim mTablaVACACIONESDIF As Data.DataTable

            With mCONCEPTOS1
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = mTRABAJADOR1.SueldoDiario * .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        Dim mInicioAnio As DateTime = New Date(mFINIQUITO.FechaBaja.Year, 1, 1)

                        ' A worker hired during the leave year is counted only from the hire date.
                        If mFINIQUITO.FechaIngreso >= mInicioAnio Then
                            mInicioAnio = mFINIQUITO.FechaIngreso
                        End If

                        Dim mCadenaSQLAusentismos As String

                        mTablaAUSENTISMOS = mTRABAJADOR1.GetAusentismos()
                        If mTablaAUSENTISMOS IsNot Nothing Then
                            ' DataTable filters need date literals between # marks in MM/dd/yyyy
                            ' form. The range includes both ends, and each matching row of type F,
                            ' P, X or S counts as one day. With no absence table, the count stays
                            ' 0.
                            mCadenaSQLAusentismos = "(fecha_ausentismo>=#" + Format(mInicioAnio, "MM/dd/yyyy") + "#)" _
                                                   + " AND (fecha_ausentismo<=#" + Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND " _
                                                   + "(tipo_ausentismo IN ('F','P','X','S'))"

                            mDiasAusentismos = mTablaAUSENTISMOS.Select(mCadenaSQLAusentismos).Length

                        End If

                        mDiasTrabajados = DateDiff(DateInterval.Day, mInicioAnio, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        mDiasTrabajados = mDiasTrabajados - mDiasAusentismos

                        ' The + 1 counts both ends. A leave date before the start gives 0 days.
                        ' Example: 1 January to 31 March in a non-leap year gives 89 days, minus 4
                        ' absences is 85, plus 1 is 86. An entitlement of 15 then gives 15 / 365 ×
                        ' 86 ≈ 3.53 days, and at a wage of 400 about 1413.70.
                        If mFINIQUITO.FechaBaja >= mInicioAnio Then
                            mDiasTrabajados = mDiasTrabajados + 1
                        Else
                            mDiasTrabajados = 0
                        End If

                        mPrestacionDiaria = mTRABAJADOR1.PrestacionAguinaldo / 365
                        mDiasProporcionales = mDiasTrabajados
                        mTotalAguinaldo = CDbl(mPrestacionDiaria * mDiasProporcionales * mTRABAJADOR1.SueldoDiario)
                        .Item("30").Cap1 = CDbl(mPrestacionDiaria * mDiasProporcionales)
                        .Item("30").Total = CDbl(mTotalAguinaldo)
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then

                        mDiasTrabajados = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1

                        ' This works like the vacation year count: integer division keeps
                        ' whole years (548 days gives 1), and any result of 0 is raised to 1
                        ' below.
                        mDiasTrabajados = mDiasTrabajados \ 365
                        mDiasTrabajados = Convert.ToInt32(Decimal.Truncate(mDiasTrabajados))
                        mDiasTrabajados = IIf(mDiasTrabajados <= 0, 1, mDiasTrabajados)

                        mDiasProporcionales = 0

                        ' This is the same lookup as in the vacation method, but here the
                        ' AGUINALDO_DIF column gives the days. A table that is Nothing or a null
                        ' cell leaves 0.
                        mTablaVACACIONESDIF = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", mDiasTrabajados)
                        If mTablaVACACIONESDIF IsNot Nothing Then
                            Dim mRegVacacionesDiferentes As DataRow

                            mRegVacacionesDiferentes = mTablaVACACIONESDIF.Rows(0)
                            mDiasProporcionales = IIf(Not IsDBNull(mRegVacacionesDiferentes("AGUINALDO_DIF")), mRegVacacionesDiferentes("AGUINALDO_DIF"), 0)

                        End If

                        .Item("30").Cap1 = mDiasProporcionales
                        .Item("30").Total = mDiasProporcionales * mTRABAJADOR1.SueldoDiario

                    End If
                End If

                ' The yearly exempt room is 30 days of UMA or minimum wage, minus the EX30 already
                ' exempted this year, floored at 0. Example: a base of 100 gives 3000. After 1000
                ' already exempted, 2000 remains, so a Total of 2500 splits into 2000 exempt and
                ' 500 taxed.
                mTope = CDbl(IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
                mTope = mTope - mANUALES.Item("EX30").AcumuladoAnual

                mTope = IIf(mTope < 0, 0, mTope)

                If .Item("30").Total > mTope And mTope > 0 Then
                    .Item("EX30").Total = mTope
                    .Item("30").Exento = mTope
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= mTope And mTope > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf mTope = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)

        End Try

        Exit Function

    End Function

    ''' <summary>
    ''' Computes the indemnity (concept 32). For keys other than F05, a captured entry is priced
    ''' from Cap1 days or a Cap2 amount. An uncaptured entry takes the first non-zero of these
    ''' finiquito fields: the seniority amount, months (30 days each), days, or seniority days. F05
    ''' uses the same order but ignores the capture flag and prices days with Cap3 instead of the
    ''' daily wage. If every field is zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_32_Indemnizacion(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                If .Capturado = True And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If mFINIQUITO.AntiguedadMonto <> 0 Then
                        ' Cap1 is worked back as days from the amount. Example: 12000 at a wage of
                        ' 400 gives 30 days.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto

                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days each. Example: 3 months at 400 give 90 days and
                        ' 36000.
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
                    ' Under F05, Cap3 is the daily rate, so it has to be filled before this method
                    ' runs.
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

            End With

        Catch ex As Exception

            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)

        End Try

        Exit Function

    End Function

    ''' <summary>
    ''' Computes concept 32A, which is fully taxed. A captured entry is priced from Cap1 days or a
    ''' Cap2 amount. Otherwise an amount is computed when the key is F03 or the worker's Antiguedad
    ''' is at least 15. When both conditions hold, the second block recomputes the same values.
    ''' Exento is set to 0 at the end of every path that completes.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mDiasIndemnizacionAño As Double = 0
            Dim mUMA As Double = CDbl(IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            With mCONCEPTOS.Item("32A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = mTRABAJADOR.SueldoDiario * .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mDiasIndemnizacionAño = mFINIQUITO.AntiguedadDias
                        mDiasIndemnizacionAño = mDiasIndemnizacionAño / 365
                        ' Years of service are AntiguedadDias / 365. A fraction of 0.49 or more is
                        ' rounded up to the next whole year, and a smaller one is kept as it is.
                        ' Example: 2010 days give 5.507, which becomes 6. 1900 days give 5.205,
                        ' which stays 5.205.
                        If mDiasIndemnizacionAño - Decimal.Truncate(mDiasIndemnizacionAño) >= 0.49 Then
                            mDiasIndemnizacionAño = Decimal.Truncate(mDiasIndemnizacionAño) + 1
                        Else
                            mDiasIndemnizacionAño = mFINIQUITO.AntiguedadDias / 365
                        End If

                        ' Cap1 is the year figure times Antiguedad × 365, and Total prices it at
                        ' the daily wage.
                        .Cap1 = mDiasIndemnizacionAño * (mTRABAJADOR.Antiguedad * 365)
                        .Total = mTRABAJADOR.SueldoDiario * .Cap1
                    End If

                    If mTRABAJADOR.Antiguedad >= 15 Then

                        mDiasIndemnizacionAño = mFINIQUITO.AntiguedadDias
                        mDiasIndemnizacionAño = mDiasIndemnizacionAño / 365
                        If mDiasIndemnizacionAño - Decimal.Truncate(mDiasIndemnizacionAño) >= 0.49 Then
                            mDiasIndemnizacionAño = Decimal.Truncate(mDiasIndemnizacionAño) + 1
                        Else
                            mDiasIndemnizacionAño = mFINIQUITO.AntiguedadDias / 365
                        End If

                        .Cap1 = mDiasIndemnizacionAño * (mTRABAJADOR.Antiguedad * 365)
                        .Total = mTRABAJADOR.SueldoDiario * .Cap1
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
        Exit Function
    End Function
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Computes the seniority premium (concept 33) with the wage capped at twice the daily UMA or
    ''' minimum wage. A captured Cap1 count is priced at that capped wage, and Cap2 is taken as an
    ''' amount. Uncaptured, only key F03 computes Antiguedad × PrimaAntiguedad × capped wage.
    ''' Nothing here sets Exento; c_EXENTOS_INDEMNIZACION_ runs after this in
    ''' ProcesarCalculoFiniquito.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("33")
                Dim mSalarioMinimo As Double = CDbl(IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                Dim mAntiguedad As Double
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
                            .Total = .Cap1 * (mSalarioMinimo * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito = "F03" Then
                        mAntiguedad = mFINIQUITO.Antiguedad
                        ' Example: a base of 100 caps the rate at 200. A wage of 400 is above
                        ' that, so 5 years with a PrimaAntiguedad of 12 give 200 × 12 × 5 = 12000.
                        ' A wage of 150 would be used as it is.
                        If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
                            .Cap1 = mAntiguedad
                            .Total = (mSalarioMinimo * 2) * mFINIQUITO.PrimaAntiguedad * mAntiguedad
                        Else
                            .Cap1 = mAntiguedad
                            .Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mAntiguedad
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

        Exit Function
    End Function
#End Region
#Region "Conceptos de Percepciones (Excepciones)"
    ''' <summary>
    ''' Concept 40B is fully taxed, and its Total goes to PGR1 whether captured or not.
    ''' p_41C_PREMIO_ASISTENCIA_CC_FIN_ also writes 40B.Total, so the order of these two calls
    ''' decides which value is added here.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' A Cap2 amount wins over Cap1. The captured total is also copied into 53E, but only 41A's own
    ''' total is added to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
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
        Exit Function
    End Function
    ''' <summary>
    ''' Cap1 days are priced at the daily wage. The same amount is written into 40B as a fully taxed
    ''' value, but this method adds only 41C to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR1.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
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
        Exit Function
    End Function
#End Region
#Region "Conceptos de Percepciones"
    ''' <summary>
    ''' Settles the worker side of the savings fund (concept 44) as fully exempt. A captured entry
    ''' uses the first non-zero of Cap1, Cap2 and Cap3. Otherwise it uses the stored balance of 54
    ''' plus this run's concept 42. EX44 is assigned here, and p_44A_LiquidacionFondoAhorroEmpresa
    ''' adds to it, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        ' With no 54 balance, this is skipped, and 42's amount is added to
                        ' whatever Total and Exento already held.
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    ' Concept 42 must already be computed (p_42_FondoAhorro runs earlier) for this
                    ' period's contribution to be included.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' This is the employer side of the savings fund. It uses the 54A balance plus 42 and adds its
    ''' exempt amount to the EX44 that p_44_LiquidacionFondoAhorroTrabajador assigned.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    If mSALDOS.Item("54A") IsNot Nothing Then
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
        Exit Function
    End Function
    ''' <summary>
    ''' Computes meal vouchers (concept 45) and writes the exempt split into concepts EX49 and 49.
    ''' The day count is DNOM when that is non-zero, otherwise DVIG, plus SEPD and DPEND. An
    ''' uncaptured amount is wage × days × a voucher factor chosen by the first letter of the worker
    ''' type. The exempt cap is one daily UMA or minimum wage per counted day.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc = Nothing
        Try
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            mTRABAJADOR1 = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mDias As Int32
            Dim mImporteTope As Double
            Dim mSDI As Double
            Dim mImporte As Double

            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR1.Clave.Trim, mPERIODO1.Ejercicio, mPERIODO1.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR1.Clave.Trim, mPERIODO1.Ejercicio, mPERIODO1.MesAcumula)

            ' If both DVIG and DNOM are zero, no branch matches and mDias stays 0 before the
            ' additions below.
            If mCONCEPTOS1.Item("DVIG").Total <> 0 And mCONCEPTOS1.Item("DNOM").Total = 0 Then
                mDias = mCONCEPTOS1.Item("DVIG").Total
            ElseIf mCONCEPTOS1.Item("DVIG").Total = 0 And mCONCEPTOS1.Item("DNOM").Total <> 0 Then
                mDias = mCONCEPTOS1.Item("DNOM").Total
            ElseIf mCONCEPTOS1.Item("DVIG").Total <> 0 And mCONCEPTOS1.Item("DNOM").Total <> 0 Then
                mDias = mCONCEPTOS1.Item("DNOM").Total
            End If

            mDias = mDias + mCONCEPTOS1.Item("SEPD").Total + mCONCEPTOS1.Item("DPEND").Total

            mImporteTope = CDbl(IIf(mCONCEPTOS1.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

            ' Multiplying by 30 and then dividing by 30 leaves one daily base per day. Example: a
            ' base of 100 and 15 days give a cap of 1500.
            mImporteTope = (mImporteTope / 30) * mDias
            mImporte = 0
            mCONCEPTOS1.Item("45").Total = mImporte
            If mCONCEPTOS1.Item("45").Capturado = True Then
                mImporte = mCONCEPTOS1.Item("45").Cap1
            Else
                If Mid(mTRABAJADOR1.TipoTrabajador.Trim, 1, 1) = "S" Then
                    mSDI = gPARAMS02.ValesDespensaSp
                Else
                    mSDI = gPARAMS02.ValesDespensaCp
                End If
                ' Example: a wage of 400, 15 days and a factor of 0.1 give 600.
                mImporte = mTRABAJADOR1.SueldoDiario * mDias * mSDI
            End If
            mCONCEPTOS1.Item("45").Total = mImporte

            ' The split is skipped when the amount is zero or Cap2 is set, and then EX49, EXEN and
            ' PGR1 are left as they were.
            If mImporte <> 0 And mCONCEPTOS1.Item("45").Cap2 = 0 Then

                If mImporteTope > 0 AndAlso mImporte + mANUALES1.Item("45").AcumuladoMensual > mImporteTope Then mImporte = mImporteTope

                ' Only a fraction above 0.5 rounds up. Example: 123.6 becomes 124, while 123.5 and
                ' 123.4 become 123.
                If mImporte - Decimal.Truncate(mImporte) > 0.5 Then
                    mImporte = Decimal.Truncate(mImporte) + 1
                Else
                    mImporte = Decimal.Truncate(mImporte)
                End If

                ' The exempt part is the whole voucher amount while it plus the monthly
                ' accumulation fits the cap. Otherwise it is the cap itself. Example: 600 with
                ' nothing accumulated and a cap of 1500 is fully exempt, and PGR1 grows by 0.
                Dim mExentoTope As Double = CDbl(IIf((mCONCEPTOS1.Item("45").Total + mANUALES1.Item("45").AcumuladoMensual) <= mImporteTope, mCONCEPTOS1.Item("45").Total, mImporteTope))

                mCONCEPTOS1.Item("EX49").Total = mExentoTope

                mCONCEPTOS1.Item("EXEN").Total += mCONCEPTOS1.Item("EX49").Total

                mCONCEPTOS1.Item("PGR1").Total += (mCONCEPTOS1.Item("45").Total - mCONCEPTOS1.Item("EX49").Total)

                mCONCEPTOS1.Item("49").Exento = mExentoTope
                mCONCEPTOS1.Item("49").Gravado = mCONCEPTOS1.Item("49").Total - mCONCEPTOS1.Item("49").Exento

            End If

        Catch ex As Exception
            ' mTRABAJADOR1 is declared before the Try so the Catch can put the worker key in the
            ' message.
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR1.Clave.Trim & "): " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Computes the voucher complement (concept 45A), which is fully taxed and added to PGR1. The
    ''' day count is DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, so those concepts must be filled
    ''' first. Only a captured entry produces an amount; otherwise 45A stays at the zero set at the
    ''' start.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mPERIODO1 As CLS_PERIODO = mPERIODO
                Dim mTopeMaximo As Double
                Dim mDiasTrabajados As Double
                Dim mDiasMes As Double

                .Item("45A").Total = 0
                mTRABAJADOR1.LoadKardexBasico()
                mDiasMes = CDbl(DateTime.DaysInMonth(Year(mPERIODO1.FechaInicial), Month(mPERIODO1.FechaInicial)))

                mDiasTrabajados = .Item("DVIG").Total +
                                  .Item("DVAC").Total +
                                  .Item("SEPD").Total +
                                  .Item("DPEND").Total

                mDiasTrabajados = mDiasTrabajados - .Item("DAUS").Total

                mDiasTrabajados = mDiasTrabajados + .Item("DIASO").Total

                Dim mDiasTrabajadosAnuales As Double

                mDiasTrabajadosAnuales = mANUALES1.Item("DVIG").AcumuladoMensual +
                                            mANUALES1.Item("DVAC").AcumuladoMensual +
                                             mANUALES1.Item("SEPD").AcumuladoMensual +
                                             mANUALES1.Item("DPEND").AcumuladoMensual

                mDiasTrabajadosAnuales = mDiasTrabajadosAnuales - mANUALES1.Item("DAUS").AcumuladoMensual

                mDiasTrabajadosAnuales = mDiasTrabajadosAnuales + mANUALES1.Item("DIASO").AcumuladoMensual
                ' The cap is 30 days of UMA or minimum wage, rounded to a whole amount. Example: a
                ' base of 100.4 gives 3012.
                mTopeMaximo = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                mTopeMaximo = Math.Round(mTopeMaximo, 0)

                If .Item("45A").Capturado = True Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        ' Cap1 is a monthly amount spread over 30 days and capped. Example: Cap1 =
                        ' 3000 and 15 days give 1500, under a 3000 cap. A Cap2 amount skips the
                        ' cap entirely.
                        .Item("45A").Total = (.Item("45A").Cap1 / 30 * mDiasTrabajados)
                        If .Item("45A").Total > mTopeMaximo Then
                            .Item("45A").Total = mTopeMaximo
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
        Exit Function
    End Function
    ''' <summary>
    ''' The savings-box payout takes a captured Cap1, or else the stored balance of 64. With
    ''' neither, Total is left as it was.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Y")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Interest is set only from a captured Cap1; otherwise Total is left untouched.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS.Item("49Z")
                If .Capturado = True Then
                    .Total = .Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
        Exit Function
    End Function
#End Region
#Region "Conceptos de Deducciones"
    ''' <summary>
    ''' The tax calculation is handed to CalculaISRFiniquitoIncisoC. Being Overridable, a derived
    ''' class can replace this step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
        Exit Function

    End Function
    ''' <summary>
    ''' The voucher deduction mirrors the earning in 45, or takes a captured Cap1. A negative
    ''' voucher total becomes a zero deduction. 45 must therefore be computed before this runs.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado = True Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    If .Item("45").Total < 0 Then
                        .Item("53").Total = 0
                    Else
                        .Item("53").Total = .Item("45").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
        Exit Function
    End Function
#End Region
#Region "Conceptos de Deducciones (Excepciones)"
    ''' <summary>
    ''' Refunds the savings fund as a deduction (concept 54B). A captured entry uses the first
    ''' non-zero of Cap1, Cap2 and Cap3. Otherwise, when a 54 balance exists, it is the 54 and 54A
    ''' balances plus twice this run's 42, minus what 54B already accumulated this year. Example:
    ''' 5000 + 5000 + 2 × 300 − 1000 = 9600.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim mTotalGlobalAnual As Double
            mTotalGlobalAnual = mANUALES.Item("54B").AcumuladoAnual

            With mCONCEPTOS.Item("54B")
                Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + mSALDOS.Item("54A").Saldo + (mCONCEPTOS1.Item("42").Total * 2) - mTotalGlobalAnual
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Computes the union fee (concept 58) after resetting it to 0. A captured Cap1 is used as it
    ''' is. Otherwise it applies only with worked days in DVIG and CategoriaFactor "S". A non-zero
    ''' fixed amount from the parameters wins; otherwise the fee is 3 percent of the daily wage per
    ''' day. Example: a wage of 400 and 15 + 0 − 1 = 14 days give 400 × 0.03 × 14 = 168.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc
        Try
            With mCONCEPTOS

                mTRABAJADOR1 = mTRABAJADOR
                Dim mSalarioMinimo As Double = CDbl(IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                .Item("58").Total = 0
                If .Item("58").Capturado = True Then
                    .Item("58").Total = .Item("58").Cap1
                Else
                    If .Item("DVIG").Total <> 0 Then
                        If mTRABAJADOR1.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        ElseIf mTRABAJADOR1.CategoriaFactor.Trim = "S" Then
                            Dim mDias As Double
                            mDias = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                            .Item("58").Total = mTRABAJADOR1.SueldoDiario * 0.03 * mDias
                        End If
                    End If
                End If

            End With

        Catch ex As Exception

            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)

        End Try

        Exit Function

    End Function
    ''' <summary>
    ''' This applies only to company keys "009" and "012", category "S", and at least one payroll
    ''' day. It tops the monthly charge up to 69. Example: 40 already charged this month gives 29.
    ''' At 69 or more, Total is left untouched.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If (mTRABAJADOR1.ClaveCompania.Trim = "009" Or mTRABAJADOR1.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR1.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado = True Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        If mANUALES1.Item("58A").AcumuladoMensual < 69 Then
                            .Item("58A").Total = 69 - mANUALES1.Item("58A").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' This has the same conditions as 58A, but it tops the monthly charge up to 5. Example: 3
    ''' already charged gives 2.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
                If (mTRABAJADOR1.ClaveCompania.Trim = "009" Or mTRABAJADOR1.ClaveCompania.Trim = "012") AndAlso (mTRABAJADOR1.CategoriaFactor.Trim = "S" And .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado = True Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        If mANUALES1.Item("58B").AcumuladoMensual < 5 Then
                            .Item("58B").Total = 5 - mANUALES1.Item("58B").AcumuladoMensual
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' The charge exists only when credit deduction 56 is non-zero. It tops the bimonthly charge up
    ''' to the policy amount in the parameters. Example: a policy of 15 with 10 already charged
    ''' gives 5. In ProcesarCalculoFiniquito it is also called only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mANUALES1 As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56").Total <> 0 Then
                    If .Item("66").Capturado = True Then
                        .Item("66").Total = .Item("66").Cap1

                    Else
                        If mANUALES1.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES1.Item("66").AcumuladoBimestral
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
        Exit Function
    End Function
#End Region
#Region "Conceptos de Consulta"

    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mTablaAUSENTISMOS As Data.DataTable
            Dim mFechaInicial As DateTime
            Dim mFechaFinal As DateTime
            Dim mCadenaSQLAusentismos As String
            Dim mDiasIncapacidades As Int32 = 0

            If mCONCEPTOS1.Item("DINCAP").Capturado = True Then
                mCONCEPTOS1.Item("DINCAP").Total = mCONCEPTOS1.Item("DINCAP").Cap1
            Else
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    mFechaInicial = mPERIODO1.FechaCorteInicial
                    mFechaFinal = mPERIODO1.FechaCorteFinal
                Else
                    mFechaInicial = mPERIODO1.FechaInicial
                    mFechaFinal = mPERIODO1.FechaFinal
                End If

                ' A last movement inside the window moves the start to that date, so earlier days
                ' are not counted.
                If mTRABAJADOR1.FechaUltimoMov >= mFechaInicial And mTRABAJADOR1.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = mTRABAJADOR1.FechaUltimoMov
                End If

                mTablaAUSENTISMOS = mTRABAJADOR1.GetAusentismos()
                If mTablaAUSENTISMOS IsNot Nothing Then
                    mCadenaSQLAusentismos = "(fecha_ausentismo>=#" + Format(mFechaInicial, "MM/dd/yyyy") + "#)" _
                                               + " AND (fecha_ausentismo<=#" + Format(mFechaFinal, "MM/dd/yyyy") + "#) AND " _
                                               + "(tipo_ausentismo IN ('I'))"

                    mDiasIncapacidades = mTablaAUSENTISMOS.Select(mCadenaSQLAusentismos).Length

                End If

                mCONCEPTOS1.Item("DINCAP").Total = mDiasIncapacidades

            End If

        Catch ex As Exception

            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)

        End Try

        Exit Function

    End Function
    ''' <summary>
    ''' Counts unexcused absences (DIASF) from the shared absences table when PagoVigencia is "NO".
    ''' A captured Cap1 replaces the count. With any other setting and no capture, DIASF is left as
    ''' it was.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mDiasFaltas As Int32 = 0

            Dim mCadenaSQL As String
            Dim mFechaInicial As DateTime
            Dim mFechaFinal As DateTime

            If mCONCEPTOS1.Item("DIASF").Capturado = True Then
                mCONCEPTOS1.Item("DIASF").Total = mCONCEPTOS1.Item("DIASF").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' DEFINIMOS LAS FECHAS A UTILIZAR <- PARA CHECAR LAS FALTAS INJUSTIFICADAS
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = mPERIODO1.FechaCorteInicial
                        mFechaFinal = mPERIODO1.FechaCorteFinal
                    Else
                        mFechaInicial = mPERIODO1.FechaInicial
                        mFechaFinal = mPERIODO1.FechaFinal
                    End If

                    ' SI TIENE FECHA DE ULTIMO MOVIMIENTO ENTONCES ES EN LA
                    ' FECHA ULTIMO MOV. DONDE DEJAN O COMIENZAN A LABORAR
                    If mTRABAJADOR1.FechaUltimoMov >= mFechaInicial And mTRABAJADOR1.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = mTRABAJADOR1.FechaUltimoMov
                    End If


                    ' CONSTRUIMOS EL FILTRO PARA DETERMINAR LAS FALTAS DEL TRABAJADOR
                    mCadenaSQL = "(cve146='" + Replace(mTRABAJADOR1.Clave.Trim, "'", "''") + "')"

                    ' TRATAMOS DE EMULAR LA TABLA DE AUSENTISMOS DE LA BASE MDB ORIGINAL
                    ' PARA BUSCAR CUANTAS FALTAS TUVO EN EL PERIODO
                    mDiasFaltas = MOD_TABLAS.gdtFALTAS.Select(mCadenaSQL).Length
                    ' SI EN LA SEMANAL HA TENIDO MÁS DE 6 FALTAS ENTONCES DEFINI COMO MÁXIMO 6
                    If mTRABAJADOR1.ClaveTipoNomina.Trim = "1" And mDiasFaltas > 6 Then
                        mDiasFaltas = 6
                    End If
                    mCONCEPTOS1.Item("DIASF").Cap1 = mDiasFaltas
                    mCONCEPTOS1.Item("DIASF").Total = mDiasFaltas
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Sets worked days (DVIG) to the worker's DiasTrabajados minus vacation days. DVAC must
    ''' therefore be filled first. A Cap1 or the capture flag replaces the count. The result is
    ''' floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRABAJADOR1 As CLS_TRABAJADORc = Nothing
        Try
            mTRABAJADOR1 = mTRABAJADOR
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCONCEPTOS1.Item("DVIG").Cap1 <> 0 Or mCONCEPTOS1.Item("DVIG").Capturado = True Then
                mCONCEPTOS1.Item("DVIG").Total = mCONCEPTOS1.Item("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza = True Then
                    ' With PagoConfianza on, for workers whose type is not "SA" in a month-end
                    ' period, the count is held to 15 when the period has at least 15 days and the
                    ' worker more than 15. Example: DVAC = 3 gives 15 − 3 = 12.
                    If mTRABAJADOR1.TipoTrabajador.Trim <> "SA" And mPERIODO1.IsMesFin = True Then
                        If mPERIODO1.Dias >= 15 And mTRABAJADOR1.DiasTrabajados > 15 Then
                            mCONCEPTOS1.Item("DVIG").Total = 15 - mCONCEPTOS1.Item("DVAC").Total
                        Else
                            mCONCEPTOS1.Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados - mCONCEPTOS1.Item("DVAC").Total
                        End If
                    Else
                        mCONCEPTOS1.Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados - mCONCEPTOS1.Item("DVAC").Total
                    End If
                Else
                    mCONCEPTOS1.Item("DVIG").Total = mTRABAJADOR1.DiasTrabajados - mCONCEPTOS1.Item("DVAC").Total
                End If
            End If

            If mCONCEPTOS1.Item("DVIG").Total < 0 Then
                mCONCEPTOS1.Item("DVIG").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" + mTRABAJADOR1.Clave.Trim + "): " & ex.Message)

        End Try

        Exit Function

    End Function
    ''' <summary>
    ''' Counts absence rows of types F, I, O, P, R, S and PE within the period cut-off dates into
    ''' DAUS and subtracts them from DVIG. DVIG must be set before this runs. DAUS is reset here but
    ''' DVIG is not, so each call subtracts again from its current value.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO1 As CLS_PERIODO
        Dim mTablaAUSENTISMOS As Data.DataTable
        Dim mCadenaSQLAusentismos As String
        Dim mDiasAusentismos As Int32

        Try
            mCONCEPTOS1 = mCONCEPTOS
            mPERIODO1 = mPERIODO

            Dim mmes, mejercicio As Int32
            Dim mFechaAusentismosInicial As DateTime
            Dim mFechaAusentismosFinal As DateTime

            ' This is the month before the cut-off end. January wraps to 12 of the previous year.
            mmes = CType(mPERIODO1.FechaCorteFinal.Month.ToString, Integer) - 1
            mejercicio = CType(mPERIODO1.FechaCorteFinal.Year.ToString, Integer)

            If mmes <= 0 Then
                mmes = 12
                mejercicio = mejercicio - 1
            End If

            mFechaAusentismosInicial = CDate("23" + "/" + CStr(mmes) + "/" + CStr(mejercicio))
            mFechaAusentismosFinal = CDate("22" + "/" + mPERIODO1.FechaCorteFinal.Month.ToString + "/" + mPERIODO1.FechaCorteFinal.Year.ToString)

            mTablaAUSENTISMOS = mTRABAJADOR1.GetAusentismos()
            If mTablaAUSENTISMOS IsNot Nothing Then
                mCadenaSQLAusentismos = "(fecha_ausentismo>=#" + Format(mPERIODO1.FechaCorteInicial, "MM/dd/yyyy") + "#)" _
                                        + " AND (fecha_ausentismo<=#" + Format(mPERIODO1.FechaCorteFinal, "MM/dd/yyyy") + "#) AND " _
                                        + "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"

                mDiasAusentismos = mTablaAUSENTISMOS.Select(mCadenaSQLAusentismos).Length
            End If

            mCONCEPTOS1.Item("DAUS").Total = 0
            mCONCEPTOS1.Item("DAUS").Total = mDiasAusentismos

            ' Absences come out of worked days, and the result is floored at 0. Example: DVIG 15
            ' with 2 absences gives 13.
            mCONCEPTOS1.Item("DVIG").Total -= mCONCEPTOS1.Item("DAUS").Total

            If mCONCEPTOS1.Item("DVIG").Total < 0 Then
                mCONCEPTOS1.Item("DVIG").Total = 0
            End If

        Catch ex As Exception

            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
        Exit Function
    End Function
    ''' <summary>
    ''' Rounds the net pay to a whole amount and puts the difference in REDO. Adding REDO to DEDU
    ''' makes PERC − DEDU equal the rounded net. Example: PERC 10000.40 and DEDU 2000 give 8000.40,
    ''' so TOTA becomes 8000, REDO 0.40 and DEDU 2000.40. With 8000.60, TOTA becomes 8001 and REDO
    ''' −0.40.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mvalor As Double
            Dim mresultado As Double

            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                ' Math.Round with no mode rounds halves to even, so 8000.5 becomes 8000 and 8001.5
                ' becomes 8002.
                mvalor = Math.Round(.Item("TOTA").Total, 0)

                mresultado = .Item("TOTA").Total - mvalor
                mresultado = Math.Round(mresultado, 2)
                .Item("REDO").Total = mresultado

                .Item("TOTA").Total = mvalor
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception

            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)

        End Try

        Exit Function

    End Function
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The exempt split for the indemnity concepts is handed to EXENTOS_INDEMNIZACION_G_.
            ' It runs after concepts 32 to 33 in ProcesarCalculoFiniquito.
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
        Exit Function
    End Function
#End Region
    ''' <summary>
    ''' This runs the whole settlement in a fixed order. Day counts come first, then earnings,
    ''' then totals and tax, then deductions, then provisions and the final totals. Most steps
    ''' catch their own errors, so a failing step shows a message and the remaining steps still
    ''' run; an error that reaches this sub is shown and passed on to the caller.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As CLS_FINIQUITO, LiqPrestamos As Boolean)
        Try
            ' Day counts come first because the wage and premium steps below read DIASF, DAUS,
            ' DVAC, DVIG and DNOM.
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
            ' Vacation days are counted before worked days, because the worked-day count subtracts
            ' DVAC.
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The seventh-day count runs only for a period whose category is SEMANAL.
            If mPERIODO.Categoria.Trim = "SEMANAL" Then c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)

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
            p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A runs before the vacation premium on 1391, because it may fill concept 21's
            ' captured days.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            ' The indemnity concepts are computed before c_EXENTOS_INDEMNIZACION_ splits their
            ' exempt parts.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' Concept 42 must exist before 44, 44A and the savings-fund deduction, because they
            ' all add its Total.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earning totals, exempt totals and the taxed total are built before the tax step
            ' reads them.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The finiquito's AplicaPagoSubs flag is passed through to the tax calculation.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The housing credit runs only with positive worked days, and the housing insurance on
            ' 1427 also depends on its concept 56.
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS.Item("DVIG").Total > 0 Then d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Earnings are totalled again after deductions and provisions, so the final deduction
            ' and pay steps see the latest figures.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception

            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw with no argument passes the same exception on with its stack trace, after the
            ' message has been shown.
            Throw

        End Try

    End Sub

End Class
