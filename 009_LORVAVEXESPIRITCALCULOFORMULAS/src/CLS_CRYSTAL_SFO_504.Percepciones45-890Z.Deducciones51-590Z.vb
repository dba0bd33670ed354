' Computes payroll concept amounts for one worker in one period: food vouchers and their
' tax-exempt share, a voucher complement, the incapacity subsidy, net-salary and reimbursement
' captures, captured adjustments, tax on annual items, and the income tax withholding with its
' salary credit. Each method reads and writes entries of mCONCEPTOS, keyed by concept code.
' Month-to-date amounts come from mANUALES and rates and switches from gPARAMS02. Several formulas
' add into the taxable bases PGR1 and PSGR with +=, and d_51_ISPT_ and d_51_ISPT_Proyecta read
' those bases, so the perception formulas have to run first and only once per calculation. Each
' method catches its own exceptions and shows them in a message box, keeping whatever it wrote
' before the failure, and returns Nothing because no value is returned.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO
Imports LORVAVEX.ZALBENO.CALCULO.LISTAS
Imports LORVAVEX.ZALBENO.MOD_MYSQL

Imports LORVAVEX.ZALBENO.MOD_SISTEMA

Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.MOD_FECHASTIEMPOS
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS.MOD_FUNCIONES

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS

    Partial Public Class CLS_CRYSTAL_SFO_504 : Implements I_FORMULARIO

        '###########################################################################################################################################################################################################################################
        '###########################################################################################################################################################################################################################################
        '###########################################################################################################################################################################################################################################
        '                                             PERCEPCIONES
        '###########################################################################################################################################################################################################################################
        '###########################################################################################################################################################################################################################################
        '###########################################################################################################################################################################################################################################


