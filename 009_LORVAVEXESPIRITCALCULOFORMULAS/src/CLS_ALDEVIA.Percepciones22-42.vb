' Computes payroll earning concepts for one worker and one period by writing Total, Exento and
' Gravado into the shared CLS_COLLECTION_CONCEPTOS passed to each method, rather than returning a
' value. Amounts come from captured values Cap1–Cap3, from the worker's row in the global
' gdtDATOsEXTRAS table matched on Clave, or from formulas over the worker's daily salary and
' gPARAMS02 parameters. Several methods read the Totals of concepts such as DVIG, DIASF, RETA,
' DVAC and SEPD, so those must be computed first. Several methods also add into the running
' accumulators PGR1, PGR2 or PGR3, so each should run once per calculation.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured concept 22 takes Cap1. Otherwise it takes bono_productividad from the worker's
    ''' extra-data row, applied only for the period and worker combinations tested below. Unlike
    ''' concepts 23 and 24, it adds nothing to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim VR_PROD As Double
                If .Item("22").Capturado = True Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    VR_PROD = 0
                    Dim oX() As DataRow
                    ' Only the first matching row is used. With no row, VR_PROD stays 0.
                    oX = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                    If oX.Length > 0 Then
                        VR_PROD = IIf(Not IsDBNull(oX(0).Item("bono_productividad")), oX(0).Item("bono_productividad"), 0)
                    End If
                    ' For periods whose Categoria does not start with "Q", and for any worker and
                    ' sequence pair not listed, Total is not assigned here and keeps whatever
                    ' value it already held.
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        If mPERIODO.SecuenciaActual = 2 Then
                            If mTRABAJADOR.Clave.Trim = "000006" Or mTRABAJADOR.Clave.Trim = "000199" Or mTRABAJADOR.Clave.Trim = "000307" Then
                                .Item("22").Total = VR_PROD
                            End If
                        End If
                        If mPERIODO.SecuenciaActual = 1 AndAlso mTRABAJADOR.Clave.Trim = "000302" Then
                            .Item("22").Total = VR_PROD
                        End If
                    End If
                End If
                ' Exento is fixed at 0, so the whole Total is taxable.
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so any concept values set before the failure
            ' remain in the collection.
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim CAMBIAR_A_VALE_MENSUAL As Double
                ' Any Categoria not starting with "S" uses 15 days. The amount is treated as
                ' covering this many days and is prorated by DVIG's Total. For example, 1500 in a
                ' 15-day period with DVIG 13 gives 1500 / 15 * 13 = 1300.
                Dim DIAS_DENTRO_DEL_MES As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)

                '-----------------------------------------------------------------------------
                If .Item("23").Capturado = True Then
                    ' A captured Cap1 of 0 leaves Total untouched rather than setting it to 0.
                    If .Item("23").Cap1 <> 0 Then
                        .Item("23").Total = .Item("23").Cap1 / DIAS_DENTRO_DEL_MES * .Item("DVIG").Total
                    End If
                Else
                    Dim oX() As DataRow

                    '-------- Especial
                    oX = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                    ' When the worker has no extra-data row, Total also keeps its previous value.
                    If oX.Length > 0 Then
                        CAMBIAR_A_VALE_MENSUAL = IIf(Not IsDBNull(oX(0).Item("vales_despensa")), oX(0).Item("vales_despensa"), 0)
                        CAMBIAR_A_VALE_MENSUAL = CAMBIAR_A_VALE_MENSUAL / DIAS_DENTRO_DEL_MES
                        .Item("23").Total = CAMBIAR_A_VALE_MENSUAL * .Item("DVIG").Total
                    End If
                End If

                '--------------------------------------------------------
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total
                '--------------------------------------------------------

                .Item("23").Exento = 0
                ' PGR1 has already received the full Total just above, whichever branch set it.
                ' With Exento 0, Gravado equals Total.
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 wins, regardless of Capturado. If all three are 0,
    ''' the existing Total is kept. The full Total is then added to PGR1 and is entirely taxable.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero selection and PGR1 accumulation as concept 24, applied to 24A.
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
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero selection as concept 24; the full Total goes to PGR1 and is
    ''' taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero selection as concept 24; the full Total goes to PGR1 and is
    ''' taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 from days times daily salary and splits it into an exempt part, capped
    ''' by a yearly limit, and a taxable excess. The exempt part is stored in EX30 and the excess is
    ''' added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        ' A captured Cap1 is a number of days multiplied by the daily salary, so
                        ' 15 days at 200 gives 3000. Cap2 is taken as a finished amount.
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The uncaptured branch also reads Cap1 as days, so whatever Cap1 already
                    ' holds drives the amount.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End With

            '------------------------------
            With mCONCEPTOS
                '-------- EXENTO
                Dim EXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30.0, gPARAMS02.SalarioMinimoDf * 30.0)
                ' The limit is 30 days of UMA_Diario or SalarioMinimoDf, less the exempt amount
                ' already accumulated this year in EX30, floored at 0. For example, UMA_Diario 100
                ' gives 3000, and with 1000 accumulated the limit is 2000.
                EXENTO = EXENTO - mANUALES.Item("EX30").AcumuladoAnual
                EXENTO = IIf(EXENTO < 0, 0, EXENTO)

                '----------------------------------------
                If .Item("30").Total > EXENTO Then
                    ' Continuing the example, a Total of 2500 puts 2000 in EX30 and Exento, adds
                    ' the 500 excess to PGR2 and leaves Gravado at 500.
                    .Item("EX30").Total = EXENTO

                    '----------------------------------
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' At or below the limit everything is exempt, so PGR2 receives 0 and Gravado
                    ' is 0.
                    .Item("EX30").Total = .Item("30").Total

                    '---------------------------------
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 30 in proportion to the days worked up to FechaBaja, then applies the same
    ''' exempt and taxable split as p_30_AGUINALDO_. Unlike that method, a captured Cap1 here is an
    ''' amount, not a number of days.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '------------------------------------------
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    '-------- REGLA CORPORATIVA : SI INGRESO DESPUES DE ENERO, SE LE PAGA DESDE SU FECHA DE ALTA

                    Dim WrnFechaInicial As Date = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)   ' ENERO DEL ANIO DE BAJA
                    ' The year comes from the termination date, so the start date is January 1
                    ' of the year the worker left. A hire date on or after Jan 1
                    ' replaces it.
                    If mTRABAJADOR.FechaIngreso >= WrnFechaInicial Then
                        WrnFechaInicial = mTRABAJADOR.FechaIngreso
                    End If
                    ' Counts absence rows dated from the start date to FechaBaja inclusive with
                    ' tipo_ausentismo F, P, X or S, one day per row. If GetAusentismos returns
                    ' Nothing, the count stays 0.
                    Dim ocDt As DataTable = mTRABAJADOR.GetAusentismos
                    Dim RD_Inasistencia As Integer = 0
                    If Not ocDt Is Nothing Then
                        Dim oCri As String = "(fecha_ausentismo>=#" & Format(WrnFechaInicial, "MM/dd/yyyy") & "#)" & " AND " & "(fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#)" & " AND " & "(tipo_ausentismo IN ('F','P','X','S'))"
                        RD_Inasistencia = ocDt.Select(oCri).Length
                    End If


                    ' DateDiff excludes the end date, so absences are subtracted and 1 is added to
                    ' count FechaBaja itself. A FechaBaja before the start date gives 0. For
                    ' example, Jan 1 to Mar 31 of a non-leap year gives 89, minus 2 absences, plus
                    ' 1, for 88 days.
                    Dim WrnTotalDias As Integer = DateDiff(DateInterval.Day, WrnFechaInicial, mTRABAJADOR.FechaBaja)
                    WrnTotalDias = WrnTotalDias - RD_Inasistencia
                    If mTRABAJADOR.FechaBaja >= WrnFechaInicial Then
                        WrnTotalDias = WrnTotalDias + 1   ' ESTO ES PARA QUE TOME EN CUENTA EL DIA DE BAJA
                    Else
                        WrnTotalDias = 0
                    End If

                    ' PrestacionAguinaldo is spread over 365 days. With 15 and 88 days, Cap1
                    ' becomes 15 / 365 * 88 ≈ 3.6164 days, and at a daily salary of 200 Total
                    ' becomes ≈ 723.29.
                    Dim PTU_DIAS As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                    Dim Dias As Integer = WrnTotalDias
                    Dim Total = PTU_DIAS * Dias * mTRABAJADOR.SueldoDiario

                    ' Cap1 is overwritten with the proportional days, so later reads of Cap1 see
                    ' days rather than the captured value.
                    .Item("30").Cap1 = PTU_DIAS * Dias
                    .Item("30").Total = Total
                End If

                ' The limit is 30 days of UMA or minimum wage, less EX30's annual accumulation,
                ' floored at 0. Any excess over it is added to PGR2.
                Dim EXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30.0, gPARAMS02.SalarioMinimoDf * 30.0)
                EXENTO = EXENTO - mANUALES.Item("EX30").AcumuladoAnual
                EXENTO = IIf(EXENTO < 0, 0, EXENTO)

                '----------------------------------------
                If .Item("30").Total > EXENTO Then
                    .Item("EX30").Total = EXENTO
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    '---------------------------------
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 31 is set only when captured, from the first non-zero Cap or else 0. An uncaptured
    ''' concept keeps its existing Total.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' The limit is 15 days of UMA_Diario or SalarioMinimoDf and, unlike concept 30, is
                ' not reduced by any annual accumulation. For example, UMA 100 gives 1500, so a
                ' Total of 2000 puts 1500 in EX31 and Exento and adds 500 to PGR3 as Gravado.
                Dim EXENTO As Double = IIf(mCONCEPTOS.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15.0, gPARAMS02.SalarioMinimoDf * 15.0)
                '----------------------------------------
                If .Item("31").Total > EXENTO Then
                    .Item("EX31").Total = EXENTO
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' At or below the limit the whole amount is exempt and PGR3 receives 0.
                    .Item("EX31").Total = .Item("31").Total
                    '---------------------------------
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero selection as concept 24; the full Total is added to PGR1 and is
    ''' taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-non-zero selection as concept 24; the full Total is added to PGR1 and is
    ''' taxable.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total takes Cap1, then Cap2, else 0. When uncaptured, Total is kept. The full
    ''' Total goes into PGR2 rather than PGR1 and is entirely taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total takes the first non-zero Cap, else 0. Otherwise it takes p_puntualidad
    ''' from extra data, which is forfeited when DIASF or RETA has a positive Total, so both must be
    ''' computed first. Nothing is added to a PGR accumulator.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS.Item("40")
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
                        Dim Y As Double

                        '-------- Especial
                        Dim oX() As DataRow
                        oX = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                        If oX.Length > 0 Then
                            ' If no row matches, Y keeps its default of 0, so Total becomes 0.
                            Y = IIf(Not IsDBNull(oX(0).Item("p_puntualidad")), oX(0).Item("p_puntualidad"), 0)
                        End If

                        If mCONCEPTOS.Item("DIASF").Total > 0 Or mCONCEPTOS.Item("RETA").Total > 0 Then
                            Y = 0
                        End If

                        .Total = Y
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as concept 40 but reads p_asistencia. Only a positive DIASF Total
    ''' cancels it; RETA is not checked.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS.Item("41")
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
                        Dim Y As Double

                        '-------- Especial
                        Dim oX() As DataRow
                        oX = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                        If oX.Length > 0 Then
                            Y = IIf(Not IsDBNull(oX(0).Item("p_asistencia")), oX(0).Item("p_asistencia"), 0)
                        End If

                        If mCONCEPTOS.Item("DIASF").Total > 0 Then
                            Y = 0
                        End If

                        .Total = Y
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is Cap1, and EX42, Exento and Gravado are not touched in that branch.
    ''' Otherwise the amount is computed from salary, period days and a cap.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        If mCONCEPTOS.Item("42").Capturado = True Then
                            mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        Else
                            ' A is a cap: the base daily value (UMA_Diario when AplicaUma is "SI",
                            ' else SalarioMinimoDf) times 30.4166 * 10 * 0.13, halved. For a base
                            ' of 100 this gives 1977.079.
                            Dim A As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4166 * 10 * 0.13
                            A = A / 2

                            Dim B As Integer = mPERIODO.Dias
                            ' C sums the Totals of DVIG, DVAC and SEPD, which must already be
                            ' computed. Assigning the sum to an Integer rounds any fractional
                            ' total.
                            Dim C As Integer = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                            ' D is FondoAhorroSp when TipoTrabajador starts with "S", and
                            ' FondoAhorroCp otherwise.
                            Dim D As Double = If(Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S", gPARAMS02.FondoAhorroSp, gPARAMS02.FondoAhorroCp)

                            ' The full-period contribution is tested against the cap. With A =
                            ' 1977.079, B = 15 and D = 0.10, a salary of 500 gives 750, under the
                            ' cap, so TOTAL = 500 * 0.10 * 13 = 650 for C = 13. A salary of 2000
                            ' gives 3000, over the cap, so TOTAL = 1977.079 / 15 * 13 ≈ 1713.47.
                            Dim TOTAL As Double = mTRABAJADOR.SueldoDiario * B * D

                            If TOTAL <= A Then
                                TOTAL = mTRABAJADOR.SueldoDiario * D * C
                            Else
                                TOTAL = (A / B) * C
                            End If

                            ' The whole amount is exempt: EX42 and Exento equal TOTAL and Gravado
                            ' is 0. Nothing is added to a PGR accumulator.
                            mCONCEPTOS.Item("42").Total = TOTAL
                            mCONCEPTOS.Item("EX42").Total = TOTAL
                            mCONCEPTOS.Item("42").Exento = TOTAL
                            mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

End Class
