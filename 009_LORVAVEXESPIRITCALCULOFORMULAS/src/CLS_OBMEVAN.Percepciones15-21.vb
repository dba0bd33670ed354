' Computes payroll perception concepts 15 through 21 for one worker and period by reading and
' writing entries of a shared concept collection keyed by strings such as "15", "20A" or "PGR1".
' Each method reads capture fields (Capturado, Cap1, Cap2, Cap3) and worker data such as
' SueldoDiario, then writes Total, Exento and Gravado back into the collection instead of
' returning a value. Several methods add into shared accumulators (PGR1, DIASPA, EXEN) or read
' totals left by other concepts (DNOM, DPEND, DVAC, SEPVA, 20, 20A), so they depend on call order
' and on running once per calculation. Exempt parts are capped with a daily amount from gPARAMS02,
' either UMA_Diario or SalarioMinimoDf. Any exception is shown in a message box and swallowed, so
' the concepts keep whatever was written before the failure.
Imports System.Data.OleDb
Imports System.Math
Imports System.String

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.PROCNASA.SEGURIDAD
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.INTEGRACION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Imports LORVAVEX.MINETRA.CORE.EXTENCIONES

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays captured double shifts at twice an hourly rate taken as SueldoDiario / 8: with
    ''' SueldoDiario 400 and Cap1 3, Total is 400/8 * 2 * 3 = 300. When the concept is not captured,
    ''' Total keeps the value it already had, and Exento is forced to 0 so the whole Total is
    ''' taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("15").Capturado Then
                        If .Item("15").Cap1 <> 0 Then
                            .Item("15").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("15").Cap1
                        Else
                            .Item("15").Total += 0
                        End If
                    End If
                    .Item("15").Exento = 0
                    .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies a captured amount into Total, preferring Cap1 and falling back to Cap2 when Cap1 is
    ''' 0; an uncaptured concept keeps its earlier Total. Nothing is exempt, and unlike the
    ''' compensation concepts below, the amount is not added to PGR1.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If

                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes Total from a positive captured Cap1, clamps any non-positive result to 0, then adds
    ''' Cap2 on top, so Cap2 is paid even when capture is off or Cap1 is negative. Example:
    ''' Capturado with Cap1 -50 and Cap2 200 gives Total 0 and then 200.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lBASE As Double = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total
                lBASE = IIf(lBASE > 0, lBASE + mCONCEPTOS.Item("SEPD").Total, lBASE)

                If .Item("16A").Capturado Then
                    If .Item("16A").Cap1 > 0 Then
                        .Item("16A").Total = .Item("16A").Cap1
                    Else
                        .Item("16A").Total = 0
                    End If
                End If

                ' Also resets a negative Total left by earlier processing when the concept is not
                ' captured, because only the captured path assigns Total above.
                If .Item("16A").Total <= 0 Then
                    .Item("16A").Total = 0
                End If

                .Item("16A").Total += .Item("16A").Cap2

                ' PGR1 is a running sum shared by several concepts, so calling this method twice
                ' in one calculation adds the amount twice.
                .Item("PGR1").Total += .Item("16A").Total

                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like 16A but without clamping: a captured Cap1 replaces Total as it is, even when
    ''' negative, and Cap2 is always added afterwards.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If

                ' When the concept is not captured, Cap2 is added onto whatever Total already
                ' holds, so the result depends on the concept's state before the call.
                .Item("16B").Total += .Item("16B").Cap2

                .Item("PGR1").Total += .Item("16B").Total

                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 16B for concept 17B: a captured Cap1 sets Total, Cap2 is added,
    ''' and the sum goes into PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If

                .Item("17B").Total += .Item("17B").Cap2

                .Item("PGR1").Total += .Item("17B").Total

                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays worked holidays at double the daily wage plus a Cap2 amount. Half of the payment is
    ''' exempt, up to 5 or 10 daily caps depending on the number of days.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' AplicaUma must be exactly the text "SI" to use UMA_Diario; any other value,
                    ' including different case, selects SalarioMinimoDf.
                    Dim lUMA As Double = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Computed unconditionally, so Capturado is ignored here: Cap1 is a day count
                    ' and Cap2 a flat amount. With SueldoDiario 300, Cap1 1 and Cap2 0, Total is
                    ' 600.
                    .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2

                    .Item("PGR1").Total += .Item("17").Total

                    'exentos topados a la UMA
                    .Item("17").Exento = 0
                    ' Fewer than 2 days caps the exempt half at 5 caps, otherwise at 10.
                    ' Continuing the example with a cap of 100: half of 600 is 300, below 500, so
                    ' Exento is 300. With Cap1 3, Total is 1800 and its half, 900, is still below
                    ' the 1000 limit.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > lUMA * 5 Then
                            .Item("17").Exento = lUMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > lUMA * 10 Then
                            .Item("17").Exento = lUMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 mirrors the exempt part so it can be summed apart from the concept
                    ' itself.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same day-count exemption rules as concept 17, but pays a single daily wage except
    ''' for one period type.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim lUMA As Double = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Only a SEMANAL category with TipoNomina "3" uses the hourly formula: with
                    ' SueldoDiario 400 and Cap1 1 that is 400/8 * 6 * 2 = 600, whereas the other
                    ' branch gives 400.
                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina = "3" Then
                        .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario / 8 * 6 * 2) + .Item("18").Cap2
                    Else
                        .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("18").Cap2
                    End If

                    .Item("PGR1").Total += .Item("18").Total
                    'exentos topados a la UMA
                    .Item("18").Exento = 0
                    ' The exempt half is capped at 5 caps for under 2 days and at 10 caps
                    ' otherwise, the same thresholds as concept 17.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > lUMA * 5 Then
                            .Item("18").Exento = lUMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > lUMA * 10 Then
                            .Item("18").Exento = lUMA * 10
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

    ''' <summary>
    ''' Computes 18A with the same wage formula as concept 18 but sets no exempt part: Gravado is
    ''' the whole Total and Exento is not assigned here.
    ''' </summary>
    Public Function p_18A_DESCANSOTRABAJADOANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim lUMA As Double = IIf(.Item("18A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If mPERIODO.Categoria.Trim = "SEMANAL" And mPERIODO.TipoNomina = "3" Then
                        .Item("18A").Total = (.Item("18A").Cap1 * mTRABAJADOR.SueldoDiario / 8 * 6 * 2) + .Item("18A").Cap2
                    Else
                        .Item("18A").Total = (.Item("18A").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("18A").Cap2
                    End If

                    .Item("PGR1").Total += .Item("18A").Total

                    .Item("18A").Gravado = .Item("18A").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18A_DESCANSOTRABAJADOANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays a premium on Sunday days and exempts up to one daily cap per day. Cap2 takes precedence
    ''' and bypasses all exclusion checks; Cap1 is used only when Cap2 is 0 and the worker is on
    ''' none of the exclusion lists.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Capturado alone, with both caps at 0, enters the block, but neither branch
                    ' then changes anything.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        Dim lUMA As Double
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: SueldoDiario 400, PrimaDominical 0.25 and Cap2 2 give Total
                            ' 200; with a daily cap of 80 the limit is 160, so Exento is 160 and
                            ' Gravado 40.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            ' Unlike concepts 17 and 18, the cap choice here uses the Boolean
                            ' Exento_UMA rather than the AplicaUma text.
                            lUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > lUMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = lUMA * .Item("19").Cap2
                                .Item("19").Exento = lUMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Each exclusion list is searched for the trimmed value wrapped in
                            ' commas, so the parameter text must start and end with a comma for
                            ' its first and last entries to match; for example, ",A,B," matches
                            ' both A and B. A match, or a first or second rest day of DOMINGO,
                            ' clears Capturado and leaves Total and the exempt fields unchanged.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                            ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                            Else
                                ' Uses the same formula and per-day cap as the Cap2 branch, with
                                ' Cap1 as the number of days.
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                                lUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > lUMA * .Item("19").Cap1 Then
                                    .Item("EX19").Total = lUMA * .Item("19").Cap1
                                    .Item("19").Exento = lUMA * .Item("19").Cap1
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                Else
                                    .Item("EX19").Total = .Item("19").Total
                                    .Item("19").Exento = .Item("19").Total
                                    .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                                End If
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays vacation days at the daily wage. A captured Cap1 is the day count and is copied into
    ''' DVAC.Cap1, and a captured Cap1 of 0 makes Cap2 the amount. Without capture, DVAC.Total
    ''' supplies the days, which are written back into Cap1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' If DVAC.Total is 0 or less, Total keeps its earlier value.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' DIASPA receives DVAC.Total whichever branch ran above, and both DIASPA and
                    ' PGR1 grow on every call.
                    .Item("DIASPA").Total += .Item("DVAC").Total
                    .Item("PGR1").Total += .Item("20").Total
                    'El pago de vacaciones no esta exento
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same logic as concept 20, with DVAA as the day source, but adds nothing to PGR1 or
    ''' DIASPA.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20F").Capturado Then
                        If .Item("20F").Cap1 <> 0 Then
                            .Item("20F").Total = .Item("20F").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAA").Cap1 = .Item("20F").Cap1
                        Else
                            .Item("20F").Total = .Item("20F").Cap2
                        End If
                    Else
                        If .Item("DVAA").Total > 0 Then
                            .Item("20F").Total = mTRABAJADOR.SueldoDiario * .Item("DVAA").Total
                            .Item("20F").Cap1 = .Item("DVAA").Total
                        End If
                    End If
                    'El pago de vacaciones no esta exento
                    .Item("20F").Exento = 0
                    .Item("20F").Gravado = .Item("20F").Total - .Item("20F").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues proportional vacation pay for the period: the yearly vacation days for the worker's
    ''' seniority become a daily factor, which is multiplied by the paid days and the daily wage. It
    ''' also hands the factor to concept 21 marked as captured, so it has to run before the vacation
    ''' premium calculation.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim lPERIODO As CLS_PERIODO = mPERIODO
                    ' Month length is taken from the period start date, not the end date.
                    Dim lDiasMes As Integer = Now.DaysInMonth(lPERIODO.FechaInicial.Year, lPERIODO.FechaInicial.Month)
                    Dim lSUMAMAL = 0
                    Dim lREGISTRO() As DataRow
                    Dim lFACTOR As Double

                    Dim LETRA_CATEGORIA = Mid(mPERIODO.Categoria, 1, 1)
                    Dim LETRA_TIPO = Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1)

                    ' One extra day is added only when all five conditions hold: a 31-day month, a
                    ' category starting with Q, a month-end period, a worker type starting with C,
                    ' and the PagoConfianza flag.
                    If lDiasMes = 31 And LETRA_CATEGORIA = "Q" And lPERIODO.IsMesFin And LETRA_TIPO = "C" And gPARAMS02.PagoConfianza Then
                        lSUMAMAL = 1
                    End If
                    ' DateDiff by year counts calendar-year changes, so one is taken off when the
                    ' anniversary is not reached yet. The +1 then selects the table row for the year
                    ' in progress, so a December hire with a January period end gives 1.
                    Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    If DateAdd(DateInterval.Year, Antiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then Antiguedad -= 1


                    ' Looks up the row for the trimmed worker type and seniority in the in-memory
                    ' table, with single quotes doubled so the filter expression stays valid;
                    ' seniority is compared as text. Only the first matching row is used, and with
                    ' no match the factor stays 0 and 20A ends at 0.
                    lREGISTRO = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
                    lFACTOR = 0
                    If lREGISTRO.Length > 0 Then
                        Dim DiasVac As Integer = lREGISTRO(0).Item("dias_vacaciones")
                        Dim primaVacacional As Double = lREGISTRO(0).Item("porcentaje_prima")

                        ' The division is floating point, so 12 vacation days give 12/365, about
                        ' 0.032877.
                        lFACTOR = DiasVac / 365
                    End If

                    ' Setting Capturado on 21 with this factor as Cap1 makes
                    ' p_21_PRIMA_VACACIONAL_ take its manual branch later and compute Cap1 *
                    ' SueldoDiario * f_pvaca / 100.
                    .Item("21").Cap1 = lFACTOR
                    .Item("21").Capturado = True
                    'Multiplicando por sueldo diario obtenemos los dias proporcionales que se le pagaran al trabajador
                    .Item("20A").Cap1 = lFACTOR
                    ' Example: factor 0.032877, DNOM 15, DPEND 0, no extra day and SueldoDiario
                    ' 500 give about 0.032877 * 15 * 500 = 246.58.
                    .Item("20A").Total = lFACTOR * (.Item("DNOM").Total + .Item("DPEND").Total + lSUMAMAL) * mTRABAJADOR.SueldoDiario
                    'No se Exentan Vacaciones
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the seventh day of vacation. A captured Cap1 is taken as the amount; otherwise the
    ''' SEPVA total is treated as a day count, stored in Cap1 and multiplied by the daily wage.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20C").Capturado Then
                        .Item("20C").Total = .Item("20C").Cap1
                    Else
                        ' SEPVA must already hold its total for the period; a 0 there gives a 0
                        ' payment.
                        Dim INTPROPORCIONAL = .Item("SEPVA").Total
                        .Item("20C").Cap1 = INTPROPORCIONAL
                        .Item("20C").Total = INTPROPORCIONAL * mTRABAJADOR.SueldoDiario
                    End If
                    'No se Exenta Septimo Dia
                    .Item("20C").Exento = 0
                    .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium: manual capture is handled in place, and otherwise the
    ''' work is dispatched by the TipoPrimaVacacional parameter.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            'Se extrae el factor global de la prima para topar Exentos
                            Dim lFACTOREXENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' The exempt limit is 15 daily caps, for example 1500 with a cap of
                            ' 100. A captured Cap1 is a day count priced at the daily wage times
                            ' f_pvaca percent, Cap2 is a flat amount, and both at 0 cancel the
                            ' payment.
                            If .Item("21").Capturado Then                                                   '' Opcion 3 Aplicando Manuales
                                If .Item("21").Cap1 <> 0 Then                                               '   Si se especifica % intergracion
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then                                         '   Si el Importe total
                                    .Item("21").Total = .Item("21").Cap2
                                Else                                                                        '   Si se quiere cancelar el pago
                                    .Item("21").Total = 0
                                End If

                                'tope Exento Prima
                                .Item("EX21").Total = 0
                                ' A zero Total resets EX21 but leaves Exento and Gravado as they
                                ' were. Otherwise up to the 15-cap limit is exempt: Total 2000
                                ' against 1500 gives Exento 1500 and Gravado 500. This branch does
                                ' not consider any annual remainder.
                                If .Item("21").Total <> 0 Then
                                    If lFACTOREXENTO > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = lFACTOREXENTO
                                        .Item("21").Exento = lFACTOREXENTO
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If

                            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then                                 '' Opcion 1 Proporcional 
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then                                 '' Opcion 2 Por año cumplido del trabajador
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                ' Values other than P, A or C fall through and leave an uncaptured
                                ' concept 21 as it was.
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
        ' The result lives in the concept collection; the return value carries nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes the premium as a percentage of the vacation pay in concepts 20 and 20A and limits
    ''' the exempt part to what remains of the yearly 15-cap allowance. It must run after the
    ''' methods that fill 20 and 20A, and it adds the exempt amount into EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim lC21A As CLS_CONCEPTO
                            Dim lREMANENTE As Double
                            Dim lFACTOREXENTO As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then                                               '   Si se especifica % intergracion
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then                                         '   Si el Importe total
                                    .Item("21").Total = .Item("21").Cap2
                                ' Cap3 is a percentage of the combined 20 and 20A totals, so 1000
                                ' with Cap3 25 gives 250.
                                ElseIf .Item("21").Cap3 <> 0 Then                                         '   Si se da porcentaje
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else                                                                        '   Si se quiere cancelar el pago
                                    .Item("21").Total = 0
                                End If
                            Else
                                ' When not captured, the premium is f_pvaca percent of the same
                                ' base, and Cap1 records the combined day counts; for example,
                                ' 1200 at 25 gives 300.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                            End If

                            '20140305
                            'Ejecuta el Captura de pagos anuales para poder conconer el remanente anterior
                            If Not mCONCEPTOSANUALES Is Nothing Then

                                ' EX21 in the annual collection supplies, through AcumuladoAnual,
                                ' the exempt amount already granted this year.
                                lC21A = mCONCEPTOSANUALES.Item("EX21")
                                'Calcula el remanente

                                If mPERIODO.IsAnioInicio Then
                                    ' In the first period of the year the full limit is available,
                                    ' whatever the accumulated figure is.
                                    lREMANENTE = lFACTOREXENTO
                                Else
                                    ' When the limit and the accumulated amount have equal text,
                                    ' the allowance counts as fully used and nothing remains.
                                    ' Example: a limit of 1500 with 1200 accumulated leaves 300.
                                    If lFACTOREXENTO.ToString = lC21A.AcumuladoAnual.ToString Then
                                        lREMANENTE = 0
                                    Else
                                        lREMANENTE = lFACTOREXENTO - lC21A.AcumuladoAnual
                                    End If
                                End If

                                ' Accumulation above the limit would give a negative remainder,
                                ' which is clamped to 0.
                                If lREMANENTE < 0 Then lREMANENTE = 0

                                'tope Exento Prima
                                If lREMANENTE > .Item("21").Total Then
                                    ' A remainder above Total makes it all exempt. A smaller
                                    ' positive remainder becomes the exempt amount, so Total 500
                                    ' with 300 left gives Exento 300 and Gravado 200. No remainder
                                    ' leaves the premium fully taxable.
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf lREMANENTE > 0 Then
                                    .Item("EX21").Total = lREMANENTE
                                    .Item("21").Exento = lREMANENTE
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else

                                'tope exento Prima antes del ajuste.
                                If lFACTOREXENTO > .Item("21").Total And .Item("21").Total > 0 Then
                                    ' Without an annual collection there is no remainder to track,
                                    ' so a positive Total below the full 15-cap limit is exempt in
                                    ' full.
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = lFACTOREXENTO
                                    .Item("21").Exento = lFACTOREXENTO
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            ' EXEN is a shared running sum, so each call adds this EX21 again.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

End Class