#Region "4500 p_45_ValesDespensa"
        '45  COMP VALES DESPENSA.
        '45 VALES DESPESA                    =  p_45_ValesDespensa
        Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                            As Object

            ' Any failure, such as a concept code missing from a collection, ends up in the
            ' message at the bottom, and amounts written before it stay in place.
            Try
                With mCONCEPTOS

                    'totaliza dias trabajados y vacaciones
                    Dim xDiasFaltantes As Double
                    ' Period days are the sum of the four day concepts, and the next step
                    ' subtracts DAUS minus DIASO, which takes away absences and adds DIASO back.
                    ' Example: 15 + 0 + 0 + 0 = 15, DAUS 2, DIASO 1 gives 15 - (2 - 1) = 14.
                    xDiasFaltantes = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    'dias faltantes
                    xDiasFaltantes -= .Item("DAUS").Total - .Item("DIASO").Total

                    With mTRABAJADOR
                        ' A worker hired inside the period gets the day count replaced by the
                        ' calendar days from the hire date to the period end, inclusive, so
                        ' absences are ignored. Example: hired on the 10th, period ending on the
                        ' 15th, gives 5 + 1 = 6 days.
                        If .FechaIngreso >= mPERIODO.FechaInicial And .FechaIngreso <= mPERIODO.FechaFinal Then
                            xDiasFaltantes = DateDiff(DateInterval.Day, .FechaIngreso, mPERIODO.FechaFinal) + 1
                        End If
                    End With
                    'totaliza acumulado mensual
                    Dim xDiasAcumulado As Double
                    ' The same day formula applied to the month-to-date accumulations, so
                    ' month-end branches can prorate over the whole month and not just this
                    ' period.
                    xDiasAcumulado = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                    'dias faltantes acumulados
                    xDiasAcumulado -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual

                    'dias totales
                    Dim xDiasTotales As Double
                    ' Only the month-end company branches use xDiasTotales; the other branches use
                    ' the period days alone.
                    xDiasTotales = xDiasFaltantes + xDiasAcumulado
                    Dim ImportePeriodoReal As Double

                    ' Calendar length of the month in which the period starts, used as the divisor
                    ' for fixed monthly amounts; a February start in a non-leap year gives 28.
                    Dim xDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim UMA_, Exento_UMA_ As Double
                    Dim valesExento As Double
                    Dim tope As Double
                    Dim exento_ As Double
                    Dim Valor As Double

                    ' AplicaUma is compared with the string "SI" and picks the daily UMA or the DF
                    ' minimum wage, while Exento_UMA is used as a boolean for the base of the
                    ' exemption cap. IIf evaluates both branches and returns Object, which is
                    ' converted to Double.
                    UMA_ = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The next line caps the voucher at the daily unit times (15 + DPEND days).
                    ' Example: a unit of 100 and 1 DPEND day gives 100 * 16 = 1600.
                    Exento_UMA_ = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    'VALE EXCENTOS DE ISR
                    valesExento = UMA_ * (15 + .Item("DPEND").Total)
                    'tope de exento de isr  (79.81 x 30) - 1843.11
                    tope = Exento_UMA_ * 30
                    ' The monthly exempt allowance is the unit times 30, less the exemption
                    ' already recorded in EX49 this month. Example: 100 * 30 = 3000, less 1200
                    ' accumulated, leaves 1800.
                    tope -= mANUALES.Item("EX49").AcumuladoMensual
                    ' Clamps to zero once the month's allowance is used up, so exempt_ can never
                    ' be negative. With 3500 accumulated, 3000 - 3500 gives 0.
                    tope = IIf(tope <= 0, 0, tope)

                    'Ejecucion de formula por canpos de captura
                    ImportePeriodoReal = 0
                    ' A captured concept takes Cap1 as the amount as it stands: it is not limited
                    ' by valesExento, and only its exempt share is capped by tope.
                    If .Item("45").Capturado Then
                        If .Item("45").Cap1 <> 0 Then
                            ImportePeriodoReal = .Item("45").Cap1
                        Else
                            ImportePeriodoReal = 0
                        End If

                        If ImportePeriodoReal > tope Then
                            exento_ = tope
                        Else
                            exento_ = ImportePeriodoReal
                        End If
                    Else


                        'Variables fijas
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            ' Category S workers outside the five listed companies get daily
                            ' salary times days times the ValesDespensaSp factor. Example: 500 *
                            ' 14 * 0.1 = 700.
                            If mTRABAJADOR.ClaveCompania.Trim <> "009" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "006" Then
                                Valor = gPARAMS02.ValesDespensaSp
                                ImportePeriodoReal = mTRABAJADOR.SueldoDiario * xDiasFaltantes * Valor
                            Else
                                ' The listed companies use the rules below. Each If is tested on
                                ' its own, and when none matches (for example 006 outside month
                                ' end), ImportePeriodoReal stays 0 and nothing is written to
                                ' concept 45.
                                If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SPB" Then
                                    ' A fixed monthly amount prorated by calendar days. Example:
                                    ' 135 / 30 * 14 = 63; the next rule does the same with 350.
                                    ImportePeriodoReal = 135 / xDiasMes * xDiasFaltantes
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SNB" Then
                                    ImportePeriodoReal = 350 / xDiasMes * xDiasFaltantes
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                    ' Prorates the ValesDespensaSc parameter over the period's own
                                    ' days, not the calendar month, and counts DIASO days on top
                                    ' of xDiasFaltantes.
                                    ImportePeriodoReal = gPARAMS02.ValesDespensaSc / mPERIODO.Dias * (xDiasFaltantes + .Item("DIASO").Total)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then
                                    ' Month end only: what is left of 250 after the 45 already
                                    ' paid this month is prorated over the month's total days, and
                                    ' the DIASO day counts for the period and the month are then
                                    ' added to the amount itself, outside the proration.
                                    ImportePeriodoReal = (250 - mANUALES.Item("45").AcumuladoMensual) / xDiasMes * xDiasTotales + (.Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual)
                                End If
                                ' The two factor types use different thresholds: SPA needs at
                                ' least 21 total days and SNA needs more than 21, so with exactly
                                ' 21 days SPA gets 440 and SNA gets nothing.
                                If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SPA" And xDiasTotales >= 21 Then
                                    ImportePeriodoReal = 440
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin And mTRABAJADOR.TipoFactor.Trim = "SNA" And xDiasTotales > 21 Then
                                    ImportePeriodoReal = 470
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin Then
                                    ' Month end only: 530 prorated over the calendar month by
                                    ' total days. A worker present all 31 days of a 31-day month
                                    ' gets 530 / 31 * 31 = 530.
                                    ImportePeriodoReal = 530 / xDiasMes * xDiasTotales
                                End If
                            End If

                        Else
                            'Variables especiales

                            If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                                ' Workers not in category S, outside company 009, get daily salary
                                ' times (days + DIASO) times the ValesDespensaCp factor.
                                Valor = gPARAMS02.ValesDespensaCp
                                ImportePeriodoReal = mTRABAJADOR.SueldoDiario * (xDiasFaltantes + mCONCEPTOS.Item("DIASO").Total) * Valor
                            ElseIf mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                ' Company 009 outside category S gets 8% of the daily salary per
                                ' day. Example: 500 * 0.08 * 14 = 560.
                                ImportePeriodoReal = (mTRABAJADOR.SueldoDiario * 0.08) * xDiasFaltantes
                            End If
                        End If

                        ' Computed amounts are first cut to valesExento and then split against
                        ' tope. Example: 2000 is cut to 1600; with tope 1800 all 1600 is exempt,
                        ' and with tope 1000 the exempt share is 1000 and 600 is taxable.
                        If ImportePeriodoReal > valesExento Then
                            ImportePeriodoReal = valesExento
                        End If
                        If ImportePeriodoReal > tope Then
                            exento_ = tope
                        Else
                            exento_ = ImportePeriodoReal
                        End If
                    End If


                    ' Nothing is written when the amount is zero or negative, so concept 45 and
                    ' the taxable bases keep their earlier values.
                    If ImportePeriodoReal > 0 Then
                        '******************************************************************************************
                        .Item("45").Total = ImportePeriodoReal
                        .Item("45").Exento = exento_
                        '******************************************************************************************

                        .Item("49").Total = exento_
                        .Item("EX49").Total = exento_

                        ' Only the taxable part goes into PSGR, and it is added with += on top of
                        ' other formulas' contributions, so running this formula twice counts it
                        ' twice.
                        .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                    End If

                End With
            Catch ex As Exception
                ' The message carries the worker key so the failing record can be found; the
                ' function then returns Nothing.
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message())
            End Try
        End Function
