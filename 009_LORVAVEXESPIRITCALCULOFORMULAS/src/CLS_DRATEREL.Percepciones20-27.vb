' Computes a set of payroll concepts on a shared collection that is keyed by concept code. Each
' method reads the captured inputs Cap1–Cap3, other concepts' totals and worker data, writes
' Total, Exento and Gravado, and adds into the running totals PGR1 and EXEN. Call order matters:
' 20 and 20A must be computed before the proportional branch of 21, and 20A marks 21 as captured.
' p_21_PRIMA_VACACIONAL_ picks the proportional, anniversary or captured variant by company key
' and gPARAMS02 settings, and the annual collection, when given, caps the exempt part across the
' year. Every method returns Nothing and shows any exception in a message box, so fields already
' written stay as they are.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODULARIZACION
Imports CONSOFT.CORE.RUNTIME.HERRAMIENTAS
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO
#Region "IMPLEMENTACION DE INTERFACE"


#Region "Percepciones"
    ''' <summary>p_20_VACACIONES</summary>
    ''' <remarks>CAPTURADO en TELE</remarks>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                ' A captured entry with Cap1 set is a day count priced at the daily salary, and
                ' those days are copied into DVAC.Cap1. With Cap1 zero, Cap2 is taken as a
                ' ready-made amount. Example: Cap1 = 6 and SueldoDiario = 500 give a Total of
                ' 3000.
                If mCONCEPTOS("20").Capturado Then
                    If mCONCEPTOS("20").Cap1 <> 0 Then
                        mCONCEPTOS("20").Total = mCONCEPTOS("20").Cap1 * .SueldoDiario
                        mCONCEPTOS("DVAC").Cap1 = mCONCEPTOS("20").Cap1
                    Else
                        mCONCEPTOS("20").Total = mCONCEPTOS("20").Cap2
                    End If
                Else
                    ' When nothing is captured, the days come from DVAC.Total and are echoed into
                    ' Cap1. If DVAC.Total is zero or negative, Total keeps whatever value it
                    ' already held.
                    If mCONCEPTOS("DVAC").Total > 0 Then
                        mCONCEPTOS("20").Total = .SueldoDiario * mCONCEPTOS("DVAC").Total
                        mCONCEPTOS("20").Cap1 = mCONCEPTOS("DVAC").Total
                    End If
                End If

                ' The amount is added to the PGR1 running total, and because Exento is forced to 0
                ' it is fully taxed.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("20").Total
                mCONCEPTOS("20").Exento = 0
                mCONCEPTOS("20").Gravado = mCONCEPTOS("20").Total - mCONCEPTOS("20").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
