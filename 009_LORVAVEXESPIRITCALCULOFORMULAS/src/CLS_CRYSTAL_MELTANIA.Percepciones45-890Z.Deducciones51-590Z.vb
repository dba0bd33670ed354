' Computes payroll concept amounts for one worker in one period by reading and writing entries of
' a concept collection keyed by string codes. ANUALES supplies what earlier periods of the same
' month accumulated, and gPARAMS02 supplies global rates and limits. Most methods let a captured
' value (Capturado, or the first nonzero of Cap1, Cap2, Cap3) replace the computed amount. The
' collection is shared state: p_45 adds to PSGR, p_50 and p_56B add to PGR1 with +=, and
' d_51_ISPT_ reads PGR1 plus PSGR as its taxable base, so those methods must run before it and
' once per collection. Each method catches its own exceptions and shows them in a message box
' instead of passing them to the caller.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

#Region "METODOS DE LA INTERFACE DECREADOS EN ESTE FORMULARIO "

    ''' <summary>
    ''' Builds concept 45 from paid days and company and category rules, unless a captured amount
    ''' exists. A computed amount is capped by ControlIngresosGravables, and the part up to
    ''' NoGravable becomes ControlGravado. It then writes 45, 49 and EX49 and adds the remainder to
    ''' PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' An exception is shown with the worker's Clave and not rethrown. Any concepts already
        ' written before the failure keep their new values.
        Try
            '--PARA EL CASO 129
            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim Clave As Double

                Dim DiasPagar As Double
                ' DiasPagar is the sum of DVIG, DVAC, SEPD and DPEND minus (DAUS minus DIASO), so
                ' DIASO days offset absences. Example: 15 + 0 + 0 + 0 - (2 - 1) = 14.
                DiasPagar = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total +
                            CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
                DiasPagar = DiasPagar - (CONCEPTOS("DAUS").Total - CONCEPTOS("DIASO").Total)

                '--Para revisar Q estan dentro del mes
                If TRABAJADOR.FechaIngreso >= PERIODO.FechaInicial And
                    TRABAJADOR.FechaIngreso <= PERIODO.FechaFinal Then
                    ' A hire date inside the period replaces the concept-based count with the days
                    ' from hire to period end. The +1 makes the count inclusive, so a hire on day
                    ' 10 of a period ending on day 15 gives 6.
                    DiasPagar = DateDiff(DateInterval.Day, TRABAJADOR.FechaIngreso, PERIODO.FechaFinal) + 1
                End If

                '--Obtener los Dias del Acumulado
                Dim DiasPagarAcum As Double
                ' Same formula as DiasPagar, applied to the month's accumulated values from
                ' earlier periods. DiasReales adds both counts and is used only by the month-end
                ' rules for companies 006, 002 and 003.
                DiasPagarAcum = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual +
                                ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
                DiasPagarAcum = DiasPagarAcum - (ANUALES("DAUS").AcumuladoMensual - ANUALES("DIASO").AcumuladoMensual)

                Dim DiasReales As Double
                DiasReales = DiasPagar + DiasPagarAcum


                '--------------------------------------------------------------Calculo de Dias
                '---------------------------------------------------------------------------
                Dim Dtotal As Double
                Dim DiasRealesMes As Double

                ' Calendar length of the month that contains FechaInicial (28 to 31). It is the
                ' divisor for the prorated fixed amounts, so a period that crosses months uses its
                ' start month's length.
                DiasRealesMes = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial),
                                                           Month(PERIODO.FechaInicial))

                Dim Uma As Double

                ' Uma follows concept 45's AplicaUma text ("SI" exactly) and feeds only
                ' ControlIngresosGravables. Sm follows the separate Exento_UMA flag and feeds only
                ' NoGravable.
                Uma = IIf(CONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim Sm As Double
                Sm = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim ControlGravado As Double
                Dim ControlIngresosGravables As Double
                Dim NoGravable As Double

                ' Upper limit for a computed amount: the daily value times (15 + DPEND days).
                ' Example: Uma 100 with DPEND 2 gives 1700.
                ControlIngresosGravables = Uma * (15 + CONCEPTOS("DPEND").Total)
                ' Thirty daily values minus what EX49 already accumulated this month, floored at
                ' 0. Example: Sm 100 with 1200 accumulated leaves 1800; with 3500 accumulated it
                ' leaves 0.
                NoGravable = Sm * 30
                NoGravable = NoGravable - ANUALES("EX49").AcumuladoMensual
                NoGravable = IIf(NoGravable <= 0, 0, NoGravable)


                '--------------------------------------------------------------Calculo del Monto
                Dtotal = 0
                ' A captured amount is taken directly from Cap1, bypassing every company rule and
                ' the ControlIngresosGravables cap. Only the NoGravable limit still applies to
                ' ControlGravado.
                If CONCEPTOS("45").Capturado Then
                    Dtotal = IIf(CONCEPTOS("45").Cap1 <> 0, CONCEPTOS("45").Cap1, 0)

                    ControlGravado = IIf(Dtotal > NoGravable, NoGravable, Dtotal)
                Else
                    ' Category "S" workers outside the five listed companies get SueldoDiario
                    ' times DiasPagar times ValesDespensaSp. The listed companies follow their own
                    ' independent Ifs. When none of those Ifs matches (for example 009 with
                    ' another TipoFactor, or 006, 002 or 003 outside month end), Dtotal stays 0
                    ' and nothing is written.
                    If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        If TRABAJADOR.ClaveCompania.Trim <> "009" And
                            TRABAJADOR.ClaveCompania.Trim <> "012" And
                            TRABAJADOR.ClaveCompania.Trim <> "002" And
                            TRABAJADOR.ClaveCompania.Trim <> "003" And
                            TRABAJADOR.ClaveCompania.Trim <> "006" Then

                            Clave = gPARAMS02.ValesDespensaSp '-------Quincena
                            ' Example: SueldoDiario 300, DiasPagar 15 and a rate of 0.1 give 450.
                            Dtotal = TRABAJADOR.SueldoDiario * DiasPagar * Clave
                        Else

                            '---- CAMBIO 09/04/2010 SE DEBE REALIZAR EL AJUSTE DE CADA PERIODO
                            '---- B) SUPERMERCADO...EXCEPTUANDO A LOS EMPLEADOS CONTRATADOS A PARTIR DEL MES DE
                            '---- ABRIL DEL 2010 LOS CUALES DEBEN RECIBIR SU AJUSTE POR TOMAR POSESION DEL PUESTO
                            If TRABAJADOR.ClaveCompania.Trim = "009" And TRABAJADOR.TipoFactor.Trim = "SPB" Then
                                ' The fixed amount is prorated by calendar days: with SPB in a
                                ' 30-day month and 15 paid days, 135 / 30 * 15 = 67.5. SNB uses
                                ' 350 the same way.
                                Dtotal = (135 / DiasRealesMes) * DiasPagar
                            End If
                            If TRABAJADOR.ClaveCompania.Trim = "009" And TRABAJADOR.TipoFactor.Trim = "SNB" Then
                                Dtotal = (350 / DiasRealesMes) * DiasPagar
                            End If

                            If TRABAJADOR.ClaveCompania.Trim = "012" Then
                                Dim MontoDiasPagar As Double
                                ' ValesDespensaSc is spread per period day and multiplied by
                                ' DiasPagar plus the current DIASO. Example: 600 over a 15-day
                                ' period with DiasPagar 15 and DIASO 0 gives 600.
                                MontoDiasPagar = gPARAMS02.ValesDespensaSc / PERIODO.Dias
                                MontoDiasPagar = MontoDiasPagar * (DiasPagar + CONCEPTOS("DIASO").Total)
                                Dtotal = MontoDiasPagar
                            End If

                            If TRABAJADOR.ClaveCompania.Trim = "006" And PERIODO.IsMesFin Then
                                ' Pays what remains of 250 after what concept 45 already
                                ' accumulated this month, prorated by DiasReales plus the month's
                                ' DIASO days. Example: (250 - 100) / 31 * 31 = 150.
                                Dtotal = (250 - ANUALES("45").AcumuladoMensual) / DiasRealesMes * (DiasReales + CONCEPTOS("DIASO").Total + ANUALES("DIASO").AcumuladoMensual)
                            End If

                            ' At month end, company 002 pays a flat 440 to SPA workers with
                            ' DiasReales of 21 or more, and 470 to SNA workers with DiasReales
                            ' above 21. Any other case leaves 0.
                            If TRABAJADOR.ClaveCompania.Trim = "002" And PERIODO.IsMesFin And
                                TRABAJADOR.TipoFactor.Trim = "SPA" And DiasReales >= 21 Then
                                Dtotal = 440
                            End If
                            If TRABAJADOR.ClaveCompania.Trim = "002" And PERIODO.IsMesFin And
                                TRABAJADOR.TipoFactor.Trim = "SNA" And DiasReales > 21 Then
                                Dtotal = 470
                            End If

                            If TRABAJADOR.ClaveCompania.Trim = "003" And PERIODO.IsMesFin Then
                                ' DiasReales includes earlier periods of the month, so the
                                ' month-end period receives the whole month's prorated share.
                                ' Example: 530 / 30 * 30 = 530.
                                Dtotal = (530 / DiasRealesMes) * DiasReales
                            End If
                        End If
                    Else
                        ' For categories other than "S", companies other than 009 pay SueldoDiario
                        ' times (DiasPagar + DIASO) times ValesDespensaCp. Company 009 pays 8% of
                        ' SueldoDiario per DiasPagar day.
                        If TRABAJADOR.ClaveCompania.Trim <> "009" Then
                            Clave = gPARAMS02.ValesDespensaCp '-------Quincina o Mensual

                            Dtotal = TRABAJADOR.SueldoDiario * (DiasPagar + CONCEPTOS("DIASO").Total) * Clave
                        ElseIf TRABAJADOR.ClaveCompania.Trim = "009" Then
                            Dtotal = TRABAJADOR.SueldoDiario * 0.08 * DiasPagar
                        End If
                    End If

                    ' This cap and the split below apply only to computed amounts, never to
                    ' captured ones.
                    If Dtotal > ControlIngresosGravables Then
                        Dtotal = ControlIngresosGravables
                    End If

                    If Dtotal > NoGravable Then
                        ControlGravado = NoGravable
                    Else
                        ControlGravado = Dtotal
                    End If
                End If

                ' Nothing is written unless Dtotal is positive, so a zero result leaves 45, 49 and
                ' EX49 as they were. Exento, 49 and EX49 all receive ControlGravado, and only the
                ' excess goes to PSGR. Example: Dtotal 2000 with NoGravable 1800 gives Exento 1800
                ' and PSGR += 200. Because of +=, a second run on the same collection adds the
                ' excess again.
                If Dtotal > 0 Then
                    CONCEPTOS("45").Total = Dtotal
                    CONCEPTOS("45").Exento = ControlGravado
                    CONCEPTOS("49").Total = ControlGravado
                    CONCEPTOS("EX49").Total = ControlGravado
                    CONCEPTOS("PSGR").Total += (CONCEPTOS("45").Total - CONCEPTOS("45").Exento)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45A after resetting it and calling TRABAJADOR.LoadKardexBasico, before
    ''' reading the company, branch, category and salary. Captured values are prorated from Cap1;
    ''' without a capture, only company 006 category "C" gets an amount. The result is fully
    ''' taxable, and PGR1 and PSGR are not touched.
    ''' </summary>
    Public Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        '--PARA EL CASO 129
        Try
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO

                ' The reset means any worker who matches no rule below ends with a Total of 0
                ' rather than a value from an earlier run.
                CONCEPTOS("45A").Total = 0

                '---------------------------------------------
                '--PARA EL CASO 129 obtener los datos reales
                TRABAJADOR.LoadKardexBasico()
                '-----------------------------------------------------------------------------
                '------para Calcular los dias del mes
                Dim DiasRealesMes As Double
                DiasRealesMes = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial),
                                                           Month(PERIODO.FechaInicial))


                Dim DiasPagar As Double
                Dim DiasPagarAcum As Double

                ' Subtracts DAUS and adds DIASO, which nets the same as p_45's formula, but there
                ' is no hire-date override here. Example: 15 - 2 + 1 = 14.
                DiasPagar = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total +
                        CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
                DiasPagar = DiasPagar - CONCEPTOS("DAUS").Total
                DiasPagar = DiasPagar + CONCEPTOS("DIASO").Total

                DiasPagarAcum = ANUALES("DVIG").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual +
                ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual
                DiasPagarAcum = DiasPagarAcum - ANUALES("DAUS").AcumuladoMensual
                DiasPagarAcum = DiasPagarAcum + ANUALES("DIASO").AcumuladoMensual

                Dim Uma As Double
                Uma = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' This product is used only by the 006 "C" branch, which recomputes it anyway.
                Uma = Uma * DiasPagar

                '--------------------------------------------------------------Calculo del Monto
                If CONCEPTOS("45A").Capturado Then
                    ' Companies 001/004, 005 with branch 005 or 012, and 002/003 divide Cap1 by 30
                    ' for category "C" and by calendar days otherwise, then multiply by DiasPagar.
                    ' Example: Cap1 600 with 15 days gives 300 for "C", and 290.32 for other
                    ' categories in a 31-day month.
                    If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "004" Then

                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30.0) * DiasPagar
                        Else
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasRealesMes) * DiasPagar
                        End If

                    End If

                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30.0) * DiasPagar
                        Else
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasRealesMes) * DiasPagar
                        End If

                    End If
                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "012" Then

                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30.0) * DiasPagar
                        Else
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasRealesMes) * DiasPagar
                        End If

                    End If
                    '----------------------------------
                    If TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / 30.0) * DiasPagar
                        Else
                            CONCEPTOS("45A").Total = (CONCEPTOS("45A").Cap1 / DiasRealesMes) * DiasPagar
                        End If
                    End If

                    If TRABAJADOR.ClaveCompania.Trim = "006" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' For 006, only category "S" is prorated; other 006 categories and
                            ' unlisted companies keep the reset 0 even when captured.
                            CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / DiasRealesMes * DiasPagar
                        End If
                    End If

                Else '--Si no esta capturado----------------------------'

                    ' Pays 10% of SueldoDiario per DiasPagar day, capped by the daily value times
                    ' DiasPagar rounded to whole units. Example: salary 400 over 14 days gives
                    ' 560, which is under a cap of 100 * 14 = 1400.
                    If TRABAJADOR.ClaveCompania.Trim = "006" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then

                            Uma = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario,
                                                            gPARAMS02.SalarioMinimoDf) * DiasPagar

                            Uma = Math.Round(Uma, 0)

                            CONCEPTOS("45A").Total = TRABAJADOR.SueldoDiario * 0.1 * DiasPagar

                            If CONCEPTOS("45A").Total > Uma Then
                                CONCEPTOS("45A").Total = Uma
                            End If
                        End If
                    End If

                End If
                ' Exento is forced to 0 on every path, so Gravado always equals Total.
                CONCEPTOS("45A").Exento = 0

                CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Runs only when Subsidio_Incap is nonzero, and the first nonzero capture decides the amount.
    ''' Cap1 is days paid at 40% of SueldoDiario (salary 500 with 3 days gives 600). Cap2 is days at
    ''' the full daily salary, and Cap3 is a fixed amount. When all three are 0, Total keeps its
    ''' previous value. Unlike p_50, nothing is added to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--
        '-- OJO hay una modificacion en el Sp_calculo_semanal cuando el subsidio no se aplique
        '-- Aplicar CAMBIO 19-OCT-2011
        '-- MODIFICADO EL 17 DE OCTUBRE DEL 2012 PARA EL CASO 47 - 48

        Try
            '--PARA EL CASO 129
            With mCONCEPTOS
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If gPARAMS02.Subsidio_Incap <> 0 Then
                    '--------------------------------------------------------------Calculo del Monto
                    If CONCEPTOS("46").Cap1 <> 0 Then
                        CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * 0.4 *
                                                CONCEPTOS("46").Cap1
                    ElseIf CONCEPTOS("46").Cap2 <> 0 Then
                        CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario *
                                                CONCEPTOS("46").Cap2
                    ElseIf CONCEPTOS("46").Cap3 <> 0 Then
                        CONCEPTOS("46").Total = CONCEPTOS("46").Cap3
                    End If
                    '--------------------------------------------------------------Calculo del Exento
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        ' Setting 1 makes the whole amount taxable and setting 2 makes it exempt.
                        ' Any other nonzero setting sets Total but leaves Exento and Gravado
                        ' untouched.
                        CONCEPTOS("46").Exento = 0
                        CONCEPTOS("46").Gravado = CONCEPTOS("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        CONCEPTOS("46").Exento = CONCEPTOS("46").Total
                        CONCEPTOS("46").Gravado = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3, and keeps its prior value when all are
    ''' 0. That Total is added to PGR1 with +=, so this must run once and before d_51_ISPT_.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '--PARA EL CASO 142
            With mCONCEPTOS

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                '--------------------------------------------------------------Calculo del Monto
                If CONCEPTOS("50").Cap1 <> 0 Then
                    CONCEPTOS("50").Total = CONCEPTOS("50").Cap1
                ElseIf CONCEPTOS("50").Cap2 <> 0 Then
                    CONCEPTOS("50").Total = CONCEPTOS("50").Cap2
                ElseIf CONCEPTOS("50").Cap3 <> 0 Then
                    CONCEPTOS("50").Total = CONCEPTOS("50").Cap3
                End If
                '----SUMAR AL PAGADO GRAVABLE-----
                CONCEPTOS("PGR1").Total += CONCEPTOS("50").Total
                '--------------------------------------------------------------Calculo del Exento
                CONCEPTOS("50").Exento = 0
                ' Exento is 0, so the whole adjustment is taxable.
                CONCEPTOS("50").Gravado = CONCEPTOS("50").Total - CONCEPTOS("50").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as p_50 for concept 56B. The chosen capture is fully taxable and is added to
    ''' PGR1, which d_51_ISPT_ later reads.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            '--PARA EL CASO 129
            With mCONCEPTOS

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                '--------------------------------------------------------------Calculo del Monto
                If CONCEPTOS("56B").Cap1 <> 0 Then
                    CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap1
                ElseIf CONCEPTOS("56B").Cap2 <> 0 Then
                    CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap2
                ElseIf CONCEPTOS("56B").Cap3 <> 0 Then
                    CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap3
                End If
                '----SUMAR AL PAGADO GRAVABLE-----
                CONCEPTOS("PGR1").Total += CONCEPTOS("56B").Total
                '--------------------------------------------------------------Calculo del Exento
                CONCEPTOS("56B").Exento = 0
                CONCEPTOS("56B").Gravado = CONCEPTOS("56B").Total - CONCEPTOS("56B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Copies Cap1 to Total only when the concept is captured; otherwise Total is left untouched.
    ''' No exempt or taxable split is set, and no totals are fed.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '--PARA EL CASO 142
            With mCONCEPTOS

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                '--------------------------------------------------------------Calculo del Monto
                If CONCEPTOS("890Z").Capturado Then
                    CONCEPTOS("890Z").Total = CONCEPTOS("890Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same capture-only copy as p_890Z_AJUSTE_, applied to deduction 590Z.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            '--PARA EL CASO 142
            With mCONCEPTOS

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

                '--------------------------------------------------------------Calculo del Monto
                If CONCEPTOS("590Z").Capturado Then
                    CONCEPTOS("590Z").Total = CONCEPTOS("590Z").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Fills 51B with the extra tax attributed to concepts 08A, 31 and 31A when their Reglamento is
    ''' 86, unless 51B is captured. For each concept it takes the tax difference between Mensual
    ''' alone and Mensual plus a monthly share of the base. That difference, divided by the share,
    ''' gives a rate that is applied to the whole base.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc,
                           mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            '--PARA EL CALCULO DEL IMPUESTO ORIGINAL DEL TRABAJADOR SIN CONCEPTO 110
            Dim ImpSinConceptos As New CLS_IMPUESTOS
            Dim ImpTotal As New CLS_IMPUESTOS
            Dim ImpIndependiente As New CLS_IMPUESTOS

            '--PARA EL EJERCICIO EN CURSO
            Dim DiasAño As Double
            DiasAño = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim Mensual As Double
            ' Mensual is always 30 days of SueldoDiario, whatever the period's length.
            Mensual = mTRABAJADOR.SueldoDiario * 30

            Dim RegImpuestos As Double = 0
            Dim RegImpuestos_86 As Double = 0

            Dim Factor_PTU As Double
            Dim BasePTU As Double
            Dim Dias_PTU As Double
            Dim Ingreso As Double
            Dim ISPT_PTU As Double
            '-------------------------------------------------------------
            '--RECALCULAR ISPT SIN INCLUIR CONCEPTOS--------------------
            '-------------------------------------------------------------

            ImpSinConceptos.CalculoReglamento113SinSubsEmp_(Mensual)

            '-------------------------------------------------------------
            '--RECALCULAR ISPT INCLUYENDO CONCEPTOS POR SEPARADO--------------------
            '-------------------------------------------------------------
            If CONCEPTOS("51B").Capturado Then
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                With CONCEPTOS
                    'TODOS LOS CASOS 112 y 900
                    '------- PARA I. INDEPENDIENTE 113
                    If .Item("08A").Reglamento = 86 Then
                        BasePTU = .Item("08A").Total
                        '--PARA CALCULAR
                        Dias_PTU = (BasePTU / 365) * 30.4
                        '--PARA IMPUESTO MENSUAL EXTRA
                        Ingreso = Mensual + Dias_PTU
                        '--CALCULA EL IMPUESTO MENSUAL MAS EXTRA
                        ImpIndependiente.CalculoReglamento113SinSubsEmp_(Ingreso)

                        ' Example: Mensual 9000 and BasePTU 3650 give a share of 3650 / 365 * 30.4
                        ' = 304. If the tax on 9304 exceeds the tax on 9000 by 30.4, the factor is
                        ' 0.1 and the result is 365.
                        ISPT_PTU = ImpIndependiente.ISPT - ImpSinConceptos.ISPT
                        ' A zero base gives a zero share; this guard returns 0 instead of dividing
                        ' by zero.
                        If Dias_PTU <> 0 Then
                            Factor_PTU = (ISPT_PTU / Dias_PTU)
                            RegImpuestos_86 = BasePTU * Factor_PTU
                        Else
                            RegImpuestos_86 = 0
                        End If
                    Else
                        RegImpuestos_86 = 0
                    End If

                    'TODOS LOS CASOS 112 y 900 ' CASO 900
                    '----- PARA W. PTU JORNADA REDUCIDA----------------------------------------
                    If .Item("31").Reglamento = 86 Then
                        ' Concept 31 uses only its non-exempt part (Total minus EX31), while 08A
                        ' and 31A use their full Total.
                        BasePTU = .Item("31").Total - .Item("EX31").Total
                        '--PARA CALCULAR

                        Dias_PTU = (BasePTU / 365) * 30.4
                        '--PARA IMPUESTO MENSUAL EXTRA
                        Ingreso = Mensual + Dias_PTU
                        '--CALCULA EL IMPUESTO MENSUAL MAS EXTRA
                        ImpIndependiente.CalculoReglamento113SinSubsEmp_(Ingreso)

                        ISPT_PTU = ImpIndependiente.ISPT - ImpSinConceptos.ISPT
                        If Dias_PTU <> 0 Then
                            Factor_PTU = (ISPT_PTU / Dias_PTU)
                            RegImpuestos += BasePTU * Factor_PTU
                        Else
                            RegImpuestos += 0
                        End If
                    Else
                        RegImpuestos += 0
                    End If

                    'TODOS LOS CASOS 112 y 900 ' CASO 900
                    '----- PARA W. PTU JORNADA REDUCIDA----------------------------------------
                    If .Item("31A").Reglamento = 86 Then
                        BasePTU = .Item("31A").Total
                        '--PARA CALCULAR

                        Dias_PTU = (BasePTU / 365) * 30.4
                        '--PARA IMPUESTO MENSUAL EXTRA
                        Ingreso = Mensual + Dias_PTU
                        '--CALCULA EL IMPUESTO MENSUAL MAS EXTRA
                        ImpIndependiente.CalculoReglamento113SinSubsEmp_(Ingreso)

                        ISPT_PTU = ImpIndependiente.ISPT - ImpSinConceptos.ISPT
                        If Dias_PTU <> 0 Then
                            Factor_PTU = (ISPT_PTU / Dias_PTU)
                            RegImpuestos += BasePTU * Factor_PTU
                        Else
                            RegImpuestos += 0
                        End If
                    Else
                        RegImpuestos += 0
                    End If

                    ' The 08A result is kept separately from the 31 and 31A results, which are
                    ' accumulated. The sum of both is floored at 0.
                    CONCEPTOS("51B").Total = RegImpuestos + RegImpuestos_86

                    If CONCEPTOS("51B").Total < 0 Then CONCEPTOS("51B").Total = 0
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla. Being Overridable, a derived
    ''' class can substitute it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Derives a monthly taxable amount from PGR1 plus PSGR and looks up the tax and credit
    ''' brackets. It writes IMP1 and CRED for this period, nets them into 51 (payable) or 51A
    ''' (negative), then applies month-end refund rules. Captured 51 and 51A are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mTRABAJADOR
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                '-----------------------------------------------
                '------ OBTENER LOS DIAS DEL EJERCICIO
                '-----------------------------------------------
                Dim Ejercicio As Double
                ' Outside month end, Ejercicio is both the projection multiplier for Mensual and
                ' the divisor that scales the tax back, so the period pays monthly tax times
                ' DiasCotizados / Ejercicio.
                Ejercicio = gPARAMS02.DiasProyecta
                '-----------------------------------------------------------------------------
                '------ OBTENER LOS DIAS COTIZADOS
                Dim DiasCotizados As Double
                ' Quoted days add DIASC but not DIASO, and they do not subtract DINCAP, unlike the
                ' day count used for refunds below.
                DiasCotizados = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total +
                                CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                DiasCotizados = DiasCotizados - CONCEPTOS("DAUS").Total
                '-----------------------------------------------
                '------ OBTENER LOS DIAS DE ACUMULADOS
                Dim AcumDiasCotizados As Double
                AcumDiasCotizados = ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual +
                                    ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual +
                                    ANUALES("DIASC").AcumuladoMensual
                AcumDiasCotizados = AcumDiasCotizados - ANUALES("DAUS").AcumuladoMensual
                '-----------------------------------------------------------------------------
                Dim Importe_51 As Double
                Dim Mensual As Double

                ' Without taxable income this period, IMP1, SUBS and CRED are zeroed and no
                ' accumulated tax is consulted.
                If CONCEPTOS("PGR1").Total + CONCEPTOS("PSGR").Total > 0 Then

                    '-- Esto debe calcular el Mensual 13-MAY-2013

                    '-----------------------------------------------------------------------------


                    If PERIODO.IsMesFin Then
                        ' At month end Mensual is the month's real taxable income: accumulated
                        ' plus current PGR1 and PSGR. Otherwise that sum is turned into a daily
                        ' rate over the current and accumulated quoted days and projected to
                        ' Ejercicio days.
                        ' Example: accumulated 0, current 6000, 15 days, Ejercicio 30.4 gives 6000
                        ' / 15 * 30.4 = 12160. With no quoted days Mensual is 0.
                        Mensual = IIf(DiasCotizados > 0, ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total + ANUALES("PSGR").AcumuladoMensual + CONCEPTOS("PSGR").Total, 0)
                    Else
                        Mensual = IIf(DiasCotizados > 0, (ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total + ANUALES("PSGR").AcumuladoMensual + CONCEPTOS("PSGR").Total) / (DiasCotizados + AcumDiasCotizados) * Ejercicio, 0)
                    End If


                    ' A captured PGR1 (Cap1, then Cap2, then Cap3) replaces both the concept's
                    ' Total and Mensual. The capture is used as the monthly base in place of the
                    ' month-end sum or the projection.
                    If CONCEPTOS("PGR1").Cap1 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                        Mensual = CONCEPTOS("PGR1").Total
                    ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                        Mensual = CONCEPTOS("PGR1").Total
                    ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                        Mensual = CONCEPTOS("PGR1").Total
                    End If



                    Dim Tabla_113 As CLS_TABLAS_IMPUESTOS
                    Dim Tabla_114 As CLS_TABLAS_IMPUESTOS
                    Dim Tabla_115 As CLS_TABLAS_IMPUESTOS

                    ' The tables are chosen by Mensual; 113 gives the tax bracket and 115 the
                    ' credit amount used below.
                    Tabla_113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Mensual)
                    Tabla_114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Mensual)
                    Tabla_115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Mensual)

                    Dim LimInferior As Double
                    Dim CuotaFija As Double
                    Dim Porcentaje As Double
                    Dim Excedente As Double
                    Dim Cred_Sal As Double

                    '----------------------------------------------------------
                    '---------para el I S P T

                    LimInferior = Tabla_113.LimiteInferior
                    ' Bracket formula: CuotaFija plus the rate on the excess over the lower limit.
                    ' Example: limit 10000, CuotaFija 800, 20% and Mensual 12160 give 2160 * 0.20
                    ' + 800 = 1232.
                    CuotaFija = Tabla_113.CuotaFija
                    Porcentaje = Tabla_113.Excedente / 100
                    Excedente = Mensual - LimInferior
                    Excedente = Excedente * Porcentaje
                    Importe_51 = Excedente + CuotaFija


                    ' At month end, tax already accumulated in IMP1 is subtracted, so the period
                    ' carries the remainder (1232 - 600 = 632). Otherwise the projection is scaled
                    ' back, for example 1232 / 30.4 * 15 = 607.89.
                    If PERIODO.IsMesFin Then
                        Importe_51 = Importe_51 - ANUALES("IMP1").AcumuladoMensual
                    Else
                        Importe_51 = Importe_51 / Ejercicio * DiasCotizados
                    End If

                    ' Written before the capture check, so a captured IMP1 overrides the computed
                    ' tax.
                    CONCEPTOS("IMP1").Total = Importe_51

                    If CONCEPTOS("IMP1").Capturado Then
                        CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                    End If

                    '----------------------------------------------------------
                    '--------- para el Credito al Salario

                    CONCEPTOS("SUBS").Total = 0

                    ' At month end the accumulated CRED is removed and the rest is prorated by
                    ' DiasCotizados over the period's days. Example: (400 - 150) / 15 * 15 = 250.
                    ' Otherwise the credit is prorated by DiasCotizados over Ejercicio.
                    Cred_Sal = Tabla_115.CuotaFija
                    If PERIODO.IsMesFin Then

                        Cred_Sal = Cred_Sal - ANUALES("CRED").AcumuladoMensual

                        Cred_Sal = Cred_Sal / PERIODO.Dias * DiasCotizados  '---SEG202310250005/20231030

                    Else
                        Cred_Sal = Cred_Sal / Ejercicio * DiasCotizados
                    End If

                    CONCEPTOS("CRED").Total = Cred_Sal

                    If CONCEPTOS("CRED").Capturado Then
                        CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                    End If

                Else

                    CONCEPTOS("IMP1").Total = 0
                    CONCEPTOS("SUBS").Total = 0
                    CONCEPTOS("CRED").Total = 0

                End If

                '----CALCULO DEL CONCEPTO 51
                Dim ImporteIsptCred As Double
                ' A positive net goes to 51 and a negative net to 51A. When the net is exactly 0,
                ' neither is written and both keep their prior values.
                ImporteIsptCred = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

                If ImporteIsptCred > 0 Then
                    CONCEPTOS("51").Total = ImporteIsptCred
                    CONCEPTOS("51A").Total = 0
                ElseIf ImporteIsptCred < 0 Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = ImporteIsptCred
                End If

                '--------------------------
                '---Si el ISR es negativo y hay p. calculo desayer menos facturacion de percepciones *01092023
                '--------------------------
                If PERIODO.IsMesFin And CONCEPTOS("PERC").Total > 0 Then
                    ' Runs only at month end with a positive PERC. Dias is the calendar month
                    ' length. DiasPercepciones adds the current and accumulated paid days, minus
                    ' absences and the absolute value of DINCAP.
                    Dim Dias As Integer = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial),
                                                                     Month(PERIODO.FechaInicial))
                    Dim DiasPercepciones As Double = 0
                    DiasPercepciones += CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total +
                               CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total
                    DiasPercepciones = DiasPercepciones - (CONCEPTOS("DAUS").Total + IIf(CONCEPTOS("DINCAP").Total < 0, CONCEPTOS("DINCAP").Total * -1, CONCEPTOS("DINCAP").Total))
                    DiasPercepciones += ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual +
                                ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
                    DiasPercepciones = DiasPercepciones - (ANUALES("DAUS").AcumuladoMensual + IIf(ANUALES("DINCAP").AcumuladoMensual < 0, ANUALES("DINCAP").AcumuladoMensual * -1, ANUALES("DINCAP").AcumuladoMensual))

                    ' With refunds enabled and a negative IMP1, concept 800 receives IMP1 as a
                    ' positive amount, and 51A becomes the credit prorated over DiasPercepciones,
                    ' negated. Example: CRED 300 in a 30-day month with 28 days gives -280.
                    If mTRABAJADOR.Aplica_Dev_ISR And CONCEPTOS("IMP1").Total < 0 Then
                        CONCEPTOS("800").Total = CONCEPTOS("IMP1").Total * -1
                        CONCEPTOS("51").Total = 0

                        CONCEPTOS("51A").Total = (CONCEPTOS("CRED").Total / Dias * DiasPercepciones * -1)

                        If CONCEPTOS("PERC").Total <= 0 Then
                            CONCEPTOS("IMP1").Total = 0
                            CONCEPTOS("CRED").Total = 0
                            CONCEPTOS("800").Total = 0
                        End If

                    ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And CONCEPTOS("IMP1").Total < 0 Then
                        CONCEPTOS("IMP1").Total = 0
                        CONCEPTOS("CRED").Total = 0
                        CONCEPTOS("51").Total = 0
                        CONCEPTOS("51A").Total = 0
                    End If

                End If


                '------------------------------------------------- 28 marzo 2023
                If CONCEPTOS("51").Capturado Then
                    ' Captures are applied after every calculation, so they override all results
                    ' above.
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                    CONCEPTOS("51A").Total = 0
                End If

                ' Checked after 51, so when both are captured, 51A's value stands and 51 ends at
                ' 0.
                If CONCEPTOS("51A").Capturado Then
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
#End Region

End Class
