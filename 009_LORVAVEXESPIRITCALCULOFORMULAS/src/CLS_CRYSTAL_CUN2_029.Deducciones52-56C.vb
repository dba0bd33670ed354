' Computes payroll deduction concepts 52 through 56C for one worker and period by reading and
' writing totals in the concept collection passed in. Most methods share one pattern: when a
' concept is captured, its manual value becomes the total, and otherwise a formula derives it from
' other concepts' totals, the global parameters in gPARAMS02 and lookup tables such as dbPORCIMSS,
' gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. Several methods read totals that other
' methods write, so call order matters: d_52_Imss fills 52A, d_53D reads 53, d_54 reads 42, and
' d_55 reads 52, 51, 51A-51C, PERC and NOGR. Each method catches its own exceptions and shows them
' in a message box, so totals already written before a failure are kept.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.NOMINA.MOD_GLOBAL

Imports MINETRA.NOMINA.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO


    ''' <summary>
    ''' Builds concept 52 as the sum of five contribution amounts, each a rate from the newest
    ''' dbPORCIMSS row applied to the worker's integrated salary over a day count. The two
    ''' components capped at a multiple of UMA are also stored alone in 52A. Of the extra
    ''' collections, only mANUALES is read, and operacion only gates the extra 31st day.
    ''' </summary>
    Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, operacion As String)
        Try
            Dim l_CONCEPTO As CLS_CONCEPTO
            Dim l_TRABAJADOR = mTRABAJADOR
            Dim l_COLEC = mCONCEPTOS
            Dim l_COLEC_ANUALES = mANUALES
            Dim l_dataRows As DataRow()
            Dim l_dataRow As DataRow
            ' The concept's AplicaUma flag picks the base: "SI" uses the daily UMA, and any other
            ' value uses SalarioMinimoDf.
            Dim L_SalUMA As Double = IIf(l_COLEC("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim L_PromUMA As Double = IIf(l_COLEC("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Length of the month holding the period's start date. A period starting on 16 March
            ' gives 31, and the value is only compared with 31 below.
            Dim LNUM_MES_EN_QUINCENA As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim REAL_DAUS As Integer
            Dim REAL_DIAS_MES As Integer

            Dim cptm_obrero As Double
            Dim pdtm_obrero As Double

            Dim cptm_patron As Double

            Dim ivtm As Double
            Dim cvtm As Double

            Dim cvst As Integer
            Dim ivst As Integer

            '-----------------------------------------------------------
            Dim DTRA_ASEGURAD As Integer = l_COLEC_ANUALES("DAUS").AcumuladoMensual
            ' Monthly accumulated insured days, net of the monthly incapacity and absence day
            ' concepts DINCAP, DIASM and DIAST.
            DTRA_ASEGURAD = DTRA_ASEGURAD - (l_COLEC_ANUALES("DINCAP").AcumuladoMensual + l_COLEC_ANUALES("DIASM").AcumuladoMensual + l_COLEC_ANUALES("DIAST").AcumuladoMensual)

            If REAL_DIAS_MES >= 7 Then
                DTRA_ASEGURAD = DTRA_ASEGURAD - 7
            Else
                DTRA_ASEGURAD = 0
            End If

            '31 JULIO 2022
            REAL_DAUS = l_COLEC("DAUS").Total
            ' Current-period insured days, net of the same three day concepts. For example, DAUS
            ' 15, DINCAP 2, DIASM 0 and DIAST 1 give 12.
            REAL_DAUS = REAL_DAUS - (l_COLEC("DINCAP").Total + l_COLEC("DIASM").Total + l_COLEC("DIAST").Total)

            REAL_DIAS_MES = DTRA_ASEGURAD + REAL_DAUS


            ' Clamped so that a larger absence count cannot give negative days.
            REAL_DIAS_MES = IIf(REAL_DIAS_MES < 0, 0, REAL_DIAS_MES)
            '-----------------------------------------------------------

            Dim DTRA_GRAVADO As Integer
            ' Day base for the contributions: DVIG plus DPEND, raised by one below for the special
            ' 31-day case.
            DTRA_GRAVADO = l_COLEC("DVIG").Total + l_COLEC("DPEND").Total
            Dim quincenaEspecial As Integer = 0
            ' All six conditions must hold: a 31-day month, a category starting with Q or M, a
            ' period that closes the month, worker factor "C", PagoConfianza enabled and operation
            ' "N". And does not short-circuit, so every operand is evaluated.
            If LNUM_MES_EN_QUINCENA = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And l_TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And operacion = "N" Then 'Se 30/30 pagar√° tambien el 31 de los meses de 31 d√≠as

                quincenaEspecial = 1
            End If
            l_CONCEPTO = mCONCEPTOS("52")
            DTRA_GRAVADO = DTRA_GRAVADO + quincenaEspecial

            ' The three exempt day counts use the same formula. DTRA_GRAVADO 16 with 3 absence
            ' days gives 13 for each.
            Dim DIAS_CV_EXENTO As Integer = DTRA_GRAVADO - (l_COLEC("DINCAP").Total + l_COLEC("DIASM").Total + l_COLEC("DIAST").Total)
            Dim DIAS_CP_EXENTO As Integer = DTRA_GRAVADO - (l_COLEC("DINCAP").Total + l_COLEC("DIASM").Total + l_COLEC("DIAST").Total)
            Dim DIAS_RT_EXENTO As Integer = DTRA_GRAVADO - (l_COLEC("DINCAP").Total + l_COLEC("DIASM").Total + l_COLEC("DIAST").Total)
            ' The capped-component day counts also subtract REAL_DAUS. DTRA_GRAVADO 16, REAL_DAUS
            ' 12 and 3 absence days give 1, and a negative result is clamped to 0 below.
            Dim DIAS_CV_GRAVADO As Integer = DTRA_GRAVADO - REAL_DAUS - (l_COLEC("DINCAP").Total + l_COLEC("DIASM").Total + l_COLEC("DIAST").Total)
            Dim DIAS_CP_GRAVADO As Integer = DTRA_GRAVADO - REAL_DAUS - (l_COLEC("DINCAP").Total + l_COLEC("DIASM").Total + l_COLEC("DIAST").Total)

            DIAS_CV_EXENTO = IIf(DIAS_CV_EXENTO < 0, 0, DIAS_CV_EXENTO)
            DIAS_CP_EXENTO = IIf(DIAS_CP_EXENTO < 0, 0, DIAS_CP_EXENTO)
            DIAS_RT_EXENTO = IIf(DIAS_RT_EXENTO < 0, 0, DIAS_RT_EXENTO)
            DIAS_CV_GRAVADO = IIf(DIAS_CV_GRAVADO < 0, 0, DIAS_CV_GRAVADO)
            DIAS_CP_GRAVADO = IIf(DIAS_CP_GRAVADO < 0, 0, DIAS_CP_GRAVADO)

            ' A captured amount takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are
            ' zero. Only the Cap1 branch also adds the amount to DNOM, and no captured branch
            ' touches 52A.
            If l_CONCEPTO.Capturado Then
                If l_CONCEPTO.Cap1 <> 0 Then
                    l_CONCEPTO.Total = l_CONCEPTO.Cap1
                    mCONCEPTOS("DNOM").Total += l_CONCEPTO.Cap1
                ElseIf l_CONCEPTO.Cap2 <> 0 Then
                    l_CONCEPTO.Total = l_CONCEPTO.Cap2
                ElseIf l_CONCEPTO.Cap3 <> 0 Then
                    l_CONCEPTO.Total = l_CONCEPTO.Cap3
                Else
                    l_CONCEPTO.Total = 0
                End If

            Else
                ' Workers earning at or below SalarioMinimoDf get 52 set to 0 and skip the
                ' formula; 52A keeps whatever it held.
                If l_TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    l_COLEC("52").Total = 0
                    GoTo salir
                End If
                Dim TOT_DIAS_MES = DTRA_GRAVADO


                Dim SD_BASE As Double = 0
                Dim SD_PV As Double = 0
                Dim SD_BASE_PV As Double = 0
                ' SD_PV spreads vacation days times concept 21, plus concept 30, over 365 days.
                SD_PV = ((l_COLEC("DVAC").Total * l_COLEC("21").Total) + l_COLEC("30").Total) / 365


                ' SD_BASE averages concepts 10, 19, 18, 17 and 45 over the period's day base.
                SD_BASE = (l_COLEC("10").Total + l_COLEC("19").Total + l_COLEC("18").Total + l_COLEC("17").Total + l_COLEC("45").Total) / (TOT_DIAS_MES)


                Dim SDI_TRABAJADOR = l_TRABAJADOR.SueldoIntegrado


                ' Rows dated up to now are sorted newest first, and only the first is used. If no
                ' row matches, every rate stays 0 and all five components come out 0.
                l_dataRows = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If l_dataRows.Length > 0 Then
                    l_dataRow = l_dataRows(0)
                    ' A DBNull column is read as rate 0, so that component drops out of the sum.
                    cptm_obrero = IIf(IsDBNull(l_dataRow("cpt")) = False, l_dataRow("cpt"), 0)
                    pdtm_obrero = IIf(IsDBNull(l_dataRow("pdt")) = False, l_dataRow("pdt"), 0)

                    cptm_patron = IIf(IsDBNull(l_dataRow("crpt")) = False, l_dataRow("crpt"), 0)

                    ivtm = IIf(IsDBNull(l_dataRow("ivt")) = False, l_dataRow("ivt"), 0)
                    cvtm = IIf(IsDBNull(l_dataRow("cvt")) = False, l_dataRow("cvt"), 0)
                    ' cvst and ivst are Integer UMA multiples used as salary ceilings. With Option
                    ' Strict Off, a fractional stored value is rounded on assignment.
                    cvst = IIf(IsDBNull(l_dataRow("cvst")) = False, l_dataRow("cvst"), 0)
                    ivst = IIf(IsDBNull(l_dataRow("ivst")) = False, l_dataRow("ivst"), 0)

                End If

                ' Only the salary above three times L_SalUMA is charged. SDI 500, L_SalUMA 100,
                ' rate 0.4 and 13 days give (500-300)*0.004*13 = 10.4; a salary below the
                ' threshold gives a negative value, clamped to 0 next.
                Dim CPT = ((SDI_TRABAJADOR - (L_SalUMA * 3)) * (cptm_obrero / 100)) * DIAS_CV_EXENTO

                If CPT < 0 Then CPT = 0

                ' PDT and CoPatronCPT apply their rates to the full integrated salary times the
                ' exempt days, with no threshold.
                Dim PDT = ((SDI_TRABAJADOR) * (pdtm_obrero / 100)) * DIAS_CP_EXENTO
                Dim CoPatronCPT = ((SDI_TRABAJADOR) * (cptm_patron / 100)) * DIAS_RT_EXENTO

                Dim CVE, CVP As Double 'ABRIL 17 DEL 2017
                ' The salary is capped at ivst times L_SalUMA. With ivst 25 and L_SalUMA 100, an
                ' SDI of 3000 is charged on 2500 and an SDI of 2000 on 2000.
                If l_TRABAJADOR.SueldoIntegrado >= (ivst * L_SalUMA) Then '25 UMA OK 06/01/2023
                    CVE = ((L_SalUMA * ivst) * (ivtm / 100)) * DIAS_CV_GRAVADO
                Else
                    CVE = (l_TRABAJADOR.SueldoIntegrado * (ivtm / 100)) * DIAS_CV_GRAVADO
                End If
                ' Same cap logic with cvst and cvtm, multiplied by DIAS_CP_GRAVADO.
                If l_TRABAJADOR.SueldoIntegrado >= (cvst * L_SalUMA) Then '25 UMA OK 06/01/2023
                    CVP = ((L_SalUMA * cvst) * (cvtm / 100)) * DIAS_CP_GRAVADO
                Else
                    CVP = (l_TRABAJADOR.SueldoIntegrado * (cvtm / 100)) * DIAS_CP_GRAVADO
                End If


                If CPT < 0 Then CPT = 0

                ' 52 holds all five components, while 52A receives only the two capped ones. When
                ' every component is non-negative, 52A never exceeds 52.
                l_COLEC("52").Total = CPT + PDT + CoPatronCPT + CVE + CVP

                l_COLEC("52A").Total = CVE + CVP
            End If

            ' The normal path leaves here. The salir label is reached only by the GoTo for low
            ' salaries, and it falls through to the end of the function.
            Exit Function
salir:
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 overwrites the 52A total written by d_52_Imss, so this must run after it.
    ''' Otherwise that computed total stands. Exento and Gravado are zeroed in every case that does
    ''' not throw.
    ''' </summary>
    Function d_52A_IMSS_CESENTIA_VEJEZ_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("52A").Capturado Then
                l_COLEC("52A").Total = l_COLEC("52A").Cap1
            End If

            l_COLEC("52A").Exento = 0
            l_COLEC("52A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52A_IMSS_CESENTIA_VEJEZ_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' 52D has no formula: a captured Cap1 becomes the total, otherwise the incoming total stays.
    ''' Exento and Gravado are zeroed either way.
    ''' </summary>
    Function d_52D_DEVOLUCION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("52D").Capturado Then
                l_COLEC("52D").Total = l_COLEC("52D").Cap1
            End If

            l_COLEC("52D").Exento = 0
            l_COLEC("52D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_52D_DEVOLUCION_IMSS_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Concepts 53 and 45 are kept equal. A captured Cap1 is written to both, and otherwise 53
    ''' copies the total of 45.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("53").Capturado Then
                l_COLEC("53").Total = l_COLEC("53").Cap1
                l_COLEC("45").Total = l_COLEC("53").Cap1
            Else
                l_COLEC("53").Total = l_COLEC("45").Total
            End If
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 becomes the total, with the incoming total kept otherwise; its Exento and
    ''' Gravado are cleared as in 52A.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("53A").Capturado Then
                l_COLEC("53A").Total = l_COLEC("53A").Cap1
            End If

            l_COLEC("53A").Exento = 0
            l_COLEC("53A").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; otherwise the incoming value is left unchanged.
    ''' </summary>
    Function d_53B_CUOTA_SINDICAL_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("53B").Capturado Then
                l_COLEC("53B").Total = l_COLEC("53B").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Same captured-only pattern as 53B.
    ''' </summary>
    Function d_53C_SEGURO_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("53C").Capturado Then
                l_COLEC("53C").Total = l_COLEC("53C").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' When not captured, the default is 0.1% of concept 53, so a 53 total of 1500 gives 1.5. This
    ''' needs d_53 to have run first.
    ''' </summary>
    Function d_53D_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("53D").Capturado Then
                l_COLEC("53D").Total = l_COLEC("53D").Cap1
            Else
                l_COLEC("53D").Total = l_COLEC("53").Total * 0.001
            End If

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' 54 and 54A always receive the same amount. If 54 is captured but Cap1 is 0, both keep their
    ''' incoming totals. If it is not captured, both mirror 42, and both are forced to 0 when
    ''' TipoNomina is 6.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_COLEC = mCONCEPTOS
            Dim l_PERIODO = mPERIODO

            If l_COLEC("54").Capturado Then
                If l_COLEC("54").Cap1 <> 0 Then
                    l_COLEC("54").Total = l_COLEC("54").Cap1
                    l_COLEC("54A").Total = l_COLEC("54").Cap1
                End If
            Else
                l_COLEC("54").Total = l_COLEC("42").Total
                l_COLEC("54A").Total = l_COLEC("42").Total
                If l_PERIODO.TipoNomina = 6 Then
                    l_COLEC("54").Total = 0 'AGUINALDO
                    l_COLEC("54A").Total = 0 'AGUINALDO
                End If


            End If

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total.
    ''' </summary>
    Function d_54D_ANTICIPO_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("54D").Capturado Then
                l_COLEC("54D").Total = l_COLEC("54D").Cap1
            End If

        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 returns at once. Otherwise the base adds 51, 51B and 51C and, together with
    ''' PERC, 51A, 52 and NOGR, is passed to the shared CalculaPensionAlimenticia. This reads 52, so
    ''' it must follow d_52_Imss.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_TRABAJADOR = mTRABAJADOR
            Dim l_COLEC = mCONCEPTOS
            Dim l_PERIODO = mPERIODO

            If l_COLEC("55").Capturado Then
                l_COLEC("55").Total = l_COLEC("55").Cap1
                Exit Function
            End If

            Dim L_SD_BASE As Double = l_COLEC("51").Total + l_COLEC("51B").Total + l_COLEC("51C").Total

            l_TRABAJADOR.LoadKardexBasico()

            l_COLEC("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(l_TRABAJADOR.ClaveCompania, l_TRABAJADOR.Clave, l_PERIODO.TipoNomina, l_PERIODO.Clave, l_COLEC("PERC").Total, L_SD_BASE, l_COLEC("51A").Total, l_COLEC("52").Total, 0, 0, 0, 0, 0, 0, l_COLEC("NOGR").Total)
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Builds concept 56 from a day count and one of four credit types: percentage or UMA, fixed
    ''' quota, or VSM. The total depends on the worker's credit fields and, when proportional, on
    ''' absence and incapacity rows since the credit started.
    ''' </summary>
    Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim l_CONCEPTO As CLS_CONCEPTO
            Dim l_PERIOD = mPERIODO
            Dim l_TRABAJADOR = mTRABAJADOR
            Dim l_DIAS As Double
            Dim l_sd_sdi
            ' Worker factor "C" (after trimming) uses a 30-day month; any other factor uses the
            ' real month length, so February 2023 gives 28. Only the fixed-quota branch reads this
            ' value.
            Dim l_DIAS_MES As Double = IIf(l_TRABAJADOR.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(l_PERIOD.FechaInicial.Year, l_PERIOD.FechaInicial.Month))

            Dim l_SD_UMA As Double
            Dim l_PORCENTAJE As Double = 0


            Dim quincenaEspecial = 0
            'INCREMENTO DE UN DIA PARA EL PERIODO
            If DateTime.DaysInMonth(l_PERIOD.FechaInicial.Year, l_PERIOD.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And l_TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then 'Se 30/30 pagar√° tambien el 31 de los meses de 31 d√≠as
                quincenaEspecial = 1
            End If

            l_CONCEPTO = mCONCEPTOS("56")

            ' Same priority as concept 52: the first nonzero of Cap1, Cap2 and Cap3, or 0; DNOM is
            ' not touched here.
            If l_CONCEPTO.Capturado Then
                If l_CONCEPTO.Cap1 <> 0 Then
                    l_CONCEPTO.Total = l_CONCEPTO.Cap1
                ElseIf l_CONCEPTO.Cap2 <> 0 Then
                    l_CONCEPTO.Total = l_CONCEPTO.Cap2
                ElseIf l_CONCEPTO.Cap3 <> 0 Then
                    l_CONCEPTO.Total = l_CONCEPTO.Cap3
                Else
                    l_CONCEPTO.Total = 0
                End If


            Else
                ' Movement type 1 forces the deduction to 0 before any credit type is considered.
                If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                    l_CONCEPTO.Total = 0
                    Exit Function
                End If

                ' Credit types outside these four leave the total as it came in.
                If mTRABAJADOR.TipoCredito = clsCreditInfonavit.Porcentaje_DescuentoInfo Or mTRABAJADOR.TipoCredito = clsCreditInfonavit.Cuota_Fija Or mTRABAJADOR.TipoCredito = clsCreditInfonavit.VSM Or mTRABAJADOR.TipoCredito = clsCreditInfonavit.UMA Then
                    If mTRABAJADOR.InfonavitProporcional = True Then
                        ' The proportional day count starts from DiasCalculoInfonavit. Each
                        ' absence row of type F, O, P, R or S and each incapacity row of type I, M
                        ' or T dated from the credit start to the period end then removes one day.
                        ' Dates are formatted as dd/MM/yyyy inside the filter strings.
                        l_DIAS = mTRABAJADOR.DiasCalculoInfonavit
                        Dim faltas = 0
                        Dim l_query As String
                        Dim t_rows As DataRow()
                        l_query = "(cve146='" & l_TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(l_TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(l_PERIOD.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                        t_rows = gdtFALTAS.Select(l_query)
                        faltas = t_rows.Length

                        l_query = "(CLAVE_TRABAJADOR='" & l_TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(l_TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(l_PERIOD.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                        t_rows = gdtINCAPACIDADES.Select(l_query)
                        faltas += t_rows.Length

                        l_DIAS -= faltas

                        ' Floored at 0 so that many absences cannot make the deduction negative.
                        If l_DIAS <= 0 Then l_DIAS = 0
                    Else
                        ' A non-proportional count adds the nominal, vacation, DIASC, pending and
                        ' SEPD day totals, plus the extra 31st day when it applies.
                        l_DIAS = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        l_DIAS += quincenaEspecial
                    End If

                    If mTRABAJADOR.TipoCredito = clsCreditInfonavit.Porcentaje_DescuentoInfo Or mTRABAJADOR.TipoCredito = clsCreditInfonavit.UMA Then
                        If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then 'se debe calcular el porcentaje del descuento que necesita
                            l_SD_UMA = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The integrated salary is expressed in multiples of the UMA or the
                            ' minimum wage; SDI 450 over 100 gives 4.5. The lookup matches the
                            ' range whose lower bound is strictly below this ratio and whose upper
                            ' bound is at or above it.
                            l_sd_sdi = mTRABAJADOR.SueldoIntegrado / l_SD_UMA
                            Dim t_descuentos = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & l_sd_sdi & " AND Rango_superior >= " & l_sd_sdi)
                            If t_descuentos.Length > 0 Then
                                ' A credit value of 20, 25 or 30 picks the matching table column,
                                ' and any other value is used directly as the percentage. If no
                                ' range matched, l_PORCENTAJE stays 0 and the total becomes 0.
                                If mTRABAJADOR.ValorCredito = 20 Then
                                    l_PORCENTAJE = t_descuentos(0).Item("20%")
                                Else
                                    If mTRABAJADOR.ValorCredito = 25 Then
                                        l_PORCENTAJE = t_descuentos(0).Item("25%")
                                    Else
                                        If mTRABAJADOR.ValorCredito = 30 Then
                                            l_PORCENTAJE = t_descuentos(0).Item("30%")
                                        Else
                                            l_PORCENTAJE = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            l_PORCENTAJE = mTRABAJADOR.ValorCredito
                        End If
                        ' A percentage of 20, SDI 500 and 15 days give 20*(500*15)/100 = 1500.
                        l_CONCEPTO.Total = (l_PORCENTAJE * (mTRABAJADOR.SueldoIntegrado * l_DIAS)) / 100
                        Dim pb = mTRABAJADOR.SueldoIntegrado
                        Dim v1 = l_PORCENTAJE / 100
                    Else
                        If mTRABAJADOR.TipoCredito = clsCreditInfonavit.Cuota_Fija Then
                            ' The fixed monthly quota is pro-rated by days: 3000 over a 30-day
                            ' month for 15 days gives 1500.
                            l_CONCEPTO.Total = ((mTRABAJADOR.ValorCredito / l_DIAS_MES) * l_DIAS)
                            Dim v1 = mTRABAJADOR.ValorCredito / 30
                            Dim v2 = l_DIAS
                        Else
                            If mTRABAJADOR.TipoCredito = clsCreditInfonavit.VSM Then
                                Dim l_subsidio As Double
                                ' A positive FactorSubcidio takes priority over the UMA or
                                ' minimum-wage choice. The credit value is doubled and spread over
                                ' the bimester's days. Factor 100, value 15, Dias_Bim 61 and 15
                                ' days give 3000/61*15 ≈ 737.70.
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    l_subsidio = gPARAMS02.FactorSubcidio
                                    l_CONCEPTO.Total = ((l_subsidio * mTRABAJADOR.ValorCredito) * 2 / l_PERIOD.Dias_Bim) * l_DIAS
                                    Dim v3 = ((l_subsidio * mTRABAJADOR.ValorCredito) / 30)
                                Else
                                    Dim l_uma As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    l_CONCEPTO.Total = ((l_uma * mTRABAJADOR.ValorCredito) * 2 / l_PERIOD.Dias_Bim) * l_DIAS
                                    Dim v3 = ((l_uma * mTRABAJADOR.ValorCredito) / 30)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try
    End Function

    '01062009 REEMBOLSO POR EL PAGO DE PREVIO PAGO
    '19 NOV 2020
    Function d_56B_REEMBOLSO_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured Cap1 sets 56B; otherwise the incoming total is kept.
        Try
            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("56B").Capturado Then
                l_COLEC("56B").Total = l_COLEC("56B").Cap1
            End If


        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)

        End Try
    End Function

    '17 NOV 2021
    '========================= 070215 ESTO ES PARA IMPLEMENTAR EL FINIQUITO Y EL PROCEDIMIENTO SE USA CUANDO ES UN AJUSTE DE UN PRESTAMO DE INFONAVIT FINIQUITADO PARA QUE EL TRABAJADOR NO PIERDA DEDUCCIONES Y NO TENGA PERDIDAS DE DINERO
    ' 18Nov2023 Ajuste falta de código
    Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim l_COLEC = mCONCEPTOS
            'Esto para permitir cargarlo en este concepto como INC de ser necesario.
            'C1 será el valor del ultimo pago de infonavit sero se mantiene la zona para el calculo.
            '20231128
            If l_COLEC("56A").Cap1 <> 0 Then
                l_COLEC("56A").Total = l_COLEC("56A").Cap1
            ElseIf l_COLEC("56A").Cap2 <> 0 Then
                l_COLEC("56A").Total = l_COLEC("56A").Cap2
            ElseIf l_COLEC("56A").Cap3 <> 0 Then
                l_COLEC("56A").Total = l_COLEC("56A").Cap3
            End If


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uses the same Cap1-to-Cap3 priority as 56A, ignoring Capturado. No return value is assigned,
    ''' so callers receive Nothing.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim l_COLEC = mCONCEPTOS

            If l_COLEC("56C").Cap1 <> 0 Then
                l_COLEC("56C").Total = l_COLEC("56C").Cap1
            ElseIf l_COLEC("56C").Cap2 <> 0 Then
                l_COLEC("56C").Total = l_COLEC("56C").Cap2
            ElseIf l_COLEC("56C").Cap3 <> 0 Then
                l_COLEC("56C").Total = l_COLEC("56C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)

        End Try
    End Function

End Class
