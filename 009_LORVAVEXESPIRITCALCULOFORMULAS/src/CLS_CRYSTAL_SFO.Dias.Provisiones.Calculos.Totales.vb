' Computes a worker's payroll day counts and employer provisions, writing each result into the
' Total (and sometimes Cap1) of a named concept in the concept collection passed in; no function
' assigns a return value. The methods read each other's outputs through that collection, so call
' order matters: DAUS, DINCAP, DVIG, DNOM and DPEND must hold their values before the provisions
' that multiply by them run, and PERC sums whatever Totals exist when it is called. Rates and
' limits come from the shared tables in MOD_TABLAS and from the global gPARAMS02. Each method
' catches its own exception and shows it in a message box without rethrowing, so concepts written
' before the failure keep their new values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_CRYSTAL_SFO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills DVIG from worked days minus the three day concepts grouped in DVAC. For example, 15
    ''' worked days with DVAC 2, DIASC 0 and DPXP 1 gives 12. A special case may then reset it to
    ''' the full worked days, and the result is floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DVAC As Double = 0
        Dim DSC As Double = 0

        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS


            ' A captured DVIG takes Cap1 as entered, and Exit Function skips the override and the
            ' zero floor below, so a captured value is never adjusted.
            If lCONCEPTOS.Item("DVIG").Capturado Then
                lCONCEPTOS.Item("DVIG").Total = lCONCEPTOS.Item("DVIG").Cap1
                Exit Function
            End If


            ' DVAC is subtracted from worked days. DSC is used only in the override test and never
            ' enters the subtraction.
            DVAC = lCONCEPTOS.Item("DVAC").Total + lCONCEPTOS.Item("DIASC").Total + lCONCEPTOS.Item("DPXP").Total
            DSC = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total

            lCONCEPTOS.Item("DVIG").Total = lTRABAJADOR.DiasTrabajados - DVAC

            ' With PagoVigencia "NO", a category starting with "Q" and DSC greater than worked
            ' days, DVIG becomes the full worked days whatever DVAC was. For example, 15 worked
            ' days and DSC 16 give 15. A blank category makes Mid return an empty string, so the
            ' override never applies.
            If gPARAMS02.PagoVigencia = "NO" AndAlso (Mid(lPERIODO.Categoria, 1, 1) = "Q" And DSC > lTRABAJADOR.DiasTrabajados) Then
                lCONCEPTOS.Item("DVIG").Total = lTRABAJADOR.DiasTrabajados
            End If

            ' Keeps DVIG non-negative when DVAC exceeds worked days. For example, 3 worked days
            ' minus 5 gives -2, which is stored as 0.
            If lCONCEPTOS.Item("DVIG").Total < 0 Then
                lCONCEPTOS.Item("DVIG").Total = 0
            End If

        Catch ex As Exception
            ' The worker's Clave is added to the message so the failing worker can be identified.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Stores one sixth of DNOM in SEPD.Cap1 and one sixth of DVIG in SEPD.Total. For example, DNOM
    ''' 12 and DVIG 9 give 2 and 1.5. It also overwrites DAUS, so any DAUS value set earlier by
    ''' c_DAUS_DiasAusentismos is replaced if this method runs after it.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lPERIODO As CLS_PERIODO
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lCredito As Double
        Dim lSEPD As Double
        Try
            lTRABAJADOR = mTRABAJADOR
            lPERIODO = mPERIODO
            lCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                lCredito = lCONCEPTOS.Item("DNOM").Total / 6
            Else
                lCredito = lCONCEPTOS.Item("DVIG").Total / 6
            End If

            lCONCEPTOS.Item("SEPD").Cap1 = lCONCEPTOS.Item("DNOM").Total / 6
            lCONCEPTOS.Item("SEPD").Total = lCONCEPTOS.Item("DVIG").Total / 6

            ' A seven-day period clears both SEPD values, whatever DNOM and DVIG hold.
            If lPERIODO.Dias = 7 Then
                lCONCEPTOS.Item("SEPD").Cap1 = 0
                lCONCEPTOS.Item("SEPD").Total = 0
            End If

            ' With PagoVigencia "NO", DAUS becomes the sum of eight absence and incapacity
            ' concepts, which must already be filled. Any other setting forces DAUS to 7.
            If gPARAMS02.PagoVigencia = "NO" Then

                lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DIASF").Total + lCONCEPTOS.Item("DINCAP").Total + lCONCEPTOS.Item("DIASM").Total + lCONCEPTOS.Item("DIAST").Total + lCONCEPTOS.Item("DIASO").Total + lCONCEPTOS.Item("DIASP").Total + lCONCEPTOS.Item("DIASR").Total + lCONCEPTOS.Item("DIASS").Total
            Else
                lCONCEPTOS.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap1 or the Capturado flag makes Cap1 the DAUS Total. Otherwise the worker's
    ''' DiasAusentismo is used, so a zero Cap1 overrides the worker value only when Capturado is
    ''' set. Only the worker and concept arguments are read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If lCONCEPTOS.Item("DAUS").Cap1 <> 0 Or lCONCEPTOS.Item("DAUS").Capturado Then
                lCONCEPTOS.Item("DAUS").Total = lCONCEPTOS.Item("DAUS").Cap1
            Else
                lCONCEPTOS.Item("DAUS").Total = lTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period, bounds included, and
    ''' stores that count in DPE. Each matching row counts as one, so two rows on the same date
    ''' count twice.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lPERIODO As CLS_PERIODO
        Dim dt As System.Data.DataTable
        Dim i As Integer
        Dim lfiltro As String
        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            lPERIODO = mPERIODO
            dt = lTRABAJADOR.GetAusentismos
            ' When GetAusentismos returns Nothing, i keeps its default of 0, so DPE is written as
            ' 0.
            If Not dt Is Nothing Then
                ' Dates are written between # marks in month/day/year order, the literal form the
                ' DataTable filter syntax reads. Both the first and last day of the period are
                ' included.
                lfiltro = "(fecha_ausentismo>=#" & Format(lPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(lPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                i = dt.Select(lfiltro).Length
            End If

            lCONCEPTOS.Item("DPE").Total = i
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DDESC copies the worker's DiasDescanso directly, with no captured override.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso


        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as DAUS: a nonzero Cap1 or the Capturado flag keeps Cap1. Otherwise the worker's
    ''' DiasIncapacidad is used. DINCAP must be set before the IMSS provision reads it.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                             , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                             , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.Item("DINCAP").Cap1 <> 0 Or lCONCEPTOS.Item("DINCAP").Capturado Then
                lCONCEPTOS.Item("DINCAP").Total = lCONCEPTOS.Item("DINCAP").Cap1
            Else
                lCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Builds the IMSS provision from eight parts, each a daily base times a day count times a
    ''' percentage rate. Base through Base3 deduct only incapacity days, while Base4 through Base7
    ''' also deduct absence days. Base5 and Base7 are also stored on their own in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' AplicaUma "SI" selects the daily UMA as the reference amount, and any other value
            ' selects the daily minimum wage. The 3x and 25x multiples are the thresholds tested
            ' below.
            Dim SueldoMaximoIMSS As Double = IIf(lCONCEPTOS.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SueldoMaximoIMSS25 As Double = SueldoMaximoIMSS * 25
            Dim SueldoMaximoIMSS3 As Double = SueldoMaximoIMSS * 3
            Dim ldr() As System.Data.DataRow

            Dim dr As System.Data.DataRow
            Dim dt As System.Data.DataTable

            Dim DiasMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(lPERIODO.FechaInicial), DateAndTime.Month(lPERIODO.FechaInicial))

            Dim pcfp As Double, pcpp As Double, ppdp As Double, pcrpp As Double
            Dim ivp As Double
            Dim guard As Double
            Dim ivstP As Double
            Dim retiro As Double
            Dim cvp As Double

            Dim APINF As Double


            ' Only the newest rate row dated up to the period's start is used. With no row,
            ' every rate stays 0 and the whole provision is 0.
            ldr = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & lPERIODO.FechaInicial & "'", "FECHA DESC")

            Dim meh As Double
            Dim meh2 As Double
            Dim FInicial As Date

            Dim AjusteFiniquito As Integer = 0

            ' The rates are read only when a row was found. retiro, cvp and APINF fall back to 0
            ' when null.
            If ldr.Length > 0 Then
                dr = ldr(0)
                pcfp = dr("cfp")
                pcpp = dr("cpp")
                ppdp = dr("pdp")
                pcrpp = dr("crpp")
                ivp = dr("ivp")
                guard = dr("guard")
                ivstP = dr("ivst")
                retiro = IIf(Not IsDBNull(dr("retiro")), dr("retiro"), 0)
                cvp = IIf(Not IsDBNull(dr("cvp")), dr("cvp"), 0)
                APINF = IIf(Not IsDBNull(dr("APINF")), dr("APINF"), 0)
            End If


            ' DAUS is treated here as including incapacity, so absences are DAUS minus DINCAP. For
            ' example, DAUS 4 and DINCAP 1 give 3 absence days and 1 incapacity day. Assigning a
            ' Double to an Integer rounds the value.
            Dim DiasAUsentismos As Integer = lCONCEPTOS.Item("DAUS").Total - lCONCEPTOS.Item("DINCAP").Total
            Dim DiasIncapacidad As Integer = lCONCEPTOS.Item("DINCAP").Total

            ' The first employer-registry row for the worker supplies RIESGO_TRABAJO. With no row,
            ' meh is 0 and Base4 is 0.
            ldr = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If ldr.Length > 0 Then
                dr = ldr(0)
                meh = dr("RIESGO_TRABAJO")
            Else
                meh = 0
            End If

            ' Base uses the reference amount, not the salary. For example, a reference of 100, a
            ' 15-day period, 1 incapacity day and pcfp 20 give 100 × 14 × 0.20 = 280.
            Dim Base As Double = SueldoMaximoIMSS * (mPERIODO.Dias + AjusteFiniquito - DiasIncapacidad) * (pcfp / 100)

            Dim Base1 As Double
            ' Base1 applies only to salary above three times the reference. For example, a salary
            ' of 450 against a reference of 100 uses the excess, 150, for each counted day.
            If mTRABAJADOR.SueldoIntegrado > SueldoMaximoIMSS3 Then
                Base1 = (mTRABAJADOR.SueldoIntegrado - SueldoMaximoIMSS3) * (mPERIODO.Dias + AjusteFiniquito - DiasIncapacidad) * (pcpp / 100)
            Else
                Base1 = 0
            End If
            Dim Base2 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + AjusteFiniquito - DiasIncapacidad) * (ppdp / 100)
            Dim Base3 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + AjusteFiniquito - DiasIncapacidad) * (pcrpp / 100)
            ' The rate from the employer registry applies to days net of both incapacity and
            ' absences.
            Dim Base4 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + AjusteFiniquito - (DiasIncapacidad + DiasAUsentismos)) * (meh / 100)
            Dim Base5 As Double
            ' At or above 25 times the reference, Base5 uses the reference times ivstP instead of
            ' the integrated salary. Below that, the salary is used.
            If mTRABAJADOR.SueldoIntegrado >= SueldoMaximoIMSS25 Then
                Base5 = SueldoMaximoIMSS * ivstP * (mPERIODO.Dias - (DiasIncapacidad + DiasAUsentismos)) * (ivp / 100)
            Else
                Base5 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + AjusteFiniquito - (DiasIncapacidad + DiasAUsentismos)) * (ivp / 100)
            End If
            Dim Base6 As Double = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + AjusteFiniquito - (DiasIncapacidad + DiasAUsentismos)) * (guard / 100)
            Dim Base7 As Double
            If mTRABAJADOR.SueldoIntegrado >= SueldoMaximoIMSS25 Then
                Base7 = SueldoMaximoIMSS * ivstP * (mPERIODO.Dias + AjusteFiniquito - (DiasIncapacidad + DiasAUsentismos)) * (cvp / 100)
                Dim DiasNomina As Double = lCONCEPTOS.Item("DNOM").Total
                Dim Base8 = lCONCEPTOS.Item("DPEND").Total * (APINF / 100)
            Else
                Base7 = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias + AjusteFiniquito - (DiasIncapacidad + DiasAUsentismos)) * (cvp / 100)
                Dim SueldoIntegrado = mTRABAJADOR.SueldoIntegrado
                Dim Dnom = lCONCEPTOS.Item("DNOM").Total
                Dim pend = lCONCEPTOS.Item("DPEND").Total
                Dim Base8 = SueldoIntegrado * (Dnom + pend) * (APINF / 100)

            End If

            ' PROIV and PROCV receive the same values that are also summed into PIMSP below.
            lCONCEPTOS.Item("PROIV").Total = Base5
            lCONCEPTOS.Item("PROCV").Total = Base7

            lCONCEPTOS.Item("PIMSP").Total = Base + Base1 + Base2 + Base3 + Base4 + Base5 + Base6 + Base7

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Provision at 5% of integrated salary over period days plus the adjustment minus DAUS. For
    ''' example, salary 300, 15 days, adjustment 1 and DAUS 2 give 300 × 14 × 0.05 = 210.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(lPERIODO.FechaInicial), DateAndTime.Month(lPERIODO.FechaInicial))
            Dim AjusteFiniquito As Integer = 0

            ' The one-day adjustment applies only when all five conditions hold: a 31-day starting
            ' month, a category beginning with "Q", IsMesFin, a worker type beginning with "C" and
            ' PagoConfianza. Because And does not short-circuit, all five are evaluated every
            ' time.
            If DiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AjusteFiniquito = 1
            End If

            Dim DiasAUsentismos As Integer = lCONCEPTOS.Item("DAUS").Total
            lCONCEPTOS.Item("PINFP").Total = lTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + AjusteFiniquito - DiasAUsentismos) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seniority here comes from DateDiff by year, which counts calendar-year boundaries crossed,
    ''' not full anniversaries; the other provisions call AniosCumplidos instead. For example, a
    ''' worker hired in December with a period ending the next January gets 1 + 1 = 2.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Anio As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr() As System.Data.DataRow

            Dim Aguinaldo As Double
            ' The lookup matches worker type and seniority exactly. With no matching row the
            ' amount stays 0. For example, 15 bonus days, DNOM plus DPEND of 15 and a daily salary
            ' of 200 give 15/365 × 15 × 200 ≈ 123.29.
            dr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Anio & "'")
            If dr.Length > 0 Then
                Aguinaldo = (CInt(dr(0)("dias_aguinaldo")) / 365) * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS.Item("PROAG").Total = Aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same formula as PROAG, but the seniority comes from AniosCumplidos and the one-day
    ''' adjustment is added to the paid days. The result is stored in AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(lPERIODO.FechaInicial), DateAndTime.Month(lPERIODO.FechaInicial))

            Dim AjusteFiniquito As Integer = 0
            Dim Anio As Integer

            If DiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AjusteFiniquito = 1
            End If

            Anio = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dr() As System.Data.DataRow
            Dim Aguinaldo As Double

            dr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Anio & "'")
            If dr.Length > 0 Then
                Aguinaldo = (CInt(dr(0)("dias_aguinaldo")) / 365) * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total + AjusteFiniquito) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS.Item("AGUI").Total = Aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same shape as AGUI, using dias_vacaciones. The variable named Aguinaldo holds the vacation
    ''' amount that is stored in PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(lPERIODO.FechaInicial), DateAndTime.Month(lPERIODO.FechaInicial))

            Dim AjusteFiniquito As Integer = 0
            Dim Anio As Integer

            If DiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AjusteFiniquito = 1
            End If

            Anio = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dr() As System.Data.DataRow
            Dim Aguinaldo As Double

            dr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Anio & "'")
            If dr.Length > 0 Then
                Aguinaldo = (CInt(dr(0)("dias_vacaciones")) / 365) * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total + AjusteFiniquito) * mTRABAJADOR.SueldoDiario
            End If

            lCONCEPTOS.Item("PVAC").Total = Aguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation days spread over the year, times paid days, daily salary and the premium
    ''' percentage. For example, 12 days, 15 paid days, a salary of 200 and a 25% premium give
    ''' 12/365 × 15 × 200 × 0.25 ≈ 24.66. No one-day adjustment is added here.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Anio As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim dr() As System.Data.DataRow

            Dim Aguinaldo As Double
            dr = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Anio & "'")
            If dr.Length > 0 Then
                Dim DiasVac As Integer = CInt(dr(0)("dias_vacaciones"))
                Dim Prima As Double = CDbl(dr(0)("porcentaje_prima"))
                Aguinaldo = (DiasVac / 365) * (lCONCEPTOS.Item("DNOM").Total + lCONCEPTOS.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (Prima / 100)
            End If

            lCONCEPTOS.Item("PROPV").Total = Aguinaldo


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same day count as the INFONAVIT provision, at 2%. For example, salary 300 over 14 counted
    ''' days gives 84.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim DiasMes As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(lPERIODO.FechaInicial), DateAndTime.Month(lPERIODO.FechaInicial))
            Dim AjusteFiniquito As Integer = 0

            If DiasMes = 31 And Mid(lPERIODO.Categoria, 1, 1) = "Q" And lPERIODO.IsMesFin And Mid(lTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                AjusteFiniquito = 1
            End If

            Dim DiasAUsentismos As Integer = lCONCEPTOS.Item("DAUS").Total
            Dim Importe As Double = mTRABAJADOR.SueldoIntegrado * (lPERIODO.Dias + AjusteFiniquito - DiasAUsentismos) * 0.02

            lCONCEPTOS.Item("SAR").Total = Importe

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type "SAB" with the company and branch
    ''' keys shown. Otherwise AYDE is left untouched, not zeroed, so a value it already holds
    ''' remains.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRAB As CLS_TRABAJADORc = mTRABAJADOR

            If TRAB.Activo AndAlso TRAB.TipoTrabajador.Trim = "SAB" AndAlso (TRAB.ClaveCompania.Trim = "003" And TRAB.ClaveSucursal.Trim = "043") Then
                lCONCEPTOS.Item("AYDE").Total = 210
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Totals the perceptions. PERC adds every "P" concept marked Totaliza, and NOGR adds every "P"
    ''' concept whose ClaseCon is "AJUSTE". One concept can count in both. It has to run after every
    ''' perception concept has its final Total.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Both totals are reset first because the loop adds with +=. Calling the method again
            ' without the reset would add the perceptions a second time.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("PERC").Total += mCONCEPTO.Total
                End If

                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS.Item("NOGR").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
