' Fills per-worker payroll concepts for CLS_BELRETRO by writing each concept's Total in a
' CLS_COLLECTION_CONCEPTOS keyed by short codes such as DVIG, SEPD, DAUS or PIMSP. The day methods
' derive day counts from worker properties, captured values (Cap1, Capturado) and absence records.
' The provision methods turn those counts into contributions and accruals, using the integrated or
' daily wage, the shared tables dbPORCIMSS, dbTIPOSINTEGRACION and gdtREgPATRONALES, and gPARAMS02
' settings. Results pass between methods only through the concept collection, so call order
' matters: c_SEPD_SeptimoDia reads DVIG, and the provisions read DAUS, DINCAP, DNOM, SEPD and
' DPEND. Each method catches its own exceptions and shows them in a message box, so any concept it
' had not yet written keeps its previous value.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT
Imports Espirit_INVERT.FORMULAS_NUEVOS

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

#Region " Formulas "


#Region " Dias "

    ''' <summary>
    ''' A captured DVIG wins outright. Otherwise DVIG is the worker's DiasTrabajados minus the sum
    ''' of DVAC, DIASC, DPXP, DMAT and DDEF, then adjusted by period category and floored at zero.
    ''' Example: DiasTrabajados 15, DVAC 2, DIASC 1 and the rest 0 gives 12.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim DiasTrabajados As Double = 0
        Dim DiasNoTrabajados As Double = 0
        Dim objTRABAJADOR As CLS_TRABAJADORc

        Try
            objTRABAJADOR = mTRABAJADOR
            Dim objPERIODO As CLS_PERIODO = mPERIODO
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If objCONCEPTOS("DVIG").Capturado Then
                objCONCEPTOS("DVIG").Total = objCONCEPTOS("DVIG").Cap1
            Else
                DiasTrabajados = objCONCEPTOS("DVAC").Total + objCONCEPTOS("DIASC").Total + objCONCEPTOS("DPXP").Total + objCONCEPTOS("DMAT").Total + objCONCEPTOS("DDEF").Total
                ' DiasNoTrabajados feeds only the Q-category rule further down; it is not
                ' subtracted from DVIG.
                DiasNoTrabajados = objCONCEPTOS("DIASF").Total + objCONCEPTOS("DIASO").Total + objCONCEPTOS("DIASP").Total + objCONCEPTOS("DIASR").Total + objCONCEPTOS("DIASS").Total
                objCONCEPTOS("DVIG").Total = objTRABAJADOR.DiasTrabajados - DiasTrabajados

                ' For periods whose category starts with S, the value is capped at 6, so the 12
                ' from the example above becomes 6.
                If Mid(objPERIODO.Categoria, 1, 1) = "S" And objCONCEPTOS("DVIG").Total > 6 Then
                    objCONCEPTOS("DVIG").Total = 6
                End If

                ' This rule assigns 15 whenever it applies, which can raise the value as well as
                ' lower it. Example: computed DVIG 3 with DIASF 10 and DIASO 5 gives 15.
                If gPARAMS02.PagoVigencia = "NO" AndAlso Mid(objPERIODO.Categoria, 1, 1) = "Q" And DiasNoTrabajados >= 15 Then
                    objCONCEPTOS("DVIG").Total = 15
                End If

                ' The floor runs last so it also covers the outcome of the rules above. Example:
                ' DiasTrabajados 5 with DVAC 7 gives -2, which is stored as 0.
                If objCONCEPTOS("DVIG").Total < 0 Then
                    objCONCEPTOS("DVIG").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & objTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SEPD is one sixth of DVIG + DPXP + DMAT + DDEF + DVAC and goes into both Cap1 and Total.
    ''' DVIG must already be computed: 6 days gives 1, and 3 days gives 0.5.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim objTRABAJADOR As CLS_TRABAJADORc
        Try
            objTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim vSeptimos
            If gPARAMS02.PagoVigencia = "NO" Then
                vSeptimos = (oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPXP").Total + oCONCEPTOS("DMAT").Total + oCONCEPTOS("DDEF").Total + oCONCEPTOS("DVAC").Total) / 6
            Else
                vSeptimos = (oCONCEPTOS("DVIG").Total + oCONCEPTOS("DPXP").Total + oCONCEPTOS("DMAT").Total + oCONCEPTOS("DDEF").Total + oCONCEPTOS("DVAC").Total) / 6
            End If
            oCONCEPTOS("SEPD").Cap1 = vSeptimos
            oCONCEPTOS("SEPD").Total = vSeptimos


            ' With PagoVigencia "NO", the absence concepts are rescaled in place. Values below 1,
            ' fractions included, become 0, and the rest are multiplied by FACTOR_SD. A second
            ' call would therefore scale them again.
            If gPARAMS02.PagoVigencia = "NO" Then
                oCONCEPTOS("DIASF").Total = IIf(oCONCEPTOS("DIASF").Total >= 1, oCONCEPTOS("DIASF").Total * objTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASP").Total = IIf(oCONCEPTOS("DIASP").Total >= 1, oCONCEPTOS("DIASP").Total * objTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASR").Total = IIf(oCONCEPTOS("DIASR").Total >= 1, oCONCEPTOS("DIASR").Total * objTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASS").Total = IIf(oCONCEPTOS("DIASS").Total >= 1, oCONCEPTOS("DIASS").Total * objTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASC").Total = IIf(oCONCEPTOS("DIASC").Total >= 1, oCONCEPTOS("DIASC").Total * objTRABAJADOR.FACTOR_SD, 0)
                oCONCEPTOS("DIASX").Total = IIf(oCONCEPTOS("DIASX").Total >= 1, oCONCEPTOS("DIASX").Total * objTRABAJADOR.FACTOR_SD, 0)
                ' DAUS is rebuilt from the rescaled DIASF, DIASP, DIASR and DIASS plus the
                ' unscaled DINCAP, DIASM, DIAST and DIASO. DIASC and DIASX are rescaled but are
                ' not part of the sum. A later call to c_DAUS_DiasAusentismos overwrites this
                ' total.
                oCONCEPTOS("DAUS").Total = oCONCEPTOS("DIASF").Total + oCONCEPTOS("DINCAP").Total +
                                            oCONCEPTOS("DIASM").Total + oCONCEPTOS("DIAST").Total +
                                            oCONCEPTOS("DIASO").Total + oCONCEPTOS("DIASP").Total +
                                            oCONCEPTOS("DIASR").Total + oCONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & objTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured value wins when Cap1 is nonzero or Capturado is set, so Capturado with Cap1 = 0
    ''' forces DAUS to 0. Otherwise the worker's DiasAusentismo is used.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If objCONCEPTOS("DAUS").Cap1 <> 0 Or objCONCEPTOS("DAUS").Capturado Then
                objCONCEPTOS("DAUS").Total = objCONCEPTOS("DAUS").Cap1
            Else
                objCONCEPTOS("DAUS").Total = objTRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception : MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' DPE counts the worker's absence rows of type 'PE' whose date falls in the period, both ends
    ''' inclusive, with each row counting as one. When GetAusentismos returns Nothing, iCant stays 0
    ''' and DPE becomes 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPERIODO As CLS_PERIODO = mPERIODO

            Dim dtCAUSAS As DataTable = objTRABAJADOR.GetAusentismos
            Dim oRowsAuxMovtos() As DataRow
            Dim vTEMP As String
            Dim iCant As Integer
            If Not dtCAUSAS Is Nothing Then
                ' DataTable filter expressions take date literals between # signs, written month
                ' first.
                vTEMP = "(fecha_ausentismo>=#" & Format(objPERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(objPERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                oRowsAuxMovtos = dtCAUSAS.Select(vTEMP)
                iCant = oRowsAuxMovtos.Length
            End If
            objCONCEPTOS("DPE").Total = iCant
        Catch ex As Exception : MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message) : End Try
    End Function

    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            mCONCEPTOS("DDESC").Total = objTRABAJADOR.DiasDescanso

        Catch ex As Exception : MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' The rule matches c_DAUS_DiasAusentismos: a nonzero Cap1 or Capturado overrides the worker's
    ''' DiasIncapacidad.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If objCONCEPTOS("DINCAP").Cap1 <> 0 Or objCONCEPTOS("DINCAP").Capturado Then
                objCONCEPTOS("DINCAP").Total = objCONCEPTOS("DINCAP").Cap1
            Else
                objCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception : MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message) : End Try
    End Function

#End Region

    ''' <summary>
    ''' PIMSP sums eight parts. Each part is a daily base (the UMA-type value or the integrated
    ''' wage) times a day count times a rate percentage, and two parts are also stored separately as
    ''' PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objPERIODO As CLS_PERIODO = mPERIODO
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The concept's own AplicaUma flag chooses the reference value. "SI" takes UMA_Diario,
            ' and anything else takes SalarioMinimoDf. Both thresholds below are multiples of that
            ' value.
            Dim mUMA As Double = IIf(objCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mUMA3 As Double = mUMA * 25
            Dim mUMA6 As Double = mUMA * 3

            Dim cfp As Double
            Dim cpp As Double
            Dim pdp As Double
            Dim crpp As Double
            Dim rtp As Double
            Dim ivp As Double
            Dim guard As Double
            Dim ivst As Double
            Dim rtt As Double
            Dim aportacion_infonavit_porc As Double
            Dim aportacion_voluntaria_porc As Double

            ' prima_septimo_dia adds one day for S-category periods. prima_dominical stays 0 in
            ' this method, unlike in the INFONAVIT, aguinaldo and vacation provisions.
            Dim prima_septimo_dia As Integer = IIf(Mid(objPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(objPERIODO.FechaInicial), Month(objPERIODO.FechaInicial))
            Dim prima_dominical As Integer = 0

            Dim oRowsPorcImss() As DataRow
            Dim objPORCIMSS As DataRow
            ' Takes the newest rate row dated on or before the period's final date.
            ' With no row, every rate but rtp stays 0.
            oRowsPorcImss = dbPORCIMSS.Select("FECHA<=#" & objPERIODO.FechaFinal.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")
            ' Only the retiro, cvp and APINF columns are checked for DBNull. A null in any of the
            ' other seven columns raises an exception, which ends in the catch before any total is
            ' written.
            If oRowsPorcImss.Length > 0 Then
                objPORCIMSS = oRowsPorcImss(0)
                cfp = objPORCIMSS("cfp")
                cpp = objPORCIMSS("cpp")
                pdp = objPORCIMSS("pdp")
                crpp = objPORCIMSS("crpp")
                ivp = objPORCIMSS("ivp")
                guard = objPORCIMSS("guard")
                ivst = objPORCIMSS("ivst")
                rtt = IIf(Not IsDBNull(objPORCIMSS("retiro")), objPORCIMSS("retiro"), 0)
                aportacion_infonavit_porc = IIf(Not IsDBNull(objPORCIMSS("cvp")), objPORCIMSS("cvp"), 0)
                aportacion_voluntaria_porc = IIf(Not IsDBNull(objPORCIMSS("APINF")), objPORCIMSS("APINF"), 0)
            End If

            ' The local DAUS excludes incapacity days, so DINCAP + DAUS equals the DAUS concept
            ' total. Assigning to Integer rounds half to even, so 2.5 becomes 2.
            Dim DAUS As Integer = objCONCEPTOS("DAUS").Total - objCONCEPTOS("DINCAP").Total
            Dim DINCAP As Integer = objCONCEPTOS("DINCAP").Total

            Dim oRowsRegPatronal() As DataRow
            ' The first matching row gives the RIESGO_TRABAJO percentage. With no row, rtp is 0
            ' and RT is 0.
            oRowsRegPatronal = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If oRowsRegPatronal.Length > 0 Then
                Dim objREGPATRONAL As DataRow = oRowsRegPatronal(0) : rtp = objREGPATRONAL("RIESGO_TRABAJO")
            Else
                rtp = 0
            End If


            ' Example: 7 days in an S period gives 8, and DINCAP 1 leaves 7 days. With mUMA 100
            ' and cfp 20, CF = 100 * 7 * 0.20 = 140.
            Dim CF As Double = mUMA * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - DINCAP) * (cfp / 100)

            Dim mSUELDO_MAYOR As Double
            ' Only the part of the integrated wage above mUMA6 is charged. Example: mUMA 100 makes
            ' mUMA6 300. A wage of 350 over 7 days at cpp 1 gives 50 * 7 * 0.01 = 3.5, and a wage
            ' of 300 or less gives 0.
            If mTRABAJADOR.SueldoIntegrado > mUMA6 Then
                mSUELDO_MAYOR = (mTRABAJADOR.SueldoIntegrado - mUMA6) * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - DINCAP) * (cpp / 100)
            Else
                mSUELDO_MAYOR = 0
            End If


            Dim PD As Double = mTRABAJADOR.SueldoIntegrado * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - DINCAP) * (pdp / 100)
            Dim CRP As Double = mTRABAJADOR.SueldoIntegrado * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - DINCAP) * (crpp / 100)
            ' RT, IV, GUARDERIA and RT_GUARD also subtract non-incapacity absences. Example: 8
            ' base days with a DAUS concept total of 3 leaves 5 days, where CF had 7.
            Dim RT As Double = mTRABAJADOR.SueldoIntegrado * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - (DINCAP + DAUS)) * (rtp / 100)


            Dim IV As Double = 0
            ' At or above mUMA3, the base becomes mUMA * ivst instead of the integrated wage, and
            ' this branch's day count leaves out prima_dominical.
            If mTRABAJADOR.SueldoIntegrado >= mUMA3 Then
                IV = mUMA * ivst * (objPERIODO.Dias + prima_septimo_dia - (DINCAP + DAUS)) * (ivp / 100)
            Else
                IV = mTRABAJADOR.SueldoIntegrado * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - (DINCAP + DAUS)) * (ivp / 100)
            End If

            Dim GUARDERIA As Double = mTRABAJADOR.SueldoIntegrado * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - (DINCAP + DAUS)) * (guard / 100)

            Dim RT_GUARD As Double = 0
            Dim APINF As Double = 0
            ' RT_GUARD applies the rate read from the cvp column, with the same mUMA3 switch
            ' between mUMA * ivst and the integrated wage.
            If mTRABAJADOR.SueldoIntegrado >= mUMA3 Then
                RT_GUARD = mUMA * ivst * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - (DINCAP + DAUS)) * (aportacion_infonavit_porc / 100)
                APINF = objCONCEPTOS("DNOM").Total + objCONCEPTOS("SEPD").Total + objCONCEPTOS("DPEND").Total * (aportacion_voluntaria_porc / 100)
            Else
                RT_GUARD = mTRABAJADOR.SueldoIntegrado * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - (DINCAP + DAUS)) * (aportacion_infonavit_porc / 100)
                APINF = mTRABAJADOR.SueldoIntegrado * (objCONCEPTOS("DNOM").Total + objCONCEPTOS("SEPD").Total + objCONCEPTOS("DPEND").Total) * (aportacion_voluntaria_porc / 100)
            End If



            ' PROIV and PROCV are overwritten here on every successful run, separately from their
            ' share in the PIMSP sum.
            objCONCEPTOS("PROIV").Total = IV
            objCONCEPTOS("PROCV").Total = RT_GUARD
            objCONCEPTOS("PIMSP").Total = CF + mSUELDO_MAYOR + PD + CRP + RT + IV + GUARDERIA + RT_GUARD
        Catch ex As Exception : MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' PINFP is the integrated wage times the period days, plus any extra days, minus the DAUS
    ''' total, times 0.05. Here DAUS includes incapacity, unlike the split used in the IMSS
    ''' provision.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objPERIODO As CLS_PERIODO = mPERIODO

            Dim prima_septimo_dia As Integer = IIf(Mid(objPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(objPERIODO.FechaInicial), Month(objPERIODO.FechaInicial))
            Dim prima_dominical As Integer = 0
            ' The extra day applies only when all of these hold: the month of FechaInicial has 31
            ' days, the category starts with Q, IsMesFin is set, the worker type starts with C,
            ' and PagoConfianza is true. And evaluates every operand even after one fails.
            If dias_del_mes = 31 And Mid(objPERIODO.Categoria, 1, 1) = "Q" And objPERIODO.IsMesFin And Mid(objTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                prima_dominical = 1
            End If

            Dim DAUS As Integer = objCONCEPTOS("DAUS").Total
            ' Example: a qualifying 16-day Q period gives 17 days, and DAUS 2 leaves 15. With an
            ' integrated wage of 200, PINFP = 200 * 15 * 0.05 = 150.
            objCONCEPTOS("PINFP").Total = objTRABAJADOR.SueldoIntegrado * (objPERIODO.Dias + prima_septimo_dia + prima_dominical - DAUS) * 0.05

        Catch ex As Exception : MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' PROAG accrues the table's aguinaldo days pro rata over 365. The day base is DNOM + DPEND,
    ''' without SEPD or extra days.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' DateDiff by Year counts calendar years crossed, so one is taken off when the
            ' anniversary has not yet been reached: completed years plus 1.
            Dim mANTIGUEDAD As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Example: hired in July, period ending in March five calendar years later. DateDiff
            ' gives 5, plus 1 is 6. Five years after hiring is July, which is past March, so the
            ' result drops back to 5.
            If DateAdd(DateInterval.Year, mANTIGUEDAD - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mANTIGUEDAD -= 1
            Dim oRows() As DataRow
            ' The first row matching the trimmed worker type and seniority is used. With no row,
            ' mAguinaldo stays 0 and PROAG is set to 0.
            oRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim mAguinaldo As Double
            If oRows.Length > 0 Then
                ' Example: 15 aguinaldo days, DNOM 15, DPEND 0 and SueldoDiario 300 give 15 / 365
                ' * 15 * 300 ≈ 184.93.
                Dim gdtTIPOSINTEGRACION As DataRow = oRows(0) : mAguinaldo = CInt(gdtTIPOSINTEGRACION("dias_aguinaldo")) / 365 * (objCONCEPTOS("DNOM").Total + objCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            objCONCEPTOS("PROAG").Total = mAguinaldo

        Catch ex As Exception : MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' AGUI uses the same seniority lookup as PROAG but widens the day base with SEPD and the
    ''' 31-day extra day. Example: SEPD 2.5 and one extra day turn 15 base days into 18.5.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objPERIODO As CLS_PERIODO = mPERIODO
            Dim prima_septimo_dia As Integer = IIf(Mid(objPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(objPERIODO.FechaInicial), Month(objPERIODO.FechaInicial))
            Dim prima_dominical As Integer = 0
            ' The conditions for the extra day match those in c_PINFP_PROVISION_INFONAVIT_, and
            ' every operand is evaluated.
            If dias_del_mes = 31 And Mid(objPERIODO.Categoria, 1, 1) = "Q" And objPERIODO.IsMesFin And Mid(objTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                prima_dominical = 1
            End If
            Dim mANTIGUEDAD As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, mANTIGUEDAD - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mANTIGUEDAD -= 1
            Dim oRows() As DataRow
            oRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim mAguinaldo As Double
            If oRows.Length > 0 Then
                Dim gdtTIPOSINTEGRACION As DataRow = oRows(0) : mAguinaldo = CInt(gdtTIPOSINTEGRACION("dias_aguinaldo")) / 365 * (objCONCEPTOS("DNOM").Total + objCONCEPTOS("SEPD").Total + objCONCEPTOS("DPEND").Total + prima_dominical) * mTRABAJADOR.SueldoDiario
            End If
            objCONCEPTOS("AGUI").Total = mAguinaldo

        Catch ex As Exception : MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' PVAC mirrors AGUI, including SEPD and the extra day, but reads dias_vacaciones instead of
    ''' dias_aguinaldo. With no table row it writes 0.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim objTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim objPERIODO As CLS_PERIODO = mPERIODO
            Dim prima_septimo_dia As Integer = IIf(Mid(objPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim dias_del_mes As Integer = Date.DaysInMonth(Year(objPERIODO.FechaInicial), Month(objPERIODO.FechaInicial))
            Dim prima_dominical As Integer = 0
            If dias_del_mes = 31 And Mid(objPERIODO.Categoria, 1, 1) = "Q" And objPERIODO.IsMesFin And Mid(objTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                prima_dominical = 1
            End If
            Dim mANTIGUEDAD As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, mANTIGUEDAD - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mANTIGUEDAD -= 1
            Dim oRows() As DataRow
            oRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim mVacaciones As Double
            If oRows.Length > 0 Then
                Dim gdtTIPOSINTEGRACION As DataRow = oRows(0) : mVacaciones = CInt(gdtTIPOSINTEGRACION("dias_vacaciones")) / 365 * (objCONCEPTOS("DNOM").Total + objCONCEPTOS("SEPD").Total + objCONCEPTOS("DPEND").Total + prima_dominical) * mTRABAJADOR.SueldoDiario
            End If
            objCONCEPTOS("PVAC").Total = mVacaciones

        Catch ex As Exception : MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message) : End Try
    End Function

    ''' <summary>
    ''' PROPV takes the PVAC formula without the extra day and scales it by the row's
    ''' porcentaje_prima percentage.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim prima_septimo_dia As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 1, 0)
            Dim mANTIGUEDAD As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            If DateAdd(DateInterval.Year, mANTIGUEDAD - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mANTIGUEDAD -= 1
            Dim oRows() As DataRow
            oRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mANTIGUEDAD & "'")
            Dim mPrimaVacaciones As Double
            If oRows.Length > 0 Then
                Dim gdtTIPOSINTEGRACION As DataRow = oRows(0)
                Dim DiasVacaciones As Integer = gdtTIPOSINTEGRACION("dias_vacaciones")
                Dim PorcentajePrima As Double = gdtTIPOSINTEGRACION("porcentaje_prima")
                ' Example: 12 vacation days, DNOM 15, SEPD and DPEND 0, SueldoDiario 300 and a 25
                ' percent premium give 12 / 365 * 15 * 300 * 0.25 ≈ 36.99.
                mPrimaVacaciones = DiasVacaciones / 365 * (objCONCEPTOS("DNOM").Total + objCONCEPTOS("SEPD").Total + objCONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100)
            End If
            objCONCEPTOS("PROPV").Total = mPrimaVacaciones

        Catch ex As Exception : MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message) : End Try
    End Function

#End Region

End Class
