' Payroll formula routines for one worker and one period, each reading and writing the Total (and
' sometimes Cap1) of named entries in the concept collection. The day-count routines (DVIG, SEPD,
' DAUS, DPE, DDESC, DINCAP) fill in day totals. The provision routines (IMSS, INFONAVIT,
' aguinaldo, vacaciones, prima, SAR) then read DAUS, DINCAP, DNOM and DPEND, so their results are
' only current if the day routines ran first, and c_PERC_PERCEPCIONES_ sums whatever totals exist
' when it runs. Rates and factors come from shared globals: gPARAMS02, dbPORCIMSS,
' gdtREgPATRONALES and dbTIPOSINTEGRACION. None of the functions returns a value; each catches its
' own exceptions and shows them in a MessageBox, leaving the collection partly updated.
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes DVIG (vigencia days). A captured DVIG keeps its Cap1 unchanged. Otherwise
    ''' DiasTrabajados minus DVAC, DIASC and DPXP, e.g. 15 - (3 + 0 + 1) = 11, clamped at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Dim oPERIODO As CLS_PERIODO = Nothing
        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = Nothing
        Dim densp As Double = 0
        Dim rdias As Double = 0
        Try
            ' CAPTURAR EL ESTADO DE LAS VARIABLES
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOS = mCONCEPTOS
            ' Capturado marks a manually entered value in Cap1, which overrides the whole
            ' calculation, including the clamp to zero.
            If oCONCEPTOS("DVIG").Capturado Then
                oCONCEPTOS("DVIG").Total = oCONCEPTOS("DVIG").Cap1
            Else
                densp = oCONCEPTOS("DVAC").Total + oCONCEPTOS("DIASC").Total + oCONCEPTOS("DPXP").Total
                ' rdias sums the absence concepts and is only used by the Q-category test below.
                rdias = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
                oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados - densp
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Mid(...,1,1) takes the first character of the category. With PagoVigencia
                    ' "NO", a category starting with "Q" and absences above DiasTrabajados, e.g.
                    ' rdias 16 against 15 worked, DVIG goes back to the full 15 and the
                    ' DVAC/DIASC/DPXP subtraction is discarded.
                    If Mid(oPERIODO.Categoria, 1, 1) = "Q" And rdias > oTRABAJADOR.DiasTrabajados Then
                        oCONCEPTOS("DVIG").Total = oTRABAJADOR.DiasTrabajados
                    End If
                End If
                ' A negative result, e.g. 2 worked days minus 3 vacation days, is stored as 0.
                If oCONCEPTOS("DVIG").Total < 0 Then
                    oCONCEPTOS("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The message carries the worker's key so a failing row can be found in a batch run.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets SEPD Cap1 to DNOM/6 and Total to DVIG/6, e.g. DVIG 12 gives 2, so DVIG must be computed
    ''' before this call. It also overwrites DAUS.Total, as does c_DAUS_DiasAusentismos, so
    ''' whichever of the two runs later decides the DAUS value the provisions read.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            ' CAPTURAR EL ESTADO DE LAS VARIABLES
            oTRABAJADOR = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim densp As Double
            If gPARAMS02.PagoVigencia = "NO" Then
                densp = oCONCEPTOS("DNOM").Total / 6
            Else
                densp = oCONCEPTOS("DVIG").Total / 6
            End If
            ' SEPTIMO DIA
            oCONCEPTOS("SEPD").Cap1 = oCONCEPTOS("DNOM").Total / 6
            oCONCEPTOS("SEPD").Total = oCONCEPTOS("DVIG").Total / 6
            ' VALIDAR QUE SI NO TRABAJO 7 DIAS
            If oPERIODO.Dias = 7 Then
                ' A 7-day period gets no extra seventh-day amount, so both fields are zeroed after
                ' the division.
                oCONCEPTOS("SEPD").Cap1 = 0
                oCONCEPTOS("SEPD").Total = 0
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                ' With PagoVigencia "NO", DAUS becomes the sum of eight absence concepts,
                ' incapacity (DINCAP) included. Otherwise it is set to a fixed 7.
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total + oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total + oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total + oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
            Else
                oCONCEPTOS("DAUS").Total = 7
            End If
        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DAUS takes Cap1 when Cap1 is nonzero, even without the Capturado flag, or when the flag is
    ''' set; otherwise it takes the worker's DiasAusentismo. The annual, saldos and tiempo extra
    ''' parameters are not read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DIAS AUSENTISMOS
            If (oCONCEPTOS("DAUS").Cap1 <> 0) Or (oCONCEPTOS("DAUS").Capturado) Then
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DAUS").Cap1
            Else
                oCONCEPTOS("DAUS").Total = oTRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' whose fecha_ausentismo lies between the
    ''' period's start and end dates, both inclusive; each row counts as one day. When
    ''' GetAusentismos returns Nothing, DPE is set to 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim ausentismos = oTRABAJADOR.GetAusentismos()
            Dim dis_per As Integer
            If Not ausentismos Is Nothing Then
                ' The filter uses DataTable expression syntax, where dates are written between #
                ' marks in month/day/year order.
                Dim selec_aus As String = "(fecha_ausentismo>=#" & Format(oPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(oPERIODO.FechaFinal, "MM/dd/yyyy") & "#)" & _
                                            " AND (tipo_ausentismo IN ('PE'))"
                dis_per = ausentismos.Select(selec_aus).Length
            End If

            oCONCEPTOS("DPE").Total = dis_per
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's DiasDescanso directly; unlike DAUS and DINCAP, no captured Cap1
    ''' overrides it.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' DIAS DESCANSOS
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same override rule as DAUS: a nonzero Cap1 or the Capturado flag wins; otherwise the
    ''' worker's DiasIncapacidad is used.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DIAS INCAPACIDAD
            If (oCONCEPTOS("DINCAP").Cap1 <> 0) Or (oCONCEPTOS("DINCAP").Capturado) Then
                oCONCEPTOS("DINCAP").Total = oCONCEPTOS("DINCAP").Cap1
            Else
                oCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the IMSS employer provision from eight terms, c1 to c8, and stores their sum in
    ''' PIMSP, with c6 and c8 also kept in PROIV and PROCV. It reads the DAUS and DINCAP totals, so
    ''' those must be final before this call.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' ********************************************
            '       PROVISION DE IMSS
            '       DE FECHA 9-10-2020
            ' ********************************************
            'LIMITES
            Dim uma As Double = IIf(oCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The base is the daily UMA when the concept's AplicaUma is "SI", otherwise
            ' SalarioMinimoDf. With a base of 100 the limits are l3c = 2500 (25 times) and l3p =
            ' 300 (3 times).
            Dim l3c As Double = uma * 25
            Dim l3p As Double = uma * 3
            Dim dias_me = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim d30 = 0
            Dim dporcimss As DataRow()
            ' Takes the rate row with the latest FECHA not after the current moment. If the table
            ' has no such row, every rate stays 0 and each term using them evaluates to 0.
            dporcimss = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            Dim cfp As Double 'PORCENTAJE CUOTA FIJA PATRONAL
            Dim cpp As Double 'PORCENTAJE CUOTA PATRONAL PROYECTO
            Dim pdp As Double 'PORCENTAJE PROVISION DE PRESTACIONES EN DINERO
            Dim crpp As Double 'PORCENTAJE CUOTA RETIRO PATRONAL
            Dim ivp As Double 'PORCENTAJE INVALIDEZ PATRONAL
            Dim guard As Double 'PORCENTAJE GUARDERIA PATRONAL
            Dim ivst As Double 'PORCENTAJE INVALIDEZ PATRONAL SOBRE TODAS LAS PERCEPCIONES
            Dim cvp As Double
            Dim APINF As Double
            If dporcimss.Length > 0 Then
                Dim drporcimss As DataRow = dporcimss(0)
                cfp = CDbl(drporcimss("cfp"))
                cpp = CDbl(drporcimss("cpp"))
                pdp = CDbl(drporcimss("pdp"))
                crpp = CDbl(drporcimss("crpp"))
                ivp = CDbl(drporcimss("ivp"))
                guard = CDbl(drporcimss("guard"))
                ivst = CDbl(drporcimss("ivst"))
                Dim retiro As Double = CDbl(IIf(Not IsDBNull(drporcimss("retiro")), drporcimss("retiro"), 0))
                ' cvp and APINF fall back to 0 when their columns are DBNull; the other rate
                ' columns are converted without that check.
                cvp = CDbl(IIf(Not IsDBNull(drporcimss("cvp")), drporcimss("cvp"), 0))
                APINF = CDbl(IIf(Not IsDBNull(drporcimss("APINF")), drporcimss("APINF"), 0))
            End If
            ' Unjustified absences are all absences minus incapacity, e.g. DAUS 3 and DINCAP 1
            ' give faltas 2 and incapacidad 1. Both are truncated to Integer by conversion
            ' rounding.
            Dim faltas As Integer = oCONCEPTOS("DAUS").Total - oCONCEPTOS("DINCAP").Total
            Dim incapacidad As Integer = oCONCEPTOS("DINCAP").Total
            Dim dpatronales As DataRow()
            ' The work-risk percentage comes from the first registry row for the worker's key;
            ' with no row it is 0, so c5 becomes 0.
            dpatronales = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            Dim rpatronal As Double
            If dpatronales.Length > 0 Then
                Dim drpatronales As DataRow = dpatronales(0)
                rpatronal = CDbl(drpatronales("RIESGO_TRABAJO"))
            Else
                rpatronal = 0
            End If
            '1) CUOTA FIJA PATRONAL
            Dim c1 = uma * (oPERIODO.Dias + d30 - incapacidad) * (cfp / 100)
            '2) CUOTA PATRONAL PROYECTO
            Dim c2 As Double = 0
            ' The fixed-fee term c1 and the terms c2 to c4 exclude only incapacity days, while c5
            ' and c7 also exclude faltas. c2 applies only to salary above three times the base,
            ' e.g. SueldoIntegrado 400, 15 days, 1 incapacity, cpp 1.1: (400 - 300) × 14 × 0.011 =
            ' 15.4.
            If mTRABAJADOR.SueldoIntegrado > l3p Then
                c2 = (mTRABAJADOR.SueldoIntegrado - l3p) * (oPERIODO.Dias + d30 - incapacidad) * (cpp / 100)
            Else
                c2 = 0
            End If
            '3) PROVISION DE PRESTACIONES EN DINERO
            Dim c3 = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + d30 - incapacidad) * (pdp / 100)
            '4) CUOTA RETIRO PERIODO
            Dim c4 = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + d30 - incapacidad) * (crpp / 100)
            '5) RIESGO DE TRABAJO
            Dim c5 = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + d30 - (incapacidad + faltas)) * (rpatronal / 100)
            '6) INVALIDEZ PATRONAL
            Dim c6 As Double
            ' At or above 25 times the base, the salary is replaced by uma × ivst, with ivst used
            ' as a plain multiplier rather than a percentage. d30 is omitted from this day count,
            ' but d30 is always 0 here.
            If mTRABAJADOR.SueldoIntegrado >= l3c Then
                c6 = uma * ivst * (oPERIODO.Dias - (incapacidad + faltas)) * (ivp / 100)
            Else
                c6 = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + d30 - (incapacidad + faltas)) * (ivp / 100)
            End If
            '7) GUARDERIA 1% PATRONAL
            Dim c7 = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + d30 - (incapacidad + faltas)) * (guard / 100)
            '8) CESAN. Y VEJ. PATRONALES 100 % de IV 1% EN SBC de Cesantia y Vejez 
            Dim c8 As Double
            ' Cesantía y vejez follows the same 25-times cap as c6, using cvp as the rate.
            If mTRABAJADOR.SueldoIntegrado >= l3c Then
                c8 = uma * ivst * (oPERIODO.Dias + d30 - (incapacidad + faltas)) * (cvp / 100)
                Dim cs9 = oCONCEPTOS("DNOM").Total
                Dim cs10 = oCONCEPTOS("DPEND").Total
                Dim col11 = cs9 + cs10
                Dim cs12 = APINF / 100
            Else
                c8 = mTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + d30 - (incapacidad + faltas)) * (cvp / 100)
                Dim cs9 = mTRABAJADOR.SueldoIntegrado
                Dim cs10 = oCONCEPTOS("DNOM").Total
                Dim cs11 = oCONCEPTOS("DPEND").Total
                Dim col12 = cs10 + cs11
                Dim cs13 = APINF / 100
            End If
            ' PROIV and PROCV keep the invalidez and cesantía terms separately, while PIMSP holds
            ' the full eight-term total.
            oCONCEPTOS("PROIV").Total = c6
            oCONCEPTOS("PROCV").Total = c8
            oCONCEPTOS("PIMSP").Total = c1 + c2 + c3 + c4 + c5 + c6 + c7 + c8
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' INFONAVIT provision: 5% of SueldoIntegrado times payable days. The days subtract all of
    ''' DAUS, incapacity included, unlike the IMSS terms.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            ' ********************************************
            '       PROVISION DE INFONAVIT
            '       DE FECHA 9-10-2020
            ' ********************************************
            Dim dias_me = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim d30 As Integer = 0
            Dim faltas1 As Integer
            ' d30 adds one day only when the start month has 31 days, the category starts with
            ' "Q", the period ends the month, the worker type starts with "C" and PagoConfianza is
            ' set. Example: 15-day period with those conditions met, DAUS 2, SueldoIntegrado 500
            ' gives 500 × 14 × 0.05 = 350.
            If dias_me = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then d30 = 1
            faltas1 = oCONCEPTOS("DAUS").Total
            oCONCEPTOS("PINFP").Total = (oTRABAJADOR.SueldoIntegrado * (oPERIODO.Dias + d30 - faltas1)) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DateDiff with years counts calendar-year boundaries crossed, not full years, so a December
    ''' hire with a period ending the following January gets seniority 1 + 1 = 2. When no
    ''' dbTIPOSINTEGRACION row matches the worker type and seniority, PROAG is 0. Example: 15
    ''' aguinaldo days, DNOM 15, DPEND 0, daily salary 300 gives 15/365 × 15 × 300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dtIntegra = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim monto_provision_aguinaldo As Double
            If dtIntegra.Length > 0 Then
                Dim drIntegra As DataRow = dtIntegra(0)
                Dim aguinaldo As Integer = drIntegra("dias_aguinaldo")
                monto_provision_aguinaldo = (aguinaldo / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS("PROAG").Total = monto_provision_aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same aguinaldo formula as PROAG, written to AGUI, but the extra d30 day is added to DNOM +
    ''' DPEND under the same five conditions used for INFONAVIT.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' FECHA DE ACTUALIZACION 8/10/2020
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim dias_me = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim d30 As Integer = 0

            If dias_me = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then d30 = 1
            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dtIntegra = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim monto_provision_aguinaldo As Double
            If dtIntegra.Length > 0 Then
                ' MODIFICACION 8/10/2020
                monto_provision_aguinaldo = ((CInt(dtIntegra(0)("dias_aguinaldo"))) / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + d30) * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS("AGUI").Total = monto_provision_aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation provision: dias_vacaciones/365 × (DNOM + DPEND + d30) × daily salary. Example: 12
    ''' days, DNOM 15, DPEND 0, d30 0, salary 300 gives about 147.95. Without a matching integration
    ''' row, PVAC is 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim dias_me = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim d30 As Integer = 0
            If dias_me = 31 And Mid(oPERIODO.Categoria, 1, 1) = "Q" And oPERIODO.IsMesFin And Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then d30 = 1
            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dtIntegra = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim monto_provision_vacaciones As Double
            If dtIntegra.Length > 0 Then
                Dim drIntegra As DataRow = dtIntegra(0)
                Dim vacaciones As Integer = CInt(drIntegra("dias_vacaciones"))
                monto_provision_vacaciones = (vacaciones / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total + d30) * mTRABAJADOR.SueldoDiario
            End If
            oCONCEPTOS("PVAC").Total = monto_provision_vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium provision: the vacation formula without d30, scaled by
    ''' porcentaje_prima/100. Example: 12 days, DNOM 15, salary 300, premium 25 gives about 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dtIntegra = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            Dim monto_provision_prima_vacaciones As Double
            If dtIntegra.Length > 0 Then
                Dim drIntegra As DataRow = dtIntegra(0)
                Dim vacaciones As Integer = CInt(drIntegra("dias_vacaciones"))
                Dim prima As Double = CDbl(drIntegra("porcentaje_prima"))
                monto_provision_prima_vacaciones = (vacaciones / 365) * (oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (prima / 100)
            End If
            oCONCEPTOS("PROPV").Total = monto_provision_prima_vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' SAR provision: 2% of SueldoIntegrado times (Dias + d30 - DAUS), with d30 decided by the same
    ''' five-condition rule as INFONAVIT.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' FECHA DE ACTUALIZACION 8/10/2020
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim dias_me = DateTime.DaysInMonth(Year(oPERIODO.FechaInicial), Month(oPERIODO.FechaInicial))
            Dim d30 As Integer = 0
            Dim faltas1 As Integer
            Dim monto_provision_sar As Double

            If (dias_me = 31) And (Mid(oPERIODO.Categoria, 1, 1) = "Q") And (oPERIODO.IsMesFin) And (Mid(oTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza Then d30 = 1
            faltas1 = oCONCEPTOS("DAUS").Total
            ' SE DEJO COMO LO TENIA EL PORCENTAJE DE 2% 12/10/2020
            monto_provision_sar = (oTRABAJADOR.SueldoIntegrado) * (oPERIODO.Dias + d30 - faltas1) * 0.02

            oCONCEPTOS("SAR").Total = monto_provision_sar
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets AYDE to 210 only for active workers of type "SAB" in company "003" and sucursal "043".
    ''' For anyone else AYDE keeps whatever total it already had, because it is never reset here.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            If (oTRABAJADOR.Activo) Then
                If (oTRABAJADOR.TipoTrabajador.Trim = "SAB") AndAlso ((oTRABAJADOR.ClaveCompania.Trim = "003") And (oTRABAJADOR.ClaveSucursal.Trim = "043")) Then
                    oCONCEPTOS("AYDE").Total = 210
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Resets PERC and NOGR, then adds each concept's Total to PERC when it is type "P" with
    ''' Totaliza set. Type "P" concepts of class "AJUSTE" are added to NOGR, so one concept can
    ''' count in both. It only sees totals already computed, so it belongs after the other
    ''' percepción routines.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            Dim oCon As CLS_CONCEPTO
            For Each oCon In mCONCEPTOS
                If oCon.TipoConcepto.Trim = "P" And oCon.Totaliza Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + oCon.Total
                End If
                If oCon.TipoConcepto.Trim = "P" And oCon.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + oCon.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
End Class
