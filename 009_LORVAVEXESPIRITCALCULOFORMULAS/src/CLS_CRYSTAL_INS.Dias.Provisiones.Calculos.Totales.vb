' Computes day counts and cost provisions for one worker in one payroll period. It writes them
' into the shared concept collection. Each function reads worker and period data plus the totals
' of other concepts from that collection, then writes Total (and in one case Cap1) back and
' returns no value. Call order matters: DVIG must precede SEPD, and DAUS and DINCAP must precede
' PIMSP, PINFP and SAR. DNOM and DPEND must be set before the benefit provisions, and PERC must
' run after every concept it sums. Errors are shown in a message box and swallowed, so a failing
' concept keeps whatever total it already had.
#Region "Librerias"
Imports MinetraLogic
Imports LORVAVEX.ESPIRIT
#End Region

Partial Public Class CLS_CRYSTAL_INS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets the DVIG day count, either as a captured value or as the worker's days minus movement
    ''' days, clamped at zero.
    ''' </summary>
    Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDiasMovimientos As Double = 0
        Dim mfaltas As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DVIG takes Cap1 as its total and skips the whole formula, including the
            ' zero clamp.
            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1

            Else
                ' formula original (FIELD) : {lorvavex_calculo_nomina.dsvacaciones} + 
                '                            {lorvavex_calculo_nomina.dsfixed} + 
                '                            {lorvavex_calculo_nomina.dsextra} + 
                '                            {lorvavex_calculo_nomina.dshv} + 
                '                            {lorvavex_calculo_nomina.dspx} + 
                '                            {lorvavex_calculo_nomina.dsea}

                mDiasMovimientos = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                ' Sums the five absence concepts; this sum is used only to decide the override
                ' below, never subtracted.
                mfaltas = CONCEPTOS("DIASF").Total +
                          CONCEPTOS("DIASO").Total +
                          CONCEPTOS("DIASP").Total +
                          CONCEPTOS("DIASR").Total +
                          CONCEPTOS("DIASS").Total

                ' Example: DiasTrabajados 15, DVAC 3, DIASC 0, DPXP 1 gives 11.
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - mDiasMovimientos
                ' All three conditions must hold: PagoVigencia "NO", a category starting with "Q",
                ' and absences exceeding the worked days. Example: faltas 16 against 15 worked
                ' days resets DVIG to the full 15, ignoring movement days. And and AndAlso share
                ' precedence here, so the grouping is left to right.
                If gPARAMS02.PagoVigencia = "NO" _
                    AndAlso
                    Mid(PERIODO.Categoria, 1, 1) = "Q" _
                        And
                       mfaltas > TRABAJADOR.DiasTrabajados Then
                    CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados
                End If
                ' Keeps DVIG non-negative when movement days exceed worked days, e.g. 5 worked
                ' minus 7 movements gives 0.
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            ' TRABAJADOR is read inside the handler, so the worker key appears in the message only
            ' once the assignment above has run.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Derives SEPD as one sixth of the day concepts, then writes DAUS from either an absence sum
    ''' or a fixed 7. It therefore depends on DNOM and DVIG being computed first.
    ''' </summary>
    Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim mValor As Object
        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' formula original (FIELD) : ({lorvavex_calculo_nomina.dvig}) / 6

            If gPARAMS02.PagoVigencia = "NO" Then
                mValor = CONCEPTOS("DNOM").Total / 6
            Else
                mValor = CONCEPTOS("DVIG").Total / 6
            End If
            ' Cap1 always gets DNOM/6 and Total always gets DVIG/6, whatever PagoVigencia is.
            ' Example: DNOM 14 gives 2.333, DVIG 12 gives 2.
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            ' A seven-day period zeroes both SEPD values.
            If PERIODO.Dias = 7 Then
                CONCEPTOS("SEPD").Cap1 = 0
                CONCEPTOS("SEPD").Total = 0
            End If
            ' This overwrites DAUS.Total, so whichever of this function and c_DAUS_DiasAusentismos
            ' runs later decides the DAUS value that the provisions use.
            If gPARAMS02.PagoVigencia = "NO" _
                 Then
                'formula original 'DAUS'
                'cuando aplica el pago de vigencia el septimo dia ya se paga  solo tomar en cuenta catidades 0.0208
                'Formula : DIASF + DFINC + DIASM + DSDT + DIASO + DIASP + DIASR + DIASS
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                ' With PagoVigencia other than "NO", DAUS is forced to 7 regardless of the
                ' worker's absences.
                CONCEPTOS("DAUS").Total = 7      'siempre es el valor de dias
            End If


        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DAUS from the captured value or, failing that, from the worker's own absence days.
    ''' </summary>
    Function c_DAUS_DiasAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Any non-zero Cap1 counts as captured even when the Capturado flag is off, so a
            ' captured zero needs the flag.
            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absence records of type 'PE' that fall within the period and stores the
    ''' count as DPE.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim AUSENTISMOS As DataTable = TRABAJADOR.GetAusentismos
            Dim REGS As Integer
            ' With no absence table, REGS keeps its default 0, so DPE becomes 0.
            If Not AUSENTISMOS Is Nothing Then
                ' DataTable filter syntax needs #...# date literals in month/day/year order; both
                ' period bounds are inclusive.
                Dim mSQL As String = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                REGS = AUSENTISMOS.Select(mSQL).Length

            End If

            ' The total is a record count, so two 'PE' rows on the same date count as two.
            CONCEPTOS("DPE").Total = REGS
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC with no captured-value override.
    ''' </summary>
    Function c_DDESC_DiasDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule as DAUS: a non-zero Cap1 or the Capturado flag wins over the worker's
    ''' incapacity days.
    ''' </summary>
    Function c_DINCAP_DiasIncapacidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the PIMSP provision from eight components, each a daily base times days times a
    ''' percentage rate. It also stores two of those components separately in PROIV and PROCV.
    ''' </summary>
    Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TABLAIMSS As DataRow()
        Dim row As DataRow
        Dim uma As Double
        Dim cmp25 As Double
        Dim cmp3 As Double
        Dim cfp As Double = 0.0
        Dim cpp As Double = 0.0
        Dim pdp As Double = 0.0
        Dim crpp As Double = 0.0
        Dim crd As Double
        Dim rt2 As Double = 0.0
        Dim op As Double = 0.0
        Dim ivp As Double = 0
        Dim gp As Double = 0
        Dim dni As Double
        Dim pvci As Double


        Dim dnomr As Double
        Dim dpendr As Double

        Dim APINF As Double = 0.0
        Dim dias_asno As Integer
        Dim dias_asno_ign As Integer

        Try


            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ' The base is the daily UMA when the concept's AplicaUma is "SI", otherwise the
            ' minimum-wage parameter. cmp25 and cmp3 are caps of 25 and 3 times that base.
            uma = IIf(CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)  '''SM 
            cmp25 = uma * 25
            cmp3 = uma * 3


            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim dias_pf_vacio As Integer = 0



            ' Takes the rate row with the latest FECHA not after now. If none exists, every rate
            ' stays 0 and so does each component.
            TABLAIMSS = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If TABLAIMSS.Length > 0 Then
                row = TABLAIMSS(0)
                cfp = row.Item("cfp")
                cpp = row.Item("cpp")
                pdp = row.Item("pdp")
                crpp = row.Item("crpp")

                crd = row.Item("ivp")  '''' IV
                ivp = row.Item("guard")  '''' GUARDERIA
                op = row.Item("ivst")

                ' These three columns may be null in the table and fall back to 0; the others are
                ' read as-is.
                gp = IIf(IsDBNull(row.Item("retiro")) = False, row.Item("retiro"), 0)
                pvci = IIf(IsDBNull(row.Item("cvp")) = False, row.Item("cvp"), 0)
                APINF = IIf(IsDBNull(row.Item("APINF")) = False, row.Item("APINF"), 0)
            End If

            ' Splits absences into incapacity days (dias_asno_ign) and other absence days
            ' (dias_asno). Example: DAUS 3 and DINCAP 1 give 2 and 1. Assigning a Double to
            ' Integer rounds to the nearest whole number, with ties to even.
            dias_asno = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            dias_asno_ign = CONCEPTOS("DINCAP").Total


            ' The risk rate comes from the worker's first employer-registration row, or 0 when the
            ' worker has none.
            TABLAIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If TABLAIMSS.Length > 0 Then
                row = TABLAIMSS(0)
                rt2 = row.Item("RIESGO_TRABAJO")
            Else
                rt2 = 0
            End If


            ' cfp, pdp and crpp subtract only incapacity days. Example: UMA 100, 15 days, 1
            ' incapacity day, rate 20 gives 100*14*0.20 = 280. dias_pf_vacio is always 0 in this
            ' function.
            cfp = uma * (PERIODO.Dias + dias_pf_vacio - dias_asno_ign) * (cfp / 100)
            ' cpp applies only to the part of the integrated wage above three bases. Example: wage
            ' 400 and base 100 give (400-300)*days*rate/100; at or below 300 it is 0.
            If mTRABAJADOR.SueldoIntegrado > cmp3 Then
                cpp = (mTRABAJADOR.SueldoIntegrado - cmp3) * (PERIODO.Dias + dias_pf_vacio - dias_asno_ign) * (cpp / 100)
            Else
                cpp = 0
            End If

            pdp = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + dias_pf_vacio - dias_asno_ign) * (pdp / 100)
            crpp = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + dias_pf_vacio - dias_asno_ign) * (crpp / 100)
            ' rt2, ivp and the crd/dni alternatives subtract all absence days. Example: 15 days,
            ' DAUS 3 gives 12 days.
            rt2 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + dias_pf_vacio - (dias_asno_ign + dias_asno)) * (rt2 / 100)
            ' At or above 25 bases, crd uses uma*op as its daily amount instead of the worker's
            ' integrated wage.
            If mTRABAJADOR.SueldoIntegrado >= cmp25 Then
                crd = uma * op * ((PERIODO.Dias) - (dias_asno_ign + dias_asno)) * (crd / 100)
            Else
                crd = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + dias_pf_vacio - (dias_asno_ign + dias_asno)) * (crd / 100)
            End If



            ivp = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + dias_pf_vacio - (dias_asno_ign + dias_asno)) * (ivp / 100)


            ' The same 25-base threshold picks the daily amount for dni. pvci is reassigned from
            ' APINF only after dni has used the cvp rate.
            If mTRABAJADOR.SueldoIntegrado >= (cmp25) Then
                dni = (uma * op) * (PERIODO.Dias + dias_pf_vacio - (dias_asno_ign + dias_asno)) * (pvci / 100)
                dnomr = CONCEPTOS("DNOM").Total
                dpendr = CONCEPTOS("DPEND").Total
                pvci = APINF / 100
            Else
                dni = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + dias_pf_vacio - (dias_asno_ign + dias_asno)) * (pvci / 100)
                dnomr = mTRABAJADOR.SueldoIntegrado
                dpendr = CONCEPTOS("DNOM").Total
                dpendr = CONCEPTOS("DPEND").Total
                pvci = APINF / 100
            End If

            ' PROIV and PROCV get the crd and dni components before they are added into the PIMSP
            ' sum.
            CONCEPTOS("PROIV").Total = crd
            CONCEPTOS("PROCV").Total = dni

            ' The PIMSP total is the sum of exactly these eight components.
            CONCEPTOS("PIMSP").Total = cfp + cpp + pdp + crpp + rt2 + crd + ivp + dni


        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions PINFP at 5% of the integrated wage over the period days less DAUS days, plus one
    ''' extra day in the case below.
    ''' </summary>
    Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO


            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim dias_pf_vacio As Integer = 0
            Dim dias_pf As Integer
            ' One extra day is added only in a 31-day month, for a category starting "Q", when the
            ' period is the month end, for a worker type starting "C", and when PagoConfianza is
            ' set. The same test appears in AGUI, PVAC and SAR.
            If dias_del_mes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dias_pf_vacio = 1

            dias_pf = CONCEPTOS("DAUS").Total
            ' Example: wage 500, 15 days, extra day 1, DAUS 2 gives 500*14*0.05 = 350.
            CONCEPTOS("PINFP").Total = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + dias_pf_vacio - dias_pf) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provisions PROAG as a daily share of the table's year-end bonus days, applied to DNOM plus
    ''' DPEND days at the daily wage.
    ''' </summary>
    Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ROWS() As DataRow
            Dim AGUINALDO As Double
            CONCEPTOS = mCONCEPTOS
            ' Adding 1 means a worker in the first year looks up seniority row 1. When no row
            ' matches type and seniority, the provision is 0.
            Dim ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If ROWS.Length > 0 Then
                ' Example: 15 bonus days, DNOM 14, DPEND 1, daily wage 300 gives 15/365*15*300 =
                ' 184.93.
                AGUINALDO = (CInt(ROWS(0).Item("dias_aguinaldo")) / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS("PROAG").Total = AGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as PROAG but includes the extra month-end day, and writes AGUI.
    ''' </summary>
    Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ROWS() As DataRow
            Dim AGUINALDO As Double

            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim dias_pf_vacio As Integer = 0
            If dias_del_mes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dias_pf_vacio = 1

            Dim ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If ROWS.Length > 0 Then
                ' With the extra day, the example above becomes 15/365*16*300 = 197.26.
                AGUINALDO = (CInt(ROWS(0).Item("dias_aguinaldo")) / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + dias_pf_vacio) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS("AGUI").Total = AGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same lookup as AGUI but uses dias_vacaciones, and writes PVAC.
    ''' </summary>
    Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim ROWS() As DataRow
            Dim VACACIONES As Double

            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim dias_pf_vacio As Integer = 0
            If dias_del_mes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dias_pf_vacio = 1

            Dim ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If ROWS.Length > 0 Then
                ' Example: 12 vacation days, 15 paid days, wage 300 gives 12/365*15*300 = 147.95.
                VACACIONES = (CInt(ROWS(0).Item("dias_vacaciones")) / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + dias_pf_vacio) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS("PVAC").Total = VACACIONES

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provisions PROPV as the vacation provision scaled by the table's porcentaje_prima; it adds
    ''' no extra month-end day.
    ''' </summary>
    Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ROWS() As DataRow
            Dim PRIMAVACA As Double
            Dim DIASVACA As Integer
            Dim DIASPRIMA As Double
            CONCEPTOS = mCONCEPTOS
            Dim ANTIGUEDAD As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ROWS = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & ANTIGUEDAD & "'")
            If ROWS.Length > 0 Then
                DIASVACA = ROWS(0).Item("dias_vacaciones")
                DIASPRIMA = ROWS(0).Item("porcentaje_prima")
                ' Example: 12 days, DNOM+DPEND 15, wage 300, prima 25 gives 147.95*0.25 = 36.99.
                PRIMAVACA = (DIASVACA / 365) * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (DIASPRIMA / 100)
            End If

            CONCEPTOS("PROPV").Total = PRIMAVACA

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provisions SAR at 2% of the integrated wage, over the same day count as PINFP.
    ''' </summary>
    Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim SAR As Double

            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim dias_pf_vacio As Integer = 0
            Dim dias_pf As Integer
            If dias_del_mes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then dias_pf_vacio = 1
            dias_pf = CONCEPTOS("DAUS").Total

            ' Example: wage 500 over 14 net days gives 140.
            SAR = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + dias_pf_vacio - dias_pf) * 0.02
            CONCEPTOS("SAR").Total = SAR

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets a fixed AYDE amount for active workers matching the type, company and branch keys
    ''' below.
    ''' </summary>
    Function c_AYDE_Deportes_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' When the worker does not match, AYDE is not reset, so it keeps any earlier total.
            If TRABAJADOR.Activo AndAlso TRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043" Then
                CONCEPTOS("AYDE").Total = 210
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes PERC and NOGR by walking every concept; it must run after all the concepts it
    ''' sums.
    ''' </summary>
    Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTO As CLS_CONCEPTO
        Try
            ' Zeroing both first keeps repeated calls from accumulating onto earlier sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each CONCEPTO In mCONCEPTOS
                ' PERC adds every "P" concept flagged Totaliza.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += CONCEPTO.Total
                End If
                ' NOGR adds every "P" concept of class "AJUSTE", whether or not it totalizes. A
                ' concept meeting both tests is counted in both sums.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += CONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
