' Computes one worker's day counts, employer provisions and net pay for one period. Each method
' reads and writes the Total of concepts in the shared concept collection, keyed by code, and none
' returns a value. The day counts DIASO, DVIG, DAUS, DINCAP and DDESC have to run first, because
' DAUS and DINCAP can lower DVIG, and the IMSS, INFONAVIT, SAR, aguinaldo and vacation provisions
' scale by DAUS, DINCAP or DVIG+DVAC+DPEND. PERC and DEDU sum flagged concepts, so they, and CHEQ
' and CHEQ1 after them, must follow every concept they total. An exception shows a message box and
' leaves whatever totals were already written.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.BASEDATOS
Imports MINETRA.FUNCIONES

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO
#Region "GENERALES"

    ''' <summary>
    ''' Counts the worker's absence rows of type 'O' in gdtFALTAS over the period, one row counting
    ''' as one day. A value captured by hand replaces the count.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPeriodo As CLS_PERIODO = mPERIODO
            Dim intDias As Integer = 0
            ' A captured concept keeps Cap1 as its total. Otherwise the computed count is written
            ' to both Cap1 and Total.
            If oConceptos("DIASO").Capturado Then
                oConceptos("DIASO").Total = oConceptos("DIASO").Cap1
            Else
                Dim strFiltro As String
                Dim dtInicio, dtFin As Date
                ' A TipoCorteAusentismo of "A" counts over the cutoff dates. Any other value
                ' counts over the period's own start and end dates.
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoCorteAusentismo = "A" Then
                    dtInicio = oPeriodo.FechaCorteInicial
                    dtFin = oPeriodo.FechaCorteFinal
                Else
                    dtInicio = oPeriodo.FechaInicial
                    dtFin = oPeriodo.FechaFinal
                End If
                ' If the worker's last movement falls inside the range, counting starts there. For
                ' a range 01–15 with a movement on the 10th, only rows dated 10–15 are counted.
                If oTrabajador.FechaUltimoMov >= dtInicio And oTrabajador.FechaUltimoMov <= dtFin Then
                    dtInicio = oTrabajador.FechaUltimoMov
                End If
                ' The worker key and the dd/MM/yyyy dates are built into a DataTable.Select
                ' filter. Matching rows have this key, fall between both dates inclusive, and have
                ' tipo 'O'.
                strFiltro = "(cve146='" & oTrabajador.Clave.Trim() & "') and (fha194>='" & Format(dtInicio, "dd/MM/yyyy") & "' and fha194<='" & Format(dtFin, "dd/MM/yyyy") & "') and (tipo ='O')"
                intDias = MOD_TABLAS.gdtFALTAS.Select(strFiltro).Length
                oConceptos("DIASO").Cap1 = intDias
                oConceptos("DIASO").Total = intDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DVIG is either the captured Cap1 or the worker's DiasTrabajados. c_DAUS and c_DINC can
    ''' subtract from it afterwards, so this must run before them, or their deductions are
    ''' overwritten.
    ''' </summary>
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS("DVIG")
            If oConcepto.Capturado Then
                oConcepto.Total = oConcepto.Cap1
            Else
                Dim dblDias As Double = mTRABAJADOR.DiasTrabajados
                oConcepto.Total = dblDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DAUS adds the two attendance-fault counts returned by the MOD_FUNCIONES helpers to the
    ''' type-'O' rows over the cutoff dates. When the first count is at least 1, a penalty of 0.1666
    ''' day per fault is taken off DVIG and added to DAUS.
    ''' </summary>
    Public Overridable Function c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oTrabajador As CLS_TRABAJADORc
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim oPeriodo As CLS_PERIODO
        Dim dblDescuento, dblFaltasPremio, dblFaltasPremio2 As Double
        Dim intPermisos As Integer = 0
        Try
            oTrabajador = mTRABAJADOR
            oConceptos = mCONCEPTOS
            oPeriodo = mPERIODO
            ' Both fault counts and the filter below always use the cutoff dates, whatever
            ' TipoCorteAusentismo says, unlike c_DIASO.
            dblFaltasPremio = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            dblFaltasPremio2 = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC21(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
            Dim strFiltro As String = "(cve146='" & oTrabajador.Clave & "') and (fha194>='" & Format(oPeriodo.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(oPeriodo.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            intPermisos = MOD_TABLAS.gdtFALTAS.Select(strFiltro).Length
            ' Example: first count 2, second count 1, one permit. The penalty is 2 × 0.1666 =
            ' 0.3332, DVIG drops by 0.3332, and DAUS = 1 + 2 + 0.3332 + 1 = 4.3332.
            If dblFaltasPremio >= 1 Then
                dblDescuento = dblFaltasPremio * 0.1666
                oConceptos("DVIG").Total -= dblDescuento
                oConceptos("DAUS").Total = dblFaltasPremio2 + dblFaltasPremio + dblDescuento + intPermisos
            Else
                oConceptos("DAUS").Total = dblFaltasPremio2 + dblFaltasPremio + intPermisos
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies the worker's rest days into DDESC, with no captured override.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap1, or a captured flag, makes Cap1 the incapacity total and subtracts it from
    ''' DVIG. For example, Cap1 = 3 lowers DVIG by 3. Otherwise DINCAP takes the worker's
    ''' DiasIncapacidad and DVIG is left alone.
    ''' </summary>
    Public Function c_DINC_DIAS_INCAPACIDAD_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (Not (oConceptos("DINCAP").Cap1 = 0)) Or oConceptos("DINCAP").Capturado Then
                oConceptos("DINCAP").Total = oConceptos("DINCAP").Cap1
                oConceptos("DVIG").Total -= oConceptos("DINCAP").Cap1
            Else
                oConceptos("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If
        Catch ex As Exception
            MessageBox.Show("c_DINC_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the employer IMSS branches. Each branch is a salary, times a day count, times a
    ''' percentage rate. PROIV and PROCV also receive their branch amounts on their own.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oPeriodo As CLS_PERIODO
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim drFilas As DataRow()
        Dim drFila As DataRow
        Dim dblSalarioBase, dblTope25, dblTope3 As Double
        Dim dblCuotaFija, dblCuotaExcedente, dblPrestDinero, dblGastosMedicos As Double
        Dim dblRiesgo, dblInvalidez, dblGuarderia, dblTopeInvalidez As Double
        Dim dblImpCuotaFija, dblImpExcedente, dblImpPrestDinero, dblImpGastosMedicos As Double
        Dim dblImpRiesgo, dblImpInvalidez, dblImpGuarderia As Double
        Dim dblRetiro, dblCesantia, dblAportacionInfonavit, dblImpInfonavit As Double
        Try
            oPeriodo = mPERIODO
            oConceptos = mCONCEPTOS
            ' The base is the daily UMA when the PIMSP concept has AplicaUma "SI", and the minimum
            ' wage otherwise. The 3× and 25× multiples set the excedente threshold and the salary
            ' cap.
            dblSalarioBase = CDbl(IIf(oConceptos("PIMSP").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf))
            dblTope25 = dblSalarioBase * 25
            dblTope3 = dblSalarioBase * 3
            ' The rates come from the newest dated row not later than the period's end. If no
            ' row qualifies, every rate stays 0 and all IMSS amounts are 0.
            drFilas = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & CStr(mPERIODO.FechaFinal) & "'", "FECHA DESC")
            If drFilas.Length > 0 Then
                drFila = drFilas(0)
                dblCuotaFija = CDbl(drFila("cfp"))
                dblCuotaExcedente = CDbl(drFila("cpp"))
                dblPrestDinero = CDbl(drFila("pdp"))
                dblGastosMedicos = CDbl(drFila("crpp"))
                dblInvalidez = CDbl(drFila("ivp"))
                dblGuarderia = CDbl(drFila("guard"))
                dblTopeInvalidez = CDbl(drFila("ivst"))
                ' Only retiro, cvp and APINF fall back to 0 on DBNull. A null in any other rate
                ' column throws, and the catch below reports it.
                dblRetiro = CDbl(IIf(Not IsDBNull(drFila("retiro")), drFila("retiro"), 0))
                dblCesantia = CDbl(IIf(Not IsDBNull(drFila("cvp")), drFila("cvp"), 0))
                dblAportacionInfonavit = CDbl(IIf(Not IsDBNull(drFila("APINF")), drFila("APINF"), 0))
            End If
            Dim dblImpCesantia As Double
            ' CInt rounds to the nearest integer, halves to even, so a DAUS of 4.3332 counts as 4
            ' days and 2.5 counts as 2.
            Dim intAusencias As Integer = CInt(oConceptos("DAUS").Total)
            Dim intIncapacidades As Integer = CInt(oConceptos("DINCAP").Total)
            ' The work-risk rate comes from the first employer-registration row for this worker.
            ' With no row the risk amount is 0.
            drFilas = MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If drFilas.Length > 0 Then
                drFila = drFilas(0)
                dblRiesgo = CDbl(drFila("RIESGO_TRABAJO"))
            Else
                dblRiesgo = 0
            End If
            ' The fixed fee is charged on the base salary, not the integrated one, over days less
            ' incapacity. Base 100, rate 20.4, 15 days and 1 incapacity give 100 × 14 × 0.204 =
            ' 285.6.
            dblImpCuotaFija = dblSalarioBase * (oPeriodo.Dias - intIncapacidades) * (dblCuotaFija / 100)
            ' Only the part of the integrated salary above 3× base is charged. With a salary of
            ' 400 and a base of 100 the excess is 100, so 14 days at 1.1% give 15.4.
            If mTRABAJADOR.SueldoIntegrado > dblTope3 Then
                dblImpExcedente = (mTRABAJADOR.SueldoIntegrado - dblTope3) * (oPeriodo.Dias - intIncapacidades) * (dblCuotaExcedente / 100)
            Else
                dblImpExcedente = 0
            End If
            dblImpPrestDinero = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - intIncapacidades) * (dblPrestDinero / 100)
            dblImpGastosMedicos = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - intIncapacidades) * (dblGastosMedicos / 100)
            ' Risk, invalidez, guarderia and cesantia subtract absences as well as incapacities,
            ' so these branches shrink more than the fixed fee and the medical branches do.
            dblImpRiesgo = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (intIncapacidades + intAusencias)) * (dblRiesgo / 100)
            ' At or above 25× base, the salary used becomes the base times the ivst column instead
            ' of the integrated salary. The same switch applies to cesantia below.
            If mTRABAJADOR.SueldoIntegrado >= dblTope25 Then
                dblImpInvalidez = dblSalarioBase * dblTopeInvalidez * (oPeriodo.Dias - (intIncapacidades + intAusencias)) * (dblInvalidez / 100)
            Else
                dblImpInvalidez = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (intIncapacidades + intAusencias)) * (dblInvalidez / 100)
            End If
            dblImpGuarderia = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (intIncapacidades + intAusencias)) * (dblGuarderia / 100)
            If mTRABAJADOR.SueldoIntegrado >= dblTope25 Then
                dblImpCesantia = dblSalarioBase * dblTopeInvalidez * (oPeriodo.Dias - (intIncapacidades + intAusencias)) * (dblCesantia / 100)
                ' The INFONAVIT amount is measured over DVIG+DVAC+DPEND rather than the period's
                ' days, so it reflects DVIG after the DAUS and DINCAP deductions.
                dblImpInfonavit = dblSalarioBase * dblTopeInvalidez * (oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total) * (dblAportacionInfonavit / 100)
            Else
                dblImpCesantia = mTRABAJADOR.SueldoIntegrado * (oPeriodo.Dias - (intIncapacidades + intAusencias)) * (dblCesantia / 100)
                dblImpInfonavit = mTRABAJADOR.SueldoIntegrado * (oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total) * (dblAportacionInfonavit / 100)
            End If
            oConceptos("PROIV").Total = dblImpInvalidez
            oConceptos("PROCV").Total = dblImpCesantia
            ' PIMSP adds eight branch amounts, and dblImpInfonavit is not among them.
            oConceptos("PIMSP").Total = dblImpCuotaFija + dblImpExcedente + dblImpPrestDinero + dblImpGastosMedicos + dblImpRiesgo + dblImpInvalidez + dblImpGuarderia + dblImpCesantia
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Five percent of the integrated salary over the period's days less rounded DAUS. A salary of
    ''' 400, 15 days and DAUS 2 give 400 × 13 × 0.05 = 260.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim intAusencias As Integer = CInt(oConceptos("DAUS").Total)
            oConceptos("PINFP").Total = oTrabajador.SueldoIntegrado * (mPERIODO.Dias - intAusencias) * 0.05
        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The aguinaldo provision is the table's aguinaldo days ÷ 365, times the accrued days
    ''' DVIG+DVAC+DPEND, times the daily salary. For example, 15 / 365 × 14 × 300 ≈ 172.60.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim drFilas As DataRow()
        Dim dblImporte As Double
        Try
            oConceptos = mCONCEPTOS
            ' Completed years count, so someone hired in December whose period ends the next
            ' January gets seniority 0 + 1 = 1. The table lookup is an exact match on this value.
            ' No matching row leaves the amount at 0.
            Dim intAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' The lookup key is the trimmed TipoTrabajador and the seniority written as a quoted
            ' string. c_AGUI, c_PVAC and c_PROPV use the same lookup.
            drFilas = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(intAntiguedad) & "'")
            If drFilas.Length > 0 Then
                dblImporte = CInt(drFilas(0)("dias_aguinaldo")) / 365 * (oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            oConceptos("PROAG").Total = dblImporte
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same formula as c_PROAG, with one change: the accrued days also include the type-'O' permits
    ''' counted over the period's own start and end dates, not the cutoff dates.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim strFiltro As String
        Dim intPermisos As Integer = 0
        Dim drFilas As DataRow()
        Dim dblImporte As Double
        Try
            oConceptos = mCONCEPTOS
            strFiltro = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo='O')"
            drFilas = MOD_TABLAS.gdtFALTAS.Select(strFiltro)
            intPermisos = drFilas.Length
            Dim intAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drFilas = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(intAntiguedad) & "'")
            If drFilas.Length > 0 Then
                dblImporte = CInt(drFilas(0)("dias_aguinaldo")) / 365 * (oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total + intPermisos) * mTRABAJADOR.SueldoDiario
            End If
            oConceptos("AGUI").Total = dblImporte
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as c_PROAG, but it uses dias_vacaciones, so the vacation provision grows with the
    ''' worker's seniority row.
    ''' </summary>
    Public Function c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim drFilas As DataRow()
        Dim dblImporte As Double
        Try
            oConceptos = mCONCEPTOS
            Dim intAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drFilas = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(intAntiguedad) & "'")
            If drFilas.Length > 0 Then
                dblImporte = CInt(drFilas(0)("dias_vacaciones")) / 365 * (oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            oConceptos("PVAC").Total = dblImporte
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The vacation-days share is scaled by porcentaje_prima. Twelve days, 14 accrued days, a daily
    ''' salary of 300 and 25% give 12 / 365 × 14 × 300 × 0.25 ≈ 34.52.
    ''' </summary>
    Public Function c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim drFilas As DataRow()
        Dim dblImporte As Double
        Try
            oConceptos = mCONCEPTOS
            Dim intAntiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            drFilas = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & CStr(intAntiguedad) & "'")
            If drFilas.Length > 0 Then
                Dim intDiasVacaciones As Integer = CInt(drFilas(0)("dias_vacaciones"))
                Dim dblPorcentajePrima As Double = CDbl(drFilas(0)("porcentaje_prima"))
                dblImporte = intDiasVacaciones / 365 * (oConceptos("DVIG").Total + oConceptos("DVAC").Total + oConceptos("DPEND").Total) * mTRABAJADOR.SueldoDiario * (dblPorcentajePrima / 100)
            End If
            oConceptos("PROPV").Total = dblImporte
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_PRIMA_VACACIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Two percent of the integrated salary over the period's days less rounded DAUS. It mirrors
    ''' c_PINFP with a different rate.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim dblImporte As Double
            Dim intAusencias As Integer = CInt(oConceptos("DAUS").Total)
            dblImporte = mTRABAJADOR.SueldoIntegrado * (mPERIODO.Dias - intAusencias) * 0.02
            oConceptos("SAR").Total = dblImporte
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' PERC and NOGR are zeroed first, so running this again does not add on top of an earlier run.
    ''' Then one pass over the whole collection fills both.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oConcepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0
            For Each oConcepto In mCONCEPTOS
                ' Perception concepts flagged Totaliza go into PERC. Perceptions whose class is
                ' AJUSTE go into NOGR whether or not they totalize, so one concept can reach both.
                If oConcepto.TipoConcepto.Trim() = "P" And oConcepto.Totaliza Then
                    mCONCEPTOS("PERC").Total += oConcepto.Total
                End If
                If oConcepto.TipoConcepto.Trim() = "P" And oConcepto.ClaseCon.Trim() = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += oConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' RPGR1 changes only when captured. Otherwise it keeps whatever Total it already had.
    ''' </summary>
    Public Function c_RPGR1_RestaPGR1_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If mCONCEPTOS("RPGR1").Capturado Then
                mCONCEPTOS("RPGR1").Total = mCONCEPTOS("RPGR1").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("c_RPGR1_RestaPGR1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Zeroed before summing, then every deduction flagged Totaliza is added, so repeated runs give
    ''' the same result.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oConcepto As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each oConcepto In mCONCEPTOS
                If oConcepto.TipoConcepto.Trim() = "D" And oConcepto.Totaliza Then
                    mCONCEPTOS("DEDU").Total += oConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the net-pay concept CHEQ. A captured value takes the first nonzero of Cap1, Cap2 and
    ''' Cap3, or 0 when all are zero. Otherwise, for card or cheque pay, CHEQ is PERC minus DEDU.
    ''' Other pay types leave CHEQ untouched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim oConceptos As CLS_COLLECTION_CONCEPTOS
        Dim strSQL As String
        Dim cnn As SqlConnection = Nothing
        Dim cmd As SqlCommand
        Dim dt As New DataTable
        Try
            oConceptos = mCONCEPTOS
            If oConceptos("CHEQ").Capturado Then
                If oConceptos("CHEQ").Cap1 <> 0 Then
                    oConceptos("CHEQ").Total = oConceptos("CHEQ").Cap1
                ElseIf oConceptos("CHEQ").Cap2 <> 0 Then
                    oConceptos("CHEQ").Total = oConceptos("CHEQ").Cap2
                ElseIf oConceptos("CHEQ").Cap3 <> 0 Then
                    oConceptos("CHEQ").Total = oConceptos("CHEQ").Cap3
                ElseIf oConceptos("CHEQ").Cap1 = 0 Then
                    oConceptos("CHEQ").Total = oConceptos("CHEQ").Cap1
                End If
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                ' In a PTU period the worker's row in dbENC77 is checked. When the net amount is
                ' routed to TOTA, CHEQ keeps its previous total.
                If mPERIODO.IsPtu Then
                    strSQL = "SELECT RTRIM(T.cve343) FROM dbENC77 T WHERE(T.cve107 = @CLAVE) and (T.cve343 = 'NO')"
                    ' The worker key is passed as the @CLAVE parameter rather than built into the
                    ' SQL text.
                    cnn = New SqlConnection(gCONFIG.CONN_STRING_SIST)
                    cnn.Open()
                    cmd = New SqlCommand()
                    cmd.Connection = cnn
                    cmd.CommandTimeout = 180
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = strSQL
                    cmd.Parameters.AddWithValue("@CLAVE", mTRABAJADOR.Clave.Trim())
                    Dim da As New SqlDataAdapter(cmd)
                    da.Fill(dt)
                    ' Exactly one row with cve343 'NO' sends the net amount to TOTA. Zero rows, or
                    ' more than one, send it to CHEQ.
                    If dt.Rows.Count = 1 Then
                        oConceptos("TOTA").Total = oConceptos("PERC").Total - oConceptos("DEDU").Total
                    Else
                        oConceptos("CHEQ").Total = oConceptos("PERC").Total - oConceptos("DEDU").Total
                    End If
                    cnn.Close()
                    cmd.Dispose()
                    dt.Dispose()
                    da.Dispose()
                    cnn.Dispose()
                Else
                    oConceptos("CHEQ").Total = oConceptos("PERC").Total - oConceptos("DEDU").Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        Finally
            ' Disposes the connection when an exception skips the explicit cleanup above.
            ' Disposing a SqlConnection a second time is harmless.
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' For card or cheque pay, CHEQ1 is PERC minus concepts 51, 59, 65 and REDO. For other pay
    ''' types CHEQ1 is left unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                Dim oConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                oConceptos("CHEQ1").Total = oConceptos("PERC").Total - (oConceptos("51").Total + oConceptos("59").Total + oConceptos("65").Total + oConceptos("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


#End Region


End Class
