' Calculates one worker's payroll concepts for one period: the meal-voucher perception (45) and
' its complement (45A), the incapacity subsidy (46), captured adjustments (50, 56B, 890Z, 590Z),
' and the income-tax deductions (51B, and 51/51A through IMP1 and CRED). Every method reads and
' writes entries of the shared concept collection, keyed by concept code. Period values live in
' Total, and the month's earlier values come from the annual collection's AcumuladoMensual.
' p_45_ValesDespensa adds its taxable part to PSGR, and the 50 and 56B methods add to PGR1.
' d_51_ISPT_ reads PGR1 and PSGR as its tax base, so those amounts only count if those methods run
' first. Any exception is shown in a message box, and the concepts keep whatever was written
' before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO


#Region "PERCEPCIONES"
    '45-VALES DESPENSA
    Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so the Catch can put the worker's key in its message.
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            pTRABAJADOR = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim pVALES As Double
            Dim pUMA As Double
            Dim pSP As Double
            Dim pEXENTO As Double
            Dim pFALTAS As Double
            Dim pDIASNORMALES As Double
            Dim pDIASPAGAR As Double
            Dim pDIAS_ANUALES As Double

            'Asignando los Dias Normales
            pDIASNORMALES = pCONCEPTOS("DVIG").Total +
                            pCONCEPTOS("DVAC").Total +
                            pCONCEPTOS("SEPD").Total +
                            pCONCEPTOS("DPEND").Total
            ' Subtracting (DAUS - DIASO) removes the absence days and adds back the DIASO days.
            pDIASNORMALES -= pCONCEPTOS("DAUS").Total - (pCONCEPTOS("DIASO").Total)

            ' A worker hired inside the period is paid only from the hire date, counting both
            ' ends, and this replaces the concept-based count. Hired on the 10th with the period
            ' ending on the 15th gives 15 - 10 + 1 = 6 days.
            If (pTRABAJADOR.FechaIngreso >= pPERIODO.FechaInicial And pTRABAJADOR.FechaIngreso <= pPERIODO.FechaFinal) Then
                pDIASNORMALES = DateDiff(DateInterval.Day, pTRABAJADOR.FechaIngreso, pPERIODO.FechaFinal) + 1
            End If

            ' Same day count over the month's earlier periods, used for the month-end formulas of
            ' companies 006, 002 and 003.
            pDIAS_ANUALES = pCONCEPTOS_ANUALES("DVIG").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DVAC").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("SEPD").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DPEND").AcumuladoMensual
            pDIAS_ANUALES -= pCONCEPTOS_ANUALES("DAUS").AcumuladoMensual - (pCONCEPTOS_ANUALES("DIASO").AcumuladoMensual)

            ' pDIASPAGAR starts at zero, so it ends as the current days plus the month's earlier
            ' days.
            pDIASPAGAR += pDIASNORMALES
            pDIASPAGAR += pDIAS_ANUALES

            Dim DiasEnElPeriodoMensual As Integer = Date.DaysInMonth(Year(pPERIODO.FechaInicial), Month(pPERIODO.FechaInicial))
            ' pUMA sets the ceiling on the voucher amount, and pSP sets the exempt limit. Each is
            ' chosen separately between the daily UMA and the minimum wage, by the concept's
            ' AplicaUma and Exento_UMA flags.
            pUMA = IIf(pCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            pSP = IIf(pCONCEPTOS("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The voucher ceiling is 15 days plus DPEND days at pUMA. At 100 per day with no DPEND
            ' that is 1,500.
            pVALES = pUMA * (15 + pCONCEPTOS("DPEND").Total)
            ' The exempt limit is 30 days at pSP, less what was already exempted under EX49 this
            ' month. Below zero it is held at 0.
            pEXENTO = pSP * 30

            pEXENTO -= pCONCEPTOS_ANUALES("EX49").AcumuladoMensual
            pEXENTO = IIf(pEXENTO <= 0, 0, pEXENTO)

            Dim SalarioNeto As Double = 0
            ' A captured amount skips every company formula and the pVALES ceiling. Only the
            ' exempt limit bounds its exempt part.
            If (pCONCEPTOS("45").Capturado = True) Then
                If (pCONCEPTOS("45").Cap1 <> 0) Then
                    SalarioNeto = pCONCEPTOS("45").Cap1
                Else
                    SalarioNeto = 0
                End If

                ' Either way the exempt part ends as the smaller of the amount and the remaining
                ' limit.
                If SalarioNeto > pEXENTO Then
                    pEXENTO = pEXENTO
                Else
                    pEXENTO = SalarioNeto
                End If

            Else
                ' Category "S" workers in companies outside the five listed get daily wage × days
                ' × the ValesDespensaSp parameter. At 500 per day, 15 days and a parameter of 0.1,
                ' that is 750.
                If pTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If pTRABAJADOR.ClaveCompania.Trim <> "009" And
                        pTRABAJADOR.ClaveCompania.Trim <> "012" And
                        pTRABAJADOR.ClaveCompania.Trim <> "002" And
                        pTRABAJADOR.ClaveCompania.Trim <> "003" And
                        pTRABAJADOR.ClaveCompania.Trim <> "006" Then
                        Dim pGRAVADO As Double
                        pGRAVADO = gPARAMS02.ValesDespensaSp
                        SalarioNeto = pTRABAJADOR.SueldoDiario * pDIASNORMALES * pGRAVADO
                    Else

                        If pTRABAJADOR.ClaveCompania.Trim = "009" And
                            pTRABAJADOR.TipoFactor.Trim = "SPB" Then
                            ' A fixed monthly amount prorated by calendar days. In a 31-day month
                            ' with 15 days it is 135 / 31 × 15 ≈ 65.32.
                            SalarioNeto = 135 / DiasEnElPeriodoMensual * pDIASNORMALES
                        End If

                        If pTRABAJADOR.ClaveCompania.Trim = "009" And
                            pTRABAJADOR.TipoFactor.Trim = "SNB" Then
                            SalarioNeto = 350 / DiasEnElPeriodoMensual * pDIASNORMALES
                        End If

                        If pTRABAJADOR.ClaveCompania.Trim = "012" Then
                            ' Company 012 prorates the ValesDespensaSc parameter over the period's
                            ' own length, not the calendar month, and counts DIASO days too.
                            SalarioNeto = gPARAMS02.ValesDespensaSc / pPERIODO.Dias * (pDIASNORMALES + pCONCEPTOS("DIASO").Total)
                        End If

                        If pTRABAJADOR.ClaveCompania.Trim = "006" And
                            pPERIODO.IsMesFin Then
                            ' Only at month end: the monthly 250, less what concept 45 already
                            ' paid this month, spread over the whole month's days to pay plus this
                            ' period's and earlier DIASO days.
                            SalarioNeto = (250 - pCONCEPTOS_ANUALES("45").AcumuladoMensual) / DiasEnElPeriodoMensual * (pDIASPAGAR + pCONCEPTOS("DIASO").Total + pCONCEPTOS_ANUALES("DIASO").AcumuladoMensual)
                        End If

                        ' At exactly 21 days only the SPA type qualifies, because SNA needs more
                        ' than 21. A company 002 worker who matches neither keeps 0.
                        If pTRABAJADOR.ClaveCompania.Trim = "002" And
                            pPERIODO.IsMesFin And pTRABAJADOR.TipoFactor.Trim = "SPA" And pDIASPAGAR >= 21 Then
                            SalarioNeto = 440
                        End If

                        If pTRABAJADOR.ClaveCompania.Trim = "002" And
                            pPERIODO.IsMesFin And pTRABAJADOR.TipoFactor.Trim = "SNA" And pDIASPAGAR > 21 Then
                            SalarioNeto = 470
                        End If

                        If pTRABAJADOR.ClaveCompania.Trim = "003" And
                            pPERIODO.IsMesFin Then
                            ' Company 003 is paid only at month end, prorating 530 over the
                            ' month's days to pay.
                            SalarioNeto = 530 / DiasEnElPeriodoMensual * pDIASPAGAR
                        End If
                    End If

                Else 'Aplica para los cos
                    ' Workers of any other category: non-009 companies use the ValesDespensaCp
                    ' parameter and count DIASO days, and company 009 uses 8% of the daily wage.
                    If pTRABAJADOR.ClaveCompania.Trim <> "009" Then
                        Dim pGRAVADO As Double
                        pGRAVADO = gPARAMS02.ValesDespensaCp
                        SalarioNeto = pTRABAJADOR.SueldoDiario * (pDIASNORMALES + pCONCEPTOS("DIASO").Total) * pGRAVADO
                    Else
                        If pTRABAJADOR.ClaveCompania.Trim = "009" Then
                            SalarioNeto = pTRABAJADOR.SueldoDiario * 0.08 * pDIASNORMALES
                        End If

                    End If
                End If

                ' Computed amounts are capped at the pVALES ceiling before the exempt part is set.
                If SalarioNeto > pVALES Then
                    SalarioNeto = pVALES
                End If

                If SalarioNeto > pEXENTO Then
                    pEXENTO = pEXENTO
                Else
                    pEXENTO = SalarioNeto
                End If


            End If

            ' When the amount is zero, for example with no matching company rule, nothing is
            ' written and 45, 49 and EX49 keep their earlier values.
            If SalarioNeto > 0 Then
                pCONCEPTOS("45").Total = SalarioNeto
                pCONCEPTOS("45").Exento = pEXENTO
                pCONCEPTOS("49").Total = pEXENTO
                pCONCEPTOS("EX49").Total = pEXENTO
                ' PSGR is added to, not set, so each call adds the taxable part (Total - Exento)
                ' again.
                pCONCEPTOS("PSGR").Total += pCONCEPTOS("45").Total - pCONCEPTOS("45").Exento
            End If


        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    '45A-COMPLEMENTO VALES
    Function p_45A_ComplementoVales(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     mSALDOS As CLS_SALDOS_COLLECTION,
                                     mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim pPERIODO As CLS_PERIODO = mPERIODO

            'POR DEFAULT ASIGNA -> 0
            pCONCEPTOS("45A").Total = 0 'INICIALIZA A -> 0

            pTRABAJADOR.LoadKardexBasico()

            Dim pUMA As Double
            Dim pNDIAS As Double

            Dim pDIASNORMALES As Double
            Dim pDIAS_ANUALES As Double

            Dim DiasEnElPeriodoMensual As Double = Date.DaysInMonth(Year(pPERIODO.FechaInicial), Month(pPERIODO.FechaInicial))

            'Asignando los Dias Normales
            pDIASNORMALES = pCONCEPTOS("DVIG").Total +
                            pCONCEPTOS("DVAC").Total +
                            pCONCEPTOS("SEPD").Total +
                            pCONCEPTOS("DPEND").Total
            pDIASNORMALES -= pCONCEPTOS("DAUS").Total
            pDIASNORMALES += pCONCEPTOS("DIASO").Total

            pDIAS_ANUALES = pCONCEPTOS_ANUALES("DVIG").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DVAC").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("SEPD").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DPEND").AcumuladoMensual
            pDIAS_ANUALES -= pCONCEPTOS_ANUALES("DAUS").AcumuladoMensual
            pDIAS_ANUALES += pCONCEPTOS_ANUALES("DIASO").AcumuladoMensual

            ' Ceiling for the uncaptured branch, recomputed there before use: the daily UMA or the
            ' minimum wage times the days worked.
            pUMA = IIf(pCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * pDIASNORMALES

            pNDIAS = pDIASNORMALES


            ' Captured amounts are a monthly figure prorated by days worked. Category "C" divides
            ' by a fixed 30 and other categories by the calendar month. Cap1 600 for 15 days gives
            ' 300 on the first rule and about 290.32 in a 31-day month on the second.
            If pCONCEPTOS("45A").Capturado = True Then
                If pTRABAJADOR.ClaveCompania.Trim = "001" Or pTRABAJADOR.ClaveCompania.Trim = "004" Then
                    If pTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / 30) * pDIASNORMALES
                    Else
                        pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / DiasEnElPeriodoMensual) * pDIASNORMALES
                    End If
                End If

                If pTRABAJADOR.ClaveCompania.Trim = "005" And pTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    If pTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / 30) * pDIASNORMALES
                    Else
                        pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / DiasEnElPeriodoMensual) * pDIASNORMALES
                    End If
                End If
                If pTRABAJADOR.ClaveCompania.Trim = "005" And pTRABAJADOR.ClaveSucursal.Trim = "012" Then
                    If pTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / 30) * pDIASNORMALES
                    Else
                        pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / DiasEnElPeriodoMensual) * pDIASNORMALES
                    End If
                End If

                If pTRABAJADOR.ClaveCompania.Trim = "002" Or pTRABAJADOR.ClaveCompania.Trim = "003" Then
                    If pTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / 30) * pDIASNORMALES
                    Else
                        pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / DiasEnElPeriodoMensual) * pDIASNORMALES
                    End If
                End If
                ' Company 006 prorates by calendar days only for category "S". A captured company
                ' 006 "C" worker gets no rule and keeps the reset 0.
                If pTRABAJADOR.ClaveCompania.Trim = "006" AndAlso pTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    pCONCEPTOS("45A").Total = (pCONCEPTOS("45A").Cap1 / DiasEnElPeriodoMensual) * pDIASNORMALES
                End If

            Else

                ' Without a capture only company 006 category "C" is calculated: 10% of the daily
                ' wage per day, capped at the rounded ceiling. At 400 per day for 15 days that is
                ' 600, below a 1,500 ceiling at 100 per day.
                If pTRABAJADOR.ClaveCompania.Trim = "006" AndAlso pTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    pUMA = IIf(pCONCEPTOS("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * pDIASNORMALES
                    pUMA = Math.Round(pUMA, 0)
                    pCONCEPTOS("45A").Total = pTRABAJADOR.SueldoDiario * 0.1 * pDIASNORMALES

                    If pCONCEPTOS("45A").Total > pUMA Then
                        pCONCEPTOS("45A").Total = pUMA
                    End If

                End If

            End If

            ' The complement is fully taxable.
            pCONCEPTOS("45A").Exento = 0
            pCONCEPTOS("45A").Gravado = pCONCEPTOS("45A").Total - pCONCEPTOS("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    '46-AJUSTE INCAPACITADOS
    Function p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' The Subsidio_Incap parameter at 0 turns the concept off. Value 1 makes it taxable,
            ' value 2 exempt, and any other value sets Total but leaves Exento and Gravado as they
            ' were.
            If gPARAMS02.Subsidio_Incap <> 0 Then

                '***PROCESO PREDETERMINADO PARA EL SISTEMA -> TOTAL= SUELDO DIARIO * 0.4(40% DEL SALARIO DIARIO)
                If pCONCEPTOS("46").Cap1 <> 0 Then
                    pCONCEPTOS("46").Total = pTRABAJADOR.SueldoDiario * 0.4 * pCONCEPTOS("46").Cap1
                ElseIf pCONCEPTOS("46").Cap2 <> 0 Then
                    pCONCEPTOS("46").Total = pTRABAJADOR.SueldoDiario * pCONCEPTOS("46").Cap2
                ElseIf pCONCEPTOS("46").Cap3 <> 0 Then
                    pCONCEPTOS("46").Total = pCONCEPTOS("46").Cap3
                End If

                If gPARAMS02.Subsidio_Incap = 1 Then
                    pCONCEPTOS("46").Exento = 0
                    pCONCEPTOS("46").Gravado = pCONCEPTOS("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    pCONCEPTOS("46").Exento = pCONCEPTOS("46").Total
                    pCONCEPTOS("46").Gravado = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    '50-AJUSTE SUELDOS NETOS
    Function p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The first non-zero capture becomes the amount. With none, the earlier Total is kept
            ' and still added below.
            If pCONCEPTOS("50").Cap1 <> 0 Then
                pCONCEPTOS("50").Total = pCONCEPTOS("50").Cap1
            ElseIf pCONCEPTOS("50").Cap2 <> 0 Then
                pCONCEPTOS("50").Total = pCONCEPTOS("50").Cap2
            ElseIf pCONCEPTOS("50").Cap3 <> 0 Then
                pCONCEPTOS("50").Total = pCONCEPTOS("50").Cap3
            End If

            ' Added to PGR1 so the tax calculation in d_51_ISPT_ includes the adjustment in its
            ' taxable base.
            pCONCEPTOS("PGR1").Total += pCONCEPTOS("50").Total

            pCONCEPTOS("50").Exento = 0
            pCONCEPTOS("50").Gravado = pCONCEPTOS("50").Total - pCONCEPTOS("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    '56B-REMBOLSO INFONAVIT
    Function p_56B_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same capture order as concept 50: Cap1, then Cap2, then Cap3.
            If pCONCEPTOS("56B").Cap1 <> 0 Then
                pCONCEPTOS("56B").Total = pCONCEPTOS("56B").Cap1
            ElseIf pCONCEPTOS("56B").Cap2 <> 0 Then
                pCONCEPTOS("56B").Total = pCONCEPTOS("56B").Cap2
            ElseIf pCONCEPTOS("56B").Cap3 <> 0 Then
                pCONCEPTOS("56B").Total = pCONCEPTOS("56B").Cap3
            End If

            ' Counted as taxable income through PGR1 and marked fully taxable below.
            pCONCEPTOS("PGR1").Total += pCONCEPTOS("56B").Total

            pCONCEPTOS("56B").Exento = 0
            pCONCEPTOS("56B").Gravado = pCONCEPTOS("56B").Total - pCONCEPTOS("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    '890Z AJUSTE
    Function p_890Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The total changes only when a value was captured. Otherwise the earlier Total is
            ' kept.
            If pCONCEPTOS("890Z").Capturado Then
                pCONCEPTOS("890Z").Total = pCONCEPTOS("890Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
#End Region


#Region "DEDUCCIONES"
    '590Z AJUSTE
    Function d_590Z_AJUSTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Like 890Z on the deduction side: a captured Cap1 replaces the total, and otherwise
            ' the total is left alone.
            If pCONCEPTOS("590Z").Capturado Then
                pCONCEPTOS("590Z").Total = pCONCEPTOS("590Z").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    '51x-D_REGLAMENTO_86_PTU(Deducciones)
    Function d_51x_REGLAMENTO_86_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Impuestos_PTU As New CLS_IMPUESTOS
            Dim Impuestos_31 As New CLS_IMPUESTOS
            Dim Impuestos_08A As New CLS_IMPUESTOS
            Dim PERIODO_ACTUAL As Double
            Dim Dias_Del_Periodo_Actual As Double
            ' Despite the name, this is a monthly wage: the daily wage times 30.
            Dim SueldoDiarioIntegrado = mTRABAJADOR.SueldoDiario * 30
            Dim Dias_Del_Periodo_Actual_PTU As Double
            Dim Dias As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            'Recalculo Para PTU y Prima Vacacional

            Dim xISR_08A_31 As Double = 0
            Dim xISR_PTU As Double = 0
            Dim ISR_PTU_31 As Double
            Dim xISR_31 As Double

            ' Baseline tax on the monthly wage alone, worked out even when 51B is captured. Each
            ' concept's extra tax is measured against it.
            Impuestos_PTU.CalculoReglamento113SinSubsEmp_(SueldoDiarioIntegrado)
            If pCONCEPTOS("51B").Capturado Then
                pCONCEPTOS("51B").Total = pCONCEPTOS("51B").Cap1
            Else
                'Calcula Isr Reglamento Anterior Para PTU
                If pCONCEPTOS("08A").Reglamento = 86 Then
                    PERIODO_ACTUAL = pCONCEPTOS("08A").Total
                    Dias_Del_Periodo_Actual_PTU = (PERIODO_ACTUAL / 365.0) * 30.4

                    Dias_Del_Periodo_Actual = SueldoDiarioIntegrado + Dias_Del_Periodo_Actual_PTU

                    Impuestos_31.CalculoReglamento113SinSubsEmp_(Dias_Del_Periodo_Actual)

                    ISR_PTU_31 = Impuestos_31.ISPT - Impuestos_PTU.ISPT

                    If Dias_Del_Periodo_Actual_PTU <> 0 Then
                        xISR_31 = ISR_PTU_31 / Dias_Del_Periodo_Actual_PTU
                        xISR_08A_31 = PERIODO_ACTUAL * xISR_31  'valor que se determina ya imputada la proporcion del ISR por dia.
                    Else
                        xISR_08A_31 = 0
                    End If
                Else
                    xISR_08A_31 = 0
                End If
                'Calcula Isr Reglamento Anterior Para PTU
                If pCONCEPTOS("31").Reglamento = 86 Then                    'Regla en el calculo si el concepto 31 tiene calculado el reglamento indicado
                    ' For concept 31 only its taxable part counts: the total less its exempt EX31.
                    PERIODO_ACTUAL = pCONCEPTOS("31").Total - pCONCEPTOS("EX31").Total
                    Dias_Del_Periodo_Actual_PTU = (PERIODO_ACTUAL / 365.0) * 30.4

                    Dias_Del_Periodo_Actual = SueldoDiarioIntegrado + Dias_Del_Periodo_Actual_PTU

                    ' Impuestos_31 is shared by all three blocks and recalculated in each before
                    ' its ISPT is read.
                    Impuestos_31.CalculoReglamento113SinSubsEmp_(Dias_Del_Periodo_Actual)

                    ISR_PTU_31 = Impuestos_31.ISPT - Impuestos_PTU.ISPT

                    If Dias_Del_Periodo_Actual_PTU <> 0 Then
                        xISR_31 = ISR_PTU_31 / Dias_Del_Periodo_Actual_PTU
                        xISR_PTU += PERIODO_ACTUAL * xISR_31  'valor que se determina ya imputada la proporcion del ISR por dia.
                    Else
                        xISR_PTU += 0
                    End If
                Else
                    xISR_PTU += 0
                End If
                'Calcula Isr Reglamento Anterior Para PTU
                If pCONCEPTOS("31A").Reglamento = 86 Then                    'Regla en el calculo si el concepto PV tiene calculado el reglamento indicado
                    PERIODO_ACTUAL = pCONCEPTOS("31A").Total
                    Dias_Del_Periodo_Actual_PTU = (PERIODO_ACTUAL / 365.0) * 30.4

                    Dias_Del_Periodo_Actual = SueldoDiarioIntegrado + Dias_Del_Periodo_Actual_PTU

                    Impuestos_31.CalculoReglamento113SinSubsEmp_(Dias_Del_Periodo_Actual)

                    ISR_PTU_31 = Impuestos_31.ISPT - Impuestos_PTU.ISPT

                    If Dias_Del_Periodo_Actual_PTU <> 0 Then
                        xISR_31 = ISR_PTU_31 / Dias_Del_Periodo_Actual_PTU
                        xISR_PTU += PERIODO_ACTUAL * xISR_31  'valor que se determina ya imputada la proporcion del ISR por dia.
                    Else
                        xISR_PTU += 0
                    End If
                Else
                    xISR_PTU += 0
                End If


                ' The 08A result is set while 31 and 31A add to xISR_PTU. The sum is kept at 0 or
                ' more.
                pCONCEPTOS("51B").Total = xISR_PTU + xISR_08A_31

                If pCONCEPTOS("51B").Total < 0 Then pCONCEPTOS("51B").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    '51-D_ISR (SEGUN TABLA DE ISR P/TRABAJADOR)
    Overridable Function d_51_ISPT_SegunTabla(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates the whole table-based calculation. Being Overridable, a derived class can
            ' replace it.
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    '51-D_ISR (CALCULO QUE SE HACE MANUAL EN VB6)
    Overridable Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim pTRABAJADOR As CLS_TRABAJADORc
        Try
            pTRABAJADOR = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim pPERIODO As CLS_PERIODO = mPERIODO
            Dim pCONCEPTOS_ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim pSUELDOS As Double
            Dim pBASE As Double
            Dim pLI As Double
            Dim pCF As Double
            Dim pE As Double
            Dim pISPT As Double
            Dim pDIASNORMALES As Double
            Dim pDIAS_ANUALES As Double
            Dim pCF_SU As Double
            Dim pIMPORTE As Double
            Dim pDIASPERIODO As Double
            Dim pCUOTAFIJA As Double

            ' The DiasProyecta parameter is the projection length, used to turn part-month income
            ' into a monthly figure and back.
            pDIASPERIODO = gPARAMS02.DiasProyecta

            'Asignando los Dias Normales
            pDIASNORMALES = pCONCEPTOS("DVIG").Total +
                            pCONCEPTOS("SEPD").Total +
                            pCONCEPTOS("DPEND").Total +
                            pCONCEPTOS("DVAC").Total +
                            pCONCEPTOS("DIASC").Total
            pDIASNORMALES -= pCONCEPTOS("DAUS").Total


            pDIAS_ANUALES = pCONCEPTOS_ANUALES("DVIG").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("SEPD").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DPEND").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DVAC").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DIASC").AcumuladoMensual

            pDIAS_ANUALES -= pCONCEPTOS_ANUALES("DAUS").AcumuladoMensual


            ' With no taxable income this period, IMP1, SUBS and CRED are zeroed, and the 51/51A
            ' step below then sees a net of zero.
            If (pCONCEPTOS("PGR1").Total + pCONCEPTOS("PSGR").Total) > 0 Then

                ' At month end the base is the real month's income: earlier periods plus this one.
                ' Before that, income per worked day is projected to DiasProyecta days. 7,500 over
                ' 15 days projected to 30 gives 15,000. With no worked days the base is 0.
                If pPERIODO.IsMesFin Then
                    pSUELDOS = IIf(pDIASNORMALES > 0, ((pCONCEPTOS_ANUALES("PGR1").AcumuladoMensual +
                                                        pCONCEPTOS("PGR1").Total +
                                                        pCONCEPTOS_ANUALES("PSGR").AcumuladoMensual +
                                                        pCONCEPTOS("PSGR").Total)), 0)
                Else
                    pSUELDOS = IIf(pDIASNORMALES > 0, ((pCONCEPTOS_ANUALES("PGR1").AcumuladoMensual +
                                                        pCONCEPTOS("PGR1").Total +
                                                        pCONCEPTOS_ANUALES("PSGR").AcumuladoMensual +
                                                        pCONCEPTOS("PSGR").Total) / pDIASNORMALES) * pDIASPERIODO, 0)
                End If

                ' A captured PGR1 replaces both the concept total, discarding what was added to
                ' it, and the base, with no projection.
                If pCONCEPTOS("PGR1").Cap1 <> 0 Then
                    pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap1
                    pSUELDOS = pCONCEPTOS("PGR1").Total
                ElseIf pCONCEPTOS("PGR1").Cap2 <> 0 Then
                    pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap2
                    pSUELDOS = pCONCEPTOS("PGR1").Total
                ElseIf pCONCEPTOS("PGR1").Cap3 <> 0 Then
                    pCONCEPTOS("PGR1").Total = pCONCEPTOS("PGR1").Cap3
                    pSUELDOS = pCONCEPTOS("PGR1").Total
                End If

                Dim pTABLA As CLS_TABLAS_IMPUESTOS
                ' All three tables are looked up with the same base: 113 gives the tax bracket and
                ' 115 the credit.
                pTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pSUELDOS)
                Dim pTABLA_SUBS As CLS_TABLAS_IMPUESTOS
                pTABLA_SUBS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pSUELDOS)
                Dim PTABLA_CRED As CLS_TABLAS_IMPUESTOS
                PTABLA_CRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pSUELDOS)

                pLI = pTABLA.LimiteInferior
                pCF = pTABLA.CuotaFija
                ' Excedente is held as a percentage.
                pE = pTABLA.Excedente / 100

                ' Tax equals the amount over the lower limit times the rate, plus the fixed fee.
                ' Base 15,000, limit 10,000, rate 20% and fee 1,000 give 2,000.
                pISPT = ((pSUELDOS - pLI) * pE) + pCF

                ' At month end the tax already withheld this month is subtracted, so the result
                ' can be negative. Otherwise the projected tax is scaled back to the days worked:
                ' 2,000 / 30 × 15 = 1,000.
                If pPERIODO.IsMesFin Then     'Si es ultima quincena
                    pISPT -= pCONCEPTOS_ANUALES("IMP1").AcumuladoMensual
                Else
                    pISPT = (pISPT / pDIASPERIODO) * pDIASNORMALES

                End If
                pCONCEPTOS("IMP1").Total = pISPT

                If pCONCEPTOS("IMP1").Capturado Then
                    pCONCEPTOS("IMP1").Total = pCONCEPTOS("IMP1").Cap1
                End If

                ' SUBS is always 0 after this method.
                pCONCEPTOS("SUBS").Total = 0

                pCUOTAFIJA = PTABLA_CRED.CuotaFija

                ' At month end the credit already given this month is subtracted, and the rest is
                ' scaled by worked days over the period's length. Otherwise the credit is scaled
                ' by worked days over DiasProyecta.
                If pPERIODO.IsMesFin Then
                    'Saca cuanto se debe de la 28
                    pCUOTAFIJA -= pCONCEPTOS_ANUALES("CRED").AcumuladoMensual
                    pCUOTAFIJA = (pCUOTAFIJA / pPERIODO.Dias) * pDIASNORMALES
                Else
                    pCUOTAFIJA = (pCUOTAFIJA / pDIASPERIODO) * pDIASNORMALES
                End If

                pCONCEPTOS("CRED").Total = pCUOTAFIJA

                If pCONCEPTOS("CRED").Capturado Then
                    pCONCEPTOS("CRED").Total = pCONCEPTOS("CRED").Cap1
                End If

            Else
                pCONCEPTOS("IMP1").Total = 0
                pCONCEPTOS("SUBS").Total = 0
                pCONCEPTOS("CRED").Total = 0

            End If

            ' A positive net becomes the deduction 51, and a negative one goes to 51A as a
            ' negative amount. A net of exactly zero leaves both as they were.
            pIMPORTE = pCONCEPTOS("IMP1").Total - pCONCEPTOS("CRED").Total  'MENOS SUBSIDIO
            If pIMPORTE > 0 Then
                pCONCEPTOS("51").Total = pIMPORTE
                pCONCEPTOS("51A").Total = 0
            ElseIf pIMPORTE < 0 Then
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = pIMPORTE

            End If

            If pPERIODO.IsMesFin And pCONCEPTOS("PERC").Total > 0 Then
                Dim DiasEnElPeriodoMensual As Integer = Date.DaysInMonth(Year(pPERIODO.FechaInicial), Month(pPERIODO.FechaInicial))
                Dim pDIASPAGAR As Double = 0
                ' Days to pay for the whole month: current plus earlier days, less absences and
                ' incapacity days, where incapacity counts as a positive number whatever its sign.
                pDIASPAGAR += pCONCEPTOS("DVIG").Total +
                            pCONCEPTOS("SEPD").Total +
                            pCONCEPTOS("DPEND").Total +
                            pCONCEPTOS("DVAC").Total
                pDIASPAGAR -= pCONCEPTOS("DAUS").Total + IIf(pCONCEPTOS("DINCAP").Total < 0, pCONCEPTOS("DINCAP").Total * -1, pCONCEPTOS("DINCAP").Total)
                pDIASPAGAR += pCONCEPTOS_ANUALES("DVIG").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("SEPD").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DPEND").AcumuladoMensual +
                            pCONCEPTOS_ANUALES("DVAC").AcumuladoMensual
                pDIASPAGAR -= pCONCEPTOS_ANUALES("DAUS").AcumuladoMensual + IIf(pCONCEPTOS_ANUALES("DINCAP").AcumuladoMensual < 0, pCONCEPTOS_ANUALES("DINCAP").AcumuladoMensual * -1, pCONCEPTOS_ANUALES("DINCAP").AcumuladoMensual)

                ' A negative month-end tax means more was withheld than the month owes. If the
                ' worker allows returns, concept 800 gets that excess as a positive amount and 51A
                ' gets the month's credit prorated to days to pay, as a negative.
                If pTRABAJADOR.Aplica_Dev_ISR = True And pCONCEPTOS("IMP1").Total < 0 Then
                    pCONCEPTOS("800").Total = pCONCEPTOS("IMP1").Total * -1
                    pCONCEPTOS("51").Total = 0
                    pCONCEPTOS("51A").Total = (pCONCEPTOS("CRED").Total / DiasEnElPeriodoMensual * pDIASPAGAR) * -1
                    If pCONCEPTOS("PERC").Total <= 0 Then
                        pCONCEPTOS("IMP1").Total = 0
                        pCONCEPTOS("CRED").Total = 0
                        pCONCEPTOS("800").Total = 0
                    End If
                ElseIf pTRABAJADOR.Aplica_Dev_ISR = False And pCONCEPTOS("IMP1").Total < 0 Then
                    pCONCEPTOS("IMP1").Total = 0
                    pCONCEPTOS("CRED").Total = 0
                    pCONCEPTOS("51").Total = 0
                    pCONCEPTOS("51A").Total = 0
                End If
            End If

            ' Captures have the last word. When both 51 and 51A are captured, 51A wins, because it
            ' runs second and sets 51 to 0.
            If pCONCEPTOS("51").Capturado Then
                pCONCEPTOS("51").Total = pCONCEPTOS("51").Cap1
                pCONCEPTOS("51A").Total = 0
            End If
            If pCONCEPTOS("51A").Capturado Then
                pCONCEPTOS("51").Total = 0
                pCONCEPTOS("51A").Total = pCONCEPTOS("51A").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & pTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

End Class
