Imports Organigrama.Procnasa.Modelo

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "PERCEPCIONES EVENTUALES"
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
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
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

    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Dias_Feb = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim Prop As Double
                        Dim Antig As Integer
                        Dim R2() As DataRow
                        Dim blnMesPrimaVac As Integer = 0
                        If Dias_Feb = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                            blnMesPrimaVac = 1
                        End If

                        Antig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        R2 = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antig & "'")
                        Dim dias_vacas As Integer
                        Dim dblPrima As Double
                        Prop = 0
                        If R2.Length > 0 Then
                            dias_vacas = R2(0).Item("dias_vacaciones")
                            dblPrima = R2(0).Item("porcentaje_prima")
                            Prop = dias_vacas / 365
                        End If
                        .Item("21").Cap1 = Prop
                        .Item("21").Capturado = True
                        .Item("20A").Cap1 = Prop
                        .Item("20A").Total = Prop * ((.Item("DNOM").Total + .Item("DPEND").Total + blnMesPrimaVac)) * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExtraerPrima As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        Else
                            .Item("21").Total = 0
                        End If

                        '---------------------------------------------------------------------------------
                        'EXTRAER 15 dias de Salario Minimo  del ejercicio seleccionado
                        .Item("EX21").Total = 0
                        If .Item("21").Total > 0 Then
                            If .Item("21").Total <> 0 Then
                                If ExtraerPrima > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - ExtraerPrima)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = ExtraerPrima
                                    .Item("21").Exento = ExtraerPrima
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        End If
                    Else
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                            If gPARAMS02.TipoPrimaVacacional = "P" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim ExtraerPrima As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    Dim Resta As Double

                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                        Else
                            .Item("21").Total = 0
                        End If

                    Else
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                        .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                    End If
                    '---------------------------------------------------------------------------------
                    'EXTRAER 15 dias de Salario Minimo  del ejercicio seleccionado
                    If Not mCONCEPTOSANUALES Is Nothing Then

                        With mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                Resta = ExtraerPrima
                            Else
                                If ExtraerPrima.ToString = .AcumuladoAnual.ToString Then
                                    Resta = 0
                                Else
                                    Resta = ExtraerPrima - .AcumuladoAnual
                                End If
                            End If
                        End With

                        If Resta < 0 Then Resta = 0
                        If Resta > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf Resta > 0 Then
                            .Item("EX21").Total = Resta
                            .Item("21").Exento = Resta
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If ExtraerPrima > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - ExtraerPrima)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = ExtraerPrima
                            .Item("21").Exento = ExtraerPrima
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                    '---------------------------------------------------------------------------------
                    .Item("EXEN").Total += .Item("EX21").Total
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Antigue As Integer = 0
            Dim menosAntig As Integer = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        Else

                            Dim Resta As Double
                            Dim ExtraerPrima As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            Dim FechaComparar As Date
                            FechaComparar = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                            '---------------------------------------------------------------------------------------
                            If mPERIODO.IsBisiesto = False And FechaComparar.Day.ToString = "29" And FechaComparar.Month.ToString = "2" Then
                                FechaComparar = FechaComparar.AddDays(-1)
                            End If
                            '---------------------------------------------------------------------------------------
                            Dim FechaIngreso As String = ""
                            FechaIngreso = FechaComparar.Day.ToString & "/" & FechaComparar.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                            Dim FechaInicio As Date
                            Dim FechaFinal As Date
                            Dim Calcular As Boolean = False

                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                FechaInicio = mPERIODO.FechaInicial
                                FechaFinal = mPERIODO.FechaFinal
                                Calcular = True
                            End If
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then 'mensual
                                FechaInicio = CDate("1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                FechaFinal = CDate("" & mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then Calcular = True
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then Calcular = True

                            End If

                            Antigue = mTRABAJADOR.f_vaca
                            menosAntig = mTRABAJADOR.f_pvaca
                            Dim Frecuencia As Integer
                            If Calcular = True And FechaComparar < FechaInicio And FechaInicio <= CDate(FechaIngreso) And FechaFinal >= CDate(FechaIngreso) Then
                                Dim AniosAntiguedad = Convert.ToDouble(Decimal.Truncate((DateDiff(DateInterval.Day, FechaComparar, mPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365)))
                                .Item("21").Total = Antigue * mTRABAJADOR.SueldoDiario * (menosAntig / 100)
                                .Item("21").Cap1 = Antigue
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                    .Item("21").Cap3 = (.Item("21").Total) / 365
                                    Frecuencia = (DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaComparar.Day.ToString & "/" & FechaComparar.Month.ToString & "/" & Date.Now.Year))) _
                                    * (If(mPERIODO.FechaFinal >= CDate(FechaComparar.Day.ToString & "/" & FechaComparar.Month.ToString & "/" & Date.Now.Year), 1, 0))
                                    .Item("21").Total = .Item("21").Cap3 * Frecuencia
                                End If
                                '---------------------------------------------------------------------------------
                                'EXTRAER 15 dias de Salario Minimo  del ejercicio seleccionado
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    With mCONCEPTOSANUALES.Item("EX21")
                                        If mPERIODO.IsAnioInicio Then
                                            Resta = ExtraerPrima
                                        Else
                                            If ExtraerPrima.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                                Resta = 0
                                            Else
                                                Resta = ExtraerPrima - .AcumuladoAnual
                                            End If
                                        End If
                                    End With
                                    If Resta < 0 Then Resta = 0
                                    If Resta > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf Resta > 0 Then
                                        .Item("EX21").Total = Resta
                                        .Item("21").Exento = Resta
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf Resta = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                Else
                                    If ExtraerPrima > .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - ExtraerPrima)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = ExtraerPrima
                                        .Item("21").Exento = ExtraerPrima
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If
                            End If
                            '---------------------------------------------------------------------------------
                            .Item("EXEN").Total += .Item("EX21").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim Resta As Double
                        Dim ExtraerPrima As Double = IIf(.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        '---------------------------------------------------------------------------------
                        'EXTRAER 15 dias de Salario Minimo  del ejercicio seleccionado
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    Resta = ExtraerPrima
                                Else
                                    Resta = ExtraerPrima - .AcumuladoAnual
                                End If
                            End With

                            If Resta < 0 Then Resta = 0

                            If Resta > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf Resta > 0 Then
                                .Item("EX21").Total = Resta
                                .Item("21").Exento = Resta
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            If ExtraerPrima > .Item("21").Total And .Item("21").Total > 0 Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - ExtraerPrima)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = ExtraerPrima
                                .Item("21").Exento = ExtraerPrima
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        '---------------------------------------------------------------------------------
                        .Item("EXEN").Total += .Item("EX21").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    'PREMIO POR PRODUCTIVIDAD --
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

    'GRATIFICACION 10 MAYO
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    'DESCUENTO PAGO EN EXCESO
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    'INCENTIVO
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    'AYUDA DE RENTA
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim dias_mes As Integer
                    Dim dias_taux As Double
                    dias_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    dias_taux = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)

                    dias_taux = dias_taux - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                    If .Item("27").Capturado Then
                        If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                            .Item("27").Total = (.Item("27").Cap1 / 30) * dias_taux
                        ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * dias_taux
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / dias_mes) * dias_taux
                        End If

                    End If
                    .Item("PGR1").Total += .Item("27").Total
                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
