' Computes earning concepts for one worker and payroll period by reading and writing entries of a
' shared concept collection keyed by code, such as "21", "EX21" and "PGR1". Most methods first
' settle a concept's Total from captured values (Cap1, Cap2, Cap3) or from the daily salary, then
' split it into Exento and Gravado. Taxed amounts are added with += to the group accumulators
' PGR1, PGR2 and PGR3, and the anniversary premium adds its exempt part to EXEN, so each method
' must run once per calculation or its amount is counted again. Exemption ceilings are a number of
' days times the UMA or minimum-wage daily value from gPARAMS02, reduced in some methods by what
' the annual collection already accumulated. Exceptions are caught and shown in a MessageBox, so
' the calculation continues with whatever values were already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Pays the vacation premium only when the payment window contains the worker's anniversary,
    ''' sizes it from the seniority table, and caps the exempt part at 15 daily units less the
    ''' exemption already taken this year under EX21.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Both stay 0 when no seniority row matches, which makes the calculated premium 0.
        Dim lngDias As Integer = 0
        Dim lng_porcentaje As Integer = 0

        Try
            With mCONCEPTOS
                ' IIf evaluates both products and the flag only selects one, so the exemption
                ' ceiling is 15 days of UMA or of minimum wage.
                Dim Exen As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A Date compared with Nothing is compared with its default value, so an unset
                ' FechaIngreso falls back to FechaAlta.
                Dim FechaIngre As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dim FechaAniv As String
                Dim dias As Double

                ' A hire date of February 29 is moved to February 28 in a non-leap period year, so
                ' the anniversary text built below is a real date.
                If mPERIODO.IsBisiesto = False And FechaIngre.Day.ToString = "29" And FechaIngre.Month.ToString = "2" Then
                    FechaIngre = FechaIngre.AddDays(-1)
                End If

                ' Builds the anniversary in the period's year as day/month/year text, which CDate
                ' parses below.
                FechaAniv = FechaIngre.Day.ToString & "/" & FechaIngre.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                'PERIODOS MENSUALES O BIMESTRALES
                Dim serMes As DateTime
                Dim serMesF As DateTime
                ' Nothing for a Boolean is False, so if the frequency code is none of PA, IM or FM
                ' no calculated premium is paid.
                Dim pagoPRIMA As Boolean = Nothing

                ' "PA": the window is the payroll period itself, and any period may pay.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    serMes = mPERIODO.FechaInicial
                    serMesF = mPERIODO.FechaFinal
                    pagoPRIMA = True
                End If

                'PRIMER MES DEL PERIODO
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    ' "IM"/"FM": the window is the whole accumulation month, but only its first
                    ' (IM) or last (FM) period pays, so the month pays once.
                    serMes = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                    serMesF = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                    If mPERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        pagoPRIMA = True
                    End If

                    If mPERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        pagoPRIMA = True
                    End If
                End If

                ' A captured concept skips the calculation and takes Cap2 as the amount.
                If .Item("21").Capturado Then
                    .Item("21").Total = .Item("21").Cap2
                ElseIf pagoPRIMA = True And FechaIngre < serMes And serMes <= CDate(FechaAniv) And _
                        serMesF >= CDate(FechaAniv) Then
                    ' Pays only when hiring is strictly before the window and the anniversary
                    ' falls inside it. Years of service are counted to two months before the
                    ' period start, truncated, plus one. Example: hired 10/03/2018, period
                    ' starting 01/03/2024 gives 2123 days to 01/01/2024, 2123/365 = 5.8, truncated
                    ' to 5, so the 6th anniversary row is looked up.
                    dias = DateDiff(DateInterval.Day, FechaIngre, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    dias = System.Decimal.Truncate(dias)
                    dias = dias + 1
                    ' The seniority is compared as text against the antiguedad column, and only
                    ' the first matching row is used.
                    Dim FieldsT As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & dias & "'")
                    If FieldsT.Length > 0 Then
                        lngDias = FieldsT(0)("dias_vacaciones")
                        lng_porcentaje = FieldsT(0)("porcentaje_prima")
                    End If
                    ' Example: 12 vacation days, daily salary 500 and 25 percent give 12 * 500 *
                    ' 0.25 = 1500.
                    .Item("21").Total = lngDias * mTRABAJADOR.SueldoDiario * (lng_porcentaje / 100)
                End If 'capturado

                ' With a zero total nothing is split, and EX21 keeps whatever it held, which is
                ' still added to EXEN below.
                If .Item("21").Total <> 0 Then
                    ' With annual data the exemption is what remains of the yearly ceiling.
                    ' Without it the ceiling applies to this payment alone.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Dim I_CONCEPTOS As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        Dim dblExento As Double
                        ' In the first period of the year, earlier accumulation is ignored and the
                        ' full ceiling is available.
                        If mPERIODO.IsAnioInicio() Then
                            dblExento = Exen
                        Else
                            ' Comparing as text makes equal values give exactly 0 remaining
                            ' instead of a tiny floating difference.
                            If Exen.ToString.Trim = I_CONCEPTOS.AcumuladoAnual.ToString.Trim Then
                                dblExento = 0
                            Else
                                dblExento = Exen - I_CONCEPTOS.AcumuladoAnual
                            End If
                        End If
                        ' Example: ceiling 1500 with 1000 accumulated leaves 500. A total of 800
                        ' splits into 500 exempt and 300 taxed, while a total of 400 is fully
                        ' exempt.
                        If dblExento < 0 Then dblExento = 0
                        If dblExento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf dblExento > 0 Then
                            .Item("EX21").Total = dblExento
                            .Item("21").Exento = dblExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf dblExento = 0 Then
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If .Item("21").Total > Exen Then
                            .Item("EX21").Total = Exen
                            .Item("21").Exento = Exen
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If

                ' Adds this payment's exempt part to the overall exempt accumulator. Calling the
                ' method twice counts it twice.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            ' The error is only displayed. Concepts already written keep their values and the
            ' caller continues.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured vacation premium: Cap1 days times the daily salary times a Cap2 percentage, or the
    ''' flat amount Cap3 when either Cap1 or Cap2 is zero. It is fully taxed.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' When the concept is not captured, or all applicable caps are zero, Total keeps
                ' its previous value.
                If .Item("21A").Capturado Then
                    If (.Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0) Then
                        .Item("21A").Total = (.Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100))
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If

                ' Added to PGR1 whether or not the concept was captured.
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2, Cap3 as the amount without checking Capturado. If
    ''' all are zero, Total is left unchanged. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' PGR1 accumulates with +=, so this must run once per calculation.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first non-zero capture rule as p_22, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2
                ElseIf .Item("23").Cap3 <> 0 Then
                    .Item("23").Total = .Item("23").Cap3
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
    ''' Same first non-zero capture rule, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first non-zero capture rule, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Same first non-zero capture rule, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount. The whole total is exempt, and neither PGR1 nor EXEN is
    ''' touched.
    ''' </summary>
    Public Function p_28I_Concepto28I_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("28I").Capturado = True Then
                    .Item("28I").Total = .Item("28I").Cap1
                End If

                .Item("28I").Exento = .Item("28I").Total
                .Item("28I").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_28I_Concepto28I_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first non-zero capture rule, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus whose Cap1 is read as days times the daily salary and Cap2 as a flat amount.
    ''' The exemption is 30 daily units net of the year's EX30 accumulation, and the taxed part goes
    ''' to PGR2. Unlike p_21, mANUALES is used without a Nothing check.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Determina total
                If .Item("30").Capturado Then
                    ' When captured, Cap1 days take precedence over the Cap2 amount, and both zero
                    ' clears the total.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When not captured, Cap1 is still treated as days, so a zero Cap1 yields a
                    ' zero total.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'Determina Exento
                Dim Exen As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Text comparison treats a fully used ceiling as exactly 0 remaining. Otherwise
                ' the accumulated exemption is subtracted and may go negative.
                If CStr(Exen) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    Exen = 0
                Else
                    Exen -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' A negative remainder is clamped to 0, which makes the whole amount taxed.
                Exen = IIf(Exen <= 0, 0, Exen)

                ' Example: 600 remaining exemption on a 1000 bonus gives EX30 600, 400 taxed and
                ' 400 added to PGR2. In the else branch 0 is added to PGR2.
                If .Item("30").Total > Exen Then
                    .Item("EX30").Total = Exen
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Exen
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Profit-sharing payment. When captured, it takes the first non-zero cap, or 0 if all are
    ''' zero. When not captured, Total keeps its earlier value. The exemption is 15 daily units per
    ''' payment with no annual accumulation check, and the taxed part goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Determina total
                If .Item("31").Capturado Then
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

                'Determina Exento
                Dim Exen As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Example: ceiling 1500 on a 2000 payment gives EX31 1500 and 500 taxed, which is
                ' added to PGR3.
                If .Item("31").Total > Exen Then
                    .Item("EX31").Total = Exen
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = Exen
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    '-----------------------------------------------------------------------------------------
    '******************* NUEVAS INTEGRACIONES 2015 ************************Apr-25-2014********
    '-----------------------------------------------------------------------------------------

    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first non-zero capture rule, fully taxed and added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first non-zero capture rule, fully taxed and added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount and it is fully taxed. Unlike 31A and 31B, it is not added
    ''' to PGR1.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If

                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try

    End Function


    '-------------------- GRATIFICACION POR RETIRO E INVAIDEZ-----------------------------
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only sets Total from Cap1 when captured. Exento, Gravado and every accumulator
                ' are left as they were.
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try

    End Function

End Class
