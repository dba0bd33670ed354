' Works out one worker's day counts, employer contribution provisions, year-end bonus and vacation
' provisions, and the perception, deduction and net-pay totals for a payroll period. Every method
' reads and writes the Total of entries in a shared concept collection keyed by short codes, so
' each step depends on earlier steps having filled the totals it reads. Vacation days feed worked
' days. Absence and disability adjustments then reduce worked days, and the provisions read all of
' these counts. PERC and DEDU must be summed before the CHEQ, CHEQ1 or TOTA net amounts are taken.
' Any exception is caught and shown in a message box, and totals already written before the
' failure stay as they are.
Imports System.Data
Imports System.Windows.Forms
Imports MinetraCore

Partial Public Class CLS_FENDAZO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

#Region "COLUMNAS VIRTUALES (2)"

    ''' <summary>
    ''' Caps the exempt part of concept 49 at the minimum wage times the paid days, then splits its
    ''' total into exempt and taxable parts. DVIG, DVAC and DPEND must already be final. The loop
    ''' adds into whatever 49 already holds, so 49 has to start from zero for a correct sum.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim vPeriodo As CLS_PERIODO = mPERIODO
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Exento As Double
            Dim concepto As Object


            Dim limite As Double
            ' Paid days are worked, vacation and pending days together; with 13 worked and 2
            ' vacation days the limit covers 15 days.
            Dim dias As Integer = pCONCEPTOS("DVIG").Total + pCONCEPTOS("DVAC").Total + pCONCEPTOS("DPEND").Total

            limite = GetSalarioMinimo_(vTrabajador, vPeriodo) * dias
            ' Decimal.Truncate drops the fraction toward zero, so a limit of 3000.75 becomes 3000.
            limite = Decimal.Truncate(limite)
            ' Each code listed in the shared parameters adds its current total into 49, so those
            ' concepts must be computed before this runs.
            For Each concepto In gPARAMS02.ConceptosPrevisionSocial
                pCONCEPTOS("49").Total += pCONCEPTOS(concepto).Total
            Next
            ' Exempt is the smaller of total and limit: with a 3000 limit and a 3500 total, 3000
            ' is exempt and the remaining 500 goes into PGR1 below.
            Exento = IIf(pCONCEPTOS("49").Total <= limite, pCONCEPTOS("49").Total, limite)
            pCONCEPTOS("EX49").Total = Exento
            ' EXEN and PGR1 accumulate with +=, so they collect exempt and taxable amounts from
            ' several concepts.
            pCONCEPTOS("EXEN").Total += pCONCEPTOS("EX49").Total
            pCONCEPTOS("PGR1").Total += pCONCEPTOS("49").Total - pCONCEPTOS("EX49").Total
            pCONCEPTOS("49").Exento = Exento 'CAMPO INFORMATIVO (NO SE PAGA)
            pCONCEPTOS("49").Gravado = pCONCEPTOS("49").Total - pCONCEPTOS("49").Exento 'CAMPO INFORMATIVO (NO SE PAGA)
        Catch ex As Exception
            ' A failure partway leaves 49, EXEN or PGR1 holding whatever was added before the
            ' error.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC from the captured value when one was entered, otherwise from the worker's own
    ''' vacation days. It must run before c_DVIG_DiasTrabajados, which subtracts DVAC.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                       , ByVal mPERIODO As CLS_PERIODO _
                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            With pCONCEPTOS
                If .Item("DVAC").Capturado = True Then
                    ' A captured entry whose Cap1 is 0 leaves DVAC.Total unchanged rather than
                    ' setting it to zero.
                    If .Item("DVAC").Cap1 <> 0 Then
                        .Item("DVAC").Total = .Item("DVAC").Cap1
                        Exit Function
                    End If
                Else
                    ' When the worker has zero or negative vacation days, DVAC.Total is also left
                    ' as it was.
                    Dim d As Integer = vTrabajador.DiasVacaciones
                    If d > 0 Then .Item("DVAC").Total = d : Exit Function
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets worked days (DVIG). A captured value wins. Failing that, a captured concept 50 forces
    ''' 15 days. Otherwise the count comes from the worker's worked days.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                       , ByVal mPERIODO As CLS_PERIODO _
                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim vTrabajador As CLS_TRABAJADORc
        Try
            vTrabajador = mTRABAJADOR
            Dim vPeriodo As CLS_PERIODO = mPERIODO
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            With pCONCEPTOS
                ' A non-zero Cap1 counts as captured even if the Capturado flag is off, and a
                ' captured 0 gives 0 days.
                If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado = True Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                ElseIf .Item("50").Capturado = True Then
                    .Item("DVIG").Total = 15
                ElseIf gPARAMS02.PagoConfianza Then
                    If (vTrabajador.TipoTrabajador.Trim = "CA" Or vTrabajador.TipoTrabajador.Trim = "CAA") And vPeriodo.IsMesFin Then
                        If vPeriodo.Dias >= 15 And vTrabajador.DiasTrabajados > 15 Then
                            .Item("DVIG").Total = vTrabajador.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                        Else
                            .Item("DVIG").Total = vTrabajador.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                        End If
                    Else
                        .Item("DVIG").Total = vTrabajador.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total
                    End If
                Else
                    .Item("DVIG").Total = vTrabajador.DiasTrabajados - .Item("DVAC").Total - .Item("DPXP").Total

                End If
                ' Negative results, such as more vacation days than worked days, are floored at 0.
                If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
            End With
        Catch ex As Exception
            ' Because vTrabajador is read here, the message includes the worker's key.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vTrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets absence days (DAUS) and, when a value was captured, also takes the captured days off
    ''' DVIG. It must run after c_DVIG_DiasTrabajados.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                     , ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS
                If Not .Item("DAUS").Cap1 = 0 Or .Item("DAUS").Capturado = True Then
                    ' Captured absences are added to the worker's own absence days: Cap1 3 with 2
                    ' recorded gives DAUS 5, but only the 3 captured days come off DVIG.
                    .Item("DAUS").Total = .Item("DAUS").Cap1 + vTrabajador.DiasAusentismo
                    ' DVIG is clamped again after this subtraction, so it does not end up below
                    ' zero.
                    .Item("DVIG").Total -= .Item("DAUS").Cap1
                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                Else
                    ' Without a capture, DVIG is not reduced here.
                    .Item("DAUS").Total = vTrabajador.DiasAusentismo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's rest days into DDESC; nothing else in this file reads DDESC.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                       , ByVal mPERIODO As CLS_PERIODO _
                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets disability days (DINCAP) from the captured value or the worker's record, and the
    ''' captured days reduce DVIG.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                       , ByVal mPERIODO As CLS_PERIODO _
                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                       , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If Not .Item("DINCAP").Cap1 = 0 Or .Item("DINCAP").Capturado = True Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    ' With DVIG at 15 and 4 captured disability days, DVIG becomes 11; this runs
                    ' after c_DVIG_DiasTrabajados for that reason.
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds employer contribution provisions from the latest rate row and the worker's work-risk
    ''' percentage. It stores two of them separately and their sum in PIMSP. It reads DAUS and
    ''' DINCAP, and DVIG, DVAC and DPEND, so those must be computed first.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vPeriodo As CLS_PERIODO = mPERIODO
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            '*******************************
            '1.- BUSCAR PORCENTAJES DE PROVISION
            '*******************************
            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf

            ' Limite4 is 25 minimum wages and Limite5 is 3. With a minimum wage of 100 these are
            ' 2500 and 300.
            Dim Limite4 As Double = SalarioMinimo * 25
            Dim Limite5 As Double = SalarioMinimo * 3

            ' Rows dated up to the current moment, newest first, so rw(0) is the latest rate set
            ' already in effect.
            Dim rw As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now() & "'", "FECHA DESC")

            Dim CFP As Double  'CUOTA FIJA PATRÓN
            Dim CPPDE3SM As Double  'CUOTA PATRONAL POR PARTE PATRONAL DEFERENCIA DE 3 SM
            Dim PDP As Double  'PRESTACIONES EN DINERO PATRONAL
            Dim CRPP As Double  'CUOTAS DE RIESGOS DE TRABAJO A CARGO DEL PATRÓN
            Dim IVP As Double  'INVALIDEZ Y VIDA PATRONAL
            Dim GUARD As Double  'GUARDERIAS
            Dim IVST As Double  'INVALIDEZ Y VIDA SALARIO TOPADO
            Dim RETIRO As Double  'RETIRO
            Dim CVP As Double  'CESANTÍA Y VEJEZ PATRONAL
            Dim APINF As Double  'APORTACIÓN PATRONAL INFONAVIT

            ' If no row qualifies, every rate here stays 0. Only the work-risk item, whose rate
            ' comes from another table, can then be non-zero.
            If rw.Length > 0 Then
                Dim rwPROVISIONIMSS As DataRow = rw(0)
                CFP = rwPROVISIONIMSS.Item("cfp")
                CPPDE3SM = rwPROVISIONIMSS.Item("cpp")
                PDP = rwPROVISIONIMSS.Item("pdp")
                CRPP = rwPROVISIONIMSS.Item("crpp")
                IVP = rwPROVISIONIMSS.Item("ivp")
                GUARD = rwPROVISIONIMSS.Item("guard")
                IVST = rwPROVISIONIMSS.Item("ivst")
                ' Only these three columns accept DBNull as 0. A DBNull in any of the other seven
                ' fails the conversion, and the catch skips all writes below.
                RETIRO = IIf(Not IsDBNull(rwPROVISIONIMSS.Item("retiro")), rwPROVISIONIMSS.Item("retiro"), 0)
                CVP = IIf(Not IsDBNull(rwPROVISIONIMSS.Item("cvp")), rwPROVISIONIMSS.Item("cvp"), 0)
                APINF = IIf(Not IsDBNull(rwPROVISIONIMSS.Item("APINF")), rwPROVISIONIMSS.Item("APINF"), 0)
            End If

            '*******************************
            '3.- ASIGNAR VALORES A VARIABLES
            '*******************************

            Dim DAUS As Integer = pCONCEPTOS.Item("DAUS").Total

            Dim DINCAP As Integer = pCONCEPTOS.Item("DINCAP").Total

            '*******************************
            '4.- ASIGNAR VALORES A VARIABLES DE PORCENTAJE DE RIESGO
            '*******************************

            Dim RiesTrab As Double

            ' The work-risk percentage comes from the first registry row with this worker's key.
            ' Without a matching row it is 0.
            Dim rwPATRONALES As DataRow() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If rwPATRONALES.Length > 0 Then
                Dim rwPATRON As DataRow = rwPATRONALES(0)
                RiesTrab = rwPATRON.Item("RIESGO_TRABAJO")
            Else
                RiesTrab = 0
            End If

            Dim PvCFP As Double
            Dim PvCPPDE3SM As Double
            Dim PvPDP As Double
            Dim PvCRPP As Double
            Dim PvCTR As Double
            Dim PvIVP As Double
            Dim PvGUARD As Double
            Dim PvCVP As Double
            Dim PvAPINF As Double


            '********************************
            '
            'PROVISIONES
            '_______________________________________________
            PvCFP = SalarioMinimo * (vPeriodo.Dias - DINCAP) * (CFP / 100)
            ' Only salary above 3 minimum wages is charged. With Limite5 at 300, salary 450, 15
            ' days, no disability and rate 1.1, the result is 150 × 15 × 0.011 = 24.75.
            If mTRABAJADOR.SueldoIntegrado > Limite5 Then
                PvCPPDE3SM = (mTRABAJADOR.SueldoIntegrado - Limite5) * (vPeriodo.Dias - DINCAP) * (CPPDE3SM / 100)
            Else
                PvCPPDE3SM = 0
            End If
            PvPDP = mTRABAJADOR.SueldoIntegrado * (vPeriodo.Dias - DINCAP) * (PDP / 100)
            PvCRPP = mTRABAJADOR.SueldoIntegrado * (vPeriodo.Dias - DINCAP) * (CRPP / 100)
            ' From here on the day base also drops absence days, while the four items above only
            ' drop disability days.
            PvCTR = mTRABAJADOR.SueldoIntegrado * (vPeriodo.Dias - (DINCAP + DAUS)) * (RiesTrab / 100)
            ' At or above 25 minimum wages the base becomes the minimum wage times IVST instead of
            ' the worker's salary. The CVP item below follows the same rule.
            If mTRABAJADOR.SueldoIntegrado >= Limite4 Then
                PvIVP = (SalarioMinimo * IVST) * (vPeriodo.Dias - (DINCAP + DAUS)) * (IVP / 100)
            Else
                PvIVP = mTRABAJADOR.SueldoIntegrado * (vPeriodo.Dias - (DINCAP + DAUS)) * (IVP / 100)
            End If
            PvGUARD = mTRABAJADOR.SueldoIntegrado * (vPeriodo.Dias - (DINCAP + DAUS)) * (GUARD / 100)

            If mTRABAJADOR.SueldoIntegrado >= Limite4 Then
                PvCVP = (SalarioMinimo * IVST) * (vPeriodo.Dias - (DINCAP + DAUS)) * (CVP / 100)
                Dim vVigentes As Double = pCONCEPTOS("DVIG").Total
                Dim vVacaciones As Double = pCONCEPTOS("DVAC").Total
                Dim vPendientes As Double = pCONCEPTOS("DPEND").Total
                PvAPINF = ((SalarioMinimo * IVST) + 0) * (vVigentes + vVacaciones + vPendientes) * (APINF / 100)
            Else
                PvCVP = mTRABAJADOR.SueldoIntegrado * (vPeriodo.Dias - (DINCAP + DAUS)) * (CVP / 100)
                Dim vSueldo As Double = mTRABAJADOR.SueldoIntegrado
                Dim vVigentes As Double = pCONCEPTOS("DVIG").Total
                Dim vVacaciones As Double = pCONCEPTOS("DVAC").Total
                Dim vPendientes As Double = pCONCEPTOS("DPEND").Total
                PvAPINF = ((vSueldo + 0) * (vVigentes + vVacaciones + vPendientes) * (APINF / 100))
            End If

            pCONCEPTOS("PROIV").Total = PvIVP
            pCONCEPTOS("PROCV").Total = PvCVP
            ' PIMSP sums the eight provisions; PROIV and PROCV keep the IVP and CVP parts on their
            ' own as well.
            pCONCEPTOS("PIMSP").Total = PvCFP + PvCPPDE3SM + PvPDP + PvCRPP + PvCTR + PvIVP + PvGUARD + PvCVP
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provision of 5% of the integrated salary over the period days minus absence days, written to
    ''' PINFP.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                    , ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '**********************************************************
            'VARIABLES GENERADAS EN ESQUEMAS
            '**********************************************************
            Dim vTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DAUS As Integer = pCONCEPTOS("DAUS").Total
            ' Salary 500, 15 period days and 1 absence day give 500 × 14 × 0.05 = 350.
            pCONCEPTOS("PINFP").Total = vTrabajador.SueldoIntegrado * (mPERIODO.Dias - DAUS) * (5 / 100)

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the yearly bonus days for the worker's type and year of service over the paid days.
    ''' The result goes to PROAG.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The year of service is the completed years plus 1, so someone hired in December
            ' whose period ends the next January gets 1, the antiguedad looked up below.
            Dim annos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            ' Exactly one row per worker type and year is expected. The first match is used, and
            ' with no match PROAG is set to 0.
            Dim rw As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & annos & "'")
            Dim DiasAguinaldos As Double
            If rw.Length > 0 Then
                ' With 15 bonus days, 15 paid days and a daily wage of 400: 15 / 365 × 15 × 400 ≈
                ' 246.58.
                DiasAguinaldos = CInt(rw(0).Item("dias_aguinaldo")) / 365 * (pCONCEPTOS("DVIG").Total + pCONCEPTOS("DVAC").Total + pCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            pCONCEPTOS("PROAG").Total = DiasAguinaldos
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same lookup and formula as the PROAG provision, stored in AGUI; it needs the same day totals
    ''' already computed.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim annos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim rw As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & annos & "'")
            Dim DiasAguinaldos As Double
            If rw.Length > 0 Then
                DiasAguinaldos = CInt(rw(0).Item("dias_aguinaldo")) / 365 * (pCONCEPTOS("DVIG").Total + pCONCEPTOS("DVAC").Total + pCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            pCONCEPTOS("AGUI").Total = DiasAguinaldos
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates the yearly vacation days from the seniority table over the paid days at the daily
    ''' wage. The result goes to PVAC, and 0 is written when no table row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim annos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim rw As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & annos & "'")
            Dim DiasAguinaldos As Double
            If rw.Length > 0 Then
                ' Here DiasAguinaldos holds the vacation amount: 12 vacation days, 15 paid days
                ' and wage 400 give 12 / 365 × 15 × 400 ≈ 197.26.
                DiasAguinaldos = CInt(rw(0).Item("dias_vacaciones")) / 365 * (pCONCEPTOS("DVIG").Total + pCONCEPTOS("DVAC").Total + pCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            pCONCEPTOS("PVAC").Total = DiasAguinaldos
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision as in PVAC, scaled by the table's vacation premium percentage. The result
    ''' goes to PROPV.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim annos As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim rw As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & annos & "'")
            Dim DiasAguinaldos As Double
            If rw.Length > 0 Then
                Dim vDiasVacaciones As Integer = rw(0).Item("dias_vacaciones")
                Dim vPorcprima As Double = rw(0).Item("porcentaje_prima")

                ' With 12 vacation days, 15 paid days, wage 400 and a 25 percent premium: 197.26 ×
                ' 0.25 ≈ 49.32.
                DiasAguinaldos = vDiasVacaciones / 365 * (pCONCEPTOS("DVIG").Total + pCONCEPTOS("DVAC").Total + pCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (vPorcprima / 100)
            End If
            pCONCEPTOS("PROPV").Total = DiasAguinaldos
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provision of 2% of the integrated salary over the period days minus absence days, written to
    ''' SAR.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                   , ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '**********************************************************
            'VARIABLES GENERADAS EN ESQUEMAS
            '**********************************************************
            Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vSAR As Double

            Dim DAUS As Integer = pCONCEPTOS("DAUS").Total

            ' Salary 500, 15 days and 1 absence day give 500 × 14 × 0.02 = 140.
            vSAR = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - DAUS) * (2 / 100)
            pCONCEPTOS("SAR").Total = vSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the totals of every concept typed P whose Totaliza flag is set into PERC. It should run
    ''' after all perceptions are computed.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Resetting first keeps a second run from adding onto the previous sum.
            mCONCEPTOS("PERC").Total = 0
            For Each xconcepto As CLS_CONCEPTO In mCONCEPTOS
                If xconcepto.TipoConcepto.Trim = "P" And xconcepto.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += xconcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same summing as PERC, for concepts typed D, into DEDU; both must be done before the net-pay
    ''' methods below.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each xconcepto As CLS_CONCEPTO In mCONCEPTOS
                If xconcepto.TipoConcepto.Trim = "D" And xconcepto.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += xconcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment, case-insensitive after trimming, CHEQ gets perceptions minus
    ''' deductions. Other payment types leave CHEQ unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                pCONCEPTOS("CHEQ").Total = pCONCEPTOS("PERC").Total - pCONCEPTOS("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque payment, CHEQ1 gets perceptions minus the totals of concepts 51, 59, 65
    ''' and REDO, not the full DEDU sum.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                  , ByVal mPERIODO As CLS_PERIODO _
                  , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                pCONCEPTOS("CHEQ1").Total = pCONCEPTOS("PERC").Total - (pCONCEPTOS("51").Total + pCONCEPTOS("59").Total + pCONCEPTOS("65").Total + pCONCEPTOS("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only cash-paid workers get TOTA as perceptions minus deductions. A worker thus gets CHEQ or
    ''' TOTA depending on payment type, and any other type gets neither.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                      , ByVal mPERIODO As CLS_PERIODO _
                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim pCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                pCONCEPTOS("TOTA").Total = pCONCEPTOS("PERC").Total - pCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
