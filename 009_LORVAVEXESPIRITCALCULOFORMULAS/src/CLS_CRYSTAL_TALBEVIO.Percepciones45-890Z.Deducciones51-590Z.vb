' Computes payroll concept amounts for one worker in one period. Each formula reads captured
' inputs (Capturado, Cap1 to Cap3), current day counts and the month's accumulated values from the
' annual collection. It writes Total, Exento and Gravado back onto entries of the same concept
' collection. The formulas feed each other through shared entries: the voucher and adjustment
' formulas add taxable amounts into PSGR or PGR1, and d_51_ISPT_ later reads those to project the
' taxable base, so they must run first. Global parameters in gPARAMS02 supply the daily reference
' amounts, projection days and switches. Each formula catches its own errors and shows them in a
' message box, and entries already written before the failure keep their values.
#Region "IMPORTACIONES"

Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_CONCEPTOS
Imports LORVAVEX.ESPIRIT.VARIABLES_GLOBALES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.Extractos

#End Region

Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO

#Region "NOMINA 2022"

    ''' <summary>
    ''' Computes concept 45 and splits it into an exempt part, stored in 45, 49 and EX49, and a
    ''' taxable part added to PSGR. A captured amount is used directly. Otherwise the amount comes
    ''' from company- and category-specific rules and is capped at a per-period limit.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mVALES_DESPENSA_ As Double, mPORCENTAJE As Double, mVALESEXENTOS As Double
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    ' Worked days for the period: the day concepts minus absences net of DIASO.
                    ' For example, DVIG 15, DAUS 2 and DIASO 1 give 15 - (2 - 1) = 14.
                    Dim mDIAS_SA As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    mDIAS_SA = mDIAS_SA - (.Item("DAUS").Total - .Item("DIASO").Total)
                    ' A worker hired inside the period gets calendar days from the hire date to
                    ' period end instead, counting both ends. A hire on day 10 of a period ending
                    ' on day 15 gives 5 + 1 = 6.
                    If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                        mDIAS_SA = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    End If
                    ' The same day formula over the month's accumulated values. mDIAS_ACT_SA adds
                    ' the current period, so it holds the month-to-date days used by the month-end
                    ' rules.
                    Dim mDIAS_AC_SA As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                    mDIAS_AC_SA = mDIAS_AC_SA - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)
                    Dim mDIAS_ACT_SA As Double = mDIAS_SA + mDIAS_AC_SA
                    Dim mSUELDO_ACT_SA As Double, mSUELDO_MENSUAL As Double, mEXENTO_IMSS As Double, mTOTAL_EXENTO As Double
                    ' Days in the calendar month of the period start, for example 30 or 31. The
                    ' fixed monthly amounts below are prorated by this value.
                    Dim mDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    ' The two daily references are chosen by different flags: AplicaUma compared
                    ' with the string "SI", and the Boolean Exento_UMA. So they can differ.
                    Dim mVALE_DESPENSA_DIARIO1 As Double = CDbl(IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    Dim mVALE_DESPENSA_DIARIO2 As Double = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                    ' Per-period ceiling for computed amounts: daily reference × (15 + DPEND).
                    ' With a reference of 100 and no DPEND days this is 1500.
                    Dim mEXENTO_IMSS_ACTUAL As Double = mVALE_DESPENSA_DIARIO1 * (15 + .Item("DPEND").Total)
                    ' Monthly exempt limit: 30 days of the reference minus the EX49 already
                    ' accumulated this month, floored at zero. For example, 100 × 30 = 3000 minus
                    ' 1200 leaves 1800 still exemptable.
                    mEXENTO_IMSS = mVALE_DESPENSA_DIARIO2 * 30
                    mEXENTO_IMSS = mEXENTO_IMSS - mANUALES.Item("EX49").AcumuladoMensual
                    mEXENTO_IMSS = CDbl(IIf(mEXENTO_IMSS <= 0, 0, mEXENTO_IMSS))
                    mVALES_DESPENSA_ = 0
                    ' A captured Cap1 bypasses every company rule and the per-period ceiling. Only
                    ' the exempt split against the monthly limit applies.
                    If .Item("45").Capturado = True Then
                        If .Item("45").Cap1 <> 0 Then
                            mVALES_DESPENSA_ = .Item("45").Cap1
                        Else
                            mVALES_DESPENSA_ = 0
                        End If
                        If mVALES_DESPENSA_ > mEXENTO_IMSS Then
                            mVALESEXENTOS = mEXENTO_IMSS
                        Else
                            mVALESEXENTOS = mVALES_DESPENSA_
                        End If
                    Else
                        ' The company checks are separate If blocks, not ElseIf, so several can
                        ' run and the last match sets the amount. The first block gives every
                        ' company key outside its list a percentage of salary × days.
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            If mTRABAJADOR.ClaveCompania.Trim <> "009" And mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "002" And mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "006" Then
                                mPORCENTAJE = gPARAMS02.ValesDespensaSp
                                mVALES_DESPENSA_ = (mTRABAJADOR.SueldoDiario * mDIAS_SA) * mPORCENTAJE
                            End If
                            ' Fixed monthly amounts prorated to the days worked. For example, 135
                            ' / 30 × 15 = 67.5.
                            If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SPB" Then
                                mVALES_DESPENSA_ = (135 / mDiasMes) * mDIAS_SA
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "009" And mTRABAJADOR.TipoFactor.Trim = "SNB" Then
                                mVALES_DESPENSA_ = (350 / mDiasMes) * mDIAS_SA
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                ' Prorates by the period's own day count rather than the month's,
                                ' and counts DIASO days back in.
                                mVALES_DESPENSA_ = (gPARAMS02.ValesDespensaSc / mPERIODO.Dias) * (mDIAS_SA + .Item("DIASO").Total)
                            End If
                            ' Applies only in the month-closing period. It prorates what remains
                            ' after amounts already paid this month (annual 45 accumulation) over
                            ' the month-to-date days, including DIASO from both collections.
                            If mTRABAJADOR.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin Then
                                mVALES_DESPENSA_ = ((250 - mANUALES.Item("45").AcumuladoMensual) / mDiasMes) * (mDIAS_ACT_SA + .Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual)
                            End If
                            ' Fixed amounts at month end, depending on factor type. SPA needs at
                            ' least 21 month-to-date days, while SNA needs more than 21.
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin = True And mTRABAJADOR.TipoFactor.Trim = "SPA" And mDIAS_ACT_SA >= 21 Then
                                mVALES_DESPENSA_ = 440
                            End If
                            If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin = True And mTRABAJADOR.TipoFactor.Trim = "SNA" And mDIAS_ACT_SA > 21 Then
                                mVALES_DESPENSA_ = 470
                            End If
                            ' Prorates a fixed monthly amount over month-to-date days rather than
                            ' the period's days.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin = True Then
                                mVALES_DESPENSA_ = (530 / mDiasMes) * mDIAS_ACT_SA
                            End If
                        Else
                            ' Non-S categories: other companies use the ValesDespensaCp percentage
                            ' of salary over days plus DIASO. Company 009 uses 8% over days
                            ' without DIASO.
                            If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                                mPORCENTAJE = gPARAMS02.ValesDespensaCp
                                mVALES_DESPENSA_ = (mTRABAJADOR.SueldoDiario * (mDIAS_SA + .Item("DIASO").Total)) * mPORCENTAJE
                            ElseIf mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                mVALES_DESPENSA_ = mTRABAJADOR.SueldoDiario * 0.08 * mDIAS_SA
                            End If
                        End If
                        ' Computed amounts are first cut to the per-period ceiling and then split
                        ' against the remaining monthly exempt limit. Example: amount 2000,
                        ' ceiling 1500 and limit 1200 give Total 1500 and exempt 1200.
                        If mVALES_DESPENSA_ > mEXENTO_IMSS_ACTUAL Then
                            mVALES_DESPENSA_ = mEXENTO_IMSS_ACTUAL
                        End If
                        If mVALES_DESPENSA_ > mEXENTO_IMSS Then
                            mVALESEXENTOS = mEXENTO_IMSS
                        Else
                            mVALESEXENTOS = mVALES_DESPENSA_
                        End If
                    End If
                    ' Nothing is written when the amount is zero or negative, so 45, 49 and EX49
                    ' keep their previous values. The taxable remainder goes to PSGR; for example,
                    ' Total 1000 with 800 exempt adds 200.
                    If mVALES_DESPENSA_ > 0 Then
                        .Item("45").Total = mVALES_DESPENSA_
                        .Item("45").Exento = mVALESEXENTOS
                        .Item("49").Total = mVALESEXENTOS
                        ' EX49 receives the exempt amount; the EX49 monthly accumulation is what
                        ' reduces the exempt limit computed above.
                        .Item("EX49").Total = mVALESEXENTOS
                        .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                    End If
                End With
            Catch ex As Exception
                ' The outer With on the worker makes .Clave the worker's key, so the message
                ' identifies who failed.
                MessageBox.Show("p_45_VALES_DESPENSA_ (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Computes concept 45A as a fully taxable amount. Captured Cap1 is treated as a monthly figure
    ''' prorated to days worked, for specific company and branch keys. Non-captured amounts apply
    ''' only to company 006 category C.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mDIAS_SA As Double
        Dim mDIAS_AC_SA As Double, mSUELDO_MENSUAL As Double
        With mCONCEPTOS
            Try
                ' Reset first so that workers matching no rule end with zero rather than a stale
                ' Total.
                .Item("45A").Total = 0
                mTRABAJADOR.LoadKardexBasico()
                Dim mDiasMes As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                ' Days worked: the day concepts minus DAUS plus DIASO.
                mDIAS_SA = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                mDIAS_SA = mDIAS_SA - .Item("DAUS").Total
                mDIAS_SA = mDIAS_SA + .Item("DIASO").Total
                mDIAS_AC_SA = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mDIAS_AC_SA = mDIAS_AC_SA - mANUALES.Item("DAUS").AcumuladoMensual
                mDIAS_AC_SA = mDIAS_AC_SA + mANUALES.Item("DIASO").AcumuladoMensual
                ' Ceiling for the computed case: daily reference × days worked.
                mSUELDO_MENSUAL = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDIAS_SA
                ' For matching keys, category C divides Cap1 by 30, other categories by the
                ' calendar month's days. With Cap1 600 and 15 days, C gives 300 and a 31-day month
                ' gives about 290.32.
                If .Item("45A").Capturado = True Then
                    If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "004" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDIAS_SA
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasMes) * mDIAS_SA
                        End If
                    End If
                    ' Company 005 is prorated only for branch keys 005 and 012; other branches
                    ' stay at zero.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDIAS_SA
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasMes) * mDIAS_SA
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDIAS_SA
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasMes) * mDIAS_SA
                        End If
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Then
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * mDIAS_SA
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / mDiasMes) * mDIAS_SA
                        End If
                    End If
                    ' Company 006 category S always divides by the month's days; company 006
                    ' category C has no captured rule here.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        .Item("45A").Total = (.Item("45A").Cap1 / mDiasMes) * mDIAS_SA
                    End If
                Else
                    ' Ten percent of daily salary × days, capped at the reference × days. Salary
                    ' 500 over 15 days gives 750, below a cap of 100 × 15 = 1500.
                    If mTRABAJADOR.ClaveCompania.Trim = "006" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        mSUELDO_MENSUAL = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDIAS_SA
                        .Item("45A").Total = (mTRABAJADOR.SueldoDiario * 0.1) * mDIAS_SA
                        If .Item("45A").Total > mSUELDO_MENSUAL Then .Item("45A").Total = mSUELDO_MENSUAL
                    End If
                End If
                ' No exemption is applied, so Gravado equals Total. Nothing is added to PGR1 or
                ' PSGR here.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            Catch ex As Exception
                MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes concept 46. The first non-zero capture wins: Cap1 is days paid at 40% of daily
    ''' salary, Cap2 days at full salary, Cap3 a direct amount. For example, salary 400 with Cap1 3
    ''' gives 480.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                ' A switch value of 0 disables the concept entirely; 1 makes it fully taxable and
                ' 2 fully exempt. Any other value leaves Exento and Gravado unchanged.
                If gPARAMS02.Subsidio_Incap = 0 Then Exit Function
                ' If all three captures are zero, Total keeps whatever value it already had.
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                If gPARAMS02.Subsidio_Incap = 1 Then
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    .Item("46").Exento = .Item("46").Total
                    .Item("46").Gravado = 0
                End If
            Catch ex As Exception
                MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Concept 50 takes the first non-zero of Cap1, Cap2 and Cap3. Whatever Total then holds is
    ''' added to PGR1, the taxable base that d_51_ISPT_ projects.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mAJUSTE As Double
        With mCONCEPTOS
            Try
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                ' No exempt part, so Gravado equals Total.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            Catch ex As Exception
                MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same pattern as concept 50: the first non-zero capture becomes Total, all of it is added to
    ''' PGR1 and all of it is taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mREMBOLSOS_INFONAVIT_ As Double
        With mCONCEPTOS
            Try
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            Catch ex As Exception
                MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Copies Cap1 only when the concept is flagged as captured. No exempt split or base
    ''' accumulation is done.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("890Z").Capturado = True Then .Item("890Z").Total = .Item("890Z").Cap1
            Catch ex As Exception
                MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Deduction counterpart of 890Z: Cap1 becomes Total only when captured.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        With mCONCEPTOS
            Try
                If .Item("590Z").Capturado = True Then .Item("590Z").Total = .Item("590Z").Cap1
            Catch ex As Exception
                MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes deduction 51B with a marginal-rate method. For each source flagged with Reglamento
    ''' 86 (08A, 31, 31A), the amount is spread to a monthly increment (amount / 365 × 30.4) and
    ''' added to a 30-day salary. The tax difference divided by the increment gives a rate, which is
    ''' applied to the whole amount. Example: 3650 spreads to 304; if tax rises by 30.4, the rate is
    ''' 0.1 and the tax is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mISPT As Double
        Dim mDIAS_DEL_MES As Double
        Dim mBRUTO As Double
        Dim mANUAL As Double
        Dim mMENSUAL As Double
        Dim mBRUTO_86 As Double
        Dim mAUMENTO As Double
        Dim mPORCENTAJE As Double
        Dim mISPT_MENSUAL_AUMENTO As Double
        Dim MISPT_BRUTO As Double
        Dim mISP_ANUAL As Double
        Dim mISR_86 As Double
        Dim mISR_SS As Double
        Dim mISPT_ANUAL As Double
        Dim mSUELDO_MENSUAL As Double
        Dim mISR_CONCEPTOS As Double
        Dim mISR_ANUAL_SALARIOS As Double
        Dim mISR_MENSUAL As Double

        Dim ISR_IMPUESTOSs As New CLS_IMPUESTOS
        Dim ISR_BRUTOm_IMPUESTOSs As New CLS_IMPUESTOS
        Dim impuestos As New CLS_IMPUESTOS
        With mCONCEPTOS
            Try
                With mPERIODO
                    mDIAS_DEL_MES = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                End With
                mSUELDO_MENSUAL = mTRABAJADOR.SueldoDiario * 30

                mANUAL = 0
                mMENSUAL = 0

                ' Tax on the plain 30-day salary is computed once. Its ISPT is the baseline
                ' subtracted in every branch below.
                ISR_IMPUESTOSs.CalculoReglamento113SinSubsEmp_(mSUELDO_MENSUAL)

                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    '70 PTU
                    If .Item("08A").Reglamento = 86 Then
                        ' The 08A result is assigned to mMENSUAL, while the 31 and 31A results
                        ' accumulate into mANUAL. Both are summed at the end.
                        mBRUTO_86 = .Item("08A").Total
                        mAUMENTO = (mBRUTO_86 / 365) * 30.4
                        mBRUTO = mSUELDO_MENSUAL + (mAUMENTO)
                        ' The same tax object is recalculated for each source, and its ISPT is
                        ' read right after each call before the next overwrite.
                        ISR_BRUTOm_IMPUESTOSs.CalculoReglamento113SinSubsEmp_(mBRUTO)
                        mISR_ANUAL_SALARIOS = ISR_BRUTOm_IMPUESTOSs.ISPT - ISR_IMPUESTOSs.ISPT

                        ' This guard avoids dividing by zero when the source amount is zero.
                        If mAUMENTO <> 0 Then
                            mPORCENTAJE = mISR_ANUAL_SALARIOS / mAUMENTO
                            mMENSUAL = (mBRUTO_86 * mPORCENTAJE)
                        Else
                            mMENSUAL = 0
                        End If
                    Else
                        mMENSUAL = 0
                    End If

                    '31 Aguinaldo
                    If .Item("31").Reglamento = 86 Then
                        ' Only the taxable part of 31 is used, meaning Total minus its exempt
                        ' EX31.
                        mBRUTO_86 = .Item("31").Total - .Item("EX31").Total
                        mAUMENTO = (mBRUTO_86 / 365) * 30.4
                        mBRUTO = mSUELDO_MENSUAL + (mAUMENTO)
                        ISR_BRUTOm_IMPUESTOSs.CalculoReglamento113SinSubsEmp_(mBRUTO)
                        mISR_ANUAL_SALARIOS = ISR_BRUTOm_IMPUESTOSs.ISPT - ISR_IMPUESTOSs.ISPT

                        If mAUMENTO <> 0 Then
                            mPORCENTAJE = mISR_ANUAL_SALARIOS / mAUMENTO
                            mANUAL += (mBRUTO_86 * mPORCENTAJE)
                        Else
                            mANUAL += 0
                        End If
                    Else
                        mANUAL += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        mBRUTO_86 = .Item("31A").Total
                        mAUMENTO = (mBRUTO_86 / 365) * 30.4
                        mBRUTO = mSUELDO_MENSUAL + (mAUMENTO)
                        ISR_BRUTOm_IMPUESTOSs.CalculoReglamento113SinSubsEmp_(mBRUTO)
                        mISR_ANUAL_SALARIOS = ISR_BRUTOm_IMPUESTOSs.ISPT - ISR_IMPUESTOSs.ISPT

                        If mAUMENTO <> 0 Then
                            mPORCENTAJE = mISR_ANUAL_SALARIOS / mAUMENTO
                            mANUAL += (mBRUTO_86 * mPORCENTAJE)
                        Else
                            mANUAL += 0
                        End If
                    Else
                        mANUAL += 0
                    End If
                    ' A negative combined result is floored at zero. A captured 51B skips all of
                    ' this and takes Cap1.
                    .Item("51B").Total = mANUAL + mMENSUAL
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Delegates wholly to CalculaISRNominaSegunTabla. Being Overridable, a derived formula class
    ''' can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the period's taxable base (PGR1 + PSGR) to a monthly figure and looks up the tax
    ''' brackets. It prorates the tax (IMP1) and credit (CRED) back to the days worked, then nets
    ''' them into 51 (payable) or 51A (negative). At month end, it uses accumulated values instead
    ''' of projection and may reverse negative tax into 800.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim MLimiteInferior As Double
        Dim MCuotaFija As Double
        Dim MExcedente As Double
        Dim MISPT_MENSUAL As Double
        Dim MISPT_PROYECTADO As Double
        Dim MISPT_ANUAL As Double
        Dim mDIAS_ACT_SA As Double, mBRUTO_PROY As Double, MDifImpDevse As Double
        With mTRABAJADOR
            Try
                With mCONCEPTOS
                    ' Number of days the base is projected to, from global parameters.
                    Dim mDIAS_CALCULOISR As Double = gPARAMS02.DiasProyecta

                    ' This day count includes DIASC and subtracts DAUS without adding DIASO,
                    ' unlike the voucher formulas.
                    mDIAS_ACT_SA = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                    mDIAS_ACT_SA = mDIAS_ACT_SA - .Item("DAUS").Total
                    Dim mDIAS_AC_SA As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                    mDIAS_AC_SA = mDIAS_AC_SA - mANUALES.Item("DAUS").AcumuladoMensual

                    ' With no taxable earnings, IMP1, SUBS and CRED are all zeroed.
                    If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                        ' At month end, the base is the month's real accumulated plus current
                        ' taxable amounts with no scaling. Otherwise it is scaled by current days.
                        ' Example: 5000 over 15 days with 30.4 projection days gives 10133.33.
                        ' Zero days give a base of zero.
                        If mPERIODO.IsMesFin Then
                            mBRUTO_PROY = IIf(mDIAS_ACT_SA > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                        Else
                            mBRUTO_PROY = IIf(mDIAS_ACT_SA > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / mDIAS_ACT_SA * mDIAS_CALCULOISR, 0)

                        End If

                        ' A captured PGR1 replaces both the PGR1 total and the base that is looked
                        ' up.
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mBRUTO_PROY = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            mBRUTO_PROY = .Item("PGR1").Total
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            mBRUTO_PROY = .Item("PGR1").Total
                        End If

                        Dim TablaISR113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBRUTO_PROY) 'ISR SIN SUBSIDIO
                        Dim TablaISR114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBRUTO_PROY) 'SUBSIDIO
                        Dim TablaISR115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBRUTO_PROY) 'SUBSIDIO
                        MLimiteInferior = TablaISR113.LimiteInferior
                        MCuotaFija = TablaISR113.CuotaFija
                        MExcedente = TablaISR113.Excedente / 100
                        ' Bracket formula: (base - lower limit) × rate + fixed fee. The table rate
                        ' is stored as a percentage. Example: base 10000, limit 7000, rate 20 and
                        ' fee 500 give 3000 × 0.2 + 500 = 1100.
                        MISPT_MENSUAL = ((mBRUTO_PROY - MLimiteInferior) * MExcedente) + MCuotaFija

                        ' At month end, tax already withheld this month is subtracted. Otherwise
                        ' the monthly tax is prorated back to current days, for example 1100 /
                        ' 30.4 × 15 ≈ 542.76.
                        If mPERIODO.IsMesFin Then
                            MISPT_MENSUAL -= mANUALES.Item("IMP1").AcumuladoMensual
                        Else
                            MISPT_MENSUAL = (MISPT_MENSUAL / mDIAS_CALCULOISR * mDIAS_ACT_SA)
                        End If
                        .Item("IMP1").Total = MISPT_MENSUAL


                        If .Item("IMP1").Capturado = True Then .Item("IMP1").Total = .Item("IMP1").Cap1

                        .Item("SUBS").Total = 0

                        ' The credit is the fixed amount of the bracket found in table 115. At
                        ' month end, it subtracts credit already applied and prorates by period
                        ' days. Otherwise it is prorated like IMP1.
                        MISPT_ANUAL = TablaISR115.CuotaFija
                        If mPERIODO.IsMesFin Then
                            MISPT_ANUAL -= mANUALES.Item("CRED").AcumuladoMensual
                            MISPT_ANUAL = (MISPT_ANUAL / mPERIODO.Dias * mDIAS_ACT_SA)
                        Else
                            MISPT_ANUAL = (MISPT_ANUAL / mDIAS_CALCULOISR * mDIAS_ACT_SA)
                        End If
                        .Item("CRED").Total = MISPT_ANUAL

                        If .Item("CRED").Capturado = True Then .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If

                    ' A positive net goes to 51 and a negative net to 51A as a negative value. An
                    ' exact zero leaves both entries untouched.
                    MDifImpDevse = .Item("IMP1").Total - .Item("CRED").Total

                    If MDifImpDevse > 0 Then
                        .Item("51").Total = MDifImpDevse
                        .Item("51A").Total = 0
                    ElseIf MDifImpDevse < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = MDifImpDevse
                    End If

                    ' Month-end readjustment. Days here combine current and accumulated values and
                    ' subtract DINCAP as an absolute value, since it may be stored negative.
                    If mPERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                        Dim mDiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mDIAS_ACT_SA_REAJ As Double = 0

                        mDIAS_ACT_SA_REAJ += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        mDIAS_ACT_SA_REAJ -= (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))

                        mDIAS_ACT_SA_REAJ += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                        mDIAS_ACT_SA_REAJ -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))
                        ' When refunds apply and the month's tax came out negative, the reversed
                        ' amount goes to 800 and 51A becomes the credit prorated to month-to-date
                        ' days. Example: credit 300 over a 30-day month and 15 days gives 51A =
                        ' -150.
                        If mTRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = ((.Item("CRED").Total / mDiasMes) * mDIAS_ACT_SA_REAJ) * -1
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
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

                    ' Captured 51 and 51A override everything above and are checked last. If both
                    ' are captured, 51A wins because its block runs second.
                    If .Item("51").Capturado = True Then
                        .Item("51").Total = .Item("51").Cap1
                        .Item("51A").Total = 0
                    End If

                    If .Item("51A").Capturado = True Then
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("51A").Cap1
                    End If
                End With
            Catch ex As Exception
                ' The outer With on the worker supplies .Clave for the message.
                MessageBox.Show("d_51_ISR_ (" & .Clave.Trim & "): " & ex.Message)
            End Try
        End With
    End Function
#End Region

End Class
