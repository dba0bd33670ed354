' Computes the termination settlement for one worker. Each method fills Total, Exento and Gravado
' for one concept code in the shared concept collection, and ProcesarCalculoFiniquito runs the
' methods in a fixed order. A concept marked Capturado normally takes its amount or days from
' Cap1, Cap2 or Cap3. Otherwise the method derives it from the daily salary, the settlement's
' dates and keys, stored balances, absence tables and the global parameters in gPARAMS02. Exempt
' limits use UMA_Diario or SalarioMinimoDf, chosen per concept by Exento_UMA or AplicaUma. Taxed
' parts often accumulate in PGR1 and exempt parts in EX-prefixed concepts, and later steps read
' earlier results such as DVAC, EX10, EX44 and the 45 total.
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports Cls_Trabajador = LORVAVEX.ESPIRIT.CLS_TRABAJADOR
Imports LORVAVEX.ESPIRIT.CALCULO

''' <summary>
''' Adds settlement versions of concept calculations beside the concept methods that
''' ProcesarCalculoFiniquito calls by name. Every method shown here catches its own exceptions and
''' shows the message, so a failing concept leaves its values partly set and the sequence goes on to
''' the next call.
''' </summary>
Public Class CLS_CRYSTAL_B2B_513_fin
    Inherits CLS_CRYSTAL_B2B_513
    Dim OPERACION As String

    ''' <summary>
    ''' Computes the overtime concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 share one exempt
    ''' limit, used up in order: 10 first, then 17 against what EX10 took, then 18 against EX10 plus
    ''' EX17. Concept 11 is fully taxed. Taxed parts go into PGR1. When the worker's daily salary is
    ''' at or below SalarioMinimoDf, each of 10, 17 and 18 is fully exempt and adds nothing to PGR1.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADOR

                TRABAJADOR = mTRABAJADOR
                ' Concepts 10, 11 and EX10 are zeroed first so that earlier values are not reused.
                ' EX10 must be zero when concept 10 is not captured, because 17 and 18 subtract it
                ' from the shared limit.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' ValorHrs doubles the exempt limit when concept 10's Cap1 is 9 or more. It is
                ' computed once and also scales the limits of 17 and 18. Example: Cap1 6 gives 1,
                ' and Cap1 10 gives 2.
                Dim ValorHrs As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' Cap1 is hours at double time, with SueldoDiario / 8 as the hourly rate.
                    ' Example: SueldoDiario 400 and Cap1 6 give 400 / 8 * 2 * 6 = 600. Cap2 is a
                    ' direct amount, used only when Cap1 is zero. If both are set, or both are
                    ' zero, Total stays 0.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        .Item("10").Total = TRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The limit is five daily bases times ValorHrs, with UMA_Diario when the
                    ' concept's Exento_UMA is set and SalarioMinimoDf otherwise. Example: a base
                    ' of 100 gives 500, or 1000 when ValorHrs is 2.
                    Dim ExentoSm As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * ValorHrs
                    ' At or below SalarioMinimoDf the whole amount is exempt whatever the limit,
                    ' and PGR1 is left untouched.
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        ' At most half of the amount can be exempt. Example: Total 600 and
                        ' ExentoSm 500 give a half of 300 <= 500, so 300 is exempt and 300 goes to
                        ' PGR1. With Total 1200 the half of 600 exceeds 500, so 500 is exempt and
                        ' 700 is taxed.
                        If (.Item("10").Total / 2) <= ExentoSm Then
                            .Item("EX10").Total = (.Item("10").Total / 2)
                            .Item("PGR1").Total += (.Item("10").Total / 2)
                            .Item("10").Exento = (.Item("10").Total / 2)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            .Item("EX10").Total = ExentoSm
                            .Item("PGR1").Total += (.Item("10").Total - ExentoSm)
                            .Item("10").Exento = ExentoSm
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If
                If .Item("11").Capturado Then
                    ' Triple time at the same hourly rate, with Cap1 as hours. Example:
                    ' SueldoDiario 400 and Cap1 2 give 400 / 8 * 3 * 2 = 300, and all of it is
                    ' added to PGR1.
                    .Item("11").Total = TRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                If .Item("17").Capturado Then
                    ' Concept 17 pays SueldoDiario * 2 per Cap1 unit, a daily rather than hourly
                    ' rate, or it takes Cap2 as a direct amount when Cap1 is zero.
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        .Item("17").Total = TRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' Uses the same limit formula as concept 10, still scaled by the ValorHrs
                    ' taken from concept 10's Cap1.
                    Dim ExentoSm As Double = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * ValorHrs
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The limit is shared, so what EX10 already took counts before this
                        ' concept's half. Example: ExentoSm 500, EX10 300 and a 17 Total of 600
                        ' give 300 + 300 = 600 > 500. EX17 is then 200, and 400 goes to PGR1.
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= ExentoSm Then
                            .Item("EX17").Total = (.Item("17").Total / 2)
                            .Item("PGR1").Total += (.Item("17").Total / 2)
                            .Item("17").Exento = (.Item("17").Total / 2)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            .Item("EX17").Total = ExentoSm - .Item("EX10").Total
                            .Item("PGR1").Total += (.Item("17").Total - .Item("EX17").Total)
                            .Item("17").Exento = ExentoSm - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = TRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim ExentoSm As Double = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * ValorHrs
                    If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' Concept 18 gets only what remains after EX10 and EX17. Example: ExentoSm
                        ' 500, EX10 300 and EX17 200 leave 0, so EX18 is 0 and the whole 18 Total
                        ' goes to PGR1.
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= ExentoSm Then
                            .Item("EX18").Total = (.Item("18").Total / 2)
                            .Item("PGR1").Total += (.Item("18").Total / 2)
                            .Item("18").Exento = (.Item("18").Total / 2)
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = ExentoSm - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += (.Item("18").Total - .Item("EX18").Total)
                            .Item("18").Exento = ExentoSm - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium: days × SueldoDiario × PrimaDominical, with up to one daily base per day
    ''' exempt. Cap2 days take precedence over Cap1 days and skip the eligibility checks that the
    ''' Cap1 path applies. The method acts when any of Cap1, Cap2 or Capturado is set; otherwise
    ''' concept 19 is left as it was.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PRIMA DOMINICAL
        Try


            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS

                If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200. With
                        ' a base of 250 the limit is 500, so all 200 is exempt and nothing reaches
                        ' PGR1. With a base of 80 the limit is 160, so 160 is exempt and 40 goes
                        ' to PGR1.
                        .Item("19").Total = .Item("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim ExentoSm As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (ExentoSm * .Item("19").Cap2) Then
                            .Item("EX19").Total = ExentoSm * .Item("19").Cap2
                            .Item("PGR1").Total += (.Item("19").Total - (ExentoSm * .Item("19").Cap2))
                            .Item("19").Exento = ExentoSm * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        'VERIFICAMOS SI LE PAGAN PRIMA DOMINICAL AL TRABAJADOR O PUESTO
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, TRABAJADOR.TipoTrabajador.Trim) Then
                            .Item("19").Capturado = False
                            Exit Try
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, TRABAJADOR.ClaveDepartamento.Trim) Then
                            .Item("19").Capturado = False
                            Exit Try
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, TRABAJADOR.ClavePuesto.Trim) Then
                            .Item("19").Capturado = False
                            Exit Try
                        End If
                        ' A worker whose first or second rest day is exactly DOMINGO after
                        ' trimming gets no premium.
                        If CStr(TRABAJADOR.Descanso1.Trim) = "DOMINGO" Or CStr(TRABAJADOR.Descanso2.Trim) = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Try
                        End If
                        'TERMINA VERIFICACION DE PRIMA DOMINICAL
                        .Item("19").Total = .Item("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim ExentoSm As Double = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Same split as the Cap2 path, with Cap1 as the number of days.
                        If .Item("19").Total > (ExentoSm * .Item("19").Cap1) Then
                            .Item("EX19").Total = (ExentoSm * .Item("19").Cap1)
                            .Item("PGR1").Total += .Item("19").Total - (ExentoSm * .Item("19").Cap1)
                            .Item("19").Exento = ExentoSm * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settlement vacation days. A captured 20A takes Cap1 as days at SueldoDiario, or else Cap2 as
    ''' an amount, fully taxed through PGR1. Otherwise it first clears concept 21's capture. Keys
    ''' other than F09 then derive the days proportionally from the last anniversary; F09 reads them
    ''' from a factors table by completed years. The days then go to DVAC and, under the conditions
    ''' below, into 21.Cap1 with 21 marked captured. That selects the captured path of
    ''' p_21_PRIMA_VACACIONAL_FIN_, so this method must run first.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim DiasVac As Double = 0
        Dim UltimoAniversario As Date
        With mCONCEPTOS
            Try

                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * TRABAJADOR.SueldoDiario
                    Else
                        .Item("20A").Total = .Item("20A").Cap2
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                Else

                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim DiasVaca As Integer
                        Dim Porciento As Double
                        Dim DiasANT As Double = 0
                        Dim CALCULO As Double = 0
                        Dim RealPercen As Double = 0
                        ' fnUltimoAniversario yields an anniversary of FechaIngreso. When the
                        ' termination date falls before it, the anniversary is moved back one year
                        ' so that counting starts from the previous one.
                        UltimoAniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                        If mFINIQUITO.FechaBaja < UltimoAniversario Then
                            UltimoAniversario = DateAdd("yyyy", -1, UltimoAniversario)
                        End If
                        ' Inclusive day count. Example: an anniversary on 1 March and termination
                        ' on 10 March give 9 + 1 = 10 days.
                        DiasVaca = (DateDiff("d", UltimoAniversario, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1)
                        ' Vacation accrues at PrestacionVacaciones days per 365 days, and CALCULO
                        ' starts from DiasANT, which is 0. Example: entitlement 12 and 100 counted
                        ' days give 12 / 365 * 100 = 3.29 days in Cap1. At SueldoDiario 400 that
                        ' is about 1315, all added to PGR1.
                        Porciento = (mTRABAJADOR.PrestacionVacaciones / 365)
                        CALCULO = DiasANT
                        CALCULO += (Porciento * DiasVaca)
                        RealPercen = (CALCULO * mTRABAJADOR.SueldoDiario)
                        Dim mVac As Double = .Item("20A").Total
                        Dim P_Vaca As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100
                        .Item("20A").Cap1 = CALCULO
                        .Item("20A").Total = RealPercen
                        .Item("PGR1").Total += RealPercen
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        mCONCEPTOS.Item("21").Cap1 = 0
                        mCONCEPTOS.Item("21").Capturado = False
                        Dim DiasAC As Integer
                        ' F09 uses completed years of service: inclusive days from FechaIngreso to
                        ' FechaBaja, integer-divided by 365, with a minimum of 1. Example: 800
                        ' days give 2, and 200 days give 0, which is raised to 1.
                        DiasAC = (DateDiff("d", mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1)
                        DiasAC = (DiasAC \ 365)
                        DiasAC = Convert.ToInt32(Decimal.Truncate(DiasAC))
                        DiasAC = IIf(DiasAC <= 0, 1, DiasAC)
                        DiasVac = 0
                        ' FactoresDiferentes is queried with the company key, the fixed arguments
                        ' SAE and SA, and the years. VACACIONES_DIF from the first row gives the
                        ' days, or 0 when it is DBNull or when no table comes back. Rows(0) needs
                        ' at least one row; with none, the exception goes to the Catch.
                        Dim tbla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasAC)
                        If tbla IsNot Nothing Then
                            Dim row As DataRow = tbla.Rows(0)
                            DiasVac = IIf(Not IsDBNull(row.Item("VACACIONES_DIF")), (row.Item("VACACIONES_DIF")), 0)
                        End If
                        .Item("20A").Cap1 = DiasVac
                        ' This F09 amount is written to Total but is not added to PGR1 here,
                        ' unlike the other two paths.
                        .Item("20A").Total = DiasVac * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                End If
                ' DVAC carries the vacation days forward; p_45A_ComplementoVales_FIN_, for
                ' example, adds it into its day count.
                mCONCEPTOS.Item("DVAC").Total = .Item("20A").Cap1
                ' After either non-captured branch, 21.Cap1 is 0 and 21 is not captured, so the
                ' copy happens unless 21.Cap3 is set. After a captured 20A, the copy happens only
                ' if concept 21 was left empty.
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

    End Function

    ''' <summary>
    ''' Pays the pending vacation balance as days × SueldoDiario, fully taxed and not added to PGR1
    ''' here. A capture takes the days from Cap1. Otherwise, and only when PagaVac is SI, the first
    ''' row for the worker in gdtVACACIONESSALDOS supplies SALDO, PRESTACION and DURACION. With no
    ''' matching row, or another PagaVac value, all three stay 0.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS

                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mfin As CLS_FINIQUITO = mFINIQUITO
                Dim rowSaldos() As DataRow
                ' Saldo is an Integer, so a fractional captured Cap1 is rounded on assignment,
                ' with halves going to the even number.
                Dim Saldo As Integer = 0
                Dim Prestacion As Integer = 0
                Dim Duracion As Integer = 0
                If .Item("20B").Capturado Then
                    Saldo = .Item("20B").Cap1
                Else
                    If mfin.PagaVac = "SI" Then
                        ' Single quotes in the key are doubled so the Select filter stays a valid
                        ' string literal.
                        rowSaldos = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & CStr(mfin.ClaveTrabajador).Replace("'", "''") & "'")
                        If rowSaldos.Length > 0 Then
                            Saldo = rowSaldos(0).Item("SALDO")
                            Prestacion = rowSaldos(0).Item("PRESTACION")
                            Duracion = rowSaldos(0).Item("DURACION")
                            .Item("20B").Cap1 = Saldo
                            .Item("20B").Cap2 = Prestacion
                            .Item("20B").Cap3 = Duracion
                        End If
                    End If
                End If
                ' Cap1 to Cap3 are always overwritten from the locals. In the captured path Cap2
                ' and Cap3 therefore end up 0, and Cap1 holds the rounded day count.
                .Item("20B").Cap1 = Saldo
                .Item("20B").Cap2 = Prestacion
                .Item("20B").Cap3 = Duracion
                .Item("20B").Total = Saldo * TRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses the vacation premium calculation. The captured variant runs when 21 is captured or
    ''' has a Cap3, which is the usual case after p_20A_VacacionesProporcion copies the vacation
    ''' days into 21. Otherwise the proportional variant runs. Both receive the annual accumulations
    ''' as the last argument.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERIODO As CLS_PERIODO = mPERIODO
                With mCONCEPTOS
                    Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                    If .Item("21").Capturado Or .Item("21").Cap3 <> 0 Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, mCONCEPTOS, ANUALES)
                    Else
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, mCONCEPTOS, ANUALES)
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus for the settlement. A capture takes Cap1, or else Cap2, as the amount.
    ''' Otherwise keys other than F09 prorate PrestacionAguinaldo over the days of the termination
    ''' year less absences, and F09 takes the days from the factors table by completed years. In
    ''' every case the exempt part is then limited to 30 daily bases minus the EX30 already
    ''' accumulated in the year. The concept is not added to PGR1 here.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim DiasAguinaldo As Integer
        Dim percen As Double
        Dim UMA As Double
        With mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADOR = mTRABAJADOR
            Try
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    If mFINIQUITO.ClaveFiniquito.Trim <> "F09" Then
                        ' Both day-first and month-first parsing read "01/01" as January 1, so
                        ' the result does not depend on the machine's culture. The year is
                        ' FechaBaja's.
                        Dim FechaIngreso As Date = CDate("01/01/" & mFINIQUITO.FechaBaja.Year.ToString)
                        ' Counting starts on 1 January of the termination year, or on the hire
                        ' date when the worker was hired later that year.
                        If mFINIQUITO.FechaIngreso >= FechaIngreso Then
                            FechaIngreso = mFINIQUITO.FechaIngreso
                        End If
                        Dim cant As Integer
                        Dim tblAusentismos As DataTable = TRABAJADOR.GetAusentismos
                        Dim Filtro As String
                        If tblAusentismos IsNot Nothing Then
                            ' Counts absence rows of types F, P, X and S dated within the span,
                            ' with dates written as MM/dd/yyyy inside # marks, the form DataTable
                            ' expressions read. When GetAusentismos returns Nothing, cant stays 0.
                            Filtro = "(fecha_ausentismo>=#" & Format$(FechaIngreso, "MM/dd/yyyy") & "#)" & " AND " & _
                                     "(fecha_ausentismo<=#" & Format$(mFINIQUITO.FechaBaja, "MM/dd/yyyy") & "#)" & " AND " & _
                                     "(tipo_ausentismo IN ('F','P','X','S'))"
                            cant = tblAusentismos.Select(Filtro).Length
                        End If
                        ' Example: 1 January to 31 March of a non-leap year is 90 days, and 5
                        ' counted absences leave 85. PrestacionAguinaldo 15 gives 15 / 365 * 85 =
                        ' 3.49 days in Cap1, and at SueldoDiario 400 about 1397 in Total.
                        DiasAguinaldo = (DateDiff("d", FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1)
                        DiasAguinaldo -= cant
                        percen = (mTRABAJADOR.PrestacionAguinaldo / 365)
                        Dim DiasAguinalndo2 As Integer
                        DiasAguinalndo2 = DiasAguinaldo
                        Dim Total As Double = percen * DiasAguinalndo2 * mTRABAJADOR.SueldoDiario
                        .Item("30").Cap1 = percen * DiasAguinalndo2
                        .Item("30").Total = Total
                    ElseIf mFINIQUITO.ClaveFiniquito.Trim = "F09" Then
                        Dim DiasAC As Integer
                        ' Same completed-years rule as the F09 vacation path, reading
                        ' AGUINALDO_DIF instead. DiasAguinaldo is an Integer, so a fractional
                        ' factor is rounded, and an empty table raises into the Catch.
                        DiasAC = (DateDiff("d", mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja, FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1)
                        DiasAC = (DiasAC \ 365)
                        DiasAC = Convert.ToInt32(Decimal.Truncate(DiasAC))
                        DiasAC = IIf(DiasAC <= 0, 1, DiasAC)
                        DiasAguinaldo = 0
                        Dim tbla As DataTable = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", DiasAC)
                        If tbla IsNot Nothing Then
                            Dim row As DataRow = tbla.Rows(0)
                            DiasAguinaldo = IIf(Not IsDBNull(row.Item("AGUINALDO_DIF")), (row.Item("AGUINALDO_DIF")), 0)
                        End If
                        .Item("30").Cap1 = DiasAguinaldo
                        .Item("30").Total = DiasAguinaldo * mTRABAJADOR.SueldoDiario
                    End If
                End If
                'FECHA INGRESO HASTA EL 01/01
                UMA = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                UMA -= mANUALES.Item("EX30").AcumuladoAnual
                UMA = IIf(UMA < 0, 0, UMA)
                If .Item("30").Total > UMA And UMA > 0 Then
                    .Item("EX30").Total = UMA
                    .Item("30").Exento = UMA
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total <= UMA And UMA > 0 Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf UMA = 0 Then
                    .Item("EX30").Total = 0
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            Catch ex As Exception
                MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Indemnity concept 32. For keys other than F05 the daily rate is SueldoDiario; for F05 it is
    ''' the concept's own Cap3. A captured 32 with key F05 also falls into the last branch, because
    ''' the first two conditions both exclude F05. Among the settlement sources the first nonzero
    ''' wins: AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias, AntiguedadDias. If all are
    ''' zero, Cap1 and Total keep their previous values, and Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS.Item("32")
                ' Captured and not F05: Cap1 is days at SueldoDiario, or else Cap2 or Cap3 is a
                ' direct amount.
                If .Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                    If .Cap1 <> 0 Then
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
                        ' A fixed amount is converted back to days. Example: AntiguedadMonto 12000
                        ' at SueldoDiario 400 gives Cap1 30.
                        .Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                        .Total = mFINIQUITO.AntiguedadMonto
                    ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                        ' Months count as 30 days. Example: 3 months at 400 give Cap1 90 and Total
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

    End Function

    ''' <summary>
    ''' Concept 32A. A capture takes the days from Cap1 and the amount from Cap2. Otherwise years of
    ''' service come from AntiguedadDias / 365. When Dias is positive and the key is F03, or the
    ''' worker's Antiguedad is 15 or more, Cap1 and Total are recomputed from Dias, which replaces
    ''' captured values too. The whole amount is taxed with Exento 0, and nothing is added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim ExentoSm As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Dias As Double
            If mCONCEPTOS.Item("32A").Capturado Then
                Dias = mCONCEPTOS.Item("32A").Cap1
                mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
            Else
                Dias = mFINIQUITO.AntiguedadDias
                Dias = (Dias / 365)

                ' A fractional part of 0.49 or more rounds the years up; below that the unrounded
                ' quotient is kept. Example: 1000 days give 2.74, which becomes 3; 900 days give
                ' 2.47, which stays 2.47.
                If Dias - Decimal.Truncate(Dias) >= 0.49 Then
                    Dias = Decimal.Add(Decimal.Truncate(Dias), 1)
                Else
                    Dias = mFINIQUITO.AntiguedadDias / 365
                End If

            End If
            If Dias > 0 Then
                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    ' Cap1 = Dias × Antiguedad × 365. Example: Dias 3 and Antiguedad 3 give 3 ×
                    ' 1095 = 3285, and Total is that times SueldoDiario. When both conditions
                    ' hold, the second block recomputes the same values.
                    mCONCEPTOS.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS.Item("32A").Cap1 = Dias * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("32A").Cap1
                End If
            End If
            mCONCEPTOS.Item("32A").Exento = 0
            mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
        Catch ex As Exception
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Seniority premium, with the daily rate capped at twice the daily base (UMA_Diario when
    ''' AplicaUma is SI, else SalarioMinimoDf). A capture takes Cap1 days at the capped rate, or
    ''' Cap2 as an amount. Otherwise the premium is computed only for key F03 or when the worker's
    ''' Antiguedad is 15 or more, as rounded years × PrimaAntiguedad days per year. In any other
    ''' case Total keeps its earlier value, and Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim ExentoSm As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Antiguedad As Double
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    If mTRABAJADOR.SueldoDiario > (ExentoSm * 2) Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (ExentoSm * 2)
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
                    Antiguedad = mFINIQUITO.Antiguedad
                    ' Years round up at a fraction of 0.49 or more and truncate below it. Example:
                    ' 7.6 becomes 8, and 7.3 becomes 7.
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Add(Decimal.Truncate(Antiguedad), 1)
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    ' Example: a base of 100 caps the rate at 200, and SueldoDiario 400 exceeds
                    ' it, so the premium is 200 × PrimaAntiguedad 12 × 8 years = 19200. With
                    ' SueldoDiario 150 the rate would stay 150, giving 14400.
                    If mTRABAJADOR.SueldoDiario > (ExentoSm * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (ExentoSm * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If

                End If
                ' The 15-year test reads the worker's Antiguedad, while the multiplied years come
                ' from the settlement's Antiguedad. For an F03 worker with 15 years or more, this
                ' block recomputes the same values.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    Antiguedad = mFINIQUITO.Antiguedad
                    If Antiguedad - Decimal.Truncate(Antiguedad) >= 0.49 Then
                        Antiguedad = Decimal.Add(Decimal.Truncate(Antiguedad), 1)
                    Else
                        Antiguedad = Decimal.Truncate(Antiguedad)
                    End If
                    If mTRABAJADOR.SueldoDiario > (ExentoSm * 2) Then
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = (ExentoSm * 2) * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    Else
                        mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                        mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Antiguedad
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A capture takes Cap1 as the amount. Either way the current Total, including any value left
    ''' by an earlier step, is added to PGR1 and marked fully taxed.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Cap2 takes precedence over Cap1 as the amount, and the result is also copied into 53E. Only
    ''' a captured 41A sets 53E; the Total is added to PGR1 in every case.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' Cap1 is days at SueldoDiario, and the result is also written into 40B as fully taxed. In
    ''' ProcesarCalculoFiniquito p_40B runs before this method, so the 40B amount it added to PGR1
    ''' is the value from before this overwrite. The 41C Total is added to PGR1 here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * TRABAJADOR.SueldoDiario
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
    End Function

    ''' <summary>
    ''' Worker's savings-fund payout, entirely exempt. A capture takes the first nonzero of Cap1,
    ''' Cap2 and Cap3. Otherwise the amount is the stored balance of saldo 54, if present, plus this
    ''' run's concept 42 total. EX44 is assigned here and then increased by
    ''' p_44A_LiquidacionFondoAhorroEmpresa, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
                    ' If saldo 54 is missing, Total and Exento keep their prior values and concept
                    ' 42 is added on top. Example: a balance of 5000 and a 42 total of 200 give
                    ' 5200, all exempt.
                    If mSALDOS.Item("54") IsNot Nothing Then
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
    ''' Applies the same rules to the company part, using saldo 54A and again adding concept 42.
    ''' EX44 is increased rather than set, so it ends as the sum of both funds. Example: 5200 from
    ''' p_44 and 5200 here leave EX44 at 10400.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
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
    End Function

    ''' <summary>
    ''' Grocery vouchers for the settlement, recorded in 45 and mirrored in 49 and EX49. The days
    ''' are DNOM when it is nonzero, else DVIG, plus SEPD and DPEND. The exempt limit is one daily
    ''' base per day. A captured amount is fully exempt, with no limit applied.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            With mCONCEPTOS
                'revisamos si esta vigente
                CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(TRABAJADOR.Clave.Trim, PERIODO.Ejercicio, PERIODO.MesAcumula)
                Dim DiasMeta As Integer
                ' With both DVIG and DNOM at zero, DiasMeta stays 0. DiasMeta is an Integer, so
                ' fractional day totals are rounded on assignment.
                If .Item("DVIG").Total <> 0 And .Item("DNOM").Total = 0 Then
                    DiasMeta = .Item("DVIG").Total
                ElseIf .Item("DVIG").Total = 0 And .Item("DNOM").Total <> 0 Then
                    DiasMeta = .Item("DNOM").Total
                ElseIf .Item("DVIG").Total <> 0 And .Item("DNOM").Total <> 0 Then
                    DiasMeta = .Item("DNOM").Total
                End If
                DiasMeta = DiasMeta + .Item("SEPD").Total + .Item("DPEND").Total
                ' Multiplying by 30 and then dividing by 30 reduces to base × DiasMeta. Example: a
                ' base of 100 and 15 days give 1500.
                Dim Exento As Double = IIf(.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                Exento = (Exento / 30) * DiasMeta
                Dim cantidad As Double = 0
                .Item("45").Total = cantidad
                If .Item("45").Capturado Then
                    cantidad = .Item("45").Cap1
                    .Item("45").Total = cantidad
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = cantidad
                    .Item("49").Exento = cantidad
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                Else
                    Dim ValorVales As Double
                    ' ValorVales is a rate on salary: ValesDespensaSp when the worker type starts
                    ' with S, else ValesDespensaCp. Example: SueldoDiario 400, 15 days and a rate
                    ' of 0.1 give 600, which is all exempt under a limit of 1500.
                    If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ValorVales = gPARAMS02.ValesDespensaSp
                    Else
                        ValorVales = gPARAMS02.ValesDespensaCp
                    End If
                    cantidad = TRABAJADOR.SueldoDiario * DiasMeta * ValorVales
                    .Item("45").Total = cantidad
                    Dim TotExent As Double
                    TotExent = IIf(.Item("45").Total <= Exento, .Item("45").Total, Exento)
                    .Item("49").Total = .Item("45").Total
                    .Item("EX49").Total = TotExent
                    .Item("49").Exento = TotExent
                    .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN " & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Complement to the vouchers, fully taxed and added to PGR1. Only a captured 45A yields an
    ''' amount. Cap2 is used directly. Otherwise Cap1 is a monthly amount, prorated by DiasMeta / 30
    ''' and capped at 30 daily bases rounded to a whole number. A non-captured 45A stays 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO
                .Item("45A").Total = 0
                TRABAJADOR.LoadKardexBasico()

                Dim DiasMeta As Double
                Dim DiasMes As Double = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                ' DiasMeta is DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, so it relies on DVAC from
                ' p_20A_VacacionesProporcion and on the day concepts computed earlier. Example:
                ' Cap1 3000 and DiasMeta 15 give 1500, below a cap of 3000 for a base of 100.
                DiasMeta = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasMeta = DiasMeta - .Item("DAUS").Total + .Item("DIASO").Total
                Dim DiasAcumuladoMes As Double
                DiasAcumuladoMes = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual + ANUALES.Item("SEPD").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual
                DiasAcumuladoMes = DiasAcumuladoMes - ANUALES.Item("DAUS").AcumuladoMensual + ANUALES.Item("DIASO").AcumuladoMensual

                Dim UMA As Double
                ' The cap is rounded to a whole amount. Example: a base of 101.27 gives 3038.1,
                ' which rounds to 3038.
                UMA = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                UMA = Math.Round(UMA, 0)
                If .Item("45A").Capturado Then
                    If .Item("45A").Cap2 <> 0 Then
                        .Item("45A").Total = .Item("45A").Cap2
                    Else
                        .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasMeta
                        If .Item("45A").Total > UMA Then .Item("45A").Total = UMA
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

    '49Y
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' A capture takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, or 0.
            ' Otherwise the amount is the balance of saldo 64 when present, and with no saldo the
            ' Total is left unchanged. No exempt or taxed split is set.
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
                    If mSALDOS.Item("64") IsNot Nothing Then
                        .Total = mSALDOS.Item("64").Saldo

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try


    End Function
    '49Z
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            ' Only a captured 49Z gets an amount, the first nonzero of Cap1, Cap2 and Cap3, or 0.
            ' Otherwise the Total is left as it was.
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

    ''' <summary>
    ''' Overridable so that a derived class can replace the settlement tax step. Here it passes
    ''' everything, including the settlement's AplicaPagoSubs flag, to CalculaISRFiniquitoIncisoC.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        Try
            CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts the voucher amount: a captured Cap1, or else the 45 total from
    ''' p_45_ValesDespensa_FIN with a negative value turned into 0. It must therefore run after that
    ''' method.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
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
    End Function

    ''' <summary>
    ''' A capture takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise, when saldo 54 exists,
    ''' the amount is saldo 54 + saldo 54A (0 if missing) + twice concept 42 − the annual
    ''' accumulation of 54B. Example: 5000 + 5000 + 2 × 200 − 1000 = 9400. With saldo 54 missing,
    ''' Total is unchanged.
    ''' </summary>
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim AcuAnual As Double = mANUALES.Item("54B").AcumuladoAnual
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo + If(mSALDOS.Item("54A") IsNot Nothing, mSALDOS.Item("54A").Saldo, 0) + mCONCEPTOS.Item("42").Total * 2 - AcuAnual

                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union dues. Total is reset first. A capture then takes Cap1; otherwise, when DVIG is
    ''' nonzero, the dues are either the fixed CuotaSindicalMonto or 3% of salary over the worked
    ''' days.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim UMA As Double = IIf(.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                .Item("58").Total = 0
                If .Item("58").Capturado Then
                    .Item("58").Total = .Item("58").Cap1
                ElseIf .Item("DVIG").Total <> 0 Then
                    ' In VB, And binds tighter than Or, so the test reads: (category S and a
                    ' nonzero CuotaSindicalMonto and a company key outside 001, 002, 003, 004,
                    ' 006, 009 and 012) or (company 005 with a branch other than 005). The second
                    ' part needs neither category S nor a nonzero amount.
                    If TRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 And (TRABAJADOR.ClaveCompania.Trim <> "001" And TRABAJADOR.ClaveCompania.Trim <> "002" And TRABAJADOR.ClaveCompania.Trim <> "003" And TRABAJADOR.ClaveCompania.Trim <> "004" And TRABAJADOR.ClaveCompania.Trim <> "006" And TRABAJADOR.ClaveCompania.Trim <> "012" And TRABAJADOR.ClaveCompania.Trim <> "009") Or (TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim <> "005") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Category S workers who do not get the fixed amount pay 3% of
                        ' SueldoDiario per day over DVIG + DPEND − DAUS. Example: 400 × 0.03 × 15
                        ' = 180.
                        Dim DiasCal As Double = .Item("DVIG").Total + .Item("DPEND").Total - .Item("DAUS").Total
                        .Item("58").Total = TRABAJADOR.SueldoDiario * 0.03 * DiasCal
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to companies 009 and 012, category S, with at least one DNOM day. A capture
    ''' uses Cap1. Otherwise it charges what brings the month's accumulated 58A up to 69. Example:
    ''' 40 accumulated gives 29. At 69 or more, Total is left as it was.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") AndAlso (TRABAJADOR.CategoriaFactor.Trim = "S" And _
                    .Item("DNOM").Total >= 1) Then
                    If .Item("58A").Capturado Then
                        .Item("58A").Total = .Item("58A").Cap1
                    ElseIf ANUALES.Item("58A").AcumuladoMensual < 69 Then
                        .Item("58A").Total = 69 - ANUALES.Item("58A").AcumuladoMensual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the 58A rule with a monthly target of 5. Example: 2 accumulated gives 3.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If (TRABAJADOR.ClaveCompania.Trim = "009" Or TRABAJADOR.ClaveCompania.Trim = "012") AndAlso (TRABAJADOR.CategoriaFactor.Trim = "S" And _
                    .Item("DNOM").Total >= 1) Then
                    If .Item("58B").Capturado Then
                        .Item("58B").Total = .Item("58B").Cap1
                    ElseIf ANUALES.Item("58B").AcumuladoMensual < 5 Then
                        .Item("58B").Total = 5 - ANUALES.Item("58B").AcumuladoMensual
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when concept 56 has a Total in this run; otherwise 66 is zeroed. A capture takes
    ''' the first nonzero of Cap1, Cap2 and Cap3, or else Cap1, which is then 0. Otherwise it tops
    ''' the bimonthly accumulation of 66 up to PolizaSeguroInfonavit. Example: a target of 15 with
    ''' 10 accumulated gives 5, and at or above the target the charge is 0. ProcesarCalculoFiniquito
    ''' calls it only when DVIG is positive.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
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
                        If ANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("66").AcumuladoBimestral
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
    ''' A captured Cap1 becomes the amount; otherwise 99 keeps its earlier Total.
    ''' </summary>
    Public Function d_99_SobreGiroFin_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Counts incapacity days (absence type I). A capture takes Cap1. Otherwise the span is the
    ''' period's cut dates when TipoCorteIncapacidades is A, and the period dates in any other case.
    ''' If the worker's last movement date falls inside the span, counting starts there. Each
    ''' matching absence row counts once, and a missing table gives 0.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim FechaIni As DateTime
            Dim FechaFin As DateTime
            Dim tblAusentismos As DataTable
            Dim Filtro As String
            Dim cantidad As Integer = 0
            With mCONCEPTOS
                If .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        FechaIni = mPERIODO.FechaCorteInicial
                        FechaFin = mPERIODO.FechaCorteFinal
                    Else
                        FechaIni = mPERIODO.FechaInicial
                        FechaFin = mPERIODO.FechaFinal
                    End If
                    ' Both ends of the span are inclusive.
                    If TRABAJADOR.FechaUltimoMov >= FechaIni And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                        FechaIni = TRABAJADOR.FechaUltimoMov
                    End If
                    tblAusentismos = TRABAJADOR.GetAusentismos
                    If tblAusentismos IsNot Nothing Then
                        Filtro = "(fecha_ausentismo>=#" & Format$(FechaIni, "MM/dd/yyyy") & "#)" & " AND " & _
                                 "(fecha_ausentismo<=#" & Format$(FechaFin, "MM/dd/yyyy") & "#)" & " AND " & _
                                 "(tipo_ausentismo IN ('I'))"
                        cantidad = tblAusentismos.Select(Filtro).Length
                    End If
                    .Item("DINCAP").Total = cantidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts unjustified absences only when PagoVigencia is NO; other values leave DIASF untouched
    ''' unless it is captured. The count is the number of rows in gdtFALTAS for the worker's key in
    ''' field cve146, and both Cap1 and Total receive it.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim FechaIni As DateTime
            Dim FechaFin As DateTime
            Dim Filtro As String
            Dim cantidad As Integer = 0
            With mCONCEPTOS
                If .Item("DIASF").Capturado Then
                    .Item("DIASF").Total = .Item("DIASF").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            FechaIni = mPERIODO.FechaCorteInicial
                            FechaFin = mPERIODO.FechaCorteFinal
                        Else
                            FechaIni = mPERIODO.FechaInicial
                            FechaFin = mPERIODO.FechaFinal
                        End If
                        If TRABAJADOR.FechaUltimoMov >= FechaIni And TRABAJADOR.FechaUltimoMov <= FechaFin Then
                            FechaIni = TRABAJADOR.FechaUltimoMov
                        End If
                        Filtro = "(cve146='" & TRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                        cantidad = gdtFALTAS.Select(Filtro).Length
                        ' Payroll type 1 is capped at 6. Example: 8 rows for a type 1 worker give
                        ' 6, while other types keep 8.
                        If TRABAJADOR.ClaveTipoNomina.Trim = "1" And cantidad > 6 Then
                            cantidad = 6
                        End If
                        .Item("DIASF").Cap1 = cantidad
                        .Item("DIASF").Total = cantidad
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Worked days. A nonzero Cap1 or a capture is used as given. Otherwise the result is
    ''' DiasTrabajados minus DVAC. With PagoConfianza, a worker type other than SA and a month-end
    ''' period, a period of 15 days or more with over 15 worked days is capped at 15 − DVAC instead.
    ''' Negative results become 0. Example: 16 worked days and DVAC 2 give 13 in that case and 14
    ''' otherwise.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            With mCONCEPTOS
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    If gPARAMS02.PagoConfianza Then
                        If TRABAJADOR.TipoTrabajador.Trim <> "SA" And PERIODO.IsMesFin Then
                            If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                                .Item("DVIG").Total = 15 - .Item("DVAC").Total
                            Else
                                .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    Else
                        .Item("DVIG").Total = TRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                    End If
                End If
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absences of types F, I, O, P, R, S and PE between the period's cut dates, stores the
    ''' count in DAUS and subtracts it from DVIG, clamped at 0. DAUS is reset each time but DVIG is
    ''' not. DVIG must therefore be set before this runs, and a second call in the same run would
    ''' subtract again.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim tblAusentismos As DataTable
            Dim FechaIni As Date
            Dim FechaFin As Date
            Dim MesAvo As Integer = CInt(PERIODO.FechaCorteFinal.Month.ToString()) - 1
            Dim AñoAvo As Integer = CInt(PERIODO.FechaCorteFinal.Year.ToString)
            If MesAvo <= 0 Then
                MesAvo = 12
                AñoAvo = AñoAvo - 1
            End If
            FechaIni = New Date(AñoAvo, MesAvo, 23)
            FechaFin = New Date(PERIODO.FechaCorteFinal.Year, PERIODO.FechaCorteFinal.Month, 22)

            Dim Filtro As String
            Dim cantidad As Integer = 0
            tblAusentismos = TRABAJADOR.GetAusentismos
            If tblAusentismos IsNot Nothing Then
                Filtro = "(fecha_ausentismo>=#" & Format$(PERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#)" & " AND " & _
                         "(fecha_ausentismo<=#" & Format$(PERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#)" & " AND " & _
                         "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                cantidad = tblAusentismos.Select(Filtro).Length
            End If
            With CONCEPTOS
                .Item("DAUS").Total = 0
                .Item("DAUS").Total = cantidad
                .Item("DVIG").Total -= .Item("DAUS").Total
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net pay to a whole amount and moves the difference into REDO and into DEDU, so
    ''' PERC − DEDU still equals TOTA. Example: PERC 10000.40 and DEDU 2000 give TOTA 8000, REDO
    ''' 0.40 and DEDU 2000.40. A net of 8000.60 gives TOTA 8001 and REDO −0.40. Math.Round sends
    ''' halves to even, so 8000.50 becomes 8000.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                Dim TOTALF = Math.Round(.Item("TOTA").Total, 0)
                Dim REDO = .Item("TOTA").Total - TOTALF
                REDO = Math.Round(REDO, 2)
                .Item("REDO").Total = REDO
                .Item("TOTA").Total = TOTALF
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the exempt split to EXENTOS_INDEMNIZACION_G_ and only adds the error message
    ''' around it.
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
    ''' Runs the whole settlement in a fixed order. Day counts come first, then perceptions, then
    ''' the sums of perceptions, exempt and taxed amounts. Balances and deductions follow, then tax,
    ''' the remaining deductions and the provisions, and finally the perception and deduction totals
    ''' and the payment concepts. Later steps read what earlier ones left in mCONCEPTOS, so moving a
    ''' call can change results. The outer Catch sees only exceptions that escape a step's own
    ''' handling.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As CLS_FINIQUITO, _
                                        ByVal LiqPrestamos As Boolean)
        Try
            ' Absence and rest-day counters come before DVIG and DNOM, which later perceptions and
            ' deductions read.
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

            ' The seventh day is counted only for SEMANAL periods whose payroll type is not 6.
            If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina.ToString.Trim <> "6" Then
                c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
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
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_COMPENSACION_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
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

            ' p_20A must come before p_21. It fills DVAC and may copy the vacation days into 21
            ' and mark it captured, which selects the captured premium path.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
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

            ' Runs after 32, 32A, 32B and 33, so the exempt split sees their final totals.
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            ' p_40B runs before p_41C_PREMIO_ASISTENCIA_CC_FIN_, which may later overwrite the 40B
            ' total.
            p_40B_PREMIO_PUNTUALIDAD_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41A_PREMIO_ASISTENCIA_A_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41B_ASISTENCIA_PERFECTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41C_PREMIO_ASISTENCIA_CC_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41D_PREMIO_PRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_41E_PRODUCTIVIDAD_VENTAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            p_43_ValesGasolina_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' p_44 sets EX44 and p_44A adds to it, and both read concept 42 from p_42_FondoAhorro
            ' just above.
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' p_45 must come before d_53_VALES_DESPENSA_FIN, which deducts the 45 total.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_45A_ComplementoVales_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)

            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Perception, exempt and taxed totals are summed here, before tax is computed. c_PERC
            ' runs again near the end, after the provisions.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax is computed after PGR1 is summed, passing the settlement's AplicaPagoSubs flag.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")

            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The credit deduction, and the housing insurance below, run only while worked days
            ' remain positive.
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
            ' Final totals: PERC and DEDU are summed after all deductions and provisions, and the
            ' payment concepts follow.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
        End Try
    End Sub

End Class
