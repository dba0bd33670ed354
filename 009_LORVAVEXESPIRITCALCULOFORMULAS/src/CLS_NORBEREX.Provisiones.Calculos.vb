' Computes payroll provisions for one worker in one period: IMSS quotas, INFONAVIT, aguinaldo,
' vacations, vacation premium and a seniority-based BAPS amount. Each method takes the worker, the
' period and the concept collection. It reads day counts from day concepts such as DVIG, DICG,
' DVAC and DPEND and writes its result into the Total of its own concept. The function value
' itself is never assigned. A concept flagged Capturado keeps a manually captured amount instead
' of the formula. The day concepts and the rate tables in MOD_TABLAS must already be filled, and
' any exception is shown in a message box rather than passed to the caller.
Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_LOGIC
Imports LORVAVEX.ESPIRIT.MOD_RPT
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_PROC_EDICION

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Fills PIMSP with the sum of seven IMSS branches. It also fills PIPRCV and PROCV with the
    ''' same PROCV amount and PROIV with the invalidity amount. If the worker had a salary change in
    ''' the period, the days are split between the previous and the current integrated salary.
    ''' Otherwise every day uses the current integrated salary. The PIPRCV, PROIV and PROCV concepts
    ''' must exist in the collection even though only PIMSP is checked for Capturado.
    ''' </summary>
    Public Function c_PIMSP_ProvisionImss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_CONCEPTO
            ' The base daily amount is the UMA when the PIMSP concept is marked AplicaUma = "SI",
            ' and the minimum wage otherwise; every branch below scales from it.
            Dim SMZ As Double = IIf(lCONCEPTOS("PIMSP").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' With SMZ = 100, credito = 2500 and ExDoble1 = 300. A salary at or above credito
            ' switches invalidity and PROCV to SMZ * pivst; a salary above ExDoble1 produces the
            ' excess quota.
            Dim credito As Double = SMZ * 25
            Dim ExDoble1 As Double = SMZ * 3

            Dim rTBL_PREG As DataRow()
            Dim rTBL_TOT As DataRow

            'Porcentajes de cuotas IMSS vigentes
            Dim pcfp As Double
            Dim pcpp As Double
            Dim ppdp As Double
            Dim pcrpp As Double
            Dim pivp As Double
            Dim pguard As Double
            Dim pivst As Double
            Dim pcvp As Double
            Dim pAPINF As Double

            ' Rows dated up to the current moment are sorted newest first, so index 0 below is the
            ' rate set currently in force. The filter embeds Now as text, so the comparison
            ' depends on how the DataTable parses that string.
            rTBL_PREG = LORVAVEX.ESPIRIT.MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

            lCONCEPTO = mCONCEPTOS("PIMSP")
            ' A captured amount takes the first non-zero of Cap1, Cap2, Cap3 in that order, or 0
            ' if all are zero. In that case PIPRCV, PROIV and PROCV are left untouched.
            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else
                ' With no rate row every percentage stays 0, so every branch except work risk
                ' comes out as 0.
                If rTBL_PREG.Length > 0 Then
                    rTBL_TOT = rTBL_PREG(0)
                    pcfp = rTBL_TOT("cfp")
                    pcpp = rTBL_TOT("cpp")
                    ppdp = rTBL_TOT("pdp")
                    pcrpp = rTBL_TOT("crpp")
                    pivp = rTBL_TOT("ivp")
                    pguard = rTBL_TOT("guard")
                    pivst = rTBL_TOT("ivst")
                    Dim pretiro As Double = IIf(Not IsDBNull(rTBL_TOT("retiro")), rTBL_TOT("retiro"), 0)
                    pcvp = IIf(Not IsDBNull(rTBL_TOT("cvp")), rTBL_TOT("cvp"), 0)
                    pAPINF = IIf(Not IsDBNull(rTBL_TOT("APINF")), rTBL_TOT("APINF"), 0)
                End If

                ' DVIG here already includes DICG days, so later sums must not add DICG again.
                Dim DVIG As Integer = lCONCEPTOS("DVIG").Total + lCONCEPTOS("DICG").Total '------------------------------------------Dias Laborados antes de incapacidad
                Dim DVAC As Integer = lCONCEPTOS("DVAC").Total '----------------------------------------------------------------Dias de Vacaciones 
                Dim DPEND As Integer = lCONCEPTOS("DPEND").Total '---------------------------------------------------------------Se toma en cuenta en vacaciones cuando el usuario lo solicita
                Dim DINCAP As Integer = lCONCEPTOS("DINCAP").Total '------------------------------------------------------------Dias de Pendientes por dia trabajado
                Dim DIASM As Integer = lCONCEPTOS("DIASM").Total '---------------------------------------------------------------Dias de Maternidad
                Dim DIAST As Integer = lCONCEPTOS("DIAST").Total '---------------------------------------------------------------Dias de Maternidad con sueldo
                Dim DAUS As Integer = lCONCEPTOS("DAUS").Total '-----------------------------------------------------------------Dias de Ausencias por permiso de faltas, ausencias, suspenciones 
                Dim DIPE As Integer = lCONCEPTOS("DIPE").Total '-----------------------------------------------------------------Dias de permiso con goce
                Dim DAUSI As Integer = lCONCEPTOS("DAUS").Total
                Dim DINCAPI As Integer = lCONCEPTOS("DINCAP").Total

                Dim riesgo As Double
                ' rTBL_PREG is reused for the employer registration lookup. Only the first row
                ' matching the worker key is used, and a worker with no row gets a work-risk rate
                ' of 0.
                rTBL_PREG = LORVAVEX.ESPIRIT.MOD_TABLAS.gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")

                If rTBL_PREG.Length > 0 Then
                    rTBL_TOT = rTBL_PREG(0)
                    riesgo = rTBL_TOT("RIESGO_TRABAJO")
                Else
                    riesgo = 0
                End If

                Dim DiasInc As Double
                ' When concept 50 is captured, the base days are the worker's DiasTrabajados minus
                ' vacation days. Otherwise they are DVIG plus DICG minus the worker's incapacity
                ' days. DiasInc is only used in the salary-change branch.
                If lCONCEPTOS("50").Capturado Then
                    DiasInc = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total
                Else
                    DiasInc = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total - mTRABAJADOR.DiasIncapacidad
                End If

                Dim cfp As Double
                Dim ccp As Double
                Dim pdp As Double
                Dim crpp As Double
                Dim rt As Double
                Dim ivp As Double
                Dim guarderia As Double
                Dim PROCV As Double
                Dim APINF As Double

                ' A salary movement inside the period's dates selects the split calculation. Days
                ' before the movement are charged at the previous integrated salary, and the
                ' DiasMovimiento days at the current one.
                If lTRABAJADOR.MovimientoEnPeriodoActual(lTRABAJADOR, lPERIODO.FechaInicial, lPERIODO.FechaFinal) Then

                    'Dias trabajados con sueldo integrado anterior
                    Dim DiasInc1 As Double
                    Dim DiasInc2 As Double

                    ' Example: DiasInc 15 and DiasMovimiento 5 give 10 days at the previous salary
                    ' plus all vacation, pending, incapacity and maternity days, then 5 days at
                    ' the current salary. DiasMovimiento greater than DiasInc makes DiasInc1
                    ' negative.
                    DiasInc1 = DiasInc - lTRABAJADOR.DiasMovimiento
                    DiasInc2 = lTRABAJADOR.DiasMovimiento
                    Dim SalarioIntegradoAnterior As Double = lTRABAJADOR.SalarioIntegradoAnterior

                    '-----------------------------------------------------------------------------------------Provision IMSS------------------------------------------
                    '1.-Enfermedad y Maternidad             Cuota Fija
                    '       Salario minimo de la zona
                    '       % Cuota Fija
                    cfp = SMZ * (DiasInc1 + DVAC + DPEND + DINCAP + DIASM + DIAST) * (pcfp / 100)
                    '2.-Enfermedad y Maternidad             Excedente  
                    '       Sueldo Integrado-Tres Salarios Minimos de la Zona
                    '       % Excedente de 3 S.M
                    If SalarioIntegradoAnterior > ExDoble1 Then
                        ' Only the part above three base amounts pays this quota. With ExDoble1
                        ' 300, salary 450, 15 days and pcpp 1.1, this gives (450 - 300) * 15 *
                        ' 0.011 = 24.75.
                        ccp = (SalarioIntegradoAnterior - ExDoble1) * (DiasInc1 + DVAC + DPEND + DINCAP + DIASM + DIAST) * (pcpp / 100)
                    Else
                        ccp = 0
                    End If
                    '3.-Prestaciones y gastos medico        Prestaciones en dinero
                    '       Sueldo Integrado
                    '       % prestaciones en dinero
                    pdp = SalarioIntegradoAnterior * (DiasInc1 + DVAC + DPEND + DINCAP + DIASM + DIAST) * (ppdp / 100)
                    '4.-Gastos medicos pensionados         Gastos medicos pensionados
                    '       Sueldo Integrado
                    '       % Gastos medicos pensionados
                    crpp = SalarioIntegradoAnterior * (DiasInc1 + DVAC + DPEND + DINCAP + DIASM + DIAST) * (pcrpp / 100)
                    '5.- Riesgo de trabajo 
                    '       Sueldo Integrado
                    '       % Riesgo de trabajo
                    rt = SalarioIntegradoAnterior * (DiasInc1 + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (riesgo / 100)
                    '6.-Invalidez y Vida 
                    '       Sueldo Integrado, topado al limite de cotizacion
                    '       % Invalidez y Vida
                    If SalarioIntegradoAnterior >= credito Then
                        ' At or above credito the salary is replaced by SMZ * pivst. With SMZ 100
                        ' and pivst 25, any salary from 2500 upward is charged as 2500 per day.
                        ivp = SMZ * pivst * (DiasInc1 + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (pivp / 100)
                    Else
                        ivp = SalarioIntegradoAnterior * (DiasInc1 + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (pivp / 100)
                    End If
                    '7.- Guarderias
                    '       Sueldo Integrado 
                    '       % Guarderias 
                    guarderia = SalarioIntegradoAnterior * (DiasInc1 + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (pguard / 100)

                    '8.- Provision por cuotas varias 
                    '       Sueldo integrado por días
                    '       % por cuotas varias
                    '9.- Amortización de Prestación Económica Ley 73 IMSS E/M En Especie
                    '       SMZ * 3
                    '       % Excedente ley 73 IMSS E/M en especie 
                    If SalarioIntegradoAnterior >= credito Then
                        ' Above the cap, PROCV counts only worked, vacation, pending, absence and
                        ' permit days. Below the cap it counts the full day set including
                        ' incapacity and maternity.
                        PROCV = SMZ * pivst * (DiasInc1 + DVAC + DPEND + DAUS + DIPE) * (pcvp / 100)
                        APINF = ExDoble1 * (DiasInc1 + DVAC + DPEND) * (pAPINF / 100)
                    Else
                        PROCV = SalarioIntegradoAnterior * (DiasInc1 + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (pcvp / 100)
                        APINF = SalarioIntegradoAnterior * (DiasInc1 + DVAC + DPEND) * (pAPINF / 100)
                    End If

                    ' PIMSP sums the seven IMSS branches, so invalidity is counted both in PIMSP
                    ' and alone in PROIV. PIPRCV and PROCV receive the same value.
                    lCONCEPTOS("PIMSP").Total = cfp + ccp + pdp + crpp + rt + ivp + guarderia
                    lCONCEPTOS("PIPRCV").Total = PROCV
                    lCONCEPTOS("PROIV").Total = ivp
                    lCONCEPTOS("PROCV").Total = PROCV

                    'Dias trabajados con sueldo integrado actual
                    Dim SalarioIntegrado As Double = lTRABAJADOR.SueldoIntegrado

                    ' The second half repeats every formula with the current integrated salary
                    ' over DiasMovimiento days only; the other day kinds are in the first half.
                    cfp = SMZ * (DiasInc2) * (pcfp / 100)
                    If SalarioIntegrado > ExDoble1 Then
                        ccp = (SalarioIntegrado - ExDoble1) * (DiasInc2) * (pcpp / 100)
                    Else
                        ccp = 0
                    End If
                    pdp = SalarioIntegrado * (DiasInc2) * (ppdp / 100)
                    crpp = SalarioIntegrado * (DiasInc2) * (pcrpp / 100)
                    rt = SalarioIntegrado * (DiasInc2) * (riesgo / 100)
                    If SalarioIntegrado >= credito Then
                        ivp = SMZ * pivst * (DiasInc2) * (pivp / 100)
                    Else
                        ivp = SalarioIntegrado * (DiasInc2) * (pivp / 100)
                    End If
                    guarderia = SalarioIntegrado * (DiasInc2) * (pguard / 100)
                    If SalarioIntegrado >= credito Then
                        PROCV = SMZ * pivst * (DiasInc2) * (pcvp / 100)
                        APINF = ExDoble1 * (DiasInc2) * (pAPINF / 100)
                    Else
                        PROCV = SalarioIntegrado * (DiasInc2) * (pcvp / 100)
                        APINF = SalarioIntegrado * (DiasInc2) * (pAPINF / 100)
                    End If

                    ' The current-salary half is added to the totals set above rather than
                    ' replacing them, so the assignment order of the two halves matters.
                    lCONCEPTOS("PIMSP").Total += cfp + ccp + pdp + crpp + rt + ivp + guarderia
                    lCONCEPTOS("PIPRCV").Total += PROCV
                    lCONCEPTOS("PROIV").Total += ivp
                    lCONCEPTOS("PROCV").Total += PROCV

                    ' Clamping happens only after both halves are summed, so a negative first
                    ' half, for example from a negative DiasInc1, can be offset by the second half
                    ' before the floor at 0 applies.
                    lCONCEPTOS("PIMSP").Total = IIf(lCONCEPTOS("PIMSP").Total < 0, 0, lCONCEPTOS("PIMSP").Total)
                    lCONCEPTOS("PIPRCV").Total = IIf(lCONCEPTOS("PIPRCV").Total < 0, 0, lCONCEPTOS("PIPRCV").Total)
                    lCONCEPTOS("PROIV").Total = IIf(lCONCEPTOS("PROIV").Total < 0, 0, lCONCEPTOS("PROIV").Total)
                    lCONCEPTOS("PROCV").Total = IIf(lCONCEPTOS("PROCV").Total < 0, 0, lCONCEPTOS("PROCV").Total)

                Else
                    ' Day sets differ by insurance branch. Fixed quota, excess, cash benefits
                    ' and pensioner medical leave out DAUS and DIPE, while work risk,
                    ' invalidity and nursery include them. The split branch above uses the
                    ' same sets in its first half.
                    cfp = SMZ * (DVIG + DVAC + DPEND + DINCAP + DIASM + DIAST) * (pcfp / 100)
                    '2.-Enfermedad y Maternidad             Excedente  
                    '       Sueldo Integrado-Tres Salarios Minimos de la Zona
                    '       % Excedente de 3 S.M
                    If mTRABAJADOR.SueldoIntegrado > ExDoble1 Then
                        ccp = (mTRABAJADOR.SueldoIntegrado - ExDoble1) * (DVIG + DVAC + DPEND + DINCAP + DIASM + DIAST) * (pcpp / 100)
                    Else
                        ccp = 0
                    End If
                    '3.-Prestaciones y gastos medico        Prestaciones en dinero
                    '       Sueldo Integrado
                    '       % prestaciones en dinero
                    pdp = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPEND + DINCAP + DIASM + DIAST) * (ppdp / 100)
                    '4.-Gastos medicos pensionados         Gastos medicos pensionados
                    '       Sueldo Integrado
                    '       % Gastos medicos pensionados
                    crpp = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPEND + DINCAP + DIASM + DIAST) * (pcrpp / 100)
                    '5.- Riesgo de trabajo 
                    '       Sueldo Integrado
                    '       % Riesgo de trabajo
                    rt = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (riesgo / 100)
                    '6.-Invalidez y Vida 
                    '       Sueldo Integrado, topado al limite de cotizacion
                    '       % Invalidez y Vida
                    If mTRABAJADOR.SueldoIntegrado >= credito Then
                        ivp = SMZ * pivst * (DVIG + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (pivp / 100)
                    Else
                        ivp = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (pivp / 100)
                    End If
                    '7.- Guarderias
                    '       Sueldo Integrado 
                    '       % Guarderias 
                    guarderia = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (pguard / 100)

                    '8.- Provision por cuotas varias 
                    '       Sueldo integrado por días
                    '       % por cuotas varias
                    '9.- Amortización de Prestación Económica Ley 73 IMSS E/M En Especie
                    '       SMZ * 3
                    '       % Excedente ley 73 IMSS E/M en especie 
                    If mTRABAJADOR.SueldoIntegrado >= credito Then
                        PROCV = SMZ * pivst * (DVIG + DVAC + DPEND + DAUS + DIPE) * (pcvp / 100)
                        APINF = ExDoble1 * (DVIG + DVAC + DPEND) * (pAPINF / 100)
                    Else
                        PROCV = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPEND + DAUS + DIPE + DINCAP + DIASM + DIAST) * (pcvp / 100)
                        APINF = mTRABAJADOR.SueldoIntegrado * (DVIG + DVAC + DPEND) * (pAPINF / 100)
                    End If

                    ' The same concept mapping and zero floor as the split branch, in a single
                    ' pass.
                    lCONCEPTOS("PIMSP").Total = cfp + ccp + pdp + crpp + rt + ivp + guarderia
                    lCONCEPTOS("PIPRCV").Total = PROCV
                    lCONCEPTOS("PROIV").Total = ivp
                    lCONCEPTOS("PROCV").Total = PROCV

                    lCONCEPTOS("PIMSP").Total = IIf(lCONCEPTOS("PIMSP").Total < 0, 0, lCONCEPTOS("PIMSP").Total)
                    lCONCEPTOS("PIPRCV").Total = IIf(lCONCEPTOS("PIPRCV").Total < 0, 0, lCONCEPTOS("PIPRCV").Total)
                    lCONCEPTOS("PROIV").Total = IIf(lCONCEPTOS("PROIV").Total < 0, 0, lCONCEPTOS("PROIV").Total)
                    lCONCEPTOS("PROCV").Total = IIf(lCONCEPTOS("PROCV").Total < 0, 0, lCONCEPTOS("PROCV").Total)
                End If
            End If

            Exit Function

        Catch ex As Exception
            ' On any exception the totals already assigned keep their partial values, and the
            ' caller only sees the message box.
            MessageBox.Show("c_PIMSP_ProvisionImss : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills PINFP as 0.05 times integrated salary times days. Manual capture follows the same
    ''' Cap1, Cap2, Cap3 priority as the IMSS provision, and a salary change inside the period
    ''' splits the days between the previous and the current salary.
    ''' </summary>
    Public Function c_PINFP_ProvisionInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim lPERIODO As CLS_PERIODO = mPERIODO
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("PINFP")

            Dim DVIG As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total '------------------------------------------Dias Laborados antes de incapacidad
            Dim DVAC As Integer = mCONCEPTOS("DVAC").Total '----------------------------------------------------------------Dias de Vacaciones 
            Dim DPEND As Integer = mCONCEPTOS("DPEND").Total '---------------------------------------------------------------Se toma en cuenta en vacaciones cuando el usuario lo solicita
            Dim DINCAP As Integer = mCONCEPTOS("DINCAP").Total '------------------------------------------------------------Dias de Pendientes por dia trabajado
            Dim DIASM As Integer = mCONCEPTOS("DIASM").Total '---------------------------------------------------------------Dias de Maternidad
            Dim DIAST As Integer = mCONCEPTOS("DIAST").Total '---------------------------------------------------------------Dias de Maternidad con sueldo
            ' Unlike the IMSS provision, DAUS here already includes DIPE permit days.
            Dim DAUS As Integer = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total '-----------------------------------------------------------------Dias de Ausencias por permiso de faltas, ausencias, suspenciones 

            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else
                Dim DiasInc As Double
                ' Without captured concept 50, the base days add absence and permit days to DVIG
                ' and DICG and do not subtract incapacity days, unlike the IMSS provision.
                If lCONCEPTOS("50").Capturado Then
                    DiasInc = lTRABAJADOR.DiasTrabajados - lCONCEPTOS("DVAC").Total
                Else
                    DiasInc = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + DAUS
                End If
                If lTRABAJADOR.MovimientoEnPeriodoActual(lTRABAJADOR, lPERIODO.FechaInicial, lPERIODO.FechaFinal) Then

                    Dim SueldoIntegrado As Double
                    Dim DiasInc1 As Double
                    Dim DiasInc3 As Double
                    Dim SalarioIntegradoAnterior As Double

                    ' Example: DiasInc 15 and DiasMovimiento 5 give 10 days plus pending days at
                    ' the previous salary. The 5 movement days plus vacation days are charged at
                    ' the current salary.
                    DiasInc1 = DiasInc - lTRABAJADOR.DiasMovimiento
                    DiasInc3 = lTRABAJADOR.DiasMovimiento
                    SalarioIntegradoAnterior = lTRABAJADOR.SalarioIntegradoAnterior
                    ' Pending days go with the previous salary here, while vacation days are added
                    ' in the next step at the current salary.
                    lCONCEPTO.Total = SalarioIntegradoAnterior * (DiasInc1 + DPEND) * 0.05

                    SueldoIntegrado = lTRABAJADOR.SueldoIntegrado
                    lCONCEPTO.Total += SueldoIntegrado * (DiasInc3 + DVAC) * 0.05

                Else
                    ' Example: salary 400, DiasInc 15 and no vacation or pending days give 400 *
                    ' 15 * 0.05 = 300.
                    lCONCEPTO.Total = mTRABAJADOR.SueldoIntegrado * (DiasInc + DVAC + DPEND) * 0.05
                End If
                ' A negative result, possible when DiasInc1 is negative, is floored at 0.
                lCONCEPTO.Total = IIf(lCONCEPTO.Total < 0, 0, lCONCEPTO.Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_PINFP_ProvisionInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills PROAG with a daily aguinaldo accrual. The yearly aguinaldo days are looked up by
    ''' worker type and seniority, prorated over 365 and applied to the period's valid, vacation and
    ''' pending days at the daily salary.
    ''' </summary>
    Public Function c_PROAG_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Dim Provision As Double


        Try

            lCONCEPTO = mCONCEPTOS("PROAG")

            Dim DVIG As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total '------------------------------------------Dias Laborados antes de incapacidad
            Dim DVAC As Integer = mCONCEPTOS("DVAC").Total '----------------------------------------------------------------Dias de Vacaciones 
            Dim DPEND As Integer = mCONCEPTOS("DPEND").Total '---------------------------------------------------------------Se toma en cuenta en vacaciones cuando el usuario lo solicita
            Dim DINCAP As Integer = mCONCEPTOS("DINCAP").Total '------------------------------------------------------------Dias de Pendientes por dia trabajado
            Dim DIASM As Integer = mCONCEPTOS("DIASM").Total '---------------------------------------------------------------Dias de Maternidad
            Dim DIAST As Integer = mCONCEPTOS("DIAST").Total '---------------------------------------------------------------Dias de Maternidad con sueldo
            Dim DAUS As Integer = mCONCEPTOS("DAUS").Total '-----------------------------------------------------------------Dias de Ausencias por permiso de faltas, ausencias, suspenciones 
            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else
                Dim rTBL_PREG As DataRow()
                Dim DiasAguinaldo As Integer
                Dim Antiguedad As Integer
                ' DateDiff by year counts calendar-year boundaries crossed, not full years. The +1
                ' makes a worker in the hiring year seniority 1, and a hire in the last month of
                ' one year with a period ending early the next year already gets 2.
                Antiguedad = DateDiff(DateInterval.Year, (mTRABAJADOR.FechaIngreso), (mPERIODO.FechaFinal)) + 1
                ' Seniority is compared as a quoted string against the antiguedad column. A worker
                ' type or seniority with no row leaves Provision at its default 0.
                rTBL_PREG = LORVAVEX.ESPIRIT.MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If rTBL_PREG.Length > 0 Then
                    DiasAguinaldo = rTBL_PREG(0)("dias_aguinaldo")
                    ' The / operator is floating-point, so 15 / 365 is not truncated. Example: 15
                    ' days, 15 period days and SueldoDiario 300 give 15 / 365 * 15 * 300 ≈ 184.93.
                    Provision = DiasAguinaldo / 365 * (DVIG + DVAC + DPEND) * mTRABAJADOR.SueldoDiario
                End If
                ' No zero floor is applied here, unlike AGUI, PVAC and PROPV.
                lCONCEPTO.Total = Provision
            End If
            Exit Function

        Catch ex As Exception
            MessageBox.Show("c_PROAG_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills BAPS with a fixed fraction of the daily salary per valid, vacation and pending day,
    ''' but only for workers with at least three years of seniority.
    ''' </summary>
    Public Function c_BAPS_ProvisionBAPS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO

        Try

            Dim Sobres As Double = 0

            lCONCEPTO = mCONCEPTOS("BAPS")

            Dim DVIG As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total '------------------------------------------Dias Laborados antes de incapacidad
            Dim DVAC As Integer = mCONCEPTOS("DVAC").Total '----------------------------------------------------------------Dias de Vacaciones 
            Dim DPEND As Integer = mCONCEPTOS("DPEND").Total '---------------------------------------------------------------Se toma en cuenta en vacaciones cuando el usuario lo solicita
            If lCONCEPTO.Capturado Then
                ' A captured BAPS takes Cap1 as is, even when it is zero. Cap2 and Cap3 are not
                ' consulted here.
                lCONCEPTO.Total = lCONCEPTO.Cap1
            Else
                Dim Antiguedad As Integer
                ' No +1 here, unlike the table-based provisions, so this is the raw count of
                ' calendar-year boundaries since hiring.
                Antiguedad = DateDiff(DateInterval.Year, (mTRABAJADOR.FechaIngreso), (mPERIODO.FechaFinal))

                ' Below 3 years Sobres stays at its initial 0, so BAPS ends as 0.
                If Antiguedad >= 3 Then
                    Sobres = 0.0410958904109589 * (DVIG + DVAC + DPEND) * mTRABAJADOR.SueldoDiario
                End If
                ' The floor only matters when day counts or salary are negative, because the
                ' factor is positive.
                lCONCEPTO.Total = Sobres

                lCONCEPTO.Total = IIf(lCONCEPTO.Total < 0, 0, lCONCEPTO.Total)
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("c_BAPS_ProvisionBAPS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills AGUI with the same aguinaldo formula and seniority lookup as PROAG, plus a zero floor
    ''' on the result.
    ''' </summary>
    Public Function c_AGUI_ProvisionAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Dim Provision As Double


        Try

            lCONCEPTO = mCONCEPTOS("AGUI")

            Dim DVIG As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total '------------------------------------------Dias Laborados antes de incapacidad
            Dim DVAC As Integer = mCONCEPTOS("DVAC").Total '----------------------------------------------------------------Dias de Vacaciones 
            Dim DPEND As Integer = mCONCEPTOS("DPEND").Total '---------------------------------------------------------------Se toma en cuenta en vacaciones cuando el usuario lo solicita
            Dim DINCAP As Integer = mCONCEPTOS("DINCAP").Total '------------------------------------------------------------Dias de Pendientes por dia trabajado
            Dim DIASM As Integer = mCONCEPTOS("DIASM").Total '---------------------------------------------------------------Dias de Maternidad
            Dim DIAST As Integer = mCONCEPTOS("DIAST").Total '---------------------------------------------------------------Dias de Maternidad con sueldo
            Dim DAUS As Integer = mCONCEPTOS("DAUS").Total '-----------------------------------------------------------------Dias de Ausencias por permiso de faltas, ausencias, suspenciones 
            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else
                Dim rTBL_PREG As DataRow()
                Dim DiasAguinaldo As Integer
                Dim Antiguedad As Integer
                Antiguedad = DateDiff(DateInterval.Year, (mTRABAJADOR.FechaIngreso), (mPERIODO.FechaFinal)) + 1
                rTBL_PREG = LORVAVEX.ESPIRIT.MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If rTBL_PREG.Length > 0 Then
                    DiasAguinaldo = rTBL_PREG(0)("dias_aguinaldo")
                    ' The table's dias_aguinaldo is prorated per calendar day and multiplied by
                    ' DVIG plus DICG, DVAC and DPEND days at the daily salary.
                    Provision = DiasAguinaldo / 365 * (DVIG + DVAC + DPEND) * mTRABAJADOR.SueldoDiario
                End If
                lCONCEPTO.Total = Provision
                ' A missing table row already yields 0, so the floor only changes negative day or
                ' salary inputs.
                lCONCEPTO.Total = IIf(lCONCEPTO.Total < 0, 0, lCONCEPTO.Total)
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("c_AGUI_ProvisionAguinaldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills PVAC by prorating the table's yearly vacation days over 365 and applying them to the
    ''' period's valid, vacation and pending days at the daily salary.
    ''' </summary>
    Public Function c_PVAC_ProvisionVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Dim Provision As Double


        Try

            lCONCEPTO = mCONCEPTOS("PVAC")

            Dim DVIG As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total '------------------------------------------Dias Laborados antes de incapacidad
            Dim DVAC As Integer = mCONCEPTOS("DVAC").Total '----------------------------------------------------------------Dias de Vacaciones 
            Dim DPEND As Integer = mCONCEPTOS("DPEND").Total '---------------------------------------------------------------Se toma en cuenta en vacaciones cuando el usuario lo solicita
            Dim DINCAP As Integer = mCONCEPTOS("DINCAP").Total '------------------------------------------------------------Dias de Pendientes por dia trabajado
            Dim DIASM As Integer = mCONCEPTOS("DIASM").Total '---------------------------------------------------------------Dias de Maternidad
            Dim DIAST As Integer = mCONCEPTOS("DIAST").Total '---------------------------------------------------------------Dias de Maternidad con sueldo
            Dim DAUS As Integer = mCONCEPTOS("DAUS").Total '-----------------------------------------------------------------Dias de Ausencias por permiso de faltas, ausencias, suspenciones 
            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else
                Dim rTBL_PREG As DataRow()
                Dim DiasVacaciones As Integer
                Dim Antiguedad As Integer
                Antiguedad = DateDiff(DateInterval.Year, (mTRABAJADOR.FechaIngreso), (mPERIODO.FechaFinal)) + 1
                rTBL_PREG = LORVAVEX.ESPIRIT.MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If rTBL_PREG.Length > 0 Then
                    DiasVacaciones = rTBL_PREG(0)("dias_vacaciones")
                    ' Example: 12 vacation days, 15 period days and SueldoDiario 300 give 12 / 365
                    ' * 15 * 300 ≈ 147.95.
                    Provision = DiasVacaciones / 365 * (DVIG + DVAC + DPEND) * mTRABAJADOR.SueldoDiario
                End If
                lCONCEPTO.Total = Provision
                lCONCEPTO.Total = IIf(lCONCEPTO.Total < 0, 0, lCONCEPTO.Total)
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("c_PVAC_ProvisionVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills PROPV as the vacation provision scaled by the premium percentage. Both values come
    ''' from the same integration-type row chosen by worker type and seniority.
    ''' </summary>
    Public Function c_PROPV_ProvisionPrimaVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lCONCEPTO As CLS_CONCEPTO
        Dim Provision As Double


        Try

            lCONCEPTO = mCONCEPTOS("PROPV")

            Dim DVIG As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total '------------------------------------------Dias Laborados antes de incapacidad
            Dim DVAC As Integer = mCONCEPTOS("DVAC").Total '----------------------------------------------------------------Dias de Vacaciones 
            Dim DPEND As Integer = mCONCEPTOS("DPEND").Total '---------------------------------------------------------------Se toma en cuenta en vacaciones cuando el usuario lo solicita
            Dim DINCAP As Integer = mCONCEPTOS("DINCAP").Total '------------------------------------------------------------Dias de Pendientes por dia trabajado
            Dim DIASM As Integer = mCONCEPTOS("DIASM").Total '---------------------------------------------------------------Dias de Maternidad
            Dim DIAST As Integer = mCONCEPTOS("DIAST").Total '---------------------------------------------------------------Dias de Maternidad con sueldo
            Dim DAUS As Integer = mCONCEPTOS("DAUS").Total '-----------------------------------------------------------------Dias de Ausencias por permiso de faltas, ausencias, suspenciones 
            If lCONCEPTO.Capturado Then
                If lCONCEPTO.Cap1 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap1
                ElseIf lCONCEPTO.Cap2 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap2
                ElseIf lCONCEPTO.Cap3 <> 0 Then
                    lCONCEPTO.Total = lCONCEPTO.Cap3
                Else
                    lCONCEPTO.Total = 0
                End If
            Else
                Dim rTBL_PREG As DataRow()
                Dim DiasVacaciones As Integer
                Dim PorcPrimaVac As Double
                Dim Antiguedad As Integer
                Antiguedad = DateDiff(DateInterval.Year, (mTRABAJADOR.FechaIngreso), (mPERIODO.FechaFinal)) + 1
                rTBL_PREG = LORVAVEX.ESPIRIT.MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
                If rTBL_PREG.Length > 0 Then
                    DiasVacaciones = rTBL_PREG(0)("dias_vacaciones")
                    ' porcentaje_prima is stored as a whole percentage and divided by 100 below.
                    PorcPrimaVac = rTBL_PREG(0)("porcentaje_prima")
                    ' Example: 12 vacation days, 15 period days, SueldoDiario 300 and a 25 percent
                    ' premium give 12 / 365 * 15 * 300 * 0.25 ≈ 36.99.
                    Provision = (DiasVacaciones) / 365 * (DVIG + DVAC + DPEND) * mTRABAJADOR.SueldoDiario * (PorcPrimaVac / 100)
                End If
                lCONCEPTO.Total = Provision
                lCONCEPTO.Total = IIf(lCONCEPTO.Total < 0, 0, lCONCEPTO.Total)
            End If

            Exit Function

        Catch ex As Exception
            MessageBox.Show("c_PROPV_ProvisionPrimaVacaciones : " & ex.Message)
        End Try
    End Function
End Class