#End Region

        'Inicio  VALES DE DESPENSA  COMPLEMENTO
#Region "4A100 p45A"
        'APLAZA 45A - COMP. VALES DESPENSA
        Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                        As Object

            Try
                With mCONCEPTOS

                    ' Cleared first, so an uncaptured complement ends at zero and not at a
                    ' leftover value.
                    .Item("45A").Total = 0

                    mTRABAJADOR.LoadKardexBasico()

                    'totaliza dias trabajados y vacaciones
                    Dim xDiasFaltantes As Double

                    ' Kept as Double so the division on the captured amount below is not done in
                    ' whole numbers.
                    Dim xDiasMes As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    ' Days are DVIG + DVAC + SEPD + DPEND - DAUS + DIASO. Example: 15 - 1 + 0 =
                    ' 14.
                    xDiasFaltantes = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    'dias faltantes
                    xDiasFaltantes -= .Item("DAUS").Total
                    xDiasFaltantes += .Item("DIASO").Total
                    'totaliza acumulado mensual
                    Dim xDiasAcuFaltantes As Double
                    xDiasAcuFaltantes = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                    'dias faltantes acumulados
                    xDiasAcuFaltantes -= mANUALES.Item("DAUS").AcumuladoMensual
                    xDiasAcuFaltantes += mANUALES.Item("DIASO").AcumuladoMensual

                    Dim UMA_ As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Only captured complements are paid, with Cap1 read as a monthly amount.
                    ' Category C prorates over a fixed 30 days and the others over the calendar
                    ' month. Example: 600 / 30 * 14 = 280 against 600 / 31 * 14 ≈ 270.97.
                    If mCONCEPTOS.Item("45A").Capturado = True Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * xDiasFaltantes
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / xDiasMes) * xDiasFaltantes
                        End If
                    End If
                    ' The complement is fully taxable, but this formula does not add it to PGR1 or
                    ' PSGR.
                    .Item("45A").Exento = 0

                    .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & ex.Message())
            End Try
        End Function
#End Region
        'Final  VALES DE DESPENSA  COMPLEMENTO

#Region "4600 p_46_SUBSIDIO_POR_INCAP_"
        'APLAZA 46 - SUBSIDIO POR INCAPACIDAD
        Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                As Object

            Try
                With mCONCEPTOS
                    ' Subsidio_Incap acts as an on/off switch and also as a mode (1 or 2 below);
                    ' any nonzero value turns the calculation on.
                    If gPARAMS02.Subsidio_Incap Then
                        ' The Cap fields are tested as booleans, so the first nonzero one wins.
                        ' Cap1 is days paid at 40% of salary (500 * 0.4 * 3 = 600), Cap2 is days
                        ' at the full salary, and Cap3 is an amount. When all three are zero,
                        ' Total keeps its previous value.
                        If .Item("46").Cap1 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If
                        ' Mode 1 makes the subsidy fully taxable and mode 2 fully exempt. Any
                        ' other nonzero mode sets the total but leaves Exento and Gravado as they
                        ' were.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            .Item("46").Exento = 0
                            .Item("46").Gravado = .Item("46").Total
                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            .Item("46").Exento = .Item("46").Total
                            .Item("46").Gravado = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message())
            End Try
        End Function
