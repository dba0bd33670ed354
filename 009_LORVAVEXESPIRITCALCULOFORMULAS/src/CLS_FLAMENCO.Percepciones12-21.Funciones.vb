' Computes payroll perception concepts for one worker, each method reading captured values (Cap1,
' Cap2, Cap3, Capturado) from an item of the concept collection and writing its Total, Exento and
' Gravado back to that same item. Methods change shared accumulator items in place: most add their
' taxable total to PGR1, and some add exempt parts to EXEN, EX17, EX19 or EX21. Exempt caps are
' built from daily amounts in gPARAMS02, choosing UMA_Diario or SalarioMinimoDf per concept.
' Several methods read results of others (DIAS, 20, 20A), so the caller must run them in an order
' where those are already computed. Errors are shown in a message box, and only the prima
' vacacional dispatcher rethrows.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The first nonzero of Cap1, Cap2, Cap3 becomes the total; if all three are zero,
            ' Total keeps whatever it held before and that value is still added to PGR1.
            With mCONCEPTOS
                If .Item("12").Cap1 <> 0 Then
                    .Item("12").Total = .Item("12").Cap1
                ElseIf .Item("12").Cap2 <> 0 Then
                    .Item("12").Total = .Item("12").Cap2
                ElseIf .Item("12").Cap3 <> 0 Then
                    .Item("12").Total = .Item("12").Cap3
                End If

                ' PGR1 is a running sum shared by every concept in the run, so calling this twice
                ' for the same worker adds the amount twice.
                .Item("PGR1").Total += .Item("12").Total
                ' The whole amount is taxed: Exento is forced to 0, so Gravado equals Total.
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Same first-nonzero capture rule and fully taxed treatment as concept 12, applied to
            ' item 13.
            With mCONCEPTOS
                If .Item("13").Cap1 <> 0 Then
                    .Item("13").Total = .Item("13").Cap1
                ElseIf .Item("13").Cap2 <> 0 Then
                    .Item("13").Total = .Item("13").Cap2
                ElseIf .Item("13").Cap3 <> 0 Then
                    .Item("13").Total = .Item("13").Cap3
                End If

                .Item("PGR1").Total += .Item("13").Total
                .Item("13").Exento = 0
                .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_13A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Same first-nonzero capture rule and fully taxed treatment as concept 12, applied to
            ' item 13A.
            With mCONCEPTOS
                If .Item("13A").Cap1 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap1
                ElseIf .Item("13A").Cap2 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap2
                ElseIf .Item("13A").Cap3 <> 0 Then
                    .Item("13A").Total = .Item("13A").Cap3
                End If

                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_13A_GRATIFICACION_ESPECIAL_() : " & ex.Message)
        End Try
    End Function
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim RETROACTIVO_GRAVADO As Double
                Dim RETROACTIVO_EXENTO As Double
                ' Cap1 holds the taxed part and Cap2 the exempt part; both are read independently,
                ' not as alternatives, e.g. Cap1 500 and Cap2 200 give Total 700, with 500 added
                ' to PGR1 and 200 to EXEN.
                If .Item("14").Cap1 <> 0 Then
                    RETROACTIVO_GRAVADO = .Item("14").Cap1
                End If
                If .Item("14").Cap2 <> 0 Then
                    RETROACTIVO_EXENTO = .Item("14").Cap2
                End If
                .Item("14").Total = RETROACTIVO_GRAVADO + RETROACTIVO_EXENTO
                .Item("PGR1").Total += RETROACTIVO_GRAVADO
                .Item("EXEN").Total += RETROACTIVO_EXENTO
                .Item("14").Exento = RETROACTIVO_EXENTO
                .Item("14").Gravado = RETROACTIVO_GRAVADO

            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Total is Cap1 days times twice the daily wage, e.g. 3 days at 400 give 2400;
                ' when captured with Cap1 zero the total is explicitly reset to 0.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' Fully taxed like concept 12: the whole total goes to PGR1 and Exento stays 0.
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            ' Same first-nonzero capture rule as concept 12, applied to item 16.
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
    Public Function p_17B_FESTIVOTRABAJADOCAPTURADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The daily base for the exempt cap is UMA when the concept's AplicaUma text is
                ' exactly "SI", otherwise the minimum wage parameter.
                Dim SueldoMinimoDia As Double = IIf(.Item("17B").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Only a captured value replaces Total and feeds PGR1; otherwise Total keeps the
                ' value already set on the item and is split below without touching PGR1.
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                    .Item("PGR1").Total += .Item("17B").Total
                End If

                ' Exento and Gravado are cleared first so a zero total leaves both at 0 instead of
                ' stale values.
                .Item("17B").Exento = 0
                .Item("17B").Gravado = 0

                If .Item("17B").Total <> 0 Then
                    ' Half the total is exempt, capped at 5 daily bases when Cap1 is below 2 and
                    ' at 10 otherwise, e.g. Total 1200, base 100, Cap1 1: half is 600, above the
                    ' cap of 500, so Exento 500 and Gravado 700.
                    If .Item("17B").Cap1 < 2 Then
                        If (.Item("17B").Total / 2) > SueldoMinimoDia * 5 Then
                            .Item("17B").Exento = SueldoMinimoDia * 5
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If
                    Else
                        If (.Item("17B").Total / 2) > SueldoMinimoDia * 10 Then
                            .Item("17B").Exento = SueldoMinimoDia * 10
                        Else
                            .Item("17B").Exento = (.Item("17B").Total / 2)
                        End If
                    End If
                    .Item("EX17").Total += .Item("17B").Exento

                    .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVOTRABAJADOCAPTURADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs the stored procedure sp_CAL_Get_No_Prima_ for the worker key and returns the cap1
    ''' column of the first row as a Double, or 0 when no row comes back.
    ''' </summary>
    Public Function Get_No_Primas_(ByVal clave_trabajador As String)
        Dim dt As New DataTable

        Dim No_Primas As Double

        Try
            Using cn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
            cn.Open()

            Dim cmd As New SqlCommand
            cmd.Connection = cn
            ' CommandTimeout is in seconds, so this allows a very long-running procedure before
            ' failing.
            cmd.CommandTimeout = 30000
            cmd.CommandType = CommandType.StoredProcedure

            cmd.CommandText = "sp_CAL_Get_No_Prima_"
            cmd.Parameters.Add("@clave_trabajador", CObj(clave_trabajador))

            Dim da_no_prima As New SqlDataAdapter(cmd)

            da_no_prima.Fill(dt)

            If dt.Rows.Count > 0 Then
                ' CDbl throws if cap1 is DBNull, and the catch block then only shows a message.
                No_Primas = CDbl(dt.Rows(0).Item("cap1"))
            End If

            ' Returning inside Using still disposes the connection, which closes it.
            Return No_Primas
            End Using

        Catch ex As Exception
            MessageBox.Show("Get_No_Primas_: " & ex.Message)
        End Try
    End Function
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' The concept is processed when either capture field is nonzero or it is
                    ' flagged captured; Cap2 takes priority over Cap1.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' The Cap2 path skips the worker-type, department, position and rest-day
                        ' exclusions that the Cap1 path applies.
                        If .Item("19").Cap2 <> 0 Then
                            'Calcular por Capturado (Días)
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            Dim SueldoMinimoDia As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > SueldoMinimoDia * .Item("19").Cap2 Then
                                ' EX19 is assigned, not accumulated, so it holds only this
                                ' concept's exempt amount.
                                .Item("EX19").Total = SueldoMinimoDia * .Item("19").Cap2
                                .Item("19").Exento = SueldoMinimoDia * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            ' Each exclusion list is matched as ",key,", so an entry only matches
                            ' when a comma sits on both sides of it, including the first and last
                            ' entries.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                ' On any exclusion the concept is marked not captured and the
                                ' method returns at once, leaving Total, Exento and EX19 as they
                                ' were.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Workers whose first or second rest day is "DOMINGO" are excluded in
                            ' the same way.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            Else
                                'Calcular por Capturado (Días)
                                .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                                Dim SueldoMinimoDia As Double = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Item("19").Total > SueldoMinimoDia * .Item("19").Cap1 Then
                                    .Item("EX19").Total = SueldoMinimoDia * .Item("19").Cap1
                                    .Item("19").Exento = SueldoMinimoDia * .Item("19").Cap1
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
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' Priority is Cap1 as days, then Cap2 as a fixed amount, then the days already
                    ' computed in DIAS.Total; if none apply, Total keeps its prior value.
                    If .Item("20").Cap1 <> 0 Then

                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' The captured days are copied into DIAS.Cap1 for use by other concepts.
                        .Item("DIAS").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2
                    ElseIf .Item("DIAS").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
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
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' When captured, Cap1 is a number of days, and its value, zero included, is
                ' written into DIAS.Cap1; when not captured, the total comes from DIAS.Total days,
                ' which must already be computed.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                End If
                ' Fully taxed: the whole amount goes to PGR1 and Exento stays 0.
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            ' TipoPrimaVacacional "P" selects the proportional method, "A" the
                            ' anniversary method and "C" the captured one; any other value leaves
                            ' concept 21 untouched.
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
            ' This method rethrows after showing the message, so the caller's run is stopped as
            ' well.
            Throw
        End Try

    End Function
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim c As CLS_CONCEPTO
                ' The exemption limit for the year is 15 daily bases of UMA or minimum wage, e.g.
                ' a base of 100 gives 1500.
                Dim Tope_Exento As Double = IIf(.Item("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15))

                ' Captured values work in order: Cap1 as days at 25% of the daily wage, Cap2 as an
                ' amount, Cap3 as a percentage of the vacation totals; uncaptured uses 25% of
                ' items 20 plus 20A, so those must be computed first.
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                End If

                ' EX21 is reset on each call, so it reflects only this period's exempt amount, and
                ' a zero or negative total leaves it at 0.
                .Item("EX21").Total = 0
                If .Item("21").Total > 0 Then

                    Dim Exento_AGSANO As Double
                    If Not mCONCEPTOSANUALES Is Nothing Then

                        ' The remaining exemption is the yearly limit minus EX21's annual
                        ' accumulation, or the full limit at the start of the year, and is floored
                        ' at 0, e.g. limit 1500 with 1000 accumulated leaves 500.
                        c = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            Exento_AGSANO = Tope_Exento
                        Else
                            ' The comparison is made on the string forms of the two values; when
                            ' they are equal, nothing remains exempt.
                            If Tope_Exento.ToString = c.AcumuladoAnual.ToString Then
                                Exento_AGSANO = 0
                            Else
                                Exento_AGSANO = Tope_Exento - c.AcumuladoAnual
                            End If
                        End If
                        If Exento_AGSANO < 0 Then
                            Exento_AGSANO = 0
                        End If

                        If Exento_AGSANO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        ElseIf Exento_AGSANO > 0 Then
                            .Item("EX21").Total = Exento_AGSANO
                            .Item("PGR1").Total += .Item("21").Total - Exento_AGSANO
                            .Item("21").Exento = Exento_AGSANO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If
                    Else
                        ' Without annual data the full limit applies to this period, e.g. Total
                        ' 1000 under 1500 is fully exempt, while 2000 gives Exento 1500 and
                        ' Gravado 500.
                        If Tope_Exento > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = Tope_Exento
                            .Item("21").Exento = Tope_Exento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function




End Class
