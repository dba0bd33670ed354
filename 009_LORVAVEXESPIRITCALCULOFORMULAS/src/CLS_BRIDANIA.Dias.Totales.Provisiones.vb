' Works out a worker's payroll day counts, then the amounts built on them, by reading and writing
' the Total and Cap1 values of named entries in the shared concept collection. Day counts come
' first: a count of rows in a global vacation table, then day totals built from other entries,
' then a one-sixth share. Later methods add up exempt amounts across the collection and compute
' employer provisions from rates looked up in global tables by date, worker key, or worker type
' and seniority. Each method reads totals written by others, so results depend on the order the
' caller runs them. The first three methods let a captured Cap1 replace the computed value; each
' method shows any error in a message box and keeps totals already written.
Imports LORVAVEX.ESPIRIT.CONTROLREPORTE
Imports CONSOFT.FUNCTIONS
Imports CONSOFT.UTILIDADES
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports ESPIRIT.BASEDATOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.INTERFAZ
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Produces DVAC as a count of rows, not as a date difference: one day per matching row in
    ''' gdtVACACIONES for this worker inside the chosen window, with absence key 'V'. If two rows
    ''' share a date, both are counted.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim dVAC As Integer = 0
                        Dim strFiltro As String
                        Dim dFechaInicial As DateTime
                        Dim dFechaFinal As DateTime

                        ' A captured value wins outright: Cap1 becomes the total and no window or
                        ' table lookup happens.
                        If .Item("DVAC").Capturado Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                            Exit Function
                        End If

                        ' Type "A" bounds the count by the period's cut dates; any other value
                        ' uses the period's own start and end dates.
                        If gPARAMS02.TipoCorteVacaciones = "A" Then
                            dFechaInicial = mPERIODO.FechaCorteInicial
                            dFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            dFechaInicial = mPERIODO.FechaInicial
                            dFechaFinal = mPERIODO.FechaFinal
                        End If

                        ' A last movement inside the window moves the start up to it. Example:
                        ' window 01/03 to 15/03 with a movement on 10/03 counts only rows from
                        ' 10/03 to 15/03; a movement outside the window leaves it unchanged.
                        If (mTRABAJADOR.FechaUltimoMov >= dFechaInicial And mTRABAJADOR.FechaUltimoMov <= dFechaFinal) Then
                            dFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' Both bounds are inclusive and written as dd/MM/yyyy text, and the worker
                        ' key is trimmed before it is quoted.
                        strFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " &
                            "(FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                        dVAC = gdtVACACIONES.Select(strFiltro).Length
                        .Item("DVAC").Total = dVAC
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes DVIG as DiasTrabajados minus the DVAC, DIASC and DPXP totals, so those three must
    ''' already be set. Example: 15 worked days, DVAC 2, DIASC 1, DPXP 0 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The outer With keeps the worker in scope so that the error message can show its key.
        With mTRABAJADOR
            Dim DVIG As Double = 0
            Dim DAUS As Double = 0
            Try
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOS
                            If .Item("DVIG").Capturado Then
                                .Item("DVIG").Total = .Item("DVIG").Cap1
                                Exit Function
                            End If

                            DVIG = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPXP").Total
                            ' This absence sum stays local and only feeds the test below; the DAUS
                            ' entry itself is not written here.
                            DAUS = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - DVIG
                            ' When PagoVigencia is "NO", the category starts with "Q" and the
                            ' local absences reach 15 or more, the result is forced to 15,
                            ' whatever the subtraction gave.
                            If ((gPARAMS02.PagoVigencia = "NO") AndAlso ((Mid$(mPERIODO.Categoria, 1, 1) = "Q") And (DAUS >= 15))) Then
                                .Item("DVIG").Total = 15
                            End If
                            ' Clamps a negative result to 0; the forced 15 above is unaffected.
                            If .Item("DVIG").Total < 0 Then
                                .Item("DVIG").Total = 0
                            End If
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & .Clave.Trim & "): " + ex.Message)
            End Try
        End With
    End Function
    ''' <summary>
    ''' Chooses DNOM in one of four ways: a captured DNOM, a captured DVIG, a "SI" formula or a "NO"
    ''' formula. Every path ends with a clamp at 0. SEPD is read here while c_SEPD_SeptimoDia
    ''' derives SEPD from DNOM, so the SEPD total used is whatever is present when this runs.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DAUS As Double = 0
        Dim DVIG As Double = 0
        Dim DNOM As Double = 0
        Dim TDIAS As Double
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured DNOM also overwrites the DVIG total, so later readers of DVIG see
                    ' the same captured number.
                    If .Item("DNOM").Capturado Then
                        .Item("DNOM").Total = .Item("DNOM").Cap1
                        .Item("DVIG").Total = .Item("DNOM").Cap1
                    Else
                        ' With DVIG captured, DNOM copies the DVIG total. That total holds Cap1
                        ' only if c_DVIG_DiasTrabajados has already run.
                        If (.Item("DVIG").Capturado) Then
                            .Item("DNOM").Total = .Item("DVIG").Total
                        Else
                            ' The locals DVIG and DNOM are still 0 on this path, so the result is
                            ' DiasTrabajados - DVAC + SEPD. Example: 15 - 2 + 2.5 = 15.5.
                            If (gPARAMS02.PagoVigencia = "SI") Then
                                Dim Dias1 As Double = 0
                                .Item("DNOM").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                Dias1 = .Item("DNOM").Total
                                .Item("DNOM").Total = Dias1 - (DVIG + DNOM) + .Item("SEPD").Total
                            Else
                                ' Starts from worked days plus the SEPD total and removes DVAC and
                                ' DIASC. Example: 15 + 2.5 - (2 + 0) = 15.5.
                                TDIAS = mTRABAJADOR.DiasTrabajados + .Item("SEPD").Total
                                DVIG = .Item("DVAC").Total + .Item("DIASC").Total
                                DNOM = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total _
                                     + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total _
                                     + .Item("DIASR").Total + .Item("DIASS").Total

                                .Item("DNOM").Total = TDIAS - DVIG
                                ' This early clamp runs before absences are subtracted, so the
                                ' check after the branches is still needed.
                                If .Item("DNOM").Total < 0 Then
                                    .Item("DNOM").Total = 0
                                End If

                                ' Copies each absence total into Cap1 so that the DAUS Cap1 sum
                                ' below uses the same figures as the DAUS total.
                                .Item("DIASF").Cap1 = .Item("DIASF").Total
                                .Item("DINCAP").Cap1 = .Item("DINCAP").Total
                                .Item("DIASM").Cap1 = .Item("DIASM").Total
                                .Item("DIAST").Cap1 = .Item("DIAST").Total
                                .Item("DIASO").Cap1 = .Item("DIASO").Total
                                .Item("DIASP").Cap1 = .Item("DIASP").Total
                                .Item("DIASR").Cap1 = .Item("DIASR").Total
                                .Item("DIASS").Cap1 = .Item("DIASS").Total

                                .Item("DAUS").Cap1 = .Item("DINCAP").Cap1 + .Item("DIASM").Cap1 + .Item("DIAST").Cap1 + .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1
                                .Item("DAUS").Total = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASF").Total _
                                        + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                                .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total

                                ' Removes the absence days last. Example: 15.5 - 3 = 12.5. A
                                ' result below 0 is caught by the clamp that follows.
                                .Item("DNOM").Total = .Item("DNOM").Total - .Item("DAUS").Total
                            End If
                        End If
                    End If
                    ' Applies on every path, including a captured DNOM, so a negative Cap1 leaves
                    ' DNOM at 0 while DVIG keeps the negative number.
                    If .Item("DNOM").Total < 0 Then
                        .Item("DNOM").Total = 0
                    End If
                End With
            End With
        Catch EX As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADOR.Clave.Trim & "): " & EX.Message)
        End Try
    End Function

    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim nSDIARIO As Double = 0

                        If gPARAMS02.PagoVigencia = "NO" Then
                            nSDIARIO = .Item("DNOM").Total / 6
                        Else
                            nSDIARIO = .Item("DVIG").Total / 6
                        End If

                        ' Cap1 takes one sixth of DNOM and Total one sixth of DVIG. Example: DVIG
                        ' 12 gives a total of 2; DNOM 12.5 gives Cap1 2.0833.
                        .Item("SEPD").Cap1 = .Item("DNOM").Total / 6
                        .Item("SEPD").Total = .Item("DVIG").Total / 6

                        ' For a 7-day period both SEPD values are zeroed, so DNOM and the
                        ' provisions receive no SEPD days.
                        If (mPERIODO.Dias = 7) Then
                            .Item("SEPD").Cap1 = 0
                            .Item("SEPD").Total = 0
                        End If

                        ' With "NO", DAUS becomes the sum of the eight absence totals, as in
                        ' c_DNOM_DiasDeNomina; otherwise DAUS is fixed at 7. The provision methods
                        ' later subtract DAUS days.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("DAUS").Total = .Item("DIASF").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total
                        Else
                            .Item("DAUS").Total = 7
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim nDias As Integer = .Item("DNOM").Total + .Item("DPEND").Total
                'Salario minimo
                Dim nSalDiario As Double

                nSalDiario = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim nTOTAL As Double = Decimal.Truncate(nSalDiario * nDias)

                ' Adds to whatever the "49" total already holds, since it is never reset here.
                ' Running this twice would count the matching concepts twice.
                For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                    Dim ConceptoC As String = concepto.Clave.Trim & ","

                    ' A key matches when it appears in the list as a whole entry followed by a
                    ' comma, so the last key also needs a trailing comma.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & ConceptoC) And (concepto.TipoConcepto.Trim = "P") Then
                        .Item("49").Total += concepto.Total
                    End If
                Next
                ' EX49 mirrors the accumulated "49" total, so the whole amount counts as exempt.
                .Item("EX49").Total = .Item("49").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim EXEN As Double = 0.0
            ' Sums the Exento amount of each concept of type "P" with a nonzero total, plus the
            ' concept keyed "49" whatever its type or total. Example: exempt amounts 100 and 50 on
            ' two paid concepts plus 40 on "49" give 190.
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                If ((concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0) Or concepto.Clave.Trim = "49") Then
                    EXEN += concepto.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = EXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim FACTOR As Double
                Dim pDEDUCIBLE As Double
                Dim pNOPARADEDUCIR As Double
                ' FactorSubcidio is a percentage. Example: EXEN 1000 with factor 30 gives EXDED
                ' 300 and EXNDE 700. With a factor of 0, both entries keep whatever they held
                ' before.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    FACTOR = gPARAMS02.FactorSubcidio / 100
                    pDEDUCIBLE = .Item("EXEN").Total * FACTOR
                    pNOPARADEDUCIR = .Item("EXEN").Total - pDEDUCIBLE
                    .Item("EXDED").Total = pDEDUCIBLE
                    .Item("EXNDE").Total = pNOPARADEDUCIR
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' All work happens in GENERA_PERCEPCION_GRAVADA_; this wrapper only adds the named
            ' error message.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim ldAux_1 As DateTime
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim oCpts As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' AplicaUma "SI" on PIMSP selects the UMA daily amount as the base; any other value
            ' selects SalarioMinimoDf. The caps below are 3 and 25 times this base.
            Dim nSalDiario As Double = IIf(oCpts.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim nSalDiarioXLimIc As Double = nSalDiario * 25
            Dim nSalDiarioX3 As Double = nSalDiario * 3
            Dim nSEPD_X_Seguro_De_Vida As Integer

            With oCpts
                ' Categories starting with "S" add one extra day to every day count below;
                ' nBonoDirectoros stays 0 in this method.
                Dim DIA_EXCEDENTE As Integer = IIf(Mid$(oPeriodo.Categoria, 1, 1) = "S", 1, 0)
                Dim DIAS_DEL_MES As Integer = DateTime.DaysInMonth(Year(oPeriodo.FechaInicial), Month(oPeriodo.FechaInicial))
                Dim nBonoDirectoros As Integer = 0
                Dim ldAux As DateTime
                Dim dwRows() As DataRow
                Dim wEst As DataTableCollection
                Dim dtX As DataTable
                Dim rwRes As DataRow
                Dim AUS = 0
                Dim nPGR, nPEN As Double
                Dim CFP As Double
                Dim CPP As Double
                Dim PDP As Double
                Dim CRP As Double
                Dim IVP As Double
                Dim GUARD As Double
                Dim IVST As Double
                Dim RETIRO As Double
                Dim CVP As Double
                Dim ApInf As Double
                Dim ldFecha As DateTime

                Dim wRetiro As Double

                ' Rows are sorted newest first, so row 0 holds the latest rates not dated after
                ' the period's start. With no row, every rate stays 0 and so does every rate-based part.
                dwRows = dbPORCIMSS.Select("FECHA<=#" & oPeriodo.FechaInicial.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                If dwRows.Length > 0 Then
                    rwRes = dwRows(0)

                    CFP = rwRes("cfp")
                    CPP = rwRes("cpp")
                    PDP = rwRes("pdp")
                    CRP = rwRes("crpp")
                    IVP = rwRes("ivp")
                    GUARD = rwRes("guard")
                    IVST = rwRes("ivst")
                    ' Only retiro, cvp and APINF are checked for nulls and fall back to 0 when
                    ' empty.
                    wRetiro = IIf(IsDBNull(rwRes("retiro")), 0, rwRes("retiro"))
                    RETIRO = wRetiro
                    CVP = IIf(IsDBNull(rwRes("cvp")), 0, rwRes("cvp"))
                    ApInf = IIf(IsDBNull(rwRes("APINF")), 0, rwRes("APINF"))
                End If

                AUS = 0

                Dim nIV As Double

                ' Splits absences: nDiasXMes is the DINCAP days, and nDias is the other absence
                ' days within DAUS. Example: DAUS 3 and DINCAP 1 give nDias 2.
                Dim nDias As Integer = .Item("DAUS").Total - .Item("DINCAP").Total ' nDAUS - nDINCAP
                Dim nDiasXMes As Integer = (.Item("DINCAP").Total)

                Dim nPRPatronal As Double

                Dim strFiltro As String = "CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'"
                ' The work-risk rate comes from the first matching row for this worker key, with 0
                ' when no row matches.
                dwRows = gdtREgPATRONALES.Select(strFiltro)
                If dwRows.Length > 0 Then
                    rwRes = dwRows(0)
                    nPRPatronal = rwRes("RIESGO_TRABAJO")
                Else
                    nPRPatronal = 0
                End If

                ' The first four parts deduct only DINCAP days. Example: 15 days, no extra day,
                ' DINCAP 1 gives 14 days, so with base 100 and CFP 20 the part is 100 × 14 × 0.2 =
                ' 280.
                nIV = nSalDiario * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - nDiasXMes) * (CFP / 100)
                'Excedente
                If mTRABAJADOR.SueldoIntegrado > nSalDiarioX3 Then
                    nPGR = (mTRABAJADOR.SueldoIntegrado - nSalDiarioX3) * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - nDiasXMes) * (CPP / 100)
                Else
                    nPGR = 0
                End If

                nPEN = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - nDiasXMes)) * (PDP / 100)
                Dim nGas_Med_Pens = ((mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - nDiasXMes)) * (CRP / 100))
                ' This part and the ones after it also deduct the other absence days. In the
                ' example, 15 - (1 + 2) = 12 days.
                Dim nRiesTrab = ((mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - (nDiasXMes + nDias))) * (nPRPatronal / 100))
                Dim nINV As Double
                ' At or above 25 times the base, the wage is replaced by base × IVST from the rate
                ' row, which caps this part. Below that, the worker's integrated wage is used.
                If mTRABAJADOR.SueldoIntegrado >= nSalDiarioXLimIc Then
                    nINV = (nSalDiario * IVST) * (mPERIODO.Dias + DIA_EXCEDENTE - (nDiasXMes + nDias)) * (IVP / 100)
                Else
                    nINV = (mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - (nDiasXMes + nDias))) * (IVP / 100)
                End If
                Dim nGuard = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - (nDiasXMes + nDias)) * (GUARD / 100)
                'nCesanteEdMay tiene un tope de 25 SMGDF
                Dim nCesanteEdMay As Double
                ' Uses the same 25-times cap as above, now with the CVP rate.
                If mTRABAJADOR.SueldoIntegrado >= nSalDiarioXLimIc Then
                    nCesanteEdMay = ((nSalDiario * IVST) * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - (nDiasXMes + nDias))) * (CVP / 100)
                    Dim moo As Double
                    moo = .Item("DNOM").Total
                    Dim oop As Double
                    oop = .Item("SEPD").Total
                    Dim ooop As Double
                    ooop = .Item("DPEND").Total
                    Dim bbp As Double
                    bbp = (ApInf / 100)

                Else
                    nCesanteEdMay = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + DIA_EXCEDENTE + nBonoDirectoros - (nDiasXMes + nDias)) * (CVP / 100)
                    Dim aap As Double
                    aap = mTRABAJADOR.SueldoIntegrado
                    Dim moo As Double
                    moo = .Item("DNOM").Total
                    Dim oop As Double
                    oop = .Item("SEPD").Total
                    Dim ooop As Double
                    ooop = .Item("DPEND").Total
                    Dim ooooop As Double
                    ooooop = (ApInf / 100)
                End If


                ' PROIV and PROCV are also stored on their own, and PIMSP holds the sum of all
                ' eight parts.
                .Item("PROIV").Total = nINV
                .Item("PROCV").Total = nCesanteEdMay

                .Item("PIMSP").Total = nIV + nPGR + nPEN + nGas_Med_Pens + nRiesTrab + nINV + nGuard + nCesanteEdMay


            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                  ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Follows the same day rules as the other provisions: one extra day for
                        ' categories starting with "S".
                        Dim DIA_EXCEDENTE As Integer = IIf(Mid$(.Categoria, 1, 1) = "S", 1, 0)
                        Dim DIAS_DEL_MES As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim nBonoDirectoros As Integer = 0
                        ' The bonus day is added only when all five conditions hold: a 31-day
                        ' month, a "Q" category, the period ends the month, the worker type starts
                        ' with "C", and PagoConfianza is set.
                        If ((DIAS_DEL_MES = 31) And (Mid$(.Categoria, 1, 1) = "Q") And (.IsMesFin) And (Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza)) Then nBonoDirectoros = 1
                        Dim nDAUS As Integer
                        ' nDAUS is an Integer, so a fractional DAUS total is rounded half to even
                        ' before it is subtracted.
                        nDAUS = mCONCEPTOS.Item("DAUS").Total

                        'PINFP=SD*(NDias + PAGO_EXTRA_FIN_MES + DIA_EXCEDENTE  - nDAUS AUSENTISMOS)*5% APORTACION_PATRONAL
                        mCONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + DIA_EXCEDENTE + nBonoDirectoros - nDAUS) * 0.05
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim DAGU As Double = 0
                        Dim NotValido As Integer

                        Dim DIA_EXCEDENTE As Integer = IIf(Mid$(.Categoria, 1, 1) = "S", 1, 0)
                        Dim DIAS_DEL_MES As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim nBonoDirectoros As Integer = 0
                        ' Uses the same five-condition bonus day as the INFONAVIT provision. It
                        ' adds one day to the base of DNOM, SEPD and DPEND below.
                        If ((DIAS_DEL_MES = 31) And (Mid$(.Categoria, 1, 1) = "Q") And (.IsMesFin) And (Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza)) Then nBonoDirectoros = 1

                        ' Completed years of service plus 1, so joining on Dec 31 and ending on
                        ' Jan 1 gives 0 + 1 = 1.
                        Dim nAntig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        Dim wFAUS As Integer
                        Dim dw() As DataRow

                        Dim nDiasX As Integer

                        ' Looks up the row for the trimmed worker type and the seniority value.
                        ' The seniority is quoted as text, so antiguedad is matched against that
                        ' text.
                        dw = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntig & "'")

                        If dw.Length > 0 Then

                            nDiasX = dw(0).Item("dias_aguinaldo")

                            ' Example: 15 days per year, DNOM 12, SEPD 2, DPEND 0, bonus 1 and a
                            ' daily wage of 365 give 15/365 × 15 × 365 = 225.
                            DAGU = (nDiasX / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + nBonoDirectoros) * mTRABAJADOR.SueldoDiario
                        End If
                        ' With no matching row, AGUI is written as 0, which replaces any earlier
                        ' total.
                        mCONCEPTOS.Item("AGUI").Total = DAGU
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' PROVISION_VACACIONES
    ''' PVAC = (dias_vacaciones / 365) * (DNOM + SEPD + DPEND + nBONOS) * SDIARIO
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim Pvac As Double = 0

                        Dim DIA_EXCEDENTE As Integer = IIf(Mid$(.Categoria, 1, 1) = "S", 1, 0)
                        Dim DIAS_DEL_MES As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim nBonoDirectoros As Integer = 0
                        If ((DIAS_DEL_MES = 31) And (Mid$(.Categoria, 1, 1) = "Q") And (.IsMesFin) And (Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And (gPARAMS02.PagoConfianza)) Then nBonoDirectoros = 1

                        ' Uses the same seniority lookup as the aguinaldo provision, so both read
                        ' the same table row for a worker.
                        Dim nAntig As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                        Dim dw() As DataRow
                        Dim nDiasX As Integer

                        dw = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & nAntig & "'")

                        If dw.Length > 0 Then

                            ' Example: 12 days per year, a 15-day base and a daily wage of 365
                            ' give 12/365 × 15 × 365 = 180.
                            nDiasX = dw(0).Item("dias_vacaciones")

                            Pvac = (nDiasX / 365) * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + nBonoDirectoros) * mTRABAJADOR.SueldoDiario
                        End If
                        ' With no matching row, PVAC is written as 0, which replaces any earlier
                        ' total.
                        mCONCEPTOS.Item("PVAC").Total = Pvac
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function


End Class
