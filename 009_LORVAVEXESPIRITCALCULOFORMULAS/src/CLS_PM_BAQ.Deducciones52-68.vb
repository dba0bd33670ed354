' Computes payroll deduction concepts 52 through 68 for one worker and one period by writing
' Total, and in places Saldo, Exento or Gravado, into entries of the shared concepts collection
' passed in. Most functions first check the entry's Capturado flag and, when it is set, use the
' captured Cap1 or Cap2 value instead of the formula. Several formulas read totals that other
' concepts must already hold: d_54 reads 42, d_55 reads 51, 51A, 51B, 51C and 52, and d_66 reads
' 56. The caller therefore has to run those concepts first. Rates and limits come from the global
' gPARAMS02 and from global DataTables. No function has a Return statement. Any exception is shown
' in a message box and swallowed, so totals written before the failure stay in place.
Imports LORVAVEX.ESPIRIT.DAL
Imports System.Windows.Forms

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills concept 52 from IMSS rate percentages applied to the worker's integrated salary over
    ''' net day counts. If the daily wage is below about 1.0452 minimum wages, the amount moves to
    ''' concept CUOO instead.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The base unit is the daily UMA when concept 52 has AplicaUma set to "SI", and
            ' otherwise the minimum wage parameter.
            Dim mUMA As Double = IIf(mC("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiarioMinimo As Double = IIf(mC("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Days in the month of the period's start date. For example, a period starting in a
            ' January gives 31, which can enable the extra confidence day below.
            Dim mDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            Dim DU As Integer
            Dim daysIMSS As Integer

            ' Monthly accumulated DAUS days, less the accumulated DINCAP, DIASM and DIAST days.
            ' Only the excess over 7 survives: 10 days with 1 netted out gives 9, then 2; a net of
            ' 5 gives 0.
            DU = mA("DAUS").AcumuladoMensual
            DU = DU - (mA("DINCAP").AcumuladoMensual + mA("DIASM").AcumuladoMensual + mA("DIAST").AcumuladoMensual)
            daysIMSS = DU
            If daysIMSS >= 7 Then
                DU = DU - 7
            Else
                DU = 0
            End If

            ' DAUS days of the current period net of the same three counts. This reduces the day
            ' bases of the two capped contributions further down.
            Dim DU_IMSS As Integer = mC("DAUS").Total
            DU_IMSS = DU_IMSS - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)

            Dim TDU_IMSS As Integer = DU + DU_IMSS
            TDU_IMSS = IIf(TDU_IMSS < 0, 0, TDU_IMSS)

            ' Total paid days in the period, summed from six day-count concepts.
            Dim TDL As Integer = mC("DVIG").Total + mC("DPEND").Total + mC("DVAC").Total + mC("SEPD").Total + mC("DVAA").Total + mC("SEPVA").Total


            Dim d_30ConfianzaMes As Integer = 0
            ' Adds one day when every condition holds: a 31-day month, a period category starting
            ' with Q or M, the month-end period, worker category factor "C", and PagoConfianza
            ' enabled.
            If mDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                d_30ConfianzaMes = 1
            End If

            Dim mCon As CLS_CONCEPTO = mC("52")
            TDL = TDL + d_30ConfianzaMes

            ' The three uncapped bases hold the same value. The two "C" bases also subtract
            ' DU_IMSS. For example, TDL 15, DU_IMSS 2 and netted counts of 1 give 14 and 12. Each
            ' base is clamped to zero just below.
            Dim DL_N_ As Integer = TDL - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            Dim DL_ES_ As Integer = TDL - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            Dim DL_EE_ As Integer = TDL - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)

            Dim DL_N_C As Integer = TDL - DU_IMSS - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)
            Dim DL_ES_C As Integer = TDL - DU_IMSS - (mC("DINCAP").Total + mC("DIASM").Total + mC("DIAST").Total)


            DL_N_ = IIf(DL_N_ < 0, 0, DL_N_)
            DL_ES_ = IIf(DL_ES_ < 0, 0, DL_ES_)
            DL_EE_ = IIf(DL_EE_ < 0, 0, DL_EE_)

            DL_N_C = IIf(DL_N_C < 0, 0, DL_N_C)
            DL_ES_C = IIf(DL_ES_C < 0, 0, DL_ES_C)

            ' A captured amount replaces the whole formula and exits early. In that case 52A and
            ' CUOO are left untouched.
            If mCon.Capturado Then
                mC("52").Total = mCon.Cap1
                Exit Function
            End If
            Dim PDH As Double = ((mC("DVAC").Total + mC("DVAA").Total + mC("SEPVA").Total) * mC("21").Total + mC("30").Total) / 365
            Dim PDA As Double = (mC("10").Total + mC("19").Total + mC("18").Total + mC("17").Total + mC("45").Total) / TDL 'Porcentaje de Aguinaldo

            Dim d_SUELDO As Double = mT.SueldoIntegrado

            Dim PORCENTAJES_IMSS_rw() As DataRow

            ' Takes the rate row with the latest FECHA not after the current time, since the rows
            ' are sorted descending and only element 0 is read. With no such row every rate and
            ' multiple stays 0, and every contribution below comes out 0.
            PORCENTAJES_IMSS_rw = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            Dim ENF_MAT_CPT_P_PAT As Double
            Dim ENF_MAT_PDT_P_PAT As Double
            Dim ENF_MAT_CR_PAT As Double
            Dim ENF_MAT_IVT_P_OBR As Double
            Dim ENF_MAT_CVT_P_OBR As Double
            Dim SMDFAVTOPROTEGER As Integer
            Dim ImpareVecesSMDF As Integer

            If PORCENTAJES_IMSS_rw.Length > 0 Then
                Dim rw As DataRow = PORCENTAJES_IMSS_rw(0)
                ' DBNull columns fall back to 0.
                ENF_MAT_CPT_P_PAT = IIf(Not IsDBNull(rw("cpt")), rw("cpt"), 0)
                ENF_MAT_PDT_P_PAT = IIf(Not IsDBNull(rw("pdt")), rw("pdt"), 0)
                ENF_MAT_CR_PAT = IIf(Not IsDBNull(rw("crpt")), rw("crpt"), 0)
                ENF_MAT_IVT_P_OBR = IIf(Not IsDBNull(rw("ivt")), rw("ivt"), 0)
                ENF_MAT_CVT_P_OBR = IIf(Not IsDBNull(rw("cvt")), rw("cvt"), 0)
                SMDFAVTOPROTEGER = IIf(Not IsDBNull(rw("cvst")), rw("cvst"), 0)
                ImpareVecesSMDF = IIf(Not IsDBNull(rw("ivst")), rw("ivst"), 0)
            End If

            'C11 ES_P_PAT
            '(SUELDO_INTEGRADO-(SMDF_MENSUAL * 3)) * %S_P_PAT * DIAS_DE_DENSIDAD
            Dim D11_ES_P_PAT As Double = (d_SUELDO - (mUMA * 3)) * (ENF_MAT_CPT_P_PAT / 100) * DL_N_
            If D11_ES_P_PAT < 0 Then D11_ES_P_PAT = 0

            'E11 I_V_CV_P_PAT
            Dim E11_I_V_CV_P_PAT As Double = d_SUELDO * (ENF_MAT_PDT_P_PAT / 100) * DL_ES_

            'F11 G_INV_VIDA_P_PAT_COMPLEMENTARIO
            Dim F11_G_INV_VIDA_P_PAT_COMPLEMENTARIO As Double = (d_SUELDO * (ENF_MAT_CR_PAT / 100)) * DL_EE_

            'D11 I_V_CV_RI_V
            Dim D11_I_V_CV_RI_V As Double
            ' The salary base is capped at ImpareVecesSMDF base units. With a multiple of 25 and a
            ' unit of 100, a salary of 3000 is charged on 2500, while 2000 is charged as is.
            If mT.SueldoIntegrado >= ImpareVecesSMDF * mUMA Then
                D11_I_V_CV_RI_V = (mUMA * ImpareVecesSMDF) * (ENF_MAT_IVT_P_OBR / 100) * DL_N_C
            Else
                D11_I_V_CV_RI_V = mT.SueldoIntegrado * (ENF_MAT_IVT_P_OBR / 100) * DL_N_C
            End If

            'E11 CV_RCV

            Dim E11_CV_RCV As Double
            ' Same cap logic using the SMDFAVTOPROTEGER multiple and the cvt rate over the DL_ES_C
            ' days.
            If mT.SueldoIntegrado >= SMDFAVTOPROTEGER * mUMA Then
                E11_CV_RCV = (mUMA * SMDFAVTOPROTEGER) * (ENF_MAT_CVT_P_OBR / 100) * DL_ES_C
            Else
                E11_CV_RCV = mT.SueldoIntegrado * (ENF_MAT_CVT_P_OBR / 100) * DL_ES_C
            End If


            '-------------------------------------

            If D11_ES_P_PAT < 0 Then D11_ES_P_PAT = 0

            ' Concept 52 is the sum of the five contributions.
            mC("52").Total = D11_ES_P_PAT + E11_I_V_CV_P_PAT + F11_G_INV_VIDA_P_PAT_COMPLEMENTARIO + D11_I_V_CV_RI_V + E11_CV_RCV
            ' Threshold example: a minimum wage of 200 gives 209.04. A daily wage below that
            ' zeroes 52 and 52A and puts the same sum into CUOO.
            If mT.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                mC("52").Total = 0
                mC("52A").Total = 0
                mC("CUOO").Total = D11_ES_P_PAT + E11_I_V_CV_P_PAT + F11_G_INV_VIDA_P_PAT_COMPLEMENTARIO + D11_I_V_CV_RI_V + E11_CV_RCV
            End If


        Catch ex As Exception
            ' Reports the failure and continues. Concept 52 keeps whatever Total it had before the
            ' error.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 53A only takes a captured Cap1; otherwise its Total is left as received.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                ' Exento and Gravado are zeroed on every call, whether or not a value was
                ' captured.
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concepts 54 and 54A always receive the same amount: captured Cap1, or otherwise concept 42's
    ''' Total, so 42 must be computed first.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                Else
                    If .Item("54").Capturado Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    Else
                        .Item("54").Total = .Item("42").Total
                        .Item("54A").Total = .Item("42").Total
                        ' Balances are copied only when the balance collection holds an entry for
                        ' the code; otherwise the existing Saldo stays.
                        If Not mSALDOS("54") Is Nothing Then .Item("54").Saldo = mSALDOS("54").Saldo
                        If Not mSALDOS("54A") Is Nothing Then .Item("54A").Saldo = mSALDOS("54A").Saldo
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 55 is either the captured Cap1 or the result of
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia fed with totals from other concepts.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mP As CLS_PERIODO = mPERIODO
            If mC("55").Capturado Then
                mC("55").Total = mC("55").Cap1
            Else
                ' Sum of the 51, 51B and 51C totals, passed as one deduction figure. 51A, 52 and
                ' NOGR are passed separately, so all must already be calculated.
                Dim D_IMSS As Double = mC("51").Total + mC("51B").Total + mC("51C").Total
                ' The worker's basic kardex is loaded before the calculation call that uses the
                ' worker and company keys.
                mT.LoadKardexBasico()
                mC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mT.ClaveCompania, mT.Clave, mP.TipoNomina, mP.Clave, mC("PERC").Total, D_IMSS, mC("51A").Total, mC("52").Total, 0, 0, 0, 0, 0, 0, mC("NOGR").Total)
            End If


        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 56 is charged from the credit type and value held on the worker, applied over a day
    ''' count. When Tipo_mov_infonavit is 1 the total is zeroed.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mP As CLS_PERIODO = mPERIODO
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasCredito As Double
            Dim mDiasMes As Double = Date.DaysInMonth(mP.FechaInicial.Year, mP.FechaInicial.Month)
            Dim d_30ConfianzaMes As Integer = 0
            ' Same extra-day rule as in d_52. Here it only applies in the non-proportional day
            ' count.
            If mDiasMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mT.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                d_30ConfianzaMes = 1
            End If

            Dim mC As CLS_CONCEPTO = mCONCEPTOS("56")

            If mC.Capturado Then
                mC.Total = mC.Cap1
            Else
                ' Credit types other than 1 to 4 leave Total as received.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional mode starts from DiasCalculoInfonavit. It then
                            ' subtracts one day per matching row: absence rows of types F, O, P, R
                            ' or S, and incapacity rows of types I, M or T, dated from the credit
                            ' start to the period end.
                            DiasCredito = mTRABAJADOR.DiasCalculoInfonavit

                            Dim c As Integer
                            Dim fil() As DataRow

                            Dim Strquery As String
                            ' Apostrophes in the worker key are doubled so the DataTable filter
                            ' expression stays valid. Dates are written in dd/MM/yyyy format
                            ' inside the filter.
                            Strquery = "(cve146='" & mT.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mT.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            fil = gdtFALTAS.Select(Strquery)
                            c = fil.Length
                            Strquery = "(CLAVE_TRABAJADOR='" & mT.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(mT.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mP.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            fil = gdtINCAPACIDADES.Select(Strquery)
                            c = c + fil.Length

                            DiasCredito = DiasCredito - c
                            ' For example, 30 calculation days with 3 absences and 2 incapacities
                            ' gives 25. Anything at or below zero becomes 0.
                            If DiasCredito <= 0 Then DiasCredito = 0
                        Else
                            ' Non-proportional mode sums seven day-count concepts of the period,
                            ' plus the confidence day.
                            DiasCredito = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total

                            DiasCredito = DiasCredito + d_30ConfianzaMes
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            Dim porcentaje As Double
                            ' The string literal is converted to a Date under the current culture
                            ' before comparison. Credits granted on or before it use the discount
                            ' table; later ones use ValorCredito directly as the percentage.
                            If mT.FechaOtorgamiento <= "30/1/1998" Then
                                Dim mUMA As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                Dim VSM_X_D As Double = mT.SueldoIntegrado / mUMA
                                Dim dr() As DataRow
                                ' Finds the table row whose range holds the salary expressed in
                                ' base units. The lower bound is exclusive and the upper bound
                                ' inclusive.
                                dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VSM_X_D & " AND Rango_superior >= " & VSM_X_D)
                                If dr.Length > 0 Then
                                    ' A ValorCredito of 20, 25 or 30 selects the matching
                                    ' percentage column; any other value is used directly. With no
                                    ' matching row the percentage stays 0, giving a total of 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        porcentaje = dr(0)("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        porcentaje = dr(0)("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        porcentaje = dr(0)("30%")
                                    Else
                                        porcentaje = mTRABAJADOR.ValorCredito
                                    End If
                                End If

                            Else
                                porcentaje = mTRABAJADOR.ValorCredito
                            End If
                            ' For example, a 20 percent rate, salary 400 and 15 days give
                            ' 20*(400*15)/100 = 1200.
                            mC.Total = porcentaje * (mTRABAJADOR.SueldoIntegrado * DiasCredito) / 100

                            Dim cuota_diaria_real As Double = mTRABAJADOR.SueldoIntegrado
                            Dim factor_porcentaje As Double = porcentaje / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ' Type 2 treats ValorCredito as a monthly amount prorated on 30 days.
                            ' For example, 3000/30*15 = 1500.
                            mC.Total = mTRABAJADOR.ValorCredito / 30 * DiasCredito
                            Dim cuota_diaria_real As Double = mTRABAJADOR.ValorCredito / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            Dim mUMA As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Type 3 treats ValorCredito as a count of base units, doubled and
                            ' spread over the bimester's days. For example, 100*10*2/61*15 ≈
                            ' 491.80.
                            mC.Total = mUMA * mTRABAJADOR.ValorCredito * 2 / mP.Dias_Bim * DiasCredito
                            Dim cuota_diaria_real As Double = mUMA * mTRABAJADOR.ValorCredito / 30
                        End If
                    End If
                Else
                    mC.Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 56A only takes a captured Cap1; otherwise its Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("56A").Capturado Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 58 is the captured Cap1, or a union fee taken from the global parameters.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR

            If mC("58").Capturado Then
                mC("58").Total = mC("58").Cap1
            Else
                ' A fixed amount is set first. When a percentage is also configured, it overwrites
                ' the fixed amount. With neither configured, Total is left unchanged.
                If gPARAMS02.CuotaSindicalMonto > 0 Then
                    mC("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
                If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                    ' Days worked are DVIG plus SEPD less DAUS. The percentage parameter is used
                    ' as a direct multiplier, not divided by 100. For example, 15 days, wage 300
                    ' and 0.01 give 45.
                    Dim DN As Double = mC("DVIG").Total + mC("SEPD").Total - mC("DAUS").Total
                    mC("58").Total = DN * mT.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function


    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Reset first, so an uncaptured concept 59 is always 0.
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' Cap1 is a direct amount. Otherwise Cap2 is multiplied by the Alimentos
                    ' parameter.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 60A is zeroed, then set from the captured Cap1 or from a fixed premium chosen by the
    ''' worker's category.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR

            mC("60A").Total = 0
            If mC("60A").Capturado Then
                mC("60A").Total = mC("60A").Cap1
                Exit Function
            End If

            ' Category factor "S" takes the SeguroVidaSindicato amount; any other category takes
            ' the confidence amount.
            If mT.CategoriaFactor = "S" Then
                mC("60A").Total = gPARAMS02.SeguroVidaSindicato
            Else
                mC("60A").Total = gPARAMS02.SeguroVidaConfianza
            End If


        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function


    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mT As CLS_TRABAJADORc = mTRABAJADOR

            Dim mC As CLS_CONCEPTO
            Dim mCOL As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Concept 61 changes only when captured. Otherwise its Total is left as received.
            mC = mCOL("61")
            If mC.Capturado Then
                ' Cap1 is a number of days charged at the daily wage. Otherwise Cap2 is a direct
                ' amount. If both are zero, the total is 0.
                If mC.Cap1 <> 0 Then
                    mC.Total = mT.SueldoDiario * mC.Cap1
                ElseIf mC.Cap2 <> 0 Then
                    mC.Total = mC.Cap2
                Else
                    mC.Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function


    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Concept 63 only takes a captured Cap1.
                If .Item("63").Capturado Then .Item("63").Total = .Item("63").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function


    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    ' Cap1 is converted to days at the daily wage and back to an amount. For a
                    ' nonzero daily wage this yields Cap1 again.
                    Dim DiasPagados As Double = .Item("65").Cap1 / mTRABAJADOR.SueldoDiario
                    .Item("65").Total = DiasPagados * mTRABAJADOR.SueldoDiario
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mP As CLS_PERIODO = mPERIODO
            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mA As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The housing insurance in concept 66 is charged only when concept 56 is nonzero, so
            ' d_56 must run first.
            If mC("56").Total <> 0 Then
                If mC("66").Capturado Then
                    mC("66").Total = mC("66").Cap1
                Else
                    ' The yearly policy amount is collected across the bimester's periods until
                    ' the bimonthly accumulated amount reaches it.
                    If mA("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If mP.IsBimestreFin Then
                            ' At bimester end the remainder is charged. For example, a policy of
                            ' 100 with 75 already collected gives 25.
                            mC("66").Total = gPARAMS02.PolizaSeguroInfonavit - mA("66").AcumuladoBimestral
                        Else
                            ' Mid-bimester, each period is charged an even share. For example, 100
                            ' over 4 periods gives 25 per period.
                            mC("66").Total = gPARAMS02.PolizaSeguroInfonavit / mP.PeriodosBimestre
                        End If
                    Else
                        mC("66").Total = 0
                    End If
                End If
            Else
                mC("66").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Concept 68 only takes a captured Cap1; otherwise its Total is left as received.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function


End Class
