' Payroll formulas for the partial class CLS_CRYSTAL_MOS, covering perception concepts 45, 45A,
' 46, 50, 56B and 890Z and deduction concepts 590Z, 51B and 51. Each formula receives the worker,
' the period and a concept collection indexed by concept code. It reads day counts, captured
' values (Capturado, Cap1 to Cap3) and annual accumulations (AcumuladoMensual), then writes Total,
' Exento and Gravado back into the same collection. Several perception formulas add to the running
' totals PSGR and PGR1, which d_51_ISPT_ reads afterwards, so those perceptions must run before
' the ISR formula. An exception is shown in a message box, and any values written before it stay
' in place.
#Region "IMPORTS"
Imports System.Windows.Forms

Imports MINETRA.DOMINIO.CORE
Imports MINETRA.DOMINIO.LOGICO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GENERALES
Imports LORVAVEX.ESPIRIT.MOD_FECHAS
#End Region

Partial Public Class CLS_CRYSTAL_MOS

#Region "FORMULAS"

    ''' <summary>
    ''' Computes the amount for concept 45 from days worked, company, category and factor type. It
    ''' caps the amount and splits it into an exempt part, mirrored into 49 and EX49, and a taxable
    ''' part that is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES

            Dim DiasTrabajados, DiasTrabajados_Anual, DiasTrabajados_Total As Double

            ' Days are the sum of DVIG, DVAC, SEPD and DPEND, minus DAUS, with DIASO added back.
            ' For example, DVIG 15 with DAUS 2 and DIASO 1 gives 15 - (2 - 1) = 14.
            DiasTrabajados = (CONCEPTOS("DVIG").Total + _
                              CONCEPTOS("DVAC").Total + _
                              CONCEPTOS("SEPD").Total + _
                              CONCEPTOS("DPEND").Total)
            DiasTrabajados = DiasTrabajados - (CONCEPTOS("DAUS").Total - CONCEPTOS("DIASO").Total)

            ' A worker hired inside the period gets the inclusive count from the hire date to the
            ' period end, replacing the sum above. For example, hired on the 10th with the period
            ' ending on the 15th gives 6 days.
            If TRABAJADOR.FechaIngreso >= PERIODO.FechaInicial And TRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                DiasTrabajados = DateDiff(Microsoft.VisualBasic.DateInterval.Day, TRABAJADOR.FechaIngreso, PERIODO.FechaFinal) + 1
            End If

            ' Uses the same day formula, applied to the annual accumulations. The result is added
            ' to the period days to give DiasTrabajados_Total, which the month-end company rules
            ' use.
            DiasTrabajados_Anual = (ANUALES("DVIG").AcumuladoMensual + _
                                    ANUALES("DVAC").AcumuladoMensual + _
                                    ANUALES("SEPD").AcumuladoMensual + _
                                    ANUALES("DPEND").AcumuladoMensual)
            DiasTrabajados_Anual = DiasTrabajados_Anual - (ANUALES("DAUS").AcumuladoMensual - ANUALES("DIASO").AcumuladoMensual)

            DiasTrabajados_Total = DiasTrabajados + DiasTrabajados_Anual

            Dim diasM As Integer = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim UmOSm As Double
            ' Two separate switches choose the daily rate. AplicaUma = "SI" sets the rate for the
            ' incapacity cap, and Exento_UMA sets the rate for the exempt ceiling, so the two
            ' rates can differ.
            UmOSm = IIf(CONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim UmOSmActual As Double
            UmOSmActual = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            Dim Gravado As Double
            Dim Gravado_Incapacidad As Double
            Dim Gravado_45 As Double

            Dim Exento As Double

            ' Upper limit for the non-captured amount: the daily rate times 15 plus the DPEND
            ' days.
            Gravado_Incapacidad = UmOSm * (15 + CONCEPTOS("DPEND").Total)
            ' Exempt ceiling: 30 days at the rate, minus the EX49 exemption already accumulated
            ' this year, floored at zero. With a rate of 100, accumulated 1800 leaves 1200, and
            ' accumulated 3500 leaves 0.
            Gravado_45 = UmOSmActual * 30
            Gravado_45 = Gravado_45 - ANUALES("EX49").AcumuladoMensual
            Gravado_45 = IIf(Gravado_45 <= 0, 0, Gravado_45)

            Gravado = 0
            ' A captured Cap1 is taken as the full amount, and the incapacity cap is not applied
            ' to it. A Cap1 of zero makes the amount 0, so nothing is written below.
            If CONCEPTOS("45").Capturado Then
                Dim CapturaDespensa As Double
                If CONCEPTOS("45").Cap1 <> 0 Then
                    CapturaDespensa = CONCEPTOS("45").Cap1

                Else
                    CapturaDespensa = 0
                End If

                Gravado = CapturaDespensa
                If Gravado > Gravado_45 Then
                    Exento = Gravado_45
                Else
                    Exento = Gravado
                End If
            Else
                Dim PorcentajeCalculo As Double
                ' Category "S" workers outside the five listed companies get a percentage of the
                ' daily wage per day worked. For example, a wage of 400 over 14 days at 0.1 gives
                ' 560.
                If TRABAJADOR.CategoriaFactor.Trim = "S" Then 'Solo Ayudantes
                    If TRABAJADOR.ClaveCompania.Trim <> "009" And _
                       TRABAJADOR.ClaveCompania.Trim <> "012" And _
                       TRABAJADOR.ClaveCompania.Trim <> "002" And _
                       TRABAJADOR.ClaveCompania.Trim <> "003" And _
                       TRABAJADOR.ClaveCompania.Trim <> "006" Then

                        PorcentajeCalculo = gPARAMS02.ValesDespensaSp  'DESPENSA (Solo sobre Ayudante por DIA TRABAJADO)
                        Gravado = TRABAJADOR.SueldoDiario * DiasTrabajados * PorcentajeCalculo
                    Else
                        ' These company checks are independent Ifs, so a later match overwrites an
                        ' earlier one. A listed company with no matching condition, such as 009
                        ' with a factor other than SPB or SNB, keeps an amount of 0.
                        If TRABAJADOR.ClaveCompania.Trim = "009" And TRABAJADOR.TipoFactor.Trim = "SPB" Then
                            ' Fixed monthly amount prorated by calendar days. For example, 135 /
                            ' 31 * 14 gives 60.97.
                            Gravado = 135 / diasM * DiasTrabajados
                        End If

                        If TRABAJADOR.ClaveCompania.Trim = "009" And TRABAJADOR.TipoFactor.Trim = "SNB" Then
                            Gravado = 350 / diasM * DiasTrabajados
                        End If

                        If TRABAJADOR.ClaveCompania.Trim = "012" Then
                            ' Prorates by the period's own Dias, not the calendar month, and
                            ' counts DIASO as worked days.
                            Gravado = (gPARAMS02.ValesDespensaSc / PERIODO.Dias) * (DiasTrabajados + CONCEPTOS("DIASO").Total)
                        End If

                        If TRABAJADOR.ClaveCompania.Trim = "006" And PERIODO.IsMesFin = True Then
                            ' At month end, pays what remains of 250 after the annual concept 45
                            ' accumulation, prorated over year-plus-period days. For example, with
                            ' 120 already paid, diasM 30 and 30 days: (130 / 30) * 30 = 130.
                            Gravado = ((250 - ANUALES("45").AcumuladoMensual) / diasM) * (DiasTrabajados_Total + CONCEPTOS("DIASO").Total + ANUALES("DIASO").AcumuladoMensual)
                        End If

                        ' Company 002 pays fixed amounts at month end. SPA qualifies at 21 days or
                        ' more, while SNA needs more than 21, so exactly 21 days qualifies only
                        ' SPA.
                        If TRABAJADOR.ClaveCompania.Trim = "002" And PERIODO.IsMesFin = True And TRABAJADOR.TipoFactor.Trim = "SPA" And DiasTrabajados_Total >= 21 Then
                            Gravado = 440
                        End If

                        If TRABAJADOR.ClaveCompania.Trim = "002" And PERIODO.IsMesFin = True And TRABAJADOR.TipoFactor.Trim = "SNA" And DiasTrabajados_Total > 21 Then
                            Gravado = 470
                        End If

                        If TRABAJADOR.ClaveCompania.Trim = "003" And PERIODO.IsMesFin = True Then
                            Gravado = (530 / diasM) * DiasTrabajados_Total
                        End If
                    End If
                ElseIf TRABAJADOR.ClaveCompania.Trim <> "009" Then
                    PorcentajeCalculo = gPARAMS02.ValesDespensaCp  'DESPENSA (Por Todos los dias del mes ó mas complemento)
                    Gravado = TRABAJADOR.SueldoDiario * (DiasTrabajados + CONCEPTOS("DIASO").Total) * PorcentajeCalculo
                ElseIf TRABAJADOR.ClaveCompania.Trim = "009" Then
                    Gravado = TRABAJADOR.SueldoDiario * 0.08 * DiasTrabajados
                End If

                ' Caps the amount first, then takes the exempt part as the smaller of the amount
                ' and the ceiling. For example, an amount of 2000 capped at 1500 with a ceiling of
                ' 1200 gives Exento 1200, leaving 300 taxable.
                If Gravado > Gravado_Incapacidad Then Gravado = Gravado_Incapacidad
                If Gravado > Gravado_45 Then
                    Exento = Gravado_45
                Else
                    Exento = Gravado
                End If

            End If

            ' Concepts are written only for a positive amount. With zero, concept 45 and its
            ' companions keep their previous values.
            If Gravado > 0 Then
                CONCEPTOS("45").Total = Gravado
                CONCEPTOS("45").Exento = Exento
                CONCEPTOS("49").Total = Exento
                CONCEPTOS("EX49").Total = Exento

                ' Only the non-exempt part of 45 is added to the running PSGR total.
                CONCEPTOS("PSGR").Total += CONCEPTOS("45").Total - CONCEPTOS("45").Exento

            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45A as a fully taxable amount. The captured Cap1 is prorated over days
    ''' worked for the listed companies, and otherwise a formula applies only to company 006,
    ''' category C.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES
            PERIODO = mPERIODO
            ' Starts at zero, so a worker matching none of the company branches below ends with
            ' 45A = 0.
            CONCEPTOS("45A").Total = 0

            TRABAJADOR.LoadKardexBasico()

            Dim DiasTrabajados_Anual, DiasTrabajados_Total As Double
            Dim DiasMes As Integer
            DiasMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            ' Period days are DVIG, DVAC, SEPD and DPEND, minus DAUS, plus DIASO. This equals the
            ' period day count in p_45_ValesDespensa before its hire-date override.
            DiasTrabajados_Total = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total
            DiasTrabajados_Total = DiasTrabajados_Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            DiasTrabajados_Total = DiasTrabajados_Total - CONCEPTOS("DAUS").Total
            DiasTrabajados_Total = DiasTrabajados_Total + CONCEPTOS("DIASO").Total

            DiasTrabajados_Anual = (ANUALES("DVIG").AcumuladoMensual + _
                                    ANUALES("DVAC").AcumuladoMensual + _
                                    ANUALES("SEPD").AcumuladoMensual + _
                                    ANUALES("DPEND").AcumuladoMensual)
            DiasTrabajados_Anual = DiasTrabajados_Anual - ANUALES("DAUS").AcumuladoMensual
            DiasTrabajados_Anual = DiasTrabajados_Anual + ANUALES("DIASO").AcumuladoMensual

            Dim UmOSm As Double
            UmOSm = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Uma_Sm_Acumulado As Double

            Dim ComplementoVales As Double
            ComplementoVales = UmOSm * DiasTrabajados_Total

            ' The captured monthly amount is prorated. Category C divides by 30, and other
            ' categories divide by the calendar days in the month. For example, Cap1 600 over 14
            ' days gives 280 for C, and 270.97 for others in a 31-day month.
            If CONCEPTOS("45A").Capturado Then
                If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "004" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / 30 * DiasTrabajados_Total
                    Else
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / DiasMes * DiasTrabajados_Total
                    End If
                End If

                ' Company 005 qualifies only for branch 005 or 012; its other branches keep 0.
                If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / 30 * DiasTrabajados_Total
                    Else
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / DiasMes * DiasTrabajados_Total
                    End If
                End If

                If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "012" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / 30 * DiasTrabajados_Total
                    Else
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / DiasMes * DiasTrabajados_Total
                    End If
                End If

                If TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / 30 * DiasTrabajados_Total
                    Else
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / DiasMes * DiasTrabajados_Total
                    End If
                End If

                ' Company 006 prorates the captured amount only for category "S"; its other
                ' categories stay at 0.
                If TRABAJADOR.ClaveCompania.Trim = "006" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                        CONCEPTOS("45A").Total = CONCEPTOS("45A").Cap1 / DiasMes * DiasTrabajados_Total
                    End If
                End If

            Else

                ' Without a capture, only company 006 category C is computed: 10% of the daily
                ' wage per day, capped at the daily rate times days. For example, a wage of 500
                ' over 14 days gives 700, under a cap of 1400 at a rate of 100.
                If TRABAJADOR.ClaveCompania.Trim = "006" Then
                    If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                        UmOSm = IIf(CONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Uma_Sm_Acumulado = UmOSm * DiasTrabajados_Total

                        CONCEPTOS("45A").Total = TRABAJADOR.SueldoDiario * 0.1 * DiasTrabajados_Total
                        If CONCEPTOS("45A").Total > Uma_Sm_Acumulado Then CONCEPTOS("45A").Total = Uma_Sm_Acumulado
                    End If
                End If
            End If

            ' The whole 45A amount is treated as taxable.
            CONCEPTOS("45A").Exento = 0
            CONCEPTOS("45A").Gravado = CONCEPTOS("45A").Total - CONCEPTOS("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 46 from the first nonzero capture, and splits it into exempt or taxable
    ''' according to the Subsidio_Incap setting.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            ' When Subsidio_Incap is 0, concept 46 is not touched at all.
            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Subsidio_Incap <> 0 Then

                ' Priority is Cap1, then Cap2, then Cap3. Cap1 days are paid at 40% of the daily
                ' wage, for example 300 * 0.4 * 3 = 360. Cap2 days are paid at the full wage, and
                ' Cap3 is a fixed amount. If all three are zero, Total keeps its previous value.
                If CONCEPTOS("46").Cap1 <> 0 Then
                    CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * 0.4 * CONCEPTOS("46").Cap1
                ElseIf CONCEPTOS("46").Cap2 <> 0 Then
                    CONCEPTOS("46").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("46").Cap2
                ElseIf CONCEPTOS("46").Cap3 <> 0 Then
                    CONCEPTOS("46").Total = CONCEPTOS("46").Cap3
                End If

                ' Mode 1 makes the whole amount taxable and mode 2 makes it exempt. Any other
                ' nonzero mode leaves Exento and Gravado unchanged.
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 1 Then
                    CONCEPTOS("46").Exento = 0
                    CONCEPTOS("46").Gravado = CONCEPTOS("46").Total
                End If

                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 2 Then
                    CONCEPTOS("46").Exento = CONCEPTOS("46").Total
                    CONCEPTOS("46").Gravado = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes concept 50 from the first nonzero capture, adds it to PGR1 and marks it fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("50").Cap1 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap1

            ElseIf CONCEPTOS("50").Cap2 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap2

            ElseIf CONCEPTOS("50").Cap3 <> 0 Then
                CONCEPTOS("50").Total = CONCEPTOS("50").Cap3

            End If

            ' PGR1 is accumulated with +=, so running this formula twice in one calculation adds
            ' the amount twice. If no capture is set, the existing Total is still added.
            CONCEPTOS("PGR1").Total += CONCEPTOS("50").Total

            CONCEPTOS("50").Exento = 0
            CONCEPTOS("50").Gravado = CONCEPTOS("50").Total - CONCEPTOS("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as concept 50, for concept 56B: the first nonzero capture becomes the Total, it
    ''' is added to PGR1 and it is fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("56B").Cap1 <> 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap1

            ElseIf CONCEPTOS("56B").Cap2 <> 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap2

            ElseIf CONCEPTOS("56B").Cap3 <> 0 Then
                CONCEPTOS("56B").Total = CONCEPTOS("56B").Cap3

            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("56B").Total

            CONCEPTOS("56B").Exento = 0
            CONCEPTOS("56B").Gravado = CONCEPTOS("56B").Total - CONCEPTOS("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into 890Z only when captured; otherwise the Total is left as it was.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("890Z").Capturado Then
                CONCEPTOS("890Z").Total = CONCEPTOS("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into 590Z only when captured; otherwise the Total is left as it was.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("590Z").Capturado Then
                CONCEPTOS("590Z").Total = CONCEPTOS("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51B, the extra ISR for amounts under Reglamento 86. Each amount gets an
    ''' effective rate: the tax increase from adding its monthly share to a 30-day wage base,
    ''' divided by that share.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestosSinPtu As New CLS_IMPUESTOS
        Dim ImpuestosConPtu As New CLS_IMPUESTOS
        Dim ImpuestosxPtu As New CLS_IMPUESTOS
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim Dias_Mes As Integer

            CONCEPTOS = mCONCEPTOS
            Dias_Mes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim PSGR, PSGR_1, PSGR_2, PSGR_3 As Double
            ' The monthly base is 30 days of the daily wage. Its tax, read from
            ' ImpuestosSinPtu.ISPT, is the baseline for every difference below.
            PSGR = mTRABAJADOR.SueldoDiario * 30
            Dim dbISR_Neto As Double = 0
            Dim dbISR_PTU As Double = 0

            ImpuestosSinPtu.CalculoReglamento113SinSubsEmp_(PSGR)

            ' A captured Cap1 replaces the whole calculation.
            If CONCEPTOS("51B").Capturado Then '09 Sep 2021 dbISR_Neto
                CONCEPTOS("51B").Total = CONCEPTOS("51B").Cap1
            Else
                ' The annual amount is reduced to a monthly share with /365*30.4. For example,
                ' 36500 gives 3040. If base 9000 plus 3040 raises ISPT by 600, the rate is 600 /
                ' 3040 = 0.1974, and the ISR is 36500 * 0.1974, about 7204.
                If CONCEPTOS("08A").Reglamento = 86 Then
                    PSGR_1 = CONCEPTOS("08A").Total
                    PSGR_2 = PSGR_1 / 365 * 30.4

                    PSGR_3 = PSGR + PSGR_2

                    ImpuestosConPtu.CalculoReglamento113SinSubsEmp_(PSGR_3)

                    Dim ISR_Diferencia As Double
                    ISR_Diferencia = (ImpuestosConPtu.ISPT - ImpuestosSinPtu.ISPT)

                    Dim PorcentajeAjuste As Double
                    ' A zero share would divide by zero, so it yields no tax.
                    If PSGR_2 <> 0 Then
                        PorcentajeAjuste = ISR_Diferencia / PSGR_2
                        dbISR_PTU = PSGR_1 * PorcentajeAjuste
                    Else
                        dbISR_PTU = 0
                    End If
                Else
                    dbISR_PTU = 0
                End If

                If CONCEPTOS("31").Reglamento = 86 Then
                    ' For concept 31, only the non-exempt part (Total minus EX31) is taxed. Its
                    ' result goes to dbISR_Neto, while the 08A result goes to dbISR_PTU.
                    PSGR_1 = CONCEPTOS("31").Total - CONCEPTOS("EX31").Total
                    PSGR_2 = PSGR_1 / 365 * 30.4

                    PSGR_3 = PSGR + PSGR_2

                    ' ImpuestosConPtu is reused for each concept, and ISPT is read right after
                    ' each call, before the next concept recomputes it.
                    ImpuestosConPtu.CalculoReglamento113SinSubsEmp_(PSGR_3)

                    Dim ISR_Diferencia As Double
                    ISR_Diferencia = (ImpuestosConPtu.ISPT - ImpuestosSinPtu.ISPT)

                    Dim PorcentajeAjuste As Double
                    If PSGR_2 <> 0 Then
                        PorcentajeAjuste = ISR_Diferencia / PSGR_2
                        dbISR_Neto = dbISR_Neto + (PSGR_1 * PorcentajeAjuste)
                    Else
                        dbISR_Neto = dbISR_Neto + 0
                    End If
                Else
                    dbISR_Neto = dbISR_Neto + 0
                End If

                If CONCEPTOS("31A").Reglamento = 86 Then
                    PSGR_1 = CONCEPTOS("31A").Total
                    PSGR_2 = PSGR_1 / 365 * 30.4

                    PSGR_3 = PSGR + PSGR_2

                    ImpuestosConPtu.CalculoReglamento113SinSubsEmp_(PSGR_3)

                    Dim ISR_Diferencia As Double
                    ISR_Diferencia = (ImpuestosConPtu.ISPT - ImpuestosSinPtu.ISPT)

                    Dim PorcentajeAjuste As Double
                    If PSGR_2 <> 0 Then
                        PorcentajeAjuste = ISR_Diferencia / PSGR_2
                        dbISR_Neto = dbISR_Neto + (PSGR_1 * PorcentajeAjuste)
                    Else
                        dbISR_Neto = dbISR_Neto + 0
                    End If
                Else
                    dbISR_Neto = dbISR_Neto + 0
                End If

                ' Sums the results of 08A, 31 and 31A into 51B, floored at zero.
                CONCEPTOS("51B").Total = dbISR_Neto + dbISR_PTU
                If CONCEPTOS("51B").Total < 0 Then CONCEPTOS("51B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaSegunTabla with the same worker, period
    ''' and concepts. Because the method is Overridable, a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR

            CalculaISRNominaSegunTabla(TRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes ISR (IMP1) and employment credit (CRED) from the PGR1 and PSGR totals. Month-end
    ''' periods use annual accumulations, and other periods project to DiasProyecta days. The net
    ''' result is routed to 51 if positive or 51A if negative, and captures override at each step.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc
            PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES

            Dim limiteInf, CuotaFija, EXcedente, ISR_Base, ISR, Sub_Empleo, ISR_Neto As Double
            Dim DiasProyecta As Double

            DiasProyecta = gPARAMS02.DiasProyecta

            Dim DiasTrabajados_Nomina, DiasTrabajados_Anuales As Double
            Dim TotalPercepcionesAcum_HastaPeriodoActual, ISR_Acumulado As Double

            ' Day count including DIASC, minus DAUS; it sets the projection and the prorating
            ' below.
            DiasTrabajados_Nomina = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + _
                                    CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
            DiasTrabajados_Nomina = DiasTrabajados_Nomina - CONCEPTOS("DAUS").Total

            DiasTrabajados_Anuales = ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + _
                                     ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual + ANUALES("DIASC").AcumuladoMensual
            DiasTrabajados_Anuales = DiasTrabajados_Anuales - ANUALES("DAUS").AcumuladoMensual

            ' With no positive taxable income, IMP1, SUBS and CRED are all zeroed instead.
            If (CONCEPTOS("PGR1").Total + CONCEPTOS("PSGR").Total > 0) Then

                ' At month end the base is the year's PGR1 and PSGR accumulations plus this
                ' payroll's totals. The base is 0 when the payroll has no days.
                If PERIODO.IsMesFin Then 'Is MesFin
                    TotalPercepcionesAcum_HastaPeriodoActual = ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total + _
                                                               ANUALES("PSGR").AcumuladoMensual + CONCEPTOS("PSGR").Total


                    ISR_Acumulado = IIf(DiasTrabajados_Nomina > 0, TotalPercepcionesAcum_HastaPeriodoActual, 0)

                Else
                    ' Outside month end, the total is projected to DiasProyecta. For example, 6000
                    ' over 15 days with DiasProyecta 30.4 gives 12160.
                    ISR_Acumulado = IIf(DiasTrabajados_Nomina > 0, _
                                        (ANUALES("PGR1").AcumuladoMensual + CONCEPTOS("PGR1").Total + ANUALES("PSGR").AcumuladoMensual + CONCEPTOS("PSGR").Total) / _
                                        DiasTrabajados_Nomina * DiasProyecta, 0)
                End If

                ' A captured PGR1 replaces both the PGR1 total and the tax base.
                If CONCEPTOS("PGR1").Cap1 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1

                    ISR_Acumulado = CONCEPTOS("PGR1").Total

                ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2

                    ISR_Acumulado = CONCEPTOS("PGR1").Total

                ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3

                    ISR_Acumulado = CONCEPTOS("PGR1").Total
                End If

                Dim Tabla_Impuesto As CLS_TABLAS_IMPUESTOS
                Dim Tabla_Credito As CLS_TABLAS_IMPUESTOS
                Dim Tabla_Subsidio As CLS_TABLAS_IMPUESTOS
                Tabla_Impuesto = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(ISR_Acumulado)
                Tabla_Credito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(ISR_Acumulado)
                Tabla_Subsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(ISR_Acumulado)

                limiteInf = Tabla_Impuesto.LimiteInferior
                CuotaFija = Tabla_Impuesto.CuotaFija
                ' Excedente is stored as a percentage. For example, base 12160, limit 10000, fixed
                ' quota 800 and 20% give (2160 * 0.2) + 800 = 1232.
                EXcedente = Tabla_Impuesto.Excedente / 100
                ISR_Base = ((ISR_Acumulado - limiteInf) * EXcedente) + CuotaFija

                ' At month end, ISR already withheld this year is subtracted. Otherwise the
                ' projected tax is scaled back to payroll days, for example 1232 / 30.4 * 15 =
                ' 607.9.
                If PERIODO.IsMesFin Then 'Is MesFin
                    ISR = ISR_Base - ANUALES("IMP1").AcumuladoMensual

                Else
                    ISR = (ISR_Base / DiasProyecta) * DiasTrabajados_Nomina

                End If

                CONCEPTOS("IMP1").Total = ISR
                If CONCEPTOS("IMP1").Capturado Then
                    CONCEPTOS("IMP1").Total = CONCEPTOS("IMP1").Cap1
                End If

                CONCEPTOS("SUBS").Total = 0

                ' The credit is the table 115 CuotaFija. At month end it is reduced by the year's
                ' CRED accumulation and prorated by the period's Dias; otherwise it is prorated
                ' from DiasProyecta.
                Sub_Empleo = Tabla_Subsidio.CuotaFija
                If PERIODO.IsMesFin Then 'Is MesFin
                    Sub_Empleo = Sub_Empleo - ANUALES("CRED").AcumuladoMensual
                    Sub_Empleo = (Sub_Empleo / PERIODO.Dias) * DiasTrabajados_Nomina

                Else
                    Sub_Empleo = (Sub_Empleo / DiasProyecta) * DiasTrabajados_Nomina

                End If

                CONCEPTOS("CRED").Total = Sub_Empleo
                If CONCEPTOS("CRED").Capturado Then
                    CONCEPTOS("CRED").Total = CONCEPTOS("CRED").Cap1
                End If

            Else
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("SUBS").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative net to 51A, where it stays negative. A net
            ' of exactly zero leaves both 51 and 51A unchanged.
            ISR_Neto = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total
            If ISR_Neto > 0 Then
                CONCEPTOS("51").Total = ISR_Neto
                CONCEPTOS("51A").Total = 0

            ElseIf ISR_Neto < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = ISR_Neto

            End If

            ' Month-end adjustment when PERC is positive. Days combine period and annual counts,
            ' subtracting absences and the absolute value of DINCAP.
            If PERIODO.IsMesFin = True And CONCEPTOS("PERC").Total > 0 Then
                Dim diasM As Integer = System.DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                Dim DiasTrabajados As Double = 0

                DiasTrabajados = DiasTrabajados + CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total
                DiasTrabajados = DiasTrabajados - (CONCEPTOS("DAUS").Total + IIf(CONCEPTOS("DINCAP").Total < 0, (CONCEPTOS("DINCAP").Total * -1), CONCEPTOS("DINCAP").Total))


                DiasTrabajados = DiasTrabajados + ANUALES("DVIG").AcumuladoMensual + ANUALES("SEPD").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DVAC").AcumuladoMensual
                DiasTrabajados = DiasTrabajados - (ANUALES("DAUS").AcumuladoMensual + IIf(ANUALES("DINCAP").AcumuladoMensual < 0, (ANUALES("DINCAP").AcumuladoMensual * -1), ANUALES("DINCAP").AcumuladoMensual))

                ' For workers with Aplica_Dev_ISR, a negative IMP1 moves its absolute value to
                ' 800. 51A then becomes minus CRED prorated over calendar days, for example CRED
                ' 300, 30-day month, 20 days gives -200.
                If TRABAJADOR.Aplica_Dev_ISR = True Then
                    If CONCEPTOS("IMP1").Total < 0 Then
                        CONCEPTOS("800").Total = (CONCEPTOS("IMP1").Total * -1)
                        CONCEPTOS("51").Total = 0
                        CONCEPTOS("51A").Total = (((CONCEPTOS("CRED").Total / diasM) * DiasTrabajados) * -1)
                        '31 Mar 2022 ISR caso especial NEGATIVO
                        If CONCEPTOS("PERC").Total <= 0 Then
                            CONCEPTOS("IMP1").Total = 0
                            CONCEPTOS("CRED").Total = 0
                            CONCEPTOS("800").Total = 0
                        End If
                    End If
                Else
                    ' For other workers, a negative IMP1 zeroes IMP1, CRED, 51 and 51A.
                    If CONCEPTOS("IMP1").Total < 0 Then
                        CONCEPTOS("IMP1").Total = 0
                        CONCEPTOS("CRED").Total = 0
                        CONCEPTOS("51").Total = 0
                        CONCEPTOS("51A").Total = 0
                    End If
                End If

            End If

            ' Captured values win over calculated ones. 51A is checked last, so if both 51 and 51A
            ' are captured, 51A is kept and 51 becomes 0.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                CONCEPTOS("51A").Total = 0
            End If

            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region


End Class
