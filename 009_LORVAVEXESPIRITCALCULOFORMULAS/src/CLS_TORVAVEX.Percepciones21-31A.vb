' Computes perceptions 21 through 31A of a payroll run for one worker. Each method reads the
' captured inputs (Cap1 to Cap3, Capturado) of one concept in mCONCEPTOS and writes its Total,
' Exento and Gravado. Most methods add the taxable part to one of the running accumulators PGR1,
' PGR2 or PGR3, and the vacation-premium methods also add their exempt part to EXEN, so the order
' in which the caller runs these methods affects those sums. None of the functions returns a
' value: results travel only through the mutated concept objects. Any exception is shown in a
' message box and then swallowed, leaving partly written concepts behind.
Imports VB = Microsoft.VisualBasic

Partial Public Class CLS_TORVAVEX : Implements I_FORMULARIO


    ''' <summary>
    ''' Pays the vacation premium only in the period whose window contains the worker's hiring
    ''' anniversary. Seniority picks the vacation days and the premium percentage from
    ''' dbTIPOSINTEGRACION, and the resulting amount is split into exempt and taxable parts against
    ''' a 15-day cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim NDIASVAC As Integer = 0
        Dim PPRIMA As Integer = 0
        Dim ExentoAcumulado As Double, MTOPRIMADIAS As Double
        Dim ANTIGUEDAD As Double, FIV As Date
        Dim FILTROCONDICION As String
        Dim ROWresult1() As DataRow

        Try
            With mCONCEPTOS         'COLECCION DE CONCEPTOS DEL EMPLEADO CLAVE_TIPO_CONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            ' Exempt cap is 15 daily UMA or 15 daily minimum wages, chosen by
                            ' concept 21's Exento_UMA flag.
                            MTOPRIMADIAS = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' An unset FechaIngreso (the midnight default date) falls back to
                            ' FechaAlta as the start of seniority.
                            FIV = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso) 'CALCULO FECHA INGRESO
                            ' A 29 February start date becomes 28 February in a non-leap fiscal
                            ' year, so the anniversary string built next still forms a valid date
                            ' for CDate.
                            If Not mPERIODO.IsBisiesto And FIV.Day.ToString = "29" And FIV.Month.ToString = "2" Then
                                FIV = FIV.AddDays(-1)
                            End If
                            ' Anniversary in the period's fiscal year as day/month/year text.
                            ' CDate parses it with the current culture, so it reads as day first
                            ' only under a culture that uses that order.
                            FILTROCONDICION = FIV.Day.ToString & "/" & FIV.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                            Dim INICIOPER As Date
                            Dim FINPER As Date
                            Dim PAGOENTIEMPO As Boolean = False
                            ' With frequency "PA" the window is the payroll period itself, and
                            ' payment is always allowed in that period.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                INICIOPER = mPERIODO.FechaInicial
                                FINPER = mPERIODO.FechaFinal
                                PAGOENTIEMPO = True

                            End If


                            ' With "IM" or "FM" the window spans the whole accumulation month,
                            ' from day 1 to Dias_Mes. "IM" pays only in the month's first period
                            ' and "FM" only in its last. With any other frequency PAGOENTIEMPO
                            ' stays False, so no premium is computed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                INICIOPER = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                FINPER = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                    PAGOENTIEMPO = True
                                End If

                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                    PAGOENTIEMPO = True
                                End If
                            End If


                            ' Requires a start date before the window and an anniversary inside
                            ' it, inclusive at both ends. Example: hired 15/3/2018, PA period
                            ' 1/3/2024 to 15/3/2024; the anniversary 15/3/2024 lies in the window,
                            ' so the premium is paid.
                            If PAGOENTIEMPO And FIV < INICIOPER And CDate(FILTROCONDICION) >= INICIOPER And FINPER >= CDate(FILTROCONDICION) Then
                                ' Seniority counts days from the start date to two months before
                                ' the period start, divided by 365, truncated, plus one.
                                ' Continuing the example: 15/3/2018 to 1/1/2024 is 2118 days,
                                ' 2118/365 = 5.80, truncated to 5, plus 1 gives 6.
                                ANTIGUEDAD = DateDiff(DateInterval.Day, FIV, mPERIODO.FechaInicial.AddMonths(-2)) / 365 'CALCULAR LA ANTIGUEDAD
                                ANTIGUEDAD = Decimal.Truncate(ANTIGUEDAD)
                                ANTIGUEDAD = ANTIGUEDAD + 1

                                ' Matches the worker type and the seniority as text, for example
                                ' antiguedad = '6'. If no row matches, days and percentage stay 0
                                ' and the premium is zero.
                                ROWresult1 = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
                                If ROWresult1.Length > 0 Then
                                    NDIASVAC = ROWresult1(0).Item("dias_vacaciones") 'OBTIENE NÚMERO DE DÍAS CON BASE A LA ANTIGÜEDAD
                                    PPRIMA = ROWresult1(0).Item("porcentaje_prima")  'OBTIENE EL PORCENTAJE CON BASE A LA ANTIGÜEDAD
                                End If

                                ' The percentage is a whole number divided by 100. Example: 12
                                ' days × 500 daily wage × 25/100 = 1500.
                                mCONCEPTOS.Item("21").Total = NDIASVAC * mTRABAJADOR.SueldoDiario * (PPRIMA / 100) 'PRIMA POR LAS VACACIONES

                                mCONCEPTOS.Item("21").Cap1 = NDIASVAC

                                ' With annual data, the cap is reduced by what EX21 has already
                                ' exempted this year. This branch leaves PGR1 unchanged, unlike
                                ' the branch without annual data.
                                If Not mCONCEPTOSANUALES Is Nothing Then
                                    With mCONCEPTOSANUALES("EX21")
                                        ' In the first period of the year the full cap is
                                        ' available, whatever the annual accumulator holds.
                                        If mPERIODO.IsAnioInicio Then
                                            ExentoAcumulado = MTOPRIMADIAS
                                        Else
                                            ' Equal values, compared as text, mean the cap is used
                                            ' up. Otherwise the remainder is the cap minus the
                                            ' accumulated amount. Example: cap 1500, accumulated
                                            ' 1000, so 500 remains.
                                            If MTOPRIMADIAS.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                                ExentoAcumulado = 0
                                            Else
                                                ExentoAcumulado = MTOPRIMADIAS - .AcumuladoAnual
                                            End If
                                        End If

                                        ' A negative remainder, from accumulation above the cap,
                                        ' is clamped to zero.
                                        If ExentoAcumulado < 0 Then ExentoAcumulado = 0
                                        ' A remainder larger than the premium exempts all of it. A
                                        ' smaller positive remainder is exempt and the rest is
                                        ' taxable. Example: remainder 500, premium 1500, so 500 is
                                        ' exempt and 1000 taxable.
                                        If ExentoAcumulado > mCONCEPTOS.Item("21").Total Then
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf ExentoAcumulado > 0 Then
                                            mCONCEPTOS.Item("EX21").Total = ExentoAcumulado
                                            mCONCEPTOS.Item("21").Exento = ExentoAcumulado
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        ElseIf ExentoAcumulado = 0 Then
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                        End If
                                    End With
                                Else
                                    ' Without annual data the cap applies to this payment alone,
                                    ' and any excess over it is added to PGR1 as taxable.
                                    If MTOPRIMADIAS < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = MTOPRIMADIAS
                                        mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - MTOPRIMADIAS)
                                        mCONCEPTOS.Item("21").Exento = MTOPRIMADIAS  'ASIGNO EXENTO
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento 'ASIGNO GRAVADO
                                    Else
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total  'ASIGNO EXENTO
                                        mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento 'ASIGNO GRAVADO
                                    End If
                                End If
                            End If
                            ' Runs even when the anniversary test fails, so EXEN then gains
                            ' whatever EX21 already holds.
                            mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total  'OBTIENE ACUMULADO DEL EXENTO
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Splits a vacation premium that already sits in concept 21's Total, with no anniversary or
    ''' seniority lookup. It uses the same 15-day cap and the same annual-accumulation rules as the
    ''' anniversary version.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim ExentoAcumulado As Double, MTOPRIMADIAS As Double


        Try
            With mCONCEPTOS         'COLECCION DE CONCEPTOS DEL EMPLEADO CLAVE_TIPO_CONCEPTOS
                With mPERIODO
                    With mCONCEPTOSANUALES
                        MTOPRIMADIAS = IIf(mCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        If Not mCONCEPTOSANUALES Is Nothing Then
                            With mCONCEPTOSANUALES("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    ExentoAcumulado = MTOPRIMADIAS
                                Else
                                    ExentoAcumulado = MTOPRIMADIAS - .AcumuladoAnual
                                End If
                                If ExentoAcumulado < 0 Then ExentoAcumulado = 0
                                ' Whenever the remainder does not exceed the premium, the
                                ' difference goes to PGR1 as taxable. That includes a remainder of
                                ' zero, which makes the whole premium taxable.
                                If ExentoAcumulado > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento
                                Else
                                    mCONCEPTOS.Item("EX21").Total = ExentoAcumulado
                                    mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - ExentoAcumulado)
                                    mCONCEPTOS.Item("21").Exento = ExentoAcumulado  'ASIGNO EXENTO
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento 'ASIGNO GRAVADO
                                End If
                            End With
                        Else
                            ' Same per-payment cap as the anniversary version when no annual data
                            ' is passed.
                            If MTOPRIMADIAS < mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then
                                mCONCEPTOS.Item("EX21").Total = MTOPRIMADIAS
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Total + (mCONCEPTOS.Item("21").Total - MTOPRIMADIAS)
                                mCONCEPTOS.Item("21").Exento = MTOPRIMADIAS  'ASIGNO EXENTO
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento 'ASIGNO GRAVADO
                            Else
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total  'ASIGNO EXENTO
                                mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento 'ASIGNO GRAVADO
                            End If
                        End If
                    End With

                    ' Runs on every call, so EX21's value from either branch always reaches EXEN.
                    mCONCEPTOS.Item("EXEN").Total = mCONCEPTOS.Item("EXEN").Total + mCONCEPTOS.Item("EX21").Total  'OBTIENE ACUMULADO DEL EXENTO

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero capture among Cap1, Cap2 and Cap3 becomes the amount. If all three are
    ''' zero, Total keeps its previous value. The amount is fully taxable and added to PGR1.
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
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is a fixed amount. Otherwise Cap2 is a monthly amount prorated over 30 days by the
    ''' payroll days in DNOM. Example: 3000 / 30 × 15 = 1500. DNOM must therefore be computed before
    ''' this runs.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' When captured, Cap1 is the amount; either way Total is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("23A").Capturado Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23A").Total
                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' The first non-zero capture of Cap1, Cap2 or Cap3 is the amount. It is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when the concept is captured. Cap1 counts days paid at the daily wage, for example
    ''' 3 × 500 = 1500. Otherwise Cap2 is a direct amount. Uncaptured, the concept is left as it is.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Capturado Then
                    If .Item("25").Cap1 <> 0 Then
                        .Item("25").Total = (.Item("25").Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    End If

                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("25").Total
                    .Item("25").Exento = 0
                    .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fully exempt and never added to any PGR accumulator; when the concept is not captured, the
    ''' existing Total is still marked exempt.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("26").Capturado Then
                    .Item("26").Total = .Item("26").Cap1
                End If
                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is reset first, so an uncaptured concept always ends at zero. The amount is fully
    ''' exempt and stays out of PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27").Total = 0
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If

                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero capture of Cap1, Cap2 or Cap3 is the amount. It is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero capture of Cap1, Cap2 or Cap3 is the amount. It is fully taxable and
    ''' added to PGR1.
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
    ''' When captured, Cap1 is the amount; it is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("29A").Capturado Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the year-end bonus and exempts up to 30 daily UMA or minimum wages per year, less
    ''' what EX30 has accumulated. The taxable excess goes to PGR2. mANUALES must hold EX30; without
    ''' it the exception is caught and shown.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MAXEXENTO As Double

            ' When captured, a Cap2 amount takes precedence over Cap1 days × daily wage, and zero
            ' is used when neither is set. When not captured, Cap1 days × daily wage is used.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                ElseIf mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap1 = 0 Then
                    mCONCEPTOS.Item("30").Total = 0
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If

            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            MAXEXENTO = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            If CStr(MAXEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                MAXEXENTO = 0
            Else
                MAXEXENTO = MAXEXENTO - mANUALES.Item("EX30").AcumuladoAnual
            End If
            MAXEXENTO = IIf(MAXEXENTO <= 0, 0, MAXEXENTO)
            ' Example: cap 3000, accumulated 1000, so 2000 remains. A bonus of 5000 gives 2000
            ' exempt and 3000 taxable, and PGR2 grows by 3000.
            If mCONCEPTOS.Item("30").Total > MAXEXENTO Then
                mCONCEPTOS.Item("EX30").Total = MAXEXENTO
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = MAXEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits the profit-sharing payment against a cap of 15 daily UMA or minimum wages, with no
    ''' annual accumulation. The excess goes to PGR3. When not captured, Total keeps its previous
    ''' value.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MEXENTO As Double
            With mCONCEPTOS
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
                MEXENTO = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Example: cap 1500 and payment 2000 give 1500 exempt and 500 taxable, and PGR3
                ' grows by 500.
                If .Item("31").Total > MEXENTO Then
                    .Item("EX31").Total = MEXENTO
                    .Item("PGR3").Total = .Item("PGR3").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = MEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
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
    ''' A Cap3 amount takes precedence. Otherwise Cap1 × Cap2, for example 10 × 200 = 2000. The
    ''' result is fully taxable and added to PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same "31A" concept as the profit-sharing compensation above, but adds its amount
    ''' to PGR1 rather than PGR2.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is the amount; uncaptured, the existing Total is still
                ' accumulated and marked taxable.
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try
    End Function


End Class
