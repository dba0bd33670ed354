' Computes payroll perception and deduction concepts for one worker and one period. Each method
' reads day counts and captured amounts from the period's concept collection, month-to-date
' figures from the annual collection, and rates from the global gPARAMS02 parameters. It then
' writes Total, Exento and Gravado back into entries keyed by concept code. p_45_ValesDespensa
' adds its taxable part to PSGR, and p_50 and p_56B add theirs to PGR1, so these must run before
' d_51_ISPT_, which builds its monthly tax base from PGR1 plus PSGR. d_51x needs 08A, 31, EX31,
' 31A and 16A already totalled. Every method catches its own exceptions and shows them in a
' message box, so values written before a failure stay in place and the run carries on.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.SQL
Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 45 either from a captured Cap1 or from a formula chosen by company,
    ''' CategoriaFactor and TipoFactor. A computed amount is capped at a projected limit. The exempt
    ''' part is capped by what remains of the month's exemption and copied into 49 and EX49. The
    ''' taxable remainder is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lTRABAJADOR As CLS_TRABAJADORc

        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim lSueldo_Min As Double
            Dim lFaltas As Double
            Dim lSueldo_XIII As Double
            Dim lVales As Double

            Dim lUmaDiario As Double
            Dim lImporteUmas As Double
            Dim lValeExento As Double
            Dim lValeProyectado As Double
            Dim lValeObtenido As Double
            Dim lValeDespensaXDias As Double

            Dim lDiasPERIODO As Double

            Dim lImporteValeEGRESOS As Double
            Dim lDiasEGRESOS As Double

            Dim lDiasPeriodo3 As Double
            Dim lDiasPagadosAcum As Double
            Dim lDiasAPagar As Double
            Dim lDiasAusenciasSinPeriodo As Double

            Dim lDiasPagados As Double
            Dim lDiasAusencias As Double
            Dim lDiasAusenciasAcum As Double
            Dim lDiasIngresoEnPeriodo As Integer

            ' Paid days are the vigente, vacation, SEPD and DPEND days less net absences (DAUS
            ' minus DIASO). For example, DVIG 15, DAUS 2 and DIASO 1 give 15 - 1 = 14.
            lDiasPagados = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total

            lDiasAusencias = lCONCEPTOS("DAUS").Total - lCONCEPTOS("DIASO").Total

            lDiasPagados -= lDiasAusencias
            lDiasIngresoEnPeriodo = 0

            ' When the hire date falls inside the period, paid days are recounted from hire date
            ' to period end, inclusive, and the absence adjustment is replaced. A hire on the 10th
            ' of a period ending on the 15th gives 6.
            If ((lTRABAJADOR.FechaIngreso >= lPERIODO.FechaInicial) And (lTRABAJADOR.FechaIngreso <= lPERIODO.FechaFinal)) Then
                lDiasPagados = DateDiff(DateInterval.Day, lTRABAJADOR.FechaIngreso, lPERIODO.FechaFinal) + 1
            End If

            lDiasAusenciasAcum = lANUALES("DVIG").AcumuladoMensual + lANUALES("DVAC").AcumuladoMensual + lANUALES("SEPD").AcumuladoMensual + lANUALES("DPEND").AcumuladoMensual

            lDiasAusenciasAcum -= lANUALES("DAUS").AcumuladoMensual - lANUALES("DIASO").AcumuladoMensual

            Dim lImporteVales, lImporteValesXDias As Double
            ' Calendar days of the month in which the period starts, for example 28 for a non-leap
            ' February. It is used to prorate the fixed monthly amounts of company 009.
            Dim lDiasMesPago As Integer = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))
            ' Two separate switches pick UMA or minimum wage: the text AplicaUma "SI" sets the
            ' rate for the projected cap, and the Exento_UMA flag sets the rate for the exemption
            ' cap.
            lUmaDiario = IIf(lCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            lImporteUmas = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Projected cap is the daily rate times (15 + DPEND days). With a rate of 100 and no
            ' DPEND this is 1500.
            lValeProyectado = lUmaDiario * (15 + lCONCEPTOS("DPEND").Total)
            ' Exemption is 30 daily units less the EX49 already exempted this month, floored at
            ' zero. At a rate of 100 it starts at 3000; with 2000 accumulated it is 1000, and with
            ' 3500 accumulated it is 0.
            lValeExento = lImporteUmas * 30

            lValeExento -= lANUALES("EX49").AcumuladoMensual
            lValeExento = IIf(lValeExento <= 0, 0, lValeExento)
            lImporteVales = 0.0

            ' A captured amount is taken as is and is not held to the projected cap; only the
            ' exempt split applies to it.
            If (lCONCEPTOS("45").Capturado) Then
                If (lCONCEPTOS("45").Cap1 <> 0) Then
                    lImporteVales = lCONCEPTOS("45").Cap1
                Else
                    lImporteVales = 0.0
                End If
                If (lImporteVales > lValeExento) Then
                    lValeObtenido = lValeExento
                Else
                    lValeObtenido = lImporteVales
                End If
            Else
                'Trabajdores Almacénistas y Chóferes 
                Dim lFactor As Double
                ' For category "S", companies outside the listed codes use daily salary times paid
                ' days times ValesDespensaSp. Company 009 prorates a fixed 160 or 375 by month
                ' days according to TipoFactor SPB or SNB, so 375 / 30 * 15 = 187.5. The other
                ' listed codes, and 009 with another TipoFactor, keep lImporteVales at 0.
                If (lTRABAJADOR.CategoriaFactor.Trim = "S") Then
                    If (lTRABAJADOR.ClaveCompania.Trim <> "009" And
                            lTRABAJADOR.ClaveCompania.Trim <> "012" And
                            lTRABAJADOR.ClaveCompania.Trim <> "002" And
                            lTRABAJADOR.ClaveCompania.Trim <> "003" And
                            lTRABAJADOR.ClaveCompania.Trim <> "006") Then

                        lFactor = gPARAMS02.ValesDespensaSp
                        lImporteVales = lTRABAJADOR.SueldoDiario * lDiasPagados * lFactor
                    Else
                        If (lTRABAJADOR.ClaveCompania.Trim = "009" And lTRABAJADOR.TipoFactor.Trim = "SPB") Then
                            lImporteVales = (160 / lDiasMesPago) * lDiasPagados
                        End If
                        If (lTRABAJADOR.ClaveCompania.Trim = "009" And lTRABAJADOR.TipoFactor.Trim = "SNB") Then
                            lImporteVales = (375 / lDiasMesPago) * lDiasPagados
                        End If
                    End If
                Else
                    ' For other categories, company 009 uses 8% of daily salary per paid day (500
                    ' * 0.08 * 15 = 600), while every other company uses the ValesDespensaCp
                    ' factor.
                    If (lTRABAJADOR.ClaveCompania.Trim <> "009") Then
                        lFactor = gPARAMS02.ValesDespensaCp
                        lImporteVales = lTRABAJADOR.SueldoDiario * lDiasPagados * lFactor
                    ElseIf (lTRABAJADOR.ClaveCompania.Trim = "009") Then
                        lImporteVales = lTRABAJADOR.SueldoDiario * 0.08 * lDiasPagados
                    End If
                End If

                ' Computed amounts are clipped to the projected cap: a formula result of 1800
                ' against a cap of 1500 becomes 1500.
                If (lImporteVales > lValeProyectado) Then
                    lImporteVales = lValeProyectado
                End If

                ' The exempt part is the smaller of the amount and the remaining exemption; the
                ' rest is taxable.
                If (lImporteVales > lValeExento) Then
                    lValeObtenido = lValeExento
                Else
                    lValeObtenido = lImporteVales
                End If

            End If

            ' Nothing is written when the amount is zero, so 45, 49, EX49 and PSGR keep the values
            ' they had. PSGR is incremented rather than set, so each call adds the taxable
            ' difference again.
            If (lImporteVales > 0) Then

                lCONCEPTOS("45").Total = lImporteVales
                lCONCEPTOS("45").Exento = lValeObtenido
                lCONCEPTOS("49").Total = lValeObtenido
                lCONCEPTOS("EX49").Total = lValeObtenido
                lCONCEPTOS("PSGR").Total += lCONCEPTOS("45").Total - (lCONCEPTOS("45").Exento)
            End If

        Catch ex As Exception

            ' The message includes the worker's Clave to identify which employee failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets concept 45A, resetting its Total to 0 first. A captured Cap1 is treated as a monthly
    ''' amount prorated by paid days for the listed company and branch combinations. Without a
    ''' capture, only company 006 category "C" gets a salary-based amount capped by UMA or minimum
    ''' wage. Any other case leaves 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lPERIODO As CLS_PERIODO = mPERIODO

            lCONCEPTOS("45A").Total = 0

            lTRABAJADOR.LoadKardexBasico()

            Dim lDiasPagados As Double
            Dim lDiasAusencias As Double
            Dim lDiasAusenciasAcum As Double
            Dim lImporteValesXDias As Double
            Dim lDiasMesPago As Double = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

            ' Paid days net out DAUS and then add back DIASO; this reaches the same figure as
            ' p_45's paid days, without the hire-date recount.
            lDiasPagados = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DVAC").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total

            lDiasAusencias = lCONCEPTOS("DAUS").Total

            lDiasPagados -= lDiasAusencias

            lDiasAusencias += lCONCEPTOS("DIASO").Total
            lDiasPagados += lCONCEPTOS("DIASO").Total

            lDiasAusenciasAcum = lANUALES("DVIG").AcumuladoMensual + lANUALES("DVAC").AcumuladoMensual + lANUALES("SEPD").AcumuladoMensual + lANUALES("DPEND").AcumuladoMensual

            lDiasAusenciasAcum -= lANUALES("DAUS").AcumuladoMensual

            lDiasAusenciasAcum += lANUALES("DIASO").AcumuladoMensual

            ' Cap equals the daily UMA or minimum wage times paid days, for example 100 * 14 =
            ' 1400; only the provisional branch compares against it.
            lImporteValesXDias = IIf(lCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * lDiasPagados

            If mCONCEPTOS("45A").Capturado Then
                ' Category "C" divides Cap1 by a fixed 30 and other categories divide by the
                ' calendar month days. With Cap1 900 and 14 paid days, that gives 420 for "C" and
                ' 450 in a 28-day month otherwise. Company 006 only takes a value for category
                ' "S". The captured amount is never capped.
                If lTRABAJADOR.ClaveCompania.Trim = "001" Or lTRABAJADOR.ClaveCompania.Trim = "004" Then
                    If lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / 30) * lDiasPagados
                    Else
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / lDiasMesPago) * lDiasPagados
                    End If
                End If

                If lTRABAJADOR.ClaveCompania.Trim = "005" And lTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    If lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / 30) * lDiasPagados
                    Else
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / lDiasMesPago) * lDiasPagados
                    End If
                End If

                If lTRABAJADOR.ClaveCompania.Trim = "005" And lTRABAJADOR.ClaveSucursal.Trim = "012" Then
                    If lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / 30) * lDiasPagados
                    Else
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / lDiasMesPago) * lDiasPagados
                    End If
                End If

                If lTRABAJADOR.ClaveCompania.Trim = "002" Or lTRABAJADOR.ClaveCompania.Trim = "003" Then
                    If lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / 30) * lDiasPagados
                    Else
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / lDiasMesPago) * lDiasPagados
                    End If
                End If

                If lTRABAJADOR.ClaveCompania.Trim = "006" Then
                    If lTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        lCONCEPTOS("45A").Total = (lCONCEPTOS("45A").Cap1 / lDiasMesPago) * lDiasPagados
                    End If
                End If

            Else
                'Provisionales
                If lTRABAJADOR.ClaveCompania.Trim = "006" Then

                    ' Provisional amount is 10% of daily salary per paid day, limited to the UMA
                    ' or minimum-wage cap. A salary of 500 over 14 days gives 700, under a 1400
                    ' cap, so 700 stands.
                    If lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        lImporteValesXDias = IIf(lCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * lDiasPagados

                        lCONCEPTOS("45A").Total = lTRABAJADOR.SueldoDiario * 0.1 * lDiasPagados

                        If lCONCEPTOS("45A").Total > lImporteValesXDias Then
                            lCONCEPTOS("45A").Total = lImporteValesXDias
                        End If
                    End If
                End If

            End If
            ' 45A is treated as fully taxable. Unlike 45, 50 and 56B, it is not added to PSGR or
            ' PGR1 here.
            lCONCEPTOS("45A").Exento = 0.0
            lCONCEPTOS("45A").Gravado = lCONCEPTOS("45A").Total - lCONCEPTOS("45A").Exento

        Catch ex As Exception

            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Runs only when the Subsidio_Incap parameter is nonzero. The first nonzero capture wins: Cap1
    ''' days at 40% of daily salary (400 * 0.4 * 3 = 480), Cap2 days at full salary, or Cap3 as a
    ''' direct amount.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Subsidio por incpacidad
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            If gPARAMS02.Subsidio_Incap <> 0 Then

                If lCONCEPTOS("46").Cap1 <> 0 Then
                    lCONCEPTOS("46").Total = lTRABAJADOR.SueldoDiario * 0.4 * lCONCEPTOS("46").Cap1
                ElseIf lCONCEPTOS("46").Cap2 <> 0 Then
                    lCONCEPTOS("46").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS("46").Cap2
                ElseIf lCONCEPTOS("46").Cap3 <> 0 Then
                    lCONCEPTOS("46").Total = lCONCEPTOS("46").Cap3
                End If

                ' Setting 1 makes the subsidy fully taxable and 2 fully exempt. Any other nonzero
                ' value leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    lCONCEPTOS("46").Exento = 0
                    lCONCEPTOS("46").Gravado = lCONCEPTOS("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    lCONCEPTOS("46").Exento = lCONCEPTOS("46").Total
                    lCONCEPTOS("46").Gravado = 0
                End If

            End If

        Catch ex As Exception

            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Total comes from the first nonzero of Cap1, Cap2, Cap3. With all three at zero, Total keeps
    ''' its prior value and that value is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS("50").Cap1 <> 0 Then
                lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap1
            ElseIf lCONCEPTOS("50").Cap2 <> 0 Then
                lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap2
            ElseIf lCONCEPTOS("50").Cap3 <> 0 Then
                lCONCEPTOS("50").Total = lCONCEPTOS("50").Cap3
            End If

            ' Added to PGR1 so that d_51_ISPT_ includes it in the taxable base.
            lCONCEPTOS("PGR1").Total += lCONCEPTOS("50").Total

            lCONCEPTOS("50").Exento = 0.0
            lCONCEPTOS("50").Gravado = lCONCEPTOS("50").Total - lCONCEPTOS("50").Exento


        Catch ex As Exception

            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule as concept 50. The total goes into PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("56B").Cap1 <> 0 Then
                lCONCEPTOS("56B").Total = lCONCEPTOS("56B").Cap1
            ElseIf lCONCEPTOS("56B").Cap2 <> 0 Then
                lCONCEPTOS("56B").Total = lCONCEPTOS("56B").Cap2
            ElseIf lCONCEPTOS("56B").Cap3 <> 0 Then
                lCONCEPTOS("56B").Total = lCONCEPTOS("56B").Cap3
            End If

            lCONCEPTOS("PGR1").Total += lCONCEPTOS("56B").Total

            lCONCEPTOS("56B").Exento = 0.0
            lCONCEPTOS("56B").Gravado = lCONCEPTOS("56B").Total - lCONCEPTOS("56B").Exento


        Catch ex As Exception

            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Sets 890Z only when captured; the value is not added to any tax base.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("890Z").Capturado Then
                lCONCEPTOS("890Z").Total = lCONCEPTOS("890Z").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Deduction counterpart of 890Z: Cap1 is taken only when captured.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS("590Z").Capturado Then
                lCONCEPTOS("590Z").Total = lCONCEPTOS("590Z").Cap1
            End If

        Catch ex As Exception

            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Computes the tax 51B on the listed concepts marked Reglamento 86, using an effective-rate
    ''' method. Each amount is spread to a monthly share, the share's incremental tax over a 30-day
    ''' salary gives a rate, and that rate is applied to the full amount. A captured 51B overrides
    ''' the whole calculation.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim lDiasMonth As Integer
        Dim lSueldo As Double

        Dim lSepd_MasCom As Double
        Dim lSepd_MasCom_Mas_Dias As Double

        Dim lISRSolo_Com As Double
        Dim lISRSolo_ComBB As Double
        Dim lTasaSepdCom As Double

        Dim lImpuesto_MasSepdCom As Double
        Dim lImpuesto As Double
        Dim lCredito As Double

        Dim lCatalogoIMP113 As New CLS_IMPUESTOS
        Dim lClaseIMP113B As New CLS_IMPUESTOS
        Dim lClaseIMP113 As New CLS_IMPUESTOS

        Try
            lCONCEPTOS = mCONCEPTOS
            lDiasMonth = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            lSueldo = mTRABAJADOR.SueldoDiario * 30

            Dim lISRTotal As Double = 0.0
            Dim lISRSolo_PromPTU As Double = 0.0

            ' Tax on the 30-day salary alone is computed once and serves as the baseline for every
            ' increment below. lClaseIMP113B is reused, so its ISPT must be read right after each
            ' of its calculations.
            lCatalogoIMP113.CalculoReglamento113SinSubsEmp_(lSueldo)

            If lCONCEPTOS("51B").Capturado Then
                lCONCEPTOS("51B").Total = lCONCEPTOS("51B").Cap1
            Else

                If lCONCEPTOS("08A").Reglamento = 86 Then

                    lSepd_MasCom = lCONCEPTOS("08A").Total

                    ' Monthly share is amount / 365 * 30.4. For 3650 this gives 304; an
                    ' incremental tax of 30.4 gives a rate of 0.1 and a tax of 365 on the full
                    ' 3650.
                    lISRSolo_Com = (lSepd_MasCom / 365 * 30.4)

                    lSepd_MasCom_Mas_Dias = lSueldo + lISRSolo_Com
                    lClaseIMP113B.CalculoReglamento113SinSubsEmp_(lSepd_MasCom_Mas_Dias)

                    lISRSolo_ComBB = lClaseIMP113B.ISPT - lCatalogoIMP113.ISPT

                    ' A zero share would make the rate a division by zero, so that concept
                    ' contributes nothing instead.
                    If lISRSolo_Com <> 0 Then
                        lTasaSepdCom = lISRSolo_ComBB / lISRSolo_Com
                        lISRSolo_PromPTU = lSepd_MasCom * lTasaSepdCom
                    Else
                        lISRSolo_PromPTU = 0.0
                    End If
                Else
                    lISRSolo_PromPTU = 0.0
                End If

                If lCONCEPTOS("31").Reglamento = 86 Then

                    ' For 31 only the taxable part (31 minus EX31) is taxed, and 16A is added to
                    ' the raised base but not to the baseline, so its tax lands in this increment.
                    lSepd_MasCom = lCONCEPTOS("31").Total - lCONCEPTOS("EX31").Total

                    lISRSolo_Com = (lSepd_MasCom / 365 * 30.4)

                    lSepd_MasCom_Mas_Dias = lSueldo + lISRSolo_Com + lCONCEPTOS("16A").Total
                    lClaseIMP113B.CalculoReglamento113SinSubsEmp_(lSepd_MasCom_Mas_Dias)

                    lISRSolo_ComBB = lClaseIMP113B.ISPT - lCatalogoIMP113.ISPT

                    If lISRSolo_Com <> 0 Then
                        lTasaSepdCom = lISRSolo_ComBB / lISRSolo_Com
                        lISRTotal += lSepd_MasCom * lTasaSepdCom
                    Else
                        lISRTotal += 0.0
                    End If
                Else
                    lISRTotal += 0.0
                End If

                If lCONCEPTOS("31A").Reglamento = 86 Then

                    lSepd_MasCom = lCONCEPTOS("31A").Total

                    lISRSolo_Com = (lSepd_MasCom / 365 * 30.4)

                    lSepd_MasCom_Mas_Dias = lSueldo + lISRSolo_Com
                    lClaseIMP113B.CalculoReglamento113SinSubsEmp_(lSepd_MasCom_Mas_Dias)

                    lISRSolo_ComBB = lClaseIMP113B.ISPT - lCatalogoIMP113.ISPT

                    If lISRSolo_Com <> 0 Then
                        lTasaSepdCom = lISRSolo_ComBB / lISRSolo_Com
                        lISRTotal += lSepd_MasCom * lTasaSepdCom
                    Else
                        lISRTotal += 0.0
                    End If
                Else
                    lISRTotal += 0.0
                End If

                ' Sum of the three concept taxes, floored at zero so a lower table result can
                ' never produce a negative deduction.
                lCONCEPTOS("51B").Total = lISRTotal + lISRSolo_PromPTU

                If (lCONCEPTOS("51B").Total < 0) Then
                    lCONCEPTOS("51B").Total = 0.0
                End If
            End If

        Catch ex As Exception

            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Delegates entirely to MOD_FUNCIONES.CalculaISRNominaSegunTabla; being Overridable, a derived
    ''' formula class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception

            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Computes period income tax IMP1 and credit CRED from a monthly base, then splits the net
    ''' into 51 when owed or 51A when negative. At month end, month-to-date IMP1 and CRED are
    ''' subtracted; in other periods the monthly figures are prorated to the period's days. Captured
    ''' values override each stage.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim lTRABAJADOR As CLS_TRABAJADORc

        Try

            lTRABAJADOR = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim lPeriodoPAGO As Double
            Dim lSueldoBase As Double
            Dim lLimiteInferior As Double
            Dim lCuotaFija As Double
            Dim lExcedente As Double
            Dim lImpuestoMarginal As Double
            Dim lImpuestoSegunTabla As Double
            Dim lSubsidio As Double
            Dim lCredito As Double
            Dim LimiteSuperior As Double
            Dim lImpuestoNeto As Double

            Dim DiasMes As Double
            Dim lDiasProyecta As Double

            Dim lDiasPERIODO As Double

            Dim lDiasPeriodo2 As Double
            Dim lDiasCalculoSalidas As Double

            Dim lDiasPeriodo3 As Double
            Dim lDiasCalculoSalidasAcum As Double

            ' Projection divisor comes from the DiasProyecta parameter, not from the calendar
            ' month.
            DiasMes = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta

            ' Period days include DIASC and subtract DAUS but, unlike the vale methods, ignore
            ' DIASO.
            lDiasPERIODO = lCONCEPTOS("DVIG").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total +
             lCONCEPTOS("DVAC").Total + lCONCEPTOS("DIASC").Total


            lDiasPERIODO -= lCONCEPTOS("DAUS").Total

            lDiasCalculoSalidasAcum = lANUALES("DVIG").AcumuladoMensual + lANUALES("SEPD").AcumuladoMensual + lANUALES("DPEND").AcumuladoMensual +
                lANUALES("DVAC").AcumuladoMensual + lANUALES("DIASC").AcumuladoMensual

            lDiasCalculoSalidasAcum -= lANUALES("DAUS").AcumuladoMensual

            ' When there is no taxable income at all, IMP1, SUBS and CRED are zeroed instead.
            If lCONCEPTOS("PGR1").Total + lCONCEPTOS("PSGR").Total > 0 Then
                If lPERIODO.IsMesFin Then ' Si y solo SI el perido es fin de mes
                    ' At month end the base is the month's accumulated plus current PGR1 and PSGR
                    ' as they stand. Otherwise it is projected: 7500 earned over 15 days with
                    ' DiasProyecta 30.4 gives 7500 / 15 * 30.4 = 15200. Zero or negative days give
                    ' a base of 0.
                    lSueldoBase = IIf(lDiasPERIODO > 0, lANUALES("PGR1").AcumuladoMensual + lCONCEPTOS("PGR1").Total +
                                               lANUALES("PSGR").AcumuladoMensual + lCONCEPTOS("PSGR").Total, 0)
                Else
                    lSueldoBase = IIf(lDiasPERIODO > 0, (lANUALES("PGR1").AcumuladoMensual + lCONCEPTOS("PGR1").Total +
                               lANUALES("PSGR").AcumuladoMensual + lCONCEPTOS("PSGR").Total) / lDiasPERIODO * DiasMes, 0)
                End If

                ' A captured PGR1 replaces both the concept total and the base directly, skipping
                ' projection.
                If (lCONCEPTOS("PGR1").Cap1 <> 0) Then
                    lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Cap1
                    lSueldoBase = lCONCEPTOS("PGR1").Total
                ElseIf (lCONCEPTOS("PGR1").Cap2 <> 0) Then
                    lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Cap2
                    lSueldoBase = lCONCEPTOS("PGR1").Total
                ElseIf (lCONCEPTOS("PGR1").Cap3 <> 0) Then
                    lCONCEPTOS("PGR1").Total = lCONCEPTOS("PGR1").Cap3
                    lSueldoBase = lCONCEPTOS("PGR1").Total
                End If

                Dim lIMP113 As CLS_TABLAS_IMPUESTOS
                Dim lTABLA_14 As CLS_TABLAS_IMPUESTOS
                Dim lTABLA_15 As CLS_TABLAS_IMPUESTOS

                lIMP113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(lSueldoBase)
                lTABLA_14 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(lSueldoBase)
                lTABLA_15 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(lSueldoBase)


                lLimiteInferior = lIMP113.LimiteInferior
                lCuotaFija = lIMP113.CuotaFija
                lExcedente = lIMP113.Excedente / 100
                ' Marginal tax: with base 15200, lower limit 10000, excedente 10 and cuota fija
                ' 500, the tax is 5200 * 0.10 + 500 = 1020.
                lImpuestoMarginal = (lSueldoBase - lLimiteInferior) * lExcedente + lCuotaFija

                If lPERIODO.IsMesFin Then ' Si y solo SI el perido es fin de mes
                    lImpuestoMarginal -= lANUALES("IMP1").AcumuladoMensual
                Else
                    ' A mid-month period keeps only its share of the monthly tax: 1020 / 30.4 * 15
                    ' ≈ 503.29.
                    lImpuestoMarginal = lImpuestoMarginal / DiasMes * lDiasPERIODO
                End If

                ' lImpuesto Importe de impuesto
                lCONCEPTOS("IMP1").Total = lImpuestoMarginal
                If lCONCEPTOS("IMP1").Capturado Then
                    lCONCEPTOS("IMP1").Total = lCONCEPTOS("IMP1").Cap1
                End If
                lCONCEPTOS("SUBS").Total = 0

                ' Credit is the table 115 CuotaFija. At month end, credit already granted is
                ' removed and the rest is scaled by period days over lPERIODO.Dias; otherwise it
                ' is prorated by DiasMes.
                lCredito = lTABLA_15.CuotaFija
                If lPERIODO.IsMesFin Then
                    lCredito -= lANUALES("CRED").AcumuladoMensual
                    lCredito = lCredito / lPERIODO.Dias * lDiasPERIODO
                Else
                    lCredito = lCredito / DiasMes * lDiasPERIODO
                End If

                lCONCEPTOS("CRED").Total = lCredito
                If lCONCEPTOS("CRED").Capturado Then
                    lCONCEPTOS("CRED").Total = lCONCEPTOS("CRED").Cap1
                End If

            Else
                lCONCEPTOS("IMP1").Total = 0
                lCONCEPTOS("SUBS").Total = 0
                lCONCEPTOS("CRED").Total = 0
            End If

            ' A positive net goes to 51 and a negative net to 51A as a negative value. A net of
            ' exactly zero leaves both entries as they were.
            lImpuestoNeto = lCONCEPTOS("IMP1").Total - lCONCEPTOS("CRED").Total

            If (lImpuestoNeto > 0) Then
                lCONCEPTOS("51").Total = lImpuestoNeto
                lCONCEPTOS("51A").Total = 0
            ElseIf (lImpuestoNeto < 0) Then
                lCONCEPTOS("51").Total = 0
                lCONCEPTOS("51A").Total = lImpuestoNeto
            End If

            If (lPERIODO.IsMesFin And lCONCEPTOS("PERC").Total > 0) Then

                Dim lMes As Integer
                Dim lFechaBase As Double
                Dim lDiasMonth As Integer

                lDiasMonth = DateTime.DaysInMonth(Year(lPERIODO.FechaInicial), Month(lPERIODO.FechaInicial))

                Dim lDiasCalculoSalidasFM As Double = 0.0
                lDiasCalculoSalidasFM += lCONCEPTOS("DVIG").Total + lCONCEPTOS("SEPD").Total + lCONCEPTOS("DPEND").Total + lCONCEPTOS("DVAC").Total

                ' Incapacity days are subtracted by absolute value, so DINCAP stored as -2 or 2
                ' removes 2 days alike.
                lDiasCalculoSalidasFM -= (lCONCEPTOS("DAUS").Total + IIf(lCONCEPTOS("DINCAP").Total < 0, lCONCEPTOS("DINCAP").Total * -1, lCONCEPTOS("DINCAP").Total))

                lDiasCalculoSalidasFM += lANUALES("DVIG").AcumuladoMensual + lANUALES("SEPD").AcumuladoMensual + lANUALES("DPEND").AcumuladoMensual + lANUALES("DVAC").AcumuladoMensual

                lDiasCalculoSalidasFM -= (lANUALES("DAUS").AcumuladoMensual + IIf(lANUALES("DINCAP").AcumuladoMensual < 0, lANUALES("DINCAP").AcumuladoMensual * -1, lANUALES("DINCAP").AcumuladoMensual))


                ' At month end with negative IMP1, workers with Aplica_Dev_ISR get -IMP1 in 800.
                ' 51A is then the credit prorated by calendar month days over net days, negated.
                ' Workers without it have IMP1, CRED, 51 and 51A all zeroed.
                If (mTRABAJADOR.Aplica_Dev_ISR And lCONCEPTOS("IMP1").Total < 0) Then

                    lCONCEPTOS("800").Total = lCONCEPTOS("IMP1").Total * -1.0
                    lCONCEPTOS("51").Total = 0.0
                    lCONCEPTOS("51A").Total = (lCONCEPTOS("CRED").Total / lDiasMonth * lDiasCalculoSalidasFM) * -1

                    If lCONCEPTOS("PERC").Total <= 0 Then 'si el indicador no tuvo movimiento

                        lCONCEPTOS("IMP1").Total = 0.0
                        lCONCEPTOS("CRED").Total = 0.0
                        lCONCEPTOS("800").Total = 0.0
                    End If

                ElseIf (Not mTRABAJADOR.Aplica_Dev_ISR And lCONCEPTOS("IMP1").Total < 0) Then

                    lCONCEPTOS("IMP1").Total = 0.0
                    lCONCEPTOS("CRED").Total = 0.0
                    lCONCEPTOS("51").Total = 0.0
                    lCONCEPTOS("51A").Total = 0.0
                End If

            End If
            ' Captured 51 or 51A wins over everything above. If both are captured, 51A is checked
            ' last and prevails.
            If (lCONCEPTOS("51").Capturado) Then
                lCONCEPTOS("51").Total = lCONCEPTOS("51").Cap1
                lCONCEPTOS("51A").Total = 0.0
            End If
            If (lCONCEPTOS("51A").Capturado) Then
                lCONCEPTOS("51").Total = 0.0
                lCONCEPTOS("51A").Total = lCONCEPTOS("51A").Cap1
            End If

        Catch ex As Exception

            ' The message includes the worker's Clave to identify which employee failed.
            MessageBox.Show("d_51_ISR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

End Class
