#Region "Imports"
Imports System
Imports System.Data
Imports System.Math
Imports System.Windows.Forms
Imports MINETRA_DOCTOS
#End Region

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO

    '' FORMULAS   Funcion para el cálculo de la Fórmula DNETO   
    '' FORMULAS   : DNETO                                       
    '' FORMULAS   : "DNETO = D.NETOS"                           
    Public Function c_DNETO_DiasNetos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("DNETO")
                '' CAP
                If .Capturado Then
                    ' A captured value wins in the order Cap1, Cap2, Cap3. The first non-zero
                    ' one is used, and when all three are zero the total is 0.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 and Cap2 are overwritten on every computed run so that the parts of
                    ' the total can be seen. With DVIG 15, DAUS 1 and DINCAP 2 (the other
                    ' absences 0), Cap1 is 12. With DPEND 1, Cap2 is 1. With DICG 0 and DVAC
                    ' 2, the total is 15.
                    mCONCEPTOS("DNETO").Cap1 = mCONCEPTOS("DVIG").Total - (mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total)
                    mCONCEPTOS("DNETO").Cap2 = mCONCEPTOS("DPEND").Total
                    mCONCEPTOS("DNETO").Total = mCONCEPTOS("DNETO").Cap1 + mCONCEPTOS("DNETO").Cap2 + mCONCEPTOS("DICG").Total + mCONCEPTOS("DVAC").Total
                End If
                ' Days are not money, so the exempt and taxable parts are cleared in both
                ' branches.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            ' Errors are shown and then swallowed, so the run goes on and the concept keeps
            ' whatever was set before the failure. None of these functions assigns a return
            ' value; all results go into mCONCEPTOS.
            MessageBox.Show("c_DNETO_DiasNetos : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_PIMSP_ProvisionImss
    '' Descripción: 
    ''      Cálculo de la provisino para imss PIMSP   
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    ''' <remarks>Calculo de tipo PROVISION</remarks>
    Public Function c_PIMSP_ProvisionImss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim INCAP As Integer
            Dim DAUS As Integer
            Dim VAC As Integer
            Dim PEND As Integer
            Dim CFP As Double
            Dim CPP As Double
            Dim PDP As Double
            Dim CRPP As Double
            Dim RT As Double
            Dim PIMSSP As Double
            Dim PVS As Double
            Dim PIMSSI As Double
            Dim IVP As Double
            Dim PIVS As Double
            Dim GDRTRAB As Double
            Dim IVST As Double
            Dim APINF As Double                                                         '' VARIABLES PAPRA CALCULO PORCENTAJES CUOTAS IMSS
            Dim CVP As Double
            Dim APINFP As Double
            Dim vr As DataRow()
            Dim df As DataRow

            Dim DMED As Integer

            Dim UMA As Double
            Dim UMA25 As Double
            Dim UMA3 As Double

            With mCONCEPTOS
                ' The daily base is the UMA only when the concept's AplicaUma is exactly "SI".
                ' Otherwise the minimum wage is used. The 3 and 25 multiples are the salary
                ' thresholds used below.
                UMA = IIf(.Item("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                UMA25 = UMA * 25
                UMA3 = UMA * 3

            ''  SELECT FROM DBPORCIMSS
                vr = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                If vr.Length > 0 Then
                    df = vr(0)
                    CFP = df("cfp")                                                '' COTIZACION FIJA PATRON
                    CPP = df("cpp")
                    PDP = df("pdp")
                    CRPP = df("crpp")
                    IVP = df("ivp")                         '' PORCENTAJE DE LA CUOTA IMSS
                    GDRTRAB = df("guard")
                    IVST = df("ivst")
                    RT = IIf(Not IsDBNull(df("retiro")), df("retiro"), 0)
                    APINFP = IIf(Not IsDBNull(df("cvp")), df("cvp"), 0)
                    APINF = IIf(Not IsDBNull(df("APINF")), df("APINF"), 0)
                End If

                INCAP = .Item("DVIG").Total + .Item("DICG").Total                 '' dias natrurales + las incapcidades 
                VAC = .Item("DVAC").Total
                PEND = .Item("DPEND").Total
                Dim DDES As Integer = .Item("DINCAP").Total
                DMED = .Item("DIASM").Total
                Dim DIAT As Integer = .Item("DIAST").Total
                DAUS = .Item("DAUS").Total
            ''  imss patronal
                DAUS = .Item("DAUS").Total
                DDES = .Item("DINCAP").Total
                ' The work-risk percentage comes from the worker's employer-register row found
                ' by worker key. It replaces the value read from the rate table, and is 0 when
                ' no row matches.
                vr = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
                If vr.Length > 0 Then
                    df = vr(0)
                    RT = df("RIESGO_TRABAJO")                                       '' PORCIENTO DE RIESGO DE TRABAJO Y GUARDEIRIA
                Else
                    RT = 0
                End If

            ''  IMSS EMPRESA
                PIMSSP = UMA * (INCAP + VAC + PEND) * (CFP / 100)
                ' Only the part of the integrated salary above 3 UMA is charged. With UMA 100,
                ' salary 450, 15 days and CPP 1.1 this gives (450 - 300) * 15 * 0.011 = 24.75.
                ' At or below 3 UMA it is 0.
                If mTRABAJADOR.SueldoIntegrado > UMA3 Then
                    PVS = (mTRABAJADOR.SueldoIntegrado - UMA3) * (INCAP + VAC + PEND) * (CPP / 100)
                Else
                    PVS = 0
                End If
                ' From here PDP, CRPP, RT and GDRTRAB hold amounts instead of percentages, so
                ' each rate must be read before its own line overwrites it, and any later use
                ' of these variables gets the amount.
                PDP = mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * (PDP / 100)
                CRPP = mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * (CRPP / 100)
                RT = mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * (RT / 100)
            ''  provision Imss
                If mTRABAJADOR.SueldoIntegrado >= UMA25 Then
                    PIVS = UMA * IVST * (INCAP + VAC + PEND) * (IVP / 100)
                Else
                    PIVS = mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * (IVP / 100)
                End If
                GDRTRAB = mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * (GDRTRAB / 100)
                If mTRABAJADOR.SueldoIntegrado >= UMA25 Then
                    ' The PIMSSI rate is APINFP, which is read from the cvp column. CVP uses
                    ' the APINF column.
                    PIMSSI = UMA * IVST * (INCAP + VAC + PEND) * (APINFP / 100)
                    CVP = UMA * IVST * (INCAP + VAC + PEND) * (APINF / 100)
                Else
                    PIMSSI = mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * (APINFP / 100)
                    CVP = (mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * (APINF / 100))
                End If

                ' PROIV and PROCV keep their own parts, and the same amounts are also included
                ' in the PIMSP total.
                .Item("PROIV").Total = PIVS
                .Item("PROCV").Total = PIMSSI
                .Item("PIMSP").Total = PIMSSP + PVS + PDP + CRPP + RT + PIVS + GDRTRAB + PIMSSI
            End With
        Catch ex As Exception
            MessageBox.Show("c_PIMSP_ProvisionImss : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_PINFP_ProvisionInfonavit
    '' Descripción: 
    ''      Cálculo de la provisino para infonavit PINFP
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    ''' <remarks>Calculo de tipo PROVISION, SOLO para empresas con esta configuración</remarks>
    Public Function c_PINFP_ProvisionInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("PINFP")
                Dim INCAP As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total                 '' dias natrurales + las incapcidades 
                Dim VAC As Integer = mCONCEPTOS("DVAC").Total
                Dim PEND As Integer = mCONCEPTOS("DPEND").Total
                Dim DDES As Integer = mCONCEPTOS("DINCAP").Total
                Dim DMED As Integer = mCONCEPTOS("DIASM").Total
                Dim DIAT As Integer = mCONCEPTOS("DIAST").Total
                Dim DAUS As Integer = mCONCEPTOS("DAUS").Total

                '' CAP
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' This is 5 percent of the integrated salary over the paid days. A salary
                    ' of 450 and 15 days gives 450 * 15 * 0.05 = 337.5.
                    .Total = mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * 0.05
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_PINFP_ProvisionInfonavit : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_PROAG_ProvisionAguinaldo
    '' Descripción: 
    ''      Cálculo de la provisino para aguinaldo PROAG
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    ''' <remarks>Calculo de tipo PROVISION</remarks>
    Public Function c_PROAG_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("PROAG")
                Dim INCAP As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total                 '' dias natrurales + las incapcidades 
                Dim VAC As Integer = mCONCEPTOS("DVAC").Total
                Dim PEND As Integer = mCONCEPTOS("DPEND").Total
                Dim DDES As Integer = mCONCEPTOS("DINCAP").Total
                Dim DMED As Integer = mCONCEPTOS("DIASM").Total
                Dim DIAT As Integer = mCONCEPTOS("DIAST").Total
                Dim DAUS As Integer = mCONCEPTOS("DAUS").Total

                '' CAP
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DateDiff by year counts calendar-year boundaries, so this is the service
                    ' year number starting at 1, not completed years.
                    Dim vgAnios As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim vRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vgAnios & "'")
                    Dim vRow As DataRow
                    Dim vgDiasAguinaldo As Double
                    If vRows.Length > 0 Then
                        vRow = vRows(0)
                        ' This uses the same formula and lookup as AGUI. For 15 bonus days, 15
                        ' paid days and a daily salary of 300 the result is 184.93.
                        vgDiasAguinaldo = (CInt(vRow("dias_aguinaldo")) / 365) * (INCAP + VAC + PEND) * mTRABAJADOR.SueldoDiario
                    End If
                    .Total = vgDiasAguinaldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROAG_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_AGUI_ProvisionAguinaldo
    '' Descripción: 
    ''      Cálculo de la provisino para aguinaldo AGUI
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    ''' <remarks>Calculo de tipo PROVISION</remarks>
    Public Function c_AGUI_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("AGUI")
                Dim INCAP As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total                 '' dias natrurales + las incapcidades 
                Dim VAC As Integer = mCONCEPTOS("DVAC").Total
                Dim PEND As Integer = mCONCEPTOS("DPEND").Total
                Dim DDES As Integer = mCONCEPTOS("DINCAP").Total
                Dim DMED As Integer = mCONCEPTOS("DIASM").Total
                Dim DIAT As Integer = mCONCEPTOS("DIAST").Total
                Dim DAUS As Integer = mCONCEPTOS("DAUS").Total

                '' CAP
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The completed years, + 1, so the first year of service looks up
                    ' antiguedad 1.
                    Dim vgAnios As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' The lookup needs a row for this factor key and seniority. When none
                    ' exists, the total becomes 0 with no message.
                    Dim vRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vgAnios & "'")
                    Dim vRow As DataRow
                    Dim vgDiasAguinaldo As Double
                    If vRows.Length > 0 Then
                        vRow = vRows(0)
                        ' The yearly bonus days are prorated over 365 and paid at the daily
                        ' salary, not the integrated salary. For 15 bonus days, 15 paid days
                        ' and a daily salary of 300: 15 / 365 * 15 * 300 = 184.93. CInt rounds
                        ' a fractional table value to the nearest integer, half to even.
                        vgDiasAguinaldo = (CInt(vRow("dias_aguinaldo")) / 365) * (INCAP + VAC + PEND) * mTRABAJADOR.SueldoDiario
                    End If
                    .Total = vgDiasAguinaldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_AGUI_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_PVAC_ProvisionVacaciones
    '' Descripción: 
    ''      Cálculo de la provisino para vacaciones PVAC
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    ''' <remarks>Calculo de tipo PROVISION</remarks>
    Public Function c_PVAC_ProvisionVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("PVAC")
                Dim INCAP As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total                 '' dias natrurales + las incapcidades 
                Dim VAC As Integer = mCONCEPTOS("DVAC").Total
                Dim PEND As Integer = mCONCEPTOS("DPEND").Total
                Dim DDES As Integer = mCONCEPTOS("DINCAP").Total
                Dim DMED As Integer = mCONCEPTOS("DIASM").Total
                Dim DIAT As Integer = mCONCEPTOS("DIAST").Total
                Dim DAUS As Integer = mCONCEPTOS("DAUS").Total

                '' CAP
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim vgAnios As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim vRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vgAnios & "'")
                    Dim vRow As DataRow
                    Dim vgDiasVac As Double
                    If vRows.Length > 0 Then
                        vRow = vRows(0)
                        ' For 12 vacation days, 15 paid days and a daily salary of 300: 12 /
                        ' 365 * 15 * 300 = 147.95. When no table row matches, the total is 0.
                        vgDiasVac = (CInt(vRow("dias_vacaciones")) / 365) * (INCAP + VAC + PEND) * mTRABAJADOR.SueldoDiario
                    End If
                    .Total = vgDiasVac
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_PVAC_ProvisionVacaciones : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_PROPV_ProvisionPrimaVacaciones
    '' Descripción: 
    ''      Cálculo de la provisino para prima vacacional PROPV
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    ''' <remarks>Calculo de tipo PROVISION</remarks>
    Public Function c_PROPV_ProvisionPrimaVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("PROPV")
                Dim INCAP As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total                 '' dias natrurales + las incapcidades 
                Dim VAC As Integer = mCONCEPTOS("DVAC").Total
                Dim PEND As Integer = mCONCEPTOS("DPEND").Total
                Dim DDES As Integer = mCONCEPTOS("DINCAP").Total
                Dim DMED As Integer = mCONCEPTOS("DIASM").Total
                Dim DIAT As Integer = mCONCEPTOS("DIAST").Total
                Dim DAUS As Integer = mCONCEPTOS("DAUS").Total

                '' CAP
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    Dim vgAnios As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim vRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & vgAnios & "'")
                    Dim vRow As DataRow
                    Dim vgDiasVac As Double
                    Dim vgPctPrim As Double
                    If vRows.Length > 0 Then
                        vRow = vRows(0)
                        vgDiasVac = CInt(vRow("dias_vacaciones"))
                        vgPctPrim = vRow("porcentaje_prima")
                        ' The prorated vacation pay is scaled by the premium percentage. With
                        ' 12 days, 15 paid days, a daily salary of 300 and 25 percent this
                        ' gives 147.95 * 0.25 = 36.99.
                        vgDiasVac = (vgDiasVac / 365) * (INCAP + VAC + PEND) * mTRABAJADOR.SueldoDiario * (vgPctPrim / 100)
                    End If
                    .Total = vgDiasVac
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_PROPV_ProvisionPrimaVacaciones : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_SAR_ProvisionSAR
    '' Descripción: 
    ''      Cálculo de la provisino para SAR
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    ''' <remarks>Calculo de tipo PROVISION</remarks>
    Public Function c_SAR_ProvisionSAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("SAR")
                Dim INCAP As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total                 '' dias natrurales + las incapcidades 
                Dim VAC As Integer = mCONCEPTOS("DVAC").Total
                Dim PEND As Integer = mCONCEPTOS("DPEND").Total
                Dim DDES As Integer = mCONCEPTOS("DINCAP").Total
                Dim DMED As Integer = mCONCEPTOS("DIASM").Total
                Dim DIAT As Integer = mCONCEPTOS("DIAST").Total
                Dim DAUS As Integer = mCONCEPTOS("DAUS").Total

                '' CAP
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' This is 2 percent of the integrated salary over the paid days. A salary
                    ' of 450 and 15 days gives 135.
                    .Total = mTRABAJADOR.SueldoIntegrado * (INCAP + VAC + PEND) * 0.02
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_SAR_ProvisionSAR : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_PERC_PERCEPCIONES_
    '' Descripción: 
    ''      Cálculo de la fórmula 
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCPTO As CLS_CONCEPTO

            ' Both totals are accumulated with +=, so they must be reset first. Otherwise a
            ' second run in the same session would add onto the last result.
            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            ' This must run after every perception concept has its total, because it reads the
            ' totals as they stand now.
            For Each mCPTO In mCONCEPTOS

                ''**** PERC PERCEPCIONES 
                If mCPTO.TipoConcepto.Trim = "P" And mCPTO.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += mCPTO.Total
                End If

                ''**** NOGR NO GRAVABLE 
                If mCPTO.TipoConcepto.Trim = "P" And mCPTO.ClaseCon.Trim = "AJUSTE" Then
                    mCONCEPTOS("NOGR").Total += mCPTO.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_DEDU_DEDUCCIONES_
    '' Descripción: 
    ''      Cálculo de la fórmula 
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCPTO As CLS_CONCEPTO
            ' This is reset before summing for the same reason as PERC. It must run after all
            ' deduction concepts are computed.
            mCONCEPTOS("DEDU").Total = 0

            For Each mCPTO In mCONCEPTOS
                If mCPTO.TipoConcepto.Trim = "D" And mCPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function


    '' Nombre: 
    ''      c_CHEQ_NOMINA_ELECTRONICA_
    '' Descripción: 
    ''      Cálculo de la fórmula 
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    Public Overridable Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A captured CHEQ wins over the computed one. The final branch sets the total
                ' to 0 when no capture is non-zero.
                If .Item("CHEQ").Capturado = True Then
                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_CHEQ1_MONEDA_EXTRANJERA_
    '' Descripción: 
    ''      Cálculo de la fórmula 
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' This subtracts only concepts 51, 59, 65 and REDO, not the full DEDU
                    ' total. There is no capture override here, and other pay types leave
                    ' CHEQ1 untouched.
                    .Item("CHEQ1").Total = .Item("PERC").Total - ( _
                                         .Item("51").Total + _
                                         .Item("59").Total + _
                                         .Item("65").Total + _
                                         .Item("REDO").Total)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    '' Nombre: 
    ''      c_TOTA_NOMINA_EN_EFECTIVO_
    '' Descripción: 
    ''      Cálculo de la fórmula 
    ''' 
    ''' <param name="mTRABAJADOR">Trabajador que va a ser procesado el calculo </param>
    ''' <param name="mPERIODO">Periodo de calculo</param>
    ''' <param name="mCONCEPTOS">Colección de los conceptos del trabajador</param>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' A captured TOTA wins in the order Cap1, Cap2, Cap3, and is 0 when none is
                ' non-zero.
                If .Item("TOTA").Capturado = True Then
                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

End Class
