' Calculates payroll perceptions 21 through 32B. Each method reads one concept from the mCONCEPTOS
' collection, sets its Total from captured inputs (Cap1, Cap2, Cap3, Capturado) or from a formula,
' and splits Total into Exento and Gravado. Taxable amounts are added to the running accumulators
' PGR1, PGR2 or PGR3, and exempt amounts to EXEN or EX44. Exemption caps are 15 or 30 days of
' gPARAMS02.UMA_Diario or SalarioMinimoDf, cut by the exemption already used this year when an
' annual collection is passed. Because the accumulators are raised with +=, each method must run
' only once per calculation pass, and errors are shown in a MessageBox rather than raised, so a
' failing concept can leave partial values behind.
Imports System.Windows.Forms
Partial Public Class CLS_REEF28
    Implements I_FORMULARIO
    '   PRIMA VACACIONAL
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Seniority in whole years plus one, counted the way the anniversary is reached. It is the
        ' key used to look up vacation days and the premium percentage.
        Dim Antiguedad As Double = 0
        Dim DiasVAC As Integer = 0
        Dim PorcentajePrima As Integer = 0
        Dim Renglon() As DataRow
        Dim Acumulado As Date
        Dim UMA15 As Double
        Dim Alpha As Double
        Dim Fecha As Date
        Dim tFechaIni As Date, tFechaFin As Date
        Dim PrimaPorRecibir As Boolean = False
        Try

            With mCONCEPTOS
                ' The exemption cap is 15 days of UMA when the concept's Exento_UMA flag is set,
                ' and 15 days of the minimum wage otherwise. For example, a daily UMA of 100 gives
                ' a cap of 1500.
                UMA15 = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' #12:00:00 AM# is the default Date value (1/1/0001), so a worker with no
                ' FechaIngreso falls back to FechaAlta as the start of seniority.
                Acumulado = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' A Feb 29 start date moves to Feb 28 in non-leap periods. Otherwise DateSerial
                ' below would roll the anniversary over to March 1. The shifted date is also used
                ' in the seniority count, which lengthens it by one day.
                If Not mPERIODO.IsBisiesto And Acumulado.Day.ToString = "29" And Acumulado.Month.ToString = "2" Then
                    Acumulado = Acumulado.AddDays(-1)
                End If

                ' The anniversary in the period's year, built from its year, month and day so
                ' the comparisons below do not depend on the current culture's date order.
                Fecha = DateSerial(CInt(mPERIODO.Ejercicio.ToString.Trim), Acumulado.Month, Acumulado.Day)
                ' "PA" makes the payroll period itself the window in which the anniversary must
                ' fall, and the premium is always due under this mode.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    tFechaIni = mPERIODO.FechaInicial
                    tFechaFin = mPERIODO.FechaFinal
                    PrimaPorRecibir = True
                End If
                ' "IM" and "FM" widen the window to the whole accumulation month. The premium is
                ' then paid only in the first ("IM") or last ("FM") period of that month. Any
                ' other frequency leaves PrimaPorRecibir False, so nothing is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    tFechaIni = DateSerial(CInt(mPERIODO.Ejercicio.ToString.Trim), CInt(mPERIODO.MesAcumula), 1)
                    tFechaFin = DateSerial(CInt(mPERIODO.Ejercicio.ToString.Trim), CInt(mPERIODO.MesAcumula), CInt(mPERIODO.Dias_Mes))
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        PrimaPorRecibir = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        PrimaPorRecibir = True
                    End If
                End If

                ' Pays only if the worker started before the window and this year's anniversary
                ' falls inside it. For example, with a start on 2019-03-10 and a PA period of
                ' 2024-03-01..2024-03-15, Fecha is 2024-03-10, which lies in the window, so the
                ' premium is paid.
                If PrimaPorRecibir And Acumulado < tFechaIni And tFechaIni <= Fecha And tFechaFin >= Fecha Then
                    ' Seniority is measured to two months before the period start, divided by 365
                    ' and truncated, then one is added. For example, 2019-03-10 to 2024-01-01 is
                    ' 1758 days; 1758 / 365 is 4.82, which truncates to 4, giving 5 years.
                    Antiguedad = DateDiff(DateInterval.Day, Acumulado, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    Antiguedad = Fix(CType(Antiguedad, Decimal))
                    Antiguedad += 1

                    ' Looks up the worker type and seniority in dbTIPOSINTEGRACION. When no row
                    ' matches, DiasVAC and PorcentajePrima stay 0 and the premium comes out as 0.
                    Renglon = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                    If Renglon.Length > 0 Then
                        DiasVAC = Renglon(0)("dias_vacaciones")
                        PorcentajePrima = Renglon(0)("porcentaje_prima")
                    End If
                    ' Premium = vacation days × daily wage × percentage / 100. For example, 12
                    ' days × 500 × 25 / 100 = 1500.
                    .Item("21").Total = DiasVAC * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
                    .Item("21").Cap1 = DiasVAC
                    ' With annual data, the cap still available is the full cap in the first
                    ' period of the year. In later periods it is the cap minus the EX21 exemption
                    ' already accumulated this year, floored at 0.
                    If mCONCEPTOSANUALES IsNot Nothing Then
                        Dim xConcepto As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            Alpha = UMA15
                        Else
                            Alpha = UMA15 - xConcepto.AcumuladoAnual
                        End If
                        If Alpha < 0 Then Alpha = 0
                        ' When the remaining cap covers the whole premium, all of it is exempt.
                        ' Otherwise only Alpha is exempt and the rest becomes Gravado.
                        If Alpha > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            If Alpha > 0 Then
                                .Item("EX21").Total = Alpha
                                .Item("21").Exento = Alpha
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    Else
                        ' Without annual data the full cap applies to this payment alone. For
                        ' example, with a Total of 1500 and a cap of 1300, 1300 is exempt and 200
                        ' is added to PGR1.
                        If .Item("21").Total > UMA15 And .Item("21").Total > 0 Then
                            .Item("EX21").Total = UMA15
                            .Item("PGR1").Total += .Item("21").Total - UMA15
                            .Item("21").Exento = UMA15
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when no premium was due this period, so whatever EX21 currently holds
                ' is added to EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            ' Errors are reported and swallowed, and the function returns Nothing. Concepts
            ' already written before the failure keep their new values.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Handles the manually captured vacation premium. It uses days in Cap1 × daily wage ×
    ''' percentage in Cap2 / 100, or a fixed amount in Cap3, then applies the same 15-day exemption
    ''' split as the anniversary version. The difference is that here the annual branch also adds
    ''' the taxable excess to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim UMA15 As Double
                UMA15 = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' When the concept is not captured, Total keeps the value it already had, and only
                ' the exemption split below is recalculated.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        ' This test is true for every Cap3 value, so Total takes Cap3, even 0,
                        ' whenever Cap1 or Cap2 is zero.
                        If Not .Item("21").Cap3 = 0 Or .Item("21").Cap3 = 0 Then
                            .Item("21").Total = .Item("21").Cap3
                        End If
                    End If
                End If
                If mCONCEPTOSANUALES IsNot Nothing Then
                    Dim xConcepto As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    Dim Alpha As Double
                    ' The first period of the year starts with the full cap. Later periods
                    ' subtract the EX21 exemption accumulated so far this year.
                    If mPERIODO.IsAnioInicio Then
                        Alpha = UMA15
                    Else
                        Alpha = UMA15 - xConcepto.AcumuladoAnual
                    End If
                    If Alpha < 0 Then Alpha = 0
                    ' Example: with a cap of 1500 and 1000 already exempted this year, Alpha is
                    ' 500. A Total of 800 then yields 500 exempt, with 300 Gravado added to PGR1.
                    If Alpha > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = Alpha
                        .Item("PGR1").Total += .Item("21").Total - Alpha
                        .Item("21").Exento = Alpha
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' With no annual collection, the full cap is applied to this payment alone.
                    If .Item("21").Total > UMA15 And .Item("21").Total > 0 Then
                        .Item("EX21").Total = UMA15
                        .Item("PGR1").Total += .Item("21").Total - UMA15
                        .Item("21").Exento = UMA15
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' The exempt part always flows into the general exempt accumulator EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    '   PRIMA VACACIONAL
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fully taxable variant of the premium: Exento is forced to 0 and the whole Total goes
        ' into PGR1.
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    ' Both days (Cap1) and percentage (Cap2) must be non-zero to use the formula.
                    ' Otherwise a non-zero Cap3 is taken as a fixed amount, and if all three are
                    ' zero, Total is left unchanged.
                    If .Item("21A").Cap1 <> 0 AndAlso .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    Else
                        If Not .Item("21A").Cap3 = 0 Then
                            .Item("21A").Total = .Item("21A").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & EX.Message)
        End Try
        ' Explicitly returns Nothing, the same value the functions without a Return statement
        ' yield.
        Return Nothing
    End Function
    '   PREMIO x PRODUCTIVIDAD REEF.
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the first non-zero of Cap1, Cap2 and Cap3 as Total. If all three are zero, Total
        ' keeps its previous value. The whole amount is taxable and added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ' COMPENSACION FOR
    Public Function p_23_COMPENSACION_F_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '   En la selección de toggle debe ser capturable
        Try
            ' Cap1 is paid as entered. Cap2 is a 30-day amount prorated over the days in the DVIG
            ' and DVAC concepts, so those must already hold this period's totals.
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then                             'inmediato
                    .Item("23").Total = .Item("23").Cap1
                Else
                    If .Item("23").Cap2 <> 0 Then
                        ' Example: with a Cap2 of 3000 and 14 DVIG days plus 1 DVAC day, the
                        ' result is 3000 / 30 × 15 = 1500.
                        .Item("23").Total = .Item(("23")).Cap2 / 30 * (.Item("DVIG").Total + .Item("DVAC").Total)
                    End If
                End If
                ' Fully taxable: the whole Total goes into PGR1 and Exento is 0.
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ' COMPENSACION ANUAL
    Public Function p_24_COMPENSACION_ANUAL(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sets concept "24" only from a captured Cap1, and is fully taxable. It does not add to
        ' PGR1, and it writes the same concept key as p_24_LIDER_DE_SERVICIO_.
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_COMPENSACION_ANUAL : " & ex.Message)
        End Try
        Return Nothing
    End Function
    '   24 LIDER DE SERVICIO
    Public Function p_24_LIDER_DE_SERVICIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-non-zero rule as the productivity premium. The fully taxable Total of concept
        ' "24" is added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                Else
                    If .Item("24").Cap2 <> 0 Then
                        .Item("24").Total = .Item("24").Cap2
                    Else
                        If .Item("24").Cap3 <> 0 Then
                            .Item("24").Total = .Item("24").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    '   24A LIDER DE CALIDAD
    Public Function p_24A_LIDER_DE_CALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-non-zero rule applied to concept "24A", which is fully taxable and added to
        ' PGR1.
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                Else
                    If .Item("24A").Cap2 <> 0 Then
                        .Item("24A").Total = .Item("24A").Cap2
                    Else
                        If .Item("24A").Cap3 <> 0 Then
                            .Item("24A").Total = .Item("24A").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    '   27 AYUDA RENTA
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-non-zero rule. The inline notes label the three captures as immediate, a
        ' monthly figure (2X30.4) and annual, but each one is paid as entered with no proration.
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then             '   inmediato
                    .Item("27").Total = .Item("27").Cap1
                Else
                    If .Item("27").Cap2 <> 0 Then         '  2X30.4
                        .Item("27").Total = .Item("27").Cap2
                    Else
                        If .Item("27").Cap3 <> 0 Then     '   anual
                            .Item("27").Total = .Item("27").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    '   28 INTERESES P.P. FINANCIERO
    Public Function p_28_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Savings-fund interest is entirely exempt. Its exemption is added to EX44, not EXEN, and
        ' nothing reaches PGR1.
        Try
            With mCONCEPTOS.Item("28")
                ' When captured, Total is the first non-zero of Cap1, Cap2 and Cap3, or 0 if all
                ' are zero. When not captured, the existing Total is kept.
                If .Capturado Then
                    If .Cap1 <> 0 Then                               'INDEFINIDO
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then                           'inmediato
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS.Item("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    '   29 OTRAS PERCEPCIONES PARA EFECTOS DE I.M.S.S.
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-non-zero rule applied to concept "29", which is fully taxable and added to
        ' PGR1.
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    If .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    Else
                        If .Item("29").Cap3 <> 0 Then
                            .Item("29").Total = .Item("29").Cap3
                        End If
                    End If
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
    ''' Computes the year-end bonus. Captured Cap1 counts days paid at the daily wage, and with Cap1
    ''' zero the fixed amount in Cap2 is used. Uncaptured runs always use Cap1 × wage. The exemption
    ''' cap is 30 days of UMA or minimum wage, minus the EX30 exemption already used this year, and
    ''' the taxable excess goes to PGR2. mANUALES must be supplied, or the lookup fails and the
    ''' error is only shown.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim x30 As Double
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS.Item("30").Cap2 <> 0 Then
                        mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                    Else
                        mCONCEPTOS.Item("30").Total = 0
                    End If
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' Example: a daily UMA of 100 gives a cap of 3000. With 2000 already exempted this
            ' year, 1000 remains, so a Total of 4000 yields 1000 exempt and 3000 added to PGR2.
            x30 = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The values are compared as text, so only when both print identically is the
            ' remaining cap set to exactly 0. Other cases subtract the accumulated amount.
            If CStr(x30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                x30 = 0
            Else
                x30 = x30 - mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' A negative remaining cap, meaning the exemption was already used beyond the cap, is
            ' clamped to 0, which leaves the whole bonus taxable.
            x30 = IIf(x30 <= 0, 0, x30)
            If mCONCEPTOS.Item("30").Total > x30 Then
                mCONCEPTOS.Item("EX30").Total = x30
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = x30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole bonus fits under the cap. The PGR2 addition that follows is then zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ' REPARTO DE UTILIDADES PTU
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Profit sharing. When captured, Total is the first non-zero of Cap1, Cap2 and Cap3, or 0
        ' if all are zero. The 15-day cap applies per payment with no annual reduction, and the
        ' taxable excess goes to PGR3 rather than PGR1.
        Try
            With mCONCEPTOS
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    Else
                        If .Item("31").Cap2 <> 0 Then
                            .Item("31").Total = .Item("31").Cap2
                        Else
                            If .Item("31").Cap3 <> 0 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                    End If
                End If
                ' Example: a daily UMA of 100 gives a 1500 cap. A payment of 2000 is then 1500
                ' exempt, with 500 added to PGR3.
                Dim x31 As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > x31 Then
                    .Item("EX31").Total = x31
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = x31
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    '   REEF.
    ' 31A COMPENSACION PTU
    Public Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-non-zero rule applied to concept "31A", which is fully taxable and added to
        ' PGR1.
        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                Else
                    If .Item("31A").Cap2 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap2
                    Else
                        If .Item("31A").Cap3 <> 0 Then
                            .Item("31A").Total = .Item("31A").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    '   31B GARANTIA PTU
    Public Function p_31B_GARANTIA_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-non-zero rule applied to concept "31B", which is fully taxable and added to
        ' PGR1.
        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                Else
                    If .Item("31B").Cap2 <> 0 Then
                        .Item("31B").Total = .Item("31B").Cap2
                    Else
                        If .Item("31B").Cap3 <> 0 Then
                            .Item("31B").Total = .Item("31B").Cap3
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Only copies a captured Cap1 into Total. Exento, Gravado and the accumulators are left
    ''' untouched by this method.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

End Class
