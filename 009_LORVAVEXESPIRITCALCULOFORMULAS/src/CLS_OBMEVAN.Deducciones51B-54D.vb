' Computes payroll deduction concepts in a shared concept collection keyed by code strings,
' writing each concept's Total and, for many, clearing Exento and Gravado. Most methods follow one
' pattern: when the concept was captured, its first captured amount becomes the Total. A few
' derive a Total from other concepts instead, so call order matters. 01A must be final before 51G
' and 51J, 51J before 51F, 45 before an uncaptured 53, and 42 before an uncaptured 54. The IMSS
' method combines the worker's integrated salary, the newest row of the IMSS rate table and the
' period's day counters, and also writes 52A. Every method catches any exception, shows its own
' name and the message in a message box, and returns, leaving any concepts already written in
' place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Data.SqlClient
Imports Minetra.ClassDatos
Imports Minetra.FuncionesGlobales
Imports Minetra.AppConfig
Partial Public Class CLS_OBMEVAN
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "Formulas"

    ''' <summary>
    ''' Unlike d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_, this does not check Capturado. It takes the first
    ''' nonzero of Cap1, Cap2 and Cap3 as the Total of 51E. If all three are zero, Total keeps
    ''' whatever value it already had, and Exento and Gravado are not touched.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                              , ByVal mPERIODO As CLS_PERIODO _
                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                              , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                              )
        Try
            With mCONCEPTOS
                ' Priority order: Cap1 wins even when Cap2 or Cap3 is also set. For example, Cap1
                ' = 0, Cap2 = 50 and Cap3 = 80 gives a Total of 50.
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            ' Swallowing the exception lets the rest of the calculation continue, so 51E may be
            ' left unchanged after the message.
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only deduction: when 51B is captured, Cap1 becomes the Total; otherwise the
    ''' existing Total stays.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                             )
        Try
            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If
                ' Exento and Gravado are cleared on every call, captured or not, so 51B never
                ' carries an exempt or taxable portion out of this method.
                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern as 51B, applied to 51C. Cap1 becomes the Total when captured, and
    ''' the exempt and taxable parts are always zeroed.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            )
        Try
            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If
                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern for 51D. An uncaptured 51D keeps its prior Total, but its Exento
    ''' and Gravado are reset to 0.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                             , ByVal mPERIODO As CLS_PERIODO _
                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                             )
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If
                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes to the same 51E concept as d_51E_ComplementoSubsidioEmpleo. If both run, the later
    ''' call decides the Total. This one also zeroes Exento and Gravado, which the other does not.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                           )
        Try
            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If
                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives 51G from the 01A Total at a flat 10 percent, with no captured override. For example,
    ''' 01A = 1000 gives 51G = 100.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                         )


        Try
            With mCONCEPTOS
                Dim mvalor As Double = 0
                ' 01A must already hold its final Total for this period, or the deduction is
                ' computed from a stale or zero amount.
                mvalor = .Item("01A").Total * 0.1
                .Item("51G").Total = mvalor

            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pattern for 51H. Cap1 becomes the Total when captured, and the exempt and
    ''' taxable parts are always zeroed.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            )
        Try
            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If
                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pattern for 51I, with Exento and Gravado cleared on every call.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            )
        Try
            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If
                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51J is not captured, it is computed from 01A as a negative 16 percent. 51F reads this
    ''' Total, so this method must run before d_51F_IVA_RETENIDO_.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                            , ByVal mPERIODO As CLS_PERIODO _
                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                            , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                            , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                            )


        Try
            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    ' The factor of -1 stores the amount as negative. For example, 01A = 1000
                    ' gives 51J = -160.
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If
                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When 51F is not captured, it is computed as two thirds of 51J with the sign flipped back.
    ''' This only gives a current figure if 51J was already calculated in this pass.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                           )
        Try
            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    ' Worked example: 51J = -160 gives (-160 / 3 * 2) * -1 = 106.67. Because 51J
                    ' is stored negative, 51F comes out positive.
                    .Item("51F").Total = (.Item("51J").Total / 3 * 2) * -1
                End If
                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the IMSS employee deduction 52 and its capped part 52A. A captured 52 uses the
    ''' first nonzero captured amount. Otherwise the method zeroes 52 for salaries below a minimum
    ''' threshold. Above it, the method sums five components. Each component is the integrated daily
    ''' salary, or a capped salary base, times a percentage rate from the newest dbPORCIMSS row,
    ''' times a count of days.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                           )
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            ' AplicaUma = "SI" on concept 52 switches the daily reference from the minimum wage to
            ' the daily UMA. SalarioMin below is computed the same way and is the value that feeds
            ' the excess and cap calculations.
            Dim UMA As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SalarioMin As Double = IIf(mCONCEPTOS.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' The number of days in the calendar month of the period's start date. For example, a
            ' period starting in January gives 31. It only matters in the 31-day test for the
            ' extra day below.
            Dim mDias_Mes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim acumuladoImss As Integer

            Dim Aumento_Sueldo_Base As Integer

            acumuladoImss = mANUALES("DAUS").AcumuladoMensual
            acumuladoImss = acumuladoImss - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)

            If Aumento_Sueldo_Base >= 7 Then
                acumuladoImss = acumuladoImss - 7
            Else
                acumuladoImss = 0
            End If

            '03072014    
            ' Cambio al reves respecto a la validacion anterior - correccion 14072014

            Dim acumuladoImss1 As Integer
            ' Absence days in this period not covered by the incapacity and absence counters: DAUS
            ' minus DINCAP, DIASM and DIAST. For example, DAUS 3 and DINCAP 2 give 1. This count
            ' is subtracted again in Dias_Imss1 and Dias_Imss_SinBajaIMSS.
            acumuladoImss1 = mCONCEPTOS("DAUS").Total
            acumuladoImss1 = acumuladoImss1 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)

            Dim acum_Imss_Mayor7dias As Integer
            acum_Imss_Mayor7dias = acumuladoImss + acumuladoImss1

            acum_Imss_Mayor7dias = IIf(acum_Imss_Mayor7dias < 0, 0, acum_Imss_Mayor7dias)

            Dim Dias_Imss As Integer
            ' The base day count for the period: valid days (DVIG) plus pending days (DPEND).
            Dias_Imss = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total

            Dim DiasParaElPagoDeCentianLME As Integer = 0
            ' Adds one day only when all five conditions hold: a 31-day month, a category starting
            ' with Q, the last period of the month, a worker type starting with C, and the
            ' PagoConfianza parameter switched on. VB's And evaluates every operand, so
            ' TipoTrabajador.Trim runs even when an earlier test is false.
            If mDias_Mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                DiasParaElPagoDeCentianLME = 1
            End If

            mCONCEPTO = mCONCEPTOS("52") 'Cálculo IMSS

            Dim mCPT As Double
            Dim mPDT As Double
            Dim mCRPT As Double
            Dim mIVST As Integer
            Dim mCVT As Double
            Dim mCVST As Integer = 0
            Dim mIVT As Double = 0
            Dim mSBC_MES As Double

            Dim Dias_Imss1 As Integer
            ' 22032011
            Dim Dias_Imss_SinBajaIMSS As Integer

            Dim Dias_Imss2 As Integer
            Dim Dias_Imss3 As Integer
            '30072020
            Dim Dias_ImssSinBajaIMSS As Integer

            'Validacion para el total de regreso de la variable Dias_Imss - Nuevas
            Dias_Imss3 = Dias_Imss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + DiasParaElPagoDeCentianLME
            Dias_ImssSinBajaIMSS = Dias_Imss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + DiasParaElPagoDeCentianLME
            Dias_Imss2 = Dias_Imss - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + DiasParaElPagoDeCentianLME
            Dias_Imss1 = Dias_Imss - acumuladoImss1 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + DiasParaElPagoDeCentianLME
            Dias_Imss_SinBajaIMSS = Dias_Imss - acumuladoImss1 - (mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total) + DiasParaElPagoDeCentianLME

            ' Each count is clamped at zero, so heavy absences give a zero component rather than a
            ' negative charge.
            Dias_Imss3 = IIf(Dias_Imss3 < 0, 0, Dias_Imss3)
            Dias_ImssSinBajaIMSS = IIf(Dias_ImssSinBajaIMSS < 0, 0, Dias_ImssSinBajaIMSS)
            Dias_Imss2 = IIf(Dias_Imss2 < 0, 0, Dias_Imss2)
            Dias_Imss1 = IIf(Dias_Imss1 < 0, 0, Dias_Imss1)
            Dias_Imss_SinBajaIMSS = IIf(Dias_Imss_SinBajaIMSS < 0, 0, Dias_Imss_SinBajaIMSS)

            ' In the captured branch, the first nonzero of Cap1, Cap2 and Cap3 becomes the Total,
            ' and all zero gives 0. Only a Cap1 amount is also added to the DNOM Total. This
            ' branch leaves 52A untouched.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then

                    mCONCEPTO.Total = mCONCEPTO.Cap1
                    With mCONCEPTOS.Item("DNOM")
                        ' This adds to DNOM's existing Total, so running the method twice on the
                        ' same collection adds Cap1 twice.
                        .Total += mCONCEPTO.Cap1
                    End With
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If

            Else

                ' The threshold always uses SalarioMinimoDf, even when AplicaUma selects the UMA
                ' elsewhere. For example, a minimum of 100 gives a cutoff of 104.52. Below it, 52
                ' is set to 0 and the method exits before 52A is written.
                If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS("52").Total = 0
                    Exit Function
                Else

                    ' calculo de sdi
                    Dim BM_MONTO_SIN_VACACIONES As Double = 0.0
                    Dim FactorDeIntegracion As Double = 0.0

                    BM_MONTO_SIN_VACACIONES = (mCONCEPTOS("DVAC").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total) * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total
                    FactorDeIntegracion = BM_MONTO_SIN_VACACIONES / 365
                    FactorDeIntegracion = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / Dias_Imss

                    'Validaciones IMSS - Calculo IMSS
                    mSBC_MES = mTRABAJADOR.SueldoIntegrado

                    Dim Ar_TablaImss As DataRow()
                    Dim dr As DataRow

                    ' Sorting FECHA descending and taking the first row selects the most recent
                    ' rate set dated at or before now. If no row qualifies, every rate stays 0 and
                    ' each component, and so the total, comes out 0.
                    Ar_TablaImss = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & CStr(Now) & "'", "FECHA DESC")
                    If Ar_TablaImss.Length > 0 Then
                        dr = Ar_TablaImss(0)
                        ' A DBNull column falls back to 0. mIVST and mCVST are Integer, so a
                        ' fractional table value for them is rounded on assignment.
                        mCPT = IIf(Not IsDBNull(dr("cpt")), dr("cpt"), 0)
                        mPDT = IIf(Not IsDBNull(dr("pdt")), dr("pdt"), 0)
                        mCRPT = IIf(Not IsDBNull(dr("crpt")), dr("crpt"), 0)
                        mIVT = IIf(Not IsDBNull(dr("ivt")), dr("ivt"), 0)
                        mCVT = IIf(Not IsDBNull(dr("cvt")), dr("cvt"), 0)
                        mCVST = IIf(Not IsDBNull(dr("cvst")), dr("cvst"), 0)
                        mIVST = IIf(Not IsDBNull(dr("ivst")), dr("ivst"), 0)
                    End If


                    'Determina dias reales
                    Dim mDiasDelMes As Integer = mCONCEPTOS("DNOM").Total 'Dias del Mes
                    Dim mDiasReales As Integer = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total 'Dias Reales
                    If mPERIODO.Categoria = "QUINCENAL" And mDiasReales >= 15 Then 'Cuando es la ultima nomina y tiene mas de 15 dias de incapacidad
                        mDiasDelMes = mDiasDelMes - DiasParaElPagoDeCentianLME '30072020
                    End If

                    'Verifica dias de incapacidad,ausentismos
                    Dim Dias_Gravados As Integer = mCONCEPTOS("DAUS").Total - mDiasReales 'Dias Faltantes de Pago

                    'Validando variables 
                    mDiasDelMes = IIf(mDiasDelMes <= 0, 0, mDiasDelMes)
                    mDiasReales = IIf(mDiasReales <= 0, 0, mDiasReales)
                    Dias_Gravados = IIf(Dias_Gravados <= 0, 0, Dias_Gravados)

                    If mDiasDelMes < (mDiasReales + Dias_Gravados) Then
                        mDiasReales = 0
                    End If

                    'Calculo cpt
                    Dim mEXED As Double = (mSBC_MES - (SalarioMin * 3)) * (mCPT / 100) * Dias_Imss3
                    If mEXED < 0 Then
                        mEXED = 0
                    End If

                    'Calculo pdt
                    Dim mCPD As Double = mSBC_MES * (mPDT / 100) * Dias_ImssSinBajaIMSS
                    'Calculo crpt
                    Dim mRT As Double = mSBC_MES * (mCRPT / 100) * Dias_Imss2

                    'Calculo ivst
                    Dim mGMPRE As Double
                    ' The base is capped at mIVST times the reference wage. Example: mIVST 25 and
                    ' reference 100 give a cap of 2500. An SDI of 3000 is charged on 2500, and an
                    ' SDI of 2000 is charged on 2000. The days come from Dias_Imss1, which
                    ' excludes the extra uncovered absences.
                    If mTRABAJADOR.SueldoIntegrado >= mIVST * SalarioMin Then
                        mGMPRE = SalarioMin * mIVST * (mIVT / 100) * Dias_Imss1
                    Else
                        mGMPRE = mTRABAJADOR.SueldoIntegrado * (mIVT / 100) * Dias_Imss1
                    End If

                    'Calculo cvst
                    Dim mIVS As Double
                    ' Same cap rule using mCVST and the cvt rate, applied over
                    ' Dias_Imss_SinBajaIMSS. Because mCVST defaults to 0 when no table row is
                    ' found, the cap then becomes 0 and the component is 0.
                    If mTRABAJADOR.SueldoIntegrado >= mCVST * SalarioMin Then
                        mIVS = SalarioMin * mCVST * (mCVT / 100) * Dias_Imss_SinBajaIMSS
                    Else
                        mIVS = mTRABAJADOR.SueldoIntegrado * (mCVT / 100) * Dias_Imss_SinBajaIMSS
                    End If

                    If mEXED < 0 Then
                        mEXED = 0
                    End If

                    ' 52 is the sum of all five components. 52A receives only the two capped
                    ' components. A later call to d_52A_IMSS_CESENTIA_VEJEZ_ with 52A captured
                    ' replaces that value with Cap1.
                    mCONCEPTOS("52").Total = mEXED + mCPD + mRT + mGMPRE + mIVS
                    mCONCEPTOS("52A").Total = mGMPRE + mIVS

                End If
            End If ' cierre capturado

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pattern for 52A. Since d_52_Imss writes 52A when 52 is computed, whichever of
    ''' the two runs last sets its Total when 52A is captured. Exento and Gravado are always zeroed
    ''' here.
    ''' </summary>
    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                           )
        Try
            With mCONCEPTOS
                If .Item("52A").Capturado Then
                    .Item("52A").Total = .Item("52A").Cap1
                End If
                .Item("52A").Exento = 0
                .Item("52A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pattern for 52D, with the exempt and taxable parts always cleared.
    ''' </summary>
    Public Function d_52D_DEVOLUCION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                          )
        Try
            With mCONCEPTOS
                If .Item("52D").Capturado Then
                    .Item("52D").Total = .Item("52D").Cap1
                End If
                .Item("52D").Exento = 0
                .Item("52D").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Keeps 53 and 45 equal in both directions. A captured Cap1 is written to both 53 and 45,
    ''' which overwrites 45. Otherwise 53 copies 45, so 45 must be calculated first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only pattern for 53A, with Exento and Gravado reset on every call.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                           , ByVal mPERIODO As CLS_PERIODO _
                           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                           , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                           , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                           )
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only: Cap1 becomes the Total of 53B when captured. Otherwise nothing is written,
    ''' and the exempt and taxable parts are left as they are.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only: 53C takes Cap1 when captured and is otherwise left untouched, including its
    ''' exempt and taxable parts.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                          , ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                          )
        Try
            With mCONCEPTOS

                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only: 53D takes Cap1 when captured. Unlike 53, it is not linked to concept 45.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                         , ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                         )
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The parameter order here is the concept collection, then balances, then annual concepts,
    ''' which differs from the other methods. 54 and 54A are always set together. A captured nonzero
    ''' Cap1 goes to both. A captured zero Cap1 leaves both unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                   , ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                   , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   )
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then 'Si se capturo 
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1 ' 27OCT2011
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture, both concepts mirror 42, so 42 must already be final for
                    ' the period.
                    .Item("54").Total = .Item("42").Total  ' Si existe Anterior regresa actividad 
                    .Item("54A").Total = .Item("42").Total  ' Si existe Anterior regresa actividad 
                    ' For payroll type 6, both concepts are zeroed after the copy from 42. A
                    ' captured Cap1 is not affected by this, because the check sits only in the
                    ' uncaptured branch.
                    If mPERIODO.TipoNomina = 6 Then
                        .Item("54").Total = 0
                        .Item("54A").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only: 54D takes Cap1 when captured. It is independent of 54 and 54A, and it is
    ''' otherwise left untouched.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                   , ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                   )
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado Then 'Si se capturo 
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


#End Region 'FUNCIONES



End Class
