' Computes per-worker payroll day counts and employer provisions for one period. Each method reads
' totals from the shared concepts collection by code and writes its result back into a concept's
' Total or Cap1. The day methods fill DVIG, SEPD, DAUS, DPE, DDESC and DINCAP. The provision
' methods then read DAUS, DINCAP, DNOM and DPEND, so those totals must be set before they run, and
' c_PERC_PERCEPCIONES_ must come after every perception it sums. Both c_SEPD_SeptimoDia and
' c_DAUS_DiasAusentismos write DAUS, so whichever runs later decides it; rates and allowances come
' from gPARAMS02 and the tables dbPORCIMSS, gdtREgPATRONALES and dbTIPOSINTEGRACION, and every
' method shows any exception in a message box, keeping totals set before the failure.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Exception
Imports CONSOFT_STYLE_v5.EXCEPCIONES

Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets DVIG. A captured value is taken from Cap1 as is; otherwise it is worked days less the
    ''' DVAC, DIASC and DPXP totals, clamped at zero. Example: DiasTrabajados 15, DVAC 3, DIASC 0
    ''' and DPXP 2 give DVIG 10.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dblDVAC As Double = 0
        Dim dblDPXP As Double = 0
        Dim dblDIAS As Double = 0
        Dim dblDIASF As Double = 0
        Dim dblDIASO As Double = 0
        Dim dblDIASP As Double = 0
        Dim dblDIASR As Double = 0
        Dim dblDIASS As Double = 0
        Dim dblSUMA_BASE As Double = 0


        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        With oCONCEPTOS

            Try
                ' A captured DVIG skips both the override and the zero clamp below, so a negative
                ' Cap1 stays negative.
                If oCONCEPTOS("DVIG").Capturado = True Then
                    oCONCEPTOS("DVIG").Total = oCONCEPTOS("DVIG").Cap1
                Else
                    dblDVAC = oCONCEPTOS("DVAC").Total
                    dblDPXP = oCONCEPTOS("DIASC").Total
                    dblDIAS = oCONCEPTOS("DPXP").Total
                    dblDIASF = oCONCEPTOS("DIASF").Total
                    dblDIASO = oCONCEPTOS("DIASO").Total
                    dblDIASP = oCONCEPTOS("DIASP").Total
                    dblDIASR = oCONCEPTOS("DIASR").Total
                    dblDIASS = oCONCEPTOS("DIASS").Total
                    ' The base adds the totals read from DVAC, DIASC and DPXP. The DIASF through
                    ' DIASS values are used only in the override test below.
                    dblSUMA_BASE = dblDVAC + dblDPXP + dblDIAS

                    oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados - dblSUMA_BASE
                    ' With PagoVigencia "NO" and a category starting with Q, if the five absence
                    ' totals together exceed the worked days, DVIG becomes the full worked days
                    ' instead of the difference. Example: 15 worked days and absences summing to
                    ' 16 give DVIG 15.
                    If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(oPERIODO.Categoria, 1, 1) = "Q" And (dblDIASF + dblDIASO + dblDIASP + dblDIASR + dblDIASS) > oTRABAJADOR.DiasTrabajados) Then
                        oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados
                    End If
                    ' The clamp runs after the override, so a base larger than the worked days
                    ' yields 0 rather than a negative count.
                    If oCONCEPTOS("DVIG").Total < 0 Then oCONCEPTOS("DVIG").Total = 0
                End If
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Sets SEPD from one sixth of DNOM or of DVIG, depending on PagoVigencia, and also rewrites
    ''' DAUS. DNOM must already be computed, and so must DVIG when PagoVigencia is not "NO".
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dblXDIA As Double


        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPERIODO As CLS_PERIODO = mPERIODO
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        With oCONCEPTOS
            Try

                If gPARAMS02.PagoVigencia = "NO" Then
                    dblXDIA = .Item("DNOM").Total / 6
                Else
                    dblXDIA = .Item("DVIG").Total / 6
                End If
                ' Both shares are one sixth of the days. For example, with PagoVigencia other
                ' than "NO", DVIG 12 gives SEPD 2.
                oCONCEPTOS("SEPD").Cap1 = .Item("DNOM").Total / 6
                oCONCEPTOS("SEPD").Total = dblXDIA
                ' A period of exactly 7 days zeroes both SEPD values, overriding the shares just
                ' set.
                If oPERIODO.Dias = 7 Then
                    oCONCEPTOS("SEPD").Cap1 = 0
                    oCONCEPTOS("SEPD").Total = 0
                End If

                ' DAUS is rebuilt here. With "NO" it is the sum of eight day concepts, DINCAP
                ' among them, so DINCAP must be set first; otherwise it is fixed at 7. Either way
                ' it overwrites any DAUS set earlier by c_DAUS_DiasAusentismos.
                If gPARAMS02.PagoVigencia = "NO" Then
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                Else
                    .Item("DAUS").Total = 7
                End If
            Catch ex As Exception
                MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' DAUS comes from Cap1 when Cap1 is nonzero or the concept is marked captured; otherwise it
    ''' comes from the worker's DiasAusentismo. Only the worker and concepts arguments are read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Or evaluates both sides. A captured concept whose Cap1 is 0 yields a total of 0, not
            ' the worker's value.
            If oCONCEPTOS("DAUS").Cap1 <> 0 Or oCONCEPTOS("DAUS").Capturado Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
            Else
                oCONCEPTOS("DAUS").Total = oTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts the worker's absence rows of type PE whose date falls inside the period, both ends
    ''' inclusive, and stores the count in DPE. Each matching row counts once, so two rows on one
    ''' date count as two.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oPERIODO As CLS_PERIODO
        Dim dtAusentismos As DataTable
        Dim strFilter As String
        Dim ausentismos As Integer

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            oCONCEPTOS = mCONCEPTOS
            oPERIODO = mPERIODO
            dtAusentismos = oTRABAJADOR.GetAusentismos
            ' With no absence table the count stays 0, and DPE is still overwritten with 0.
            If Not dtAusentismos Is Nothing Then
                ' Dates go in #MM/dd/yyyy# form, the literal format that DataTable filter
                ' expressions parse. Example: PE rows on the 3rd and 5th inside the period, plus
                ' one row of another type, give 2.
                strFilter = "(fecha_ausentismo>=#" & Format$(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format$(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" _
                        & " AND (tipo_ausentismo IN ('PE'))"
                ausentismos = dtAusentismos.Select(strFilter).Length
            End If
            oCONCEPTOS("DPE").Total = ausentismos
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Copies the worker's DiasDescanso into DDESC unconditionally. No captured value is honoured
    ''' here.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same capture rule as DAUS: a nonzero Cap1 or the captured flag wins, otherwise the
    ''' worker's DiasIncapacidad is used. c_SEPD_SeptimoDia and c_PIMSP_PROVISION_IMSS_ both read
    ''' this total.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Calcula la provision de las cuotas patronales del IMSS del trabajador en el periodo
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <remarks></remarks>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' PROIV, PROCV and PIMSP are built from per-day bases times rate percentages. DAUS,
        ' DINCAP, DNOM and DPEND must be set beforehand.
        Try

            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim ivst As Double
            Dim xiv As Double
            Dim sar As Double
            Dim retiro As Double
            Dim cvp As Double
            Dim apinf As Double
            Dim dblFacIMSS As Double
            Dim dblIMSS_FP As Double
            Dim dblIMSS_FC As Double
            Dim dblIMSS_GA As Double
            Dim dblIMSS_SS As Double
            Dim dblIMSS_IBP As Double
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim umaF As Double
            Dim xSbase As Double
            Dim topeSB As Double


            Dim tPORCIMSS() As DataRow
            Dim fPORCIMSS As DataRow
            With oCONCEPTOS
                ' umaF is the daily reference: UMA_Diario when PIMSP applies UMA, otherwise the
                ' minimum wage. Both caps derive from it; with umaF 100, xSbase is 2500 and topeSB
                ' is 300.
                umaF = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                xSbase = umaF * 25

                topeSB = umaF * 3
                Dim dblDiasMes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))


                Dim intDia As Integer = 0
                ' The newest rate row dated up to the period start is used. If there is none,
                ' every rate stays 0 and PIMSP comes out as 0.
                tPORCIMSS = dbPORCIMSS.Select("FECHA<='" & oPERIODO.FechaInicial & "'", "FECHA DESC")
                If tPORCIMSS.Length > 0 Then
                    fPORCIMSS = tPORCIMSS(0)

                    ' A DBNull in any of these first seven columns raises a cast error, which is
                    ' caught below, and PIMSP keeps its earlier value. Only retiro, cvp and APINF
                    ' fall back to 0.
                    cfp = fPORCIMSS("cfp")
                    cpp = fPORCIMSS("cpp")
                    pdp = fPORCIMSS("pdp")
                    crpp = fPORCIMSS("crpp")
                    xiv = fPORCIMSS("ivp")
                    sar = fPORCIMSS("guard")
                    ivst = fPORCIMSS("ivst")
                    retiro = IIf(IsDBNull(fPORCIMSS("retiro")), 0, fPORCIMSS("retiro"))
                    cvp = IIf(IsDBNull(fPORCIMSS("cvp")), 0, fPORCIMSS("cvp"))
                    apinf = IIf(IsDBNull(fPORCIMSS("APINF")), 0, fPORCIMSS("APINF"))
                End If

                ' Faltas are absences other than incapacity, and both counts are rounded to
                ' Integer. Example: DAUS 3 and DINCAP 1 give 2 faltas.
                Dim intFaltas As Integer = .Item("DAUS").Total - .Item("DINCAP").Total
                Dim intIncapacidad As Integer = .Item("DINCAP").Total


                ' Only the first registration row for the worker key is used. With none, the
                ' work-risk factor is 0 and dblIMSS_IBP is 0.
                tPORCIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If tPORCIMSS.Length > 0 Then
                    fPORCIMSS = tPORCIMSS(0)
                    dblFacIMSS = fPORCIMSS("RIESGO_TRABAJO")
                Else
                    dblFacIMSS = 0
                End If

                ' intDia is always 0 in this method, so the day count is Dias less incapacity.
                ' Example: umaF 100, Dias 15, incapacity 2 and cfp 20.4 give 100 × 13 × 0.204 =
                ' 265.2.
                dblIMSS_FP = umaF * (oPERIODO.Dias + intDia - intIncapacidad) * (cfp / 100)
                ' This fee applies only to the part of SueldoIntegrado above 3 × umaF. Example:
                ' SueldoIntegrado 500, umaF 100, 15 days and cpp 1.1 give 200 × 15 × 0.011 = 33.
                If oTRABAJADOR.SueldoIntegrado > topeSB Then
                    dblIMSS_FC = (oTRABAJADOR.SueldoIntegrado - topeSB) * (oPERIODO.Dias + intDia - intIncapacidad) * (cpp / 100)
                Else
                    dblIMSS_FC = 0
                End If


                dblIMSS_GA = (oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + intDia - intIncapacidad)) * (pdp / 100)
                dblIMSS_SS = (oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + intDia - intIncapacidad)) * (crpp / 100)

                ' Work risk excludes both incapacity and faltas days, unlike the three terms
                ' above.
                dblIMSS_IBP = (oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + intDia - (intIncapacidad + intFaltas))) * (dblFacIMSS / 100)

                ' xiv enters holding the rate and leaves holding the amount. At or above 25 ×
                ' umaF, the daily base is capped at umaF × ivst instead of SueldoIntegrado.
                If oTRABAJADOR.SueldoIntegrado >= xSbase Then
                    xiv = (umaF * ivst) * (oPERIODO.Dias - (intIncapacidad + intFaltas)) * (xiv / 100)
                Else
                    xiv = (oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + intDia - (intIncapacidad + intFaltas))) * (xiv / 100)
                End If

                sar = (oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + intDia - (intIncapacidad + intFaltas))) * (sar / 100)
                If oTRABAJADOR.SueldoIntegrado >= xSbase Then
                    ' retiro uses the cvp rate, so it must be computed before the next line
                    ' replaces cvp. Reordering them would multiply by an amount instead of a
                    ' percentage.
                    retiro = (umaF * ivst) * (oPERIODO.Dias + intDia - (intIncapacidad + intFaltas)) * (cvp / 100)
                    cvp = (.Item("DNOM").Total) * (.Item("DPEND").Total / 100)
                    apinf = (apinf / 100)
                Else
                    retiro = (oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + intDia - (intIncapacidad + intFaltas))) * (cvp / 100)
                    cvp = (oTRABAJADOR.SueldoIntegrado) * (.Item("DNOM").Total) * (.Item("DPEND").Total / 100)
                    apinf = (apinf / 100)
                End If

                ' PIMSP adds eight terms: four day-based fees, work risk, xiv, sar and retiro.
                ' PROIV and PROCV expose two of them separately.
                .Item("PROIV").Total = xiv
                .Item("PROCV").Total = retiro
                .Item("PIMSP").Total = dblIMSS_FP + dblIMSS_FC + dblIMSS_GA + dblIMSS_SS + dblIMSS_IBP + xiv + sar + retiro
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sets PINFP to 5% of SueldoIntegrado over the period days, plus the extra day, less DAUS.
    ''' There is no clamp, so DAUS above the day count gives a negative provision. Example:
    ''' SueldoIntegrado 400, Dias 15, extra day 1 and DAUS 2 give 400 × 14 × 0.05 = 280.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dblDiasMes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim intDia As Integer = 0
            ' One extra day is added only when all five conditions hold: the start month has 31
            ' days, the category starts with Q, the period ends the month, the worker type starts
            ' with C, and PagoConfianza is on. The same test recurs in the aguinaldo, vacation and
            ' SAR methods.
            If dblDiasMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                intDia = 1
            End If
            Dim intIncapacidad As Integer
            With oCONCEPTOS
                ' Despite its name, this holds DAUS, rounded to Integer.
                intIncapacidad = .Item("DAUS").Total
                oCONCEPTOS("PINFP").Total = oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + intDia - intIncapacidad) * 0.05

            End With

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' PROAG is dias_aguinaldo/365 of the paid days DNOM plus DPEND, times SueldoDiario, with no
    ''' extra day. Example: 15 aguinaldo days, DNOM 15, DPEND 0 and SueldoDiario 300 give 15/365 ×
    ''' 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dblPROAG As Double
        Dim intAntig As Integer
        Dim TIPOSDEF() As DataRow
        Dim TIPOSD As DataRow
        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPERIODO As CLS_PERIODO = mPERIODO


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            With oCONCEPTOS

                ' DateDiff by year counts the calendar-year boundaries crossed, not completed
                ' years, and 1 is added. A hire late in one year and a period ending early the
                ' next give seniority 2.
                intAntig = DateDiff(DateInterval.Year, CDate(oTRABAJADOR.FechaIngreso), CDate(oPERIODO.FechaFinal)) + 1

                ' The first row matching the worker type and seniority is used. The seniority is
                ' compared as a quoted value.
                TIPOSDEF = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & oTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intAntig & "'")

                ' With no matching row, dblPROAG stays 0, and PROAG is still overwritten with 0.
                If TIPOSDEF.Length > 0 Then
                    TIPOSD = TIPOSDEF(0)
                    Dim intDiasAguinaldo As Integer = TIPOSD("dias_aguinaldo")
                    dblPROAG = (intDiasAguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * oTRABAJADOR.SueldoDiario
                End If
                oCONCEPTOS("PROAG").Total = dblPROAG
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Works like c_PROAG_PROVISION_AGUINALDO_ but writes AGUI and adds the extra day to DNOM plus
    ''' DPEND. Example: 15 aguinaldo days, 15 paid days, extra day 1 and SueldoDiario 300 give
    ''' 15/365 × 16 × 300 ≈ 197.26.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPERIODO As CLS_PERIODO = mPERIODO


        Dim dblAGUI As Double
        Dim intAntig As Integer
        Dim TIPOSDEF() As DataRow
        Dim TIPOSD As DataRow
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            With oCONCEPTOS
                Dim dblDiasMes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
                Dim intDia As Integer = 0
                If dblDiasMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    intDia = 1
                End If
                intAntig = DateDiff(DateInterval.Year, CDate(mTRABAJADOR.FechaIngreso), CDate(mPERIODO.FechaFinal)) + 1
                TIPOSDEF = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intAntig & "'")

                ' With no row for the seniority, AGUI is set to 0.
                If TIPOSDEF.Length > 0 Then
                    TIPOSD = TIPOSDEF(0)
                    Dim intDiasAguinaldo As Integer = TIPOSD("dias_aguinaldo")
                    dblAGUI = (intDiasAguinaldo / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + intDia) * mTRABAJADOR.SueldoDiario
                End If
                oCONCEPTOS("AGUI").Total = dblAGUI
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation provision from dias_vacaciones, including the extra day, written to PVAC. Example:
    ''' 12 vacation days, DNOM 15, no extra day and SueldoDiario 300 give 12/365 × 15 × 300 ≈
    ''' 147.95.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPERIODO As CLS_PERIODO = mPERIODO


        Dim dblAGUI As Double
        Dim intAntig As Integer
        Dim TIPOSDEF() As DataRow
        Dim TIPOSD As DataRow
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            With oCONCEPTOS
                Dim dblDiasMes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
                Dim intDia As Integer = 0
                If dblDiasMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    intDia = 1
                End If
                intAntig = DateDiff(DateInterval.Year, CDate(mTRABAJADOR.FechaIngreso), CDate(mPERIODO.FechaFinal)) + 1
                TIPOSDEF = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intAntig & "'")

                ' With no matching seniority row, PVAC is set to 0.
                If TIPOSDEF.Length > 0 Then
                    TIPOSD = TIPOSDEF(0)
                    Dim intDiasVacaciones As Integer = TIPOSD("dias_vacaciones")
                    dblAGUI = (intDiasVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total + intDia) * mTRABAJADOR.SueldoDiario
                End If
                oCONCEPTOS("PVAC").Total = dblAGUI
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium: the PVAC formula without the extra day, times porcentaje_prima/100.
    ''' Example: 12 days, 15 paid days, SueldoDiario 300 and 25% give about 147.95 × 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        Dim oPERIODO As CLS_PERIODO = mPERIODO


        Dim dblPropV As Double
        Dim intAntig As Integer
        Dim TIPOSDEF() As DataRow
        Dim TIPOSD As DataRow
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try
            With oCONCEPTOS

                intAntig = DateDiff(DateInterval.Year, CDate(oTRABAJADOR.FechaIngreso), CDate(oPERIODO.FechaFinal)) + 1

                TIPOSDEF = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & oTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intAntig & "'")

                If TIPOSDEF.Length > 0 Then
                    TIPOSD = TIPOSDEF(0)
                    Dim intDiasVacaciones As Integer = TIPOSD("dias_vacaciones")
                    ' The percentage is held as a Double despite the int prefix, so fractional
                    ' rates keep their decimals.
                    Dim intPorcPrima As Double = TIPOSD("porcentaje_prima")
                    dblPropV = (intDiasVacaciones / 365) * (.Item("DNOM").Total + .Item("DPEND").Total) * oTRABAJADOR.SueldoDiario * (intPorcPrima / 100)
                End If
                oCONCEPTOS("PROPV").Total = dblPropV
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' SAR is 2% of SueldoIntegrado over the period days, plus the extra day, less DAUS. It is
    ''' computed separately from the sar term inside PIMSP. Example: 400 × (15 + 1 − 2) × 0.02 =
    ''' 112.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim oPERIODO As CLS_PERIODO = mPERIODO
                Dim dblDiasMes As Integer = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
                Dim dblIMSS As Double
                ' DAUS is rounded to Integer before the subtraction.
                Dim dblDAUS As Integer
                Dim intDia As Integer = 0
                If dblDiasMes = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin = True And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    intDia = 1
                End If
                dblDAUS = .Item("DAUS").Total
                dblIMSS = (mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + intDia - dblDAUS)) * 0.02
                .Item("SAR").Total = dblIMSS

            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets AYDE to 210 only for an active worker of type SAB in company 003, branch 043. For any
    ''' other worker AYDE is left untouched and keeps whatever total it already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                If oTRABAJADOR.Activo = True AndAlso oTRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (oTRABAJADOR.ClaveCompania.Trim = "003" And oTRABAJADOR.ClaveSucursal.Trim = "043") Then
                    .Item("AYDE").Total = 210
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums perceptions: every concept of type P flagged Totaliza adds to PERC, and every P concept
    ''' of class AJUSTE adds to NOGR, so one concept can feed both. Run it after all perceptions are
    ''' final.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTOS As CLS_CONCEPTO
        Try
            ' Resetting first keeps repeated runs from accumulating onto earlier sums.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each oCONCEPTOS In mCONCEPTOS
                If (oCONCEPTOS.TipoConcepto.Trim = "P") And oCONCEPTOS.Totaliza() = True Then mCONCEPTOS("PERC").Total += oCONCEPTOS.Total
                If (oCONCEPTOS.TipoConcepto.Trim = "P") And oCONCEPTOS.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS("NOGR").Total += oCONCEPTOS.Total
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

End Class
