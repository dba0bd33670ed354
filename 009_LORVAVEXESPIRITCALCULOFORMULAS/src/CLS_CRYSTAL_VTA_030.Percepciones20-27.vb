' Computes vacation pay, vacation premium and several other earnings for one worker in one payroll
' period. Results are written as Total, Exento, Gravado and capture fields on items of the concept
' collection, keyed by concept code. Each routine reads the captured values (Capturado, Cap1 to
' Cap3), worker data, the global gPARAMS02 settings and, for seniority, the dbTIPOSINTEGRACION
' table. Most routines add their Total to the running PGR1 item, and the premium variants add
' their exempt part to EXEN. Order of calls matters: 20A marks concept 21 as captured, and the
' proportional premium reads the 20 and 20A totals. Each routine catches its own errors and shows
' them in a message box, so items keep whatever was written before the failure.
Imports System.Windows.Forms
Imports Espirit_INVERT.BO_ESPIRIT_INVERT
Imports LORVAVEX.ESPIRIT.MinetraLogic

Partial Public Class CLS_CRYSTAL_VTA_030 : Implements I_FORMULARIO 
    
    ''' <summary>
    ''' Sets vacation pay (concept 20) from captured days or a captured amount, or else from the
    ''' DVAC day count, then adds it to PGR1 and marks it fully taxable. With nothing captured and
    ''' DVAC at zero or below, Total keeps whatever it already held, and that value is still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '---------------------------------------------------------------------------
            With mTRABAJADOR
                With mCONCEPTOS
                    '---DETERMINANDO EL IMPORTE DE LAS VACACIONES 
                    If .Item("20").Capturado Then
                        ' Cap1 is a day count: 6 days at a daily wage of 300 give a Total of 1800.
                        ' The days are copied into DVAC so that later day-based concepts see them.
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            ' With no days captured, Cap2 is taken as a ready amount and used as
                            ' it stands.
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ' Uncaptured case: DVAC days times the daily wage. The days are written back
                    ' to Cap1 so the item carries the count it was paid on.
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    ' PGR1 is a running sum shared with the other earning routines in this class.
                    ' Only Total feeds it, so setting Exento and Gravado afterwards does not
                    ' change what is added.
                    .Item("PGR1").Total += .Item("20").Total

                    ' Nothing of concept 20 is exempt, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = (.Item("20").Total - .Item("20").Exento)
                    '-------------------------------------------------------
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes proportional vacation pay (20A) for the days in the period and primes concept 21
    ''' with the same factor. Setting 21's Capturado to True means a later p_21_PRIMA_VACACIONAL_
    ''' call on this collection takes its captured branch, not the variant chosen by
    ''' TipoPrimaVacacional.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' DiasMes is used only to detect a 31-day month for the extra day below.
                        Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim Dias15extra As Integer = 0
                        ' Inside the innermost With, .Categoria and .IsMesFin are read from the
                        ' period. One extra day is paid only when all five tests hold. And is used
                        ' rather than AndAlso, so every operand is evaluated.
                        If DiasMes = 31 And Mid(.Categoria, 1, 1) = "Q" And (.IsMesFin = True) And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then Dias15extra = 1

                        ' The year of service is the completed years plus 1. A hire on the last
                        ' day of one year and a period ending the next day give 0 + 1 = 1.
                        Dim AntiguedadXAnios As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' The seniority row is matched on worker type and year of service. Both
                        ' are placed in quotes, so antiguedad is compared with the text of the
                        ' number.
                        Dim Dias_Fila() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntiguedadXAnios & "'")

                        Dim DiasVaca As Integer = 0
                        Dim PorcPrima As Double = 0

                        ' With no matching row, DiasVaca and PorcPrima stay 0, so 20A's Total and
                        ' 21's Cap1 both end at 0.
                        If Dias_Fila.Length > 0 Then
                            DiasVaca = Dias_Fila(0)("dias_vacaciones")
                            PorcPrima = Dias_Fila(0)("porcentaje_prima")
                            ' The factor kept is vacation days over 365, which replaces the value
                            ' just read from porcentaje_prima: 12 days give about 0.032877.
                            PorcPrima = DiasVaca / 365
                        End If

                        ' The same factor is stored as Cap1 of both 21 and 20A.
                        mCONCEPTOS.Item("21").Cap1 = PorcPrima
                        mCONCEPTOS.Item("21").Capturado = True

                        mCONCEPTOS.Item("20A").Cap1 = PorcPrima
                        ' Days in the period (DNOM plus DPEND plus the extra day) times the factor
                        ' times the daily wage. With 12 vacation days, DNOM 15, DPEND 0, one extra
                        ' day and a wage of 300: 12 × 16 × 300 / 365 ≈ 157.81.
                        mCONCEPTOS.Item("20A").Total = (PorcPrima * ((mCONCEPTOS.Item("DNOM").Total) + mCONCEPTOS.Item("DPEND").Total + Dias15extra)) * mTRABAJADOR.SueldoDiario

                        ' 20A is fully taxable and, unlike concept 20, is not added to PGR1 in
                        ' this routine.
                        mCONCEPTOS.Item("20A").Exento = 0
                        mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Entry point for the vacation premium (concept 21). A captured premium is computed and split
    ''' into exempt and taxable parts right here. Otherwise the work passes to the proportional,
    ''' anniversary or captured-amount variant by TipoPrimaVacacional "P", "A" or "C"; any other
    ''' value leaves concept 21 unchanged. The captured path here changes neither PGR1 nor EXEN,
    ''' while each variant adds EX21 to EXEN itself.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The exemption cap is 15 days of either the daily UMA or the daily
                        ' minimum wage, chosen per concept by Exento_UMA. With a daily value of
                        ' 100, the cap is 1500.
                        Dim EX_21_UMA As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15)) '00810
                        If mCONCEPTOS.Item("21").Capturado Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then '>PORCENTAJE
                                ' Cap1 counts premium days at the worker's percentage: 6 days at a
                                ' wage of 300 with f_pvaca of 25 give 6 × 300 × 0.25 = 450.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100))
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                ' Cap2 is a ready amount, used only when no days were captured.
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If

                            mCONCEPTOS.Item("EX21").Total = 0
                            Dim EX21 As Double
                            ' When Total is zero or negative, the Else below sets Exento to Total
                            ' and Gravado to 0. When Total is positive and no annual collection is
                            ' given, the cap split below applies.
                            If mCONCEPTOS.Item("21").Total > 0 Then ' 00924
                                ' When the annual collection is given, the exemption left is the
                                ' cap less what EX21 has accumulated this year. In the first
                                ' period of the year, the full cap is available.
                                If mCONCEPTOSANUALES Is Nothing = False Then
                                    With mCONCEPTOSANUALES.Item("EX21")

                                        If mPERIODO.IsAnioInicio Then
                                            EX21 = EX_21_UMA
                                        Else
                                            ' The two Doubles are compared as text; when they
                                            ' print the same, the year's allowance counts as used
                                            ' up.
                                            If EX_21_UMA.ToString = .AcumuladoAnual.ToString Then
                                                EX21 = 0
                                            Else
                                                EX21 = EX_21_UMA - .AcumuladoAnual
                                            End If
                                        End If
                                        ' Accumulations above the cap would give a negative
                                        ' remainder, so it is floored at 0.
                                        If EX21 < 0 Then EX21 = 0
                                        ' A remainder larger than Total makes the whole premium
                                        ' exempt: a remainder of 300 against a Total of 250 gives
                                        ' Exento 250 and Gravado 0.
                                        If EX21 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total > 0 Then '00924
                                            mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                            mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                        ElseIf EX21 > mCONCEPTOS.Item("21").Total And mCONCEPTOS.Item("21").Total < 0 Then '00924
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total
                                        ElseIf EX21 > 0 Then '00924
                                            mCONCEPTOS.Item("EX21").Total = EX21
                                            mCONCEPTOS.Item("21").Exento = EX21
                                            mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                        Else
                                            mCONCEPTOS.Item("EX21").Total = 0
                                            mCONCEPTOS.Item("21").Exento = 0
                                            mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                        End If
                                    End With '00924
                                Else
                                '00924
                                If mCONCEPTOS.Item("21").Total > EX_21_UMA And mCONCEPTOS.Item("21").Total > 0 Then '00924
                                    mCONCEPTOS.Item("EX21").Total = EX_21_UMA
                                    mCONCEPTOS.Item("21").Exento = EX_21_UMA
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                Else '00924
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                End If '00924
                                End If
                            Else
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = 0
                            End If

                        ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                            ' Each variant receives the same four arguments, including a Nothing
                            ' annual collection, which each variant handles with its per-period
                            ' cap.
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    '00212
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Proportional premium: the percentage f_pvaca is applied to the vacation pay already in
        ' 20 and 20A. Those concepts must be computed earlier in the same collection for their
        ' totals to count. Captured values take precedence. The resulting EX21 Total is always
        ' added to EXEN at the end.
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim EX_21_UMA As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15)) '00810
                        If mCONCEPTOS.Item("21").Capturado Then
                            '00282
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then '>PORCENTAJE
                                ' The captured values are tried in order: Cap1 as days at the
                                ' premium percentage, then Cap2 as an amount, then Cap3 as a
                                ' percentage of the 20 and 20A totals.
                                mCONCEPTOS.Item("21").Total = (mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100))
                            ElseIf mCONCEPTOS.Item("21").Cap2 <> 0 Then
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap2
                            ElseIf mCONCEPTOS.Item("21").Cap3 <> 0 Then
                                ' Totals of 1800 and 157.81 with Cap3 of 25 give 1957.81 × 0.25 ≈
                                ' 489.45.
                                mCONCEPTOS.Item("21").Total = ((mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mCONCEPTOS.Item("21").Cap3 / 100))
                            Else
                                mCONCEPTOS.Item("21").Total = 0
                            End If
                            '--- fin 00282
                        Else
                            ' Uncaptured: the same base times f_pvaca. Cap1 then holds 20's day
                            ' count plus 20A's factor, for example 6 + 0.032877.
                            mCONCEPTOS.Item("21").Total = ((mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100))
                            mCONCEPTOS.Item("21").Cap1 = (mCONCEPTOS.Item("20").Cap1 + mCONCEPTOS.Item("20A").Cap1) '00282
                        End If

                        '+++--- 00212 ---+++\Buscando EL monto exento anual del COnceptoExento 21 \\\\\\\\\\'
                        Dim EX21 As Double
                        '00924
                        If mCONCEPTOSANUALES Is Nothing = False Then
                            ' Same remainder rule as the entry routine. There is no positive-Total
                            ' guard here, so a zero or negative Total with any remainder lands in
                            ' the first branch and is exempt in full.
                            With mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    EX21 = EX_21_UMA
                                Else
                                    If EX_21_UMA.ToString = .AcumuladoAnual.ToString Then
                                        EX21 = 0
                                    Else
                                        EX21 = EX_21_UMA - .AcumuladoAnual
                                    End If
                                End If
                                If EX21 < 0 Then EX21 = 0
                                '*** Validando para que no se descuente mas de la partida
                                If EX21 > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                ElseIf EX21 > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = EX21
                                    mCONCEPTOS.Item("21").Exento = EX21
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                End If
                            End With
                        Else
                            ' Without annual data, the cap is applied to this period alone. A
                            ' Total under the cap is exempt in full; otherwise exactly the cap is
                            ' exempt and the rest is taxed.
                            If EX_21_UMA > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EX_21_UMA)
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                            Else
                                mCONCEPTOS.Item("EX21").Total = EX_21_UMA
                                mCONCEPTOS.Item("21").Exento = EX_21_UMA
                                mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                            End If
                        End If
                        '00924
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total 'Pasando el Exento a la Partida de Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary premium: paid only in the period whose date window contains the worker's hire
    ''' anniversary in the fiscal year. Vacation days and premium percentage come from the seniority
    ''' table, or from the worker's own f_vaca and f_pvaca when no row matches. Outside the window
    ''' concept 21 is not recalculated, but the final line still adds EX21's current Total to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim dias_vaca As Integer = 0
        ' Because this is a Double, fractional percentages from f_pvaca or the table are kept as
        ' they are.
        Dim porc_prima As Double = 0 '00235
        Dim AntigDias As Double = 0 ' dias de acumulacion 00795
        Dim I_Ex_21_Percepcion As Double 'Importe exento tomado de la UMA 00810
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Same 15-day cap as the other variants, kept for the whole routine.
                        I_Ex_21_Percepcion = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15)) '00810

                        ' A hire date left at Date's default value falls back to FechaAlta.
                        Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        ' A 29 February hire in a period year that is not a leap year moves to 28
                        ' February, so that the anniversary string below names a real date.
                        If .IsBisiesto = False And FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then
                            FechaIngreso = FechaIngreso.AddDays(-1)
                        End If

                        'Creando una fecha ejemplo, con la de ingreso para comparar
                        Dim FechaEjemplo As String = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & .Ejercicio.ToString.Trim

                        ' FechaOperar and FechaC bound the window the anniversary must fall in.
                        ' The anniversary string is converted to a Date in the comparisons under
                        ' the current culture, so its day/month order depends on that culture.
                        Dim FechaOperar As Date 'Son las fechas del periodo a calcular
                        Dim FechaC As Date  'Son las fechas del periodo a calcular
                        Dim Activar As Boolean = False

                        ' "PA": the window is the period itself, and every period is eligible.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                            FechaOperar = .FechaInicial
                            FechaC = .FechaFinal
                            Activar = True
                        End If

                        ' "IM"/"FM": the window is the whole month MesAcumula, built from text as
                        ' day 1 to Dias_Mes. The premium is paid only in the period that opens
                        ' that month (IM) or closes it (FM). Any other setting leaves Activar
                        ' False, and nothing is computed.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            FechaOperar = "1/" & .MesAcumula & "/" & .Ejercicio
                            FechaC = .Dias_Mes & "/" & .MesAcumula & "/" & .Ejercicio

                            If .IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then Activar = True
                            If .IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then Activar = True

                        End If

                        ' Worker defaults, replaced below when a seniority row is found.
                        dias_vaca = mTRABAJADOR.f_vaca
                        porc_prima = mTRABAJADOR.f_pvaca '00235
                        ' The hire date must precede the window start, which excludes workers
                        ' hired inside the window. Example: hired 15/3/2018, Ejercicio 2024, a PA
                        ' period from 1/3/2024 to 15/3/2024. The anniversary 15/3/2024 lies in the
                        ' window, so the premium is paid.
                        If Activar = True And FechaIngreso < FechaOperar And (FechaOperar <= FechaEjemplo) And (FechaC >= FechaEjemplo) Then

                            '00197 '00795
                            AntigDias = DateDiff(DateInterval.Day, FechaIngreso, .FechaInicial.AddMonths(-2)) / 365
                            ' Seniority is counted to two months before the period start, in
                            ' 365-day years, truncated, plus one. From 15/3/2018 to 1/1/2024 is
                            ' 2118 days, or 5.80 years, which truncates to 5 and gives 6.
                            AntigDias = Decimal.Truncate(AntigDias)
                            AntigDias = AntigDias + 1

                            ' The row is matched on worker type and that seniority, both compared
                            ' as text.
                            Dim Dias_Fila() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AntigDias & "'")
                            If Dias_Fila.Length > 0 Then
                                dias_vaca = Dias_Fila(0)("dias_vacaciones")
                                porc_prima = Dias_Fila(0)("porcentaje_prima")
                            End If

                            ' 12 days × 300 × 25 / 100 = 900. Cap1 then records the days used.
                            mCONCEPTOS.Item("21").Total = (dias_vaca * mTRABAJADOR.SueldoDiario * (porc_prima / 100))
                            mCONCEPTOS.Item("21").Cap1 = dias_vaca
                            '+++--- 00212 ---+++\Buscando EL monto exento anual del COnceptoExento 21 \\\\\\\\\\'
                            Dim EX21 As Double
                            '00924
                            If mCONCEPTOSANUALES Is Nothing = False Then
                                ' The remainder is the full cap in the first period of the year,
                                ' otherwise the cap less EX21's annual accumulation, floored at 0.
                                With mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        EX21 = I_Ex_21_Percepcion
                                    Else
                                        'El Importe Anual acumulado de la UMA, es igual al Acumulado Anual de los conceptos(Caso muy raro)
                                        If I_Ex_21_Percepcion.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                            EX21 = 0
                                        Else
                                            'Se resta al importe de la UMA la suma Anual acumulada
                                            EX21 = I_Ex_21_Percepcion - .AcumuladoAnual
                                        End If
                                    End If

                                    If EX21 < 0 Then EX21 = 0
                                    ' A remainder at or above Total exempts all of it. A smaller
                                    ' positive remainder is exempt and the rest is taxed. A zero
                                    ' remainder leaves it all taxable.
                                    If EX21 > mCONCEPTOS.Item("21").Total Then
                                        mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                        mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                    ElseIf EX21 > 0 Then
                                        mCONCEPTOS.Item("EX21").Total = EX21
                                        mCONCEPTOS.Item("21").Exento = EX21
                                        mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                    ElseIf EX21 = 0 Then
                                        mCONCEPTOS.Item("EX21").Total = 0
                                        mCONCEPTOS.Item("21").Exento = 0
                                        mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                    End If
                                End With
                            Else
                                ' Without annual data, a Total above the cap exempts the cap and
                                ' adds the taxable excess to PGR1: 2000 against 1500 adds 500.
                                If mCONCEPTOS.Item("21").Total > I_Ex_21_Percepcion Then
                                    mCONCEPTOS.Item("EX21").Total = I_Ex_21_Percepcion
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - I_Ex_21_Percepcion)
                                    mCONCEPTOS.Item("21").Exento = I_Ex_21_Percepcion
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                Else
                                    ' At or under the cap, the whole premium is exempt and PGR1 is
                                    ' unchanged.
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                End If
                            End If
                            '00924
                        End If 'Acumular quincenal o Mensual
                        '+++--- 00212 ---+++\Buscando EL monto exento anual del COnceptoExento 21 \\\\\\\\\\'
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total 'Pasando el Exento a la Partida de Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured-amount premium: when concept 21 is captured, Total comes from Cap1 days at f_pvaca
    ''' or from Cap3 as an amount. When not captured, Total is left as it is and only the
    ''' exempt/taxable split runs. EX21's Total is added to EXEN on every call.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim EX_21_UMA As Double = IIf(mCONCEPTOS.Item("21").Exento_UMA = True, (gPARAMS02.UMA_Diario * 15), (gPARAMS02.SalarioMinimoDf * 15)) '00810
                        If mCONCEPTOS.Item("21").Capturado Then
                            If mCONCEPTOS.Item("21").Cap1 <> 0 Then '00799
                                ' Cap2 is overwritten with the worker's f_pvaca, so the item shows
                                ' the percentage used: 6 days × 300 × 25 / 100 = 450.
                                mCONCEPTOS.Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("21").Cap2 / 100)
                            Else
                                ' With no days captured, Cap3 is the amount, unlike the entry
                                ' routine, which reads Cap2.
                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3
                            End If
                        End If

                        If mCONCEPTOSANUALES Is Nothing = False Then
                            With mCONCEPTOSANUALES.Item("EX21")

                                Dim EX21 As Double
                                If mPERIODO.IsAnioInicio Then
                                    EX21 = EX_21_UMA
                                Else
                                    ' There is no text-equality test here; the remainder is simply
                                    ' cap minus accumulation, floored at 0 on the next line.
                                    EX21 = EX_21_UMA - .AcumuladoAnual
                                End If
                                If EX21 < 0 Then EX21 = 0
                                ' Same three-way split as the other variants: exempt all of Total,
                                ' exempt the remainder, or exempt nothing.
                                If EX21 > mCONCEPTOS.Item("21").Total Then
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                ElseIf EX21 > 0 Then
                                    mCONCEPTOS.Item("EX21").Total = EX21
                                    mCONCEPTOS.Item("21").Exento = EX21
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                Else
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                                End If
                            End With
                        Else
                            ' Without annual data, the per-period cap splits Total as in the
                            ' proportional variant.
                            If EX_21_UMA > mCONCEPTOS.Item("21").Total Then
                                mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - EX_21_UMA)
                                mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                            Else
                                mCONCEPTOS.Item("EX21").Total = EX_21_UMA
                                mCONCEPTOS.Item("21").Exento = EX_21_UMA
                                mCONCEPTOS.Item("21").Gravado = (mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento)
                            End If
                        End If
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total 'Pasando el Exento a la Partida de Exento
                        '-------------------------------------------------------
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Previous-year premium (21A): a captured Cap1 is used as the amount, and an uncaptured item
    ''' keeps its Total. Either way, Total is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '---DETERMINANDO EL IMPORTE DE PRIMA DE VACACIONES DEL EJERCICIO ANTERIOR 
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = (.Item("21A").Total - .Item("21A").Exento)
                '-------------------------------------------------------

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity award (22): Total takes the first non-zero of Cap1, Cap2 and Cap3, without
    ''' checking Capturado. If all three are zero, Total is unchanged. It is added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '---DETERMINANDO EL IMPORTE DE PREMIO POR PRODUCTIVIDAD() 
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = (.Item("22").Total - .Item("22").Exento)
                '-------------------------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 23 follows the same pattern as 21A: a captured Cap1 becomes Total, which is added to
    ''' PGR1 and fully taxable.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '---DETERMINANDO EL IMPORTE DE GRATIFICACION 10 DE MAYO 
                If .Item("23").Capturado Then
                    .Item("23").Total = .Item("23").Cap1
                End If
                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = (.Item("23").Total - .Item("23").Exento)
                '-------------------------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The captured overpayment is stored as a negative: a Cap1 of 500 gives Total −500
                ' and Gravado −500. This routine does not add it to PGR1.
                If .Item("24").Capturado Then .Item("24").Total = (.Item("24").Cap1 * -1)

                .Item("24").Exento = 0
                .Item("24").Gravado = (.Item("24").Total - .Item("24").Exento)
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive (25): same first-non-zero rule as concept 22, then added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '---DETERMINANDO EL IMPORTE DE INCENTIVO 
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = (.Item("25").Total - .Item("25").Exento)
                '-------------------------------------------------------
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid (27): a captured monthly amount in Cap1 is prorated by days worked, added to PGR1,
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    Dim DiasMes As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim DiasTrabajados As Double = 0
                    ' Days worked are DVIG, DVAC, SEPD and DPEND, less the days in DIASF, DIASP
                    ' and DIASS.
                    DiasTrabajados = (mCONCEPTOS.Item("DVIG").Total) + (mCONCEPTOS.Item("DVAC").Total) + (mCONCEPTOS.Item("SEPD").Total) + mCONCEPTOS.Item("DPEND").Total
                    DiasTrabajados = DiasTrabajados - (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASS").Total)
                    If mCONCEPTOS.Item("27").Capturado Then

                        ' The divisor is 30 for company "008", 15 when CategoriaFactor is "C", and
                        ' otherwise the calendar days in the month of the period start. Example
                        ' for the last case: 3000 over a 31-day month with 28 days worked gives
                        ' 3000 / 31 × 28 ≈ 2709.68.
                        If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                            mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 30) * DiasTrabajados
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / 15) * DiasTrabajados
                            Else
                                mCONCEPTOS.Item("27").Total = (mCONCEPTOS.Item("27").Cap1 / DiasMes) * DiasTrabajados
                            End If
                        End If

                    End If
                    ' PGR1 receives Total even when nothing was captured, using the value the item
                    ' already held.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total

                    mCONCEPTOS.Item("27").Exento = 0
                    mCONCEPTOS.Item("27").Gravado = (mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento)
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
