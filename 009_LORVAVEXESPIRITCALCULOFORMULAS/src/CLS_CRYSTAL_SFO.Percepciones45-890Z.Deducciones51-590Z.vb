' Computes payroll concept amounts for one worker and one period: meal-voucher concepts,
' disability subsidy, manual adjustments and the withheld tax. Every function reads captured
' values (Capturado, Cap1 to Cap3) and day counts from the current-period collection, reads
' month-to-date figures from the accumulated collection, and writes Total, Exento and Gravado back
' into the same collection. Because the voucher and adjustment functions add into "PSGR" and
' "PGR1", and d_51_ISPT_ and d_51_ISPT_Proyecta read those totals as the taxable base, the
' additions count only if those functions run before the tax ones. Each function catches its own
' errors and shows them in a message box, so the run goes on and any writes made before the error
' stay in place.
#Region "   Imports"
Imports LORVAVEX.ESPIRIT.CALCULO.CGlobalTrabajadores
Imports LORVAVEX.ESPIRIT.CALCULO.CGlobalConceptos
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports LORVAVEX.ESPIRIT.CALCULO
Imports ecn = LORVAVEX.ESPIRIT.CALCULO.CGlobalTrabajadores.CLS_TRABAJADORc
#End Region
Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Works out the "45" amount and how much of it is exempt. A captured Cap1 is used as is,
    ''' without the settlement cap. Otherwise a formula chosen by CategoriaFactor, ClaveCompania and
    ''' TipoFactor gives the amount, which is then capped. The exempt part is always the smaller of
    ''' the amount and the monthly ceiling that is still left. The collection is written only when
    ''' the result is positive, so a zero result leaves "45", "49", "EX49" and "PSGR" as they were.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mEntidad As CLS_TRABAJADORc
        Try
            Dim mPer As CLS_PERIODO = mPERIODO
            mEntidad = mTRABAJADOR
            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mManual As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' Days to pay in this period are DVIG + DVAC + SEPD + DPEND minus DAUS and DIASO. For
            ' example, 15 + 0 + 0 + 0 − 2 − 0 gives 13.
            Dim DiasAPagar As Double = mDatos.Item("DVIG").Total + mDatos.Item("DVAC").Total + mDatos.Item("SEPD").Total + mDatos.Item("DPEND").Total
            DiasAPagar -= mDatos.Item("DAUS").Total + mDatos.Item("DIASO").Total

            ' A worker hired inside the period gets the calendar days from hiring to period end,
            ' counting both ends: hired on the 10th with the period ending on the 15th gives 6.
            ' This replaces the concept-based count, so absences are dropped.
            If mEntidad.FechaIngreso >= mPer.FechaInicial And mEntidad.FechaIngreso <= mPer.FechaFinal Then DiasAPagar = DateDiff(DateInterval.Day, mEntidad.FechaIngreso, mPer.FechaFinal) + 1

            ' The same day formula applied to month-to-date totals. It feeds DiasTotales, which
            ' only the month-end formulas for companies 006, 002 and 003 use.
            Dim DiasAcumulados As Double = mManual.Item("DVIG").AcumuladoMensual + mManual.Item("DVAC").AcumuladoMensual + mManual.Item("SEPD").AcumuladoMensual + mManual.Item("DPEND").AcumuladoMensual
            DiasAcumulados -= mManual.Item("DAUS").AcumuladoMensual + mManual.Item("DIASO").AcumuladoMensual

            Dim DiasTotales As Double = DiasAPagar + DiasAcumulados

            ' Days in the calendar month of the period start, not the length of the period. The
            ' fixed monthly amounts below are prorated with it.
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))

            ' The daily base is UMA_Diario only when AplicaUma is exactly "SI". It is used only
            ' for the settlement cap below.
            Dim SM As Double = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'Y el  exento prima de antiguedad. 
            Dim ExentoPrimaAntiguedad As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'Exento liquidación
            Dim ExentoLiquidacion As Double = SM * (15 + mDatos.Item("DPEND").Total)

            ' Exento complemento de vales
            Dim ExcentoComplementoVales As Double = ExentoPrimaAntiguedad * 30


            ' The monthly exempt ceiling is 30 times the chosen daily base, less what "EX49" has
            ' already exempted this month. A base of 100 gives 3000, and with 1200 already exempt,
            ' 1800 remains.
            ExcentoComplementoVales = ExcentoComplementoVales - mManual.Item("EX49").AcumuladoMensual

            ' The ceiling is clamped at zero so the exempt part can never turn negative once the
            ' month's allowance is used up.
            ExcentoComplementoVales = IIf(ExcentoComplementoVales <= 0, 0, ExcentoComplementoVales)


            Dim ValeDeDespensa As Double
            Dim porVales As Double
            Dim ExentoVales As Double
            ValeDeDespensa = 0
            ' A captured value takes priority over every formula. A zero Cap1 gives a zero
            ' voucher, so nothing is written.
            If mDatos.Item("45").Capturado Then
                If Not mDatos.Item("45").Cap1 = 0 Then
                    ValeDeDespensa = mDatos.Item("45").Cap1
                Else
                    ValeDeDespensa = 0
                End If

                ' The exempt part is the smaller of the voucher and the remaining ceiling: a 2000
                ' voucher against 1800 left gives 1800 exempt.
                If ValeDeDespensa > ExcentoComplementoVales Then
                    ExentoVales = ExcentoComplementoVales
                Else
                    ExentoVales = ValeDeDespensa
                End If
            Else

                ' For category "S", the company checks below are separate Ifs, not an ElseIf
                ' chain, so a worker matches at most one. A company or TipoFactor with no matching
                ' rule keeps the zero set before the capture check.
                If mEntidad.CategoriaFactor.Trim = "S" Then

                    ' Companies outside the five listed get the ValesDespensaSp rate times the
                    ' daily salary times the days to pay.
                    If mEntidad.ClaveCompania.Trim <> "009" And mEntidad.ClaveCompania.Trim <> "012" And mEntidad.ClaveCompania.Trim <> "002" And mEntidad.ClaveCompania.Trim <> "003" And mEntidad.ClaveCompania.Trim <> "006" Then

                        porVales = gPARAMS02.ValesDespensaSp

                        ValeDeDespensa = mEntidad.SueldoDiario * DiasAPagar * porVales


                    End If
                    ' A fixed monthly amount spread over the calendar month: 135 / 30 × 15 days
                    ' gives 67.5.
                    If mEntidad.ClaveCompania.Trim = "009" And mEntidad.TipoFactor.Trim = "SPB" Then

                        ValeDeDespensa = (135 / DiasMes) * DiasAPagar
                    End If
                    ' Same proration as above, with the monthly figure written here, for
                    ' TipoFactor "SNB".
                    If mEntidad.ClaveCompania.Trim = "009" And mEntidad.TipoFactor.Trim = "SNB" Then

                        ValeDeDespensa = (350 / DiasMes) * DiasAPagar
                    End If


                    If mEntidad.ClaveCompania.Trim = "012" Then
                        ' The ValesDespensaSc amount is spread over the period's own day count
                        ' (mPer.Dias), not the calendar month. DIASO is added back here because it
                        ' was subtracted from DiasAPagar.
                        ValeDeDespensa = (gPARAMS02.ValesDespensaSc / mPer.Dias) * (DiasAPagar + mDatos.Item("DIASO").Total)

                    End If


                    ' Only at month end: the monthly 250, less what "45" has already paid this
                    ' month, is prorated over the month's days and multiplied by the month-to-date
                    ' days plus current and accumulated DIASO. Earlier periods of the month get
                    ' nothing, so the whole amount lands in the last period.
                    If mEntidad.ClaveCompania.Trim = "006" And mPer.IsMesFin Then

                        ValeDeDespensa = ((250 - mManual.Item("45").AcumuladoMensual) / DiasMes) * (DiasTotales + mDatos.Item("DIASO").Total + mManual.Item("DIASO").AcumuladoMensual)

                    End If

                    ' A flat 440 at month end for "SPA" needs at least 21 month-to-date days. The
                    ' "SNA" rule below needs more than 21, so exactly 21 days pays nothing for
                    ' "SNA".
                    If mEntidad.ClaveCompania.Trim = "002" And mPer.IsMesFin And mEntidad.TipoFactor.Trim = "SPA" And DiasTotales >= 21 Then
                        ValeDeDespensa = 440
                    End If
                    If mEntidad.ClaveCompania.Trim = "002" And mPer.IsMesFin And mEntidad.TipoFactor.Trim = "SNA" And DiasTotales > 21 Then
                        ValeDeDespensa = 470
                    End If
                    ' At month end, 530 is prorated by month-to-date days: 530 / 30 × 15 gives
                    ' 265.
                    If mEntidad.ClaveCompania.Trim = "003" And mPer.IsMesFin Then
                        ValeDeDespensa = (530 / DiasMes) * DiasTotales
                    End If

                Else
                    'Eventuales e Indeterminados
                    If mEntidad.ClaveCompania.Trim <> "009" Then

                        ' For non-"S" categories, companies other than 009 get the ValesDespensaCp
                        ' rate on salary times days to pay, with DIASO added back.
                        porVales = gPARAMS02.ValesDespensaCp

                        ValeDeDespensa = mEntidad.SueldoDiario * (DiasAPagar + mDatos.Item("DIASO").Total) * porVales
                    ElseIf mEntidad.ClaveCompania.Trim = "009" Then

                        ' Company 009 in this branch uses a fixed 0.08 rate and does not add DIASO
                        ' back.
                        ValeDeDespensa = mEntidad.SueldoDiario * 0.08 * DiasAPagar
                    End If
                End If

                ' Formula results are capped at SM × (15 + DPEND days). With SM at 100 and no
                ' DPEND, the cap is 1500.
                If ValeDeDespensa > ExentoLiquidacion Then
                    ValeDeDespensa = ExentoLiquidacion
                End If
                ' The same smaller-of rule as the captured path, applied after the settlement cap.
                If ValeDeDespensa > ExcentoComplementoVales Then
                    ExentoVales = ExcentoComplementoVales
                Else
                    ExentoVales = ValeDeDespensa
                End If

            End If
            ' Nothing is written unless the voucher is positive, so earlier totals of these
            ' concepts survive a zero result.
            If ValeDeDespensa > 0 Then
                'Calculo de los vales de despensa
                mDatos.Item("45").Total = ValeDeDespensa
                mDatos.Item("45").Exento = ExentoVales

                ' "49" and "EX49" both receive the exempt amount. The month-to-date value of
                ' "EX49" is what reduces the ceiling in later periods.
                mDatos.Item("49").Total = ExentoVales
                mDatos.Item("EX49").Total = ExentoVales
                ' Only the taxable part, total minus exempt, is added to "PSGR", which the tax
                ' calculation later reads. It uses +=, so calling this twice in one run adds it
                ' twice.
                mDatos.Item("PSGR").Total += mDatos.Item("45").Total - mDatos.Item("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mEntidad.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets "45A" only when it is captured: Cap1 is treated as a monthly amount and prorated by the
    ''' days worked. Total is reset to zero first, so an uncaptured concept ends at zero, and the
    ''' whole amount is always taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Complemento vales
        Try

            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mEntidad As CLS_TRABAJADORc = mTRABAJADOR
            Dim mManual As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mPer As CLS_PERIODO = mPERIODO

            mDatos.Item("45A").Total = 0

            mEntidad.LoadKardexBasico()
            Dim importeVales As Double
            Dim importeVales_Inc As Double

            Dim DiasMes As Double = System.DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            'Complemento vales
            importeVales = mDatos.Item("DVIG").Total + mDatos.Item("DVAC").Total + mDatos.Item("SEPD").Total + mDatos.Item("DPEND").Total
            ' Unlike p_45_ValesDespensa, DIASO is added here, not subtracted. For example, DVIG 15
            ' − DAUS 1 + DIASO 2 gives 16 days.
            importeVales = importeVales - mDatos.Item("DAUS").Total
            importeVales = importeVales + mDatos.Item("DIASO").Total

            importeVales_Inc = mManual.Item("DVIG").AcumuladoMensual + mManual.Item("DVAC").AcumuladoMensual + mManual.Item("SEPD").AcumuladoMensual + mManual.Item("DPEND").AcumuladoMensual
            importeVales_Inc = importeVales_Inc - mManual.Item("DAUS").AcumuladoMensual
            importeVales_Inc = importeVales_Inc + mManual.Item("DIASO").AcumuladoMensual

            Dim UMA As Double = IIf(mDatos.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            If mDatos.Item("45A").Capturado Then
                ' Category "C" prorates over a fixed 30 days, others over the calendar month. For
                ' 15 days, Cap1 600 gives 600 / 30 × 15 = 300, or about 290.32 in a 31-day month.
                If mEntidad.CategoriaFactor.Trim = "C" Then
                    mDatos.Item("45A").Total = (mDatos.Item("45A").Cap1 / 30 * importeVales)
                Else
                    mDatos.Item("45A").Total = (mDatos.Item("45A").Cap1 / DiasMes * importeVales)
                End If
            End If
            ' Exento is forced to zero, so Gravado always equals Total.
            mDatos.Item("45A").Exento = 0
            mDatos.Item("45A").Gravado = mDatos.Item("45A").Total - mDatos.Item("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Fills "46" only when the Subsidio_Incap parameter is nonzero. The first nonzero capture
    ''' chooses the mode: Cap1 counts days at 40% of the daily salary, Cap2 counts days at the full
    ''' salary, and Cap3 is a flat amount. A salary of 500 with Cap1 of 4 gives 800. If all three
    ''' captures are zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'SUBSIDIO POR INCAPACIDAD 
        Try
            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mEntidad As CLS_TRABAJADORc = mTRABAJADOR
            If gPARAMS02.Subsidio_Incap <> 0 Then

                If mDatos.Item("46").Cap1 <> 0 Then
                    mDatos.Item("46").Total = (mEntidad.SueldoDiario * 0.4) * mDatos.Item("46").Cap1
                ElseIf mDatos.Item("46").Cap2 <> 0 Then 'Sueldo normal
                    mDatos.Item("46").Total = (mEntidad.SueldoDiario) * mDatos.Item("46").Cap2
                ElseIf mDatos.Item("46").Cap3 <> 0 Then 'Monto en Pesos
                    mDatos.Item("46").Total = mDatos.Item("46").Cap3
                End If

                ' Parameter value 1 makes the whole subsidy taxable and value 2 makes it fully
                ' exempt. Any other nonzero value leaves Exento and Gravado untouched.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    mDatos.Item("46").Exento = 0
                    mDatos.Item("46").Gravado = mDatos.Item("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    mDatos.Item("46").Exento = mDatos.Item("46").Total
                    mDatos.Item("46").Gravado = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "50" takes the first nonzero capture from Cap1, Cap2 or Cap3, is fully taxable, and is added
    ''' to "PGR1".
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'AJUSTE A SUELDOS NETOS+ 
        Try
            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If mDatos.Item("50").Cap1 <> 0 Then
                mDatos.Item("50").Total = mDatos.Item("50").Cap1
            ElseIf mDatos.Item("50").Cap2 <> 0 Then
                mDatos.Item("50").Total = mDatos.Item("50").Cap2

            ElseIf mDatos.Item("50").Cap3 <> 0 Then
                mDatos.Item("50").Total = mDatos.Item("50").Cap3
            End If
            ' Whatever Total holds, captured or left over, is added to "PGR1" with +=, so a
            ' repeated call counts it again.
            mDatos.Item("PGR1").Total += mDatos.Item("50").Total
            mDatos.Item("50").Exento = 0
            mDatos.Item("50").Gravado = mDatos.Item("50").Total - mDatos.Item("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_50_AJUSTE_SUELDOS_NETOS_ for "56B": first nonzero capture, fully taxable,
    ''' added to "PGR1".
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mDatos.Item("56B").Cap1 <> 0 Then

                mDatos.Item("56B").Total = mDatos.Item("56B").Cap1
            ElseIf mDatos.Item("56B").Cap2 <> 0 Then

                mDatos.Item("56B").Total = mDatos.Item("56B").Cap2
            ElseIf mDatos.Item("56B").Cap3 <> 0 Then

                mDatos.Item("56B").Total = mDatos.Item("56B").Cap3
            End If
            ' This addition to "PGR1" feeds the taxable base read by the tax functions.
            mDatos.Item("PGR1").Total += mDatos.Item("56B").Total
            mDatos.Item("56B").Exento = 0
            mDatos.Item("56B").Gravado = mDatos.Item("56B").Total - mDatos.Item("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' "890Z" copies Cap1 when captured. It sets no exempt or taxable split and adds nothing to
    ''' "PGR1" or "PSGR".
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mDatos.Item("890Z").Capturado Then
                mDatos.Item("890Z").Total = mDatos.Item("890Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' "590Z" copies Cap1 when captured and is otherwise left unchanged.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mDatos.Item("590Z").Capturado Then
                mDatos.Item("590Z").Total = mDatos.Item("590Z").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes "51B", the extra tax on items "08A", "31" and "31A" whose Reglamento is 86. Each
    ''' item is converted to a monthly share, amount / 365 × 30.4, and added to a monthly base of
    ''' daily salary × 30. The tax difference this causes, divided by the share, gives a marginal
    ''' rate that is applied to the whole item. For example, 3650 gives a share of 304; if the tax
    ''' rises by 30.4, the rate is 0.1 and the item's tax is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'ISR Reglamento 86 con PTU
        Dim mDatos As CLS_COLLECTION_CONCEPTOS
        Dim BaseGravableSinPTU As Double
        Dim SueldoDiarioPTU As Double
        Dim SueldoDiario_PTU_MP As Double
        Dim SueldoDiarioMasPTU As Double
        Dim ImpuestoBruto_PTU_MP As Double
        Dim BaseGravable_PTU_MP As Double
        Dim ImpuestoBruto_PTU_Periodo As Double
        Dim CreditoMesBase_PTU_Total As Double
        Dim mISPT_SinPTU As New CLS_IMPUESTOS
        Dim mISPT_ConPTU As New CLS_IMPUESTOS
        Dim mISPT_Diferencia As New CLS_IMPUESTOS
        Try
            mDatos = mCONCEPTOS


            Dim dayMonth As Integer
            dayMonth = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ''''''''''''''''''''''''''''''''''''''''''
            ''''''''ISR Sin PTU
            ''''''''''''''''''''''''''''''''''''''''''
            BaseGravableSinPTU = mTRABAJADOR.SueldoDiario * 30

            ''''''''''''''''''''''''''''''''''''''''''''''
            'ISPT REGLAMENTO 86 Y CON PTU'''''
            ''''''''''''''''''''''''''''''''''''''''''''''
            ImpuestoBruto_PTU_Periodo = 0
            CreditoMesBase_PTU_Total = 0

            'REGLAMENTO 86

            mISPT_SinPTU.CalculoReglamento113SinSubsEmp_(BaseGravableSinPTU)
            ' A captured "51B" bypasses the whole calculation.
            If mDatos.Item("51B").Capturado Then
                mDatos.Item("51B").Total = mDatos.Item("51B").Cap1
            Else
                ' The "08A" result is kept in CreditoMesBase_PTU_Total, separate from the "31" and
                ' "31A" sum, and both are added together at the end.
                If mDatos.Item("08A").Reglamento = 86 Then
                    SueldoDiarioPTU = mDatos.Item("08A").Total
                    SueldoDiario_PTU_MP = (SueldoDiarioPTU / 365) * 30.4
                    SueldoDiarioMasPTU = BaseGravableSinPTU + SueldoDiario_PTU_MP
                    mISPT_ConPTU.CalculoReglamento113SinSubsEmp_(SueldoDiarioMasPTU)

                    ' The tax without these items was computed once before the branch, so each
                    ' item is measured against the same base salary on its own, not on top of the
                    ' other items.
                    ImpuestoBruto_PTU_MP = mISPT_ConPTU.ISPT - mISPT_SinPTU.ISPT
                    ' Guards the rate division; a zero item contributes nothing.
                    If SueldoDiario_PTU_MP <> 0 Then
                        BaseGravable_PTU_MP = ImpuestoBruto_PTU_MP / SueldoDiario_PTU_MP
                        CreditoMesBase_PTU_Total = SueldoDiarioPTU * BaseGravable_PTU_MP


                    Else
                        CreditoMesBase_PTU_Total = 0

                    End If

                Else
                    CreditoMesBase_PTU_Total = 0
                End If


                If mDatos.Item("31").Reglamento = 86 Then
                    ' For "31", only the part above its exempt companion "EX31" is counted.
                    SueldoDiarioPTU = (mDatos.Item("31").Total - mDatos.Item("EX31").Total)
                    SueldoDiario_PTU_MP = (SueldoDiarioPTU / 365) * 30.4
                    SueldoDiarioMasPTU = BaseGravableSinPTU + SueldoDiario_PTU_MP

                    ' mISPT_ConPTU is reused for each item, and its ISPT is read right after each
                    ' call, before the next item overwrites it.
                    mISPT_ConPTU.CalculoReglamento113SinSubsEmp_(SueldoDiarioMasPTU)

                    ImpuestoBruto_PTU_MP = mISPT_ConPTU.ISPT - mISPT_SinPTU.ISPT
                    If SueldoDiario_PTU_MP <> 0 Then
                        BaseGravable_PTU_MP = ImpuestoBruto_PTU_MP / SueldoDiario_PTU_MP
                        ImpuestoBruto_PTU_Periodo += SueldoDiarioPTU * BaseGravable_PTU_MP
                    Else
                        ImpuestoBruto_PTU_Periodo += 0

                    End If
                Else
                    ImpuestoBruto_PTU_Periodo += 0
                End If

                If mDatos.Item("31A").Reglamento = 86 Then
                    ' "31A" is taken in full, with no exempt part subtracted.
                    SueldoDiarioPTU = (mDatos.Item("31A").Total)
                    SueldoDiario_PTU_MP = (SueldoDiarioPTU / 365) * 30.4
                    SueldoDiarioMasPTU = BaseGravableSinPTU + SueldoDiario_PTU_MP

                    mISPT_ConPTU.CalculoReglamento113SinSubsEmp_(SueldoDiarioMasPTU)

                    ImpuestoBruto_PTU_MP = mISPT_ConPTU.ISPT - mISPT_SinPTU.ISPT
                    If SueldoDiario_PTU_MP <> 0 Then
                        BaseGravable_PTU_MP = ImpuestoBruto_PTU_MP / SueldoDiario_PTU_MP
                        ImpuestoBruto_PTU_Periodo += SueldoDiarioPTU * BaseGravable_PTU_MP
                    Else
                        ImpuestoBruto_PTU_Periodo += 0
                    End If
                Else
                    ImpuestoBruto_PTU_Periodo += 0
                End If

                mDatos.Item("51B").Total = ImpuestoBruto_PTU_Periodo + CreditoMesBase_PTU_Total

                ' The result is floored at zero, so a negative tax difference never becomes a
                ' credit here.
                If mDatos.Item("51B").Total < 0 Then
                    mDatos.Item("51B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Hands the whole tax calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla. Being
    ''' Overridable, a derived formula class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Calculo de ISPT segun a Tabla que se asigne como parametro
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly bracket tax. The period's taxable income (PGR1 + PSGR plus month-to-date) is
    ''' projected to a month, or taken as the actual month at month end. Tax and credit are taken
    ''' from the tables, then prorated back to the period, or reduced by what earlier periods of the
    ''' month already recorded. The net goes to "51" when positive or "51A" when negative, followed
    ''' by month-end refund handling and captured overrides, which are applied last.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'ISPT 2014 
        Dim mEntidad As CLS_TRABAJADORc
        Try
            mEntidad = mTRABAJADOR
            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mManual As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mLimInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mImpuestoMensual As Double
            Dim mCredito As Double
            Dim tmpAjusteISR As Double
            Dim mDiasN As Double
            Dim mDias As Double
            ' DiasProyecta is the number of days one month is treated as having when projecting
            ' and prorating outside month end.
            Dim DiasMesInt As Double = gPARAMS02.DiasProyecta




            ' Here the period days include DIASC. This count divides the projection and prorates
            ' tax and credit.
            mDias = mDatos.Item("DVIG").Total + mDatos.Item("SEPD").Total + mDatos.Item("DPEND").Total + mDatos.Item("DVAC").Total + mDatos.Item("DIASC").Total
            mDias -= mDatos.Item("DAUS").Total

            Dim mDIAS_ACUM_MENSUAL As Double

            mDIAS_ACUM_MENSUAL = mManual.Item("DVIG").AcumuladoMensual + mManual.Item("SEPD").AcumuladoMensual + mManual.Item("DPEND").AcumuladoMensual + mManual.Item("DVAC").AcumuladoMensual + mManual.Item("DIASC").AcumuladoMensual
            mDIAS_ACUM_MENSUAL -= mManual.Item("DAUS").AcumuladoMensual

            ' With no positive taxable income this period, IMP1, SUBS and CRED are zeroed instead
            ' of calculated.
            If (mDatos.Item("PGR1").Total + mDatos.Item("PSGR").Total > 0) Then

                ' At month end the base is the actual month total: the accumulated PGR1 and PSGR
                ' plus the current ones.
                If mPer.IsMesFin Then 'Sacar la PGR1 del mes acumulando.
                    mDiasN = IIf(mDias > 0, mManual.Item("PGR1").AcumuladoMensual + mDatos.Item("PGR1").Total + mManual.Item("PSGR").AcumuladoMensual + mDatos.Item("PSGR").Total, 0)
                Else
                    ' Outside month end the base is projected: (accumulated + current) / period
                    ' days × DiasProyecta. With nothing accumulated, 7500 over 15 days at 30.4
                    ' gives 15200. With zero or negative days, the base is 0.
                    mDiasN = IIf(mDias > 0, (mManual.Item("PGR1").AcumuladoMensual + mDatos.Item("PGR1").Total + mManual.Item("PSGR").AcumuladoMensual + mDatos.Item("PSGR").Total) / mDias * DiasMesInt, 0)
                End If

                ' A captured PGR1 replaces both the total and the whole base, including the PSGR
                ' part.
                If mDatos.Item("PGR1").Cap1 <> 0 Then
                    mDatos.Item("PGR1").Total = mDatos.Item("PGR1").Cap1
                    mDiasN = mDatos.Item("PGR1").Total
                ElseIf mDatos.Item("PGR1").Cap2 <> 0 Then
                    mDatos.Item("PGR1").Total = mDatos.Item("PGR1").Cap2
                    mDiasN = mDatos.Item("PGR1").Total
                ElseIf mDatos.Item("PGR1").Cap3 <> 0 Then
                    mDatos.Item("PGR1").Total = mDatos.Item("PGR1").Cap3
                    mDiasN = mDatos.Item("PGR1").Total
                End If

                Dim resTabla113 As CLS_TABLAS_IMPUESTOS

                resTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mDiasN)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mDiasN)
                Dim resTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mDiasN)

                ' Tax = (base − lower limit) × rate percent + fixed fee. With a base of 15200, a
                ' limit of 10000, 20% and a fee of 1000, this is 5200 × 0.2 + 1000 = 2040.
                mLimInferior = resTabla113.LimiteInferior
                mCuotaFija = resTabla113.CuotaFija
                mExcedente = resTabla113.Excedente / 100
                'Impuesto Mensual
                mImpuestoMensual = ((mDiasN - mLimInferior) * mExcedente) + mCuotaFija

                ' At month end, tax already recorded this month is subtracted. Otherwise the
                ' monthly tax is prorated: 2040 / 30.4 × 15 gives about 1006.58.
                If mPer.IsMesFin Then
                    mImpuestoMensual = mImpuestoMensual - mManual.Item("IMP1").AcumuladoMensual
                Else
                    mImpuestoMensual = (mImpuestoMensual / DiasMesInt) * mDias
                End If

                mDatos.Item("IMP1").Total = mImpuestoMensual
                ' A captured IMP1 overrides the calculated tax before netting.
                If mDatos.Item("IMP1").Capturado Then mDatos.Item("IMP1").Total = mDatos.Item("IMP1").Cap1
                mDatos.Item("SUBS").Total = 0

                'Credito Mensual
                mCredito = resTabla115.CuotaFija
                ' At month end, the credit still owed is also prorated by period days, mDias /
                ' mPer.Dias. The tax above is not prorated in that case.
                If mPer.IsMesFin Then
                    mCredito = mCredito - mManual.Item("CRED").AcumuladoMensual
                    mCredito = mCredito / mPer.Dias * mDias
                Else
                    mCredito = (mCredito / DiasMesInt) * mDias
                End If

                mDatos.Item("CRED").Total = mCredito
                ' A captured CRED overrides the calculated credit.
                If mDatos.Item("CRED").Capturado Then mDatos.Item("CRED").Total = mDatos.Item("CRED").Cap1
            Else
                mDatos.Item("IMP1").Total = 0
                mDatos.Item("SUBS").Total = 0
                mDatos.Item("CRED").Total = 0
            End If
            ' The net sign decides which concept is used: positive goes to "51", negative goes
            ' into "51A" as a negative number. An exact zero leaves both as they were.
            tmpAjusteISR = mDatos.Item("IMP1").Total - mDatos.Item("CRED").Total

            If tmpAjusteISR > 0 Then
                mDatos.Item("51").Total = tmpAjusteISR
                mDatos.Item("51A").Total = 0
            ElseIf tmpAjusteISR < 0 Then

                mDatos.Item("51").Total = 0
                mDatos.Item("51A").Total = tmpAjusteISR
            End If
            ' Month-end correction, applied only when "PERC" is positive.
            If (mPer.IsMesFin) And (mDatos.Item("PERC").Total) > 0 Then
                'El ultimo periodo del mes.
                Dim dayMonth As Integer
                dayMonth = System.DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
                Dim dias_acumula As Double = 0

                dias_acumula += mDatos.Item("DVIG").Total + mDatos.Item("SEPD").Total + mDatos.Item("DPEND").Total + mDatos.Item("DVAC").Total
                ' Incapacity days are subtracted by absolute value, whatever sign DINCAP is stored
                ' with; the same is done for the month-to-date figure.
                dias_acumula -= mDatos.Item("DAUS").Total + IIf(mDatos.Item("DINCAP").Total < 0, mDatos.Item("DINCAP").Total * -1, mDatos.Item("DINCAP").Total)

                dias_acumula += mManual.Item("DVIG").AcumuladoMensual + mManual.Item("SEPD").AcumuladoMensual + mManual.Item("DPEND").AcumuladoMensual + mManual.Item("DVAC").AcumuladoMensual
                dias_acumula -= mManual.Item("DAUS").AcumuladoMensual + IIf(mManual.Item("DINCAP").AcumuladoMensual < 0, mManual.Item("DINCAP").AcumuladoMensual * -1, mManual.Item("DINCAP").AcumuladoMensual)


                ' When refunds apply and the month's tax came out negative, its magnitude goes to
                ' "800". "51A" becomes the credit prorated by net days over the calendar month, as
                ' a negative number.
                If mEntidad.Aplica_Dev_ISR = True And mDatos.Item("IMP1").Total < 0 Then

                    mDatos.Item("800").Total = (mDatos.Item("IMP1").Total * (-1))
                    mDatos.Item("51").Total = 0
                    mDatos.Item("51A").Total = ((mDatos.Item("CRED").Total) / dayMonth * dias_acumula * (-1))
                    If mDatos.Item("PERC").Total <= 0 Then
                        mDatos.Item("IMP1").Total = 0
                        mDatos.Item("CRED").Total = 0
                        mDatos.Item("800").Total = 0
                    End If
                ElseIf mEntidad.Aplica_Dev_ISR = False And mDatos.Item("IMP1").Total < 0 Then
                    mDatos.Item("IMP1").Total = 0
                    mDatos.Item("CRED").Total = 0
                    mDatos.Item("51").Total = 0
                    mDatos.Item("51A").Total = 0

                End If
            End If

            ' Captures are checked with "51A" last, so if both are captured, "51A" wins and "51"
            ' is zeroed.
            If mDatos.Item("51").Capturado Then
                mDatos.Item("51").Total = mDatos.Item("51").Cap1
                mDatos.Item("51A").Total = 0
            End If
            If mDatos.Item("51A").Capturado Then
                mDatos.Item("51").Total = 0
                mDatos.Item("51A").Total = mDatos.Item("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mEntidad.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alternative monthly tax that projects over the periods left in the month. The base is the
    ''' current PGR1 × remaining periods + accumulated PGR1. For example, 5000 × 2 + 10000 gives
    ''' 20000. The tax and credit still owed for the month are then split evenly over the remaining
    ''' periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'ISPT 2014 
        Dim mEntidad As CLS_TRABAJADORc
        Try
            mEntidad = mTRABAJADOR
            Dim mDatos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mManual As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim mLimInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mImpuestoMensual As Double
            Dim mCredito As Double
            Dim tmpAjusteISR As Double
            Dim mDiasN As Double
            Dim resTabla113 As CLS_TABLAS_IMPUESTOS
            Dim resTabla115 As CLS_TABLAS_IMPUESTOS
            ' With 4 periods in the month and the current one being the third, 4 − 3 + 1 = 2
            ' remain. The value is floored at 1 so the later division never uses zero or a
            ' negative number.
            Dim mDiasRestantes As Integer = mPer.SecuenciasMes - mPer.SecuenciaActual + 1
            If mDiasRestantes <= 0 Then
                mDiasRestantes = 1
            End If


            ' A captured PGR1 is used directly as the monthly base, without projection.
            If mDatos.Item("PGR1").Capturado Then
                mDatos.Item("PGR1").Total = mDatos.Item("PGR1").Cap1
                mDiasN = mDatos.Item("PGR1").Total
            Else
                mDiasN = (mDatos.Item("PGR1").Total * mDiasRestantes) + mManual.Item("PGR1").AcumuladoMensual

            End If


            ' Only PGR1 decides whether tax is computed here; PSGR is not part of this base.
            If mDatos.Item("PGR1").Total > 0 Then

                resTabla113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mDiasN)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mDiasN)
                resTabla115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mDiasN)


                If mDatos.Item("IMP1").Capturado Then
                    mDatos.Item("IMP1").Total = mDatos.Item("IMP1").Cap1
                Else

                    mLimInferior = resTabla113.LimiteInferior
                    mCuotaFija = resTabla113.CuotaFija
                    mExcedente = resTabla113.Excedente / 100
                    mImpuestoMensual = ((mDiasN - mLimInferior) * mExcedente) + mCuotaFija


                    ' Monthly tax less what earlier periods of the month already recorded as IMP1.
                    mDatos.Item("IMP1").Total = mImpuestoMensual - mManual.Item("IMP1").AcumuladoMensual

                End If

                If mDatos.Item("CRED").Capturado Then
                    mDatos.Item("CRED").Total = mDatos.Item("CRED").Cap1
                Else
                    mCredito = resTabla115.CuotaFija
                    ' Likewise, the credit is the table amount less the month's accumulated CRED.
                    mDatos.Item("CRED").Total = mCredito - mManual.Item("CRED").AcumuladoMensual
                End If
                ' Both IMP1 and CRED, including captured values, are divided by the remaining
                ' periods: 3000 still owed over 2 periods gives 1500 each.
                mDatos.Item("IMP1").Total = mDatos.Item("IMP1").Total / mDiasRestantes
                mDatos.Item("CRED").Total = mDatos.Item("CRED").Total / mDiasRestantes

            Else
                mDatos.Item("IMP1").Total = 0
                mDatos.Item("CRED").Total = 0
                mDatos.Item("SUBS").Total = 0
            End If
            tmpAjusteISR = mDatos.Item("IMP1").Total - mDatos.Item("CRED").Total

            If tmpAjusteISR > 0 Then
                mDatos.Item("51").Total = tmpAjusteISR
                mDatos.Item("51A").Total = 0
            ElseIf tmpAjusteISR < 0 Then

                mDatos.Item("51").Total = 0
                mDatos.Item("51A").Total = tmpAjusteISR
            End If

            ' The first nonzero capture from Cap1 to Cap3 sets "51". "51A" is zeroed even if all
            ' three captures are zero.
            If mDatos.Item("51").Capturado Then
                If mDatos.Item("51").Cap1 <> 0 Then
                    mDatos.Item("51").Total = mDatos.Item("51").Cap1
                ElseIf mDatos.Item("51").Cap2 <> 0 Then
                    mDatos.Item("51").Total = mDatos.Item("51").Cap2
                ElseIf mDatos.Item("51").Cap3 <> 0 Then
                    mDatos.Item("51").Total = mDatos.Item("51").Cap3
                End If
                mDatos.Item("51A").Total = 0
            End If

            ' Checked last, so a captured "51A" overrides "51" and zeroes it.
            If mDatos.Item("51A").Capturado Then
                If mDatos.Item("51A").Cap1 <> 0 Then
                    mDatos.Item("51A").Total = mDatos.Item("51A").Cap1
                ElseIf mDatos.Item("51A").Cap2 <> 0 Then
                    mDatos.Item("51A").Total = mDatos.Item("51A").Cap2
                ElseIf mDatos.Item("51A").Cap3 <> 0 Then
                    mDatos.Item("51A").Total = mDatos.Item("51A").Cap3
                End If
                mDatos.Item("51").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mEntidad.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