#End Region

#Region "5000 p_50_AJUSTE_SUELDOS_NETOS_"
        'APLAZA 50 - AJUSTE SUELDOS NETOS
        Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                                    As Object

            Try
                With mCONCEPTOS
                    ' The first nonzero capture becomes the total. The total is then added to PGR1
                    ' with += whether or not a capture was found, so a previous total would be
                    ' added again.
                    If .Item("50").Cap1 Then
                        .Item("50").Total = .Item("50").Cap1
                    ElseIf .Item("50").Cap2 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 Then
                        .Item("50").Total = .Item("50").Cap3
                    End If

                    'Se requiere que quede gravado igual porque el impacto es a nivel PTU
                    .Item("PGR1").Total += .Item("50").Total
                    ' Forced fully taxable, so that Gravado equals Total.
                    .Item("50").Exento = 0
                    .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message())
            End Try
        End Function
#End Region

        'APLAZA 56B - PAGO REEMBOLSO INFONAVIT


#Region "56B00 p56B_RembolsoInfonavit"
        'APLAZA 56B REMBOLSO INFONAVIT
        'se utiliza salvo situaciones muy especiales, como unas por pagar en cheque y otras que se cubre con el saldo de la compania, 
        ' los que pagan en cheque reciben este reembolso 
        Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                                As Object

            Try
                With mCONCEPTOS
                    ' The same pattern as concept 50: the first nonzero capture is the total, it
                    ' is added to PGR1, and it is fully taxable.
                    If .Item("56B").Cap1 Then
                        .Item("56B").Total = .Item("56B").Cap1
                    ElseIf .Item("56B").Cap2 Then
                        .Item("56B").Total = .Item("56B").Cap2
                    ElseIf .Item("56B").Cap3 Then
                        .Item("56B").Total = .Item("56B").Cap3
                    End If

                    'Se requiere que quede gravado igual porque el impacto es a nivel PTU
                    .Item("PGR1").Total += .Item("56B").Total
                    .Item("56B").Exento = 0
                    .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message())
            End Try
        End Function
        'FIN      056 REMBOLSO INFONAVIT

#End Region

        '************************************   DEDUCCIONES "890/890Z  590/591/391/71X/72X "


#Region "89000 p_890Z_AJUSTE_"
        'APLAZA 890Z - AJUSTE
        Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                     As Object

            Try
                With mCONCEPTOS
                    ' An uncaptured adjustment keeps its previous total; when it is captured, only
                    ' Cap1 is read and Cap2 and Cap3 are ignored.
                    If .Item("890Z").Capturado Then
                        .Item("890Z").Total = .Item("890Z").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message())
            End Try
        End Function
#End Region

#Region "59000 d_590Z_AJUSTE_"
        'APLAZA 590Z - AJUSTE
        Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                     As Object

            Try
                With mCONCEPTOS
                    ' The deduction adjustment works like 890Z: Cap1 is copied only when the
                    ' concept is captured.
                    If .Item("590Z").Capturado Then
                        .Item("590Z").Total = .Item("590Z").Cap1
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message())
            End Try
        End Function
#End Region


