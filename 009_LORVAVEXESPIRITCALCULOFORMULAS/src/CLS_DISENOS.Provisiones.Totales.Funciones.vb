' Computes the employer provisions, payroll totals and net pay for one worker in one period by
' writing the Total of named concepts in the shared concept collection. Each function takes the
' worker, the period and that collection. Rates and day counts come from global tables
' (dbPORCIMSS, dbTIPOSINTEGRACION, gdtREgPATRONALES) and from gPARAMS02. The provisions read day
' concepts such as DAUS, DINCAP, DNOM, SEPD and DPEND, so those must hold totals first.
' c_CHEQ_NOMINA_ELECTRONICA2_ nets PERC minus DEDU, so c_PERC_PERCEPCIONES_ and
' c_DEDU_DEDUCCIONES_ must run before it in the same pass. Errors are shown in a message box and
' not rethrown, except in the net-pay function.
Option Strict Off
Option Explicit On

Partial Public Class CLS_DISENOS

    Implements I_FORMULARIO


#Region "Funciones para Calculo de Disenos"


    ''' <summary>
    ''' Adds up eight IMSS parts into PIMSP and also writes three of them separately (PROIV, PIVOB,
    ''' PROCV). Each part is a daily base times a day count times a rate from the newest dbPORCIMSS
    ''' row. The concepts are written only after every part is computed, so an exception before that
    ''' leaves PIMSP and the other three concepts with their earlier values.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------------------------
        ' Method     : c_PIMSP_PROVISION_IMSS_
        ' Purpose    : Calculo de la Provision Imss 
        ' Date       : 11/08/2013
        '---------------------------------------------------------------------------------------
        '
        Try
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim drPORCIMSS As DataRow()
            Dim dRow As DataRow

            Dim mSUMSAR As Double
            Dim mUMAMES As Double
            Dim mSUMSAR3 As Double
            Dim mCFPP As Double
            Dim mCPPP As Double
            Dim mPDPP As Double
            Dim mCRPPP As Double
            Dim mACCPRO As Double
            Dim mSDIG As Double
            Dim mIVP As Double
            Dim mIVT As Double
            Dim mERET As Double
            Dim mGUARD As Double
            Dim mTPIVT As Double
            Dim mCVP As Double
            Dim mAPINF As Double
            Dim mNLAB As Integer
            Dim mNSDS As Integer


            Dim mTRAB1 As Double           ' Cuota Fija        0.00562 x   $ 1,874.40  = $ 10.53
            Dim mTRAB2 As Double           ' Excedente         0.0045  x   $ 1,014.05  = $ 4.56
            Dim mTRAB3 As Double           ' Prestaciones      0.0125  x   $ 1,131.50  = $ 14.14
            Dim mTRAB4 As Double           ' Gastos Medicos    0.0075  x   $ 1,131.50  = $  8.48
            Dim mTRAB5 As Double           ' Riesgos de Trabajo                        = $  6.74
            Dim mTRAB6 As Double
            Dim mTRAB7 As Double
            Dim VECES As Integer
            Dim AGUINALDO As Double
            Dim INFONA As Integer
            Dim intDiasMes As Integer
            Dim IVT As Double
            Dim mNOMINA As Double
            Dim mSEPTIMOD As Double
            Dim mPENDIENTE As Double
            Dim mPORCAPINF As Double

            ' The daily base is the UMA when the PIMSP concept applies UMA, else the minimum wage.
            ' mUMAMES is 25 times that base. For example, a base of 100 gives mUMAMES 2500 and
            ' mSUMSAR3 300.
            mSUMSAR = IIf(mCONC.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mUMAMES = mSUMSAR * 25

            ' mSUMSAR3: Indica que son 3 Salarios Minimos
            mSUMSAR3 = mSUMSAR * 3

            ' Periods whose category starts with "S" count one extra day in every day count below.
            INFONA = IIf(Mid(mPERI.Categoria, 1, 1) = "S", 1, 0)

            intDiasMes = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            ' VECES is never changed in this method, so it adds nothing to the day counts here.
            VECES = 0

            ' Rates come from the newest row dated on or before the period's final date. With no
            ' such row every rate stays 0 and all parts come out 0.
            drPORCIMSS = dbPORCIMSS.Select("FECHA<='" & mPERI.FechaFinal & "'", "FECHA DESC")
            If drPORCIMSS.Length > 0 Then
                dRow = drPORCIMSS(0)
                mCFPP = dRow.Item("cfp")
                mCPPP = dRow.Item("cpp")
                mPDPP = dRow.Item("pdp")
                mCRPPP = dRow.Item("crpp")
                mIVP = dRow.Item("ivp")
                mIVT = dRow.Item("ivt")
                mGUARD = dRow.Item("guard")
                mTPIVT = dRow.Item("ivst")
                mERET = IIf(Not IsDBNull(dRow("retiro")), dRow.Item("retiro"), 0)
                mCVP = IIf(Not IsDBNull(dRow("cvp")), dRow.Item("cvp"), 0)
                mAPINF = IIf(Not IsDBNull(dRow("APINF")), dRow.Item("APINF"), 0)
            End If

            ' Most parts subtract only the incapacity days (mNSDS). Riesgo, invalidez, guarderias
            ' and PROCV subtract mNSDS + mNLAB, which equals all of DAUS. Example: Dias 15, DAUS
            ' 3, DINCAP 2 gives mNLAB 1 and mNSDS 2. Cuota fija, excedente, prestaciones and
            ' gastos then use 13 days, and the others use 12.
            mNLAB = mCONC.Item("DAUS").Total - mCONC.Item("DINCAP").Total
            mNSDS = mCONC.Item("DINCAP").Total


            ' The work-risk premium comes from the first patronal-register row for this worker. It
            ' is 0 when none is found, which makes mTRAB5 zero.
            drPORCIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If drPORCIMSS.Length > 0 Then
                dRow = drPORCIMSS(0)
                mACCPRO = dRow.Item("RIESGO_TRABAJO")
            Else
                mACCPRO = 0
            End If


            ' Cuota Fija 
            '---------------------------------------------------------------------------------
            ' [Cuota Fija=Salario Minimo de la Zona Geografica (UMA en 2.0)
            '             * Dias del Periodo * Porcentaje de Cuota Fija]
            '---------------------------------------------------------------------------------
            mTRAB1 = mSUMSAR * (mPERI.Dias + INFONA + VECES - mNSDS) * (mCFPP / 100)


            '  Prestacion Excedente
            '------------------------------------------------------------------------------------------------------------------------
            ' Si el S.D.I.  es Mayor de 3 Salarios minimos
            '   [Prestacion Excedente = (( S.D.I. - 3 Salarios minimos )   
            '                           * Dias del Periodo * (Porcentaje Prestación Excedente/100) ]
            '-------------------------------------------------------------------------------------------------------------------------

            If mTRABAJADOR.SueldoIntegrado > mSUMSAR3 Then
                ' Only the part of the SDI above three daily bases is charged. Example: SDI 500,
                ' mSUMSAR3 300, 13 days and a cpp of 1.1 give 200 * 13 * 0.011 = 28.6.
                mTRAB2 = (mTRABAJADOR.SueldoIntegrado - mSUMSAR3) * (mPERI.Dias + INFONA + VECES - mNSDS) * (mCPPP / 100)
            Else
                mTRAB2 = 0
            End If

            '   Prestaciones
            '------------------------------------------------------------
            ' [Prestaciones = (S.D.I. * Dias del Periodo * ( Porcentaje de Prestacion / 100 ))]
            '------------------------------------------------------------
            mTRAB3 = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + INFONA + VECES - mNSDS) * (mPDPP / 100)

            '     Gastos Médicos
            '----------------------------------------------------------------------
            ' [Gastos Medicos = ( S.D.I. * Dias del Periodo * ( Porcentaje de Gastos Medicos / 100 ))]
            '----------------------------------------------------------------------

            mTRAB4 = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + INFONA + VECES - mNSDS) * (mCRPPP / 100)

            '     Riesgo de Trabajo
            '---------------------------------------------------------------------------------------
            ' [Riesgo de Trabajo = ( S.D.I.  * Dias Laborados Totales * Prima de Riesgo )]
            '---------------------------------------------------------------------------------------
            mTRAB5 = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + INFONA + VECES - (mNSDS + mNLAB)) * (mACCPRO / 100)


            'Invalidez y vida 
            '----------------------------------------------------------------------

            If mTRABAJADOR.SueldoIntegrado >= mUMAMES Then
                ' At or above 25 bases, the SDI is replaced by the daily base times the row's ivst
                ' value, and VECES is left out of the day count. For example, a base of 100 and
                ' ivst 25 make a daily base of 2500 regardless of the actual SDI.
                mTRAB6 = mSUMSAR * mTPIVT * (mPERI.Dias + INFONA - (mNSDS + mNLAB)) * (mIVP / 100)
                IVT = mSUMSAR * mTPIVT * (mPERI.Dias + INFONA - (mNSDS + mNLAB)) * (mIVT / 100)
            Else
                ' Below the 25-base threshold, the worker's SDI is the base for both invalidez
                ' rates.
                mTRAB6 = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + INFONA + VECES - (mNSDS + mNLAB)) * (mIVP / 100)
                IVT = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + INFONA + VECES - (mNSDS + mNLAB)) * (mIVT / 100)
            End If


            '-----------------------------------------------------------------------------
            ' Guarderias
            '-----------------------------------------------------------------------------
            mTRAB7 = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + INFONA + VECES - (mNSDS + mNLAB)) * (mGUARD / 100)


            '-----------------------------------------------------------------------------
            If mTRABAJADOR.SueldoIntegrado >= mUMAMES Then
                ' Uses the same threshold as invalidez: a capped base above it and the SDI below
                ' it, with the cvp rate. Only AGUINALDO feeds later lines; the other values set in
                ' either branch are not read again in this method.
                AGUINALDO = mSUMSAR * mTPIVT * (mPERI.Dias + INFONA + VECES - (mNSDS + mNLAB)) * (mCVP / 100)
                mNOMINA = mCONC.Item("DNOM").Total
                mSEPTIMOD = mCONC.Item("SEPD").Total
                mPENDIENTE = mCONC.Item("DPEND").Total
                mPORCAPINF = mAPINF / 100
            Else
                AGUINALDO = mTRABAJADOR.SueldoIntegrado * (mPERI.Dias + INFONA + VECES - (mNSDS + mNLAB)) * (mCVP / 100)
                mSDIG = mTRABAJADOR.SueldoIntegrado
                mNOMINA = mCONC.Item("DNOM").Total
                mSEPTIMOD = mCONC.Item("SEPD").Total
                mPENDIENTE = mCONC.Item("DPEND").Total
                mPORCAPINF = mAPINF / 100
            End If
            ' IVT goes only to PIVOB. The PIMSP sum includes mTRAB6 and AGUINALDO, but not IVT.
            mCONC.Item("PROIV").Total = mTRAB6
            mCONC.Item("PIVOB").Total = IVT
            mCONC.Item("PROCV").Total = AGUINALDO
            mCONC.Item("PIMSP").Total = mTRAB1 + mTRAB2 + mTRAB3 + mTRAB4 + mTRAB5 + mTRAB6 + mTRAB7 + AGUINALDO
        Catch ex As Exception
            ' The exception is shown and swallowed, so the caller gets no signal that PIMSP was
            ' not updated.
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The INFONAVIT provision is 5% of the SDI per counted day. The day count is the period days,
    ''' plus the "S" category day, plus the confianza day, minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '--------------------------------------------------------------------------------------------------
        ' @PINFP = @PINFP + (@SUGIR * 5.00/100)
        ' Se le aplica 5%(Si es Confianza 5%)
        '-------------------------------------------------------------------------------------------------       
        Try
            Dim mTrabajdor As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mNLAB As Integer
            Dim INFONA As Integer
            Dim dblCONFIANZA As Integer

            INFONA = IIf(Mid(mPERI.Categoria, 1, 1) = "S", 1, 0)

            Dim IntMes As Integer = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))
            dblCONFIANZA = 0
            ' One extra day is granted only when all five conditions hold. The period's start
            ' month has 31 days, the category starts with "Q", the period closes the month, the
            ' worker type starts with "C", and confianza pay is enabled. The same test appears in
            ' the aguinaldo, vacation and SAR functions.
            If IntMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin = True And Mid(mTrabajdor.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                dblCONFIANZA = 1
            End If

            mNLAB = mCONC.Item("DAUS").Total

            ' Example: SDI 400, Dias 15, no "S" day, confianza 1 and DAUS 0 give 400 * 16 * 0.05 =
            ' 320.
            mCONC.Item("PINFP").Total = mTrabajdor.SueldoIntegrado * (mPERI.Dias + INFONA + dblCONFIANZA - mNLAB) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the aguinaldo into AGUI and 40% of it into PROCN. Days paid (DNOM + SEPD + DPEND,
    ''' plus the confianza day) are prorated by the annual aguinaldo days for the worker's type and
    ''' seniority.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '---------------------------------------------------------------------------------------
        ' Method     : c_AGUI_PROVISION_AGUINALDO_
        ' Purpose    : Provision Aguinaldo
        ' Date       : 11/08/2013
        '---------------------------------------------------------------------------------------

        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrabajdor As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim INFONA As Integer
            Dim Antig As Integer
            Dim drPeriodo As Integer
            Dim DreTip As DataRow()
            Dim AGUINALDO As Double

            INFONA = IIf(Mid(mPERI.Categoria, 1, 1) = "S", 1, 0)

            drPeriodo = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))

            Dim VECES As Integer
            VECES = 0
            If drPeriodo = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin = True And Mid(mTrabajdor.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                VECES = 1
            End If


            ' Antig is the number of completed years of service plus one. A hire in December
            ' with a period ending the next January gives 0 completed years, so Antig is 1.
            Antig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


            ' The row is matched on worker type and on Antig written as text, so the table must
            ' hold a row for every seniority year that occurs. Without a match, the provision
            ' stays 0.
            DreTip = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")

            If DreTip.Length > 0 Then
                ' The "/" gives a fractional result, not integer division. Example: 15 aguinaldo
                ' days, 15 days paid and a daily wage of 200 give 15/365 * 15 * 200 = 123.29.
                AGUINALDO = (CInt(DreTip(0)("dias_aguinaldo")) / 365) * (mCONC.Item("DNOM").Total + mCONC.Item("SEPD").Total + mCONC.Item("DPEND").Total + VECES) * mTRABAJADOR.SueldoDiario
            End If


            ' PROCN follows AGUI, so with no matching row both are set to 0. Example: AGUI 123.29
            ' gives PROCN 49.32.
            mCONC.Item("AGUI").Total = AGUINALDO
            mCONC.Item("PROCN").Total = AGUINALDO * 0.4
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Accrues vacation pay into PVAC with the same proration as the aguinaldo, using
    ''' dias_vacaciones from the row for this worker type and seniority.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'PVAC = PVAC + (@VPA + @VPE + @VPD)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim PVACA As Double
            Dim INFONA As Integer
            Dim drPeriodo As Integer
            Dim DreTip As DataRow()
            Dim Antig As Integer

            INFONA = IIf(Mid(mPERI.Categoria, 1, 1) = "S", 1, 0)

            drPeriodo = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))

            Dim VECES As Integer
            VECES = 0
            If drPeriodo = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                VECES = 1
            End If

            Antig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            DreTip = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")

            If DreTip.Length > 0 Then
                ' Example: 12 vacation days, 15 days paid and a daily wage of 200 give 12/365 * 15
                ' * 200 = 98.63. With no matching row PVAC is set to 0.
                PVACA = (CInt(DreTip(0)("dias_vacaciones")) / 365) * (mCONC.Item("DNOM").Total + mCONC.Item("SEPD").Total + mCONC.Item("DPEND").Total + VECES) * mTRABAJADOR.SueldoDiario
            End If
            mCONC.Item("PVAC").Total = PVACA

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The SAR provision is 2% of the SDI per counted day. The day count is the period days plus
    ''' the confianza day, minus DAUS.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mNLAB As Integer

            Dim VECES As Integer

            Dim dblSAR As Double
            Dim intMes As Integer


            ' Obtener el total de dias del mes.
            intMes = DateTime.DaysInMonth(Year(mPERI.FechaInicial), Month(mPERI.FechaInicial))

            VECES = 0
            If intMes = 31 And Mid(mPERI.Categoria, 1, 1) = "Q" And mPERI.IsMesFin = True And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                VECES = 1
            End If

            mNLAB = mCONC.Item("DAUS").Total

            ' Unlike the IMSS and INFONAVIT provisions, no extra day is added for "S" categories
            ' here. Example: SDI 500, 15 days, no confianza and DAUS 0 give 500 * 15 * 0.02 = 150.
            dblSAR = (mTRABAJADOR.SueldoIntegrado) * (mPERI.Dias + VECES - mNLAB) * 0.02


            mCONC.Item("SAR").Total = dblSAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium: the vacation proration times porcentaje_prima. No confianza day is added
    ''' to the days paid here.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim drPROP As DataRow()
            Dim INFONA As Integer
            Dim Antig As Integer
            Dim dblVALOR As Double

            INFONA = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Antig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            drPROP = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antig & "'")

            If drPROP.Length > 0 Then
                Dim mNumDias As Integer
                Dim mPorcPrima As Double
                mNumDias = drPROP(0)("dias_vacaciones")
                mPorcPrima = drPROP(0)("porcentaje_prima")

                ' Example: 12 days, 15 days paid, a daily wage of 200 and a 25% premium give
                ' 12/365 * 15 * 200 * 0.25 = 24.66. With no matching row the value stays 0.
                dblVALOR = (mNumDias / 365) * (mCONC.Item("DNOM").Total + mCONC.Item("SEPD").Total + mCONC.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (mPorcPrima / 100)
            End If

            mCONC.Item("PROPV").Total = dblVALOR
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds three totals in one pass over all concepts: the payroll-tax amount (2%SN), its base
    ''' (B2%N) and an IETU base (BIETU), each from a configured list of concept keys.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '---------------------------------------------------------------------------------------
        ' Method     : c_DOS_POR_CIENTO_SN_
        ' Date       : 11/08/2013
        '---------------------------------------------------------------------------------------

        Dim cCONCEPTO As CLS_CONCEPTO
        Dim strCONCEPTO As String

        Try




            ' The three totals are zeroed first because the loop only adds to them. This makes
            ' repeated runs in the same pass give the same result.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each cCONCEPTO In mCONCEPTOS

                ' The key must be a whole entry of Conceptos2pSn (spaces stripped), followed by a
                ' comma, so every key in that list must end with one, the last included.
                strCONCEPTO = cCONCEPTO.Clave.Trim & ","

                ' InStr returns a position, or 0 when the key is absent. With Option Strict Off,
                ' And combines that position with the Boolean tests as numbers, with True as -1.
                ' So any nonzero position with all tests True counts as a match.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & strCONCEPTO) And _
                        cCONCEPTO.TipoConcepto.Trim = "P" And _
                        Not (cCONCEPTO.Total = 0) And _
                        cCONCEPTO.Totaliza) Then
                    ' The parameter is multiplied directly, not divided by 100 as the IMSS rates
                    ' are. Example: a perception of 1000 and a parameter of 0.02 add 20 to 2%SN
                    ' and 1000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += cCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += cCONCEPTO.Total
                End If

                ' Here the key is matched as a whole comma-separated entry, and Totaliza and type
                ' are not checked.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & cCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += cCONCEPTO.Total
                End If

            Next


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sums the perceptions into PERC, the "AJUSTE" perceptions into NOGR and the
    ''' fiscal-pension-flagged perceptions into PSIN. At month end it splits the accumulated PSIN
    ''' into an exempt part capped by PS_Mensual and a taxable part.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------------------------
        ' Method     : c_PERC_PERCEPCIONES_
        ' Date       : 11/08/2013
        '---------------------------------------------------------------------------------------

        Dim cCONCEPTO As CLS_CONCEPTO
        Dim dblACUMULADO As Double

        Try

            ' Only PERC and NOGR are zeroed. PSIN and PSGR are added to, so they build on whatever
            ' value they hold on entry.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0


            For Each cCONCEPTO In mCONCEPTOS

                If cCONCEPTO.TipoConcepto.Trim = "P" And cCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += cCONCEPTO.Total
                End If

                If cCONCEPTO.TipoConcepto.Trim = "P" And cCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += cCONCEPTO.Total
                End If

                If cCONCEPTO.TipoConcepto.Trim = "P" And cCONCEPTO.PS_Fiscal.Trim = "SI" And mTRABAJADOR.Aplica_PsFiscal = "SI" Then
                    mCONCEPTOS.Item("PSIN").Total += cCONCEPTO.Total
                End If

            Next

            ' The monthly amount is the annual AcumuladoMensual plus this period's PSIN. Example:
            ' 800 + 500 = 1300 with PS_Mensual 1000 gives PSEX 1000 and adds 300 to PSGR.
            If mPERIODO.IsMesFin And mTRABAJADOR.Aplica_PsFiscal = "SI" Then
                dblACUMULADO = mANUALES.Item("PSIN").AcumuladoMensual + mCONCEPTOS.Item("PSIN").Total
                mCONCEPTOS.Item("PSIN").Total = dblACUMULADO
                mCONCEPTOS.Item("PSEX").Total = IIf(dblACUMULADO > gPARAMS02.PS_Mensual, gPARAMS02.PS_Mensual, dblACUMULADO)
                mCONCEPTOS.Item("PSGR").Total += dblACUMULADO - mCONCEPTOS.Item("PSEX").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' DEDU is the sum of the deduction-type concepts marked Totaliza. It is reset first, so reruns
    ''' do not double it.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '---------------------------------------------------------------------------------------
        ' Method     : c_DEDU_DEDUCCIONES_
        ' Date       : 11/08/2013
        '---------------------------------------------------------------------------------------

        Dim cCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTOS.Item("DEDU").Total = 0

            For Each cCONCEPTO In mCONCEPTOS

                If cCONCEPTO.TipoConcepto.Trim = "D" And cCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += cCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Nets PERC minus DEDU, records an overdraft in SGIRO when the net is negative, and routes the
    ''' net to the concept for the worker's payment type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '---------------------------------------------------------------------------------------
        ' Method     : c_CHEQ_NOMINA_ELECTRONICA2_
        ' Date       : 11/08/2013
        '---------------------------------------------------------------------------------------

        Try

            Dim mCCONCEP As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCPERIODO As CLS_PERIODO = mPERIODO

            Dim dblTOTAL As Double

            ' Both totals must already be current, so the perception and deduction functions must
            ' run before this one.
            dblTOTAL = mCCONCEP.Item("PERC").Total - mCCONCEP.Item("DEDU").Total


            ' The overdraft step runs only when there are deductions. With DEDU at 0, SGIRO keeps
            ' its prior value. CreaSobreGiro receives the signed net before the sign check.
            If mCCONCEP.Item("DEDU").Total <> 0 Then

                CLS_CONCEPTO.CreaSobreGiro(mCTRABAJADOR.Clave.Trim, mCPERIODO.SecuenciaActual, dblTOTAL, mCPERIODO.Clave.Trim)

                If dblTOTAL < 0 Then
                    Dim dblSOBREGIRO As Double = dblTOTAL * -1
                    ' Example: PERC 1000 and DEDU 1200 give a net of -200 and SGIRO 200.
                    mCCONCEP.Item("SGIRO").Total = dblSOBREGIRO
                Else
                    mCCONCEP.Item("SGIRO").Total = 0
                End If

            End If


            ' A captured SGIRO value (Cap1) replaces the computed one.
            If mCCONCEP.Item("SGIRO").Capturado Then
                mCCONCEP.Item("SGIRO").Total = mCCONCEP.Item("SGIRO").Cap1
            End If

            mCCONCEP.Item("CHEQ").Total = 0
            mCCONCEP.Item("TOTA").Total = 0
            mCCONCEP.Item("TARJ").Total = 0

            ' The match ignores case and surrounding spaces. Any other payment type leaves all
            ' three payment concepts at 0. The net goes in as is, even when negative.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCCONCEP.Item("TARJ").Total = dblTOTAL

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCCONCEP.Item("CHEQ").Total = dblTOTAL

            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCCONCEP.Item("TOTA").Total = dblTOTAL

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
            ' Unlike the other functions, the error is rethrown after the message, so the caller
            ' sees the failure.
            Throw
        End Try

    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '---------------------------------------------------------------------------------------
        ' Method     : c_NO_CALCULADO_INCAPACITADO
        ' Purpose    : PARA LOS INCAPACITADOS NO CALCULA NOMINA TRADUCCION COMPLETA O EXACTA
        '         EN LA EXPRESION ES [NO= ]
        ' Date       : 11/08/2013
        '---------------------------------------------------------------------------------------


        Try

            ' Zeroing all three payment concepts leaves nothing to pay whatever the payment type.
            mCONCEPTOS.Item("CHEQ").Total = 0
            mCONCEPTOS.Item("TOTA").Total = 0
            mCONCEPTOS.Item("TARJ").Total = 0


        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Adds the taxable part (Total minus Exento) of one concept to PGR1, PGR2 or PGR3, chosen by
    ''' its Reglamento code. Other codes add nothing. Example: Total 1000 and Exento 300 add 700.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case (mCONCEPTO.Reglamento)
                Case 80 ' PGR1
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 ' PGR2
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 ' PGR3
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

#End Region

End Class
