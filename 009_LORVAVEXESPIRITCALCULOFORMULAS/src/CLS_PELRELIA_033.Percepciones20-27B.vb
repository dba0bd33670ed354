' Computes vacation pay, the vacation premium and several fixed perceptions for one worker in one
' period, writing Total, Exento and Gravado onto entries of a shared concepts collection keyed by
' codes such as "20", "21", "PGR1", "EX21" and "EXEN". Each method reads captured inputs
' (Capturado, Cap1 to Cap3) and worker fields such as SueldoDiario, and several add their total
' into the "PGR1" accumulator, so running one twice on the same collection counts it twice.
' p_21_PRIMA_VACACIONAL_ dispatches to a proportional, anniversary or captured variant by
' gPARAMS02.TipoPrimaVacacional, and the proportional variant reads the "20" and "20A" totals, so
' those must be computed first. The premium's exempt part is capped at fifteen days of UMA or
' minimum wage, less what the annual collection already holds as exempt. Each method catches its
' own errors and shows them in a message box, leaving the collection as far as it got.
Option Strict Off
Option Explicit On

Partial Public Class CLS_PELRELIA_033
    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation pay for concept "20". Captured Cap1 is days times SueldoDiario, e.g. 6 days at 500
    ''' gives 3000. With no Cap1, Cap2 is the amount. When not captured, the "DVAC" total supplies
    ''' the days instead. If neither applies, Total keeps its existing value. The whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONC
                '-----------------------------------------------------------------------------------------
                'VACACIONES
                'SI ESTA CAPTURADO EN LA QUINCENA Ó 
                'SI NO NO SE CAPTURO
                '-----------------------------------------------------------------------------------------
                If .Item("20").Capturado = True Then
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRAB.SueldoDiario
                        ' Copies the captured days into DVAC so that other calculations reading
                        ' DVAC see the same days.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    Else
                        .Item("20").Total = .Item("20").Cap2
                    End If
                    'existe.......................
                ElseIf .Item("DVAC").Total > 0 Then
                    .Item("20").Total = mTRAB.SueldoDiario * .Item("DVAC").Total
                    ' Records the days used in Cap1, mirroring the captured path, so later readers
                    ' of "20" Cap1 (the proportional premium sums it) get the day count.
                    .Item("20").Cap1 = .Item("DVAC").Total
                End If

                ' Runs on every path, including a zero total, so PGR1 grows only by what this
                ' concept contributes.
                .Item("PGR1").Total += .Item("20").Total

                .Item("20").Exento = 0
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional vacation accrual for concept "20A": vacation days from the integration table
    ''' for the worker's type and seniority, divided by 365, times paid days (DNOM plus DPEND plus
    ''' an optional extra day) times SueldoDiario. For example, 12 days gives 0.03288, and with 15
    ''' paid days at 400 that is 197.26. It is not added to PGR1 here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim drTablaIntegracion() As DataRow
            Dim PorcVacaciones As Double
            Dim Antiguedad As Integer
            Dim PagoConfianza As Integer = 0

            ' Days in the month of the period's start date; only used to test for a 31-day month.
            Dim DiasMes As Integer = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPER.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPER.FechaInicial))
            ' The extra day applies only when all five conditions hold: a 31-day month, a category
            ' beginning with "Q", the last period of the month, a worker type beginning with "C"
            ' and the PagoConfianza parameter on.
            If DiasMes = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                PagoConfianza = 1
            End If

            ' DateDiff by year counts calendar-year boundaries, so one is taken off when the last
            ' anniversary has not been reached by the period end: a December hire checked the
            ' following January gives 1.
            Antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If Antiguedad > 1 AndAlso DateAdd(DateInterval.Year, Antiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then Antiguedad -= 1
            ' Apostrophes in the worker type are doubled so they do not break the DataTable filter
            ' expression; seniority is compared as quoted text. When no row matches, the
            ' proportion stays 0 and "20A" ends at zero.
            drTablaIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")

            PorcVacaciones = 0
            If drTablaIntegracion.Length > 0 Then
                ' Only the first matching row is used if the table holds duplicates.
                Dim DiasVacaciones As Integer = CType(drTablaIntegracion(0)("dias_vacaciones"), Integer)
                Dim PorcPrimaVac As Double = CType(drTablaIntegracion(0)("porcentaje_prima"), Double)
                PorcVacaciones = DiasVacaciones / 365
            End If

            With mCONC
                ' Marks concept "21" as captured with the same fraction, so a later
                ' p_21_PRIMA_VACACIONAL_ call takes its captured branch rather than the configured
                ' variant. That branch multiplies Cap1 by SueldoDiario and f_pvaca.
                .Item("21").Cap1 = PorcVacaciones
                .Item("21").Capturado = True

                .Item("20A").Cap1 = PorcVacaciones
                .Item("20A").Total = PorcVacaciones * (.Item("DNOM").Total + .Item("DPEND").Total + PagoConfianza) * mTRAB.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium for concept "21". A captured value is computed here with a single-period
    ''' exemption cap. Otherwise the work is delegated to the variant selected by
    ''' TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            ' The exemption cap is fifteen times UMA_Diario when the concept is flagged
            ' Exento_UMA, otherwise fifteen times SalarioMinimoDf; a daily UMA of 100 gives 1500.
            ' IIf evaluates both arguments and returns Object, converted implicitly under Option
            ' Strict Off.
            Dim mVAC_EXENTO As Double = IIf(mCONC.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            With mCONC
                '-----------------------------------------------------------------------------------------------
                '21.- PRIMA_VACACIONAL 
                '-----------------------------------------------------------------------------------------------
                If .Item("21").Capturado = True Then

                    If .Item("21").Cap1 <> 0 Then
                        ' Cap1 is days, f_pvaca is a percentage: 6 days at 500 with f_pvaca 25
                        ' gives 750.
                        .Item("21").Total = .Item("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If

                    .Item("EX21").Total = 0
                    ' This captured path compares only against the single-period cap; it neither
                    ' reads the annual accumulated exemption nor adds to EXEN, unlike the
                    ' variants.
                    If .Item("21").Total <> 0 Then
                        ' With a cap of 1500, a total of 750 is fully exempt; a total of 2000
                        ' takes the else branch with 1500 exempt and 500 taxable.
                        If mVAC_EXENTO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - mVAC_EXENTO
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mVAC_EXENTO
                            .Item("21").Exento = mVAC_EXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                    ' Any TipoPrimaVacacional other than "P", "A" or "C" leaves concept "21"
                    ' untouched.
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCONC, mCONCANUAL)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRAB, mPER, mCONC, mCONCANUAL)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRAB, mPER, mCONC, mCONCANUAL)
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional premium: a percentage of the vacation amounts already in "20" and "20A". The
    ''' exempt part is limited by the yearly cap remaining in the annual collection when one is
    ''' supplied.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mVAC_EXENTO As Double = IIf(mCONC.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            '-----------------------------------------------------------------------------------------------
            '21.- PRIMA_VACACIONAL 
            '-----------------------------------------------------------------------------------------------
            With mCONC
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRAB.SueldoDiario * (mTRAB.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ' Cap3 is a percentage applied to the vacation totals, in contrast to Cap1
                    ' (days) and Cap2 (amount).
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' With "20" at 3000, "20A" at 197.26 and f_pvaca 25, the premium is 3197.26 ×
                    ' 0.25 = 799.32.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRAB.f_pvaca / 100)
                    ' Cap1 records the combined vacation days plus the "20A" fraction as the base
                    ' of the premium.
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' With an annual collection, the exemption left is the cap minus EX21's
                ' AcumuladoAnual, except in the first period of the year, which gets the full cap.
                ' A cap of 1500 with 1000 accumulated leaves 500, so a premium of 799.32 is split
                ' 500 exempt and 299.32 taxable.
                If Not (mCONCANUAL Is Nothing) Then
                    Dim EX21 As Double

                    With mCONCANUAL.Item("EX21")
                        If mPER.IsAnioInicio = True Then
                            EX21 = mVAC_EXENTO
                        ElseIf mVAC_EXENTO.ToString = .AcumuladoAnual.ToString Then
                            EX21 = 0
                        Else
                            EX21 = mVAC_EXENTO - .AcumuladoAnual
                        End If

                        ' An accumulated amount above the cap would make the remainder negative;
                        ' it is clamped to zero, so the whole premium becomes taxable.
                        If EX21 < 0 Then EX21 = 0
                        ' The remainder covers the whole premium, so all of it is exempt and
                        ' Gravado is zero.
                        If EX21 > mCONC.Item("21").Total Then
                            mCONC.Item("EX21").Total = mCONC.Item("21").Total
                            mCONC.Item("21").Exento = mCONC.Item("21").Total
                            mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                        ElseIf EX21 > 0 Then
                            mCONC.Item("EX21").Total = EX21
                            mCONC.Item("21").Exento = EX21
                            mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                        Else
                            mCONC.Item("EX21").Total = 0
                            mCONC.Item("21").Exento = 0
                            mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                        End If
                    End With

                ElseIf mVAC_EXENTO > .Item("21").Total And .Item("21").Total > 0 Then
                    ' Without an annual collection, the single-period cap is used as in
                    ' p_21_PRIMA_VACACIONAL_.
                    .Item("EX21").Total = .Item("21").Total
                    .Item("PGR1").Total += .Item("21").Total - mVAC_EXENTO
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    ' This branch also handles a zero premium, in which case EX21 still records
                    ' the full cap.
                    .Item("EX21").Total = mVAC_EXENTO
                    .Item("21").Exento = mVAC_EXENTO
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                ' EXEN accumulates the exempt amount across concepts, so it relies on EX21 having
                ' been set on every path above.
                .Item("EXEN").Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium: pays f_vaca days of SueldoDiario at the f_pvaca percentage once, in the
    ''' period whose window contains the anniversary of the hire date in the current fiscal year.
    ''' One company and category combination is routed to the proportional variant instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim DIAS_PROP As Integer = 0
            Dim MESES_VACA As Integer = 0
            Dim foto As Boolean = False
            Dim mFechaInicialAux As Date = Nothing
            Dim mFechaFinalAux As Date = Nothing

            With mCONC
                If mTRAB.ClaveCompania.Trim() = "003" And mTRAB.CategoriaFactor = "S" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRAB, mPER, mCONC, mCONCANUAL)
                Else
                    Dim EX21 As Double
                    Dim VAC_EXENTO As Double = IIf(mCONC.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' A hire date equal to the Date default (midnight of the zero date) is treated
                    ' as unset, and FechaAlta is used.
                    Dim mFechaVacaR As Date = IIf(mTRAB.FechaIngreso = #12:00:00 AM#, mTRAB.FechaAlta, mTRAB.FechaIngreso)

                    ' In a non-leap period a 29 February hire date is moved to 28 February, so the
                    ' anniversary string below forms a valid date.
                    If Not mPER.IsBisiesto And mFechaVacaR.Day.ToString = "29" And mFechaVacaR.Month.ToString = "2" Then
                        mFechaVacaR = mFechaVacaR.AddDays(-1)
                    End If
                    ' The anniversary as day/month/year text in the period's Ejercicio year. The
                    ' window test reads it back as a Date through implicit conversion, which
                    ' depends on a culture that parses the day first.
                    Dim IngresoEjercicio As String = mFechaVacaR.Day.ToString & "/" & mFechaVacaR.Month.ToString & "/" & mPER.Ejercicio.ToString.Trim

                    ' "PA" uses the period's own dates as the window and is always eligible. "IM"
                    ' and "FM" use the whole accumulation month but are eligible only in its first
                    ' or last period. Any other frequency leaves foto False, so no premium is
                    ' computed.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        mFechaInicialAux = mPER.FechaInicial
                        mFechaFinalAux = mPER.FechaFinal
                        foto = True
                    End If
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        mFechaInicialAux = CDate("1/" & mPER.MesAcumula & "/" & mPER.Ejercicio)
                        ' The month's last day comes from Dias_Mes, and the year from Ejercicio
                        ' rather than the period dates.
                        mFechaFinalAux = CDate(CStr(mPER.Dias_Mes) & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio)
                        If mPER.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            foto = True
                        End If
                        If mPER.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            foto = True
                        End If
                    End If

                    MESES_VACA = mTRAB.f_vaca
                    DIAS_PROP = mTRAB.f_pvaca
                    ' The premium is paid only when the window is eligible, the hire date falls
                    ' before the window starts (which excludes the hiring year itself), and this
                    ' year's anniversary falls inside the window. With a hire date of 15/3/2018
                    ' and a PA period of 1/3 to 15/3/2024, it is paid once: 12 days at 500 with
                    ' f_pvaca 25 gives 1500.
                    If foto = True And mFechaVacaR < mFechaInicialAux And mFechaInicialAux <= IngresoEjercicio And mFechaFinalAux >= IngresoEjercicio Then
                        Dim mAntig = Convert.ToDouble(Decimal.Truncate(DateDiff(DateInterval.Day, mFechaVacaR, mPER.FechaInicial.AddMonths(-2)) / 365))
                        '===========================================================
                        '21.- PRIMA_VACACIONAL 
                        '===========================================================
                        .Item("21").Total = MESES_VACA * mTRAB.SueldoDiario * (DIAS_PROP / 100)
                        .Item("21").Cap1 = MESES_VACA

                        ' Same annual-remainder split as the proportional variant: full cap in the
                        ' first period of the year, otherwise the cap minus the accumulated
                        ' amount, clamped at zero.
                        If Not (mCONCANUAL Is Nothing) Then
                            With mCONCANUAL.Item("EX21")
                                If mPER.IsAnioInicio = True Then
                                    EX21 = VAC_EXENTO
                                ElseIf VAC_EXENTO.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    EX21 = 0
                                Else
                                    EX21 = VAC_EXENTO - .AcumuladoAnual
                                End If

                                If EX21 < 0 Then EX21 = 0
                                If EX21 > mCONC.Item("21").Total Then
                                    mCONC.Item("EX21").Total = mCONC.Item("21").Total
                                    mCONC.Item("21").Exento = mCONC.Item("21").Total
                                    mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                                ElseIf EX21 > 0 Then
                                    mCONC.Item("EX21").Total = EX21
                                    mCONC.Item("21").Exento = EX21
                                    mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                                ElseIf EX21 = 0 Then
                                    mCONC.Item("EX21").Total = 0
                                    mCONC.Item("21").Exento = 0
                                    mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                                End If
                            End With
                        ElseIf VAC_EXENTO > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - VAC_EXENTO
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = VAC_EXENTO
                            .Item("21").Exento = VAC_EXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                    ' Runs even when no premium was paid this period, adding whatever EX21
                    ' currently holds.
                    .Item("EXEN").Total += .Item("EX21").Total
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured premium: Cap1 days at the worker's f_pvaca percentage, or Cap3 as a direct amount.
    ''' The same annual exemption split follows. When not captured, Total keeps its existing value.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCONCANUAL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim mVAC_EXENTO As Double = IIf(mCONC.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            With mCONC
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' f_pvaca is written into Cap2 so the percentage applied is kept on the
                        ' concept alongside the days.
                        .Item("21").Cap2 = mTRAB.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTRAB.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If Not (mCONCANUAL Is Nothing) Then

                    Dim EX21 As Double

                    With mCONCANUAL.Item("EX21")
                        ' There is no text-equality shortcut here; an accumulated amount equal to
                        ' the cap gives zero through the subtraction anyway.
                        If mPER.IsAnioInicio = True Then
                            EX21 = mVAC_EXENTO
                        Else
                            EX21 = mVAC_EXENTO - .AcumuladoAnual
                        End If

                        If EX21 < 0 Then EX21 = 0
                        If EX21 > mCONC.Item("21").Total Then
                            mCONC.Item("EX21").Total = mCONC.Item("21").Total
                            mCONC.Item("21").Exento = mCONC.Item("21").Total
                            mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                        ElseIf EX21 > 0 Then
                            mCONC.Item("EX21").Total = EX21
                            mCONC.Item("21").Exento = EX21
                            mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                        Else
                            mCONC.Item("EX21").Total = 0
                            mCONC.Item("21").Exento = 0
                            mCONC.Item("21").Gravado = mCONC.Item("21").Total - mCONC.Item("21").Exento
                        End If
                    End With

                ElseIf mVAC_EXENTO > .Item("21").Total And .Item("21").Total > 0 Then
                    .Item("EX21").Total = .Item("21").Total
                    .Item("PGR1").Total += .Item("21").Total - mVAC_EXENTO
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = mVAC_EXENTO
                    .Item("21").Exento = mVAC_EXENTO
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prior-year vacation premium: the captured Cap1 is the amount, fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONC
                If .Item("21A").Capturado = True Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If

                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity award: the first non-zero of Cap1, Cap2 and Cap3 becomes the total, whatever
    ''' the Capturado flag says. When all three are zero, Total keeps its existing value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONC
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
            System.Windows.Forms.MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured Cap1 is the amount; it is fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONC
                If .Item("23").Capturado = True Then .Item("23").Total = .Item("23").Cap1
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overpayment discount: the captured amount is negated, so Cap1 of 200 gives -200, and Gravado
    ''' is negative by the same amount. It is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONC
                If .Item("24").Capturado = True Then .Item("24").Total = .Item("24").Cap1 * -1
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive, following the same first-non-zero pattern over Cap1 to Cap3 as concept "22".
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONC
                If Not .Item("25").Cap1 = 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf Not .Item("25").Cap2 = 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf Not .Item("25").Cap3 = 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total += .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid: the captured monthly amount prorated by payroll days. For company "008" it is
    ''' divided over 30, for category "C" over 15, and otherwise over the days in the month of the
    ''' period start. Cap1 of 3000 with 15 days in a 31-day month gives 1451.61.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasMes As Integer = DateTime.DaysInMonth(Microsoft.VisualBasic.DateAndTime.Year(mPER.FechaInicial), Microsoft.VisualBasic.DateAndTime.Month(mPER.FechaInicial))

            Dim DiasNomina As Double
            ' Payroll days are the DVIG, DVAC, SEPD and DPEND totals minus the DIASF, DIASP and
            ' DIASS totals; the result can be fractional or negative.
            DiasNomina = (mCONC.Item("DVIG").Total + mCONC.Item("DVAC").Total + mCONC.Item("SEPD").Total + mCONC.Item("DPEND").Total)
            DiasNomina = DiasNomina - (mCONC.Item("DIASF").Total + mCONC.Item("DIASP").Total + mCONC.Item("DIASS").Total)

            With mCONC
                ' The double negative is equivalent to Capturado being True; when it is not
                ' captured, Total keeps its existing value.
                If Not .Item("27").Capturado = False Then
                    If mTRAB.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = .Item("27").Cap1 / 30 * DiasNomina
                    Else
                        If mTRAB.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = .Item("27").Cap1 / 15 * (DiasNomina)
                        Else
                            .Item("27").Total = .Item("27").Cap1 / DiasMes * (DiasNomina)
                        End If

                    End If

                End If


                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fuel aid: the captured Cap1 is the amount, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With mCONC
                If .Item("27B").Capturado = True Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

End Class