#End Region


    ''' <summary>
    ''' Prices the factor of entitlement days per year over the days paid in the period, and leaves
    ''' the same factor on concept 21 as a captured value.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERI As CLS_PERIODO = mPERIODO


                ' DiasMes is the length of the month in which the period starts, not the month in
                ' which it ends.
                Dim DiasMes As Integer = Date.DaysInMonth(Year(PERI.FechaInicial), Month(PERI.FechaInicial))
                Dim DrAntig As DataRow()
                Dim FactorDia As Double
                Dim Ant As Integer
                Dim BisiesFM As Integer = 0

                ' One extra day is paid only when all five conditions hold: a 31-day month, a
                ' period category starting with "Q", the last period of the month, a worker type
                ' starting with "C", and the PagoConfianza flag.
                If DiasMes = 31 And Mid(PERI.Categoria, 1, 1) = "Q" And PERI.IsMesFin And Mid(TRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    BisiesFM = 1
                End If

                ' The year of service: completed years up to the period end, plus one. A hire late
                ' in one year and a period ending early the next give 0, so Ant is 1.
                Ant = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'SUMAR ANTIGUEDAD
                ' Single quotes in the worker type are doubled so the value stays a literal inside
                ' the DataTable filter. The seniority year is compared as text.
                DrAntig = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Ant & "'")

                'TOMA VALORES DEL FACTOR PARA PATRONES DE PAGO
                '------------------------------------------------------------
                FactorDia = 0
                ' If no row matches, FactorDia stays 0, so 20A's Total and 21's Cap1 both become
                ' 0.
                If DrAntig.Length > 0 Then
                    Dim DiasVaca As Integer = CInt(DrAntig(0)("dias_vacaciones"))
                    Dim PorM As Double = CDbl(DrAntig(0)("porcentaje_prima"))

                    ' FactorDia is the entitlement days spread over a 365-day year. For example,
                    ' 12 days gives 0.032877.
                    FactorDia = DiasVaca / 365
                End If


                'ACCION
                '------------------------------------------------------------
                .Item("21").Cap1 = FactorDia           'Porcentaje de vacaciones
                .Item("21").Capturado = True

                .Item("20A").Cap1 = FactorDia
                ' Worked example: a factor of 12/365, DNOM 15, DPEND 0, one extra day and
                ' SueldoDiario 500 give 0.032877 × 16 × 500 = 263.01. The result is fully taxed.
                .Item("20A").Total = FactorDia * (.Item("DNOM").Total + .Item("DPEND").Total + BisiesFM) * TRAB.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function

    ''' <summary>p_21_PRIMA_VACACIONAL</summary>
    ''' <remarks> MULTI-cls </remarks>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Dispatch point for concept 21. A captured entry is priced here, and otherwise one of the
        ' three variants below does the work. Unlike those variants, the captured branch here does
        ' not add EX21 into EXEN.
        Try
            With mCONCEPTOS

                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERI As CLS_PERIODO = mPERIODO
                Dim ANUA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


                ' The exemption cap is 15 daily units: UMA_Diario when the concept's Exento_UMA
                ' flag is set, otherwise SalarioMinimoDf. For example, a daily value of 100 gives
                ' a cap of 1500.
                Dim M_EXENTO As Double = IIf((.Item("21").Exento_UMA), gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                '------------------------------------------------------------
                'Proceso Retroactivo       C a p t u r a d o
                '------------------------------------------------------------
                If .Item("21").Capturado = True Then
                    ' Cap1 is a day count priced at the daily salary times the f_pvaca percentage.
                    ' Cap2 is a ready-made amount. With neither set, the Total is 0.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * TRAB.SueldoDiario * (TRAB.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0.0
                    End If
                    ' EX21 is reset first, so a zero Total leaves both EX21 and the Exento and
                    ' Gravado fields of 21 as they were.
                    .Item("EX21").Total = 0.0
                    If .Item("21").Total <> 0 Then
                        ' When the cap exceeds the Total, all of it is exempt. Otherwise the cap
                        ' is exempt and the rest is taxed. Example: Total 2000 with cap 1500 gives
                        ' Exento 1500 and Gravado 500.
                        If M_EXENTO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            ' In this branch Total minus the cap is negative, so PGR1 goes down by
                            ' the unused part of the cap. Example: Total 1000 with cap 1500 lowers
                            ' PGR1 by 500.
                            .Item("PGR1").Total += .Item("21").Total - M_EXENTO
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = M_EXENTO
                            .Item("21").Exento = M_EXENTO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                Else
                    '
                    '                  AQUI CORRECCION 17/01/12
                    '
                    If TRAB.ClaveCompania.Trim = "003" And TRAB.CategoriaFactor.Trim = "C" Then
                        ' For company "003" only the "C" factor category is calculated, through
                        ' the anniversary variant. Other "003" categories leave concept 21
                        ' untouched on this path.
                        Call Me.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRAB, PERI, mCONCEPTOS, ANUA)
                    End If
                    '
                    '----------- FIN ---------
                    '
                    If TRAB.ClaveCompania.Trim <> "003" Then
                        ' TipoPrimaVacacional selects the variant: "P" for proportional, "A" for
                        ' anniversary, "C" for captured. Any other value computes nothing.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            Call Me.p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRAB, PERI, mCONCEPTOS, ANUA)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            Call Me.p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRAB, PERI, mCONCEPTOS, ANUA)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            Call Me.p_21_PRIMA_VACACIONAL_CAPTURADA_(TRAB, PERI, mCONCEPTOS, ANUA)
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices concept 21 as a percentage of what 20 and 20A produced in the period, then splits it
    ''' into exempt and taxed parts against the cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERI As CLS_PERIODO = mPERIODO
                Dim ANUA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


                Dim EXPVANN As CLS_CONCEPTO                    'Exento PV anual
                Dim GRAVADO_ANNO As Double                     'Gravado PV anual
                Dim M_EXENTO As Double = IIf((.Item("21").Exento_UMA), gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                '------------------------------------------------------------
                'Proceso Retroactivo       C a p t u r a d o
                '------------------------------------------------------------
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * TRAB.SueldoDiario * (TRAB.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ' Cap3 is read as a percentage of the period's 20 and 20A totals.
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0.0
                    End If
                Else
                    ' This depends on 20 and 20A being computed first. Example: 20 = 0, 20A =
                    ' 263.01 and f_pvaca 25 give 65.75. Cap1 records the combined days or factor
                    ' from both concepts.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (TRAB.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                If Not (ANUA Is Nothing) Then
                    EXPVANN = ANUA.Item("EX21")
                    ' GRAVADO_ANNO holds the cap still available this year. In the first period of
                    ' the year it is the whole cap. Otherwise it is the cap minus the EX21
                    ' accumulated so far, and text-equal values give 0. Example: cap 1500 with
                    ' 1200 already used leaves 300.
                    GRAVADO_ANNO = If(PERI.IsAnioInicio, M_EXENTO, If(M_EXENTO.ToString = EXPVANN.AcumuladoAnual.ToString, 0, M_EXENTO - EXPVANN.AcumuladoAnual))
                    If GRAVADO_ANNO < 0 Then GRAVADO_ANNO = 0

                    ' With 300 available and a Total of 500, Exento becomes 300 and Gravado 200.
                    ' With nothing available, all of the Total is taxed.
                    If GRAVADO_ANNO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf GRAVADO_ANNO > 0 Then
                        .Item("EX21").Total = GRAVADO_ANNO
                        .Item("21").Exento = GRAVADO_ANNO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without an annual collection, each period gets the full cap, with the same
                    ' PGR1 adjustment as in the dispatcher.
                    If M_EXENTO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - M_EXENTO
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = M_EXENTO
                        .Item("21").Exento = M_EXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If


                ' Every branch above sets EX21.Total, so EXEN always receives this period's exempt
                ' amount.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays concept 21 in full once, in the period whose payment window contains the worker's hire
    ''' anniversary for the fiscal year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        'ANIVERSARIO DE INGRESO
        Dim MESES As Integer = 0
        Dim anos As Integer = 0
        Dim GRAVADO_ANNO As Double        'Gravado PV anual
        Dim M_EXENTO As Double
        Dim EXPVANN As CLS_CONCEPTO        'Exento PV anual
        Dim factor As Integer
        Dim FechaConsulta As Date
        Dim FechaAniversario As String
        Dim FECHA_INICIO_FRACCIONADO As Date, FECHA_FINAL_FRACCIONADO As Date, EsFracVac As Boolean = False


        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERI As CLS_PERIODO = mPERIODO
                Dim ANUA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                ' Company "003" with category "S" is handed entirely to the proportional variant.
                ' That variant adds to EXEN itself, and the addition below sits in the Else
                ' branch, so EXEN is not added twice.
                If TRAB.ClaveCompania.Trim = "003" And TRAB.CategoriaFactor = "S" Then
                    Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRAB, PERI, mCONCEPTOS, ANUA)
                Else
                    M_EXENTO = IIf((.Item("21").Exento_UMA), gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' A FechaIngreso equal to the default date falls back to FechaAlta.
                    FechaConsulta = CDate(IIf(TRAB.FechaIngreso = Nothing, TRAB.FechaAlta, TRAB.FechaIngreso))

                    ' A 29 February hire date becomes 28 February in non-leap periods, so the
                    ' anniversary built below is a valid date.
                    If PERI.IsBisiesto = False And FechaConsulta.Day.ToString = "29" And FechaConsulta.Month.ToString = "2" Then
                        FechaConsulta = FechaConsulta.AddDays(-1)
                    End If

                    'VALIDA EL PERIODO QUE LE CORRESPONDE PAGAR
                    FechaAniversario = FechaConsulta.Day.ToString & "/" & FechaConsulta.Month.ToString & "/" & PERI.Ejercicio.ToString.Trim

                    ' With "PA", the window is the period itself, so any period can pay.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        FECHA_INICIO_FRACCIONADO = PERI.FechaInicial
                        FECHA_FINAL_FRACCIONADO = PERI.FechaFinal
                        EsFracVac = True
                    End If

                    'REVISION 2018
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        ' With "IM" or "FM", the window is the whole accumulation month, but
                        ' payment is allowed only in its first period ("IM") or its last period
                        ' ("FM"). Any other frequency leaves EsFracVac False, so nothing is
                        ' computed.
                        FECHA_INICIO_FRACCIONADO = CDate("1" & "/" & PERI.MesAcumula & "/" & PERI.Ejercicio)
                        FECHA_FINAL_FRACCIONADO = CDate(PERI.Dias_Mes & "/" & PERI.MesAcumula & "/" & PERI.Ejercicio)
                        If PERI.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then EsFracVac = True
                        If PERI.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then EsFracVac = True
                    End If

                    ' f_vaca supplies the entitlement days and f_pvaca the percentage applied to
                    ' them.
                    anos = TRAB.f_vaca
                    MESES = TRAB.f_pvaca

                    '&& INICIA PV EN ANIVERSARIO CUANDO INDIQUE EL TRABAJADOR QUE LE CORRESPONDE (fvaca) y pago es semanal
                    If EsFracVac = True And FechaConsulta < FECHA_INICIO_FRACCIONADO And FECHA_INICIO_FRACCIONADO <= CDate(FechaAniversario) And FECHA_FINAL_FRACCIONADO >= CDate(FechaAniversario) Then
                        '&& calcula monto exento de p.v y si hay que gravar
                        factor = CInt(Int(DateDiff(DateInterval.Day, FechaConsulta, PERI.FechaInicial.AddMonths(-2)) / 365))
                        ' Payment requires that the hire date falls before the window start and
                        ' that the anniversary falls inside the window. Example: 12 days × 500 ×
                        ' 25 / 100 = 1500.
                        .Item("21").Total = anos * TRAB.SueldoDiario * (MESES / 100)
                        .Item("21").Cap1 = anos  'Los años a los que tiene derecho
                        ' tiene prima variable
                        If (TRAB.ClaveCompania.Trim = "009") Then
                            ' For company "009", Total becomes a daily accrual, Total / 365,
                            ' multiplied by factor. In the And below, True converts to -1, so
                            ' factor is the day count from a fixed date to this calendar year's
                            ' anniversary when the period end reaches that anniversary, and 0
                            ' otherwise.
                            .Item("21").Cap3 = .Item("21").Total / 365
                            factor = CInt(DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaConsulta.Day.ToString & "/" & FechaConsulta.Month.ToString & "/" & Date.Now.Year)) _
                            And (CDate(PERI.FechaFinal) >= CDate(FechaConsulta.Day.ToString & "/" & FechaConsulta.Month.ToString & "/" & Date.Now.Year)))
                            .Item("21").Total = .Item("21").Cap3 * factor
                        End If
                        If Not (ANUA Is Nothing) Then
                            EXPVANN = ANUA.Item("EX21")
                            ' The same annual cap logic as in the proportional variant. The final
                            ' ElseIf is always reached once the negative case has been floored to
                            ' 0.
                            GRAVADO_ANNO = If(PERI.IsAnioInicio, M_EXENTO, If(M_EXENTO.ToString.Trim = EXPVANN.AcumuladoAnual.ToString.Trim, 0, M_EXENTO - EXPVANN.AcumuladoAnual))
                            If GRAVADO_ANNO < 0 Then GRAVADO_ANNO = 0
                            If GRAVADO_ANNO > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf GRAVADO_ANNO > 0 Then
                                .Item("EX21").Total = GRAVADO_ANNO
                                .Item("21").Exento = GRAVADO_ANNO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf GRAVADO_ANNO = 0 Then
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else
                            If M_EXENTO > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += .Item("21").Total - M_EXENTO
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = M_EXENTO
                                .Item("21").Exento = M_EXENTO
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If

                    ' This runs whether or not a prima was paid in this period, so EXEN receives
                    ' whatever EX21.Total holds at that point.
                    .Item("EXEN").Total += .Item("EX21").Total

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Applies the exemption split to a concept 21 amount that was either captured or already set
    ''' before this call.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim PERI As CLS_PERIODO = mPERIODO
                Dim ANUA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


                Dim EXPVANN As CLS_CONCEPTO                 'Exento PV anual
                Dim GRAVADO_ANNO As Double                   'Gravado PV anual
                Dim M_EXENTO As Double = IIf((.Item("21").Exento_UMA), gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                'RETROACTIVO - CAPTURADA
                If .Item("21").Capturado = True Then
                    '        recuperamos el porcentaje para llamar a la funcion p.o.
                    If .Item("21").Cap1 <> 0 Then
                        ' A captured Cap1 is priced with the worker's f_pvaca, which is stored in
                        ' Cap2. Without Cap1, Cap3 is taken as the amount. When nothing is
                        ' captured, the existing Total is kept.
                        .Item("21").Cap2 = TRAB.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * TRAB.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If


                If Not (ANUA Is Nothing) Then
                    EXPVANN = ANUA.Item("EX21")
                    ' Unlike the other variants, the remaining annual cap here is plain
                    ' subtraction, with no text comparison.
                    GRAVADO_ANNO = If(PERI.IsAnioInicio, M_EXENTO, M_EXENTO - EXPVANN.AcumuladoAnual)
                    If GRAVADO_ANNO < 0 Then GRAVADO_ANNO = 0
                    If GRAVADO_ANNO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf GRAVADO_ANNO > 0 Then
                        .Item("EX21").Total = GRAVADO_ANNO
                        .Item("21").Exento = GRAVADO_ANNO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If M_EXENTO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - M_EXENTO
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = M_EXENTO
                        .Item("21").Exento = M_EXENTO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' EX21 is set in every branch above, so its Total always reaches EXEN.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

#Region "Nuevas percepciones"
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' A captured Cap1 is the amount. Otherwise the existing Total is kept. The result
                ' is added to PGR1 and fully taxed.
                If .Item("21A").Capturado = True Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0.0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function
#End Region

    ''' <summary>p_22_PREMIOxPRODUCTIVIDAD_</summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' The first non-zero capture among Cap1, Cap2 and Cap3 wins. If all three are
                ' zero, Total keeps its prior value.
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

    ''' <summary>p_23_GRATIFICACION_10_MAYO_</summary>
    ''' <remarks>AUN NO</remarks>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured Cap1 becomes the amount, which is added to PGR1 and fully taxed.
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

    ''' <summary>p_24_DESCUENTO_PAGO_EN_EXCESO_</summary>
    ''' <remarks>CAPTURADO en TELE</remarks>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    ' The captured amount is stored negated. It is not added to PGR1.
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>p_25_INCENTIVO_</summary>
    ''' <remarks>AUN NO</remarks>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' Same precedence as concept 22: the first non-zero capture among Cap1 to Cap3
                ' becomes the Total.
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

#Region "Deduciones"

    '------------------------------------------------------------------------
    ' MODULO     : AYUDA RENTA
    ' DESCRIPCION: Regresa el concepto devengado de ayuda para renta completo o fraccionado
    '------------------------------------------------------------------------
    ''' <summary>27_p 26_AYUDA_RENTA</summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim PERI As CLS_PERIODO = mPERIODO
                Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

                Dim DiasMes As Integer = Date.DaysInMonth(Year(PERI.FechaInicial), Month(PERI.FechaInicial))
                Dim DiasPagados As Double = 0
                ' Paid days are the sum of DVIG, DVAC, SEPD and DPEND, minus DIASF, DIASP and
                ' DIASS.
                DiasPagados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                DiasPagados -= .Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total
                If .Item("27").Capturado Then

                    ' The captured monthly amount is prorated per paid day: over 30 days for
                    ' company "008", over 15 days for category "C", otherwise over the days in the
                    ' period's starting month. Example: 3000 over a 31-day month with 15 paid days
                    ' gives 1451.61.
                    If TRAB.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * DiasPagados
                    ElseIf TRAB.CategoriaFactor.Trim = "C" Then
                        .Item("27").Total = (.Item("27").Cap1 / 15) * DiasPagados
                    Else
                        .Item("27").Total = (.Item("27").Cap1 / DiasMes) * DiasPagados
                    End If

                End If

                ' The amount is added to PGR1 and, with Exento fixed at 0, fully taxed.
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0.0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
