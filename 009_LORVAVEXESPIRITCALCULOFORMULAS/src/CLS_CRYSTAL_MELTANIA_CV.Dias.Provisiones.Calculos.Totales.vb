' Computes one worker's day counts and employer provisions for one payroll period. Each function
' writes its result into the Total (and sometimes Cap1) of a concept, looked up by key, in the
' shared concept collection. Many functions read totals that other functions write, so call order
' matters: DVIG reads DVAC, DIASC, DPXP and the DIAS* totals; SEPD reads DNOM and DVIG and then
' overwrites DAUS; the IMSS, INFONAVIT and SAR provisions read DAUS and DINCAP; PERC adds up the
' perception concepts last. Rates and lookups come from gPARAMS02 and global tables. Each function
' catches its own exceptions, shows a message box and returns no explicit value.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.LOGIC
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Espirit_INVERT_DATA.LORVAVEX.ESPIRIT.DATA
Imports MinetraLogic.v5_2_5_2

Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO

#Region "PERCEPCIONES"
    ''' <summary>OBTENER DIAS TRABAJADOS</summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim DISFRUTE_TOTAL As Double = 0
        Dim PENDIENTES_PAGO As Double = 0


        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DVIG wins outright, so none of the derivation below runs, including the
            ' clamp to zero.
            If CONCEPTOS("DVIG").Capturado = True Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else

                ' DISFRUTE_TOTAL holds the days to subtract from worked days. PENDIENTES_PAGO is
                ' only used by the quincenal check further down.
                DISFRUTE_TOTAL = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total + CONCEPTOS("DPXP").Total
                PENDIENTES_PAGO = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total


                ' Example: DiasTrabajados 15 with DVAC 3, DIASC 0 and DPXP 1 gives DVIG 11.
                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - DISFRUTE_TOTAL

                ' Applies only when PagoVigencia is "NO" and the period category starts with "Q".
                ' If the DIASF/DIASO/DIASP/DIASR/DIASS days exceed worked days, DVIG goes back to
                ' the full worked days and the subtraction is undone. Example: worked 15 and
                ' pending 16 gives DVIG 15.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If (Mid(PERIODO.Categoria, 1, 1) = "Q") And ((PENDIENTES_PAGO) > TRABAJADOR.DiasTrabajados) Then
                        CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados
                    End If
                End If

                ' A negative result, for example subtracted days larger than worked days, is
                ' floored at 0.
                If CONCEPTOS("DVIG").Total < 0 Then
                    CONCEPTOS("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>RESULTADO SE PASA  B3</summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            Dim DV = IIf(gPARAMS02.PagoVigencia = "NO", CONCEPTOS("DNOM").Total / 6, CONCEPTOS("DVIG").Total / 6)


            ' Cap1 always receives DNOM/6 and Total receives DVIG/6, whatever PagoVigencia is.
            ' Example: DVIG 12 gives a SEPD total of 2.
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = CONCEPTOS("DVIG").Total / 6

            ' A seven-day period zeroes both values, so weekly periods get no extra SEPD here.
            If PERIODO.Dias = 7 Then
                CONCEPTOS("SEPD").Cap1 = 0
                CONCEPTOS("SEPD").Total = 0
            End If

            ' Overwrites DAUS as well. With PagoVigencia "NO" it becomes the sum of the listed
            ' absence and incapacity totals; otherwise it becomes a fixed 7. Whichever of this
            ' method and c_DAUS_DiasAusentismos runs later decides DAUS.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                CONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>RESULTADO SE PASA  B4</summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ' Any nonzero Cap1 or a captured flag makes Cap1 the total, even a captured 0. Only
            ' when neither holds does the worker's own DiasAusentismo apply.
            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado = True Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>RESULTADO SE PASA  B5</summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DT As DataTable
            Dim Dias As Integer
            Dim tmp As String

            ' If GetAusentismos returns Nothing, Dias keeps its default of 0 and DPE becomes 0.
            DT = TRABAJADOR.GetAusentismos
            If Not DT Is Nothing Then
                ' Builds a DataTable filter with #MM/dd/yyyy# date literals. The date range is
                ' inclusive at both ends, and only rows of type 'PE' count.
                tmp = "(" & "fecha_ausentismo" & ">" & "=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (" & "fecha_ausentismo" & "<" & "=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                ' The result counts matching rows, not summed durations, so each absence row
                ' counts as one day.
                Dias = DT.Select(tmp).Length
            End If
            CONCEPTOS("DPE").Total = Dias

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>RESULTADO SE PASA  B6</summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Copies the worker's rest days directly, with no captured-value override like DAUS
            ' and DINCAP have.
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary> DINCAP INCAPACIDAD B7s</summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same override rule as DAUS: a nonzero or captured Cap1 replaces the worker's
            ' DiasIncapacidad.
            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado = True Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the IMSS provision from eight parts, each a base times a net day count times a
    ''' percentage rate. The two IV/CV parts are also stored separately in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The base is the daily UMA when the PIMSP concept's AplicaUma is "SI", and the
            ' minimum salary otherwise. Umas3 and Umas25 are the thresholds at 3 and 25 times that
            ' base.
            Dim Umas As Double = IIf(Conceptos("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Umas25 = Umas * 25
            Dim Umas3 = Umas * 3
            Dim DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))

            ' DiasExive stays 0 in this method, so it adds nothing to any day count below.
            Dim DiasExive As Integer = 0
            Dim Dt() As DataRow
            Dim Dr As DataRow
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim IVGDF As Double
            Dim GUARD As Double
            Dim IVST As Double
            Dim CVP As Double
            Dim APINF As Double

            ' Takes the newest rate row dated at or before now, because rows are sorted by FECHA
            ' descending and the first is used. If no row matches, every rate stays 0 and only the
            ' risk term can be nonzero.
            Dt = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If Dt.Length > 0 Then
                Dr = Dt(0)
                CFP = Dr("cfp")
                CPP = Dr("cpp")
                PDP = Dr("pdp")
                CRPP = Dr("crpp")
                IVGDF = Dr("ivp")
                GUARD = Dr("guard")
                IVST = Dr("ivst")
                ' Only retiro, cvp and APINF are checked for DBNull and replaced with 0. The other
                ' columns are converted directly.
                Dim IVIMS As Double = IIf(IsDBNull(Dr("retiro")) = False, Dr("retiro"), 0)
                CVP = IIf(IsDBNull(Dr("cvp")) = False, Dr("cvp"), 0)
                APINF = IIf(IsDBNull(Dr("APINF")) = False, Dr("APINF"), 0)
            End If

            ' Non-incapacity absences are DAUS minus DINCAP. Assigning to Integer rounds any
            ' fractional day totals.
            Dim Dfaltas As Integer = Conceptos("DAUS").Total - Conceptos("DINCAP").Total
            Dim DIncap As Integer = Conceptos("DINCAP").Total

            ' The work-risk rate comes from the first employer-registration row for this worker's
            ' key, and is 0 when none exists.
            Dt = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            Dim RT As Double
            If Dt.Length > 0 Then
                Dr = Dt(0)
                RT = Dr("RIESGO_TRABAJO")
            Else
                RT = 0
            End If


            ' Example: base 100, 15-day period, 2 incapacity days and CFP 20 gives 100 × 13 × 0.20
            ' = 260.
            Dim CF_DAF = Umas * (Periodo.Dias + DiasExive - DIncap) * (CFP / 100)
            Dim EX As Double = 0
            ' The excess part applies only above three times the base. Example: SueldoIntegrado
            ' 500 with base 100 charges (500 − 300) × 13 days × CPP%.
            If mTRABAJADOR.SueldoIntegrado > Umas3 Then
                EX = (mTRABAJADOR.SueldoIntegrado - Umas3) * (Periodo.Dias + DiasExive - DIncap) * (CPP / 100)
            End If

            ' This part and the next use the full integrated salary, with only incapacity days
            ' removed.
            Dim PD_DAF = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + DiasExive - DIncap) * (PDP / 100)

            Dim RCVIDN As Double = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + DiasExive - DIncap) * (CRPP / 100)

            ' From here on, the day count removes both incapacity and other absences.
            Dim IVGDF_DAF As Double = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + DiasExive - (DIncap + Dfaltas)) * (RT / 100)
            Dim IVGDFND_DAF As Double
            ' At or above 25 times the base, Umas × IVST replaces the worker's salary. This
            ' branch's day count uses Periodo.Dias without DiasExive.
            If mTRABAJADOR.SueldoIntegrado >= Umas25 Then
                IVGDFND_DAF = Umas * IVST * (Periodo.Dias - (DIncap + Dfaltas)) * (IVGDF / 100)
            Else
                IVGDFND_DAF = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + DiasExive - (DIncap + Dfaltas)) * (IVGDF / 100)
            End If

            ' The GUARD rate applies to the integrated salary over the same net days as the risk
            ' term.
            Dim GUARD_DAF As Double = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + DiasExive - (DIncap + Dfaltas)) * (GUARD / 100)

            Dim OTROS_IMS_DAF As Double
            If mTRABAJADOR.SueldoIntegrado >= Umas25 Then
                ' Uses the same 25-times-base switch as the IVGDF part, here with the CVP rate.
                OTROS_IMS_DAF = Umas * IVST * (Periodo.Dias + DiasExive - (DIncap + Dfaltas)) * (CVP / 100)
                Dim x1 = Conceptos("DNOM").Total
                Dim x2 = Conceptos("DPEND").Total
                Dim x3 = APINF / 100
            Else
                OTROS_IMS_DAF = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + DiasExive - (DIncap + Dfaltas)) * (CVP / 100)

                Dim y1 = mTRABAJADOR.SueldoIntegrado
                Dim y2 = Conceptos("DNOM").Total
                Dim y3 = Conceptos("DPEND").Total
                Dim y4 = APINF / 100
            End If

            ' PROIV and PROCV expose these two parts alone, while PIMSP receives the sum of all
            ' eight.
            Conceptos("PROIV").Total = IVGDFND_DAF
            Conceptos("PROCV").Total = OTROS_IMS_DAF

            Conceptos("PIMSP").Total = CF_DAF + EX + PD_DAF + RCVIDN + IVGDF_DAF + IVGDFND_DAF + GUARD_DAF + OTROS_IMS_DAF

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim DExistentes As Integer = 0
            ' Adds one day when the month has 31 days, the category starts with "Q", the period
            ' closes the month, the worker type starts with "C" and PagoConfianza is True. Because
            ' And is used, every operand is evaluated.
            If DiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin = True And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DExistentes = 1
            End If
            Dim DAus As Integer = Conceptos("DAUS").Total

            ' Example: SueldoIntegrado 400, 15-day period, the extra day and DAUS 2 gives 400 × 14
            ' × 0.05 = 280. If DAUS exceeds the period days, the result goes negative.
            Conceptos("PINFP").Total = Trabajador.SueldoIntegrado * (Periodo.Dias + DExistentes - DAus) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DateDiff by year counts calendar-year boundaries crossed, not completed years. A
            ' hire late in one year with a period ending early the next therefore yields 2.
            Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Seniority is matched as text against the factor table for the worker type. With no
            ' matching row, DAF stays 0 and PROAG is set to 0.
            Dim ADR() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim DAF As Double

            If ADR.Length > 0 Then
                ' Example: 15 bonus days, DNOM + DPEND of 15 and SueldoDiario 365 gives 15/365 ×
                ' 15 × 365 = 225.
                DAF = (CInt(ADR(0)("dias_aguinaldo")) / 365) * (Conceptos("DNOM").Total + Conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            Conceptos("PROAG").Total = DAF

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim DExistentes As Integer = 0
            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin = True And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DExistentes = 1
            End If


            Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ADR() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim DAF As Double

            If ADR.Length > 0 Then
                ' Same formula as PROAG, except the 31-day extra day is added to the paid days and
                ' the result goes to AGUI.
                DAF = (CInt(ADR(0)("dias_aguinaldo")) / 365) * (Conceptos("DNOM").Total + Conceptos("DPEND").Total + DExistentes) * mTRABAJADOR.SueldoDiario
            End If

            Conceptos("AGUI").Total = DAF

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMes = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Dim DExistentes As Integer = 0
            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin = True And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DExistentes = 1
            End If

            Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ADR() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim DAF As Double

            If ADR.Length > 0 Then
                ' Same shape as AGUI but driven by dias_vacaciones, including the extra-day rule.
                DAF = (CInt(ADR(0)("dias_vacaciones")) / 365) * (Conceptos("DNOM").Total + Conceptos("DPEND").Total + DExistentes) * mTRABAJADOR.SueldoDiario
            End If

            Conceptos("PVAC").Total = DAF

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim ADR() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            Dim DAF As Double


            If ADR.Length > 0 Then
                Dim DiasVacaciones As Integer = ADR(0)("dias_vacaciones")
                Dim PorcentajePrima As Double = ADR(0)("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, SueldoDiario 365 and a 25% premium
                ' gives 12 × 15 × 0.25 = 45. No extra day is added here.
                DAF = (DiasVacaciones / 365) * (Conceptos("DNOM").Total + Conceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
            End If

            Conceptos("PROPV").Total = DAF

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO

            Dim DiasMes = DateTime.DaysInMonth(Year(Periodo.FechaInicial), Month(Periodo.FechaInicial))
            Dim DExistentes As Integer = 0
            If DiasMes = 31 And Mid(Periodo.Categoria, 1, 1) = "Q" And Periodo.IsMesFin = True And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                DExistentes = 1
            End If
            Dim DAus As Integer = Conceptos("DAUS").Total

            ' Uses the same net days as INFONAVIT at a 2% rate. Example: 400 × 14 × 0.02 = 112.
            Dim DAF As Double = mTRABAJADOR.SueldoIntegrado * (Periodo.Dias + DExistentes - DAus) * 0.02
            Conceptos("SAR").Total = DAF

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim MiConcepto As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            ' The fixed 210 is set only for an active "SAB" worker in company "003", branch "043".
            ' In every other case AYDE is left untouched rather than reset.
            If Trabajador.Activo = True Then
                If Trabajador.TipoTrabajador.Trim = "SAB" Then
                    If Trabajador.ClaveCompania.Trim = "003" And Trabajador.ClaveSucursal.Trim = "043" Then
                        MiConcepto("AYDE").Total = 210
                    End If

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO

            ' Both totals are reset first, so calling this again does not keep adding to earlier
            ' sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each CONCEPTO In mCONCEPTOS
                ' Only perceptions flagged Totaliza feed PERC, while AJUSTE-class perceptions feed
                ' NOGR. A concept meeting both tests counts in both.
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += CONCEPTO.Total
                End If
                If CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += CONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try


    End Function

#End Region


End Class