#Region "51X00 REGLAMENTO_86_PTU"
        'APLAZA 51X - REGLAMENTO 86 PTU  
        Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                            As Object

            ' CalculoISR1 holds the tax on the salary alone, and CalculoISR2 is reused for each
            ' item, recomputed before each read of its ISPT.
            Dim CalculoISR1 As New CLS_IMPUESTOS
            Dim CalculoISR2 As New CLS_IMPUESTOS
            Dim CalculoISR3 As New CLS_IMPUESTOS

            Try
                With mCONCEPTOS

                    'ISR ACTUAL 
                    Dim xDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim xSueldoMes As Double

                    Dim xPTU_base As Double
                    Dim xPTU_diasmes As Double
                    Dim xPTU_base2 As Double
                    Dim xPTU_DifISR As Double
                    Dim xPTU_DifISR_ImporteMes As Double

                    ' The monthly salary uses a fixed 30 days, whatever the calendar month.
                    xSueldoMes = mTRABAJADOR.SueldoDiario * 30

                    Dim xISR As Double = 0
                    Dim xISR_PTU As Double = 0

                    ' The tax on the salary alone is the reference; each item's extra tax is
                    ' measured against it.
                    CalculoISR1.CalculoReglamento113SinSubsEmp_(xSueldoMes)

                    'Si captura reglamento 86 la 51x
                    If .Item("51B").Capturado Then

                        ' A captured 51B replaces the whole calculation with Cap1.
                        .Item("51B").Total = .Item("51B").Cap1
                    Else

                        'Si captura reglamento 86 la 13
                        If .Item("08A").Reglamento = 86 Then

                            'captura del AguinaldoTotal
                            xPTU_base = .Item("08A").Total

                            'calculo del factor de isr
                            xPTU_diasmes = xPTU_base / 365 * 30.4

                            'calculo de la base del impuesto
                            xPTU_base2 = xSueldoMes + xPTU_diasmes

                            'busca el impuesto
                            CalculoISR2.CalculoReglamento113SinSubsEmp_(xPTU_base2)

                            'calculo de la diferencia de impuestos
                            xPTU_DifISR = CalculoISR2.ISPT - CalculoISR1.ISPT

                            'importe de impuesto por el mes
                            '-------------------------------------
                            If xPTU_diasmes <> 0 Then
                                ' The extra tax per peso of the monthly share is applied to the
                                ' whole item. Example: base 7300 gives 7300 / 365 * 30.4 = 608; an
                                ' extra tax of 60.8 gives a rate of 0.1, so the tax is 7300 * 0.1
                                ' = 730. This result goes to xISR_PTU and the two items below add
                                ' into xISR.
                                xPTU_DifISR_ImporteMes = xPTU_DifISR / xPTU_diasmes
                                xISR_PTU = xPTU_base * xPTU_DifISR_ImporteMes
                            Else
                                ' A zero base gives a zero monthly share, so the division is
                                ' skipped and the item adds no tax.
                                xISR_PTU = 0
                            End If
                        Else
                            xISR_PTU = 0
                        End If


                        'Si captura reglamento 86 la 14
                        If .Item("31").Reglamento = 86 Then
                            'captura del AguinaldoTotal
                            xPTU_base = (.Item("31").Total - .Item("EX31").Total)

                            'calculo del factor de isr
                            xPTU_diasmes = xPTU_base / 365 * 30.4

                            'calculo de la base del impuesto
                            xPTU_base2 = xSueldoMes + xPTU_diasmes

                            'busca el impuesto
                            CalculoISR2.CalculoReglamento113SinSubsEmp_(xPTU_base2)

                            'calculo de la diferencia de impuestos
                            xPTU_DifISR = CalculoISR2.ISPT - CalculoISR1.ISPT

                            'importe de impuesto por el mes
                            '-------------------------------------
                            If xPTU_diasmes <> 0 Then
                                xPTU_DifISR_ImporteMes = xPTU_DifISR / xPTU_diasmes
                                ' For item 31 only the taxable part, Total minus EX31, is used as
                                ' the base; the rate is derived the same way as above.
                                xISR += xPTU_base * xPTU_DifISR_ImporteMes
                            Else
                                xISR += 0
                            End If
                        Else
                            xISR += 0
                        End If

                        'Si captura reglamento 86 la 15
                        If .Item("31A").Reglamento = 86 Then

                            'captura del AguinaldoTotal
                            xPTU_base = .Item("31A").Total

                            'calculo del factor de isr
                            xPTU_diasmes = xPTU_base / 365 * 30.4

                            'calculo de la base del impuesto
                            xPTU_base2 = xSueldoMes + xPTU_diasmes

                            'busca el impuesto
                            CalculoISR2.CalculoReglamento113SinSubsEmp_(xPTU_base2)

                            'calculo de la diferencia de impuestos
                            xPTU_DifISR = CalculoISR2.ISPT - CalculoISR1.ISPT

                            'importe de impuesto por el mes
                            '-------------------------------------
                            If xPTU_diasmes <> 0 Then
                                xPTU_DifISR_ImporteMes = xPTU_DifISR / xPTU_diasmes
                                ' Item 31A uses its full total as the base, with no exempt part
                                ' taken off.
                                xISR += xPTU_base * xPTU_DifISR_ImporteMes
                            Else
                                xISR += 0
                            End If
                        Else
                            xISR += 0
                        End If

                        'FORMULA: Reglamento 86 ( 13 + 14 + 15 ) 

                        'GRAVADO
                        .Item("51B").Total = xISR + xISR_PTU

                        ' The sum of the three item taxes is clamped at zero, so a negative
                        ' difference from the tables cannot produce a negative deduction.
                        If .Item("51B").Total < 0 Then
                            .Item("51B").Total = 0
                        End If
                    End If
                End With
            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message())
            End Try
        End Function
