' Computes the payroll deduction concepts 52 to 56: the IMSS contribution with its 52A part,
' vouchers, union dues, savings fund, alimony and the Infonavit credit. Each method takes the
' worker, the period and the concept collection, reads other concepts' Totals and writes its own
' Total, sometimes a companion concept too, rather than returning a value. Results feed one
' another: 52 writes 52A, 53 reads 45, 53D reads 53, 54 reads 42, and 55 reads 51, 51A, 51B, 51C,
' 52, PERC and NOGR, so those must hold final values first. A Capturado concept takes its captured
' Cap values instead of the formula. Errors are caught and shown in a message box, and processing
' carries on.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_DRANORO_027

    Implements I_FORMULARIO

#Region "Formulas"


#Region "I.M.S.S."

    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String)

        Try
            Dim cpto_trab As CLS_CONCEPTO
            Dim Trab As CLS_TRABAJADORc
            Dim totpercep As CLS_COLLECTION_CONCEPTOS
            Dim manual As CLS_COLLECTION_CONCEPTOS
            Dim columnas() As DataRow
            Dim Row As DataRow

            With mCONCEPTOS
                totpercep = mCONCEPTOS
                Trab = mTRABAJADOR
                manual = mANUALES

                Dim total_cotizable As Double
                Dim floor_pesos As Double

                ' The base is the daily UMA when concept 52 has AplicaUma = "SI", otherwise the DF
                ' daily minimum wage; total_cotizable is the amount later multiplied by the table
                ' caps and the 3× threshold.
                floor_pesos = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                total_cotizable = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim j_dias_del_mes As Integer
                ' Calendar days of the month holding the period's start date, used only to detect
                ' a 31-day month below.
                j_dias_del_mes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim j_manual_faltas As Integer
                j_manual_faltas = manual.Item("DAUS").AcumuladoMensual
                ' Net absences are DAUS minus the incapacity-type days DINCAP, DIASM and DIAST,
                ' taken from the annual accumulations.
                j_manual_faltas = j_manual_faltas - (manual.Item("DINCAP").AcumuladoMensual + manual.Item("DIASM").AcumuladoMensual + manual.Item("DIAST").AcumuladoMensual)

                Dim j_prima_dominical_faltx As Integer

                If j_prima_dominical_faltx >= 7 Then
                    j_manual_faltas -= 7
                Else
                    j_manual_faltas = 0
                End If

                Dim j_cptfal As Integer
                j_cptfal = totpercep.Item("DAUS").Total
                ' The same net-absence figure for the current period, taken from this period's
                ' totals; it is subtracted from the days used for the two capped contributions.
                j_cptfal = j_cptfal - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)


                Dim j_total_dias_imss As Integer
                j_total_dias_imss = j_cptfal + j_manual_faltas

                j_total_dias_imss = IIf(j_total_dias_imss < 0, 0, j_total_dias_imss)


                Dim j_total_del_periodo As Integer

                ' Period days are the valid days plus pending days.
                j_total_del_periodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total


                Dim j_total_del_periodo2 As Integer
                j_total_del_periodo2 = 0
                ' A 31st day is added for 31-day months only when the period category starts with
                ' Q or M, the period closes the month, the worker's category factor is C,
                ' PagoConfianza is on and the operation is "N". For example, a month-end quincena
                ' of 15 days becomes 16.
                If j_dias_del_mes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And operacion = "N" Then
                    j_total_del_periodo2 = 1
                End If


                cpto_trab = mCONCEPTOS.Item("52")

                j_total_del_periodo += j_total_del_periodo2

                Dim j_cpt_fal_nm As Integer
                Dim j_cpt_fal_pd As Integer
                Dim j_tot_fal_dsm As Integer
                Dim j_tot_fal_dsm_n As Integer
                Dim j_tot_fal_cv As Integer

                ' Days for the first three parts are period days minus incapacity-type days; the
                ' last two also subtract net absences. With 16 days, DAUS 2 and DINCAP 1: net
                ' absences = 1, so the first three get 15 and the last two get 14.
                j_cpt_fal_nm = j_total_del_periodo - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                j_cpt_fal_pd = j_total_del_periodo - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                j_tot_fal_dsm = j_total_del_periodo - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                j_tot_fal_dsm_n = j_total_del_periodo - j_cptfal - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)
                j_tot_fal_cv = j_total_del_periodo - j_cptfal - (mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DIAST").Total)

                ' Each day count is floored at 0 so that large incapacity or absence totals cannot
                ' give a negative contribution.
                j_cpt_fal_nm = IIf(j_cpt_fal_nm < 0, 0, j_cpt_fal_nm)
                j_cpt_fal_pd = IIf(j_cpt_fal_pd < 0, 0, j_cpt_fal_pd)
                j_tot_fal_dsm = IIf(j_tot_fal_dsm < 0, 0, j_tot_fal_dsm)
                j_tot_fal_dsm_n = IIf(j_tot_fal_dsm_n < 0, 0, j_tot_fal_dsm_n)
                j_tot_fal_cv = IIf(j_tot_fal_cv < 0, 0, j_tot_fal_cv)

                ' The first nonzero of Cap1, Cap2, Cap3 wins, and all zero gives 0. The DNOM
                ' total is not touched. On this path 52A is not written.
                If cpto_trab.Capturado Then
                    If cpto_trab.Cap1 <> 0 Then
                        cpto_trab.Total = cpto_trab.Cap1
                    ElseIf cpto_trab.Cap2 <> 0 Then
                        cpto_trab.Total = cpto_trab.Cap2
                    ElseIf cpto_trab.Cap3 <> 0 Then
                        cpto_trab.Total = cpto_trab.Cap3
                    Else
                        cpto_trab.Total = 0
                    End If
                Else
                    ' Workers whose daily wage is below 1.0452 times the DF minimum pay nothing:
                    ' with a minimum of 100, any wage under 104.52 sets 52 to 0 and leaves at
                    ' once, leaving 52A as it was.
                    If mTRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                        mCONCEPTOS.Item("52").Total = 0
                        Exit Function
                    End If

                    Dim j_total_p_vac As Double
                    Dim j_total_p_vac_dsm As Double

                    j_total_p_vac = mCONCEPTOS.Item("DVAC").Total * mCONCEPTOS.Item("21").Total + mCONCEPTOS.Item("30").Total
                    j_total_p_vac = j_total_p_vac / 365

                    j_total_p_vac_dsm = mCONCEPTOS.Item("10").Total + mCONCEPTOS.Item("19").Total + mCONCEPTOS.Item("18").Total + mCONCEPTOS.Item("17").Total + mCONCEPTOS.Item("45").Total
                    j_total_p_vac_dsm = j_total_p_vac_dsm / j_total_del_periodo


                    Dim j_sdi As Double
                    j_sdi = mTRABAJADOR.SueldoIntegrado


                    Dim j_pcb, j_pdt, j_cpsst, j_ijst As Double
                    Dim j_tsm, j_tsj, j_tsz As Double

                    Dim j_tvacdd, j_tvacdf As Integer
                    Dim j_p1e, j_cp1e As Double

                    Dim j_tfactor As Double

                    ' Takes the newest IMSS rate row dated no later than now, since the rows are
                    ' sorted by FECHA descending. With no row, every rate and cap stays 0 and
                    ' every part of 52 comes out 0.
                    columnas = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If columnas.Length > 0 Then
                        Row = columnas(0)

                        ' DBNull columns read as 0. The percentage columns are divided by 100
                        ' below, while cvst and ivst are whole multiples of the base used as caps.
                        j_pcb = IIf(Not IsDBNull(Row("cpt")), Row("cpt"), 0)
                        j_pdt = IIf(Not IsDBNull(Row("pdt")), Row("pdt"), 0)
                        j_cpsst = IIf(Not IsDBNull(Row("crpt")), Row("crpt"), 0)
                        j_ijst = IIf(Not IsDBNull(Row("ivt")), Row("ivt"), 0)
                        j_tfactor = IIf(Not IsDBNull(Row("cvt")), Row("cvt"), 0)

                        j_tvacdd = IIf(Not IsDBNull(Row("cvst")), Row("cvst"), 0)
                        j_tvacdf = IIf(Not IsDBNull(Row("ivst")), Row("ivst"), 0)

                    End If

                    ' Only the part of the integrated wage above three times the base pays this
                    ' rate. With SDI 500, base 100, rate 0.4 and 15 days: (500 − 300) × 0.004 × 15
                    ' = 12. A wage under the threshold gives a negative value, which is floored to
                    ' 0.
                    j_tsm = (j_sdi - (total_cotizable * 3)) * (j_pcb / 100) * j_cpt_fal_nm
                    If j_tsm < 0 Then
                        j_tsm = 0
                    End If
                    j_tsj = ((j_sdi) * (j_pdt / 100)) * j_cpt_fal_pd 'Total sujeto a invalidez y vida
                    j_tsz = ((j_sdi) * (j_cpsst / 100)) * j_tot_fal_dsm 'Total sujeto a cuota Trabajador - SDC

                    ' The wage used for this part is capped at ivst times the base. With ivst 25
                    ' and base 100 the cap is 2500, so an SDI of 3000 is charged as 2500 while an
                    ' SDI of 800 is charged as itself.
                    If Trab.SueldoIntegrado >= (j_tvacdf * total_cotizable) Then
                        j_p1e = (total_cotizable * j_tvacdf) * (j_ijst / 100) * j_tot_fal_dsm_n
                    Else
                        j_p1e = (Trab.SueldoIntegrado * (j_ijst / 100)) * j_tot_fal_dsm_n
                    End If

                    ' The same cap rule with the cvst multiple and the cvt rate, over the days
                    ' that exclude net absences.
                    If Trab.SueldoIntegrado >= (j_tvacdd * total_cotizable) Then
                        j_cp1e = (total_cotizable * j_tvacdd) * ((j_tfactor) / 100) * j_tot_fal_cv
                    Else
                        j_cp1e = (Trab.SueldoIntegrado) * ((j_tfactor) / 100) * j_tot_fal_cv
                    End If


                    If j_tsm < 0 Then
                        j_tsm = 0
                    End If

                    ' Concept 52 is the sum of all five parts.
                    .Item("52").Total = j_tsm + j_tsj + j_tsz + j_p1e + j_cp1e

                    ' 52A receives only the two capped parts, so it is always a portion of 52;
                    ' d_52A_IMSS_CESENTIA_VEJEZ_ replaces it only when it is captured.
                    mCONCEPTOS.Item("52A").Total = j_p1e + j_cp1e
                End If
            End With

        Catch ex As Exception
            ' The message names the formula; values written before the failure stay in the
            ' collection.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    Public Function d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            With mCONCEPTOS
                Conceptos = mCONCEPTOS

                ' Without a capture, the value d_52 wrote is kept, so this must run after d_52.
                If Conceptos.Item("52A").Capturado Then
                    Conceptos.Item("52A").Total = Conceptos.Item("52A").Cap1
                End If

                ' Exento and Gravado are reset on every call, captured or not.
                Conceptos.Item("52A").Exento = 0
                Conceptos.Item("52A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)
        End Try

    End Function


    Public Function d_52D_DEVOLUCION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            With mCONCEPTOS
                Conceptos = mCONCEPTOS

                ' Only a captured value sets 52D; otherwise its Total is left as it was.
                If Conceptos.Item("52D").Capturado Then
                    Conceptos.Item("52D").Total = Conceptos.Item("52D").Cap1
                End If

                Conceptos.Item("52D").Exento = 0
                Conceptos.Item("52D").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)
        End Try

    End Function

#End Region

    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            With mCONCEPTOS
                Conceptos = mCONCEPTOS
                ' A capture sets both 53 and 45 to Cap1. Without one, 53 simply mirrors 45, so 45
                ' must already be computed.
                If Conceptos.Item("53").Capturado Then
                    Conceptos.Item("53").Total = Conceptos.Item("53").Cap1
                    Conceptos.Item("45").Total = Conceptos.Item("53").Cap1
                Else
                    Conceptos.Item("53").Total = Conceptos.Item("45").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            With mCONCEPTOS
                Conceptos = mCONCEPTOS

                ' Same pattern as 52A: a capture overrides, and the exempt and taxed amounts are
                ' always cleared.
                If Conceptos.Item("53A").Capturado Then
                    Conceptos.Item("53A").Total = Conceptos.Item("53A").Cap1
                End If

                Conceptos.Item("53A").Exento = 0
                Conceptos.Item("53A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    'CUOTAS SINDICALES POR DEFUNCION
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            With mCONCEPTOS
                Conceptos = mCONCEPTOS
                ' Without a capture, 53B keeps whatever Total it already had.
                If Conceptos.Item("53B").Capturado Then
                    Conceptos.Item("53B").Total = Conceptos.Item("53B").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    'SEGUROS POR DEFUNCION
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            With mCONCEPTOS
                Conceptos = mCONCEPTOS
                ' Without a capture, 53C keeps whatever Total it already had.
                If Conceptos.Item("53C").Capturado Then
                    Conceptos.Item("53C").Total = Conceptos.Item("53C").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try
    End Function


    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            With mCONCEPTOS
                Conceptos = mCONCEPTOS

                Dim Trab As CLS_TRABAJADORc
                Dim Periodo As CLS_PERIODO
                Trab = mTRABAJADOR
                Periodo = mPERIODO

                ' A capture wins. Otherwise, only company "002" at month end with factor type SPA,
                ' SNA or SMB gets 0.1% of concept 53, e.g. 1000 gives 1. Every other worker keeps
                ' the previous 53D Total. Reads 53, so d_53_VALES_DESPENSA_ must run first.
                If Conceptos.Item("53D").Capturado Then
                    Conceptos.Item("53D").Total = Conceptos.Item("53D").Cap1
                ElseIf Trab.ClaveCompania.Trim = "002" And Periodo.IsMesFin And (Trab.TipoFactor.Trim = "SPA" Or Trab.TipoFactor.Trim = "SNA" Or Trab.TipoFactor.Trim = "SMB") Then
                    Conceptos.Item("53D").Total = Conceptos.Item("53").Total * 0.001
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO

            With mCONCEPTOS
                Conceptos = mCONCEPTOS
                Periodo = mPERIODO
                If Conceptos.Item("54").Capturado Then
                    ' A capture with Cap1 = 0 changes nothing, leaving 54 and 54A at their
                    ' previous values.
                    If Conceptos.Item("54").Cap1 <> 0 Then
                        Conceptos.Item("54").Total = Conceptos.Item("54").Cap1
                        Conceptos.Item("54A").Total = Conceptos.Item("54").Cap1
                    End If
                Else
                    ' The savings-fund deduction and its 54A counterpart both mirror concept 42,
                    ' then are zeroed for payroll type 6.
                    Conceptos.Item("54").Total = Conceptos.Item("42").Total
                    Conceptos.Item("54A").Total = Conceptos.Item("42").Total

                    If Periodo.TipoNomina = 6 Then ' firmas 
                        Conceptos.Item("54").Total = 0
                        Conceptos.Item("54A").Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            With mCONCEPTOS
                Conceptos = mCONCEPTOS

                ' Only a captured value sets 54D; otherwise its Total is left as it was.
                If Conceptos.Item("54D").Capturado Then
                    Conceptos.Item("54D").Total = Conceptos.Item("54D").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Trab As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO

            Trab = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO


            If Conceptos.Item("55").Capturado Then
                Conceptos.Item("55").Total = Conceptos.Item("55").Cap1
            Else
                Dim prestamos As Double

                ' Loans passed to the calculation are the sum of 51, 51B and 51C; 51A is passed on
                ' its own.
                prestamos = Conceptos.Item("51").Total + Conceptos.Item("51B").Total + Conceptos.Item("51C").Total

                ' The worker's kardex is loaded before the static calculation, which receives only
                ' keys and totals. PERC, 52 and NOGR must already be final, since their current
                ' Totals are what is passed.
                Trab.LoadKardexBasico()
                Conceptos.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(Trab.ClaveCompania, Trab.Clave, CStr(Periodo.TipoNomina), Periodo.Clave, Conceptos.Item("PERC").Total, prestamos, Conceptos.Item("51A").Total, Conceptos.Item("52").Total, 0, 0, 0, 0, 0, 0, Conceptos.Item("NOGR").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Concepto As CLS_CONCEPTO
            Dim Periodo As CLS_PERIODO
            Dim Trab As CLS_TRABAJADORc
            Dim total_dias_trab As Double
            Dim j_sbc_mv_inf As Double
            Dim j_factor_desc As Double
            Dim coldos() As DataRow
            Dim Porct_Descuento As Double
            Porct_Descuento = 0

            With mCONCEPTOS
                Periodo = mPERIODO
                Trab = mTRABAJADOR

                ' The days divisor is a fixed 30 for category C workers, otherwise the real length
                ' of the period's starting month.
                total_dias_trab = IIf(Trab.CategoriaFactor.Trim = "C", 30, Date.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month))

                Dim j_faltas As Integer
                Dim j_filtro As String

                Dim j_total_del_periodo2 As Integer = 0
                ' Same extra-day rule as in d_52, without the operation check; it is added only on
                ' the non-proportional day count.
                If Date.DaysInMonth(Periodo.FechaInicial.Year, Periodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin And Trab.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    j_total_del_periodo2 = 1
                End If

                Concepto = mCONCEPTOS.Item("56")

                Dim j_niv_dias As Double

                ' The first nonzero of Cap1, Cap2 or Cap3 is used, and all zero gives 0.
                If Concepto.Capturado Then
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0
                    End If
                ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then

                        If mTRABAJADOR.InfonavitProporcional Then
                            ' Proportional credits start from DiasCalculoInfonavit and subtract
                            ' one day per absence row (types F, O, P, R, S) and per incapacity row
                            ' (types I, M, T). Rows are counted from the credit start through the
                            ' period end, and the result is floored at 0.
                            j_niv_dias = mTRABAJADOR.DiasCalculoInfonavit

                            ' Quotes in the worker key are doubled so that the DataTable filter
                            ' string stays valid. Dates are compared as dd/MM/yyyy text.
                            j_filtro = "(cve146='" & Trab.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(Trab.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                            coldos = MOD_TABLAS.gdtFALTAS.Select(j_filtro)
                            j_faltas = coldos.Length

                            j_filtro = "(CLAVE_TRABAJADOR='" & Trab.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(Trab.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(Periodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                            coldos = MOD_TABLAS.gdtINCAPACIDADES.Select(j_filtro)
                            j_faltas = j_faltas + coldos.Length

                            j_niv_dias -= j_faltas
                            If j_niv_dias <= 0 Then
                                j_niv_dias = 0
                            End If
                        Else
                            ' Otherwise the days are paid, vacation, DIASC, pending and SEPD days.
                            j_niv_dias = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            j_niv_dias += j_total_del_periodo2
                        End If

                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            ' Credits granted on or before the date literal look up a percentage
                            ' by wage level; later ones use ValorCredito directly as the
                            ' percentage.
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then


                                Dim j_niveles() As DataRow
                                Dim j_smmg As Double
                                Dim j_smx As Double
                                j_smmg = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                ' Wage level is SDI expressed in multiples of the base. For
                                ' example, SDI 500 over base 100 gives 5, matching the row where
                                ' Rango_inferior < 5 ≤ Rango_superior.
                                j_smx = mTRABAJADOR.SueldoIntegrado / j_smmg

                                j_niveles = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & j_smx & " AND Rango_superior >= " & j_smx)

                                If j_niveles.Length > 0 Then
                                    ' ValorCredito 20, 25 or 30 selects the matching column. Any
                                    ' other value is used as the percentage itself, and with no
                                    ' matching row the percentage stays 0, so the deduction is 0.
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        Porct_Descuento = CDbl(j_niveles(0).Item("20%"))
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        Porct_Descuento = CDbl(j_niveles(0).Item("25%"))
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        Porct_Descuento = CDbl(j_niveles(0).Item("30%"))
                                    Else
                                        Porct_Descuento = mTRABAJADOR.ValorCredito ' Nivel de 0.5 ó 0.4 en base a sueldo minimo 

                                    End If
                                End If

                            Else
                                Porct_Descuento = mTRABAJADOR.ValorCredito
                            End If


                            ' Percentage of the integrated wage times days. With 20%, SDI 500 and
                            ' 15 days: 20 × 7500 / 100 = 1500.
                            Concepto.Total = Porct_Descuento * (mTRABAJADOR.SueldoIntegrado * j_niv_dias) / 100


                            j_sbc_mv_inf = mTRABAJADOR.SueldoIntegrado
                            j_factor_desc = Porct_Descuento / 100

                        ElseIf mTRABAJADOR.TipoCredito = 2 Then


                            ' Type 2 prorates a fixed monthly amount over the days divisor: 3000 /
                            ' 30 × 15 = 1500.
                            Concepto.Total = ((mTRABAJADOR.ValorCredito / total_dias_trab)) * (j_niv_dias)

                            j_sbc_mv_inf = mTRABAJADOR.ValorCredito / 30

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then

                            Dim smmg As Object
                            ' Type 3 is a multiple of a base: FactorSubcidio when positive,
                            ' otherwise UMA or the minimum wage as AplicaUma chooses. It charges
                            ' twice base × ValorCredito spread over Dias_Bim, times the days.
                            If gPARAMS02.FactorSubcidio > 0 Then
                                smmg = gPARAMS02.FactorSubcidio

                                Concepto.Total = ((smmg * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim * j_niv_dias

                                j_sbc_mv_inf = CDbl(smmg * mTRABAJADOR.ValorCredito) / 30

                            Else
                                Dim j_smmg As Double
                                j_smmg = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                ' With base 100, ValorCredito 25, Dias_Bim 61 and 15 days: 5000 /
                                ' 61 × 15 ≈ 1229.51.
                                Concepto.Total = (((j_smmg * mTRABAJADOR.ValorCredito) * 2) / mPERIODO.Dias_Bim) * j_niv_dias

                                j_sbc_mv_inf = (j_smmg * mTRABAJADOR.ValorCredito) / 30

                            End If

                        End If

                    End If
                Else
                    Concepto.Total = 0
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            With mCONCEPTOS
                Conceptos = mCONCEPTOS
                ' Only a captured value sets 56B; otherwise its Total is left as it was.
                If Conceptos.Item("56B").Capturado Then
                    Conceptos.Item("56B").Total = Conceptos.Item("56B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            With mCONCEPTOS
                Conceptos = mCONCEPTOS

                ' No Capturado check here: any nonzero Cap1, Cap2 or Cap3 is used, first one wins.
                ' When all three are 0, the Total is kept rather than set to 0.
                If Conceptos.Item("56A").Cap1 <> 0 Then
                    Conceptos.Item("56A").Total = Conceptos.Item("56A").Cap1

                ElseIf Conceptos.Item("56A").Cap2 <> 0 Then
                    Conceptos.Item("56A").Total = Conceptos.Item("56A").Cap2

                ElseIf Conceptos.Item("56A").Cap3 <> 0 Then
                    Conceptos.Item("56A").Total = Conceptos.Item("56A").Cap3

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class 'CLS_CRYSTAL_DRANORO_027
