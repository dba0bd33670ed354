' Computes one worker's benefit earnings for a payroll period: Sunday premium, vacation pay,
' advance vacations, vacation seventh day, vacation premium, productivity bonus, other earnings
' and year-end bonus. Each function reads a concept from the shared collection by its code, takes
' the entered inputs (Cap1, Cap2, Cap3 and the Capturado flag), the worker's daily salary and the
' global gPARAMS02 settings, and writes back Total, Exento and Gravado. The exempt part is capped
' at a multiple of either the daily UMA or SalarioMinimoDf, and is mirrored into companion
' concepts (EX19, EX21, EX30) and into the running totals EXEN, PGR1 and PGR2. The vacation
' functions must run before the vacation premium, because p_21_PRIMA_VACACIONAL_PROPORCIONAL_
' reads concepts 20 and 20A. Any exception is shown in a message box named after the function, and
' whatever fields were already written stay as they are.
#Region "Imports "
Imports VB = Microsoft.VisualBasic
#End Region

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

#Region "PRESTACIONES"

    ''' <summary>
    ''' Sunday premium is the number of Sundays worked times SueldoDiario times the PrimaDominical
    ''' factor. The exempt part is capped at one daily SMG per Sunday counted. A count in Cap2 takes
    ''' precedence over Cap1 and skips every exclusion check below.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim SMG As Double

            ' With no count in either input and no capture flag, concept 19 and EX19 are left
            ' exactly as they were. If the flag is set but both counts are zero, neither branch
            ' below runs, so nothing is computed either.
            If Conceptos.Item("19").Cap1 = 0 And Conceptos.Item("19").Cap2 = 0 And Conceptos.Item("19").Capturado = False Then
                Exit Function
            Else

                ' Example: Cap2 = 2 Sundays, SueldoDiario 500 and PrimaDominical 0.25 give a Total
                ' of 2 × 500 × 0.25 = 250.
                If Conceptos.Item("19").Cap2 <> 0 Then
                    Conceptos.Item("19").Total = Conceptos.Item("19").Cap2 * Trabajador.SueldoDiario * gPARAMS02.PrimaDominical
                    ' Exento_UMA on the concept chooses whether the per-Sunday cap uses the daily
                    ' UMA or SalarioMinimoDf.
                    SMG = VB.IIf(Conceptos.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap grows with the number of Sundays. Continuing the example with an SMG
                    ' of 100, the cap is 200, so 200 is exempt and 50 is taxable. A total at or
                    ' below the cap is fully exempt.
                    If Conceptos.Item("19").Total > SMG * Conceptos.Item("19").Cap2 Then
                        Conceptos.Item("EX19").Total = SMG * Conceptos.Item("19").Cap2
                        Conceptos.Item("19").Exento = SMG * Conceptos.Item("19").Cap2
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    Else
                        Conceptos.Item("EX19").Total = Conceptos.Item("19").Total
                        Conceptos.Item("19").Exento = Conceptos.Item("19").Total
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    End If

                    Exit Function
                End If
                ' The Cap1 path pays only after the worker passes four exclusions: worker type,
                ' department, position, and a Sunday rest day.
                If Conceptos.Item("19").Cap1 <> 0 Then


                    'No Paga prima dominical
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & Trabajador.TipoTrabajador.Trim & ",") <> 0 Then
                        ' An excluded worker has the capture flag cleared. Total, Exento and
                        ' Gravado are not reset, so any earlier values remain.
                        Conceptos.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & Trabajador.ClaveDepartamento.Trim & ",") <> 0 Then
                        Conceptos.Item("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & Trabajador.ClavePuesto.Trim & ",") <> 0 Then
                        Conceptos.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' A worker whose first or second rest day is Sunday gets no premium. The
                    ' comparison is against the exact uppercase text "DOMINGO" after trimming.
                    If Trabajador.Descanso1.Trim = "DOMINGO" Or Trabajador.Descanso2.Trim = "DOMINGO" Then
                        Conceptos.Item("19").Capturado = False
                        Exit Function
                    End If
                    ' This is the same formula as the Cap2 path, with Cap1 as the Sunday count.
                    Conceptos.Item("19").Total = Conceptos.Item("19").Cap1 * (Trabajador.SueldoDiario) * gPARAMS02.PrimaDominical

                    SMG = VB.IIf(Conceptos.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    '19.-  Prima Dominical
                    If Conceptos.Item("19").Total > SMG * Conceptos.Item("19").Cap1 Then
                        Conceptos.Item("EX19").Total = SMG * Conceptos.Item("19").Cap1
                        Conceptos.Item("19").Exento = SMG * Conceptos.Item("19").Cap1
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    Else
                        Conceptos.Item("EX19").Total = Conceptos.Item("19").Total
                        Conceptos.Item("19").Exento = Conceptos.Item("19").Total
                        Conceptos.Item("19").Gravado = Conceptos.Item("19").Total - Conceptos.Item("19").Exento
                    End If
                End If
            End If
            Exit Function
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller continues with whatever concept 19
            ' held at that point.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation pay. A captured Cap1 is a number of days paid at SueldoDiario; otherwise Cap2 is
    ''' taken as a ready amount. When nothing is captured, the days come from the DVAC concept's
    ''' Total. The result is always fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos.Item("20").Capturado = True Then
                If Conceptos.Item("20").Cap1 <> 0 Then
                    Conceptos.Item("20").Total = Conceptos.Item("20").Cap1 * (Trabajador.SueldoDiario)
                    ' The captured day count is copied into DVAC.Cap1 so that the day concept
                    ' shows the same days that were paid.
                    Conceptos.Item("DVAC").Cap1 = Conceptos.Item("20").Cap1
                Else
                    Conceptos.Item("20").Total = Conceptos.Item("20").Cap2
                End If
            Else
                ' Uncaptured vacation pays only when DVAC reports a positive day count. Otherwise
                ' Total keeps its previous value.
                If Conceptos.Item("DVAC").Total > 0 Then
                    Conceptos.Item("20").Total = Trabajador.SueldoDiario * Conceptos.Item("DVAC").Total
                    ' Cap1 is set to the days paid because p_21_PRIMA_VACACIONAL_PROPORCIONAL_
                    ' later reads 20.Cap1 as the day count behind its premium.
                    Conceptos.Item("20").Cap1 = Conceptos.Item("DVAC").Total
                End If
            End If
            ' Vacation pay has no exemption, so Gravado always equals Total.
            Conceptos.Item("20").Exento = 0
            Conceptos.Item("20").Gravado = Conceptos.Item("20").Total - Conceptos.Item("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as p_20_VACACIONES_, using concept 20F with DVAA as its day concept. For
    ''' example, 3 captured days at a SueldoDiario of 400 give 1200, and 3 is copied into DVAA.Cap1.
    ''' </summary>
    Public Function p_20F_VACACIONES_ANTICIPADAS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos.Item("20F").Capturado = True Then
                If Conceptos.Item("20F").Cap1 <> 0 Then
                    Conceptos.Item("20F").Total = Conceptos.Item("20F").Cap1 * (Trabajador.SueldoDiario)
                    Conceptos.Item("DVAA").Cap1 = Conceptos.Item("20F").Cap1
                Else
                    Conceptos.Item("20F").Total = Conceptos.Item("20F").Cap2
                End If
            Else
                If Conceptos.Item("DVAA").Total > 0 Then
                    Conceptos.Item("20F").Total = Trabajador.SueldoDiario * Conceptos.Item("DVAA").Total
                    Conceptos.Item("20F").Cap1 = Conceptos.Item("DVAA").Total
                End If
            End If
            Conceptos.Item("20F").Exento = 0
            Conceptos.Item("20F").Gravado = Conceptos.Item("20F").Total - Conceptos.Item("20F").Exento

        Catch ex As Exception
            MessageBox.Show("p_20F_VACACIONES_ANTICIPADAS: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation seventh-day pay. When captured, Cap1 is used directly as the amount. Otherwise the
    ''' SEPVA concept's Total is taken as a day count, recorded in Cap1 and multiplied by
    ''' SueldoDiario. The amount is fully taxable.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            If Conceptos.Item("20C").Capturado Then
                ' In this function a captured Cap1 is the money amount, not days, unlike concepts
                ' 20 and 20F.
                Conceptos.Item("20C").Total = Conceptos.Item("20C").Cap1
            Else
                Dim Cap1 As Double = Conceptos.Item("SEPVA").Total
                Conceptos.Item("20C").Cap1 = Cap1
                Conceptos.Item("20C").Total = Cap1 * Trabajador.SueldoDiario
            End If
            Conceptos.Item("20C").Exento = 0
            Conceptos.Item("20C").Gravado = Conceptos.Item("20C").Total - Conceptos.Item("20C").Exento

        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium entry point. Captured values are computed here against a flat 15-day cap.
    ''' Uncaptured values are handed to one of three routines chosen by
    ''' gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim ExentoAnual As Double

            ' The yearly exempt ceiling is 15 times the daily UMA or SalarioMinimoDf, depending on
            ' the concept's Exento_UMA flag.
            ExentoAnual = VB.IIf(Conceptos.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If Conceptos.Item("21").Capturado = True Then
                If Conceptos.Item("21").Cap1 <> 0 Then
                    ' Cap1 is days and f_pvaca is a percentage. For example, 6 days × 400 × 25/100
                    ' = 600.
                    Conceptos.Item("21").Total = Conceptos.Item("21").Cap1 * (Trabajador.SueldoDiario) * (Trabajador.f_pvaca / 100)
                ElseIf Not Conceptos.Item("21").Cap2 = 0 Then
                    Conceptos.Item("21").Total = Conceptos.Item("21").Cap2
                Else
                    Conceptos.Item("21").Total = 0
                End If

                ' A zero Total leaves Exento, Gravado and EX21 untouched.
                If Not (Conceptos.Item("21").Total = 0) Then
                    ' This path compares the total with the full 15-day ceiling and does not
                    ' subtract the exemption already used earlier in the year.
                    If (ExentoAnual > Conceptos.Item("21").Total) Then
                        Conceptos.Item("EX21").Total = Conceptos.Item("21").Total
                        Conceptos.Item("21").Exento = Conceptos.Item("21").Total
                        Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                    Else
                        Conceptos.Item("EX21").Total = ExentoAnual
                        Conceptos.Item("21").Exento = ExentoAnual
                        Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                    End If
                End If
                ' The captured path returns here without adding EX21 to EXEN, which only the three
                ' sub-routines do.
                Exit Function

            Else


                ' "P" selects proportional, "A" anniversary and "C" captured. Any other value
                ' leaves concept 21 uncomputed.
                If gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Trabajador, PERIODO, Conceptos, CONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(Trabajador, PERIODO, Conceptos, CONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(Trabajador, PERIODO, Conceptos, CONCEPTOSANUALES)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation premium, computed as a percentage of this period's vacation pay
    ''' (concepts 20 and 20A). The exempt part is capped by what is left of the 15-day yearly
    ''' allowance after earlier periods.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim SMG As Double
            Dim TOPEXENTO As Double
            Dim OBJEXENTO As CLS_CONCEPTO

            'PRIMA VACACIONAL
            SMG = VB.IIf(Conceptos.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            If Conceptos.Item("21").Capturado Then
                If Conceptos.Item("21").Cap1 <> 0 Then
                    Conceptos.Item("21").Total = Conceptos.Item("21").Cap1 * (Trabajador.SueldoDiario) * (Trabajador.f_pvaca / 100)
                ElseIf Not Conceptos.Item("21").Cap2 = 0 Then
                    Conceptos.Item("21").Total = Conceptos.Item("21").Cap2
                ElseIf Not Conceptos.Item("21").Cap3 = 0 Then
                    ' Cap3 is a percentage applied to the vacation pay already computed for
                    ' concepts 20 and 20A.
                    Conceptos.Item("21").Total = (Conceptos.Item("20").Total + Conceptos.Item("20A").Total) * (Conceptos.Item("21").Cap3 / 100)
                Else
                    Conceptos.Item("21").Total = 0
                End If
            Else
                ' Uncaptured, the premium is f_pvaca percent of the vacation pay. For example,
                ' (2000 + 0) × 25/100 = 500.
                Conceptos.Item("21").Total = (Conceptos.Item("20").Total + Conceptos.Item("20A").Total) * (Trabajador.f_pvaca / 100)
                ' Cap1 records the total vacation days behind the premium, taken from the days
                ' that p_20 and related routines stored in Cap1.
                Conceptos.Item("21").Cap1 = Conceptos.Item("20").Cap1 + Conceptos.Item("20A").Cap1
            End If
            '06/11/2012
            If Not CONCEPTOSANUALES Is Nothing Then
                OBJEXENTO = CONCEPTOSANUALES.Item("EX21")
                ' In the first period of the year the whole ceiling is available, whatever the
                ' accumulated figure shows.
                If PERIODO.IsAnioInicio = True Then
                    TOPEXENTO = SMG
                Else
                    ' The values are compared as text, so an accumulated exemption that prints the
                    ' same as the ceiling counts as fully used, even if the two Doubles differ in
                    ' tiny binary digits.
                    If SMG.ToString = OBJEXENTO.AcumuladoAnual.ToString Then
                        TOPEXENTO = 0
                    Else
                        TOPEXENTO = SMG - OBJEXENTO.AcumuladoAnual
                    End If
                End If
                ' An accumulated exemption above the ceiling leaves no allowance, never a negative
                ' one.
                If TOPEXENTO < 0 Then TOPEXENTO = 0
                ' Example: a ceiling of 1500 with 1000 already used leaves 500. A premium of 400
                ' is then fully exempt, while a premium of 800 gives 500 exempt and 300 taxable.
                If TOPEXENTO > Conceptos.Item("21").Total Then
                    Conceptos.Item("EX21").Total = Conceptos.Item("21").Total
                    Conceptos.Item("21").Exento = Conceptos.Item("21").Total
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                ElseIf TOPEXENTO > 0 Then
                    Conceptos.Item("EX21").Total = TOPEXENTO
                    ' The taxable excess is added to the PGR1 running total.
                    Conceptos.Item("PGR1").Total += Conceptos.Item("21").Total - TOPEXENTO
                    Conceptos.Item("21").Exento = TOPEXENTO
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                ElseIf (TOPEXENTO = 0) Then
                    ' With no allowance left, EX21 and Exento record a token 0.01 and the whole
                    ' Total is set as taxable.
                    Conceptos.Item("EX21").Total = 0.01
                    Conceptos.Item("21").Exento = 0.01
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total
                End If
            Else
                ' Without the annual collection, the full ceiling applies. A positive total below
                ' it is fully exempt; otherwise the whole ceiling is recorded as exempt.
                If (SMG > Conceptos.Item("21").Total And Conceptos.Item("21").Total > 0) Then
                    Conceptos.Item("EX21").Total = Conceptos.Item("21").Total
                    Conceptos.Item("PGR1").Total += Conceptos.Item("21").Total - SMG
                    Conceptos.Item("21").Exento = Conceptos.Item("21").Total
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                Else
                    Conceptos.Item("EX21").Total = SMG
                    Conceptos.Item("21").Exento = SMG
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                End If
            End If
            ' EX21 is added to the running exempt total EXEN on every path through this routine.
            Conceptos.Item("EXEN").Total += Conceptos.Item("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary vacation premium. It pays f_vaca days at f_pvaca percent only in the period or
    ''' month that contains the worker's hire anniversary, as set by Frecuencia_PrimaVac. The exempt
    ''' part uses the same yearly allowance rule as the proportional routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'Se modifico la rutina para calcular bien los dias de Prima vacacional
        'antes la rutina tomaba el año actual para calcular los dias y si resultaba bisiesto tomaba un año que NO tenia
        Dim OBJEXENTO As CLS_CONCEPTO
        Dim diasvac As Integer = 0
        Dim dias As Integer = 0
        Dim FechaIngreso As Date
        Dim FechaIngresoComparar As Date
        Dim TOPEXENTO As Double
        Dim SMG As Double
        Dim periodoprimavacini As Date
        Dim periodoprimavacfin As Date
        Dim aplica As Boolean = False
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            SMG = VB.IIf(Conceptos.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' FechaIngreso falls back to FechaAlta when it holds the default Date value.
            FechaIngreso = VB.IIf(Trabajador.FechaIngreso = Nothing, Trabajador.FechaAlta, Trabajador.FechaIngreso)

            ' In a non-leap period, a February 29 hire date moves to February 28 so that the
            ' anniversary built below names a real date.
            If Not PERIODO.IsBisiesto And VB.Day(FechaIngreso).ToString = "29" And VB.Month(FechaIngreso).ToString = "2" Then
                FechaIngreso = VB.DateAdd(DateInterval.Day, -1, FechaIngreso)
            End If

            ' The anniversary in the period's year, built as a Date.
            FechaIngresoComparar = New Date(PERIODO.Ejercicio, VB.Month(FechaIngreso), VB.Day(FechaIngreso))
            ' Under "PA" the window is the period itself, and every period is eligible.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                periodoprimavacini = PERIODO.FechaInicial
                periodoprimavacfin = PERIODO.FechaFinal
                aplica = True
            End If
            ' Under "IM" or "FM" the window is the whole accumulation month, from day 1 to
            ' Dias_Mes. It is paid only in the month's first period ("IM") or its last period
            ' ("FM"), so the anniversary is paid once per month window.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                periodoprimavacini = New Date(PERIODO.Ejercicio, PERIODO.MesAcumula, 1)
                periodoprimavacfin = New Date(PERIODO.Ejercicio, PERIODO.MesAcumula, PERIODO.Dias_Mes)
                If PERIODO.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    aplica = True
                End If
                If PERIODO.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    aplica = True
                End If
            End If
            ' f_vaca is the number of vacation days and f_pvaca is the premium percentage. Both
            ' are stored in Integer variables.
            diasvac = Trabajador.f_vaca
            dias = Trabajador.f_pvaca
            ' The worker must have been hired before the window starts, and the anniversary must
            ' fall inside it. For example, with a hire day of 10 and a window covering days 1 to
            ' 15 of the hire month in a later year, the premium is paid. A worker hired during the
            ' window gets nothing.
            If aplica = True And FechaIngreso < periodoprimavacini And periodoprimavacini <= FechaIngresoComparar And periodoprimavacfin >= FechaIngresoComparar Then

                ' Example: 12 days × 500 × 25/100 = 1500.
                Conceptos.Item("21").Total = diasvac * (Trabajador.SueldoDiario) * (dias / 100)
                Conceptos.Item("21").Cap1 = diasvac
                '20/01/2013
                If Not CONCEPTOSANUALES Is Nothing Then
                    OBJEXENTO = CONCEPTOSANUALES.Item("EX21")
                    If PERIODO.IsAnioInicio Then
                        TOPEXENTO = SMG
                    Else
                        ' This is the same text comparison of ceiling and accumulated exemption as
                        ' in the proportional routine, with both values trimmed.
                        If SMG.ToString.Trim = OBJEXENTO.AcumuladoAnual.ToString.Trim Then
                            TOPEXENTO = 0
                        Else
                            TOPEXENTO = SMG - OBJEXENTO.AcumuladoAnual
                        End If
                    End If
                    ' Unlike the proportional routine, no excess is added to PGR1 in this branch.
                    If TOPEXENTO < 0 Then TOPEXENTO = 0
                    If TOPEXENTO > Conceptos.Item("21").Total Then
                        Conceptos.Item("EX21").Total = Conceptos.Item("21").Total
                        Conceptos.Item("21").Exento = Conceptos.Item("21").Total
                        Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                    ElseIf TOPEXENTO > 0 Then
                        Conceptos.Item("EX21").Total = TOPEXENTO
                        Conceptos.Item("21").Exento = TOPEXENTO
                        Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                    ElseIf TOPEXENTO = 0 Then
                        Conceptos.Item("EX21").Total = 0.01
                        Conceptos.Item("21").Exento = 0.01
                        Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                    End If

                Else
                    If (SMG > Conceptos.Item("21").Total And Conceptos.Item("21").Total > 0) Then
                        Conceptos.Item("EX21").Total = Conceptos.Item("21").Total
                        Conceptos.Item("PGR1").Total += Conceptos.Item("21").Total - SMG
                        Conceptos.Item("21").Exento = Conceptos.Item("21").Total
                        Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                    Else
                        Conceptos.Item("EX21").Total = SMG
                        Conceptos.Item("21").Exento = SMG
                        Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                    End If
                End If

            End If
            ' This line also runs when the anniversary does not fall in the window, adding
            ' whatever EX21 already holds to EXEN.
            Conceptos.Item("EXEN").Total += Conceptos.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured vacation premium. Cap1 days × SueldoDiario × Cap2 percent is used when both values
    ''' are set; otherwise Cap3 is used as a plain amount. The yearly 15-day allowance caps the
    ''' exempt part.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim SMG As Double
            Dim TOPEXENTO As Double
            Dim OBJEXENTO As CLS_CONCEPTO

            SMG = VB.IIf(Conceptos.Item("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' A nonzero Cap3 triggers the calculation even without the capture flag. If neither
            ' applies, Total keeps its prior value.
            If Conceptos.Item("21").Capturado = True Or Not Conceptos.Item("21").Cap3 = 0 Then
                ' Example: Cap1 = 6 days, SueldoDiario 400 and Cap2 = 25 give 600. If either of
                ' Cap1 or Cap2 is zero, Cap3 is taken as the amount.
                If Conceptos.Item("21").Cap1 <> 0 AndAlso Conceptos.Item("21").Cap2 <> 0 Then
                    Conceptos.Item("21").Total = Conceptos.Item("21").Cap1 * Trabajador.SueldoDiario * (Conceptos.Item("21").Cap2 / 100)
                Else
                    Conceptos.Item("21").Total = Conceptos.Item("21").Cap3
                End If
            End If
            If Not CONCEPTOSANUALES Is Nothing Then
                OBJEXENTO = CONCEPTOSANUALES.Item("EX21")
                If PERIODO.IsAnioInicio = True Then
                    TOPEXENTO = SMG
                Else
                    ' This routine subtracts the accumulated exemption directly, with no text
                    ' comparison.
                    TOPEXENTO = SMG - OBJEXENTO.AcumuladoAnual
                End If
                If TOPEXENTO < 0 Then TOPEXENTO = 0
                ' When no allowance is left, EX21 and Exento become 0 and the whole Total is
                ' taxable.
                If TOPEXENTO > Conceptos.Item("21").Total Then
                    Conceptos.Item("EX21").Total = Conceptos.Item("21").Total
                    Conceptos.Item("21").Exento = Conceptos.Item("21").Total
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                Else
                    Conceptos.Item("EX21").Total = TOPEXENTO
                    Conceptos.Item("21").Exento = TOPEXENTO
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                End If
            Else
                If (SMG > Conceptos.Item("21").Total And Conceptos.Item("21").Total > 0) Then
                    Conceptos.Item("EX21").Total = Conceptos.Item("21").Total
                    Conceptos.Item("21").Exento = Conceptos.Item("21").Total
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                Else
                    Conceptos.Item("EX21").Total = SMG
                    Conceptos.Item("21").Exento = SMG
                    Conceptos.Item("21").Gravado = Conceptos.Item("21").Total - Conceptos.Item("21").Exento
                End If
            End If
            ' EX21 is added to the running exempt total EXEN, as in the other two routines.
            Conceptos.Item("EXEN").Total += Conceptos.Item("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus. When captured, Cap1 is the amount; otherwise Total keeps whatever it
    ''' already held. It is always fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos.Item("22").Capturado Then
                Conceptos.Item("22").Total = Conceptos.Item("22").Cap1
            End If
            Conceptos.Item("22").Exento = 0
            Conceptos.Item("22").Gravado = Conceptos.Item("22").Total - Conceptos.Item("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Other earnings. Same rule as the productivity bonus: a captured Cap1 is the amount,
    ''' otherwise the existing Total stays, and nothing is exempt.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If Conceptos.Item("29").Capturado Then
                Conceptos.Item("29").Total = Conceptos.Item("29").Cap1
            End If
            Conceptos.Item("29").Exento = 0
            Conceptos.Item("29").Gravado = Conceptos.Item("29").Total - Conceptos.Item("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus. The exempt part is capped at 30 daily UMA or SalarioMinimoDf, minus what
    ''' EX30 has already accumulated this year. Overridable, so a derived class can replace the
    ''' calculation.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If Not mCONCEPTOS.Item("30").Cap1 = 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf Not mCONCEPTOS.Item("30").Cap2 = 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' Uncaptured, Cap1 is still read as a day count, using whatever value it holds
                ' when this runs.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' Example: a daily value of 100 gives a ceiling of 3000. With 1000 already accumulated
            ' in EX30, 2000 remains. mANUALES has no Nothing check here, so a missing collection
            ' raises an exception that ends in the message box.
            Dim EXENTO As Double = VB.IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The values are compared as text, so an accumulated amount that prints the same as
            ' the ceiling counts as fully used.
            If CStr(EXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                EXENTO = 0
            Else
                EXENTO -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' An exhausted or negative allowance is replaced by 0.01, so the bonus is then almost
            ' entirely taxable.
            EXENTO = VB.IIf(EXENTO <= 0, 0.01, EXENTO)

            ' Continuing the example, a bonus of 5000 against 2000 remaining gives 2000 exempt and
            ' 3000 taxable, and 3000 is added to PGR2.
            If (mCONCEPTOS.Item("30").Total > EXENTO) Then
                mCONCEPTOS.Item("EX30").Total = EXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = EXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                ' Here the bonus is fully exempt, so zero is added to PGR2.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

#End Region

End Class
