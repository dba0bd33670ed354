' Works out one worker's termination settlement. Every step reads and writes entries of one shared
' concept collection, keyed by concept code. Each entry holds captured inputs (Capturado and Cap1
' to Cap3) and computed values (Total, Exento and Gravado). ProcesarCalculoFiniquito runs the
' steps in a fixed order: day counters, then perceptions and their exempt and taxable split, then
' the taxable totals, tax, deductions and final totals. Later steps read totals that earlier ones
' wrote. Most steps let a nonzero captured value win over the computed one, and several add their
' taxable share into the PGR1 entry, which the tax step uses as its base. Exemption limits come
' from gPARAMS02 (daily UMA or minimum wage). Absences, incapacities and vacation balances come
' from global DataTables.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.TARJETAS
Imports MINETRA.SNC.DATA.FRAMEWORK.ENTITIES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VELNENEX_CV_fin
    Inherits CLS_VELNENEX_CV

    ''' <summary>
    ''' Computes overtime premiums: "10" pays double hourly, "11" triple hourly, and "17" and "18"
    ''' double the full daily wage. One five-day limit covers the exemptions of 10, 17 and 18, so
    ''' each later entry gets only what EX10 (and EX17) left unused. Workers earning no more than
    ''' the minimum wage get the whole amount exempt. mCONCEPTOSHrs is not read here.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR2 As CLS_TRABAJADOR = mTRABAJADOR
                ' valores defautl
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' The factor is 1 when Cap1 of "10" is below 9 and 2 from 9 up. Cap1 8 gives 1 and
                ' Cap1 9 gives 2. The same factor also doubles the limits used for 17 and 18.
                Dim factor As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim Limite As Double
                If .Item("10").Capturado Then
                    ' horas dobles
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 is taken as hours: the daily wage over 8 is the hourly rate,
                        ' doubled. SueldoDiario 400 and Cap1 5 give 50 × 2 × 5 = 500. When Cap1
                        ' and Cap2 are both nonzero, neither branch runs and Total stays at the 0
                        ' set above.
                        .Item("10").Total = (mTRABAJADOR2.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        ' Cap2 on its own is taken as a ready-made amount, with no rate applied.
                        .Item("10").Total = .Item("10").Cap2
                    End If

                    ' Exento_UMA picks the daily UMA or the minimum wage for this concept. The
                    ' limit is five of those times the factor, so UMA_Diario 100 with factor 1
                    ' gives 500.
                    Limite = CDbl(IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * factor

                    ' At or below the minimum wage the whole premium is exempt, Gravado is 0, and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' Otherwise half the premium is exempt up to the limit, and the rest goes
                        ' to PGR1. Total 500 with Limite 500: 250 ≤ 500, so 250 is exempt and PGR1
                        ' grows by 250. Total 1400: 700 > 500, so 500 is exempt and PGR1 grows by
                        ' 900.
                        If .Item("10").Total / 2 <= Limite Then
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = Limite
                            .Item("PGR1").Total += (.Item("10").Total - Limite)
                            .Item("10").Exento = Limite
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' Triple hours use the same hourly rate times 3, for example 400 / 8 × 3 × 2 hours
                ' = 300. None of it is exempt, and all of it is added to PGR1.
                If .Item("11").Capturado Then
                    'horas triples
                    .Item("11").Total = (mTRABAJADOR2.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                If .Item("17").Capturado Then
                    'Horas DOMINGO 50
                    'horas Dobles
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Here Cap1 multiplies the full daily wage rather than an hourly rate.
                        ' SueldoDiario 400 with Cap1 1 gives 800.
                        .Item("17").Total = mTRABAJADOR2.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If

                    Limite = CDbl(IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * factor

                    If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' EX10 already counts against this limit. With Limite 500, EX10 250 and a
                        ' 17 total of 800: 400 + 250 = 650 > 500. So EX17 becomes 250, and PGR1
                        ' grows by 800 − 250 = 550.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= Limite Then
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = Limite - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = Limite - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                If .Item("18").Capturado Then
                    'Horas DOMINGO 100
                    'horas Dobles
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR2.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If

                    Limite = CDbl(IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * factor

                    If mTRABAJADOR2.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        'Exento
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= Limite Then
                            ' This half-exempt branch is taken only when half of 18 fits in what
                            ' EX10 and EX17 left under the same limit.
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Subtracting both earlier exemptions keeps EX10 + EX17 + EX18 at
                            ' Limite. When the first two already exceed it, this difference is
                            ' negative.
                            .Item("EX18").Total = Limite - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = Limite - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' Only EX18 is floored at zero here. The "18" Exento and Gravado set just
                        ' above keep the value from before this floor.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            ' The error is shown and not raised again, so entries written before the failure keep
            ' their new values and the caller carries on.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes vacation pay for the current service year. A captured entry takes Cap1 as an amount
    ''' or Cap2 as days at SueldoDiario. Otherwise the pay is the prestación days prorated over the
    ''' days since the last anniversary. On both paths the full amount is taxable and is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try

                If .Item("20A").Capturado Then
                    'Las capturadas de mayor jerarquia

                    If .Item("20A").Cap1 <> 0 Then
                        ' Cap1 wins over Cap2 when both are nonzero. Both zero gives a Total of 0,
                        ' which still runs through the PGR1 addition below.
                        .Item("20A").Total = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2 * mTRABA.SueldoDiario
                    Else
                        .Item("20A").Total = 0
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    ' The anniversary is first computed against today's date and then moved to
                    ' the last one on or before the termination date.
                    Dim mFechaAniversario As Date = fnUltimoAniversario(mFINIQUITO.FechaIngreso)

                    'Valido si la fecha de baja es menor a la fecha del ultimo aniversario
                    If mTRABA.FechaBaja < mFechaAniversario Then
                        ' This step back compares the worker's FechaBaja, while the loop below
                        ' uses the settlement's FechaBaja. The loop only moves forward, so a year
                        ' removed here can be added back when the settlement date allows it.
                        mFechaAniversario = DateAdd(DateInterval.Year, -1, mFechaAniversario)
                    End If
                    ' Each pass adds one year while the next anniversary still falls on or before
                    ' the settlement's termination date. A termination two and a half years after
                    ' the returned anniversary takes two passes.
                    Do While DateAdd(DateInterval.Year, 1, mFechaAniversario) <= mFINIQUITO.FechaBaja
                        mFechaAniversario = DateAdd(DateInterval.Year, 1, mFechaAniversario)
                    Loop

                    ' The count includes both ends, so a termination falling on the anniversary
                    ' itself gives 1 day, not 0.
                    Dim dias As Integer = DateDiff(DateInterval.Day, mFechaAniversario, mFINIQUITO.FechaBaja) + 1

                    ' PrestacionVacaciones 12 with 73 elapsed days gives 12 / 365 × 73 = 2.4 days.
                    ' At SueldoDiario 500 that is 1200.
                    Dim diasVacaciones As Double = (mTRABA.PrestacionVacaciones / 365) * dias
                    Dim mMontoVacaciones As Double = diasVacaciones * mTRABA.SueldoDiario

                    Dim mMontoPrimaVacacional As Double = .Item("20A").Total * (mTRABA.PrestacionPrimaVacacional / 100)

                    ' The fractional days are stored in Cap1, overwriting any captured value, so
                    ' the entry shows the days behind Total.
                    .Item("20A").Cap1 = diasVacaciones
                    .Item("20A").Total = mMontoVacaciones
                    .Item("PGR1").Total += mMontoVacaciones
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                End If

            Catch ex As Exception
                MessageBox.Show("CLS_VELNENEX_CV_fin.p_20A_VACACIONES_prop_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Acts only when "20B" is captured: Cap1 days are paid at SueldoDiario and added to PGR1 as
    ''' fully taxable. When "20B" is not captured, this leaves the Total set by
    ''' p_20B_LiqSaldoVacaciones alone and adds nothing to PGR1. The sequence calls it right after
    ''' that method.
    ''' </summary>
    Public Function p_20B_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
        With mCONCEPTOS
            Try


                If .Item("20B").Capturado Then
                    'Las capturadas de mayor jerarquia
                    If .Item("20B").Cap1 <> 0 Then
                        .Item("20B").Total = .Item("20B").Cap1 * mTRABA.SueldoDiario
                    Else
                        .Item("20B").Total = 0
                    End If

                    .Item("PGR1").Total += .Item("20B").Total
                    .Item("20B").Exento = 0
                    .Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento
                End If

            Catch ex As Exception
                MessageBox.Show("p_20B_VACACIONES_  : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays the outstanding vacation balance as days × SueldoDiario, fully taxable. The balance is
    ''' Cap1 when captured. Otherwise it is the SALDO of the worker's row in gdtVACACIONESSALDOS,
    ''' but only when the settlement's PagaVac is exactly "SI". With no row or any other PagaVac the
    ''' balance stays 0, and so does Total. This method does not add to PGR1.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRABA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mFIN As CLS_FINIQUITO = mFINIQUITO
                Dim vacSaldos() As DataRow
                Dim mSaldoVac As Double = 0
                Dim mVacPrestaciones As Integer = 0
                Dim mVacDuracion As Integer = 0
                If .Item("20B").Capturado Then
                    ' The Integer locals round any fractional benefit or duration read, and Cap2
                    ' and Cap3 go back to 0 below.
                    mSaldoVac = .Item("20B").Cap1
                Else
                    If mFIN.PagaVac = "SI" Then
                        ' The worker key is placed inside quotes in the filter, and only the first
                        ' matching row is read when there are several.
                        vacSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & mFIN.ClaveTrabajador & "'")
                        If vacSaldos.Length > 0 Then
                            mSaldoVac = vacSaldos(0).Item("SALDO")
                            mVacPrestaciones = vacSaldos(0).Item("PRESTACION")
                            mVacDuracion = vacSaldos(0).Item("DURACION")
                            .Item("20B").Cap1 = mSaldoVac
                            .Item("20B").Cap2 = mVacPrestaciones
                            .Item("20B").Cap3 = mVacDuracion
                        End If
                    End If
                End If

                ' These writes run on every path, so they are the values the entry finally holds.
                .Item("20B").Cap1 = mSaldoVac
                .Item("20B").Cap2 = mVacPrestaciones
                .Item("20B").Cap3 = mVacDuracion
                ' A balance of 6 days at SueldoDiario 450 gives Total 2700, all of it Gravado.
                .Item("20B").Total = mSaldoVac * mTRABA.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus. A captured entry uses Cap1 (or else Cap2) as the amount.
    ''' Otherwise it is PrestacionAguinaldo prorated over the days worked in the termination year.
    ''' The exemption is 30 daily UMA or minimum wages, less the EX30 already exempt this year in
    ''' mANUALES, and EX30 receives it. This step does not add to PGR1.
    ''' </summary>
    Public Overloads Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                Dim mTRABA As CLS_TRABAJADOR = mTRABAJADOR

                If .Item("30").Capturado Then
                    'Las capturadas de mayor jerarquia
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    ' Day and month are both 01, so this parses the same whatever the date order.
                    ' The year comes from the termination date.
                    Dim fecha_calendario As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year().ToString)
                    ' A worker hired during the termination year is counted from the hire date
                    ' instead of 1 January.
                    Dim fecha_con_base As Date = mFINIQUITO.FechaIngreso

                    If fecha_con_base >= fecha_calendario Then
                        fecha_calendario = fecha_con_base
                    End If

                    Dim dias As Integer = 0

                    Dim numAuses As Integer = 0
                    Dim faltas_Aus As DataTable
                    Dim condicion As String
                    Dim NumDiasInc_DB As Integer = 0

                    ' Absences of type F, P, X or S within the counting range reduce the paid
                    ' days. When GetAusentismos returns Nothing, none are subtracted.
                    faltas_Aus = mTRABA.GetAusentismos

                    If Not faltas_Aus Is Nothing Then
                        condicion = "(fecha_ausentismo>=#" & Format(fecha_calendario, "MM/dd/yyyy") & "#)" &
                                    " AND (fecha_ausentismo<=#" & Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" &
                                    " AND (tipo_ausentismo IN ('F','P','X','S'))"
                        numAuses = faltas_Aus.Select(condicion).Length
                    End If

                    If Not gdtINCAPACIDADES Is Nothing Then

                        condicion = "(CLAVE_TRABAJADOR = '" & mTRABA.Clave & "')" &
                                    " and (fecha>='" & Format(fecha_calendario, "dd/MM/yyyy") & "'" &
                                    " and fecha<='" & Format(mFINIQUITO.FechaBaja, "dd/MM/yyyy") & "')"

                        ' Each incapacity row of this worker in the range counts as one day off.
                        NumDiasInc_DB = gdtINCAPACIDADES.Select(condicion).Length

                    End If

                    ' Example: counting from 1 January to the 181st day of the year gives 181
                    ' days. With 3 absences and 2 incapacity rows, 176 days remain.
                    dias = (DateDiff(DateInterval.Day, fecha_calendario, mFINIQUITO.FechaBaja) + 1) - (numAuses + NumDiasInc_DB)

                    ' PrestacionAguinaldo 15 over 176 days gives 15 / 365 × 176 ≈ 7.23 days. At
                    ' SueldoDiario 400 that is about 2893.15. Cap1 keeps the days and Total keeps
                    ' the amount.
                    Dim factor As Double = mTRABA.PrestacionAguinaldo / 365
                    Dim cantidad As Integer = dias
                    Dim nominal As Double = factor * cantidad * mTRABA.SueldoDiario

                    .Item("30").Cap1 = factor * cantidad
                    .Item("30").Total = nominal

                End If


                ' With UMA_Diario 100 the limit is 3000. If 1000 was already exempt this year,
                ' 2000 remains. Anything at or below zero is treated as 0.
                Dim LimiteExento As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                LimiteExento -= mANUALES.Item("EX30").AcumuladoAnual
                LimiteExento = IIf(LimiteExento <= 0, 0, LimiteExento)

                ' When Total exactly equals a positive limit, the whole amount is exempt.
                If .Item("30").Total > LimiteExento And LimiteExento > 0 Then
                    .Item("EX30").Total = LimiteExento
                    .Item("30").Exento = LimiteExento
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= LimiteExento And LimiteExento > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf LimiteExento = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the retirement gratuity. Captured: Cap1 is days at SueldoDiario, else Cap2 is an
    ''' amount, else 0. Otherwise it comes from the settlement, in order: amount, months at 30 days
    ''' each, then days. Cap1 holds the equivalent days. With nothing set anywhere, "32" is left
    ''' untouched. The exempt and taxable split is not made here. The sequence runs
    ''' c_EXENTOS_INDEMNIZACION_ afterwards.
    ''' </summary>
    Public Function p_32_GRATIFICACION_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            If mCONCEPTOS.Item("32").Capturado Then
                'Las capturadas de mayor jerarquia
                If mCONCEPTOS.Item("32").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("32").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32").Total = mCONCEPTOS.Item("32").Cap2
                Else
                    mCONCEPTOS.Item("32").Total = 0
                End If
                '---------------------------------------------------------------------------------------------------------------------
                '---------------------------------------------------------------------------------------------------------------------
            Else
                If mFINIQUITO.IndemnizacionMonto <> 0 Then
                    ' An amount of 12000 at SueldoDiario 400 stores 30 days in Cap1.
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndemnizacionMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Months are converted at 30 days each: 3 months is 90 days, or 36000 at
                    ' SueldoDiario 400.
                    mCONCEPTOS.Item("32").Cap1 = (mFINIQUITO.IndemnizacionMeses * 30)
                    mCONCEPTOS.Item("32").Total = ((mFINIQUITO.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario)
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTOS.Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTOS.Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32_GRATIFICACION_RETIRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same precedence as p_32_GRATIFICACION_RETIRO_, applied to "32A" and the settlement's
    ''' Antiguedad amount, months and days. With none set, "32A" is left as it was.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            If mCONCEPTOS.Item("32A").Capturado Then
                'Las capturadas de mayor jerarquia
                If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                Else
                    mCONCEPTOS.Item("32A").Total = 0
                End If
                '---------------------------------------------------------------------------------------------------------------------
                '---------------------------------------------------------------------------------------------------------------------
            Else
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadMeses * 30)
                    ' 2 months becomes 60 days, so 60 × SueldoDiario 400 = 24000.
                    mCONCEPTOS.Item("32A").Total = ((mFINIQUITO.AntiguedadMeses * 30) * mTRABAJADOR.SueldoDiario)
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTOS.Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTOS.Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the seniority premium on a daily wage capped at twice the factor. Captured: Cap1
    ''' days at that capped wage, or Cap2 as an amount. Otherwise: capped wage × PrimaAntiguedad ×
    ''' Antiguedad.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            ' Unlike the other steps here, the choice of UMA or minimum wage comes from the
            ' AplicaUma text equal to "SI", not from Exento_UMA.
            Dim factor As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            If mCONCEPTOS.Item("33").Capturado Then
                'Las capturadas de mayor jerarquia
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' With a minimum wage of 200 the cap is 400. SueldoDiario 500 is paid at 400,
                    ' so Cap1 12 gives 4800. SueldoDiario 350 is paid at 350.
                    If mTRABAJADOR.SueldoDiario > (factor * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (factor * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If


                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                If mTRABAJADOR.SueldoDiario > (factor * 2) Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    ' Cap1 keeps PrimaAntiguedad, not a day total. With a cap of 400,
                    ' PrimaAntiguedad 12 and Antiguedad 5, Total is 400 × 12 × 5 = 24000.
                    mCONCEPTOS.Item("33").Total = ((factor * 2) * mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes meal vouchers from the paid days (DVIG + DVAC + DPEND) and caps the exempt share.
    ''' Workers whose type starts with "S" are paid a rate per day. Everyone else gets a percentage
    ''' of the "01" and "20" totals, so those steps must run earlier. The exempt part goes to EX49,
    ''' not to an EX45 entry.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_fin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mAnuales As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABA As CLS_TRABAJADORc
        Try
            mTRABA = mTRABAJADOR

            With mCONCEPTOS
                '-------------------------------------------------------------------------------
                'Percepciones del Trabajador:
                '-------------------------------------------------------------------------------
                'DVAC de lo pagado en el periodo
                'DVIG del periodo
                'DPEND del periodo
                'DVAC + DVIG + DPEND / L/M/M/J/V = 8 Horas de lunes a viernes.
                '-------------------------------------------------------------------------------
                Dim Dias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total

                'Calculo del monto a sumar pq con el tiempo se fue normalizando su calculo
                Dim factor As Double = IIf(.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' This 30-day limit, rounded to whole units, stays in force only for a captured
                ' entry. Both computed branches replace it.
                Dim LimiteExento As Double = (factor * 30) 'MIN(LIMITE EXENTO*DIAS AL MES)

                LimiteExento = Math.Round(LimiteExento, 0)

                Dim sueldo As Double

                'El concepto se califica como exento por lo que se captura en el siguiente orden:
                '1er opcion: variable Cap1
                '2da opcion: 10% del gravado calculado para la Nómina

                If .Item("45").Capturado Then
                    sueldo = .Item("45").Cap1
                Else

                    'PROMEDIO:: (TOTAL QUINCENAL * 10%) MAXIMO DE 11 DIAS

                    Dim pctVales As Double

                    ' Only the first character of the trimmed TipoTrabajador decides the branch.
                    ' Any type that does not start with "S" takes the second branch.
                    If Mid(mTRABA.TipoTrabajador.Trim, 1, 1) = "S" Then    'Sindicalizado
                        pctVales = gPARAMS02.ValesDespensaSc
                        sueldo = pctVales * Dias
                        ' With a daily factor of 100, the limit becomes 1520 after rounding.
                        LimiteExento = factor * 15.2
                        'Cambio para la solicitud de Reg:13-06-2023-3
                        LimiteExento = Math.Round(LimiteExento, 0)
                    Else  'Confianza
                        pctVales = gPARAMS02.ValesDespensaCp
                        sueldo = (.Item("01").Total + .Item("20").Total) * pctVales
                        ' Here the limit depends on the paid days rather than on UMA or the
                        ' minimum wage, and it is not rounded. 15 days gives 165.
                        LimiteExento = 11 * Dias
                    End If

                    ' Only computed amounts are capped. A captured Cap1 may exceed the limit, and
                    ' the excess ends up taxable below.
                    sueldo = IIf(sueldo <= LimiteExento, sueldo, LimiteExento)

                End If

                'Cambio para redondear al alza
                If (sueldo - Decimal.Truncate(CDec(sueldo))) > 0.5 Then
                    ' Rounds half down: the fractional part must be above 0.5, so 170.5 becomes
                    ' 170 and 170.51 becomes 171. For negative amounts the difference is never
                    ' above 0.5, so they truncate toward zero.
                    sueldo = Decimal.Truncate(CDec(sueldo)) + 1
                Else
                    sueldo = Decimal.Truncate(CDec(sueldo))
                End If

                .Item("45").Total = sueldo

                ' A captured 3100 against a 3000 limit makes 3000 exempt and 100 taxable. Rounding
                ' up a capped computed amount can also leave a fraction below 1 as taxable.
                Dim cantidad As Double = IIf(sueldo <= LimiteExento, .Item("45").Total, LimiteExento)

                .Item("EX49").Total = cantidad
                .Item("45").Exento = cantidad
                .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_fin_ (" & mTRABA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the exchange-rate difference from Cap1 when captured. Whether captured or not, the
    ''' current Total is added to PGR1 and marked fully taxable on every call.
    ''' </summary>
    Public Function p_70_Diferencia_TipoCambio_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
                .Item("PGR1").Total += .Item("70").Total
                .Item("70").Exento = 0
                .Item("70").Gravado = .Item("70").Total - .Item("70").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_70_Diferencia_TipoCambio_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Passes the settlement's subsidy flag to CalculaISRFiniquitoIncisoC. This wrapper is what
    ''' ProcesarCalculoFiniquito calls for the income tax.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                              ByVal mPERIODO As CLS_PERIODO,
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                              ByVal AplicaPagoSubs As Boolean)

        Try

            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the period's income tax. A captured nonzero Cap1 on "51", or failing that on "51A",
    ''' is used as is. Otherwise the taxable income is projected to a monthly base, taxed with table
    ''' 113 and offset by the table 115 subsidy, both prorated to paid days. The first period of a
    ''' month stands alone. Later periods add the month-to-date accumulations from mANUALES and
    ''' subtract what was already charged.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABA As CLS_TRABAJADORc
        Try
            mTRABA = mTRABAJADOR
            With mCONCEPTOS

                If .Item("51").Capturado Then
                    'Las capturadas de mayor jerarquia
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    End If
                Else
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        End If
                    Else
                        Dim LimiteInferior As Double
                        Dim CuotaFija As Double
                        Dim Excedente As Double
                        Dim Impuesto As Double
                        Dim Subsidio As Double
                        Dim ISR As Double
                        Dim BaseMensual As Double
                        ' Dias counts this period's paid days, and DiasAcum the days of earlier
                        ' periods in the same month.
                        Dim Dias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                        Dim DiasAcum As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual

                        ' A captured PGR1 replaces the taxable income. The base below is then
                        ' computed from it like any other taxable income.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                        End If

                        If mPERIODO.IsMesInicio Then
                            If Dias > 0 Then
                                ' PGR1 6000 over 15 days gives 400 × 30.4166 ≈ 12166.64 as the
                                ' monthly base.
                                BaseMensual = .Item("PGR1").Total / Dias * 30.4166
                            Else
                                ' With no paid days, the period income is used as the monthly base
                                ' without scaling.
                                BaseMensual = .Item("PGR1").Total
                            End If
                        ElseIf Dias + DiasAcum > 0 Then
                            ' Earlier income and days of the month are pooled. 6000 now plus 6000
                            ' accumulated, over 15 + 15 days, again gives 400 × 30.4166.
                            BaseMensual = (.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual) / (Dias + DiasAcum) * 30.4166
                        Else
                            BaseMensual = .Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual
                        End If

                        Dim tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseMensual)
                        Dim tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseMensual)

                        LimiteInferior = tabla113.LimiteInferior
                        CuotaFija = tabla113.CuotaFija
                        Excedente = tabla113.Excedente / 100
                        ' The table's Excedente is a percentage, hence the division by 100. The
                        ' tax is the fixed quota plus the rate on the amount above the bracket
                        ' floor.
                        Impuesto = (BaseMensual - LimiteInferior) * Excedente + CuotaFija

                        If mPERIODO.IsMesInicio Then
                            If Dias > 0 Then
                                ' The monthly tax is brought back to the paid days. A base taxed
                                ' at 1216.66 over 15 days becomes 1216.66 / 30.4166 × 15 ≈ 600.
                                Impuesto = Impuesto / 30.4166 * Dias
                            End If
                            .Item("IMP1").Total = Impuesto
                        Else
                            If Dias + DiasAcum > 0 Then
                                Impuesto = Impuesto / 30.4166 * (Dias + DiasAcum)
                            End If
                            ' After the first period, IMP1 holds only the increase over the tax
                            ' already accumulated this month, so it can be negative.
                            .Item("IMP1").Total = Impuesto - mANUALES.Item("IMP1").AcumuladoMensual
                        End If

                        ' The subsidy is the fixed quota from table 115 for the same base,
                        ' prorated and offset the same way as the tax.
                        Subsidio = tabla115.CuotaFija

                        If mPERIODO.IsMesInicio Then
                            If Dias > 0 Then
                                Subsidio = Subsidio / 30.4166 * Dias
                            End If
                            .Item("CRED").Total = Subsidio
                        Else
                            If Dias + DiasAcum > 0 Then
                                Subsidio = Subsidio / 30.4166 * (Dias + DiasAcum)
                            End If
                            .Item("CRED").Total = Subsidio - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' The first nonzero CRED capture replaces the computed subsidy before the
                        ' two are netted.
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If

                        ISR = .Item("IMP1").Total - .Item("CRED").Total

                        ' A net of zero or less leaves both "51" and "51A" at 0 at this point.
                        If ISR > 0 Then
                            .Item("51").Total = ISR
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                        ' At month end the paid days are vigentes, SEPD, pending and vacation
                        ' days, less absences and the absolute value of incapacity days, for this
                        ' period plus earlier periods of the month.
                        If mPERIODO.IsMesFin Then
                            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim DiasPagados As Double = 0

                            DiasPagados += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                            DiasPagados -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                            DiasPagados += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                            DiasPagados -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                            ' With refunds enabled and a negative monthly tax, "800" gets the
                            ' refund and "51A" gets the subsidy prorated to paid days as a
                            ' negative amount. CRED 300 with 15 of 30 days gives −150.
                            If mTRABA.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                .Item("800").Total = .Item("IMP1").Total * -1
                                .Item("51").Total = 0
                                .Item("51A").Total = .Item("CRED").Total / DiasMes * DiasPagados * -1

                                ' When there are no perceptions, the tax, subsidy and refund are
                                ' cleared, but the "51A" value just set is kept.
                                If .Item("PERC").Total <= 0 Then
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("800").Total = 0
                                End If
                            ElseIf Not mTRABA.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If
                        End If
                    End If
                End If

                ' This IMP1 capture runs last, after "51" and CRED were already derived from the
                ' computed IMP1, so it changes only IMP1's own Total. It also applies when "51" or
                ' "51A" were captured.
                If .Item("IMP1").Capturado Then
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
            MessageBox.Show("d_51_ISR_ (" & mTRABA.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes tax on the taxable part of "30" and "21" when their Reglamento is 86. A monthly
    ''' share of each part is added to a monthly salary of SueldoDiario × days in the period's first
    ''' month. The extra tax over the bare salary, divided by that share, gives a rate, which is
    ''' applied to the whole taxable part. The sum goes to "51B".
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC = mCONCEPTOS
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim SueldoTipo As Double = mTRABAJADOR.SueldoDiario * DiasMes

            Dim impuesto1 As New CLS_IMPUESTOS
            impuesto1.CalculoReglamento113_(SueldoTipo)

            Dim ImportePrima As Double
            Dim DiasPrima As Double
            Dim SueldoTipoMasPrima As Double
            Dim impuesto2 As New CLS_IMPUESTOS
            Dim ImportePrimaVac As Double
            Dim DiasPrimaVac As Double
            Dim SueldoTipoMasPrimaVac As Double
            Dim impuesto3 As New CLS_IMPUESTOS
            Dim IMSSISR As Double
            Dim PctIMSSISR As Double
            Dim Prestacion30 As Double
            Dim Prestacion21 As Double

            If mCONC.Item("30").Reglamento = 86 Then
                ImportePrima = mCONC.Item("30").Total - mCONC.Item("EX30").Total
                ' A taxable part of 3650 gives 3650 / 365 × 30.4 = 304 as its monthly share.
                DiasPrima = ImportePrima / 365 * 30.4
                SueldoTipoMasPrima = SueldoTipo + DiasPrima
                impuesto2.CalculoReglamento113_(SueldoTipoMasPrima)
                ' Tax is compared on the salary with and without that share. A difference of 30
                ' over 304 gives a rate of about 0.0987, so 3650 × 0.0987 ≈ 360.2.
                IMSSISR = impuesto2.ISPT - impuesto1.ISPT
                ' A zero share would make the rate a division by zero, so the premium's tax is set
                ' to 0 instead.
                If DiasPrima <> 0 Then
                    PctIMSSISR = IMSSISR / DiasPrima
                    Prestacion30 = ImportePrima * PctIMSSISR
                Else
                    Prestacion30 = 0
                End If
            Else
                Prestacion30 = 0
            End If

            If mCONC.Item("21").Reglamento = 86 Then
                ImportePrimaVac = mCONC.Item("21").Total - mCONC.Item("EX21").Total
                DiasPrimaVac = ImportePrimaVac / 365 * 30.4
                SueldoTipoMasPrimaVac = SueldoTipo + DiasPrimaVac
                impuesto3.CalculoReglamento113_(SueldoTipoMasPrimaVac)
                IMSSISR = impuesto3.ISPT - impuesto1.ISPT
                If DiasPrimaVac <> 0 Then
                    PctIMSSISR = IMSSISR / DiasPrimaVac
                    Prestacion21 = ImportePrimaVac * PctIMSSISR
                Else
                    Prestacion21 = 0
                End If
            Else
                Prestacion21 = 0
            End If

            ' "51B" is overwritten on every successful run. It is 0 when neither concept has
            ' Reglamento 86.
            mCONC.Item("51B").Total = Prestacion30 + Prestacion21

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the effective tax rate of a month's salary to the PGR3 total and writes the result
    ''' to "51C". When the salary's tax is zero or less, "51C" keeps its previous Total. A captured
    ''' "51C" then overrides either result.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONC = mCONCEPTOS
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim SueldoTipo As Double = mTRABAJADOR.SueldoDiario * DiasMes
            Dim PctISPT As Double = 0

            Dim impuesto1 As New CLS_IMPUESTOS
            impuesto1.CalculoReglamento113_(SueldoTipo)

            Dim Prestacion20B As Double

            If impuesto1.ISPT > 0 Then
                ' A tax of 900 on a monthly salary of 9000 gives 10%, so a PGR3 of 2000 gives 200.
                PctISPT = impuesto1.ISPT / SueldoTipo
                Prestacion20B = mCONC.Item("PGR3").Total * PctISPT
                mCONC.Item("51C").Total = Prestacion20B
            End If

            'SI YA TRAE EL DATO CAPTURADO SE PRIORIZA LA INFO CAPTURADA POR LOS USUARIOS
            If mCONC.Item("51C").Capturado Then
                'Las capturadas de mayor jerarquia
                If mCONC.Item("51C").Cap1 <> 0 Then
                    mCONC.Item("51C").Total = mCONC.Item("51C").Cap1
                ElseIf mCONC.Item("51C").Cap2 <> 0 Then
                    mCONC.Item("51C").Total = mCONC.Item("51C").Cap2
                ElseIf mCONC.Item("51C").Cap3 <> 0 Then
                    mCONC.Item("51C").Total = mCONC.Item("51C").Cap3
                Else
                    ' Captured with all three captures at zero forces "51C" to 0, discarding the
                    ' computed amount.
                    mCONC.Item("51C").Total = 0.0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured entry is changed: Cap1 when nonzero, otherwise 0. An uncaptured "58" keeps
    ''' its Total.
    ''' </summary>
    Public Overrides Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Preparar Concepto(Viene del Calculo de Nominasespeciales REPARTOS:Y Nomina COMPLEMENTARIA)

            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1 to Cap3. Unlike "58", a captured entry with all captures at
    ''' zero keeps its previous Total.
    ''' </summary>
    Public Overrides Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'Traer Retencion Seg de Vida de CROC
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the savings-fund refund. A nonzero Cap1, or any captured entry, takes Cap1 (even 0).
    ''' Otherwise Cap2, then Cap3. Failing those, the refund is computed from the year's
    ''' accumulations.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                    .Item("71").Total = .Item("71").Cap1
                Else
                    If .Item("71").Cap2 <> 0 Then
                        .Item("71").Total = .Item("71").Cap2
                    ElseIf .Item("71").Cap3 <> 0 Then
                        .Item("71").Total = .Item("71").Cap3
                    Else
                        'traer saldo del 42 multiplicado por 2
                        Dim MontoTotal As Double = (mACUMULADOS.Item("42").AcumuladoAnual * 2)

                        'Restar Devolucion y Retiro
                        .Item("71").Total = MontoTotal - mACUMULADOS.Item("71").AcumuladoAnual

                        'Restar el 44 y 44A
                        .Item("71").Total -= (mACUMULADOS.Item("44").AcumuladoAnual + mACUMULADOS.Item("44A").AcumuladoAnual)

                        'Sumar al resultado lo capturado en el 54
                        .Item("71").Total += (.Item("54").Total * 2)
                        ' Example: an annual "42" of 5000 doubles to 10000. Minus 0 already
                        ' returned in "71" and 3000 in "44" and "44A" leaves 7000. Plus twice a
                        ' current "54" of 200 gives 7400, which EX44 also receives. The captured
                        ' paths leave EX44 alone.
                        mCONCEPTOS.Item("EX44").Total = .Item("71").Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence days in the period from gdtFALTAS, matching on the worker key and the
    ''' period's dates. Types F, S and P are counted as absences and O and R as omissions. When
    ''' there is at least one absence, an extra fraction per absence is taken off DVIG and added to
    ''' DAUS. It relies on DVIG already being set, which is why the sequence runs it right after
    ''' c_DVIG_DIAS_TRABAJADOR_.
    ''' </summary>
    Public Overrides Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '-------------------------------------------------------------------------
            ' Calculo de Dias de falta
            '-------------------------------------------------------------------------
            With mTRABAJADOR
                Dim mCONCEPTO = mCONCEPTOS
                Dim mPERI = mPERIODO
                ' With zero or fewer days worked, both DAUS and DVIG are left untouched.
                If Not .DiasTrabajados > 0 Then
                    Exit Function
                End If
                Dim NumFaltas As Integer = 0
                Dim NumOmisiones As Integer = 0
                Dim NumFaltasRet As Double = 0
                Dim mCondicion As String

                '-------------------------------------------------------------------------
                'Ausentismo por Falta y Suspension
                '-------------------------------------------------------------------------
                mCondicion = "(cve146='" & .Clave.Trim & "')" &
                             " and (fha194>='" & Format(mPERI.FechaInicial, "dd/MM/yyyy") & "'" &
                             " and fha194<='" & Format(mPERI.FechaFinal, "dd/MM/yyyy") & "')" &
                             " and (tipo='F' or tipo='S' or tipo='P')"

                NumFaltas = gdtFALTAS.Select(mCondicion).Length

                '-------------------------------------------------------------------------
                'Ausentismo por omision, retardo
                '-------------------------------------------------------------------------
                mCondicion = "(cve146='" & .Clave.Trim & "')" &
                             " and (fha194>='" & Format(mPERI.FechaInicial, "dd/MM/yyyy") & "'" &
                             " and fha194<='" & Format(mPERI.FechaFinal, "dd/MM/yyyy") & "')" &
                             " and (tipo='O' or tipo='R')"
                NumOmisiones = gdtFALTAS.Select(mCondicion).Length

                '-------------------------------------------------------------------------
                'AJUSTAR DVIG CUANDO TIENE FALTA A LA QUINCENA
                '-------------------------------------------------------------------------
                If NumFaltas >= 1 Then
                    ' 2 absences and 1 omission take 0.3332 off DVIG and give DAUS 2 + 1 + 0.3332
                    ' = 3.3332. With no absences, omissions alone go to DAUS and DVIG is
                    ' unchanged.
                    NumFaltasRet = (NumFaltas * 0.1666)

                    mCONCEPTO.Item("DVIG").Total -= NumFaltasRet
                    mCONCEPTO.Item("DAUS").Total = NumFaltas + NumOmisiones + NumFaltasRet
                Else
                    mCONCEPTO.Item("DAUS").Total = NumFaltas + NumOmisiones
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_. In the sequence it runs after the "32", "32A", "32B"
    ''' and "33" totals are set.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the net amount FINI = PERC − DEDU only when the trimmed pay type is "EFECTIVO" in any
    ''' letter case. Any other type leaves FINI as it was.
    ''' </summary>
    Public Function c_TOTA_FINI_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                              ByVal mPERIODO As CLS_PERIODO,
                                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_FINI_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same net as the cash variant, but only for the "TARJETA" or "CHEQUE" pay types.
    ''' </summary>
    Public Function c_CHEQ_FINI_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("FINI").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_FINI_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the hire anniversary relative to today. It uses this year's when DateDiff from it to
    ''' now is positive, and last year's otherwise. A 29 February hire maps to 28 February in any
    ''' non-leap year. Each date is built as a day/month/year string and parsed with
    ''' Convert.ToDateTime.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As Date
        Dim mStr As String
        Dim FechaBase As Date

        Dim mMes As Integer = FechaIngreso.Month
        Dim mDia As Integer = FechaIngreso.Day

        If CBool(mMes = 2 And mDia = 29) Then
            If Date.IsLeapYear(Date.Now.Year) = False Then
                mStr = (mDia - 1) & "/" & mMes & "/" & Date.Now.Year.ToString
            Else
                mStr = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
            End If
        Else
            mStr = mDia & "/" & mMes & "/" & Date.Now.Year.ToString
        End If

        FechaBase = Convert.ToDateTime(mStr)

        ' An anniversary falling today gives a day count of zero, so it takes the previous-year
        ' branch, as does any later anniversary.
        If DateDiff(DateInterval.Day, FechaBase, Date.Now) > 0 Then
            fnUltimoAniversario = FechaBase
        Else
            If CBool(mMes = 2 And mDia = 29) Then
                ' The leap test here is for the previous year, since that is the year being built.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    mStr = (mDia - 1) & "/" & mMes & "/" & (Date.Now.Year - 1).ToString
                Else
                    mStr = mDia & "/" & mMes & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                mStr = mDia & "/" & mMes & "/" & (Date.Now.Year - 1).ToString
            End If

            fnUltimoAniversario = Convert.ToDateTime(mStr)
        End If
    End Function

    ''' <summary>
    ''' Runs the whole settlement for one worker. Every step works on the same mCONCEPTOS, so the
    ''' order below decides which totals each step can read.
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
            '---------------------------------------------------------------------------------------------------
            c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The day counters come first. DAUS takes absences off DVIG, so it must follow DVIG.
            ' Vouchers and tax later read DVIG, DVAC and DPEND.
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '---------------------------------------------------------------------------------------------------
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_BINIFICACION_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Overtime resets "10", "11" and EX10 itself and adds the taxable shares to PGR1.
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' This sets the "20B" balance Total. p_20B_VACACIONES_, which follows, recomputes it
            ' and adds it to PGR1 only when "20B" is captured.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            p_20B_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The bonus reads the year's EX30 from mANUALES. The "86" tax step later reads the
            ' EX30 written here.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_32_GRATIFICACION_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after all severance totals ("32", "32A", "32B", "33") exist.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '----------------------------------------------------------------------
            p_45_VALES_DESPENSA_fin_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '---------------------------------------------------------------------------
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_70_Diferencia_TipoCambio_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'PENDIENTES-----------------------------------------------------------------------------------------------
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '---------------------------------------------------------------------------------------------------------------
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '---------------------------------------------------------------------------
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The tax step below reads PGR1, so every step that adds to it must run before this
            ' point. PERC is computed once here and again at the end after the deductions.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' The tax uses the settlement's AplicaPagoSubs flag. The "86" and "79" steps after it
            ' read EX30, EX21 and PGR3 set earlier in the sequence.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51B_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_SEG_VIDA_CROC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEG_VIDA_CONFI_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_PAGO_X_CHEQUE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_65_HABITACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65B_GAFETES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65C_DIAS_PAGADOS_EXE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65D_LIBROS_INGLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65F_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            'DESPUES DE 66
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Percepciones and deductions are totalled last, after every deduction step has
            ' written its entry.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' Each step in this file catches and shows its own errors, so the sequence continues
            ' after them. An error that escapes a step ends the rest of the calculation here,
            ' and it is raised again after the message, so the caller can tell.
            MessageBox.Show("CLS_VELNENEX_CV_fin.ProcesarCalculoFiniquito : " & ex.Message)
            Throw
        End Try
    End Sub

End Class
