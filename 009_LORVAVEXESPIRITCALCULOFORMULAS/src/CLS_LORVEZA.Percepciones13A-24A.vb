' Computes one worker's earnings for one pay period, concept by concept. Each routine reads the
' captured inputs Cap1, Cap2 and Cap3 of a concept keyed by code in the shared collection, and
' writes that concept's Total, Exento (exempt) and Gravado (taxable) back into it. Taxable amounts
' are accumulated into the "PGR1" concept and exempt amounts into "EXEN", "EX19" or "EX21", so
' running a routine twice on the same collection counts its amount twice. Order matters: the
' proportional vacation premium reads the "20" and "20A" totals, and the transport concept reads
' "DVIG" and "DPEND", so those must already hold their values. Rates and exemption limits come
' from the global gPARAMS02. No routine returns a value.
Imports System.Windows.Forms

Imports LORVAVEX.PROCNASA.DataAccess.SqlHelper

Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO
    'Funciones para percepciones agrupadas


#Region "PERCEPCIONES "

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3. If all three are zero, Total is not
    ''' reset and keeps its prior value, which is still added to PGR1. Example: Cap1=0 and Cap2=500
    ''' give Total 500, PGR1 +500, Exento 0 and Gravado 500.
    ''' </summary>
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                ' PGR1 is built up with +=, so it collects the taxable totals of every concept
                ' routine run on this collection.
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento

            End With
        Catch ex As Exception
            ' Any exception is shown in a message box and not rethrown. Fields assigned before the
            ' failure stay changed, and the caller goes on to the next concept.
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is the taxable retroactive amount and Cap2 the exempt one. Total is their sum. Only
    ''' Cap1 goes to PGR1 and only Cap2 goes to EXEN. Example: Cap1=1000 and Cap2=300 give Total
    ''' 1300, PGR1 +1000, EXEN +300, Exento 300 and Gravado 1000.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Doubles start at zero, so a zero capture leaves its part at zero even without
                ' the guard.
                Dim vTOTAL_14 As Double

                If .Item("14").Cap1 <> 0 Then
                    vTOTAL_14 = .Item("14").Cap1
                End If

                Dim vTOTAL_EX14 As Double

                If .Item("14").Cap2 <> 0 Then
                    vTOTAL_EX14 = .Item("14").Cap2
                End If

                .Item("14").Total = vTOTAL_14 + vTOTAL_EX14

                .Item("PGR1").Total += vTOTAL_14
                .Item("EXEN").Total += vTOTAL_EX14
                .Item("14").Exento = vTOTAL_EX14
                .Item("14").Gravado = vTOTAL_14

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts double shifts, and each one is paid at twice the daily wage. Example: Cap1=2 and
    ''' SueldoDiario=400 give 2 × 800 = 1600. When captured with Cap1 zero, Total is forced to zero.
    ''' Otherwise the product is computed from Cap1 as it stands.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3, as concept 13A does. The whole amount is
    ''' taxable and goes to PGR1. All-zero inputs leave Total unchanged.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If

                .Item("PGR1").Total += .Item("16").Total
                .Item("16").Exento = 0
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sunday premium equals Sundays × daily wage × the PrimaDominical rate. Cap2 takes precedence
    ''' and skips the exclusion checks. The Cap1 path applies them first. Exemption is capped at one
    ''' UMA, or one minimum wage, per Sunday. This routine updates EX19 and the concept's own split
    ''' but never touches PGR1 or EXEN. Example: Cap1=2, wage 300 and rate 0.25 give 150. With a cap
    ''' of 100 per day, 200 &gt; 150, so all 150 is exempt.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' With no Sundays in either input and the concept not captured, nothing is
                    ' written at all, not even Exento or Gravado.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And Not .Item("19").Capturado Then
                        'Do Nothing
                    Else
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ExUMA As Double
                            ' Exento_UMA selects the daily UMA as the per-Sunday exemption base.
                            ' When it is false, the minimum wage is used.
                            ExUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Exemption is the lesser of Total and cap × Sundays. Gravado is
                            ' whatever exceeds that.
                            If .Item("19").Total > ExUMA * .Item("19").Cap2 Then
                                .Item("EX19").Total = ExUMA * .Item("19").Cap2
                                .Item("19").Exento = ExUMA * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' The exclusion lists are comma-delimited strings, and the worker's
                            ' value is searched wrapped in commas. A list like ",A,B," therefore
                            ' matches type "B", but only if the list also starts and ends with a
                            ' comma. A match clears Capturado and leaves at once, so Total, Exento
                            ' and Gravado keep their earlier values.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same comma-wrapped check, against the worker's department key.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same comma-wrapped check, against the worker's position key.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers who have Sunday as either rest day get no premium through
                            ' the Cap1 path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same formula as the Cap2 branch, using Cap1 as the Sunday count. The
                            ' exemption cap then scales with Cap1.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim ExUMA As Double
                            ExUMA = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            If .Item("19").Total > ExUMA * .Item("19").Cap1 Then
                                .Item("EX19").Total = ExUMA * .Item("19").Cap1
                                .Item("19").Exento = ExUMA * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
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
    ''' Vacation pay picks its source in this priority: DVAC.Cap1 days × wage, then 20.Cap1 days ×
    ''' wage, then the fixed amounts Cap2 or Cap3, then DVAC.Total days × wage. The result is fully
    ''' taxable. Example: DVAC.Cap1=0, 20.Cap1=6 and wage 350 give 2100, and DVAC.Cap1 becomes 6.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("20").Total = .Item("DVAC").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Keeps the DVAC day count in step with the days used for this payment.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3
                    ' The last fallback uses DVAC's computed Total as a day count, and only when
                    ' it is positive.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    End If

                    .Item("PGR1").Total += .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unpaid-vacation pay is Cap1 days × daily wage, recomputed only when captured with Cap1
    ''' nonzero. Otherwise the existing Total is still added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20A").Capturado Then
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                    .Item("PGR1").Total += .Item("20A").Total
                    .Item("20A").Exento = 0
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Chooses the vacation-premium method from TipoPrimaVacacional: "P" is proportional and "A" is
    ''' anniversary. Any other value computes nothing for concept 21. The annual collection may be
    ''' Nothing and is passed on unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation premium. The percentage is looked up by worker type and completed
    ''' years of service, then applied to days, an amount, or the period's vacation pay. The exempt
    ''' part is limited to 15 times the value from GetSalarioMinimo_ per year, less what EX21
    ''' already accumulated this year. The rest is added to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim vPRIMA_VACACIONAL As Double
                Dim vFECHA_INGRESO As DateTime
                Dim vFECHA_INGRESO_DIA As Integer
                Dim vFECHA_INGRESO_MES As Integer

                ' Falls back to FechaAlta when the entry date is DBNull.
                If IsDBNull(mTRABAJADOR.FechaIngreso) Then
                    vFECHA_INGRESO = mTRABAJADOR.FechaAlta
                Else
                    vFECHA_INGRESO = mTRABAJADOR.FechaIngreso
                End If

                Dim vFECHA_PERIODO As DateTime
                ' Seniority is measured to the current clock date, not to the period dates, so the
                ' result depends on when the calculation runs.
                vFECHA_PERIODO = Date.Now

                Dim vDiferenciaAnios As String
                ' Whole years equal (days + 1) integer-divided by 365. Example: 800 days gives 801
                ' \ 365 = 2. The value is held as a String and concatenated into the query.
                vDiferenciaAnios = CInt(DateDiff(DateInterval.Day, vFECHA_INGRESO, vFECHA_PERIODO) + 1) \ 365

                Dim vTIPO_TRABAJADOR As String
                vTIPO_TRABAJADOR = Trim(mTRABAJADOR.TipoTrabajador)

                ' Joins header and detail rows, and filters on worker type (cve6) and years of
                ' service (cve9 as an integer). The detail column num4 is the percentage.
                ' Apostrophes in the worker type are doubled for the SQL literal.
                Dim sql = "SELECT FID.num4 AS porcentaje_prima " & _
                "FROM dbo.dbENC4 FIE " & _
                "INNER JOIN dbo.dbDET4 FID ON FIE.NUM_DOC = FID.NUM_DOC " & _
                "WHERE (FIE.cve6 = '" & vTIPO_TRABAJADOR.Replace("'", "''") & "') AND (CONVERT (int,FID.cve9) = '" & vDiferenciaAnios & "')" & _
                "ORDER BY FIE.cve6, CONVERT (int,FID.cve9)"
                Dim table = ExecuteDatatable(sql, gCONFIG.CONN_STRING_BOOK)

                Dim vPORCENTAJE_PRIMA As Double

                Dim rowTopRecord As DataRow

                ' When no row matches, the percentage stays zero, so the non-captured path yields
                ' a zero premium.
                If table.Rows.Count > 0 Then
                    rowTopRecord = table.Rows(0)
                    ' A DBNull percentage becomes the string "0", which converts to 0 on
                    ' assignment to the Double.
                    vPORCENTAJE_PRIMA = IIf(Not IsDBNull(rowTopRecord("porcentaje_prima")), rowTopRecord("porcentaje_prima"), "0")
                End If

                Dim vPORCENTAJE As Double
                vPORCENTAJE = vPORCENTAJE_PRIMA / 100

                Dim vPERIODO_ANUAL As Double
                ' Annual exemption limit is 15 times the base. Example: a base of 100 gives 1500.
                vPERIODO_ANUAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                ' When captured: Cap1 days × wage × the looked-up percentage; else the amount in
                ' Cap2; else Cap3 as a percentage of the 20 plus 20A vacation totals; else zero.
                ' When not captured: the vacation totals × the looked-up percentage. Example:
                ' 20.Total 2100, 20A 0 and 25% give 525.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * vPORCENTAJE
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * vPORCENTAJE
                End If

                ' Remaining exemption room equals the annual limit minus EX21 accumulated this
                ' year. At year start, the full limit is used instead. Negative room is clamped to
                ' zero. Example: limit 1500 and accumulated 1200 leave 300. A premium of 525 then
                ' gives Exento 300, Gravado 225 and PGR1 +225.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Dim vCONCEPTO_EXEN = mCONCEPTOSANUALES.Item("EX21")
                    Dim vPERIODO_ACTUAL As Double

                    If mPERIODO.IsAnioInicio Then
                        vPERIODO_ACTUAL = vPERIODO_ANUAL
                    Else
                        vPERIODO_ACTUAL = vPERIODO_ANUAL - vCONCEPTO_EXEN.AcumuladoAnual
                    End If

                    If vPERIODO_ACTUAL < 0 Then
                        vPERIODO_ACTUAL = 0
                    End If

                    ' When room equals Total, the else branch runs and yields the same full
                    ' exemption.
                    If vPERIODO_ACTUAL > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = vPERIODO_ACTUAL
                        .Item("PGR1").Total += .Item("21").Total - vPERIODO_ACTUAL
                        .Item("21").Exento = vPERIODO_ACTUAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    End If

                Else

                    ' Without annual data, the whole annual limit is applied to this period alone.
                    ' A zero or negative Total falls to the fully exempt branch.
                    If vPERIODO_ANUAL < .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = vPERIODO_ANUAL
                        .Item("PGR1").Total += .Item("21").Total - vPERIODO_ANUAL
                        .Item("21").Exento = vPERIODO_ANUAL
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If

                ' Exempt amount is added to the EXEN accumulator.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary vacation premium. It is computed only in the period whose range contains this
    ''' year's anniversary of the entry date. Vacation days and percentage come from
    ''' dbTIPOSINTEGRACION by worker type and service year. Exemption then follows the same
    ''' annual-limit rules as the proportional method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vANTIGUEDAD As Double
            Dim vVACACIONES_DISFRUTADAS As Integer = 0
            Dim vPORCENTAJE_PRIMA As Integer = 0

            With mCONCEPTOS
                Dim vPERIODO_ANUAL As Double
                vPERIODO_ANUAL = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                Dim vFECHA_INGRESO As DateTime

                ' A Date equal to its default (midnight, no day set) is treated as no entry date,
                ' so FechaAlta is used.
                vFECHA_INGRESO = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                'Condicion de que la fecha de ingreso sea menor a la fecha inicial del periodo
                If vFECHA_INGRESO < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= CDate(vFECHA_INGRESO.Day.ToString & "/" & vFECHA_INGRESO.Month.ToString & "/" & DateTime.Now.Year) And mPERIODO.FechaFinal >= CDate(vFECHA_INGRESO.Day.ToString & "/" & vFECHA_INGRESO.Month.ToString & "/" & DateTime.Now.Year) Then

                    Dim row() As DataRow

                    ' Service year equals truncated years from entry to two months before the
                    ' period start, plus one. Example: 1500 days gives 4.1, which becomes 4, then
                    ' 5.
                    vANTIGUEDAD = DateDiff(DateInterval.Day, vFECHA_INGRESO, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    vANTIGUEDAD = Decimal.Truncate(vANTIGUEDAD)
                    vANTIGUEDAD = vANTIGUEDAD + 1

                    ' DataTable filter on worker type and service year. Both are compared as
                    ' quoted text.
                    row = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vANTIGUEDAD & "'")

                    ' When no row matches, days and percentage stay zero, so the premium is zero.
                    If row.Length > 0 Then
                        vVACACIONES_DISFRUTADAS = row(0).Item("dias_vacaciones")
                        vPORCENTAJE_PRIMA = row(0).Item("porcentaje_prima")

                    End If

                    ' Example: 12 days, wage 400 and 25% give 12 × 400 × 0.25 = 1200.
                    .Item("21").Total = vVACACIONES_DISFRUTADAS * mTRABAJADOR.SueldoDiario * (vPORCENTAJE_PRIMA / 100)

                    'VERIFICACION

                    If Not mCONCEPTOSANUALES Is Nothing Then

                        ' Same remaining-room exemption as the proportional method, based on this
                        ' year's accumulated EX21.
                        Dim vCONCEPTO_EXEN = mCONCEPTOSANUALES.Item("EX21")
                        Dim vPERIODO_ACTUAL As Double

                        If mPERIODO.IsAnioInicio Then
                            vPERIODO_ACTUAL = vPERIODO_ANUAL
                        Else
                            vPERIODO_ACTUAL = vPERIODO_ANUAL - vCONCEPTO_EXEN.AcumuladoAnual
                        End If

                        If vPERIODO_ACTUAL < 0 Then
                            vPERIODO_ACTUAL = 0
                        End If

                        If vPERIODO_ACTUAL > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = vPERIODO_ACTUAL
                            .Item("PGR1").Total += .Item("21").Total - vPERIODO_ACTUAL
                            .Item("21").Exento = vPERIODO_ACTUAL
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If

                    Else
                        ' Without annual data, the full annual limit caps this period's exemption.
                        If vPERIODO_ANUAL < .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = vPERIODO_ANUAL
                            .Item("PGR1").Total += .Item("21").Total - vPERIODO_ANUAL
                            .Item("21").Exento = vPERIODO_ANUAL
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If
                    End If
                End If
                ' Runs even outside the anniversary period, adding whatever EX21 currently holds
                ' to EXEN.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured vacation premium: Cap1 days × wage × Cap2 percent, which needs both nonzero;
    ''' otherwise the fixed amount Cap3. It is fully taxable and never touches EX21. Example:
    ''' Cap1=6, wage 300 and Cap2=25 give 450.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If

                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus uses the first nonzero captured amount and counts it all as taxable.
    ''' All-zero inputs keep the prior Total.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Transport voucher: Cap1 is a rate multiplied by the DVIG plus DPEND day totals, so those
    ''' concepts must already be computed. Otherwise Cap2 or Cap3 is used as an amount. Example:
    ''' Cap1=50 with 14 and 1 days gives 750. When not captured, the prior Total is kept and still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_23_TRASNVALE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then
                    If .Item("23").Cap1 <> 0 Then
                        .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                    ElseIf .Item("23").Cap2 <> 0 Then
                        .Item("23").Total = .Item("23").Cap2
                    ElseIf .Item("23").Cap3 <> 0 Then
                        .Item("23").Total = .Item("23").Cap3
                    Else
                        .Item("23").Total = 0
                    End If
                End If


                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed compensation uses the first nonzero of Cap1, Cap2 and Cap3, all taxable. All-zero
    ''' inputs keep the prior Total.
    ''' </summary>
    Public Function p_24_COMPENSACION_FIJA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If

                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_COMPENSACION_FIJA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero selection for concept 24A. The whole amount goes to PGR1 and Gravado,
    ''' with Exento zero.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If

                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