#End Region


#Region "51000 d_51_ISR_"
        'APLAZA 51 - ISR
        Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                             As Object
            Try
                ' All of the work is done by the shared module routine; the method only adds error
                ' reporting, and being Overridable lets a derived class replace it.
                MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Catch ex As Exception
                MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message())
            End Try
        End Function

        Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                            As Object


            ' The If True block always runs.
            Try

                'se requiere totalizar el gravado de las percepciones
                If True Then

                    'calculo del isr del mes sin imss

                    With mCONCEPTOS

                        'TOTALIZACION DE DIAS TRABAJADOS

                        'dias trabajados periodo
                        Dim xDiasPago As Double = gPARAMS02.DiasProyecta
                        ' DiasProyecta is the projection horizon used when the tax is calculated
                        ' before month end.
                        Dim xDiasTrab As Double
                        Dim xDiasTrabAcu As Double

                        Dim ImporteMesTotal As Double

                        Dim ImporteIsr As Double

                        'VARIABLES DE TABLA
                        Dim LimiteInferior As Double
                        Dim CuotaFija As Double
                        Dim Excedente As Double

                        Dim mTabla113 As CLS_TABLAS_IMPUESTOS
                        Dim mTabla114 As CLS_TABLAS_IMPUESTOS
                        Dim mTabla115 As CLS_TABLAS_IMPUESTOS

                        'TOTALIZACION DE DIAS  de FALTANTES acumulados
                        xDiasTrab = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                        ' Worked days include DIASC and subtract DAUS. Example: 15 + 0 + 0 + 0 + 0
                        ' - 1 = 14.
                        xDiasTrab -= .Item("DAUS").Total

                        'TOTALIZACION DE DIAS TRABAJADOS ACUMULADA 
                        xDiasTrabAcu = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                        ' Month-to-date worked days, added to the period days as the divisor of
                        ' the projection.
                        xDiasTrabAcu -= mANUALES.Item("DAUS").AcumuladoMensual

                        'se debe de considerar las faltas acumuladas del principio del mes hasta el numero de secuencia en el que van.


                        'SE MUESTRA CAMBIOS PARA QUE SE REALICE EL CALCULO DE ISPT POR LA DIFERENCIA DE DIAS DE LA NO. SECUENCIA DEL TRABAJADOR DONDE CORRESPONDE AL PRIMER PERIODO "SECUENCIA 01".
                        'FECHA:07/06/2019

                        If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                            If mPERIODO.IsMesFin Then
                                ' At month end the real monthly taxable amount is used. Otherwise
                                ' it is projected to DiasProyecta days, dividing by this period's
                                ' days plus the days accrued this month in xDiasTrabAcu. Example:
                                ' 6000 / 15 * 30.4 = 12160. No worked days gives a zero base.
                                ImporteIsr = IIf(xDiasTrab > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                            Else
                                ImporteIsr = IIf(xDiasTrab > 0, ((mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (xDiasTrab + xDiasTrabAcu)) * xDiasPago, 0)
                            End If

                            ' The first nonzero PGR1 capture replaces both the PGR1 total and the
                            ' tax base, discarding the actual or projected base computed above.
                            If .Item("PGR1").Cap1 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                ImporteIsr = .Item("PGR1").Total
                            ElseIf .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                ImporteIsr = .Item("PGR1").Total
                            ElseIf .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                ImporteIsr = .Item("PGR1").Total
                            End If


                            ' Tax tables are looked up by the monthly base. Table 113 gives the
                            ' tax bracket and table 115 the salary credit.
                            mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteIsr)
                            mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteIsr)
                            mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteIsr)

                            LimiteInferior = mTabla113.LimiteInferior
                            CuotaFija = mTabla113.CuotaFija
                            Excedente = mTabla113.Excedente / 100

                            ' Tax = (base - lower limit) * rate + fixed fee. Example: base 12160,
                            ' limit 10000, rate 20%, fee 1000 gives 2160 * 0.2 + 1000 = 1432.
                            ImporteMesTotal = ((ImporteIsr - LimiteInferior) * Excedente) + CuotaFija

                            'AQUI YA CALCULO EL ISPT POR EL MES
                            If mPERIODO.IsMesFin Then
                                ' At month end the tax already withheld this month (IMP1
                                ' accumulated) is subtracted, so this period takes the remainder.
                                ImporteMesTotal = ImporteMesTotal - mANUALES.Item("IMP1").AcumuladoMensual
                            Else
                                ' Otherwise the projected monthly tax is brought back to this
                                ' period's days. Example: 1432 / 30.4 * 15 ≈ 706.58.
                                ImporteMesTotal = (ImporteMesTotal / xDiasPago) * xDiasTrab

                            End If

                            .Item("IMP1").Total = ImporteMesTotal

                            ' A captured IMP1 overrides the calculated tax.
                            If .Item("IMP1").Capturado = True Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            End If

                            .Item("SUBS").Total = 0

                            Dim ImporteCredito As Double
                            ' The monthly salary credit is the fixed amount from table 115 for the
                            ' same base.
                            ImporteCredito = mTabla115.CuotaFija

                            'AQUI YA CALCULO EL CREDITO AL SALARIO POR EL MES
                            If mPERIODO.IsMesFin Then
                                ' At month end the credit already given this month is subtracted,
                                ' and the rest is prorated by the period's days.
                                ImporteCredito = ImporteCredito - mANUALES.Item("CRED").AcumuladoMensual

                                'prorratear los dias de septimos y baculacion
                                ImporteCredito = ImporteCredito / mPERIODO.Dias * xDiasTrab
                            Else
                                ' Before month end the credit is prorated like the tax. Example:
                                ' 300 / 30.4 * 15 ≈ 148.03.
                                ImporteCredito = (ImporteCredito / xDiasPago) * xDiasTrab
                            End If

                            .Item("CRED").Total = ImporteCredito

                            ' A captured CRED overrides the calculated credit.
                            If .Item("CRED").Capturado = True Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            End If
                        Else
                            ' With no taxable income, the tax, subsidy and credit are all zeroed.
                            .Item("IMP1").Total = 0
                            .Item("SUBS").Total = 0
                            .Item("CRED").Total = 0

                        End If

                        Dim ImporteIsr51 As Double
                        ' Net = tax - credit. A positive net goes to 51 as a deduction and a
                        ' negative net to 51A, kept as a negative number. An exactly zero net
                        ' leaves 51 and 51A as they were.
                        ImporteIsr51 = .Item("IMP1").Total - .Item("CRED").Total

                        If ImporteIsr51 > 0 Then
                            .Item("51").Total = ImporteIsr51
                            .Item("51A").Total = 0
                        ElseIf ImporteIsr51 < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = ImporteIsr51
                        End If

                        'CORTAR ENVIAR EL SUBSIDIO POR LO DIAS NO LABORADOS EN EL MES
                        If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then

                            Dim xDiasMes1 As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                            Dim xDiasDeduc As Double = 0

                            ' Days for the credit are DVIG + SEPD + DPEND + DVAC less DAUS and the
                            ' absolute value of DINCAP, for the period and then month-to-date, so
                            ' incapacity days reduce the credit whether DINCAP is stored with a
                            ' positive or negative sign.
                            xDiasDeduc += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                            xDiasDeduc -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)

                            xDiasDeduc += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                            xDiasDeduc -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)

                            'se tiene que reembolsar en 7 el ISPT 
                            If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                                .Item("800").Total = .Item("IMP1").Total * -1
                                .Item("51").Total = 0
                                .Item("51A").Total = ((.Item("CRED").Total / xDiasMes1) * xDiasDeduc) * -1

                                If .Item("PERC").Total <= 0 Then
                                    .Item("IMP1").Total = 0
                                    'CRED SE ENVIA PARA EL GRID CALCULO ACTAS DE PERI 1 
                                    'EL SUBSIDIO SE POSICIONO A CERO
                                    .Item("CRED").Total = 0
                                    .Item("800").Total = 0
                                End If
                            ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If

                        End If

                        ' Captured 51 and 51A are applied last and override everything above. When
                        ' both are captured, the 51A block runs second, so 51 ends at zero and 51A
                        ' at its Cap1.
                        If .Item("51").Capturado = True Then
                            .Item("51").Total = .Item("51").Cap1
                            .Item("51A").Total = 0
                        End If
                        If .Item("51A").Capturado = True Then
                            .Item("51").Total = 0
                            .Item("51A").Total = .Item("51A").Cap1
                        End If

                    End With

                End If

            Catch ex As Exception
                MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message())
            End Try
        End Function

        Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) _
                                            As Object

            Try

                'calculo del isr del mes sin imss
                With mCONCEPTOS

                    'dias trabajados periodo
                    Dim ImporteIsr As Double
                    ' Counts the sequences left in the month, including the current one. Example:
                    ' 4 sequences in the month and current sequence 2 give 4 - 2 + 1 = 3. Values
                    ' below 1 are clamped to 1 so the divisions below cannot be by zero.
                    Dim xSecuencia As Integer = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    'ejemplo del 9-13 julio, estan 5 dias no? 13 menos 9 mas 1 secuencias.
                    If xSecuencia <= 0 Then xSecuencia = 1

                    'VARIABLES DE TABLA
                    Dim LimiteInferior As Double
                    Dim CuotaFija As Double
                    Dim Excedente As Double

                    Dim mTabla113 As CLS_TABLAS_IMPUESTOS
                    Dim mTabla114 As CLS_TABLAS_IMPUESTOS
                    Dim mTabla115 As CLS_TABLAS_IMPUESTOS


                    'ISR SEGUN EL ACUMULADO MENSUAL
                    Dim ImporteMes1 As Double

                    ' A captured PGR1 is taken as the monthly base. Otherwise the base is this
                    ' period's PGR1 times the sequences left, plus what has already accumulated.
                    ' Example: 3000 * 3 + 3000 = 12000.
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        ImporteIsr = .Item("PGR1").Total
                    Else
                        ImporteIsr = (.Item("PGR1").Total * xSecuencia) + mANUALES.Item("PGR1").AcumuladoMensual
                    End If


                    ' Tax is only worked out when this period's PGR1 is positive; otherwise IMP1,
                    ' CRED and SUBS are zeroed.
                    If .Item("PGR1").Total > 0 Then

                        mTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ImporteIsr)
                        mTabla114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ImporteIsr)
                        mTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ImporteIsr)


                        If .Item("IMP1").Capturado Then
                            .Item("IMP1").Total = .Item("IMP1").Cap1
                        Else
                            LimiteInferior = mTabla113.LimiteInferior
                            CuotaFija = mTabla113.CuotaFija
                            Excedente = mTabla113.Excedente / 100

                            'FORMULA: SE RESTA LO PAGADO
                            ImporteMes1 = ((ImporteIsr - LimiteInferior) * Excedente) + CuotaFija
                            ' The projected monthly tax minus the IMP1 already withheld this month
                            ' is what the remaining periods still owe.
                            .Item("IMP1").Total = ImporteMes1 - mANUALES.Item("IMP1").AcumuladoMensual

                        End If

                        Dim ImporteCredito As Double
                        If .Item("CRED").Capturado Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        Else
                            ImporteCredito = mTabla115.CuotaFija
                            ' The credit is handled the same way: the table 115 monthly credit
                            ' minus the credit already given this month.
                            .Item("CRED").Total = ImporteCredito - mANUALES.Item("CRED").AcumuladoMensual
                        End If

                        ' The remainders are divided evenly over the sequences left, including
                        ' captured IMP1 and CRED values. Example: (1432 - 358) / 3 = 358 per
                        ' period.
                        .Item("IMP1").Total = .Item("IMP1").Total / xSecuencia
                        .Item("CRED").Total = .Item("CRED").Total / xSecuencia

                    Else
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("SUBS").Total = 0
                    End If

                    'FORMULA: ImporteIsr51 = Menos lo Pagado
                    Dim ImporteIsr51 As Double
                    ' The split into 51 or 51A follows the same sign rule as in d_51_ISPT_, and a
                    ' zero net leaves both unchanged.
                    ImporteIsr51 = .Item("IMP1").Total - .Item("CRED").Total

                    If ImporteIsr51 > 0 Then
                        .Item("51").Total = ImporteIsr51
                        .Item("51A").Total = 0
                    ElseIf ImporteIsr51 < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = ImporteIsr51
                    End If

                    ' For a captured 51 the first nonzero Cap field is used, and 51A is cleared
                    ' even when all three Cap fields are zero.
                    If .Item("51").Capturado = True Then
                        If .Item("51").Cap1 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If
                    ' Runs after the 51 override, so a captured 51A takes precedence and clears
                    ' 51.
                    If .Item("51A").Capturado = True Then
                        If .Item("51A").Cap1 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If


                End With
            Catch ex As Exception
                ' Reports the worker key with the error. Values already written for IMP1, CRED or
                ' 51 stay as they are.
                MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message())
            End Try
        End Function

#End Region


        '############################################################################################################################################################
        '############################################################################################################################################################
        '############################################################################################################################################################



    End Class
End Namespace
