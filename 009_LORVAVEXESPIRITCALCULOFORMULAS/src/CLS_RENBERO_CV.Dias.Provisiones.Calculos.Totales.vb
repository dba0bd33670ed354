' Computes per-worker payroll day counts and employer provisions, storing each result in the Total
' of a concept in the shared collection under that concept's code. Each method reads the Totals of
' other concepts, so they depend on call order: DVIG needs DVAC, DIASC, DPXP and the DIAS* absence
' concepts; SEPD needs DNOM and DVIG; PIMSP, PINFP and SAR need a final DAUS (and PIMSP a final
' DINCAP); PERC must run after every perception it sums. SEPD and DAUS both write DAUS, so
' whichever runs later decides the value. Any exception is shown in a MessageBox and swallowed, so
' the target concept keeps whatever value it had.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.Funciones
Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' When DVIG was captured, Cap1 is used as is; otherwise DVIG is the worker's DiasTrabajados
    ''' minus the perception-day concepts, floored at zero.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Ftrabajador As CLS_TRABAJADORc
        Dim Fperiodo As CLS_PERIODO
        Dim Fconceptos As CLS_COLLECTION_CONCEPTOS

        Dim DiasPerc As Double = 0
        Dim DiasDED As Double = 0

        Try
            Ftrabajador = mTRABAJADOR
            Fperiodo = mPERIODO
            Fconceptos = mCONCEPTOS

            If Fconceptos.Item("DVIG").Capturado Then
                Fconceptos.Item("DVIG").Total = Fconceptos.Item("DVIG").Cap1
            Else
                ' These concept Totals must already be computed for this period, or stale values
                ' are subtracted. Example: DiasTrabajados 15, DVAC 3, DIASC 0, DPXP 1 gives DVIG
                ' 11.
                DiasPerc = Fconceptos.Item("DVAC").Total + Fconceptos.Item("DIASC").Total + Fconceptos.Item("DPXP").Total
                DiasDED = Fconceptos.Item("DIASF").Total + Fconceptos.Item("DIASO").Total + Fconceptos.Item("DIASP").Total + Fconceptos.Item("DIASR").Total + Fconceptos.Item("DIASS").Total

                Fconceptos.Item("DVIG").Total = Ftrabajador.DiasTrabajados - DiasPerc

                ' Deduction days are never subtracted here; they only matter when PagoVigencia is
                ' "NO" in a "Q" category period. There, if they exceed DiasTrabajados (e.g.
                ' DiasDED 16 against 15 days), DVIG is reset to the full 15, overriding the
                ' subtraction.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If Mid(Fperiodo.Categoria, 1, 1) = "Q" And DiasDED > Ftrabajador.DiasTrabajados Then Fconceptos.Item("DVIG").Total = Ftrabajador.DiasTrabajados
                End If

                ' Clamps results such as 15 worked days minus 17 perception days to 0.
                If (Fconceptos.Item("DVIG").Total < 0) Then Fconceptos.Item("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & Ftrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Ftrabajador As CLS_TRABAJADORc

        Try
            Ftrabajador = mTRABAJADOR
            Dim Fperiodo As CLS_PERIODO = mPERIODO
            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim Total As Object

            If gPARAMS02.PagoVigencia = "NO" Then
                Total = Fconceptos.Item("DNOM").Total / 6
            Else
                Total = Fconceptos.Item("DVIG").Total / 6
            End If

            'CV. SEPTIMO DIA
            Fconceptos.Item("SEPD").Cap1 = Fconceptos.Item("DNOM").Total / 6
            ' Cap1 holds DNOM/6 and Total holds DVIG/6 whatever PagoVigencia says. Example: DVIG
            ' 12 gives SEPD Total 2.
            Fconceptos.Item("SEPD").Total = Fconceptos.Item("DVIG").Total / 6
            ' Seven-day periods zero both SEPD values after they were set.
            If Fperiodo.Dias = 7 Then
                Fconceptos.Item("SEPD").Cap1 = 0
                Fconceptos.Item("SEPD").Total = 0
            End If

            'CV. DIAS DE AUSENTISMO PARA SEPTIMO
            If gPARAMS02.PagoVigencia = "NO" Then
                ' With PagoVigencia "NO", DAUS becomes the sum of the listed absence concepts,
                ' including DINCAP, so those must be computed first; otherwise it is fixed at 7.
                Fconceptos.Item("DAUS").Total = Fconceptos.Item("DIASF").Total + Fconceptos.Item("DINCAP").Total + Fconceptos.Item("DIASM").Total + Fconceptos.Item("DIAST").Total + Fconceptos.Item("DIASO").Total + Fconceptos.Item("DIASP").Total + Fconceptos.Item("DIASR").Total + Fconceptos.Item("DIASS").Total
            Else
                Fconceptos.Item("DAUS").Total = 7
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & Ftrabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap1 or the Capturado flag makes the captured value win; otherwise the worker's
    ''' DiasAusentismo is used. This overwrites any DAUS set by c_SEPD_SeptimoDia if it runs later.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim Ftrabajador As CLS_TRABAJADORc
            Ftrabajador = mTRABAJADOR
            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Fconceptos.Item("DAUS").Cap1 <> 0 Or Fconceptos.Item("DAUS").Capturado Then
                Fconceptos.Item("DAUS").Total = Fconceptos.Item("DAUS").Cap1
            Else
                Fconceptos.Item("DAUS").Total = Ftrabajador.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's absence rows of type 'PE' dated inside the period; a missing table gives
    ''' 0.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim Ftrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Fperiodo As CLS_PERIODO = mPERIODO

            Dim dtAusentismos As DataTable
            Dim stSQL As String
            Dim DiasAusentismo As Integer

            dtAusentismos = Ftrabajador.GetAusentismos
            DiasAusentismo = 0

            If Not dtAusentismos Is Nothing Then

                ' DataTable.Select expressions take date literals between # signs in
                ' month/day/year order, hence the fixed format. Both bounds are inclusive and
                ' compare against midnight of each date.
                stSQL = "(fecha_ausentismo>=#" & Format(Fperiodo.FechaInicial, "MM/dd/yyyy") & "#)"
                stSQL = stSQL & " AND (fecha_ausentismo<=#" & Format(Fperiodo.FechaFinal, "MM/dd/yyyy") & "#)"
                stSQL = stSQL & " AND (tipo_ausentismo IN ('PE'))"

                ' Each matching row counts as one day, so two rows on the same date count twice.
                DiasAusentismo = dtAusentismos.Select(stSQL).Length

            End If

            Fconceptos.Item("DPE").Total = DiasAusentismo

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Copies the worker's rest days without any captured override, unlike DAUS and DINCAP.
            mCONCEPTOS.Item("DDESC").Total = mTRABAJADOR.DiasDescanso

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    Public Function c_DINCAP_DiasIncapacidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim Ftrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Same override rule as DAUS: a nonzero Cap1 or Capturado wins over the worker's
            ' DiasIncapacidad.
            If Fconceptos.Item("DINCAP").Cap1 <> 0 Or Fconceptos.Item("DINCAP").Capturado Then
                Fconceptos.Item("DINCAP").Total = Fconceptos.Item("DINCAP").Cap1
            Else
                Fconceptos.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds PIMSP as the sum of eight employer parts, each a daily base times a day count times a
    ''' percentage rate, and also stores two of those parts in PROIV and PROCV.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Fperiodo As CLS_PERIODO
            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS

            Dim Dias As Integer
            Dim DiasRetardo As Integer

            'RESP CAT. IMSS
            Dim CFP             As Double
            Dim CPP             As Double
            Dim ParamUMA        As Double
            Dim ParamUMA25      As Double
            Dim ParamUMA3       As Double
            Dim PresPat         As Double
            Dim GuarderiaPat    As Double
            Dim PensionPat      As Double = 0
            Dim RiesgoTrabajo   As Double
            Dim componente(3)  As Double
            Dim IVSTAR          As Double
            Dim cat_ivstar      As Double
            Dim Retiro          As Double
            Dim cv              As Double
            Dim APINF           As Double
            Dim IMSPay          As Double
            Dim pendientepay    As Double
            Dim APINFCV         As Double

            Fperiodo = mPERIODO
            Fconceptos = mCONCEPTOS

            ' The reference daily amount is UMA_Diario only when the PIMSP concept's AplicaUma is
            ' "SI"; any other value selects SalarioMinimoDf.
            ParamUMA = CDbl(IIf(Fconceptos.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            ' Thresholds at 25 and 3 times the reference amount decide which base some parts use.
            ParamUMA25 = ParamUMA * 25
            ParamUMA3 = ParamUMA * 3
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(Fperiodo.FechaInicial), Month(Fperiodo.FechaInicial))
            Dim AplicaFechaRetardo As Integer = 0
            DiasRetardo = 0
            '*****busqueda de tabpro****
            Dim dr4 As DataRow
            Dim arrLocal4 As DataRow()
            ' Takes the newest rate row dated on or before the current clock time, not the period
            ' dates. With no row all rates stay 0 and every part is 0; a DBNull in a column other
            ' than retiro, cvp or APINF makes CDbl throw and leaves PIMSP unchanged.
            arrLocal4 = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If arrLocal4.Length > 0 Then
                dr4 = arrLocal4(0)
                CFP = CDbl(dr4.Item("cfp"))
                CPP = CDbl(dr4.Item("cpp"))
                PresPat = CDbl(dr4.Item("pdp"))
                PensionPat = CDbl(dr4.Item("crpp"))
                IVSTAR = CDbl(dr4.Item("ivp"))
                GuarderiaPat = CDbl(dr4.Item("guard"))
                cat_ivstar = CDbl(dr4.Item("ivst"))
                Retiro = CDbl(IIf(Not IsDBNull(dr4.Item("retiro")), dr4.Item("retiro"), 0))
                cv = CDbl(IIf(Not IsDBNull(dr4.Item("cvp")), dr4.Item("cvp"), 0))
                APINF = CDbl(IIf(Not IsDBNull(dr4.Item("APINF")), dr4.Item("APINF"), 0))

            End If
            ' Dias holds the non-incapacity absence days and DiasRetardo the incapacity days, so
            ' Dias + DiasRetardo equals DAUS. Example: DAUS 3, DINCAP 1 gives Dias 2, DiasRetardo
            ' 1.
            Dias = Fconceptos.Item("DAUS").Total - Fconceptos.Item("DINCAP").Total
            DiasRetardo = Fconceptos.Item("DINCAP").Total
            '*************************** calculo ***************************************
            arrLocal4 = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If arrLocal4.Length > 0 Then
                dr4 = arrLocal4(0)
                RiesgoTrabajo = CDbl(dr4.Item("RIESGO_TRABAJO"))
            Else
                RiesgoTrabajo = 0
            End If
            '*************************** calculo ***************************************

            componente(0) = ParamUMA * (Fperiodo.Dias + AplicaFechaRetardo - DiasRetardo) * (CFP / 100)
            ' Only the salary above three times ParamUMA is charged. Example: SueldoIntegrado 400,
            ' ParamUMA 100 gives an excess of 100 per day.
            If mTRABAJADOR.SueldoIntegrado > ParamUMA3 Then
                componente(1) = (mTRABAJADOR.SueldoIntegrado - ParamUMA3) * (Fperiodo.Dias + AplicaFechaRetardo - DiasRetardo) * (CPP / 100)
            Else
                componente(1) = 0
            End If
            componente(2) = mTRABAJADOR.SueldoIntegrado * (Fperiodo.Dias + AplicaFechaRetardo - DiasRetardo) * (PresPat / 100)
            PensionPat = mTRABAJADOR.SueldoIntegrado * (Fperiodo.Dias + AplicaFechaRetardo - DiasRetardo) * (PensionPat / 100)
            ' This and the following parts subtract every DAUS day, not just incapacity. Example:
            ' 15 days with DAUS 3 leaves 12.
            RiesgoTrabajo = mTRABAJADOR.SueldoIntegrado * (Fperiodo.Dias + AplicaFechaRetardo - (DiasRetardo + Dias)) * (RiesgoTrabajo / 100)
            ' At or above 25 times ParamUMA the base becomes ParamUMA × cat_ivstar instead of the
            ' worker's salary; the same switch applies to cv below.
            If mTRABAJADOR.SueldoIntegrado >= ParamUMA25 Then
                IVSTAR = ParamUMA * cat_ivstar * (Fperiodo.Dias - (DiasRetardo + Dias)) * (IVSTAR / 100)
            Else
                IVSTAR = mTRABAJADOR.SueldoIntegrado * (Fperiodo.Dias + AplicaFechaRetardo - (DiasRetardo + Dias)) * (IVSTAR / 100)
            End If

            GuarderiaPat = mTRABAJADOR.SueldoIntegrado * (Fperiodo.Dias + AplicaFechaRetardo - (DiasRetardo + Dias)) * (GuarderiaPat / 100)
            If mTRABAJADOR.SueldoIntegrado >= ParamUMA25 Then
                cv = ParamUMA * cat_ivstar * (Fperiodo.Dias + AplicaFechaRetardo - (DiasRetardo + Dias)) * (cv / 100)
                IMSPay = Fconceptos.Item("DNOM").Total
                pendientepay = Fconceptos.Item("DPEND").Total
                APINFCV = APINF / 100
            Else
                cv = mTRABAJADOR.SueldoIntegrado * (Fperiodo.Dias + AplicaFechaRetardo - (DiasRetardo + Dias)) * (cv / 100)
                IMSPay = mTRABAJADOR.SueldoIntegrado
                IMSPay = Fconceptos.Item("DNOM").Total
                pendientepay = Fconceptos.Item("DPEND").Total
                APINFCV = APINF / 100
            End If
            '*****PROV VIGENCIA********   
            Fconceptos.Item("PROIV").Total = IVSTAR
            Fconceptos.Item("PROCV").Total = cv
            ' PROIV and PROCV are also counted inside this total, so they must not be added to
            ' PIMSP again.
            Fconceptos.Item("PIMSP").Total = componente(0) + componente(1) + componente(2) + PensionPat + RiesgoTrabajo + IVSTAR + GuarderiaPat + cv

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Ftrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Fperiodo As CLS_PERIODO = mPERIODO

            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(Fperiodo.FechaInicial), Month(Fperiodo.FechaInicial))
            Dim AplicaFechaRetardo As Integer = 0
            ' One extra day is paid only when the month of FechaInicial has 31 days, the category
            ' starts with "Q", the period ends the month, the trimmed worker type starts with "C"
            ' and PagoConfianza is True.
            If DiasDelMes = 31 And Mid(Fperiodo.Categoria, 1, 1) = "Q" And Fperiodo.IsMesFin = True And Mid(Ftrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then AplicaFechaRetardo = 1
            Dim DiasRetardo As Integer
            DiasRetardo = Fconceptos.Item("DAUS").Total
            ' Example: SueldoIntegrado 500, 15 period days, extra day 1, DAUS 2 gives 500 × 14 ×
            ' 0.05 = 350. DAUS must be final before this runs.
            Fconceptos.Item("PINFP").Total = Ftrabajador.SueldoIntegrado * (Fperiodo.Dias + AplicaFechaRetardo - DiasRetardo) * 0.05


        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mflAguinaldo As Double

            ' Completed years of service. The +1 makes the first year match antiguedad 1.
            Dim AnosDeServicio As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dtRow As DataRow()
            ' antiguedad is matched as a quoted string against years + 1; with no matching row the
            ' provision is 0.
            dtRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnosDeServicio & "'")

            mflAguinaldo = 0

            If dtRow.Length > 0 Then
                ' Example: 15 dias_aguinaldo, DNOM 15, DPEND 0, SueldoDiario 300 gives 15/365 × 15
                ' × 300 ≈ 184.93.
                mflAguinaldo = (CInt(dtRow(0).Item("dias_aguinaldo")) / 365) * (Fconceptos.Item("DNOM").Total + Fconceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If

            Fconceptos.Item("PROAG").Total = mflAguinaldo


        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same calculation as PROAG but adds the month-end extra day to the paid days and writes AGUI
    ''' instead.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Ftrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Fperiodo As CLS_PERIODO = mPERIODO
            Dim mflAguinaldo As Double
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(Fperiodo.FechaInicial), Month(Fperiodo.FechaInicial))
            Dim AnosDeServicio As Integer
            Dim AplicaFechaRetardo As Integer = 0
            If DiasDelMes = 31 And Mid(Fperiodo.Categoria, 1, 1) = "Q" And Fperiodo.IsMesFin = True And Mid(Ftrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then AplicaFechaRetardo = 1
            AnosDeServicio = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dtRow As DataRow()
            dtRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnosDeServicio & "'")

            mflAguinaldo = 0

            If dtRow.Length > 0 Then
                ' Example: with the extra day, the figures above become 15/365 × 16 × 300 ≈
                ' 197.26.
                mflAguinaldo = (CInt(dtRow(0).Item("dias_aguinaldo")) / 365) * (Fconceptos.Item("DNOM").Total + Fconceptos.Item("DPEND").Total + AplicaFechaRetardo) * mTRABAJADOR.SueldoDiario
            End If

            Fconceptos.Item("AGUI").Total = mflAguinaldo


        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors AGUI with dias_vacaciones from the same seniority row, writing PVAC.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Ftrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Fperiodo As CLS_PERIODO = mPERIODO
            Dim mflVacaciones As Double
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(Fperiodo.FechaInicial), Month(Fperiodo.FechaInicial))
            Dim AnosDeServicio As Integer
            Dim AplicaFechaRetardo As Integer = 0
            If DiasDelMes = 31 And Mid(Fperiodo.Categoria, 1, 1) = "Q" And Fperiodo.IsMesFin = True And Mid(Ftrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then AplicaFechaRetardo = 1
            AnosDeServicio = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dtRow As DataRow()
            dtRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnosDeServicio & "'")

            mflVacaciones = 0

            If dtRow.Length > 0 Then
                mflVacaciones = (CInt(dtRow(0).Item("dias_vacaciones")) / 365) * (Fconceptos.Item("DNOM").Total + Fconceptos.Item("DPEND").Total + AplicaFechaRetardo) * mTRABAJADOR.SueldoDiario
            End If

            Fconceptos.Item("PVAC").Total = mflVacaciones


        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same vacation proportion as PVAC, scaled by porcentaje_prima, and without the extra
    ''' day.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mflVacaciones As Double

            Dim AnosDeServicio As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            Dim dtRow As DataRow()
            dtRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnosDeServicio & "'")

            mflVacaciones = 0

            If dtRow.Length > 0 Then
                ' Implicit conversions from the row objects throw on DBNull, which leaves PROPV
                ' unchanged.
                Dim Vacaciones As Integer = dtRow(0).Item("dias_vacaciones")
                Dim Prima As Double = dtRow(0).Item("porcentaje_prima")
                ' Example: 12 vacation days, 15 paid days, SueldoDiario 300, prima 25 gives 12/365
                ' × 15 × 300 × 0.25 ≈ 36.99.
                mflVacaciones = (Vacaciones / 365) * (Fconceptos.Item("DNOM").Total + Fconceptos.Item("DPEND").Total) * mTRABAJADOR.SueldoDiario * (Prima / 100)
            End If

            Fconceptos.Item("PROPV").Total = mflVacaciones


        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Ftrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Fperiodo As CLS_PERIODO = mPERIODO
            Dim ProvisionVaca As Double
            Dim DiasRetardo As Integer
            Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(Fperiodo.FechaInicial), Month(Fperiodo.FechaInicial))
            Dim AplicaFechaRetardo As Integer = 0
            If DiasDelMes = 31 And Mid(Fperiodo.Categoria, 1, 1) = "Q" And Fperiodo.IsMesFin = True And Mid(Ftrabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then AplicaFechaRetardo = 1
            DiasRetardo = Fconceptos.Item("DAUS").Total
            ' Same day count as PINFP, at a 0.02 rate. Example: 500 × 14 × 0.02 = 140.
            ProvisionVaca = mTRABAJADOR.SueldoIntegrado * (Fperiodo.Dias + AplicaFechaRetardo - DiasRetardo) * 0.02
            Fconceptos.Item("SAR").Total = ProvisionVaca

        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    Public Function c_AYDE_Deportes_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Fconceptos As CLS_COLLECTION_CONCEPTOS
            Dim Ftrabajador As CLS_TRABAJADORc
            Fconceptos = mCONCEPTOS
            Ftrabajador = mTRABAJADOR

            ' The concept is set to 210 only for an active worker with trimmed type "SAB", company
            ' "003" and branch "043"; in every other case AYDE keeps its previous Total.
            If Ftrabajador.Activo = True Then
                If Ftrabajador.TipoTrabajador.Trim = "SAB" Then
                    If Ftrabajador.ClaveCompania.Trim = "003" And Ftrabajador.ClaveSucursal.Trim = "043" Then
                        Fconceptos.Item("AYDE").Total = 210
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_AYDE_Deportes_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim Fconcepto As CLS_CONCEPTO


            ' Both accumulators are reset first, so repeated calls don't compound earlier sums.
            mCONCEPTOS.Item("PERC").Total = 0
            mCONCEPTOS.Item("NOGR").Total = 0
            For Each Fconcepto In mCONCEPTOS
                ' A "P" concept counts toward PERC when it totals and toward NOGR when its class
                ' is AJUSTE; one meeting both conditions adds to both.
                If Fconcepto.TipoConcepto.Trim = "P" And Fconcepto.Totaliza Then mCONCEPTOS.Item("PERC").Total += Fconcepto.Total
                If Fconcepto.TipoConcepto.Trim = "P" And Fconcepto.ClaseCon.Trim = "AJUSTE" Then mCONCEPTOS.Item("NOGR").Total += Fconcepto.Total
            Next


        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

End Class
