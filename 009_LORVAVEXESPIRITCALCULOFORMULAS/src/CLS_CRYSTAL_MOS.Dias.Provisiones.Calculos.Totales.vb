' Computes one worker's day counts and employer provisions for a payroll period, writing each
' result into the Total of a named concept in the shared concept collection. The methods feed each
' other through that collection: day-count methods fill DVIG, DAUS, DINCAP, DPE and DDESC, and the
' provision methods then read DAUS, DINCAP, DNOM, DPEND and DVIG, so the day counts must run
' first. Rates and limits come from the global gPARAMS02 parameters and the MOD_TABLAS lookup
' tables. Each method catches its own exception, shows it in a message box and returns, so a
' failure leaves that concept's Total at whatever it held before the failing step.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Data

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets DVIG to a captured value if there is one, else to worked days minus days already
    ''' counted elsewhere. It needs DVAC, DIASC, DPXP and the five absence concepts to hold their
    ''' Totals before it runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim mDiasAcumulado As Double = 0
        Dim mDiasAusentismo As Double = 0

        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            ' A captured DVIG wins outright: Cap1 is copied as it is, with no clamp to zero.
            If CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DVIG").Cap1
            Else
                ' Example: DiasTrabajados 15, DVAC 3, DIASC 0, DPXP 0 gives DVIG 15 - 3 = 12.
                mDiasAcumulado = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total + CONCEPTOS.Item("DPXP").Total

                mDiasAusentismo = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados - mDiasAcumulado
                ' With PagoVigencia "NO" on a period whose category starts with Q, absences above
                ' the worked days restore DVIG to the full worked days. Example: 15 worked and 16
                ' absent gives 15, whatever was subtracted just before.
                If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(PERIODO.Categoria, 1, 1) = "Q" And mDiasAusentismo > TRABAJADOR.DiasTrabajados) Then
                    CONCEPTOS.Item("DVIG").Total = TRABAJADOR.DiasTrabajados
                End If
                ' Keeps DVIG from going negative, e.g. 15 worked minus 17 accumulated gives -2,
                ' stored as 0.
                If CONCEPTOS.Item("DVIG").Total < 0 Then CONCEPTOS.Item("DVIG").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the seventh-day share from DNOM and DVIG, and also rewrites DAUS, so any provision
    ''' that reads DAUS afterwards sees the value set here.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Dim mMonto
        Try

            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                mMonto = CONCEPTOS.Item("DNOM").Total / 6
            Else
                mMonto = CONCEPTOS.Item("DVIG").Total / 6
            End If

            ' Cap1 always takes a sixth of DNOM and Total a sixth of DVIG, whatever PagoVigencia
            ' says. Example: DVIG 12 gives SEPD Total 2.
            CONCEPTOS.Item("SEPD").Cap1 = CONCEPTOS.Item("DNOM").Total / 6
            CONCEPTOS.Item("SEPD").Total = CONCEPTOS.Item("DVIG").Total / 6

            ' Seven-day periods get no seventh-day amount, so both parts are zeroed.
            If PERIODO.Dias = 7 Then
                CONCEPTOS.Item("SEPD").Cap1 = 0
                CONCEPTOS.Item("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS becomes the sum of eight absence and incapacity
            ' concepts; any other setting forces DAUS to a flat 7, replacing what
            ' c_DAUS_DiasAusentismos stored.
            If gPARAMS02.PagoVigencia = "NO" Then
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
            Else
                CONCEPTOS.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DAUS from the captured value or, failing that, from the worker's own absence count.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mTRABAJADOR_c As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            ' A nonzero Cap1 counts as captured even when the Capturado flag is off; with
            ' Capturado on, a Cap1 of 0 yields 0 instead of the worker's count.
            If (CONCEPTOS.Item("DAUS").Cap1 <> 0) Or (CONCEPTOS.Item("DAUS").Capturado) Then
                CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DAUS").Cap1
            Else
                CONCEPTOS.Item("DAUS").Total = mTRABAJADOR_c.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts special-permission absences (type PE) dated inside the period and stores the count in
    ''' DPE.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Metodo : c_DPE_DiasPermisoEspecial
        Try
            Dim mTRABAJADOR_c As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODO_c As CLS_PERIODO = mPERIODO
            Dim mDiasPermiso As Integer

            Dim conAusentismos As DataTable
            Dim selAusentismos As String
            Dim ausentismos() As DataRow


            ' If the worker has no absence table, the count stays at its default 0 and DPE is
            ' still written as 0.
            conAusentismos = mTRABAJADOR_c.GetAusentismos()
            If Not conAusentismos Is Nothing Then
                ' Both period ends are inclusive, and the dates go into the filter as #MM/dd/yyyy#
                ' literals, the form the DataTable filter syntax reads as dates.
                selAusentismos = "(fecha_ausentismo>=#" & Format(mPERIODO_c.FechaInicial, "MM/dd/yyyy") & _
                                 "#) AND (fecha_ausentismo<=#" & Format(mPERIODO_c.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"

                ' Each matching row counts as one day, so two PE rows on the same date count as
                ' two.
                ausentismos = conAusentismos.Select(selAusentismos)
                mDiasPermiso = ausentismos.Length
            End If

            ' DPE is overwritten on every call, never added to.
            CONCEPTOS.Item("DPE").Total = mDiasPermiso
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's rest days straight into DDESC with no captured override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DINCAP from the captured value or from the worker's incapacity days, with the same
    ''' capture rule as DAUS.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            ' As with DAUS, a nonzero Cap1 alone is enough to use the captured value.
            If (CONCEPTOS.Item("DINCAP").Cap1 <> 0) Or (CONCEPTOS.Item("DINCAP").Capturado) Then
                CONCEPTOS.Item("DINCAP").Total = CONCEPTOS.Item("DINCAP").Cap1
            Else
                CONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds the employer social-security provision PIMSP from eight parts, and stores the
    ''' invalidity part in PROIV and the retirement-age part in PROCV. It reads DAUS and DINCAP, so
    ''' both must be final before it runs.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mSalarioBaseCalculo As Double
        Dim mSal1 As Double
        Dim mSal2 As Double

        Dim rsPORC_IMSS_IVP As DataRow
        Dim selPORC_IMSS_IVP() As DataRow

        Dim mPorcImssCf As Double
        Dim mPorcImssCpp As Double
        Dim mPorcImssPdp As Double
        Dim mPorcImssCrpp As Double
        Dim mPorcImssIvp As Double
        Dim mPorcImssGuard As Double
        Dim mValorIvst As Double

        Dim retiroImss As Double
        Dim cvImss As Double
        Dim mPorcImssApinf As Double

        PERIODO = mPERIODO
        CONCEPTOS = mCONCEPTOS

        Dim mSueldoIntegrado As Double
        Dim mSueldoIntegrado2 As Double
        Dim mSueldoIntegrado3 As Double
        Dim mSueldoIntegrado4 As Double
        Dim mSueldoIntegrado5 As Double
        Dim mSueldoIntegrado6 As Double
        Dim mSueldoIntegrado7 As Double
        Dim mSueldoIntegrado8 As Double
        Try

            ' The concept's AplicaUma flag picks the base: the daily UMA when "SI", otherwise the
            ' minimum wage.
            mSalarioBaseCalculo = IIf(CONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' mSal1 is the 25-times cap and mSal2 the 3-times threshold. Example: a base of 100
            ' gives 2500 and 300.
            mSal1 = mSalarioBaseCalculo * 25

            mSal2 = mSalarioBaseCalculo * 3

            'Obtener Dias X Mes  Semana Corrida   
            Dim mDiasXMes = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            Dim mDiasXMottCorr As Integer

            ' ********************************************************************************** 
            ' TABLA DE PORCENATJES IMSS y IVP
            ' ********************************************************************************** 
            mDiasXMottCorr = 0

            ' Takes the newest rate row dated on or before the period's final date. If no row
            ' matches, every percentage stays 0 and the provision
            ' comes out 0.
            selPORC_IMSS_IVP = MOD_TABLAS.dbPORCIMSS.Select("FECHA<=#" & PERIODO.FechaFinal.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

            If selPORC_IMSS_IVP.Length > 0 Then
                rsPORC_IMSS_IVP = selPORC_IMSS_IVP(0)
                mPorcImssCf = rsPORC_IMSS_IVP("cfp")         ' Porcentaje Cuota Fija 
                mPorcImssCpp = rsPORC_IMSS_IVP("cpp")        ' Porcentaje Cuota Patronal 
                mPorcImssPdp = rsPORC_IMSS_IVP("pdp")        ' Porcentaje Prestaciones en Dinero 
                mPorcImssCrpp = rsPORC_IMSS_IVP("crpp")      ' Porcentaje Cuota de Riesgo de Trabajo 
                mPorcImssIvp = rsPORC_IMSS_IVP("ivp")        ' Porcentaje Invalidez y Vida 
                mPorcImssGuard = rsPORC_IMSS_IVP("guard")    ' Porcentaje Guarderias 
                mValorIvst = rsPORC_IMSS_IVP("ivst")         ' Valor Izq. Base Variable IMSS 

                ' These three columns may be null in the rate table and then count as 0.
                retiroImss = IIf(Not IsDBNull(rsPORC_IMSS_IVP("retiro")), rsPORC_IMSS_IVP("retiro"), 0)             ' Porcentaje Retiro 
                cvImss = IIf(Not IsDBNull(rsPORC_IMSS_IVP("cvp")), rsPORC_IMSS_IVP("cvp"), 0)                       ' Porcentaje cesantia y vejez patronal 
                mPorcImssApinf = IIf(Not IsDBNull(rsPORC_IMSS_IVP("APINF")), rsPORC_IMSS_IVP("APINF"), 0)           ' Porcentaje Apinfonavit 
            End If

            Dim mDiasXMottCorrAusen As Integer
            Dim mDiasXMottCorrIncapa As Integer

            ' DAUS includes incapacity days, so subtracting DINCAP leaves plain absences. Example:
            ' DAUS 3, DINCAP 1 gives 2 absences and 1 incapacity day.
            mDiasXMottCorrAusen = CONCEPTOS.Item("DAUS").Total - CONCEPTOS.Item("DINCAP").Total
            mDiasXMottCorrIncapa = CONCEPTOS.Item("DINCAP").Total

            ' ********************************************************************************** 
            ' TABLA DE REGISTROS PATRONALES "CLAVE_TRABAJADOR"
            ' ********************************************************************************** 
            Dim rsREGISTROS_PATRONALE_CVE_TRA As DataRow
            Dim selREGISTROS_PATRONALE_CVE_TRA() As DataRow
            Dim mPorcImssRTD As Double

            ' Only the first registry row for the worker's key is used; with no row the work-risk
            ' rate is 0 and that part adds nothing.
            selREGISTROS_PATRONALE_CVE_TRA = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

            If selREGISTROS_PATRONALE_CVE_TRA.Length > 0 Then
                rsREGISTROS_PATRONALE_CVE_TRA = selREGISTROS_PATRONALE_CVE_TRA(0)
                mPorcImssRTD = rsREGISTROS_PATRONALE_CVE_TRA("RIESGO_TRABAJO")        ' Porcentaje Riesgo de Trabajo 
            Else
                mPorcImssRTD = 0
            End If

            Dim mSueldoIntegrado9 As Double

            ' The fixed fee uses the base salary, not the worker's, and drops only incapacity
            ' days. Example: Dias 15, DINCAP 1, base 100, cfp 20 gives 100 × 14 × 0.20 = 280.
            mSueldoIntegrado = mSalarioBaseCalculo * (PERIODO.Dias + mDiasXMottCorr - mDiasXMottCorrIncapa) * (mPorcImssCf / 100)

            ' Only the part of the integrated salary above three bases is charged. Example: 400
            ' against a 300 threshold charges 100 per day.
            If mTRABAJADOR.SueldoIntegrado > mSal2 Then
                mSueldoIntegrado2 = (mTRABAJADOR.SueldoIntegrado - mSal2) * (PERIODO.Dias + mDiasXMottCorr - mDiasXMottCorrIncapa) * (mPorcImssCpp / 100)
            Else
                mSueldoIntegrado2 = 0
            End If

            mSueldoIntegrado3 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mDiasXMottCorr - mDiasXMottCorrIncapa) * (mPorcImssPdp / 100)
            mSueldoIntegrado4 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mDiasXMottCorr - mDiasXMottCorrIncapa) * (mPorcImssCrpp / 100)
            ' Work risk, invalidity, daycare and retirement-age parts drop both incapacity and
            ' absence days. Example: Dias 15, 1 incapacity and 2 absences leaves 12 days.
            mSueldoIntegrado8 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mDiasXMottCorr - (mDiasXMottCorrIncapa + mDiasXMottCorrAusen)) * (mPorcImssRTD / 100)


            ' At or above 25 bases, invalidity and retirement-age parts use base × ivst instead of
            ' the worker's salary, which caps them.
            If mTRABAJADOR.SueldoIntegrado >= mSal1 Then
                mSueldoIntegrado5 = mSalarioBaseCalculo * mValorIvst * (PERIODO.Dias - (mDiasXMottCorrIncapa + mDiasXMottCorrAusen)) * (mPorcImssIvp / 100)
            Else
                mSueldoIntegrado5 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mDiasXMottCorr - (mDiasXMottCorrIncapa + mDiasXMottCorrAusen)) * (mPorcImssIvp / 100)
            End If

            mSueldoIntegrado7 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mDiasXMottCorr - (mDiasXMottCorrIncapa + mDiasXMottCorrAusen)) * (mPorcImssGuard / 100)

            If mTRABAJADOR.SueldoIntegrado >= mSal1 Then
                mSueldoIntegrado6 = mSalarioBaseCalculo * mValorIvst * (PERIODO.Dias + mDiasXMottCorr - (mDiasXMottCorrIncapa + mDiasXMottCorrAusen)) * (cvImss / 100)
                mSueldoIntegrado9 = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total * (mPorcImssApinf / 100)
            Else
                mSueldoIntegrado6 = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + mDiasXMottCorr - (mDiasXMottCorrIncapa + mDiasXMottCorrAusen)) * (cvImss / 100)
                mSueldoIntegrado9 = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * (mPorcImssApinf / 100)
            End If

            ' PROIV and PROCV receive the same amounts that are also summed into PIMSP.
            CONCEPTOS.Item("PROIV").Total = mSueldoIntegrado5
            CONCEPTOS.Item("PROCV").Total = mSueldoIntegrado6

            ' PIMSP is the sum of parts 1 to 8; the retiro rate read above takes no part in it.
            CONCEPTOS.Item("PIMSP").Total = mSueldoIntegrado + mSueldoIntegrado2 + mSueldoIntegrado3 + mSueldoIntegrado4 + mSueldoIntegrado5 + mSueldoIntegrado6 + mSueldoIntegrado7 + mSueldoIntegrado8

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Employer housing-fund provision: 5% of the integrated salary over the period days, plus one
    ''' day in some long months, minus DAUS.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Metodo : c_PINFP_PROVISION_INFONAVIT_ 
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim PERIODO As CLS_PERIODO
            Dim DiasMesComercial As Integer
            Dim mDiasFaltasIncapacidad As Integer
            Dim AdicionaDiaMC As Integer
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            DiasMesComercial = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))


            AdicionaDiaMC = 0
            ' The extra day applies only when the period starts in a 31-day month, its category
            ' starts with Q, it closes the month, the worker type starts with C and PagoConfianza
            ' is set; the same test appears in AGUI, PVAC and SAR.
            If DiasMesComercial = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AdicionaDiaMC = 1
            End If

            ' Reads DAUS as it stands at call time, which c_SEPD_SeptimoDia may have set to 7.
            mDiasFaltasIncapacidad = CONCEPTOS.Item("DAUS").Total

            ' Example: integrated salary 500, Dias 15, extra day 1, DAUS 2 gives 500 × 14 × 0.05 =
            ' 350.
            CONCEPTOS.Item("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AdicionaDiaMC - mDiasFaltasIncapacidad) * 0.05

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the year-end bonus for the paid days, using the bonus days the integration table
    ''' gives for the worker's type and seniority.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mDiasAguinaldo As Double
        Dim _Antiguedad As Integer
        Try
            CONCEPTOS = mCONCEPTOS
            ' Completed years count by anniversary, so a December hire still gets 0 in the
            ' January after, and 1 after the +1. A first-year worker looks
            ' up antiguedad 1.
            _Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim selConAguinaldo() As DataRow
            ' Worker type and seniority must both match a row; seniority is compared as quoted
            ' text.
            selConAguinaldo = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _Antiguedad & "'")
            If selConAguinaldo.Length > 0 Then
                ' Example: 15 bonus days, DNOM 15, DPEND 0, daily salary 200 gives 15 / 365 × 15 ×
                ' 200 ≈ 123.29. With no matching row the provision is 0.
                mDiasAguinaldo = CInt(selConAguinaldo(0).Item("dias_aguinaldo")) / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("PROAG").Total = mDiasAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same bonus accrual as c_PROAG_PROVISION_AGUINALDO_, written to AGUI, but the paid days also
    ''' include the extra day of a qualifying 31-day month.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim mDiasAguinaldo As Double

        Dim DiasMesComercial As Integer
        Dim AdicionaDiaMC As Integer
        Dim _Antiguedad As Integer

        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            DiasMesComercial = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            AdicionaDiaMC = 0
            If DiasMesComercial = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AdicionaDiaMC = 1
            End If

            _Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim selConAguinaldo() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _Antiguedad & "'")

            If selConAguinaldo.Length > 0 Then
                ' Example: 15 bonus days, DNOM 15, DPEND 0, extra day 1, daily salary 200 gives 15
                ' / 365 × 16 × 200 ≈ 131.51.
                mDiasAguinaldo = CInt(selConAguinaldo(0).Item("dias_aguinaldo")) / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + AdicionaDiaMC) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("AGUI").Total = mDiasAguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues vacation pay into PVAC from the table's vacation days for the worker's type and
    ''' seniority, with the same extra-day rule as AGUI.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO

        Dim mDiasVaca As Double

        Dim DiasMesComercial As Integer ' depende mes de 28-30-31 dias
        Dim AdicionaDiaMC As Integer ' depende mes de 28-30-31 dias
        Dim _Antiguedad As Integer

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            DiasMesComercial = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))

            AdicionaDiaMC = 0
            If DiasMesComercial = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AdicionaDiaMC = 1
            End If

            _Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim selConVacaciones() As DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _Antiguedad & "'")
            If selConVacaciones.Length > 0 Then
                ' Example: 12 vacation days, DNOM 15, DPEND 0, no extra day, salary 200 gives 12 /
                ' 365 × 15 × 200 ≈ 98.63; with no row it stays 0.
                mDiasVaca = CInt(selConVacaciones(0).Item("dias_vacaciones")) / 365 * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total + AdicionaDiaMC) * mTRABAJADOR.SueldoDiario
            End If

            CONCEPTOS.Item("PVAC").Total = mDiasVaca

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Accrues the vacation premium into PROPV as a percentage of the vacation-pay accrual, without
    ''' the extra day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mPrimaVacaciones As Double
        Try
            CONCEPTOS = mCONCEPTOS

            Dim _Antiguedad As Integer
            Dim selConPrimaVac() As DataRow

            _Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            selConPrimaVac = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & _Antiguedad & "'")

            If selConPrimaVac.Length > 0 Then
                Dim vDiasVac As Integer = selConPrimaVac(0).Item("dias_vacaciones")
                Dim vPorcentajePrima As Double = selConPrimaVac(0).Item("porcentaje_prima")
                ' Example: 12 vacation days, DNOM 15, salary 200, premium 25 gives 98.63 × 0.25 ≈
                ' 24.66.
                mPrimaVacaciones = (((vDiasVac / 365) * (CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario) * (vPorcentajePrima / 100))
            End If

            CONCEPTOS.Item("PROPV").Total = mPrimaVacaciones

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement-savings provision: 2% of the integrated salary over the period days plus the
    ''' extra day, minus DAUS, the same day count as PINFP.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim mSar As Double
        Dim DiasMesComercial As Integer
        Dim mDiasFaltasIncapacidad As Integer
        Dim AdicionaDiaMC As Integer

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            DiasMesComercial = Date.DaysInMonth(DateAndTime.Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            AdicionaDiaMC = 0
            If DiasMesComercial = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AdicionaDiaMC = 1
            End If

            mDiasFaltasIncapacidad = CONCEPTOS.Item("DAUS").Total

            ' Example: integrated salary 500, Dias 15, extra day 0, DAUS 3 gives 500 × 12 × 0.02 =
            ' 120.
            mSar = mTRABAJADOR.SueldoIntegrado * (PERIODO.Dias + AdicionaDiaMC - mDiasFaltasIncapacidad) * 0.02
            CONCEPTOS.Item("SAR").Total = mSar

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets a fixed sports allowance of 210 in AYDE for active workers of one type, company and
    ''' branch.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            If TRABAJADOR.Activo Then
                ' When the worker does not qualify, AYDE is left untouched rather than reset to 0.
                If TRABAJADOR.TipoTrabajador.Trim = "SAB" AndAlso (TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.ClaveSucursal.Trim = "043") Then
                    CONCEPTOS.Item("AYDE").Total = 210
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Totals the perceptions into PERC and the adjustment perceptions into NOGR by walking the
    ''' whole collection, so it must run after every perception concept has its final Total.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Con As CLS_CONCEPTO
        Try
            ' Both totals are cleared first so repeated calls do not add on top of a previous
            ' result.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each Con In mCONCEPTOS
                ' si es percepcion 
                If Con.TipoConcepto.Trim = "P" And Con.Totaliza Then mCONCEPTOS.Item("PERC").Total += Con.Total
                ' The two tests are independent, so an adjustment perception marked Totaliza is
                ' added to both PERC and NOGR.
                If Con.TipoConcepto.Trim = "P" And Con.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS.Item("NOGR").Total += Con.Total
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
