' Payroll formulas for one worker and one period: each method reads totals of other concepts,
' keyed by short codes in the shared CLS_COLLECTION_CONCEPTOS, and writes its own concept's Total
' back into that same collection, which is the only way results leave these functions. Call order
' therefore matters: DVIG feeds SEPD, DAUS and DINCAP feed the IMSS, INFONAVIT and SAR provisions,
' DNOM and DPEND feed the aguinaldo and vacation provisions, and PERC must run after every
' perception it sums. Rates and lookups come from the globals gPARAMS02, dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION. Every method catches its own exceptions and shows a
' message box instead of rethrowing, so a failure leaves the target Total at whatever it held
' before.
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

#Region "CRISTAL"

    ''' <summary>
    ''' Computes days in force (DVIG). A captured value (Cap1) always wins; otherwise the result is
    ''' worked days minus vacation, DIASC and DPXP days, then clamped at zero. Example:
    ''' DiasTrabajados 15, DVAC 2, DIASC 1, DPXP 0 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                         )
        Dim DVIG, DVAC, DIASC, DPXP, DNOM, DIAS As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        DVIG = 0.0 : DVAC = 0.0 : DIASC = 0.0 : DPXP = 0.0 : DNOM = 0.0
        DIAS = 0.0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else

                '..... DIAS DE VIGENCIA
                DVAC = CONCEPTOS("DVAC").Total
                DIASC = CONCEPTOS("DIASC").Total
                DPXP = CONCEPTOS("DPXP").Total

                ' DIAS adds up the five absence-type day concepts; it is used only in the
                ' quincenal check below, not in the subtraction.
                DIAS = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

                CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - (DVAC + DIASC + DPXP)

                ' When vigencia is not paid, the category's first letter is "Q", and those absence
                ' days exceed worked days, the subtraction is discarded and DVIG falls back to the
                ' full worked days. Example: worked 15, absences 16 gives 15, not 15 minus DVAC,
                ' DIASC and DPXP.
                If gPARAMS02.PagoVigencia = "NO" AndAlso
                    (Mid(PERIODO.Categoria, 1, 1) = "Q" And DIAS > TRABAJADOR.DiasTrabajados) Then
                    CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados
                End If
                ' Runs after the override so that any negative result from the subtraction is
                ' stored as 0.
                If CONCEPTOS("DVIG").Total < 0 Then CONCEPTOS("DVIG").Total = 0

            End If

        Catch ex As Exception

            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes the seventh-day amount as one sixth of a day count and also overwrites DAUS. When
    ''' DAUS is also computed by c_DAUS_DiasAusentismos, whichever of the two runs last decides the
    ''' stored DAUS.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                )
        Dim SUBS, DNOM, DVIG As Double
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' The base is DNOM when PagoVigencia is "NO" and DVIG otherwise, so DVIG must already
            ' be computed in the second case. Example: DVIG 12 gives SEPD 2.
            If gPARAMS02.PagoVigencia = "NO" Then
                SUBS = CONCEPTOS("DNOM").Total / 6
            Else
                SUBS = CONCEPTOS("DVIG").Total / 6
            End If

            ' Cap1 always keeps the DNOM-based sixth, regardless of PagoVigencia, so it can differ
            ' from Total when the DVIG path is taken.
            CONCEPTOS("SEPD").Cap1 = CONCEPTOS("DNOM").Total / 6
            CONCEPTOS("SEPD").Total = SUBS
            ' Seven-day (weekly) periods get no separate seventh-day amount; both Cap1 and Total
            ' are zeroed.
            If PERIODO.Dias = 7 Then
                CONCEPTOS("SEPD").Cap1 = 0
                CONCEPTOS("SEPD").Total = 0
            End If

            'PAGO PROPORCIONAL POR DIAS AUSENTISMOS
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total +
                    CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total +
                    CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            Else
                CONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception

            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Sets DAUS from the captured Cap1 when one was entered (a nonzero Cap1 or the Capturado
    ''' flag), else from the worker's own absence-day count. The ANUALES, SALDOS and TIEMPOEXTRA
    ''' parameters are copied into locals but not used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         )
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SALDOS As CLS_SALDOS_COLLECTION
        Dim TIEMPOEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            SALDOS = mSALDOS
            TIEMPOEXTRA = mTIEMPoEXTRA

            ' Or is not short-circuiting, so both operands are evaluated. A nonzero Cap1 counts as
            ' captured even when Capturado is False.
            If Not (CONCEPTOS("DAUS").Cap1 = 0) Or CONCEPTOS("DAUS").Capturado Then
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose date lies in the period, both ends
    ''' inclusive, and stores that count as DPE days.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         )
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SALDOS As CLS_SALDOS_COLLECTION
        Dim TIEMPOEXTRA As CLS_TIEMPoEXTRA_COLLECTION
        Dim rsAUSENTISMOS As DataTable
        Dim wcAUSENTISMOS, wcFORMULA As String
        Dim NumRows, ValorCapturado As Integer
        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS
            ANUALES = mANUALES
            SALDOS = mSALDOS
            TIEMPOEXTRA = mTIEMPoEXTRA

            rsAUSENTISMOS = TRABAJADOR.GetAusentismos

            ' When the worker has no absence table, NumRows keeps its Integer default of 0, so DPE
            ' is written as 0 rather than left unchanged.
            If Not rsAUSENTISMOS Is Nothing Then
                ' DataTable filter expressions take date literals between # signs in
                ' month/day/year order, which is why the dates are formatted as MM/dd/yyyy.
                wcAUSENTISMOS = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#)" &
                    " AND (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#)" &
                    " AND (tipo_ausentismo IN ('PE'))"
                NumRows = rsAUSENTISMOS.Select(wcAUSENTISMOS).Length
            End If

            CONCEPTOS("DPE").Total = NumRows

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC with no capture override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                         )
        Try

            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception

            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Same capture-or-default rule as DAUS: a nonzero Cap1 or the Capturado flag keeps the
    ''' captured value, otherwise the worker's incapacity days are used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                            )

        Try

            If Not (mCONCEPTOS("DINCAP").Cap1 = 0) Or mCONCEPTOS("DINCAP").Capturado Then
                mCONCEPTOS("DINCAP").Total = mCONCEPTOS("DINCAP").Cap1
            Else
                mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds the IMSS employer provision from eight contribution parts. Each part is a daily base
    ''' times a day count times a percentage rate. Two of the parts are also exposed separately as
    ''' PROIV and PROCV, and PIMSP receives their sum.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                  )
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim daUMA, topeSUELDOFIJO, topeSUELDOVARIABLE As Double
        Dim factorENFERMEDAD, factorENFERMEDADEXCEDENTE, factorINVALIDEZPENSIONADO, factorCrecPensionado, diasDEL_MES, factorRIESGO, factorINVERSION As Double
        Dim factorVEJEZ, factorGUARDERIAS, factorREFUERZO As Double
        Dim tipoCLIENTE, wcPAT, wcCR As String
        Dim rsPAT As DataRow()
        Dim PROPORCIONAL, EXCEDENTE, INVALIDEZ, RIESGO, INVERSION, ENFERMEDAD, VEJEZ As Double
        Dim ENFERMEDADCUO, REFUERZO, CONTGUARDERIA As Double
        Dim DIASMENSUALES, EXTEMP, PEXT As Integer
        Dim dctaxmes As Double
        Dim pEMP As Boolean
        Dim Retiro, CVP, APINF As Double

        Dim rDoS As DataRow
        Try

            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            '---
            daUMA = IIf(CONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            topeSUELDOFIJO = daUMA * 25       'Para Prov.
            topeSUELDOVARIABLE = daUMA * 3    'Para Prov.
            ' Days in the month of the period's start date are computed here but not used by the
            ' formulas below.
            DIASMENSUALES = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            '------------------------------------------------------------------------------------------------------------------------------
            ' PORCENTAJES POR MES
            Dim diaMES As Integer = 0
            Dim rsIMSS As DataRow()
            Dim rsPIMSS As DataRow
            ' Takes the most recent rate row dated no later than now. If no row matches, every
            ' rate stays 0 and the parts that use them come out as 0.
            rsIMSS = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")
            If rsIMSS.Length > 0 Then

                rsPIMSS = rsIMSS(0)
                factorENFERMEDAD = rsPIMSS("cfp")
                factorENFERMEDADEXCEDENTE = rsPIMSS("cpp")
                factorINVALIDEZPENSIONADO = rsPIMSS("pdp")
                factorCrecPensionado = rsPIMSS("crpp")
                factorRIESGO = rsPIMSS("ivp")
                factorGUARDERIAS = rsPIMSS("guard")
                factorINVERSION = rsPIMSS("ivst")
                ' Only these three columns are checked for DBNull and replaced by 0.
                Retiro = IIf(Not IsDBNull(rsPIMSS("retiro")), rsPIMSS("retiro"), 0)
                CVP = IIf(Not IsDBNull(rsPIMSS("cvp")), rsPIMSS("cvp"), 0)
                APINF = IIf(Not IsDBNull(rsPIMSS("APINF")), rsPIMSS("APINF"), 0)

            End If
            '------------------------------------------------------------------------------------------------------------------------------

            EXTEMP = CONCEPTOS("DAUS").Total - CONCEPTOS("DINCAP").Total
            PEXT = CONCEPTOS("DINCAP").Total
            '---

            wcPAT = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
            ' The employer-registry row is matched by worker key. Its RIESGO_TRABAJO percentage is
            ' used as the rate for RIESGO, and 0 is used when no row exists.
            rsPAT = gdtREgPATRONALES.Select(wcPAT)
            If rsPAT.Length > 0 Then
                rDoS = rsPAT(0)
                factorVEJEZ = rDoS.Item("RIESGO_TRABAJO")
            Else
                factorVEJEZ = 0
            End If

            '--- CUOTAS OBREO PATRONALES
            ENFERMEDADCUO = (daUMA) * (PERIODO.Dias + diaMES - PEXT) * ((factorENFERMEDAD) / 100)
            ' Only the part of the integrated salary above 3 times the reference pays the
            ' excedente rate. Example: SDI 400, cap 300, rate 1 and 13 days gives 100 × 13 × 0.01
            ' = 13.
            If mTRABAJADOR.SueldoIntegrado > topeSUELDOVARIABLE Then
                EXCEDENTE = ((mTRABAJADOR.SueldoIntegrado - topeSUELDOVARIABLE) * (PERIODO.Dias + diaMES - PEXT) * ((factorENFERMEDADEXCEDENTE) / 100))
            Else
                EXCEDENTE = 0
            End If
            INVALIDEZ = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias + diaMES - PEXT) * ((factorINVALIDEZPENSIONADO) / 100)
            REFUERZO = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias + diaMES - PEXT) * ((factorCrecPensionado) / 100)
            ' RIESGO, INVERSION, CONTGUARDERIA and ENFERMEDAD also remove the other absence days
            ' (EXTEMP), whereas the earlier parts remove only incapacity days.
            RIESGO = (mTRABAJADOR.SueldoIntegrado) * ((PERIODO.Dias + diaMES) - (PEXT + EXTEMP)) * ((factorVEJEZ) / 100)
            ' At or above the 25× cap, the salary base is replaced by the reference times the ivst
            ' column value; below it, the worker's integrated salary is used directly.
            If mTRABAJADOR.SueldoIntegrado >= topeSUELDOFIJO Then
                INVERSION = (daUMA * factorINVERSION) * ((PERIODO.Dias) - (PEXT + EXTEMP)) * ((factorRIESGO) / 100)
            Else
                INVERSION = (mTRABAJADOR.SueldoIntegrado) * ((PERIODO.Dias + diaMES) - (PEXT + EXTEMP)) * ((factorRIESGO) / 100)
            End If
            CONTGUARDERIA = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias + diaMES - (PEXT + EXTEMP)) * ((factorGUARDERIAS) / 100)
            ' Same cap switch, applied with the cvp rate. Only ENFERMEDAD from this block reaches
            ' the stored totals.
            If mTRABAJADOR.SueldoIntegrado >= topeSUELDOFIJO Then
                ENFERMEDAD = (daUMA * factorINVERSION) * (PERIODO.Dias + diaMES - (PEXT + EXTEMP)) * ((CVP) / 100)
                dctaxmes = CONCEPTOS("DNOM").Total
                Dim dPend = CONCEPTOS("DPEND").Total
                Dim dVAC = APINF / 100
            Else
                ENFERMEDAD = (mTRABAJADOR.SueldoIntegrado) * (PERIODO.Dias + diaMES - (PEXT + EXTEMP)) * ((CVP) / 100)
                dctaxmes = mTRABAJADOR.SueldoIntegrado
                dctaxmes = CONCEPTOS("DNOM").Total
                Dim dPend = CONCEPTOS("DPEND").Total
                Dim dVAC = APINF / 100
            End If
            '---

            CONCEPTOS("PROIV").Total = INVERSION
            CONCEPTOS("PROCV").Total = ENFERMEDAD
            CONCEPTOS("PIMSP").Total = (ENFERMEDADCUO + EXCEDENTE + INVALIDEZ + REFUERZO + RIESGO + INVERSION + CONTGUARDERIA + ENFERMEDAD)
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' INFONAVIT provision: 5% of the integrated salary times the period days, plus one optional
    ''' extra day, minus absence days. DAUS must be final before this runs.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                       )
        Dim bTRABAJADOR As CLS_TRABAJADORc
        Dim bCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim bPERIODO As CLS_PERIODO
        Dim diasMES, diaMES, d, pAUS As Integer


        Try
            bTRABAJADOR = mTRABAJADOR
            bCONCEPTOS = mCONCEPTOS
            bPERIODO = mPERIODO
            diasMES = Date.DaysInMonth(Year(bPERIODO.FechaInicial), Month(bPERIODO.FechaInicial))
            diaMES = 0
            d = 0
            ' One extra day is added only when all five conditions hold: the start month has 31
            ' days, the category starts with "Q", the period ends the month, the worker type
            ' starts with "C", and PagoConfianza is on.
            If diasMES = 31 And Mid(bPERIODO.Categoria, 1, 1) = "Q" And (bPERIODO.IsMesFin) And Mid(bTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                d = 1
            End If
            pAUS = bCONCEPTOS("DAUS").Total
            ' Example: SDI 500, 15 days, extra day 1, DAUS 2 gives 500 × 14 × 0.05 = 350. The DAUS
            ' total is rounded to whole days when assigned to pAUS.
            bCONCEPTOS("PINFP").Total = (bTRABAJADOR.SueldoIntegrado) * (bPERIODO.Dias + d - pAUS) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Provisions the aguinaldo into PROAG as the yearly bonus days prorated over 365 and applied
    ''' to paid days. Seniority here comes from DateDiff by year, which counts calendar-year
    ''' boundaries crossed, so Dec 31 to Jan 1 already counts 1. The methods below use
    ''' AniosCumplidos instead.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                )
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasAGUI, Antiguedad As Integer
        Dim rsINTEGRACION As DataRow()
        Dim IMPORTE As Double
        Dim strSQL As String
        Try

            CONCEPTOS = mCONCEPTOS
            Antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The integration table is matched on worker type and the seniority value as text. If
            ' no row matches, IMPORTE stays 0 and PROAG is set to 0.
            strSQL = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'"
            rsINTEGRACION = dbTIPOSINTEGRACION.Select(strSQL)
            If rsINTEGRACION.Length > 0 Then
                DiasAGUI = rsINTEGRACION(0)("dias_aguinaldo")
                ' Example: 15 bonus days, DNOM 15, DPEND 0, daily salary 300 gives 15 / 365 × 15 ×
                ' 300 ≈ 184.93.
                IMPORTE = DiasAGUI / 365 * (CONCEPTOS("DNOM").Total + (CONCEPTOS("DPEND").Total)) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PROAG").Total = IMPORTE
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same aguinaldo proration as PROAG but written to AGUI. Seniority comes from AniosCumplidos +
    ''' 1, and the same extra-day rule as INFONAVIT adds d to the paid days.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                )
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim DiasAGUI, Antiguedad As Integer
        Dim rsINTEGRACION As DataRow()
        Dim IMPORTE As Double
        Dim strSQL As String
        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            Dim diasMES, diaMES, d, pAUS As Integer
            diasMES = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            diaMES = 0
            d = 0
            ' Extra-day rule repeated from the INFONAVIT provision. A change to one copy must be
            ' repeated in the vacation and SAR methods as well.
            If diasMES = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And (PERIODO.IsMesFin) And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                d = 1
            End If

            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            strSQL = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'"
            rsINTEGRACION = dbTIPOSINTEGRACION.Select(strSQL)
            If rsINTEGRACION.Length > 0 Then
                DiasAGUI = rsINTEGRACION(0)("dias_aguinaldo")
                ' Example with the extra day: 15 days, DNOM 15, DPEND 0, d 1, salary 300 gives 15
                ' / 365 × 16 × 300 ≈ 197.26.
                IMPORTE = DiasAGUI / 365 * (CONCEPTOS("DNOM").Total + (CONCEPTOS("DPEND").Total) + d) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("AGUI").Total = IMPORTE
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision: identical to AGUI except that the dias_vacaciones column replaces the
    ''' aguinaldo days and the result goes to PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                )
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim DiasAGUI, Antiguedad As Integer
        Dim rsINTEGRACION As DataRow()
        Dim IMPORTE As Double
        Dim strSQL As String
        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            Dim diasMES, diaMES, d, pAUS As Integer
            diasMES = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            diaMES = 0
            d = 0
            If diasMES = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And (PERIODO.IsMesFin) And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                d = 1
            End If

            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            strSQL = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'"
            rsINTEGRACION = dbTIPOSINTEGRACION.Select(strSQL)
            If rsINTEGRACION.Length > 0 Then
                DiasAGUI = rsINTEGRACION(0)("dias_vacaciones")
                IMPORTE = DiasAGUI / 365 * (CONCEPTOS("DNOM").Total + (CONCEPTOS("DPEND").Total) + d) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS("PVAC").Total = IMPORTE

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium provision: vacation days prorated over 365, applied to DNOM plus DPEND days
    ''' at the daily salary, then scaled by porcentaje_prima. Unlike PVAC, no extra day is added.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                )
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasAGUI As Integer
        Dim Antiguedad As Integer
        Dim strSQL As String
        Dim rsINTEGRACION As DataRow()
        Dim IMPORTE, PRIMA As Double
        Try

            CONCEPTOS = mCONCEPTOS

            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            strSQL = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'"
            rsINTEGRACION = dbTIPOSINTEGRACION.Select(strSQL)

            If rsINTEGRACION.Length > 0 Then
                DiasAGUI = rsINTEGRACION(0)("dias_vacaciones")
                PRIMA = rsINTEGRACION(0)("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, salary 300, premium 25 gives 12 / 365 ×
                ' 15 × 300 × 0.25 ≈ 36.99.
                IMPORTE = DiasAGUI / 365 * (CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PRIMA / 100)
            End If

            CONCEPTOS("PROPV").Total = IMPORTE
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision: 2% of the integrated salary over the period days, plus the extra day, minus
    ''' absence days. This is the same structure as the INFONAVIT provision at a different rate.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                       )
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PAUS As Integer
        Dim IMPORTE As Double
        Dim diasMES, diaMES, d As Integer

        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            diasMES = Date.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            diaMES = 0
            d = 0
            If diasMES = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And (PERIODO.IsMesFin) And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                d = 1
            End If

            PAUS = CONCEPTOS("DAUS").Total
            ' Example: SDI 500, 15 days, d 0, DAUS 0 gives 500 × 15 × 0.02 = 150.
            IMPORTE = TRABAJADOR.SueldoIntegrado * (PERIODO.Dias + d - PAUS) * 0.02

            CONCEPTOS("SAR").Total = IMPORTE
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Assigns a fixed 210 to AYDE only for active workers of type SAB in company 003, branch 043.
    ''' For anyone else AYDE is not reset, so it keeps any earlier value.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                           )
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If TRABAJADOR.Activo AndAlso
                TRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso
                (TRABAJADOR.ClaveCompania.Trim = "003" And
                TRABAJADOR.ClaveSucursal.Trim = "043") Then

                CONCEPTOS("AYDE").Total = 210

            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Recomputes the perception total PERC and the AJUSTE subtotal NOGR from every concept
    ''' currently in the collection, so it must run after all the concepts it sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS
                                     )
        Dim cPERC As CLS_CONCEPTO

        Try

            ' Both accumulators are reset first, which keeps repeated runs from adding onto a
            ' previous result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each cPERC In mCONCEPTOS

                ' A perception concept adds to PERC only if it is flagged Totaliza. A perception
                ' of class AJUSTE adds to NOGR whatever its flag, so one concept can add to both
                ' sums.
                If cPERC.TipoConcepto.Trim = "P" And cPERC.Totaliza Then mCONCEPTOS("PERC").Total += cPERC.Total
                If cPERC.TipoConcepto.Trim = "P" And cPERC.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += cPERC.Total

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
