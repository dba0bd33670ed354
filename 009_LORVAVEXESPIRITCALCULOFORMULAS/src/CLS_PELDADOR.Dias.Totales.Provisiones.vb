' Computes per-worker day counts and employer provisions for a payroll period and stores each
' result in the Total of one entry in the shared concept collection. The day methods either take a
' value captured by hand or count matching rows in global tables (gdtFALTAS, gdtAUSENTISMOSc,
' gdtINCAPACIDADES), one row per day. The net-days and provision methods then read the day totals
' (DVIG, DICG, DVAC, DPEND) from that same collection, so those must hold this period's values
' before they run. Each method returns Nothing, and any exception is shown in a message box
' instead of being raised.
Option Strict Off
Option Explicit On

Imports CT_Reportes
Imports System.Data
Imports CAPA_DATOS
Imports System.Math
Imports Microsoft.VisualBasic.DateInterval
Imports Microsoft.VisualBasic
Imports System.Data.DataRow
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

    '*************************************************************
    '********** D I A S   D E   A U S E N T I S M O **************
    '*************************************************************
    Public Overridable Function c_DAUS_DiasAusentismo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Counts absence days of type F or R in gdtFALTAS for this worker and writes the count to
        ' DAUS. The window runs from the chosen start date to the period's FechaCorteFinal.
        Dim lsFiltro As String

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vnTotal As Integer = 0

                        Dim vnFechaIni As Date
                        ' A last movement that falls inside FechaInicial..FechaFinal moves the
                        ' start of the count to that day, so absences before a hire or re-entry
                        ' are left out. For example, with a period from the 1st to the 15th and a
                        ' last movement on the 8th, counting starts on the 8th. An earlier
                        ' movement leaves the start at FechaCorteInicial.
                        If CDate(mTRABAJADOR.FechaUltimoMov) >= mPERIODO.FechaInicial And CDate(mTRABAJADOR.FechaUltimoMov) <= mPERIODO.FechaFinal Then
                            vnFechaIni = mTRABAJADOR.FechaUltimoMov
                        Else
                            vnFechaIni = .FechaCorteInicial
                        End If
                        lsFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Strings.Format(vnFechaIni, "dd/MM/yyyy") & "' " & _
                                          "and fha194<='" & Strings.Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                        "(tipo in ('F','R'))"


                        ' Each matching row counts as one day; no quantity column is summed.
                        vnTotal = gdtFALTAS.Select(lsFiltro).Length
                        ' A worker with zero worked days gets zero absence days, whatever the
                        ' table holds.
                        If mTRABAJADOR.DiasTrabajados = 0 Then
                            mCONCEPTOS("DAUS").Total = 0
                        Else
                            mCONCEPTOS("DAUS").Total = vnTotal
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_DAUS_DiasAusentismo: " & exc.Message)
        End Try
        Return Nothing
    End Function

    '*************************************************************
    '********** D I A S   D E   P E R M I S O   SIN G O C E  *****
    '******************* S U S P E N S I O N   P O R see TRABAJO **
    Public Overridable Function c_DIPE_DiasPermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        ' Gives the DIPE total from a captured value when there is one. Otherwise it counts rows
        ' of type P or O in gdtFALTAS over the same window rule as DAUS.
        Dim lsFiltro As String

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vnTotal As Integer = 0
                        Dim lcConcepto As CLS_CONCEPTO
                        lcConcepto = mCONCEPTOS("DIPE")
                        ' The captured value is the first nonzero of Cap1, Cap2, Cap3, or 0 if all
                        ' are zero. For example, Cap1 = 0, Cap2 = 3, Cap3 = 5 gives a Total of 3.
                        ' The same order is used by every captured branch below except DIASS.
                        If lcConcepto.Capturado Then
                            If lcConcepto.Cap1 <> 0 Then
                                lcConcepto.Total = lcConcepto.Cap1
                            Else
                                If lcConcepto.Cap2 <> 0 Then
                                    lcConcepto.Total = lcConcepto.Cap2
                                Else
                                    If lcConcepto.Cap3 <> 0 Then
                                        lcConcepto.Total = lcConcepto.Cap3
                                    Else
                                        lcConcepto.Total = 0
                                    End If
                                End If
                            End If
                        Else
                            Dim vnFechaIni As Date
                            If CDate(mTRABAJADOR.FechaUltimoMov) >= mPERIODO.FechaInicial And CDate(mTRABAJADOR.FechaUltimoMov) <= mPERIODO.FechaFinal Then
                                vnFechaIni = mTRABAJADOR.FechaUltimoMov
                            Else
                                vnFechaIni = .FechaCorteInicial
                            End If
                            lsFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                            "(fha194>='" & Strings.Format(vnFechaIni, "dd/MM/yyyy") & "' " & _
                                              "and fha194<='" & Strings.Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                            "(tipo in ('P','O'))"

                            ' Each matching row is one day.
                            vnTotal = gdtFALTAS.Select(lsFiltro).Length
                            mCONCEPTOS("DIPE").Total = vnTotal
                        End If
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & exc.Message)
        End Try
        Return Nothing
    End Function


    '*************************************************************
    '********** d i a s   d e   p e r m i s o   C O N   G O C E  *****
    Public Overridable Function c_DICG_DiasPermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts type C rows for the worker and writes the count to DICG. There is no captured
        ' override. DNETO and every provision below add this total to DVIG, so this method must
        ' run before them.
        Dim lsFiltro As String

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim vnTotal As Integer = 0

                        Dim vnFechaIni As Date
                        If CDate(mTRABAJADOR.FechaUltimoMov) >= mPERIODO.FechaInicial And CDate(mTRABAJADOR.FechaUltimoMov) <= mPERIODO.FechaFinal Then
                            vnFechaIni = mTRABAJADOR.FechaUltimoMov
                        Else
                            vnFechaIni = .FechaCorteInicial
                        End If

                        lsFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " & _
                                        "(fha194>='" & Strings.Format(vnFechaIni, "dd/MM/yyyy") & "' " & _
                                          "and fha194<='" & Strings.Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                        "(tipo ='C')"
                        ' This count reads gdtAUSENTISMOSc, not gdtFALTAS like the other absence
                        ' counts.
                        vnTotal = gdtAUSENTISMOSc.Select(lsFiltro).Length
                        mCONCEPTOS("DICG").Total = vnTotal
                    End With
                End With
            End With
        Catch exc As Exception
            MessageBox.Show("c_DICG_DiasPermisoConGoce: " & exc.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' DDESC is the captured value by the Cap1..Cap3 priority, or else the worker's own
    ''' DiasDescanso.
    ''' </summary>
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lcConcepto As CLS_CONCEPTO
            lcConcepto = mCONCEPTOS("DDESC")
            If lcConcepto.Capturado Then
                If lcConcepto.Cap1 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap1
                Else
                    If lcConcepto.Cap2 <> 0 Then
                        lcConcepto.Total = lcConcepto.Cap2
                    Else
                        If lcConcepto.Cap3 <> 0 Then
                            lcConcepto.Total = lcConcepto.Cap3
                        Else
                            lcConcepto.Total = 0
                        End If
                    End If
                End If
            Else
                lcConcepto.Total = mTRABAJADOR.DiasDescanso
            End If
            ' Day concepts carry no exempt or taxable split, so both parts are zeroed after either
            ' branch.
            lcConcepto.Exento = 0
            lcConcepto.Gravado = 0
        Catch exc As Exception
            MessageBox.Show("c_DDESC_DiasDescanso : " & exc.Message)
        End Try
        Return Nothing
    End Function


    Public Overridable Function c_DINC_DiasIncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ldrRows() As DataRow
        Dim lsFiltro As String
        Dim vnTotal As Integer = 0
        Dim lcConcepto As CLS_CONCEPTO
        Dim lcTrabajador As CLS_TRABAJADORc
        Try


            lcTrabajador = mTRABAJADOR
            lcConcepto = mCONCEPTOS("DINCAP")

            If lcConcepto.Capturado Then
                If lcConcepto.Cap1 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap1
                Else
                    If lcConcepto.Cap2 <> 0 Then
                        lcConcepto.Total = lcConcepto.Cap2
                    Else
                        If lcConcepto.Cap3 <> 0 Then
                            lcConcepto.Total = lcConcepto.Cap3
                        Else
                            lcConcepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' The date range comes from the global gPARAMS02 incapacity dates, not from the
                ' period, so every worker is counted over the same range.
                lsFiltro = "(CLAVE_TRABAJADOR = '" & lcTrabajador.Clave & "') " & _
                           "and (fecha>='" & Strings.Format(gPARAMS02.FechaIncapacidadInicial, "dd/MM/yyyy") & "' " & _
                           "and fecha<='" & Strings.Format(gPARAMS02.FechaIncapacidadFinal, "dd/MM/yyyy") & "') " & _
                           "and (tipo = 'I') and (clasificacion = 'E')"


                ldrRows = gdtINCAPACIDADES.Select(lsFiltro)
                ' Select returns an empty array when nothing matches, so vnTotal becomes 0 and not
                ' a stale value.
                If Not ldrRows Is Nothing Then
                    vnTotal = ldrRows.Length
                End If
                lcConcepto.Total = vnTotal
            End If
            lcConcepto.Exento = 0
            lcConcepto.Gravado = 0
        Catch exc As Exception
            MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & exc.Message)
        End Try
        Return Nothing

    End Function

    '*************************************************************
    '* i n c a p a c i d a d   e n f e r m e d a d  m a t e r n a *
    Public Overridable Function c_DIMA_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same as the general incapacity count but for clasificacion M, written to DIASM. The date
        ' range comes from gPARAMS02 in the same way.
        Dim ldrRows() As DataRow
        Dim lsFiltro As String
        Dim vnTotal As Integer
        Dim lcConcepto As CLS_CONCEPTO
        Dim lcTrabajador As CLS_TRABAJADORc
        Try
        lcTrabajador = mTRABAJADOR
        lcConcepto = mCONCEPTOS("DIASM")


        If lcConcepto.Capturado Then
            If lcConcepto.Cap1 <> 0 Then
                lcConcepto.Total = lcConcepto.Cap1
            Else
                If lcConcepto.Cap2 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap2
                Else
                    If lcConcepto.Cap3 <> 0 Then
                        lcConcepto.Total = lcConcepto.Cap3
                    Else
                        lcConcepto.Total = 0
                    End If
                End If
            End If
        Else
            lsFiltro = "(CLAVE_TRABAJADOR = '" & lcTrabajador.Clave & "') " & _
                       "and (fecha>='" & Strings.Format(gPARAMS02.FechaIncapacidadInicial, "dd/MM/yyyy") & "' " & _
                       "and fecha<='" & Strings.Format(gPARAMS02.FechaIncapacidadFinal, "dd/MM/yyyy") & "') " & _
                       "and (tipo = 'I') and (clasificacion = 'M')"
            ldrRows = gdtINCAPACIDADES.Select(lsFiltro)
            If Not ldrRows Is Nothing Then
                vnTotal = ldrRows.Length
            End If
            lcConcepto.Total = vnTotal
        End If
        lcConcepto.Exento = 0
        lcConcepto.Gravado = 0
        Catch exc As Exception
            MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & exc.Message)
        End Try
        Return Nothing

    End Function

    '*************************************************************
    '*  d i a s   d e   i n c a p a c i d a d   r i e s g o   t r a b a j o *
    Public Overridable Function c_DIRT_DiasIncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Work-risk incapacity days go to DIAST, from captured values or from a row count in
        ' gdtINCAPACIDADES.
        Dim ldrRows() As DataRow
        Dim vnTotal As Integer
        Dim lcConcepto As CLS_CONCEPTO
        Try


            lcConcepto = mCONCEPTOS("DIAST")
            If lcConcepto.Capturado Then
                If lcConcepto.Cap1 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap1
                Else
                    If lcConcepto.Cap2 <> 0 Then
                        lcConcepto.Total = lcConcepto.Cap2
                    Else
                        If lcConcepto.Cap3 <> 0 Then
                            lcConcepto.Total = lcConcepto.Cap3
                        Else
                            lcConcepto.Total = 0
                        End If
                    End If
                End If
            Else
                ' This filter has no date or tipo condition, so every clasificacion T row for the
                ' worker counts, whatever its date.
                ldrRows = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='T'")
                If Not ldrRows Is Nothing Then
                    vnTotal = ldrRows.Length
                End If
                lcConcepto.Total = vnTotal
            End If
            lcConcepto.Exento = 0
            lcConcepto.Gravado = 0
        Catch exc As Exception
            MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & exc.Message)
        End Try
        Return Nothing
    End Function

    '*************************************************************
    '* d i a s   de  s u s p e n s i o n   o   c a s t i g o *
    Public Overridable Function c_DIASS_DiasSuspensionoCastigo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO, _
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Suspension days go to DIASS. The window is FechaCorteInicial..FechaCorteFinal; the
        ' last-movement start used by DAUS is not applied here.
        Dim lsFiltro As String
        Dim vdrRows() As DataRow
        Dim vnTotal As Integer
        Dim lcConcepto As CLS_CONCEPTO
        Dim lcTrabajador As CLS_TRABAJADORc
        Try

            lcTrabajador = mTRABAJADOR
            With mPERIODO
                lcConcepto = mCONCEPTOS("DIASS")
                If lcConcepto.Capturado Then
                    ' Only Cap1 is used here. A captured concept with Cap1 = 0 gets 0 even if Cap2
                    ' or Cap3 is set.
                    lcConcepto.Total = lcConcepto.Cap1
                Else
                    lsFiltro = "(cve146='" & lcTrabajador.Clave.Trim & "') and " & _
                                    "(fha194>='" & Strings.Format(.FechaCorteInicial, "dd/MM/yyyy") & "' " & _
                                      "and fha194<='" & Strings.Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                    "(tipo IN ('S'))"
                    vdrRows = gdtFALTAS.Select(lsFiltro)
                    ' An empty result still passes this test, giving a Total of 0.
                    If Not vdrRows Is Nothing Then
                        vnTotal = vdrRows.Length
                        lcConcepto.Total = vnTotal
                    End If
                End If
                lcConcepto.Exento = 0
                lcConcepto.Gravado = 0
            End With
        Catch exc As Exception
            MessageBox.Show("c_DIASS_DiasSuspensionoCastigo : " & exc.Message)
        End Try
        Return Nothing
    End Function


    '*************************************************************
    '* c o n c e p t o :        d i a s   n e t o s              *
    '*************************************************************
    Public Function c_DNETO_DiasNetos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Net days are DVIG + DPEND + DICG + DVAC unless captured. DICG must already be computed,
        ' and so must the other three, which this file only reads.
        Try
            Dim lcConcepto As CLS_CONCEPTO
            lcConcepto = mCONCEPTOS("DNETO")
            If lcConcepto.Capturado Then
                If lcConcepto.Cap1 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap1
                Else
                    If lcConcepto.Cap2 <> 0 Then
                        lcConcepto.Total = lcConcepto.Cap2
                    Else
                        If lcConcepto.Cap3 <> 0 Then
                            lcConcepto.Total = lcConcepto.Cap3
                        Else
                            lcConcepto.Total = 0
                        End If
                    End If
                End If
            Else

        ' Cap1 and Cap2 are overwritten with the DVIG and DPEND totals so the parts stay visible.
        ' For example, DVIG 12, DPEND 1, DICG 2, DVAC 0 gives Cap1 12, Cap2 1 and a Total of 15.
        mCONCEPTOS("DNETO").Cap1 = mCONCEPTOS("DVIG").Total
        mCONCEPTOS("DNETO").Cap2 =  mCONCEPTOS("DPEND").Total
        mCONCEPTOS("DNETO").Total =  mCONCEPTOS("DNETO").Cap1 + mCONCEPTOS("DNETO").Cap2 + mCONCEPTOS("DICG").Total + mCONCEPTOS("DVAC").Total

            End If
            lcConcepto.Exento = 0
            lcConcepto.Gravado = 0
        Catch exc As Exception
            MessageBox.Show("c_DNETO_DiasNetos : " & exc.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Builds the employer IMSS provision from the rate row in force at period end, the worker's
    ''' work-risk rate, SueldoIntegrado and the paid days. It writes two parts to PROIV and PROCV
    ''' and the full sum to PIMSP. There is no captured override.
    ''' </summary>
    Function c_PIMSP_ProvisionImss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mLIMSUP, mLIMIN, mumaDIAS As Double
            With mCONCEPTOS
                ' The daily base is the UMA when the PIMSP concept's AplicaUma is "SI", and the
                ' minimum wage otherwise. Both limits and the fixed-fee part scale with it.
                mumaDIAS = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' With a base of 100, the upper limit is 2500 and the lower limit is 300.
                mLIMSUP = mumaDIAS * 25
                mLIMIN = mumaDIAS * 3
            End With
            Dim vdrRows() As DataRow
            ' Only rate rows dated up to the period's end are kept, newest first, so row 0 holds the
            ' rates in force then. If no row matches, every rate stays 0. In that case only the work-risk
            ' part, mPRT, can be nonzero.
            vdrRows = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

            Dim mCFP, mCPP, mPDP, mBASE, mCRPP, mRT, mGUARD, mIVSTRABAJO, mRETIRO, mIVI, mCVI, mAPINF As Double
            'Agrega los porcentajes de IMSS
            If vdrRows.Length > 0 Then
                Dim vwFila As DataRow
                vwFila = vdrRows(0)
                mCFP = vwFila("cfp")
                mCPP = vwFila("cpp")
                mPDP = vwFila("pdp")
                mCRPP = vwFila("crpp")
                mIVI = vwFila("ivp")
                mGUARD = vwFila("guard")
                mIVSTRABAJO = vwFila("ivst")
                mRETIRO = IIf(Not IsDBNull(vwFila("retiro")), vwFila("retiro"), 0)
                mCVI = IIf(Not IsDBNull(vwFila("cvp")), vwFila("cvp"), 0)
                mAPINF = IIf(Not IsDBNull(vwFila("APINF")), vwFila("APINF"), 0)

            End If
            'Obtiene los días a calcular para IMSS
            Dim vgDIAS, vgVAC, vgPEND As Integer
            ' Paid days for every part are DVIG + DICG + DVAC + DPEND. Incapacity and absence days
            ' are read but do not enter any formula below.
            vgDIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            vgVAC = mCONCEPTOS("DVAC").Total
            vgPEND = mCONCEPTOS("DPEND").Total
            Dim vgINCAP, vgINCMA, vgINCRT, vgAUSENTISMO As Integer
            vgINCAP = mCONCEPTOS("DINCAP").Total
            vgINCMA = mCONCEPTOS("DIASM").Total
            vgINCRT = mCONCEPTOS("DIAST").Total
            vgAUSENTISMO = mCONCEPTOS("DAUS").Total
            vgAUSENTISMO = mCONCEPTOS("DAUS").Total
            vgINCAP = mCONCEPTOS("DINCAP").Total
            'Obtiene los registros patronales
            Dim dbREgPATRONALES() As DataRow
            ' The work-risk rate comes from the worker's first employer-registration row. A worker
            ' without one gets an mRT of 0, and the work-risk part is 0.
            dbREgPATRONALES = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If dbREgPATRONALES.Length > 0 Then
                Dim vwFila As DataRow
                vwFila = dbREgPATRONALES(0)
                mRT = vwFila("RIESGO_TRABAJO")
            Else
                mRT = 0
            End If

            'efectúa las provisiones
            Dim mPCFP, mPCPP, mPPDP, mPCRPP, mPRT, mPGUARD, mPIVST, mPRETIRO, mPIVI, mPCVI As Double
            ' This part is charged on the daily base, not on salary. With a base of 100, 15 days
            ' and a rate of 20, it gives 100 × 15 × 0.20 = 300.
            mPCFP = mumaDIAS * (vgDIAS + vgVAC + vgPEND) * (mCFP / 100)
            ' Only the salary above three bases is charged. With a SueldoIntegrado of 500, a lower
            ' limit of 300, 15 days and a rate of 1.1, this gives 200 × 15 × 0.011 = 33. A salary
            ' at or below the limit gives 0.
            If mTRABAJADOR.SueldoIntegrado > mLIMIN Then
                mPCPP = (mTRABAJADOR.SueldoIntegrado - mLIMIN) * (vgDIAS + vgVAC + vgPEND) * (mCPP / 100)
            Else
                mPCPP = 0
            End If
            ' The pdp, crpp, work-risk and guard parts are each SueldoIntegrado × days × rate,
            ' with no limits applied.
            mPPDP = mTRABAJADOR.SueldoIntegrado * (vgDIAS + vgVAC + vgPEND) * (mPDP / 100)
            mPCRPP = mTRABAJADOR.SueldoIntegrado * (vgDIAS + vgVAC + vgPEND) * (mCRPP / 100)
            mPRT = mTRABAJADOR.SueldoIntegrado * (vgDIAS + vgVAC + vgPEND) * (mRT / 100)
            ' From 25 bases upward, the salary is replaced by the base times the row's ivst value,
            ' so this part stops growing with salary. The cvp part below uses the same cap.
            If mTRABAJADOR.SueldoIntegrado >= mLIMSUP Then
                mPIVST = mumaDIAS * mIVSTRABAJO * (vgDIAS + vgVAC + vgPEND) * (mIVI / 100)
            Else
                mPIVST = mTRABAJADOR.SueldoIntegrado * (vgDIAS + vgVAC + vgPEND) * (mIVI / 100)
            End If
            mPGUARD = mTRABAJADOR.SueldoIntegrado * (vgDIAS + vgVAC + vgPEND) * (mGUARD / 100)
            If mTRABAJADOR.SueldoIntegrado >= mLIMSUP Then
                mPIVI = mumaDIAS * mIVSTRABAJO * (vgDIAS + vgVAC + vgPEND) * (mCVI / 100)
            Else
                mPIVI = mTRABAJADOR.SueldoIntegrado * (vgDIAS + vgVAC + vgPEND) * (mCVI / 100)
            End If


            ' PROIV and PROCV receive the two capped parts on their own, and PIMSP sums all eight
            ' parts. So PIMSP already includes the values in PROIV and PROCV.
            mCONCEPTOS("PROIV").Total = mPIVST
            mCONCEPTOS("PROCV").Total = mPIVI
            mCONCEPTOS("PIMSP").Total = mPCFP + mPCPP + mPPDP + mPCRPP + mPRT + mPIVST + mPGUARD + mPIVI

        Catch exc As Exception
            MessageBox.Show("c_PIMSP_ProvisionImss : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Infonavit provision is the captured value by the Cap1..Cap3 priority. Otherwise it is 5%
    ''' of SueldoIntegrado over the paid days DVIG + DICG + DVAC + DPEND.
    ''' </summary>
    Function c_PINFP_ProvisionInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim lcConcepto As CLS_CONCEPTO
                lcConcepto = mCONCEPTOS("PINFP")
                Dim vgDIAS, vgVAC, vgPEND As Integer
                vgDIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
                vgVAC = mCONCEPTOS("DVAC").Total
                vgPEND = mCONCEPTOS("DPEND").Total
                Dim vgINCAP, vgINCMA, vgINCRT, vgAUSENTISMO As Integer
                vgINCAP = mCONCEPTOS("DINCAP").Total
                vgINCMA = mCONCEPTOS("DIASM").Total
                vgINCRT = mCONCEPTOS("DIAST").Total
                vgAUSENTISMO = mCONCEPTOS("DAUS").Total
                If lcConcepto.Capturado Then
                    If lcConcepto.Cap1 <> 0 Then
                        lcConcepto.Total = lcConcepto.Cap1
                    Else
                        If lcConcepto.Cap2 <> 0 Then
                            lcConcepto.Total = lcConcepto.Cap2
                        Else
                            If lcConcepto.Cap3 <> 0 Then
                                lcConcepto.Total = lcConcepto.Cap3
                            Else
                                lcConcepto.Total = 0
                            End If
                        End If
                    End If
                Else
                    ' For example, a SueldoIntegrado of 400 over 15 paid days gives 400 × 15 ×
                    ' 0.05 = 300.
                    lcConcepto.Total = mTRABAJADOR.SueldoIntegrado * (vgDIAS + vgVAC + vgPEND) * 0.05
                End If
            End With

        Catch exc As Exception
            MessageBox.Show("c_PINFP_ProvisionInfonavit : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Accrues the year-end bonus for this period. The bonus days for the worker's type and
    ''' seniority are spread over 365 days and applied to the paid days at SueldoDiario. The result
    ''' goes to PROAG unless a value was captured.
    ''' </summary>
    Function c_PROAG_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lcConcepto As CLS_CONCEPTO
            lcConcepto = mCONCEPTOS("PROAG")
            Dim vgDIAS, vgVAC, vgPEND As Integer
            vgDIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            vgVAC = mCONCEPTOS("DVAC").Total
            vgPEND = mCONCEPTOS("DPEND").Total
            Dim vgINCAP, vgINCMA, vgINCRT, vgAUSENTISMO As Integer
            vgINCAP = mCONCEPTOS("DINCAP").Total
            vgINCMA = mCONCEPTOS("DIASM").Total
            vgINCRT = mCONCEPTOS("DIAST").Total
            vgAUSENTISMO = mCONCEPTOS("DAUS").Total
            If lcConcepto.Capturado Then
                If lcConcepto.Cap1 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap1
                Else
                    If lcConcepto.Cap2 <> 0 Then
                        lcConcepto.Total = lcConcepto.Cap2
                    Else
                        If lcConcepto.Cap3 <> 0 Then
                            lcConcepto.Total = lcConcepto.Cap3
                        Else
                            lcConcepto.Total = 0
                        End If
                    End If
                End If
            Else
                Dim vnAntiguedad As Integer
                ' DateDiff by Year counts calendar-year boundaries crossed, not completed years, so
                ' one is taken off when the anniversary is not yet reached. A hire in December with
                ' a period end the next January gives 1. The "+ 1"
                ' makes the first year of service look up antiguedad 1.
                vnAntiguedad = DateDiff(Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' The vnAntiguedad > 1 test keeps the first year at 1. A hire and period end in
                ' the same calendar year give 0 + 1 = 1, which is never reduced to 0.
                If vnAntiguedad > 1 AndAlso DateAdd(Year, vnAntiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then vnAntiguedad = vnAntiguedad - 1
                Dim vdrRows() As DataRow
                Dim acumular As Double
                ' The lookup matches on the trimmed TipoTrabajador and the computed seniority.
                ' Only the first matching row is used.
                vdrRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vnAntiguedad & "'")
                If vdrRows.Length > 0 Then 
                    ' For example, 15 bonus days, 15 paid days and a SueldoDiario of 200 give 15 /
                    ' 365 × 15 × 200 ≈ 123.29.
                    acumular = CInt(vdrRows(0)("dias_aguinaldo")) / 365 * (vgDIAS + vgVAC + vgPEND)  * (mTRABAJADOR.SueldoDiario)
                End If

                ' When no integration row matches, acumular is still 0, so the Total is set to 0.
                lcConcepto.Total = acumular
            End If
        Catch exc As Exception
            MessageBox.Show("c_PROAG_ProvisionAguinaldo : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the same seniority lookup and formula as PROAG but writes the result to AGUI. A change
    ''' to one method's formula has to be made in the other as well to keep the two amounts equal.
    ''' </summary>
    Function c_AGUI_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lcConcepto As CLS_CONCEPTO
            lcConcepto = mCONCEPTOS("AGUI")
            Dim vgDIAS, vgVAC, vgPEND As Integer
            vgDIAS = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            vgVAC = mCONCEPTOS("DVAC").Total
            vgPEND = mCONCEPTOS("DPEND").Total
            Dim vgINCAP, vgINCMA, vgINCRT, vgAUSENTISMO As Integer
            vgINCAP = mCONCEPTOS("DINCAP").Total
            vgINCMA = mCONCEPTOS("DIASM").Total
            vgINCRT = mCONCEPTOS("DIAST").Total
            vgAUSENTISMO = mCONCEPTOS("DAUS").Total
            If lcConcepto.Capturado Then
                If lcConcepto.Cap1 <> 0 Then
                    lcConcepto.Total = lcConcepto.Cap1
                Else
                    If lcConcepto.Cap2 <> 0 Then
                        lcConcepto.Total = lcConcepto.Cap2
                    Else
                        If lcConcepto.Cap3 <> 0 Then
                            lcConcepto.Total = lcConcepto.Cap3
                        Else
                            lcConcepto.Total = 0
                        End If
                    End If
                End If
            Else
                Dim vnAntiguedad As Integer
                ' For example, a hire in June and a period end in March three calendar years
                ' later: DateDiff gives 3, plus 1 is 4. Adding 3 years lands in June, after the
                ' end, so the line below lowers it to 3.
                vnAntiguedad = DateDiff(Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                If vnAntiguedad > 1 AndAlso DateAdd(Year, vnAntiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then vnAntiguedad = vnAntiguedad - 1
                Dim vdrRows() As DataRow
                Dim acumular As Double
                vdrRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vnAntiguedad & "'")
                If vdrRows.Length > 0 Then
                    ' CInt rounds the bonus-day column to a whole number before it is divided by
                    ' 365, so the division is in floating point.
                    acumular = CInt(vdrRows(0)("dias_aguinaldo")) / 365 * (vgDIAS + vgVAC + vgPEND) * (mTRABAJADOR.SueldoDiario)
                End If

                lcConcepto.Total = acumular
            End If
        Catch exc As Exception
            MessageBox.Show("c_AGUI_ProvisionAguinaldo : " & exc.Message)
        End Try
    End Function

End Class
