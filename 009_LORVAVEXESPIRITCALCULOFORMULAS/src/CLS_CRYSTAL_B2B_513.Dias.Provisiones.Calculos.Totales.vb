' Computes one worker's payroll concepts for a period: day counts, employer provisions, perception
' and deduction totals, and net pay by payment method. Every method reads its inputs from the
' concept collection or the worker, then writes its result into a named concept's Total, so call
' order matters. The provisions read DAUS, DINCAP, DNOM and DPEND, and the net-pay methods read
' PERC and DEDU, which c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ fill. The functions have no
' Return statement, so their results flow only through those totals. Any exception stops that
' method where it was raised and is shown in a message box, and the run carries on.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_B2B_513
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period, both ends inclusive,
    ''' and stores the count in DPE. Each row counts as one day, so two rows on the same date count
    ''' twice. When GetAusentismos returns Nothing, iDIAS_PER keeps its default 0 and DPE is set to
    ''' 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim dtAUS As System.Data.DataTable = .GetAusentismos()
                Dim iDIAS_PER As Integer
                If dtAUS IsNot Nothing Then
                    ' DataTable filter expressions take #-delimited dates in MM/dd/yyyy whatever
                    ' the current culture. Example: for a period of Jan 1–15, rows on Jan 3, Jan
                    ' 15 and Jan 16 give a count of 2.
                    Dim mFiltroAUS As String = "(fecha_ausentismo>=#" & Format(mPER.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mPER.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                    iDIAS_PER = dtAUS.Select(mFiltroAUS).Length
                End If
                mCON("DPE").Total = iDIAS_PER
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Copies the worker's rest-day count straight into DDESC.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value takes priority over the worker's figure.
    ''' </summary>
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                ' The Capturado flag lets an explicit capture of 0 override the worker's
                ' incapacity days. A nonzero Cap1 wins even when the flag is off.
                If (.Item("DINCAP").Cap1 <> 0) Or (.Item("DINCAP").Capturado) Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                Else
                    mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    'PROVISIONES  
    'Inicio de Provision
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' AplicaUma must be exactly "SI" to use the UMA. Any other value uses the minimum wage
            ' as the base for the caps and for capped components.
            Dim SDT_APP_TOPEE_ As Double = IIf(mCon("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Salary caps as multiples of the base. Example: with a base of 100, the caps are 2500
            ' and 300.
            Dim TOPE_ENF_ACCIDENTES As Double = SDT_APP_TOPEE_ * 25.0#
            Dim TOPE_INVA_VIDA_GUARDE As Double = SDT_APP_TOPEE_ * 3.0#
            Dim DYR As Integer = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            'Porcentajes
            Dim CUOTA_FIJA As Double
            Dim EXEDENTE As Double
            Dim PRESTACIONES_DINERO As Double
            Dim GAST_MED_PENSION As Double
            Dim RIESGO_TRABAJO As Double
            Dim INVAL_VIDA As Double
            Dim GUARD_Y_PREST As Double
            Dim IMSEACP As Double
            Dim RETIRO As Double
            Dim CESANTIA_Y_VEJEZ As Double
            Dim MULTA_APINF As Double
            Dim gdiasAPP As Integer
            Dim SWA_INCREMENTO As Integer = 0
            Dim SMDF As Double

            Dim mAPP As Integer = 0
            Dim PIMSP As Double = 0
            Dim ISN As Double = 0
            Dim APP_IMSEACP_aux As Double = 0
            Dim APP_IMSEACP_VEJEZ As Double = 0
            Dim IMSEACP_APP As Double = 0

            ' Takes the newest rate row dated no later than the moment of the run, not the period
            ' dates. If no row matches, every rate stays 0.
            Dim velirl As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If velirl.Length > 0 Then
                Dim rw As DataRow = velirl(0)
                CUOTA_FIJA = rw.Item("cfp")
                EXEDENTE = rw.Item("cpp")
                PRESTACIONES_DINERO = rw.Item("pdp")
                GAST_MED_PENSION = rw.Item("crpp")
                INVAL_VIDA = rw.Item("ivp")
                GUARD_Y_PREST = rw.Item("guard")
                IMSEACP = rw.Item("ivst")
                ' Only these three columns tolerate DBNull, becoming 0. A null in any other rate
                ' column fails the conversion and ends in the catch.
                RETIRO = IIf(Not IsDBNull(rw.Item("retiro")), rw.Item("retiro"), 0)
                CESANTIA_Y_VEJEZ = IIf(Not IsDBNull(rw.Item("cvp")), rw.Item("cvp"), 0)
                MULTA_APINF = IIf(Not IsDBNull(rw.Item("APINF")), rw.Item("APINF"), 0)
            End If
            ' gdiasAPP holds absences other than incapacity. mAPP is the incapacity count, rounded
            ' to the nearest integer by CType.
            gdiasAPP = mCON("DAUS").Total - mCON("DINCAP").Total
            mAPP = CType(mCON("DINCAP").Total, Integer)
            ' The first registry row for the worker supplies the risk rate. Without one, the risk
            ' component is 0.
            velirl = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If velirl.Length > 0 Then
                Dim rw As DataRow = velirl(0)
                RIESGO_TRABAJO = rw.Item("RIESGO_TRABAJO")
            Else
                RIESGO_TRABAJO = 0.0#
            End If
            ' Fixed fee, excess, cash benefits and medical expenses deduct only incapacity days.
            ' Risk, invalidity, childcare and the retirement-age part deduct incapacity and other
            ' absences. Example: Dias 15, DINCAP 2, DAUS 5 give 13 and 10 days.
            CUOTA_FIJA = SDT_APP_TOPEE_ * (mPER.Dias + SWA_INCREMENTO - mAPP) * (CUOTA_FIJA / 100.0#)
            ' Only the portion of integrated salary above the 3× cap is charged. Example: base
            ' 100, salary 450, 13 days, rate 1.1 give (450-300)×13×0.011 = 21.45.
            If mTRABAJADOR.SueldoIntegrado > TOPE_INVA_VIDA_GUARDE Then
                EXEDENTE = (mTRABAJADOR.SueldoIntegrado - TOPE_INVA_VIDA_GUARDE) * (mPER.Dias + SWA_INCREMENTO - mAPP) * (EXEDENTE / 100.0#)
            Else
                EXEDENTE = 0.0#
            End If
            PRESTACIONES_DINERO = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + SWA_INCREMENTO - mAPP) * (PRESTACIONES_DINERO / 100.0#)
            GAST_MED_PENSION = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + SWA_INCREMENTO - mAPP) * (GAST_MED_PENSION / 100.0#)
            RIESGO_TRABAJO = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + SWA_INCREMENTO - (mAPP + gdiasAPP)) * (RIESGO_TRABAJO / 100.0#)
            ' At or above the 25× cap, this component uses the base times the ivst rate instead of
            ' the salary. That branch's day count has no SWA_INCREMENTO term, which is 0 here
            ' anyway.
            If mTRABAJADOR.SueldoIntegrado >= TOPE_ENF_ACCIDENTES Then
                INVAL_VIDA = SDT_APP_TOPEE_ * IMSEACP * (mPER.Dias - (mAPP + gdiasAPP)) * (INVAL_VIDA / 100.0#)
            Else
                INVAL_VIDA = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + SWA_INCREMENTO - (mAPP + gdiasAPP)) * (INVAL_VIDA / 100.0#)
            End If
            GUARD_Y_PREST = mTRABAJADOR.SueldoIntegrado * (mPER.Dias + SWA_INCREMENTO - (mAPP + gdiasAPP)) * (GUARD_Y_PREST / 100.0#)
            ' The same 25× threshold swaps the salary for the base times the ivst rate in the
            ' retirement-age component.
            If mTRABAJADOR.SueldoIntegrado >= TOPE_ENF_ACCIDENTES Then
                APP_IMSEACP_aux = SDT_APP_TOPEE_ * IMSEACP * (mPER.Dias + SWA_INCREMENTO - (mAPP + gdiasAPP)) * (CESANTIA_Y_VEJEZ / 100.0#)
                ISN = mCON("DNOM").Total
                SMDF = (mCON("DPEND").Total)
                APP_IMSEACP_VEJEZ = MULTA_APINF / 100.0#
            Else
                APP_IMSEACP_aux = (mTRABAJADOR.SueldoIntegrado) * (mPER.Dias + SWA_INCREMENTO - (mAPP + gdiasAPP)) * (CESANTIA_Y_VEJEZ / 100.0#)
                IMSEACP_APP = (mTRABAJADOR.SueldoIntegrado)
                SMDF = (mCON("DNOM").Total)
                ISN = (mCON("DPEND").Total)
                APP_IMSEACP_VEJEZ = MULTA_APINF / 100.0#
            End If

            ' Invalidity and the retirement-age component are also published on their own, under
            ' PROIV and PROCV.
            mCON("PROIV").Total = INVAL_VIDA
            mCON("PROCV").Total = APP_IMSEACP_aux
            ' PIMSP is the sum of these eight components. The RETIRO and APINF rates read above
            ' are not part of it.
            PIMSP = CUOTA_FIJA + EXEDENTE + PRESTACIONES_DINERO + GAST_MED_PENSION + RIESGO_TRABAJO + INVAL_VIDA + GUARD_Y_PREST + APP_IMSEACP_aux
            mCON("PIMSP").Total = PIMSP

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    'INICIO DE PROVISIONES INFONAVIT
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                With mPERIODO
                    Dim DYR As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim SWA_MES_31APLICA As Integer = 0
                    ' The extra day applies only when all five hold: a 31-day month, a category
                    ' starting "Q", a month-end period, a worker type starting "C", and
                    ' PagoConfianza. Example: a worker with type "C…" in the Jan 16–31 "Q" period,
                    ' 15 days and 1 absence, gets 15+1−1 = 15 days.
                    If DYR = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        SWA_MES_31APLICA = 1
                    End If
                    ' Absence days are rounded to an integer before subtraction, so 1.5 becomes 2
                    ' under VB's round-half-to-even.
                    Dim iAUS As Integer = CType(mCON("DAUS").Total, Integer)
                    mCON("PINFP").Total = mTRABAJADOR.SueldoIntegrado * (.Dias + SWA_MES_31APLICA - (iAUS)) * 0.05
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates the yearly bonus days: days ÷ 365 × worked days (DNOM + DPEND) × daily salary, with
    ''' no extra day. Example: 15 days, 15 worked, salary 300 give 15/365×15×300 ≈ 184.93.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iBuscaAntiguedad As Integer
            ' Seniority counts completed anniversaries up to the period end, plus one. Someone
            ' hired in December gets 1 in the January that follows.
            iBuscaAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'fin
            Dim rwTIPOSIMTEGRACION() As DataRow
            ' Only the first row matching worker type and seniority is used. With no match, the
            ' total is set to 0.
            rwTIPOSIMTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iBuscaAntiguedad & "'")
            Dim diasAGUINALDOaguinaldo As Double
            If rwTIPOSIMTEGRACION.Length > 0 Then
                ' VB's / is floating-point division, so 15/365 is not truncated to 0.
                diasAGUINALDOaguinaldo = (CType(rwTIPOSIMTEGRACION(0)("dias_aguinaldo"), Integer) / 365) * (mCON("DNOM").Total + mCON("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            mCON("PROAG").Total = diasAGUINALDOaguinaldo

        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same proration as c_PROAG_PROVISION_AGUINALDO_, but it adds the 31-day extra day to worked
    ''' days and writes AGUI.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim DYR As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim SWA_MES_31APLICA As Integer = 0
            If DYR = 31 And Mid(mPER.Categoria, 1, 1) = "Q" And mPER.IsMesFin And Mid(mTRAB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                SWA_MES_31APLICA = 1
            End If
            Dim iBuscaAntiguedad As Integer
            iBuscaAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'fin
            Dim rwTIPOSIMTEGRACION() As DataRow
            Dim DIAS_AGUINALDO As Double
            rwTIPOSIMTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iBuscaAntiguedad & "'")
            If rwTIPOSIMTEGRACION.Length > 0 Then
                DIAS_AGUINALDO = (CType(rwTIPOSIMTEGRACION(0)("dias_aguinaldo"), Integer) / 365) * (mCON("DNOM").Total + mCon("DPEND").Total + SWA_MES_31APLICA) * mTRABAJADOR.SueldoDiario
            End If
            mCON("AGUI").Total = DIAS_AGUINALDO

        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation provision: dias_vacaciones ÷ 365 × (worked days + extra day) × daily salary,
    ''' written to PVAC. It is 0 when no seniority row matches.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTraB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim DYR As Integer = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            Dim SWA_MES_31APLICA As Integer = 0
            If DYR = 31 And Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin And Mid(mTraB.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                SWA_MES_31APLICA = 1
            End If
            Dim iBuscaAntiguedad As Integer
            iBuscaAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'fin
            Dim rwTIPOSIMTEGRACION() As DataRow
            Dim PINVACA As Double
            rwTIPOSIMTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iBuscaAntiguedad & "'")
            If rwTIPOSIMTEGRACION.Length > 0 Then
                PINVACA = (CType(rwTIPOSIMTEGRACION(0)("dias_vacaciones"), Integer) / 365) * (mCon("DNOM").Total + mCon("DPEND").Total + SWA_MES_31APLICA) * mTRABAJADOR.SueldoDiario
            End If
            mCon("PVAC").Total = PINVACA

        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates vacation days over worked days without the extra day, then applies porcentaje_prima
    ''' as a percent. Example: 12 days, 15 worked, salary 300, prima 25 give 147.95 × 0.25 ≈ 36.99.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim iBuscaAntiguedad As Integer
            iBuscaAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'fin
            Dim rwTIPOSIMTEGRACION() As DataRow
            Dim mINVITO As Double
            rwTIPOSIMTEGRACION = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & iBuscaAntiguedad & "'")
            If rwTIPOSIMTEGRACION.Length > 0 Then
                Dim Dias_vaca As Integer = CType(rwTIPOSIMTEGRACION(0)("dias_vacaciones"), Integer)
                Dim PRIMAS_VACS As Double = CType(rwTIPOSIMTEGRACION(0)("porcentaje_prima"), Double)
                mINVITO = (Dias_vaca / 365) * (mCON("DNOM").Total + mCON("DPEND").Total) * mTRABAJADOR.SueldoDiario
                mINVITO = mINVITO * (PRIMAS_VACS / 100)
            End If
            mCON("PROPV").Total = mINVITO

        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SAR provision is integrated salary × (period days + extra day − rounded absence days) ×
    ''' 0.02.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPer As CLS_PERIODO = mPERIODO
            Dim DYR As Integer = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
            Dim PORC_SAR As Double
            Dim SWA_MES_31APLICA As Integer = 0
            If DYR = 31 And Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                SWA_MES_31APLICA = 1
            End If
            Dim mAUS As Integer = CType(mCon("DAUS").Total, Integer)
            PORC_SAR = mTRABAJADOR.SueldoIntegrado * (mPer.Dias + SWA_MES_31APLICA - (mAUS)) * (0.02)
            mCon("SAR").Total = PORC_SAR
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets AYDE to a fixed 210 only for an active worker of type "SAB" in company "003" and branch
    ''' "043". Anyone else keeps whatever AYDE total they already had.
    ''' </summary>
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR

            If mTRA.Activo Then
                If mTRA.TipoTrabajador.Trim = "SAB" Then
                    If mTRA.ClaveCompania.Trim = "003" And mTRA.ClaveSucursal.Trim = "043" Then

                        mCON("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC and NOGR first, so running the method again does not add on top of earlier sums.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim mCo As CLS_CONCEPTO
            mCON("PERC").Total = 0
            mCON("NOGR").Total = 0
            For Each mCo In mCon
                ' PERC sums perceptions flagged Totaliza. NOGR sums perceptions of class AJUSTE
                ' whether or not they are flagged, so a concept can feed both.
                If mCo.TipoConcepto.Trim = "P" And mCo.Totaliza Then
                    mCon("PERC").Total += mCo.Total 'Sumnado Percepciones
                End If
                If mCo.TipoConcepto.Trim = "P" And mCo.ClaseCon.Trim = "AJUSTE" Then
                    mCon("NOGR").Total += mCo.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of every deduction flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mCo As CLS_CONCEPTO
            mCon("DEDU").Total = 0
            For Each mCo In mConCepTos
                If mCo.TipoConcepto.Trim = "D" And mCo.Totaliza Then
                    mCon("DEDU").Total += mCo.Total
                End If
            Next
        Catch ex As Exception : MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC − DEDU, so both must be computed first. All three payment concepts are
    ''' zeroed, then only the one matching TipoPago (trimmed, case-insensitive) gets the net. An
    ''' unknown type leaves all three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mLIQUIDO As Double = mCON("PERC").Total - mCon("DEDU").Total
            mCon("CHEQ").Total = 0
            mCon("TOTA").Total = 0
            mCon("TARJ").Total = 0
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                mCon("TARJ").Total = mLIQUIDO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCon("CHEQ").Total = mLIQUIDO
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCon("TOTA").Total = mLIQUIDO
            End If

        Catch ex As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same split as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling when DEDU is nonzero. The
    ''' net, even if positive, goes to CreaSobreGiro with the worker key, period sequence and period
    ''' key.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRA As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPER As CLS_PERIODO = mPERIODO
                Dim mLIQUIDO As Double = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                If .Item("DEDU").Total <> 0 Then
                    Dim mSDO As Double = mLIQUIDO
                    Call CLS_CONCEPTO.CreaSobreGiro(mTRA.Clave.Trim, mPER.SecuenciaActual, mSDO, mPER.Clave.Trim)
                    ' A negative net is stored in SGIRO as a positive amount. Example: PERC 1000
                    ' and DEDU 1200 give SGIRO 200, while the payment concept still receives −200.
                    ' When DEDU is 0, SGIRO is left untouched.
                    If mLIQUIDO < 0 Then
                        Dim mSG As Double = mLIQUIDO * -1
                        mCONCEPTOS("SGIRO").Total = mSG
                    Else
                        mCONCEPTOS("SGIRO").Total = 0
                    End If
                End If
                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TOTA").Total = 0
                mCONCEPTOS("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    mCONCEPTOS("TARJ").Total = mLIQUIDO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mCONCEPTOS("CHEQ").Total = mLIQUIDO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mCONCEPTOS("TOTA").Total = mLIQUIDO
                End If

            End With
        Catch ex As Exception

            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

End Class
