' Computes one worker's vacation pay, vacation premium and several fixed earnings for a payroll
' period. Each method reads captured inputs (Capturado, Cap1 to Cap3) from the concept collection
' passed in and writes Total, Exento and Gravado back into it. Several methods also add their
' total to the PGR1 running sum, and the premium variants add the exempt part to EXEN.
' p_21_PRIMA_VACACIONAL_ sends concept 21 to a proportional, anniversary or captured variant by
' company code, worker category and gPARAMS02.TipoPrimaVacacional. Call order matters: p_20 and
' p_20A fill totals the proportional premium uses, and p_20A marks concept 21 as captured.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MAIN

Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Has no return type and no Return, so callers get Nothing; the result is written into the
    ''' concept objects in mCONCEPTOS.
    ''' </summary>
    Public Function p_20_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim Tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Pago de Vacaciones 
            ' ------------------

            If A("20").Capturado Then
                ' A captured day count wins over a captured amount. For example, Cap1 = 6 days
                ' with SueldoDiario = 400 gives 2400, and the days are copied into DVAC.Cap1 so
                ' that concept sees the same count.
                If A("20").Cap1 <> 0 Then
                    A("20").Total = (A("20").Cap1) * Tra.SueldoDiario
                    A("DVAC").Cap1 = A("20").Cap1
                Else
                    A("20").Total = A("20").Cap2
                End If

            Else

                ' When nothing was captured, the DVAC total is taken as vacation days. Cap1 stores
                ' that count so p_21_PRIMA_VACACIONAL_PROPORCIONAL_ can add it into the premium's
                ' day count.
                If A("DVAC").Total > 0 Then
                    A("20").Total = Tra.SueldoDiario * A("DVAC").Total
                    A("20").Cap1 = A("DVAC").Total

                End If

            End If

            ' Runs on every path, so a Total left from an earlier call is added to PGR1 again if
            ' no branch above replaced it.
            A("PGR1").Total += A("20").Total

            ' Exentos
            ' -------

            A("20").Exento = 0

            ' Gravados
            ' --------
            A("20").Gravado = A("20").Total - A("20").Exento


        Catch ex As Exception
            ' Errors are only shown, not rethrown, so A may hold partly updated values and later
            ' methods keep running on them.
            System.Windows.Forms.MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Accrues vacation pay in proportion to the days paid this period, at the yearly vacation-days
    ''' rate for the worker's type and seniority.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO

            Dim Meses As Integer
            Dim Aux() As DataRow
            Dim Pago31 As Integer = 0
            Dim pVac As Double

            ' Despite its name, Meses holds the number of days in the month where the period
            ' starts, such as 28 to 31.
            Meses = Date.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))

            ' Adds one extra paid day only when every condition holds: a 31-day month, a category
            ' starting with Q, a month-end period, a worker type starting with C, and the
            ' PagoConfianza parameter on. And evaluates every operand.
            If Meses = 31 And Mid(p.Categoria, 1, 1) = "Q" And p.IsMesFin And Mid(Tra.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                Pago31 = 1
            End If


            Dim Antiguedad As Integer
            ' Completed years of service, so the first year is 1: hired in December and
            ' evaluated the next January still gives 1.
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Apostrophes in the worker type are doubled so the DataTable filter literal stays
            ' well formed. Seniority is matched as text against the antiguedad column.
            Aux = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
            pVac = 0
            ' With no matching row, pVac stays 0, so both 20A and 21.Cap1 end up zero.
            If Aux.Length > 0 Then

                Dim DiasVac As Integer
                Dim PorcenPrima As Double
                DiasVac = Aux(0)("dias_vacaciones")
                PorcenPrima = Aux(0)("porcentaje_prima")

                pVac = DiasVac / 365
            End If


            ' Marks concept 21 as captured with pVac in Cap1. A later p_21_PRIMA_VACACIONAL_ then
            ' takes its captured branch and multiplies pVac by SueldoDiario and f_pvaca.
            A("21").Cap1 = pVac
            A("21").Capturado = True

            A("20A").Cap1 = pVac
            ' For example, 12 vacation days gives pVac = 12/365 ≈ 0.032877. With DNOM 15, DPEND 0
            ' and Pago31 1, that is 16 days × 0.032877 × 400 ≈ 210.41. This total is not added to
            ' PGR1.
            A("20A").Total = pVac * (A("DNOM").Total + A("DPEND").Total + Pago31) * Tra.SueldoDiario


            A("20A").Exento = 0

            A("20A").Gravado = A("20A").Total


        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the vacation premium (concept 21) directly when it was captured, and otherwise
    ''' hands off to a variant picked by company code and parameters.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        ' DIAS PAGADOS * SUELDO DIARIO * % PRIMA VACACIONAL / EJERCICIO

        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO
            Dim B As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' The exempt cap is 15 daily units: UMA_Diario when the concept is flagged Exento_UMA,
            ' otherwise SalarioMinimoDf. For example, a daily figure of 100 gives a cap of 1500.
            ' IIf evaluates both operands.
            Dim EXEN_21 As Double = IIf(A("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


            ' Remuneraciones sobre la base de 6.5% de prima de vacaciones
            ' ----------------------------------------------------------

            If A("21").Capturado Then
                If A("21").Cap1 <> 0 Then
                    ' Captured days × daily salary × premium percent. For example, 6 × 400 ×
                    ' 25/100 = 600.
                    A("21").Total = ((A("21").Cap1) * Tra.SueldoDiario) * (Tra.f_pvaca / 100)
                Else
                    If A("21").Cap2 <> 0 Then
                        A("21").Total = A("21").Cap2
                    Else
                        A("21").Total = 0
                    End If
                End If

                A("EX21").Total = 0

                ' A total below the cap is fully exempt. Otherwise the exempt part is the cap.
                ' With a cap of 1500, a total of 600 gives exempt 600 and taxed 0, while a total
                ' of 2000 gives exempt 1500 and taxed 500. A zero total leaves EX21 at 0 and
                ' Exento and Gravado unchanged.
                If A("21").Total <> 0 Then
                    If EXEN_21 > A("21").Total Then
                        A("EX21").Total = A("21").Total
                        A("PGR1").Total += (A("21").Total - EXEN_21)

                        A("21").Exento = A("21").Total

                        ' Gravados
                        A("21").Gravado = A("21").Total - A("21").Exento

                    Else
                        A("EX21").Total = EXEN_21
                        A("21").Exento = (EXEN_21)

                        ' Gravados
                        A("21").Gravado = A("21").Total - A("21").Exento
                    End If

                End If

            Else

                'VERSION POR PERIODO ANIVERSARIO
                '-----------------------------
                If Tra.ClaveCompania.Trim = "003" And Tra.CategoriaFactor.Trim = "C" Then
                    ' Company 003 runs the anniversary variant only for category C. For 003
                    ' workers in other categories, nothing is computed here.
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(Tra, p, A, B)


                End If
                'VERSION POR PERIODO NOMINA
                '-----------------------------
                If Tra.ClaveCompania.Trim <> "003" Then
                    ' Outside company 003, TipoPrimaVacacional picks the variant: P for
                    ' proportional, A for anniversary, C for captured. Any other value computes
                    ' nothing.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Tra, p, A, B)

                        Exit Function

                        'VERSION POR PERIODO ANIVERSARIO
                        '-----------------------------

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                        Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(Tra, p, A, B)


                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        Call p_21_PRIMA_VACACIONAL_CAPTURADA_(Tra, p, A, B)
                    End If

                End If
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the premium as a percentage of vacation pay. The exemption is limited by whatever
    ''' remains of the yearly cap after exemptions already accumulated in the annual concepts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Desconocida As Double
        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO
            Dim B As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim ConAnual As CLS_CONCEPTO

            ' The same 15-unit cap as in p_21_PRIMA_VACACIONAL_.
            Dim EXEN_21 As Double = IIf(A("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


            ' Remuneraciones sobre la base de 6.5% de prima de vacaciones
            ' ----------------------------------------------------------

            If A("21").Capturado Then
                If A("21").Cap1 <> 0 Then
                    A("21").Total = ((A("21").Cap1) * Tra.SueldoDiario) * (Tra.f_pvaca / 100)
                Else
                    If A("21").Cap2 <> 0 Then
                        A("21").Total = A("21").Cap2
                    ElseIf A("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage of this period's vacation pay. For example, 20 +
                        ' 20A totalling 2610 at Cap3 = 25 gives 652.50.
                        A("21").Total = (A("20").Total + A("20A").Total) * (A("21").Cap3 / 100)
                    Else
                        A("21").Total = 0
                    End If
                End If

            Else
                ' Depends on p_20 and p_20A having already run this period. Cap1 becomes the days
                ' from 20 plus the proportion held in 20A.Cap1.
                A("21").Total = (A("20").Total + A("20A").Total) * (Tra.f_pvaca / 100)
                A("21").Cap1 = (A("20").Cap1 + A("20A").Cap1)

            End If

            ' Exenciones 
            ' ----------

            If Not (B Is Nothing) Then


                ' EX21 in the annual collection carries the exemption already granted this year in
                ' AcumuladoAnual.
                ConAnual = B("EX21")


                ' 12/12/2005
                ' Validamos para el ajuste del mes.
                ' ---------------------------------
                If p.IsAnioInicio Then
                    ' The first period of the year gets the full cap. Later periods get the cap
                    ' minus the year's accumulated exemption.
                    Desconocida = EXEN_21
                Else
                    ' Comparing the printed forms gives exactly zero when the two values display
                    ' the same, instead of a tiny remainder from floating subtraction.
                    If EXEN_21.ToString = ConAnual.AcumuladoAnual.ToString Then
                        Desconocida = 0
                    Else
                        Desconocida = EXEN_21 - ConAnual.AcumuladoAnual
                    End If
                End If

                ' When the accumulated exemption already exceeds the cap, the remainder is clamped
                ' to zero so nothing negative is exempted.
                If Desconocida < 0 Then
                    Desconocida = 0
                End If

                ' For example, a cap of 1500 with 900 accumulated leaves 600. A total of 800 then
                ' gives exempt 600 and taxed 200, and a total of 400 is fully exempt.
                If Desconocida > A("21").Total Then
                    A("EX21").Total = A("21").Total
                    A("21").Exento = A("21").Total

                    ' Gravados
                    A("21").Gravado = A("21").Total - A("21").Exento

                Else
                    If Desconocida > 0 Then

                        A("EX21").Total = Desconocida
                        A("21").Exento = Desconocida

                        ' Gravados
                        A("21").Gravado = A("21").Total - A("21").Exento

                    Else

                        A("EX21").Total = 0
                        A("21").Exento = 0

                        ' Gravados
                        A("21").Gravado = A("21").Total - A("21").Exento

                    End If

                End If

            Else
                '24022007
                If (EXEN_21 > A("21").Total) And (A("21").Total > 0) Then
                    A("EX21").Total = A("21").Total
                    A("PGR1").Total += (A("21").Total - EXEN_21)

                    A("21").Exento = A("21").Total

                    ' Gravados
                    A("21").Gravado = A("21").Total - A("21").Exento

                Else

                    ' Reached when the total is at or above the cap, or not positive. Math.Min
                    ' takes the cap in the first case and the total itself in the second.
                    A("EX21").Total = Math.Min(EXEN_21, A("21").Total)
                    A("21").Exento = Math.Min(EXEN_21, A("21").Total)

                    ' Gravados
                    A("21").Gravado = A("21").Total - A("21").Exento
                End If

            End If



            ' EXEN collects exempt amounts across concepts, so this must run once per premium
            ' calculation.
            A("EXEN").Total += A("EX21").Total


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays the full annual premium when this year's hire-date anniversary falls inside the window
    ''' that the Frecuencia_PrimaVac parameter defines.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO
            Dim Ex_21X As Double
            Dim EXEN_21 As Double
            Dim B As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim DiasVac As Integer = 0
            Dim PorcenPrima As Integer = 0
            Dim CONCEPTOANUAL As CLS_CONCEPTO
            Dim IngresoUSD As Date
            Dim DiferenciaAniver As Double
            Dim DiasAniversario As Integer
            Dim FechaValida As String
            Dim AniverInicio As Date
            Dim AniverFin As Date
            Dim isPazoAniver As Boolean = False

            'VERSION POR PERIODO ANUAL
            '-----------------------------
            If Tra.ClaveCompania.Trim = "003" And Tra.CategoriaFactor = "S" Then

                ' Company 003 category S is redirected to the proportional variant. Exit Function
                ' skips the EXEN addition below, since that variant adds EX21 to EXEN itself.
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(Tra, p, A, B)
                Exit Function


            Else

                EXEN_21 = IIf(A("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' An unset FechaIngreso equals the default Date, so FechaAlta is used instead. IIf
                ' evaluates both operands.
                IngresoUSD = IIf(Tra.FechaIngreso = Nothing, Tra.FechaAlta, Tra.FechaIngreso)
                ' In a non-leap exercise, a 29 February hire date becomes 28 February so that the
                ' anniversary string below converts to a real date.
                If p.IsBisiesto = False And IngresoUSD.Day.ToString = "29" And IngresoUSD.Month.ToString = "2" Then
                    IngresoUSD = IngresoUSD.AddDays(-1)
                End If


                ' Builds this exercise's anniversary as day/month/year text. It is converted to
                ' Date under the current culture wherever it is compared or passed to CDate.
                FechaValida = IngresoUSD.Day.ToString & "/" & IngresoUSD.Month.ToString & "/" & p.Ejercicio.ToString.Trim


                'Definir fechas para periodo aniversario
                '-------------------------------------------------
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    ' With PA, the payroll period itself is the window, and every period can pay.
                    AniverInicio = p.FechaInicial
                    AniverFin = p.FechaFinal
                    isPazoAniver = True
                End If

                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                    ' With IM or FM, the window is the whole accumulation month, but payment
                    ' happens only in its first (IM) or last (FM) period. Any other frequency
                    ' leaves isPazoAniver False, and no premium is computed.
                    AniverInicio = CDate("1" & "/" & p.MesAcumula & "/" & p.Ejercicio)
                    AniverFin = CDate(p.Dias_Mes & "/" & p.MesAcumula & "/" & p.Ejercicio)

                    If (p.IsMesInicio) And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        isPazoAniver = True
                    End If

                    If (p.IsMesFin) And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        isPazoAniver = True
                    End If

                End If

                'Declaración de los Dias de vac normativos al cumplir el año
                DiasVac = Tra.f_vaca
                ' Assigning to the Integer PorcenPrima rounds a fractional percentage to the
                ' nearest integer, with halves going to the even value.
                PorcenPrima = Tra.f_pvaca


                'Primer año de Antiguedad
                If isPazoAniver And IngresoUSD < AniverInicio And AniverInicio <= FechaValida And AniverFin >= FechaValida Then
                    'PAGO proporcional al primer aniversario
                    'DIFERENTE
                    'PAGO completo al primer aniversario
                    '--------------------------------------------

                    DiferenciaAniver = Convert.ToDouble(Decimal.Truncate(DateDiff(DateInterval.Day, IngresoUSD, p.FechaInicial.AddMonths(-2)) / 365))

                    ' Reached only for a paying period whose window starts after the hire date and
                    ' contains this year's anniversary. For example, 12 days × 400 × 25/100 =
                    ' 1200.
                    A("21").Total = DiasVac * Tra.SueldoDiario * (PorcenPrima / 100)
                    A("21").Cap1 = DiasVac
                    ' For company 009, the full amount becomes a daily share (Cap3 = Total/365)
                    ' multiplied by a day count that is zero when the period ends before the
                    ' anniversary.
                    If Tra.ClaveCompania.Trim = "009" Then '20161129
                        A("21").Cap3 = A("21").Total / 365
                        ' The And is bitwise: CInt(True) is -1, which keeps every bit, and
                        ' CInt(False) is 0. So the day count drops to zero when the period
                        ' ends before this year's anniversary. The anniversary year comes from
                        ' p.Ejercicio.
                        DiasAniversario = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaValida)) And CInt(p.FechaFinal >= CDate(FechaValida))
                        A("21").Total = A("21").Cap3 * DiasAniversario
                    End If

                    'EXENCIONES y GRavadazos
                    If Not (B Is Nothing) Then

                        CONCEPTOANUAL = B("EX21")

                        ' 12/12/2005
                        ' Validamos para el ajuste del mes.
                        ' ---------------------------------
                        If p.IsAnioInicio Then
                            Ex_21X = EXEN_21
                        Else
                            ' Same remaining-cap logic as the proportional variant: full cap at
                            ' year start, otherwise cap minus AcumuladoAnual, clamped at zero.
                            If EXEN_21.ToString.Trim = CONCEPTOANUAL.AcumuladoAnual.ToString.Trim Then
                                Ex_21X = 0
                            Else
                                Ex_21X = EXEN_21 - CONCEPTOANUAL.AcumuladoAnual
                            End If
                        End If


                        If Ex_21X < 0 Then
                            Ex_21X = 0
                        End If

                        If Ex_21X > A("21").Total Then
                            A("EX21").Total = A("21").Total
                            A("21").Exento = A("21").Total

                            ' Gravados
                            A("21").Gravado = A("21").Total - A("21").Exento

                        Else
                            If Ex_21X > 0 Then

                                A("EX21").Total = Ex_21X
                                A("21").Exento = Ex_21X

                                ' Gravados
                                A("21").Gravado = A("21").Total - A("21").Exento

                            ElseIf Ex_21X = 0 Then
                                A("EX21").Total = 0
                                A("21").Exento = 0

                                ' Gravados
                                A("21").Gravado = A("21").Total - A("21").Exento

                            End If

                        End If

                    Else
                        ' With no annual concepts, only the per-period cap applies, as in the
                        ' proportional variant.
                        If (EXEN_21 > A("21").Total) And (A("21").Total > 0) Then
                            A("EX21").Total = A("21").Total
                            A("PGR1").Total += (A("21").Total - EXEN_21)
                            A("21").Exento = A("21").Total

                            ' Gravados
                            A("21").Gravado = A("21").Total - A("21").Exento
                        Else
                            A("EX21").Total = Math.Min(EXEN_21, A("21").Total)
                            A("21").Exento = Math.Min(EXEN_21, A("21").Total)

                            'Gravados
                            A("21").Gravado = A("21").Total - A("21").Exento
                        End If
                    End If

                End If

                ' Runs even when the anniversary test failed, in which case EX21 still holds its
                ' value on entry.
                A("EXEN").Total += A("EX21").Total

            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The premium is taken from captured data. Cap1 days are priced at the worker's f_pvaca
    ''' percent, and otherwise Cap3 is used as an amount.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim p As CLS_PERIODO = mPERIODO
            Dim B As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim CON21 As CLS_CONCEPTO
            Dim Desconocida As Double

            Dim EXEN_21 As Double = IIf(A("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


            ' Remuneraciones sobre la base de 6.5% de prima de vacaciones
            ' ----------------------------------------------------------

            If A("21").Capturado Then
                ' When concept 21 is not captured, Total keeps whatever value it had on entry, and
                ' the exemption below is applied to that value.
                If A("21").Cap1 <> 0 Then

                    ' Overwrites Cap2 with the worker's percentage, so any captured Cap2 is
                    ' replaced before it is used.
                    A("21").Cap2 = Tra.f_pvaca
                    A("21").Total = ((A("21").Cap1) * Tra.SueldoDiario) * (A("21").Cap2 / 100)

                Else
                    A("21").Total = A("21").Cap3
                End If

            End If

            ' Exenciones 
            ' ----------

            If Not (B Is Nothing) Then

                CON21 = B("EX21")

                If p.IsAnioInicio Then
                    Desconocida = EXEN_21
                Else
                    ' Unlike the other variants, the remainder is always found by subtraction,
                    ' then clamped at zero below.
                    Desconocida = EXEN_21 - CON21.AcumuladoAnual
                End If


                If Desconocida < 0 Then
                    Desconocida = 0
                End If

                If Desconocida > A("21").Total Then
                    A("EX21").Total = A("21").Total
                    A("21").Exento = A("21").Total

                    ' Gravados
                    A("21").Gravado = A("21").Total - A("21").Exento

                Else
                    If Desconocida > 0 Then

                        A("EX21").Total = Desconocida
                        A("21").Exento = Desconocida

                        ' Gravados
                        A("21").Gravado = A("21").Total - A("21").Exento

                    Else

                        A("EX21").Total = 0
                        A("21").Exento = 0

                        ' Gravados
                        A("21").Gravado = A("21").Total - A("21").Exento

                    End If

                End If

            Else

                ' Without annual concepts, a positive total under the cap is fully exempt.
                ' Otherwise Math.Min applies the per-period cap.
                If EXEN_21 > A("21").Total And (A("21").Total > 0) Then
                    A("EX21").Total = A("21").Total
                    A("PGR1").Total += (A("21").Total - EXEN_21)

                    A("21").Exento = A("21").Total

                    ' Gravados
                    A("21").Gravado = A("21").Total - A("21").Exento

                Else

                    A("EX21").Total = Math.Min(EXEN_21, A("21").Total)
                    A("21").Exento = Math.Min(EXEN_21, A("21").Total)

                    ' Gravados
                    A("21").Gravado = A("21").Total - A("21").Exento

                End If

            End If

            A("EXEN").Total += A("EX21").Total


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prior-year vacation premium: a captured Cap1 amount, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            'Prima vacacional ejercicios anteriores
            If A("21A").Capturado Then
                A("21A").Total = A("21A").Cap1
            End If

            A("PGR1").Total += A("21A").Total

            ' Exentos
            ' -------
            A("21A").Exento = 0
            ' Gravados
            ' --------
            A("21A").Gravado = A("21A").Total - A("21A").Exento

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3, whether or not the concept is flagged as
    ''' captured. For example, Cap1 0 and Cap2 300 gives 300. If all are zero, Total keeps its
    ''' previous value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Premio x productividad
            ' ----------------------

            If A("22").Cap1 <> 0 Then
                A("22").Total = A("22").Cap1
            Else
                If A("22").Cap2 <> 0 Then
                    A("22").Total = A("22").Cap2
                Else
                    If A("22").Cap3 <> 0 Then
                        A("22").Total = A("22").Cap3
                    End If
                End If
            End If

            A("PGR1").Total += A("22").Total

            ' Exentos
            ' -------
            A("22").Exento = 0

            ' Gravados
            ' --------
            A("22").Gravado = A("22").Total - A("22").Exento


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured Cap1 amount, added to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Gratificacion 10 mayo
            ' ---------------------

            If A("23").Capturado Then
                A("23").Total = A("23").Cap1
            End If

            A("PGR1").Total += A("23").Total

            ' Exentos
            ' -------
            A("23").Exento = 0

            ' Gravados
            ' --------
            A("23").Gravado = A("23").Total - A("23").Exento


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets the captured amount and its tax split but, unlike its neighbours, adds nothing to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Descuento x pago en exceso
            ' --------------------------

            If A("24").Capturado Then
                A("24").Total = A("24").Cap1
            End If

            ' Exentos
            ' -------
            A("24").Exento = 0

            ' Gravados
            ' --------
            A("24").Gravado = A("24").Total - A("24").Exento


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero rule as p_22_PREMIOxPRODUCTIVIDAD_, applied to concept 25.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Incentivo
            ' ---------

            If A("25").Cap1 <> 0 Then
                A("25").Total = A("25").Cap1
            Else
                If A("25").Cap2 <> 0 Then
                    A("25").Total = A("25").Cap2
                Else
                    If A("25").Cap3 <> 0 Then
                        A("25").Total = A("25").Cap3
                    End If
                End If
            End If

            A("PGR1").Total += A("25").Total

            ' Exentos
            ' -------
            A("25").Exento = 0

            ' Gravados
            ' --------
            A("25").Gravado = A("25").Total - A("25").Exento


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Prorates a captured rent-aid amount (Cap1) over the days paid this period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim A As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim p As CLS_PERIODO = mPERIODO
            Dim Tra As CLS_TRABAJADORc = mTRABAJADOR

            Dim Sueldo As Double
            Dim Meses As Integer

            Meses = Date.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))

            ' Paid days are DVIG, DVAC, SEPD and DPEND minus the DIASF, DIASP and DIASS totals.
            ' For example, 15 − 1 = 14.
            Sueldo = A("DVIG").Total + A("DVAC").Total + A("SEPD").Total + A("DPEND").Total
            Sueldo = Sueldo - (A("DIASF").Total + A("DIASP").Total + A("DIASS").Total)

            ' Ayuda Renta
            ' -----------

            If A("27").Capturado Then
                ' Company 008 is checked first and divides by 30. Category C divides by 15, and
                ' everyone else divides by the days in the starting month. For example, with Cap1
                ' = 3000 and 15 paid days: 1500 for company 008, and about 1451.61 in a 31-day
                ' month.
                If Tra.ClaveCompania.Trim = "008" Then
                    A("27").Total = ((A("27").Cap1 / 30) * Sueldo)
                ElseIf Tra.CategoriaFactor.Trim = "C" Then
                    A("27").Total = ((A("27").Cap1 / 15) * Sueldo) 'Agregado cuando hay ConCuincena CAMBIOS DE PIDIENTES. 11192018
                Else
                    A("27").Total = ((A("27").Cap1 / Meses) * Sueldo)
                End If
            End If

            A("PGR1").Total += A("27").Total

            ' Exentos
            ' -------
            A("27").Exento = 0

            ' Gravados
            ' --------
            A("27").Gravado = A("27").Total - A("27").Exento


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_ : " + ex.Message)
        End Try

    End Function


End Class
