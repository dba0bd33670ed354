' Loads the data a payroll calculation reads into public module-level DataTables such as
' gdtTRABAJADORES, gdtFALTAS and dbMINIMOS. SetTablasCalculoGeneral loads a filtered run of many
' workers, SetTablasCalculoIndividual loads one worker for a period, and SetTablasCalculoFiniquito
' loads one worker up to FechaBaja. Each of the three calls the Set loaders in a fixed sequence.
' Most loaders open their own SqlConnection, run one stored procedure or SQL text, assign a new
' DataTable to their global and dispose everything in Finally. Several loaders share a global, so
' it holds whatever the last of them read. Errors are shown in a MessageBox and swallowed, so
' loading continues past a failed step.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Data.SqlClient
Imports LORVAVEX.PROCNASA.DataAccess

Namespace Global.LORVAVEX.ESPIRIT
''' <summary>
''' Members of a VB Module are shared and can be reached from anywhere in the project without
''' qualification. The tables below are therefore process-wide state: every loader replaces one of
''' them, and any later reader sees the most recent load.
''' </summary>
Module MOD_TABLAS

    ''' <summary>
    ''' Filled by SetTRABAJADORES, SetTRABAJADOREsPTU, SetTRABAJADOREsPTuCAPTURADO and
    ''' SetTRABAJADOrINDIVIDUAL, so whichever ran last decides its rows. Like every table here it is
    ''' Nothing until its first load, and a failed Open in its loader leaves the previous load in
    ''' place.
    ''' </summary>
    Public gdtTRABAJADORES As DataTable
    ''' <summary>
    ''' Filled by SetMOVIMIENTOS for a whole run and by SetMOVIMIENTOsIndividual for one worker, so
    ''' an individual or finiquito load replaces the rows of a general one.
    ''' </summary>
    Public gdtMOVIMIENTOS As DataTable
    Public gdtDATOsNOMINA As DataTable
    Public gdtDATOsINFONAVIT As DataTable
    Public gdtDATOsEXTRAS As DataTable
    ''' <summary>
    ''' Filled by SetAUSENTISMOSc and SetAUSENTISMOsConSueldoIndividual. The rows of the sibling
    ''' procedure sp_CAL_GetAusentismosPorFaltas_ go to gdtFALTAS instead.
    ''' </summary>
    Public gdtAUSENTISMOSc As DataTable
    ''' <summary>
    ''' Filled by SetAUSENTISMOSs (the general loader with the s suffix) and by
    ''' SetAUSENTISMOsIndividual, not by any method named after FALTAS.
    ''' </summary>
    Public gdtFALTAS As DataTable
    ''' <summary>
    ''' Filled by SetDESCANSOS and SetDESCANSOsIndividual. The general path passes the period's cut
    ''' dates; the finiquito path passes the period start up to FechaBaja.
    ''' </summary>
    Public gdtDESCANSOS As DataTable
    ''' <summary>
    ''' Filled by SetDESCANSOSANTI for a run and by SetDESCANSOSANTIByTrabajador for one worker.
    ''' SetTablasCalculoIndividual calls neither, so on that path it keeps the last rows loaded.
    ''' </summary>
    Public gdtDESCANSOSANTI As DataTable
    ''' <summary>
    ''' Filled by SetINCAPACIDADES and SetINCAPACIDADESIndividual. gdtINCAPACIDADEsFIN is a separate
    ''' table read from the same per-worker procedure.
    ''' </summary>
    Public gdtINCAPACIDADES As DataTable
    Public gdtINCAPACIDADESANTI As DataTable
    ''' <summary>
    ''' Three loaders write here: SetDATOsANTERIORES (SQL text through SqlHelper),
    ''' SetDATOsANTERIORES2 (a stored procedure on the CONN_STRING_SIST connection) and
    ''' SetDATOsANTERIOREsIndividual. Their columns come from different queries, so readers see
    ''' whatever shape the last one produced.
    ''' </summary>
    Public gdtDATOsANTERIORES As DataTable
    ''' <summary>
    ''' Written only by SetDATOsANTERIORES3, despite the 2 in its name.
    ''' </summary>
    Public gdtDATOsANTERIORES2 As DataTable
    ''' <summary>
    ''' Written only by SetDATOsMEsANTERIOR, which reads the month before the one it is given.
    ''' </summary>
    Public gdtDATOsMEsANTERIOR As DataTable
    Public gdtVACACIONES As DataTable
    ''' <summary>
    ''' Written only by SetVACACIONEsSALDOS, and of the three entry points only the finiquito path
    ''' calls it.
    ''' </summary>
    Public gdtVACACIONESSALDOS As DataTable
    Public gdtVACACIONESANTI As DataTable
    Public gdtPRIMAVACAANTI As DataTable
    Public gdtVACACIONESPERANT As DataTable
    ''' <summary>
    ''' Written by SetHISTORICoSUCURSALES from a procedure that receives no parameters.
    ''' </summary>
    Public dbTRAHISSUjoindbSUCURSALjoindbREGIPATR As DataTable
    ''' <summary>
    ''' Written by SetSALARIOsMINIMOS, keyed by date and used on the finiquito path. Also written by
    ''' SetSALARIOsMINIMOSBYCLASE, keyed by payroll type and company and used on the general and
    ''' individual paths.
    ''' </summary>
    Public dbMINIMOS As DataTable
    Public gdtPERcDEDUC As DataTable
    Public gdtTIEMPoEXTRA As DataTable
    ''' <summary>
    ''' Written by SetACUMULADOS, SetACUMULADOS2 and SetACUMULADOsIndividual. The general path uses
    ''' the period-key version; the individual and finiquito paths use the per-worker one.
    ''' </summary>
    Public gdtACUMULADOS As DataTable
    ''' <summary>
    ''' Written by SetSALDOS for a payroll type and company and by SetSALDOsIndividual for one
    ''' worker.
    ''' </summary>
    Public gdtSALDOS As DataTable
    ''' <summary>
    ''' Written by SetPERcNOMINaANTERIOR, SetPERcNOMINaANTERIORByTrabajador and
    ''' SetPERcNOMINaANTERIOrIndividual. The last two call the same procedure, one with trimmed keys
    ''' and one with the keys as given.
    ''' </summary>
    Public gdtPERcNOMINaANTERIOR As DataTable
    Public gdtFALTAsREINGRESO As DataTable
    ''' <summary>
    ''' Written only by SetINCAPACIDADEsFINIndividual.
    ''' </summary>
    Public gdtINCAPACIDADEsFIN As DataTable
    ''' <summary>
    ''' Written by SetPORCENTAJEsIMSS with every row of dbENC14.
    ''' </summary>
    Public dbPORCIMSS As DataTable
    Public dbINCAPACIDADESxTIPO As DataTable
    ''' <summary>
    ''' Written by SetREGISTROsPATRONALES, one row per worker who has a matching branch and register
    ''' row.
    ''' </summary>
    Public gdtREgPATRONALES As DataTable
    Public dbTIPOSINTEGRACION As DataTable
    Public dbCATALOGOCONCEPTOS As DataTable
    Public gdtFESTIVOS As DataTable
    ''' <summary>
    ''' Built in memory by SetDESCUENTOSiNFONAVIT rather than read from the database.
    ''' </summary>
    Public gdtDESCUENTOsINFONAVIT As DataTable
    ''' <summary>
    ''' Written by SetMAESTROSHRS only when the caller's existence check passes; otherwise it keeps
    ''' rows from an earlier load.
    ''' </summary>
    Public gdtMAESTROSHRS As DataTable

    ''' <summary>
    ''' Set only by SetTablasCalculoGeneral and read only by SetTRABAJADORES. Calling
    ''' SetTRABAJADORES on its own therefore reuses the filters of the last general run, or Nothing
    ''' if there was none.
    ''' </summary>
    Private _filtroEmpresa As String
    Private _filtroSucursal As String
    Private _filtroNomina As String

    ''' <summary>
    ''' Loads every table a whole payroll run needs and shows each step's name in LabelEstatus.
    ''' Which tables load depends on Periodo.Tipo_Periodo. FONDO DE AHORRO adds only saldos,
    ''' AGUINALDO adds only acumulados, and PTU adds acumulados, horas extra and saldos. Any other
    ''' type adds those plus Infonavit, extra data, branch history, and all the absence, rest,
    ''' disability and vacation tables. Tables a type skips are not cleared and keep whatever an
    ''' earlier load left. Usuario and SoloCambios reach only SetTRABAJADORES.
    ''' </summary>
    Public Sub SetTablasCalculoGeneral(FiltroEmpresa As String,
                                        FiltroSucursal As String,
                                        FiltroNomina As String,
                                        LabelEstatus As Label,
                                        Usuario As String,
                                        CveEmpresa As String,
                                        SoloCambios As String,
                                        Periodo As CLS_PERIODO)
        Try
            ' Dates and payroll type for every load come from this lookup by
            ' MOD_GLOBAL.g_PERIODO_ACTUAL. Only the Tipo_Periodo tests below read the Periodo
            ' argument.
            Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave(MOD_GLOBAL.g_PERIODO_ACTUAL)
            Dim msg As String = "Cargando Información "

            ' These must be stored before SetTRABAJADORES runs, because it reads the filters from
            ' the module fields, not from parameters.
            _filtroEmpresa = FiltroEmpresa
            _filtroSucursal = FiltroSucursal
            _filtroNomina = FiltroNomina

            ' The label is set before each load, and DoEvents pumps pending window messages so the
            ' new text is painted while the blocking database call runs; the same pair precedes
            ' every step below. The outer Catch reuses this label text to say which step failed.
            LabelEstatus.Text = msg & "(Trabajadores)"
            System.Windows.Forms.Application.DoEvents()
            ' TipoNomina is turned to text and trimmed for each call. CveEmpresa is trimmed here
            ' and again inside most loaders, where the second trim changes nothing.
            SetTRABAJADORES(P.TipoNomina.ToString.Trim, Usuario.Trim, CveEmpresa.Trim, SoloCambios.Trim)

            LabelEstatus.Text = msg & "(Datos Nomina)"
            System.Windows.Forms.Application.DoEvents()
            SetDATOsNOMINA(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
            LabelEstatus.Text = msg & "(Perdeduc)"
            System.Windows.Forms.Application.DoEvents()
            SetNOMINA(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)


            ' Tipo_Periodo is compared after Trim against exact text. A value spelled any other
            ' way falls into the ordinary branch below, together with regular periods.
            If Periodo.Tipo_Periodo.Trim = "FONDO DE AHORRO" Then
                LabelEstatus.Text = msg & "(Saldos)"
                System.Windows.Forms.Application.DoEvents()
                SetSALDOS(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
            End If

            ' AGUINALDO loads acumulados for the current period key, but no saldos or overtime.
            If Periodo.Tipo_Periodo.Trim = "AGUINALDO" Then
                LabelEstatus.Text = msg & "(Acumulados)"
                System.Windows.Forms.Application.DoEvents()
                SetACUMULADOS2(MOD_GLOBAL.g_PERIODO_ACTUAL, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
            End If

            ' PTU loads the same three tables that open the ordinary branch, but none of the
            ' Infonavit, extra data or branch history tables.
            If Periodo.Tipo_Periodo.Trim = "PTU" Then
                LabelEstatus.Text = msg & "(Acumulados)"
                System.Windows.Forms.Application.DoEvents()
                SetACUMULADOS2(MOD_GLOBAL.g_PERIODO_ACTUAL, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
                LabelEstatus.Text = msg & "(Horas Extras)"
                System.Windows.Forms.Application.DoEvents()
                SetHORAsEXTRA(MOD_GLOBAL.g_PERIODO_ACTUAL, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
                LabelEstatus.Text = msg & "(Saldos)"
                System.Windows.Forms.Application.DoEvents()
                SetSALDOS(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
            End If

            ' Any period type other than the three named ones is treated as an ordinary run. This
            ' And chain is repeated word for word further down, so a new special type has to be
            ' added to both tests.
            If Periodo.Tipo_Periodo.Trim <> "PTU" And Periodo.Tipo_Periodo.Trim <> "AGUINALDO" And Periodo.Tipo_Periodo.Trim <> "FONDO DE AHORRO" Then
                LabelEstatus.Text = msg & "(Acumulados)"
                System.Windows.Forms.Application.DoEvents()
                SetACUMULADOS2(MOD_GLOBAL.g_PERIODO_ACTUAL, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
                LabelEstatus.Text = msg & "(Horas Extras)"
                System.Windows.Forms.Application.DoEvents()
                SetHORAsEXTRA(MOD_GLOBAL.g_PERIODO_ACTUAL, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
                LabelEstatus.Text = msg & "(Saldos)"
                System.Windows.Forms.Application.DoEvents()
                SetSALDOS(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
                LabelEstatus.Text = msg & "(Datos Infonavit)"
                System.Windows.Forms.Application.DoEvents()
                SetDATOsINFONAVIT(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
                LabelEstatus.Text = msg & "(Datos Extras)"
                System.Windows.Forms.Application.DoEvents()
                SetDATOsEXTRAS(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
                LabelEstatus.Text = msg & "(Hist. Sucursal)"
                System.Windows.Forms.Application.DoEvents()
                ' SetHISTORICoSUCURSALES takes no arguments, so it reloads the whole branch
                ' history regardless of company or payroll type.
                SetHISTORICoSUCURSALES()
            End If

            LabelEstatus.Text = msg & "(Datos Imss)"
            System.Windows.Forms.Application.DoEvents()
            ' IMSS rates load for every period type, between the two type-dependent blocks.
            SetPORCENTAJEsIMSS()

            If Periodo.Tipo_Periodo.Trim <> "PTU" And Periodo.Tipo_Periodo.Trim <> "AGUINALDO" And Periodo.Tipo_Periodo.Trim <> "FONDO DE AHORRO" Then
                LabelEstatus.Text = msg & "(Mov. Afiliatorios)"
                System.Windows.Forms.Application.DoEvents()
                ' Movements use the plain period dates, not the cut dates that the absence loads
                ' may use.
                SetMOVIMIENTOS(P.FechaInicial, P.FechaFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Ausentismos s/goce)"
                System.Windows.Forms.Application.DoEvents()
                ' TipoCorteAusentismo "A" selects the period's cut dates as the absence window;
                ' any other value selects the period's own dates. The choice is written into
                ' gPARAMS02 rather than kept locally, so code that reads FechaFaltaInicial and
                ' FechaFaltaFinal after this run sees the same window the absence tables were
                ' loaded with.
                If gPARAMS02.TipoCorteAusentismo = "A" Then  ' Tipo de corte
                    gPARAMS02.FechaFaltaInicial = P.FechaCorteInicial ' fecha de corte.de Falta
                    gPARAMS02.FechaFaltaFinal = P.FechaCorteFinal
                Else                                                       ' P ==> Periodo
                    gPARAMS02.FechaFaltaInicial = P.FechaInicial
                    gPARAMS02.FechaFaltaFinal = P.FechaFinal
                End If

                SetAUSENTISMOSs(gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Ausentismos c/goce)"
                System.Windows.Forms.Application.DoEvents()
                ' Nothing since the previous block changes TipoCorteAusentismo or the period, so
                ' this block yields the same window again.
                If gPARAMS02.TipoCorteAusentismo = "A" Then  ' Tipo de corte
                    gPARAMS02.FechaFaltaInicial = P.FechaCorteInicial ' fecha de corte.de Falta
                    gPARAMS02.FechaFaltaFinal = P.FechaCorteFinal
                Else                                                       ' P ==> Periodo
                    gPARAMS02.FechaFaltaInicial = P.FechaInicial
                    gPARAMS02.FechaFaltaFinal = P.FechaFinal
                End If

                ' Absences from the ConGoceSueldo procedure use the same window as the rows just
                ' loaded into gdtFALTAS.
                SetAUSENTISMOSc(gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Ause. Reingresos)"
                System.Windows.Forms.Application.DoEvents()
                If gPARAMS02.TipoCorteAusentismo = "A" Then  ' Tipo de corte
                    gPARAMS02.FechaFaltaInicial = P.FechaCorteInicial ' fecha de corte.de Falta
                    gPARAMS02.FechaFaltaFinal = P.FechaCorteFinal
                Else                                                       ' P ==> Periodo
                    gPARAMS02.FechaFaltaInicial = P.FechaInicial
                    gPARAMS02.FechaFaltaFinal = P.FechaFinal
                End If
                ' Same procedure and window as SetAUSENTISMOSs above, so gdtFALTAsREINGRESO starts
                ' as a second, separate table holding the result of the same query as gdtFALTAS.
                SetFALTAsREINGRESO(gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Descansos)"
                System.Windows.Forms.Application.DoEvents()
                ' On this path rest days always use the cut dates, whatever TipoCorteAusentismo
                ' says.
                SetDESCANSOS(P.FechaCorteInicial, P.FechaCorteFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Descansos x Vacaciones)"
                System.Windows.Forms.Application.DoEvents()
                ' SetDESCANSOSANTI gets the same cut dates as SetDESCANSOS just above.
                SetDESCANSOSANTI(P.FechaCorteInicial, P.FechaCorteFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Incapacidades)"
                System.Windows.Forms.Application.DoEvents()
                ' The disability and vacation windows are read from gPARAMS02 as it already holds
                ' them; this method never assigns those fields.
                SetINCAPACIDADES(gPARAMS02.FechaIncapacidadInicial, gPARAMS02.FechaIncapacidadFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Incapacidades Anticipadas)"
                System.Windows.Forms.Application.DoEvents()
                ' SetINCAPACIDADESANTI and the three vacation loaders after SetVACACIONES take no
                ' dates, only payroll type and company.
                SetINCAPACIDADESANTI(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Vacaciones)"
                System.Windows.Forms.Application.DoEvents()
                ' Vacations use gPARAMS02's vacation window, not the absence window set above.
                SetVACACIONES(gPARAMS02.FechaVacacionesInicial, gPARAMS02.FechaVacacionesFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Vacaciones Anticipadas)"
                System.Windows.Forms.Application.DoEvents()
                SetVACACIONESANTI(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Prima Vacacional Anticipadas)"
                System.Windows.Forms.Application.DoEvents()
                SetPRIMAVACAANTI(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

                LabelEstatus.Text = msg & "(Vacaciones Anticipadas Periodo Anterior)"
                System.Windows.Forms.Application.DoEvents()
                SetVACACIONESPERANT(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
            End If

            LabelEstatus.Text = msg & "(Salario Minimo)"
            System.Windows.Forms.Application.DoEvents()
            ' On this path minimum wages load by payroll type and company; the finiquito path
            ' loads them by date instead.
            SetSALARIOsMINIMOSBYCLASE(P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

            LabelEstatus.Text = msg & "(Tipo Incapacidad)"
            System.Windows.Forms.Application.DoEvents()
            ' Disabilities by type use the cut dates for every period type, whereas
            ' gdtINCAPACIDADES loads only for ordinary periods.
            SetINCAPACIDADESxTIPO(P.FechaCorteInicial, P.FechaCorteFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

            LabelEstatus.Text = msg & "(Reg. Patronal)"
            System.Windows.Forms.Application.DoEvents()
            SetREGISTROsPATRONALES(CveEmpresa.Trim)


            LabelEstatus.Text = msg & "(Factor Integración)"
            System.Windows.Forms.Application.DoEvents()
            SetTIPOsINTEGRACION(CveEmpresa.Trim)


            LabelEstatus.Text = msg & "(PERC Nomina Ant.)"
            System.Windows.Forms.Application.DoEvents()
            ' P.TipoNomina is passed without the ToString and Trim used elsewhere, and
            ' SetPERcNOMINaANTERIOR sends it on untrimmed as ClaveNomina.
            SetPERcNOMINaANTERIOR(P.TipoNomina, P.FechaInicial, CveEmpresa.Trim)

            LabelEstatus.Text = msg & "(Festivos)"
            System.Windows.Forms.Application.DoEvents()
            SetFESTIVOS(CveEmpresa.Trim)

            LabelEstatus.Text = msg & "(Desc. Infonavit)"
            System.Windows.Forms.Application.DoEvents()
            ' The Infonavit discount grid is rebuilt in memory, so this step needs no database
            ' access.
            SetDESCUENTOSiNFONAVIT()

            ' Only the exact text SI starts the load. A failed check returns Nothing, which
            ' compares unequal to SI, so the step is skipped and gdtMAESTROSHRS keeps its earlier
            ' rows.
            If ExisteMaestroHrs(CveEmpresa.Trim, P.Clave.Trim) = "SI" Then
                LabelEstatus.Text = msg & "(Maestros Horas)"
                System.Windows.Forms.Application.DoEvents()
                ' The literal "*" goes where SetTablasCalculoIndividual passes a single worker
                ' key.
                SetMAESTROSHRS(P.TipoNomina, CveEmpresa.Trim, P.Clave.Trim, "*")
            End If

            ' This last label text is set without DoEvents, so it is painted at the next message
            ' pump.
            LabelEstatus.Text = msg & "(Iniciando calculo ....)"
        Catch ex As Exception
            MessageBox.Show(LabelEstatus.Text & " Error : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the tables for one worker and one period. ClaveTrabajador goes to the per-worker
    ''' procedures, and gPARAMS02.ClaveCompania is used where a company key is needed. There is no
    ''' Try here; each loader reports its own errors. Tables this path does not load, such as
    ''' gdtDATOsNOMINA or gdtPERcDEDUC, keep whatever an earlier load left in them.
    ''' </summary>
    Public Sub SetTablasCalculoIndividual(ClaveTrabajador As String,
                                          ClavePeriodo As String)

        ' Unlike the general loader, the period comes from the ClavePeriodo argument, not from
        ' MOD_GLOBAL.g_PERIODO_ACTUAL.
        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave(ClavePeriodo)

        System.Windows.Forms.Application.DoEvents()
        SetTRABAJADOrINDIVIDUAL(ClaveTrabajador)
        System.Windows.Forms.Application.DoEvents()
        SetMOVIMIENTOsIndividual(ClaveTrabajador, P.FechaInicial, P.FechaFinal)
        System.Windows.Forms.Application.DoEvents()
        ' Same window rule as the general path: TipoCorteAusentismo "A" means cut dates, anything
        ' else means the period dates, and the result is left in gPARAMS02.
        If gPARAMS02.TipoCorteAusentismo = "A" Then  ' Tipo de corte
            gPARAMS02.FechaFaltaInicial = P.FechaCorteInicial  ' fecha de corte de Falta
            gPARAMS02.FechaFaltaFinal = P.FechaCorteFinal
        Else                                                                           ' P ==> Periodo
            gPARAMS02.FechaFaltaInicial = P.FechaInicial
            gPARAMS02.FechaFaltaFinal = P.FechaFinal
        End If
        SetAUSENTISMOsIndividual(ClaveTrabajador, gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal)
        System.Windows.Forms.Application.DoEvents()
        ' Recomputed before the ConSueldo absences. Its inputs are unchanged, so the window is the
        ' same.
        If gPARAMS02.TipoCorteAusentismo = "A" Then  ' Tipo de corte
            gPARAMS02.FechaFaltaInicial = P.FechaCorteInicial ' fecha de corte.de Falta
            gPARAMS02.FechaFaltaFinal = P.FechaCorteFinal
        Else                                                        ' P ==> Periodo
            gPARAMS02.FechaFaltaInicial = P.FechaInicial
            gPARAMS02.FechaFaltaFinal = P.FechaFinal
        End If
        SetAUSENTISMOsConSueldoIndividual(ClaveTrabajador, gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal)
        System.Windows.Forms.Application.DoEvents()
        ' Disabilities and vacations take their windows straight from gPARAMS02, while rest days
        ' below use the period's cut dates.
        SetINCAPACIDADESIndividual(ClaveTrabajador, gPARAMS02.FechaIncapacidadInicial, gPARAMS02.FechaIncapacidadFinal)
        System.Windows.Forms.Application.DoEvents()
        SetVACACIONEsIndividual(ClaveTrabajador, gPARAMS02.FechaVacacionesInicial, gPARAMS02.FechaVacacionesFinal)
        System.Windows.Forms.Application.DoEvents()
        SetDESCANSOsIndividual(ClaveTrabajador, P.FechaCorteInicial, P.FechaCorteFinal)
        System.Windows.Forms.Application.DoEvents()
        ' Both of these loads use the absence window last written into gPARAMS02 above. So
        ' gdtINCAPACIDADEsFIN gets disabilities for the absence window, while gdtINCAPACIDADES got
        ' them for the disability window.
        SetFALTAsREINGRESoIndividual(ClaveTrabajador, gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal)
        System.Windows.Forms.Application.DoEvents()
        SetINCAPACIDADEsFINIndividual(ClaveTrabajador, gPARAMS02.FechaFaltaInicial, gPARAMS02.FechaFaltaFinal)
        System.Windows.Forms.Application.DoEvents()
        ' The month of the period start picks which monthly column SetDATOsANTERIOREsIndividual
        ' asks for.
        SetDATOsANTERIOREsIndividual(ClaveTrabajador, P.FechaInicial)
        System.Windows.Forms.Application.DoEvents()
        ' Accumulated amounts are keyed by the cut start date here; the finiquito path uses
        ' FechaFiniquito instead.
        SetACUMULADOsIndividual(ClaveTrabajador, P.FechaCorteInicial)
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        SetSALDOsIndividual(ClaveTrabajador)
        System.Windows.Forms.Application.DoEvents()
        SetHISTORICoSUCURSALES()
        System.Windows.Forms.Application.DoEvents()
        ' The company for minimum wages, holidays and SetMAESTROSHRS comes from
        ' gPARAMS02.ClaveCompania, not from an argument.
        SetSALARIOsMINIMOSBYCLASE(P.TipoNomina.ToString.Trim, gPARAMS02.ClaveCompania.Trim)
        System.Windows.Forms.Application.DoEvents()
        SetPORCENTAJEsIMSS()
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        SetREGISTROsPATRONALES("")             '  para todas la empresas
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Application.DoEvents()
        ' The per-worker variant sends the keys untrimmed and takes no company key.
        SetPERcNOMINaANTERIOrIndividual(ClaveTrabajador, P.TipoNomina, P.FechaInicial)
        System.Windows.Forms.Application.DoEvents()
        SetFESTIVOS(gPARAMS02.ClaveCompania.Trim)
        System.Windows.Forms.Application.DoEvents()
        SetDESCUENTOSiNFONAVIT()


        ' This path checks only that the stored procedure exists, through ExisteStp, rather than
        ' the per-period check the general path uses. A failed check returns Nothing, which VB
        ' string comparison treats as equal to "", so the load is skipped.
        If ExisteStp() <> "" Then
            System.Windows.Forms.Application.DoEvents()
            SetMAESTROSHRS(P.TipoNomina, gPARAMS02.ClaveCompania.Trim, P.Clave.Trim, ClaveTrabajador.Trim)
        End If

    End Sub
    ''' <summary>
    ''' Loads the tables for one worker's finiquito and cuts every date range off at FechaBaja.
    ''' IncluyeNomina decides whether the absence, disability and vacation windows start at the
    ''' windows now in gPARAMS02 or on the day after they end. Nothing here updates a status label
    ''' or calls DoEvents, so the UI is not repainted while it runs. FechaIngreso bounds only the
    ''' disabilities-by-type load, and FechaFiniquito only the accumulated amounts.
    ''' </summary>
    Public Sub SetTablasCalculoFiniquito(ClaveTrabajador As String,
                                         ClavePeriodo As String,
                                         FechaBaja As Date,
                                         IncluyeNomina As Boolean,
                                         FechaIngreso As Date,
                                         CveEmpresa As String,
                                         FechaFiniquito As Date)

        Dim P As CLS_PERIODO = CLS_PERIODO.GetPeriodoByClave(ClavePeriodo)
        ' With IncluyeNomina True the window starts where gPARAMS02's absence window starts;
        ' otherwise it starts the day after that window ends. Example: a stored window from day 1
        ' to day 15 gives AFecha day 1 when True and day 16 when False. IIf returns Object, which
        ' VB converts back to Date here; the two lines below apply the same rule to the disability
        ' and vacation windows.
        Dim AFecha As Date = IIf(IncluyeNomina, gPARAMS02.FechaFaltaInicial, DateAdd(DateInterval.Day, 1, gPARAMS02.FechaFaltaFinal))
        Dim IFecha As Date = IIf(IncluyeNomina, gPARAMS02.FechaIncapacidadInicial, DateAdd(DateInterval.Day, 1, gPARAMS02.FechaIncapacidadFinal))
        Dim VFecha As Date = IIf(IncluyeNomina, gPARAMS02.FechaVacacionesInicial, DateAdd(DateInterval.Day, 1, gPARAMS02.FechaVacacionesFinal))

        ' If FechaBaja comes before the chosen start it becomes the start, so no window starts
        ' after FechaBaja. Example: AFecha day 16 and FechaBaja day 10 give AFecha day 10 and a
        ' one-day range from day 10 to day 10.
        AFecha = IIf(FechaBaja < AFecha, FechaBaja, AFecha)
        IFecha = IIf(FechaBaja < IFecha, FechaBaja, IFecha)
        VFecha = IIf(FechaBaja < VFecha, FechaBaja, VFecha)

        SetTRABAJADOrINDIVIDUAL(ClaveTrabajador)

        ' Movements run from the period start to FechaBaja instead of to the period end.
        SetMOVIMIENTOsIndividual(ClaveTrabajador, P.FechaInicial, FechaBaja)

        SetAUSENTISMOsIndividual(ClaveTrabajador, AFecha, FechaBaja)

        SetAUSENTISMOsConSueldoIndividual(ClaveTrabajador, AFecha, FechaBaja)

        SetINCAPACIDADESIndividual(ClaveTrabajador, IFecha, FechaBaja)
        ' Both disability tables use the same IFecha-to-FechaBaja range here.
        SetINCAPACIDADEsFINIndividual(ClaveTrabajador, IFecha, FechaBaja)

        ' Vacation balances are loaded only on this path, and only for the one worker.
        SetVACACIONEsSALDOS(ClaveTrabajador)
        SetVACACIONEsIndividual(ClaveTrabajador, VFecha, FechaBaja)
        ' The by-worker variants of the vacation loaders take the worker key plus payroll type and
        ' company.
        SetVACACIONESANTIByTrabajador(ClaveTrabajador, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)
        SetVACACIONESPERANTByTrabajador(ClaveTrabajador, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        ' Rest days run from the period start to FechaBaja, while the SetDESCANSOSANTIByTrabajador
        ' call below keeps the period's cut dates.
        SetDESCANSOsIndividual(ClaveTrabajador, P.FechaInicial, FechaBaja)

        SetDESCANSOSANTIByTrabajador(ClaveTrabajador, P.FechaCorteInicial, P.FechaCorteFinal, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        SetFALTAsREINGRESoIndividual(ClaveTrabajador, AFecha, FechaBaja)

        SetDATOsANTERIOREsIndividual(ClaveTrabajador, P.FechaInicial)

        ' Accumulated amounts are read as of FechaFiniquito rather than a period date.
        SetACUMULADOsIndividual(ClaveTrabajador, FechaFiniquito)

        ' Overtime uses the key of the period looked up from ClavePeriodo.
        SetHORAsEXTRAByTrabajador(ClaveTrabajador, P.Clave, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        SetSALDOsIndividual(ClaveTrabajador)

        SetHISTORICoSUCURSALES()

        ' Minimum wages load by the period start date, not by payroll type as on the other two
        ' paths.
        SetSALARIOsMINIMOS(P.FechaInicial)

        SetPORCENTAJEsIMSS()

        ' Disabilities by type cover the whole span from FechaIngreso to FechaBaja, not just the
        ' period.
        SetINCAPACIDADESxTIPOByTrabajador(ClaveTrabajador, FechaIngreso, FechaBaja, P.TipoNomina.ToString.Trim, CveEmpresa.Trim)

        SetREGISTROsPATRONALES(CveEmpresa.Trim)

        SetTIPOsINTEGRACION(CveEmpresa.Trim)

        SetPERcNOMINaANTERIORByTrabajador(ClaveTrabajador, P.TipoNomina, P.FechaInicial, CveEmpresa.Trim)

        SetFESTIVOS(CveEmpresa.Trim)

        SetDESCUENTOSiNFONAVIT()

        ' Extra worker data is loaded last and only for this worker, replacing any rows a general
        ' run left in gdtDATOsEXTRAS.
        SetDATOsEXTRASIndividual(ClaveTrabajador)

    End Sub
    ''' <summary>
    ''' Fills gdtTRABAJADORES from sp_CLS_CALCULO_GetTrabajadoresACalcular_Pfl_, using the three
    ''' filters stored in the module fields plus the arguments. Most loaders below follow this
    ''' pattern: open, set up a stored-procedure command, add parameters, assign a new DataTable,
    ''' Fill, and dispose in Finally. The Function has no return type and never assigns a result, so
    ''' it returns Nothing; its effect is the global it fills.
    ''' </summary>
    Public Function SetTRABAJADORES(Tiponomina As String, Usuario As String, CveEmpresa As String, SoloCambios As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        ' The adapter is built around the command before the command has a connection; Fill uses
        ' whatever connection the command holds when it runs.
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadoresACalcular_Pfl_"
            ' CommandTimeout is in seconds, so 30000 lets a call run about 8.3 hours (30000 /
            ' 3600) before SqlClient stops waiting. Every command in this module uses the same
            ' value.
            SQLCMD.CommandTimeout = 30000

            ' Parameters.Add with a name and a value infers the SQL type from the value. The three
            ' filters go in untrimmed, while the other string arguments here are trimmed.
            SQLCMD.Parameters.Add("@FiltroEmpresa", _filtroEmpresa)
            SQLCMD.Parameters.Add("@FiltroSucursal", _filtroSucursal)
            SQLCMD.Parameters.Add("@FiltroNomina", _filtroNomina)
            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina)
            SQLCMD.Parameters.Add("@USUARIO", Usuario.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLCMD.Parameters.Add("@SOLOCAMBIOS", SoloCambios.Trim)

            ' The new table is assigned only after Open succeeds. A connection failure therefore
            ' leaves the previous gdtTRABAJADORES in place, while a failure during Fill leaves a
            ' new table holding at most the rows read before the error.
            gdtTRABAJADORES = New DataTable
            DA.Fill(gdtTRABAJADORES)
        Catch ex As Exception
            ' The error is shown and swallowed, so callers cannot tell from the return value that
            ' the load failed.
            MessageBox.Show("MOD_TABLAS.SetTRABAJADORES : " & ex.Message)
        Finally
            ' Disposal runs whether or not the load succeeded. Close and then Dispose release the
            ' connection back to the pool when pooling is on.
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Replaces gdtTRABAJADORES with the result of a PTU procedure that receives no parameters, so
    ''' no filter, company or payroll type is sent. None of the three Calculo entry points call it.
    ''' </summary>
    Public Function SetTRABAJADOREsPTU()
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadoresACalcularPTU_"
            SQLCMD.CommandTimeout = 30000

            gdtTRABAJADORES = New DataTable
            DA.Fill(gdtTRABAJADORES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetTRABAJADOREsPTU : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same as SetTRABAJADOREsPTU but with the Capturado procedure; it also overwrites
    ''' gdtTRABAJADORES.
    ''' </summary>
    Public Function SetTRABAJADOREsPTuCAPTURADO()
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadoresACalcularPTUCapturado_"
            SQLCMD.CommandTimeout = 30000

            gdtTRABAJADORES = New DataTable
            DA.Fill(gdtTRABAJADORES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetTRABAJADOREsPTuCAPTURADO : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDATOsNOMINA by payroll type and company. Tiponomina goes in without a trim here, so
    ''' only the caller's trim keeps it free of padding.
    ''' </summary>
    Public Function SetDATOsNOMINA(Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetDatosNomina_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtDATOsNOMINA = New DataTable
            DA.Fill(gdtDATOsNOMINA)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDATOsNOMINA : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDATOsINFONAVIT by payroll type and company. The general path calls it only for
    ''' ordinary period types.
    ''' </summary>
    Public Function SetDATOsINFONAVIT(Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetDatosInfonavit_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtDATOsINFONAVIT = New DataTable
            DA.Fill(gdtDATOsINFONAVIT)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDATOsINFONAVIT : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDATOsEXTRAS for all workers of a payroll type and company. SetDATOsEXTRASIndividual
    ''' replaces the same table with one worker's rows. Errors appear under the label
    ''' SetDBDATOsEXTRAS.
    ''' </summary>
    Public Function SetDATOsEXTRAS(Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadoresDatosExtras_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtDATOsEXTRAS = New DataTable
            DA.Fill(gdtDATOsEXTRAS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDBDATOsEXTRAS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same global as SetDATOsEXTRAS, filtered only by worker key. Its error label is also
    ''' SetDBDATOsEXTRAS, so the message does not tell which of the two loads was running.
    ''' </summary>
    Public Function SetDATOsEXTRASIndividual(ClaveTrabajador As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadoresDatosExtrasByTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)

            gdtDATOsEXTRAS = New DataTable
            DA.Fill(gdtDATOsEXTRAS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDBDATOsEXTRAS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtMOVIMIENTOS with affiliation movements between FechaI and FechaF for a payroll type
    ''' and company. The dates go in as DateTime parameter values, not as text.
    ''' </summary>
    Public Function SetMOVIMIENTOS(FechaI As Date, FechaF As Date, Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetMovimientosAfiliatorios_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtMOVIMIENTOS = New DataTable
            DA.Fill(gdtMOVIMIENTOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetMOVIMIENTOS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtFALTAS from sp_CAL_GetAusentismosPorFaltas_. Unlike most loaders, only Open sits in
    ''' the outer Try. The command is built and run inside the Finally, in a nested Try of its own,
    ''' so the query is attempted even when the connection failed to open.
    ''' </summary>
    Public Function SetAUSENTISMOSs(FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
        Catch ex As Exception
            ' On a connection failure the connection is closed and disposed here, then closed and
            ' disposed again in the Finally below; disposing a SqlConnection more than once does
            ' not throw.
            CONN.Close()
            CONN.Dispose()
            MessageBox.Show("ERROR EN CONEXION: MOD_TABLAS.SetAUSENTISMOSs : " & ex.Message)
        Finally
            ' Errors from the query are reported with the ERROR SP prefix, apart from the ERROR EN
            ' CONEXION message above, so a failed Open can show two messages in a row.
            Try
                SQLCMD.Connection = CONN
                SQLCMD.CommandType = CommandType.StoredProcedure
                SQLCMD.CommandText = "sp_CAL_GetAusentismosPorFaltas_"
                SQLCMD.CommandTimeout = 30000

                SQLCMD.Parameters.Add("@fecha_i", FechaI)
                SQLCMD.Parameters.Add("@fecha_f", FechaF)
                SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
                SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

                ' The global is replaced before Fill, so here even a failed connection leaves
                ' gdtFALTAS as a new table, holding no rows unless Fill read some.
                gdtFALTAS = New DataTable
                DA.Fill(gdtFALTAS)
            Catch ex As Exception
                MessageBox.Show("ERROR SP : MOD_TABLAS.SetAUSENTISMOSs : " & ex.Message)
            End Try
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same structure as SetAUSENTISMOSs, with the ConGoceSueldo procedure filling gdtAUSENTISMOSc.
    ''' As there, a connection failure still replaces the global with a new table, because the
    ''' assignment sits in the Finally.
    ''' </summary>
    Public Function SetAUSENTISMOSc(FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
        Catch ex As Exception
            CONN.Close()
            CONN.Dispose()
            MessageBox.Show("ERROR EN CONEXION: MOD_TABLAS.SetAUSENTISMOSc : " & ex.Message)
        Finally
            Try
                SQLCMD.Connection = CONN
                SQLCMD.CommandType = CommandType.StoredProcedure
                SQLCMD.CommandText = "sp_CLS_CALCULO_GetAusentismosConGoceSueldo_"
                SQLCMD.CommandTimeout = 30000

                SQLCMD.Parameters.Add("@fecha_i", FechaI)
                SQLCMD.Parameters.Add("@fecha_f", FechaF)
                SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
                SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

                gdtAUSENTISMOSc = New DataTable
                DA.Fill(gdtAUSENTISMOSc)

            Catch ex As Exception
                MessageBox.Show("ERROR SP : MOD_TABLAS.SetAUSENTISMOSc : " & ex.Message)
            End Try
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDESCANSOS for a payroll type and company between FechaI and FechaF; the general
    ''' path passes the period's cut dates.
    ''' </summary>
    Public Function SetDESCANSOS(FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorDescanso_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtDESCANSOS = New DataTable
            DA.Fill(gdtDESCANSOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDESCANSOS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDESCANSOSANTI with the ANTI rest procedure, for the same kind of window and keys as
    ''' SetDESCANSOS.
    ''' </summary>
    Public Function SetDESCANSOSANTI(FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorDescansoANTI_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtDESCANSOSANTI = New DataTable
            DA.Fill(gdtDESCANSOSANTI)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDESCANSOSANTI : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    Public Function SetDESCANSOSANTIByTrabajador(CveTrab As String, FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorDescansoANTIByTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLCMD.Parameters.Add("@CVETRAB", CveTrab.Trim)

            gdtDESCANSOSANTI = New DataTable
            DA.Fill(gdtDESCANSOSANTI)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDESCANSOSANTIByTrabajador : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtINCAPACIDADES for a payroll type and company within a date window;
    ''' SetINCAPACIDADESIndividual replaces it with one worker's rows.
    ''' </summary>
    Public Function SetINCAPACIDADES(FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorIncapacidades_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtINCAPACIDADES = New DataTable
            DA.Fill(gdtINCAPACIDADES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetINCAPACIDADES : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtINCAPACIDADESANTI by payroll type and company only; no date window is sent.
    ''' </summary>
    Public Function SetINCAPACIDADESANTI(TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorIncapacidadesANTI_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtINCAPACIDADESANTI = New DataTable
            DA.Fill(gdtINCAPACIDADESANTI)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESANTI : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDATOsANTERIORES from SQL text. The month of FechaInicio picks a monthly column of
    ''' dbTRABACUM_M, which is returned as total for the year of FechaInicio. None of the three
    ''' Calculo entry points call it, and unlike SetDATOsANTERIORES3 it has no company filter.
    ''' </summary>
    Public Function SetDATOsANTERIORES(FechaInicio As Date)
        Dim mes As String
        Try

            ' Month returns 1 to 12, so mes is always set and names one of the twelve columns.
            ' Example: a start date in March selects the column marzo.
            Select Case Month(FechaInicio)
                Case 1 : mes = "enero"
                Case 2 : mes = "febrero"
                Case 3 : mes = "marzo"
                Case 4 : mes = "abril"
                Case 5 : mes = "mayo"
                Case 6 : mes = "junio"
                Case 7 : mes = "julio"
                Case 8 : mes = "agosto"
                Case 9 : mes = "septiembre"
                Case 10 : mes = "octubre"
                Case 11 : mes = "noviembre"
                Case 12 : mes = "diciembre"
            End Select

            ' A column name cannot be passed as a SQL parameter, so the month column goes into the
            ' text itself, and the year is joined in as a number. The result has one row per
            ' worker and concept. It keeps only rows whose E.cve343 reads SI in upper case, whose
            ' NUM_DOC is above zero, and whose concept key is in the list.
            gdtDATOsANTERIORES = SqlHelper.ExecuteDatatable("SELECT E.cve107, A.CLAVE_TRABAJADOR, A.CLAVE_CONCEPTO, A." & _
                                                            mes & " AS total " & _
                                                            "FROM dbENC77 E INNER JOIN dbTRABACUM_M A ON E.cve107=A.CLAVE_TRABAJADOR " & _
                                                            "WHERE (E.NUM_DOC > 0) AND (A.anio=" & FechaInicio.Year.ToString & ") AND (UPPER(E.cve343)='SI') AND " & _
                                                            " (A.CLAVE_CONCEPTO = '51' OR A.CLAVE_CONCEPTO = 'PGR1' OR A.CLAVE_CONCEPTO = 'DVIG' OR " & _
                                                            "A.CLAVE_CONCEPTO = 'DIAS' OR A.CLAVE_CONCEPTO = 'IMP1' OR A.CLAVE_CONCEPTO = 'SUBS' OR A.CLAVE_CONCEPTO = 'SUBN' OR " & _
                                                            "A.CLAVE_CONCEPTO = 'AJUS' OR A.CLAVE_CONCEPTO = '51A' OR A.CLAVE_CONCEPTO = 'DIAS' OR A.CLAVE_CONCEPTO = 'DVAC' OR " & _
                                                            "A.CLAVE_CONCEPTO = 'DPEND' OR A.CLAVE_CONCEPTO = 'CRED' OR A.CLAVE_CONCEPTO = 'SUPE' OR " & _
                                                            "A.CLAVE_CONCEPTO = 'DINC' OR A.CLAVE_CONCEPTO = 'DAUS'  OR A.CLAVE_CONCEPTO = 'DICG')", gCONFIG.CONN_STRING_BOOK)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDATOsANTERIORES : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works in two steps, both on the CONN_STRING_SIST connection. First it finds the key of the
    ''' period that contains the day before FechaInicio for the given payroll type and company. Then
    ''' it passes that key and the company to sp_CAL_GetDatosAnteriores2_ and stores the result in
    ''' gdtDATOsANTERIORES, not in gdtDATOsANTERIORES2.
    ''' </summary>
    Public Function SetDATOsANTERIORES2(FechaInicio As Date, Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection
        Dim SQLCMD As SqlCommand
        ' This first adapter wraps a command that is still Nothing. It is disposed after the
        ' scalar step, and a new adapter is built around the second command.
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            ' Example: for a period starting on day 16, ANTERIOR is day 15, so the query looks for
            ' the period that covers day 15.
            Dim ANTERIOR As Date = DateAdd(DateInterval.Day, -1, FechaInicio)

            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()
            SQLCMD = New SqlCommand
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.Text
            ' dateadd(dd, datediff(dd, 0, x), 0) strips the time from fha64 and fha65, so a period
            ' matches when ANTERIOR falls between those days inclusive. ANTERIOR is written into
            ' the text as a month/day/year literal, while payroll type and company go in as
            ' parameters. Only keys longer than three characters qualify, and only periods whose
            ' P.CVE71 and P.CVE72 both start with N.
            SQLCMD.CommandText = "SELECT D.cve64 AS CLAVE_PERIODO " & _
                                 "FROM dbDET46 D INNER JOIN dbENC46 E ON D.NUM_DOC = E.NUM_DOC " & _
                                 "INNER JOIN dbENC45 P ON D.num49 = P.NUM_DOC " & _
                                 "WHERE(E.NUM_DOC > 0) AND ((dateadd(dd,datediff(dd, 0, D.fha64),0)<='" & Format(ANTERIOR, "MM/dd/yyyy") & _
                                 "') AND (dateadd(dd,datediff(dd, 0, D.fha65),0)>='" & Format(ANTERIOR, "MM/dd/yyyy") & "')) " & _
                                 "and (E.cve63 = @TIPONOMINA" & _
                                 ") AND (E.clave_empresa = @CVEEMPRESA) AND (LEN(RTRIM(D.cve64))>3) AND P.CVE71 LIKE 'N%' AND P.CVE72 LIKE 'N%'"
            SQLCMD.Parameters.Add("@TIPONOMINA", Tiponomina)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLCMD.CommandTimeout = 30000
            ' ExecuteScalar returns the first column of the first row, so if several periods
            ' match, the one the server returns first is used.
            Dim CVE As String = Trim(SQLCMD.ExecuteScalar)


            ' The first connection and command are released before the second query opens its own.
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()

            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()
            SQLCMD = New SqlCommand
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetDatosAnteriores2_"
            SQLCMD.CommandTimeout = 30000
            SQLCMD.Parameters.Add("@CLAVE_EMPRESA", CveEmpresa.Trim)
            ' CVE is sent as @auxPERIODO along with the trimmed company; this step does not send
            ' the payroll type.
            SQLCMD.Parameters.Add("@auxPERIODO", CVE)

            gdtDATOsANTERIORES = New DataTable
            DA = New SqlDataAdapter(SQLCMD)
            DA.Fill(gdtDATOsANTERIORES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDATOsANTERIORES2 : " & ex.Message)
        Finally
            ' CONN and SQLCMD start as Nothing here, so the IsNot Nothing checks cover a failure
            ' before either was assigned.
            If DA IsNot Nothing Then DA.Dispose()
            If SQLCMD IsNot Nothing Then SQLCMD.Dispose()
            If CONN IsNot Nothing Then
                CONN.Close()
                CONN.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDATOsANTERIORES2 with one month's column of dbTRABACUM_M for year Ejercicio and the
    ''' given company, using the same concept list as SetDATOsANTERIORES.
    ''' </summary>
    Public Function SetDATOsANTERIORES3(MES_ACUMULA As Integer, Ejercicio As Integer, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
        Try
            Dim MES As String
            Dim SELECTCMD As String
            ' A MES_ACUMULA outside 1 to 12 matches no Case and leaves MES unset, so the text
            ' reads A. AS total and the server rejects it. The error is shown, and the global is
            ' already a new, empty table by then.
            Select Case MES_ACUMULA
                Case 1 : MES = "enero"
                Case 2 : MES = "febrero"
                Case 3 : MES = "marzo"
                Case 4 : MES = "abril"
                Case 5 : MES = "mayo"
                Case 6 : MES = "junio"
                Case 7 : MES = "julio"
                Case 8 : MES = "agosto"
                Case 9 : MES = "septiembre"
                Case 10 : MES = "octubre"
                Case 11 : MES = "noviembre"
                Case 12 : MES = "diciembre"
            End Select
            ' The company goes in as the @CVEEMPRESA parameter, while the month column and the
            ' year are joined into the text.
            SELECTCMD = "SELECT E.cve107, A.CLAVE_TRABAJADOR, A.CLAVE_CONCEPTO, A." & MES & " AS total " & _
                        "FROM dbENC77 E INNER JOIN dbTRABACUM_M A ON E.cve107=A.CLAVE_TRABAJADOR " & _
                        "WHERE (E.NUM_DOC > 0) " & _
                        "AND (A.CLAVE_EMPRESA = @CVEEMPRESA) " & _
                        "AND (A.anio=" & _
                        Ejercicio.ToString.Trim & ") AND (UPPER(E.cve343)='SI') AND " & _
                        " (A.CLAVE_CONCEPTO = '51' OR A.CLAVE_CONCEPTO = 'PGR1' OR A.CLAVE_CONCEPTO = 'DVIG' OR " & _
                        "A.CLAVE_CONCEPTO = 'DIAS' OR A.CLAVE_CONCEPTO = 'IMP1' OR A.CLAVE_CONCEPTO = 'SUBS' OR A.CLAVE_CONCEPTO = 'SUBN' OR " & _
                        "A.CLAVE_CONCEPTO = 'AJUS' OR A.CLAVE_CONCEPTO = '51A' OR A.CLAVE_CONCEPTO = 'DIAS' OR A.CLAVE_CONCEPTO = 'DVAC' OR " & _
                        "A.CLAVE_CONCEPTO = 'DPEND' OR A.CLAVE_CONCEPTO = 'CRED' OR A.CLAVE_CONCEPTO = 'SUPE' OR " & _
                        "A.CLAVE_CONCEPTO = 'DINC' OR A.CLAVE_CONCEPTO = 'DAUS'  OR A.CLAVE_CONCEPTO = 'DICG')"
            CONN.Open()
            Dim SQLCMD As SqlCommand = New SqlCommand
            SQLCMD.Connection = CONN
            SQLCMD.CommandTimeout = 30000
            SQLCMD.CommandType = CommandType.Text
            SQLCMD.CommandText = SELECTCMD
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtDATOsANTERIORES2 = New DataTable
            Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
            DA.Fill(gdtDATOsANTERIORES2)

        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDATOsANTERIORES3 : " & ex.Message)
        Finally
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDATOsMEsANTERIOR with the column of the month before MES_ACUMULA, stepping back a
    ''' year when needed. It adds the concept keys DIASF, DIASP, DIASS and DIASO to the list used by
    ''' SetDATOsANTERIORES3.
    ''' </summary>
    Public Function SetDATOsMEsANTERIOR(MES_ACUMULA As Integer, Ejercicio As Integer, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_SIST)
        Try
            Dim MES As String
            Dim SELECTCMD As String
            ' Example: MES_ACUMULA 5 gives MES_ANTERIOR 4 (abril) in Ejercicio, and MES_ACUMULA 1
            ' gives 12 (diciembre) in Ejercicio - 1. Any value below 2, including 0, takes the
            ' December branch, and 13 gives 12 in the same year. Values above 13 match no Case and
            ' leave MES unset.
            Dim MES_ANTERIOR As Integer = IIf(MES_ACUMULA - 1 >= 1, MES_ACUMULA - 1, 12)
            Dim EJER_ANTERIOR As Integer = IIf(MES_ACUMULA - 1 >= 1, Ejercicio, Ejercicio - 1)
            Select Case MES_ANTERIOR
                Case 1 : MES = "enero"
                Case 2 : MES = "febrero"
                Case 3 : MES = "marzo"
                Case 4 : MES = "abril"
                Case 5 : MES = "mayo"
                Case 6 : MES = "junio"
                Case 7 : MES = "julio"
                Case 8 : MES = "agosto"
                Case 9 : MES = "septiembre"
                Case 10 : MES = "octubre"
                Case 11 : MES = "noviembre"
                Case 12 : MES = "diciembre"
            End Select
            SELECTCMD = "SELECT E.cve107, A.CLAVE_TRABAJADOR, A.CLAVE_CONCEPTO, A." & MES & " AS total " & _
                        "FROM dbENC77 E INNER JOIN dbTRABACUM_M A ON E.cve107=A.CLAVE_TRABAJADOR " & _
                        "WHERE (E.NUM_DOC > 0) " & _
                        "AND (A.CLAVE_EMPRESA = @CVEEMPRESA) " & _
                        "AND (A.anio=" & _
                        EJER_ANTERIOR.ToString.Trim & ") AND (UPPER(E.cve343)='SI') AND " & _
                        " (A.CLAVE_CONCEPTO = '51' OR A.CLAVE_CONCEPTO = 'PGR1' OR A.CLAVE_CONCEPTO = 'DVIG' OR " & _
                        "A.CLAVE_CONCEPTO = 'DIAS' OR A.CLAVE_CONCEPTO = 'IMP1' OR A.CLAVE_CONCEPTO = 'SUBS' OR A.CLAVE_CONCEPTO = 'SUBN' OR " & _
                        "A.CLAVE_CONCEPTO = 'AJUS' OR A.CLAVE_CONCEPTO = '51A' OR A.CLAVE_CONCEPTO = 'DIAS' OR A.CLAVE_CONCEPTO = 'DVAC' OR " & _
                        "A.CLAVE_CONCEPTO = 'DPEND' OR A.CLAVE_CONCEPTO = 'CRED' OR A.CLAVE_CONCEPTO = 'SUPE' OR " & _
                        "A.CLAVE_CONCEPTO = 'DINC' OR A.CLAVE_CONCEPTO = 'DAUS'  OR A.CLAVE_CONCEPTO = 'DICG' OR A.CLAVE_CONCEPTO = 'DIASF' OR " & _
                        "A.CLAVE_CONCEPTO = 'DIASP' OR A.CLAVE_CONCEPTO = 'DIASS' OR A.CLAVE_CONCEPTO = 'DIASO')"
            CONN.Open()
            Dim SQLCMD As SqlCommand = New SqlCommand
            SQLCMD.Connection = CONN
            SQLCMD.CommandTimeout = 30000
            SQLCMD.CommandType = CommandType.Text
            SQLCMD.CommandText = SELECTCMD
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtDATOsMEsANTERIOR = New DataTable
            Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
            DA.Fill(gdtDATOsMEsANTERIOR)

        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDATOsMEsANTERIOR : " & ex.Message)
        Finally
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtVACACIONES from sp_CAL_GetAusentismosPorDias_ for a date window, payroll type and
    ''' company; the general path passes gPARAMS02's vacation window.
    ''' </summary>
    Public Function SetVACACIONES(FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorDias_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtVACACIONES = New DataTable
            DA.Fill(gdtVACACIONES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetVACACIONES : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtVACACIONESANTI by payroll type and company, with no date window.
    ''' </summary>
    Public Function SetVACACIONESANTI(TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosVacacionesAnti_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtVACACIONESANTI = New DataTable
            DA.Fill(gdtVACACIONESANTI)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetVACACIONESANTI : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtPRIMAVACAANTI by payroll type and company. The individual and finiquito paths never
    ''' call it, so on those paths it keeps the last run's rows.
    ''' </summary>
    Public Function SetPRIMAVACAANTI(TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPrimaVacaAnti_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtPRIMAVACAANTI = New DataTable
            DA.Fill(gdtPRIMAVACAANTI)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetPRIMAVACAANTI : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    Public Function SetVACACIONESANTIByTrabajador(ClaveTrabajador As String, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosVacacionesAntiByTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLCMD.Parameters.Add("@CVETRAB", ClaveTrabajador.Trim)

            gdtVACACIONESANTI = New DataTable
            DA.Fill(gdtVACACIONESANTI)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetVACACIONESANTIByTrabajador : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtVACACIONESPERANT from the Antes procedure by payroll type and company.
    ''' </summary>
    Public Function SetVACACIONESPERANT(TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosVacacionesAntes_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtVACACIONESPERANT = New DataTable
            DA.Fill(gdtVACACIONESPERANT)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetVACACIONESPERANT : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    Public Function SetVACACIONESPERANTByTrabajador(ClaveTrabajador As String, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosVacacionesAntesByTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLCMD.Parameters.Add("@CVETRAB", ClaveTrabajador.Trim)

            gdtVACACIONESPERANT = New DataTable
            DA.Fill(gdtVACACIONESPERANT)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetVACACIONESPERANTByTrabajador : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs the same procedure as SetAUSENTISMOSs, but with the usual Try layout and into
    ''' gdtFALTAsREINGRESO. The two tables are separate objects, so changing rows in one leaves the
    ''' other as loaded.
    ''' </summary>
    Public Function SetFALTAsREINGRESO(FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorFaltas_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtFALTAsREINGRESO = New DataTable
            DA.Fill(gdtFALTAsREINGRESO)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetFALTAsREINGRESO : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtPERcDEDUC, not a table named after NOMINA, from the incidencias procedure by
    ''' payroll type and company. The general path labels this step Perdeduc.
    ''' </summary>
    Public Function SetNOMINA(Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetIncidenciasDeTrabajadores_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@TipoNomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtPERcDEDUC = New DataTable
            DA.Fill(gdtPERcDEDUC)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetNOMINA : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtACUMULADOS by period start date only; none of the three Calculo entry points call
    ''' it.
    ''' </summary>
    Public Function SetACUMULADOS(FechaInicio As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandTimeout = 30000
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetAcumulados_"

            SQLCMD.Parameters.Add("@fecha_inicio_periodo", FechaInicio)

            gdtACUMULADOS = New DataTable
            DA.Fill(gdtACUMULADOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetACUMULADOS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtACUMULADOS by period key, payroll type and company. The general path passes
    ''' MOD_GLOBAL.g_PERIODO_ACTUAL for every period type that loads it.
    ''' </summary>
    Public Function SetACUMULADOS2(CPERIODO As String, Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandTimeout = 30000
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetAcumulados2_"

            ' The period key is sent exactly as given, untrimmed, unlike payroll type and company.
            SQLCMD.Parameters.Add("@cveperiodo", CPERIODO)
            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtACUMULADOS = New DataTable
            DA.Fill(gdtACUMULADOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetACUMULADOS2 : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtTIEMPoEXTRA with the first result set of spTransferHorasExtra_, by period key,
    ''' payroll type and company. Fill into a single DataTable reads only that first result set.
    ''' </summary>
    Public Function SetHORAsEXTRA(ClavePeriodo As String, Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "spTransferHorasExtra_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@PERIODO", ClavePeriodo)
            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtTIEMPoEXTRA = New DataTable
            DA.Fill(gdtTIEMPoEXTRA)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetHORAsEXTRA : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    Public Function SetHORAsEXTRAByTrabajador(ClaveTrab As String, ClavePeriodo As String, Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "spTransferHorasExtraByTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@PERIODO", ClavePeriodo)
            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLCMD.Parameters.Add("@CVETRAB", ClaveTrab.Trim)

            gdtTIEMPoEXTRA = New DataTable
            DA.Fill(gdtTIEMPoEXTRA)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetHORAsEXTRAByTrabajador : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtSALDOS by payroll type and company. The general path loads it for every period type
    ''' except AGUINALDO.
    ''' </summary>
    Public Function SetSALDOS(Tiponomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetSaldosTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtSALDOS = New DataTable
            DA.Fill(gdtSALDOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetSALDOS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtPERcNOMINaANTERIOR by payroll key, period start date and company. ClaveNomina is
    ''' not trimmed.
    ''' </summary>
    Public Function SetPERcNOMINaANTERIOR(ClaveNomina As String, FechaInicioPeriodo As Date, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetPERCNominaAnterior_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_NOMINA", ClaveNomina)
            SQLCMD.Parameters.Add("@fecha_inicio_periodo", FechaInicioPeriodo)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            gdtPERcNOMINaANTERIOR = New DataTable
            DA.Fill(gdtPERcNOMINaANTERIOR)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetPERcNOMINaANTERIOR : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Takes CveEmpresa but sends only the worker key, payroll key and start date, so the company
    ''' argument has no effect on the rows loaded. It calls the same procedure as
    ''' SetPERcNOMINaANTERIOrIndividual, but with trimmed keys.
    ''' </summary>
    Public Function SetPERcNOMINaANTERIORByTrabajador(ClaveTrabajador As String, ClaveNomina As String, FechaInicioPeriodo As Date, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetPERCNominaAnteriorByTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador.Trim)
            SQLCMD.Parameters.Add("@CLAVE_NOMINA", ClaveNomina.Trim)
            SQLCMD.Parameters.Add("@fecha_inicio_periodo", FechaInicioPeriodo)

            gdtPERcNOMINaANTERIOR = New DataTable
            DA.Fill(gdtPERcNOMINaANTERIOR)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetPERcNOMINaANTERIORByTrabajador : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtFESTIVOS for one company; all three entry points load it.
    ''' </summary>
    Public Function SetFESTIVOS(CveEmp As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALENDARIO_CatalogoFestivosCalculo_"
            SQLCMD.CommandTimeout = 30000
            SQLCMD.Parameters.Add("@CLAVE_EMPRESA", CveEmp.Trim)

            gdtFESTIVOS = New DataTable
            DA.Fill(gdtFESTIVOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetFESTIVOS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills dbTRAHISSUjoindbSUCURSALjoindbREGIPATR from sp_CLS_CALCULO_GetRegistrosPatronales_. No
    ''' parameters are sent, so no company, period or worker is passed to narrow the result.
    ''' </summary>
    Public Function SetHISTORICoSUCURSALES()
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetRegistrosPatronales_"
            SQLCMD.CommandTimeout = 30000


            dbTRAHISSUjoindbSUCURSALjoindbREGIPATR = New DataTable
            DA.Fill(dbTRAHISSUjoindbSUCURSALjoindbREGIPATR)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetHISTORICoSUCURSALES : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills dbMINIMOS with the procedure keyed by a single date; of the three entry points, only
    ''' the finiquito path uses this form.
    ''' </summary>
    Public Function SetSALARIOsMINIMOS(FechaInicial As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetSalariosMinimos_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha", FechaInicial)

            dbMINIMOS = New DataTable
            DA.Fill(dbMINIMOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetSALARIOsMINIMOS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    Public Function SetSALARIOsMINIMOSBYCLASE(TipoNomina As String, ClaveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetSalariosMinimosByClase_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@TIPONOM", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", ClaveEmpresa.Trim)

            dbMINIMOS = New DataTable
            DA.Fill(dbMINIMOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetSALARIOsMINIMOSBYCLASE : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Loads every row of dbENC14 into dbPORCIMSS through SqlHelper. The numbered columns are
    ''' renamed to the short names readers must use, such as cfp, retiro or APINF, and fha20 is
    ''' exposed as FECHA. No filter is applied, so rows for all dates are present.
    ''' </summary>
    Public Function SetPORCENTAJEsIMSS()
        Try
            dbPORCIMSS = SqlHelper.ExecuteDatatable("SELECT P.fha20 AS FECHA, P.num26 AS cfp, P.num27 AS cpp, P.num28 AS cpt, " & _
                                                    "P.num29 AS crpp, P.num30 AS crpt, P.num31 AS pdp, P.num32 AS pdt, P.num33 AS ivp, " & _
                                                    "P.num34 AS ivt, P.num35 AS ivst, P.num36 AS guard, P.num37 AS retiro, " & _
                                                    "P.num38 AS cvp, P.num39 AS cvt, P.num40 AS cvst, " & _
                                                    "P.num335 as APINF " & _
                                                    "FROM dbENC14 P", gCONFIG.CONN_STRING_BOOK)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetPORCENTAJEsIMSS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills dbINCAPACIDADESxTIPO from the XTipo2 procedure by date window, payroll type and
    ''' company.
    ''' </summary>
    Public Function SetINCAPACIDADESxTIPO(FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorIncapacidadesXTipo2_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)

            dbINCAPACIDADESxTIPO = New DataTable
            DA.Fill(dbINCAPACIDADESxTIPO)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESxTIPO : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' By-worker form of SetINCAPACIDADESxTIPO; the finiquito path passes FechaIngreso to FechaBaja
    ''' as the window.
    ''' </summary>
    Public Function SetINCAPACIDADESxTIPOByTrabajador(ClaveTrabajador As String, FechaI As Date, FechaF As Date, TipoNomina As String, CveEmpresa As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CAL_GetAusentismosPorIncapacidadesXTipo2ByTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)
            SQLCMD.Parameters.Add("@TipoNomina", TipoNomina.Trim)
            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLCMD.Parameters.Add("@CVETRAB", ClaveTrabajador.Trim)

            dbINCAPACIDADESxTIPO = New DataTable
            DA.Fill(dbINCAPACIDADESxTIPO)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESxTIPOByTrabajador : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Builds one row per worker with company, branch, REGISTRO_PATRONAL, ZONA and RIESGO_TRABAJO.
    ''' Both joins are inner, so a worker whose branch or register has no matching row is left out.
    ''' </summary>
    Public Function SetREGISTROsPATRONALES(CveEmpresa As String)
        Try
            ' COLLATE puts both sides of each join into one collation, since SQL Server raises an
            ' error when it compares columns with different collations. The company key goes in as
            ' a literal, with single quotes doubled so one in the key cannot end the string. An
            ' empty key loads every company.
            gdtREgPATRONALES = SqlHelper.ExecuteDatatable("select t.cve107 as CLAVE_TRABAJADOR, t.cve340 AS CLAVE_EMPRESA, t.cve111 as CLAVE_SUCURSAL, s.txt163 as REGISTRO_PATRONAL, rp.cve14 as ZONA, rp.num156 as RIESGO_TRABAJO " & _
                                                        "from dbENC77 t inner join dbENC7 s ON t.cve111 COLLATE SQL_Latin1_General_CP1_CI_AS = s.cve16 AND " & _
                                                        "                                      t.cve340 COLLATE SQL_Latin1_General_CP1_CI_AS = s.cve349 " & _
                                                        "               inner join dbENC128 rp ON s.txt163 COLLATE SQL_Latin1_General_CP1_CI_AS = rp.cve13 " & _
                                                        IIf(CveEmpresa.Trim = "", "", "where (t.cve340 = '" & CveEmpresa.Trim.Replace("'", "''") & "')"), gCONFIG.CONN_STRING_BOOK)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetREGISTROsPATRONALES : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Stores the DataTable returned by CLS_CATALOGOS.GetCatalogoTiposIntegracionByEmpresa in
    ''' dbTIPOSINTEGRACION. The individual path does not call it.
    ''' </summary>
    Public Function SetTIPOsINTEGRACION(CveEmpresa As String)
        Try
            dbTIPOSINTEGRACION = CLS_CATALOGOS.GetCatalogoTiposIntegracionByEmpresa(CveEmpresa.Trim)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetTIPOsINTEGRACION : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills dbCATALOGOCONCEPTOS from CLS_CATALOGOS.GetCatalogoConceptos; none of the three entry
    ''' points call it.
    ''' </summary>
    Public Function SetCATALOGoCONCEPTOS()
        Try
            dbCATALOGOCONCEPTOS = CLS_CATALOGOS.GetCatalogoConceptos()
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetCATALOGoCONCEPTOS : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds a fixed six-row grid in memory. Each row has a lower bound, an upper bound and three
    ''' Double values under the columns 20%, 25% and 30%. A new table is made on every call, so
    ''' repeated calls do not add duplicate rows.
    ''' </summary>
    Public Function SetDESCUENTOSiNFONAVIT()
        Try
            gdtDESCUENTOsINFONAVIT = New DataTable

            Dim column As DataColumn
            ' Columns are typed Double through Type.GetType, so reads return Double values, not
            ' strings.
            column = New DataColumn("Rango_inferior")
            column.DataType = System.Type.GetType("System.Double")
            gdtDESCUENTOsINFONAVIT.Columns.Add(column)

            column = New DataColumn("Rango_superior")
            column.DataType = System.Type.GetType("System.Double")
            gdtDESCUENTOsINFONAVIT.Columns.Add(column)

            ' Column names that contain % must be written in brackets, as [20%], in
            ' DataTable.Select or DataView filter expressions; row(name) access needs no brackets.
            column = New DataColumn("20%")
            column.DataType = System.Type.GetType("System.Double")
            gdtDESCUENTOsINFONAVIT.Columns.Add(column)

            column = New DataColumn("25%")
            column.DataType = System.Type.GetType("System.Double")
            gdtDESCUENTOsINFONAVIT.Columns.Add(column)

            column = New DataColumn("30%")
            column.DataType = System.Type.GetType("System.Double")
            gdtDESCUENTOsINFONAVIT.Columns.Add(column)

            ' The sort applies to DefaultView only. Rows keeps insertion order, which is already
            ' ascending by Rango_inferior.
            gdtDESCUENTOsINFONAVIT.DefaultView.Sort = "Rango_inferior"
            Dim row As DataRow
            row = gdtDESCUENTOsINFONAVIT.NewRow

            ' Example lookup: a value of 4 lies between 3.51 and 4.5, which is the third row, and
            ' its 25% column holds 21.5.
            row("Rango_inferior") = 0
            row("Rango_superior") = 2.5
            row("20%") = 15.7
            row("25%") = 19.6
            row("30%") = 24.6
            gdtDESCUENTOsINFONAVIT.Rows.Add(row)

            row = gdtDESCUENTOsINFONAVIT.NewRow

            row("Rango_inferior") = 2.51
            row("Rango_superior") = 3.5
            row("20%") = 16.8
            row("25%") = 21
            row("30%") = 26
            gdtDESCUENTOsINFONAVIT.Rows.Add(row)


            row = gdtDESCUENTOsINFONAVIT.NewRow

            row("Rango_inferior") = 3.51
            row("Rango_superior") = 4.5
            row("20%") = 17.2
            row("25%") = 21.5
            row("30%") = 26.5
            gdtDESCUENTOsINFONAVIT.Rows.Add(row)

            row = gdtDESCUENTOsINFONAVIT.NewRow

            row("Rango_inferior") = 4.51
            row("Rango_superior") = 5.5
            row("20%") = 17.7
            row("25%") = 22.1
            row("30%") = 27.1
            gdtDESCUENTOsINFONAVIT.Rows.Add(row)

            row = gdtDESCUENTOsINFONAVIT.NewRow

            row("Rango_inferior") = 5.51
            row("Rango_superior") = 6.5
            row("20%") = 17.8
            row("25%") = 22.3
            row("30%") = 27.3
            gdtDESCUENTOsINFONAVIT.Rows.Add(row)

            row = gdtDESCUENTOsINFONAVIT.NewRow

            ' The last row runs up to 99999, so it serves any value from 6.51 up to that bound,
            ' and its three values equal the numbers in the column names: 20, 25 and 30.
            row("Rango_inferior") = 6.51
            row("Rango_superior") = 99999
            row("20%") = 20
            row("25%") = 25
            row("30%") = 30
            gdtDESCUENTOsINFONAVIT.Rows.Add(row)

        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDESCUENTOSiNFONAVIT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtMAESTROSHRS by company, payroll type, period key and worker key. The general path
    ''' sends "*" as the worker key; the individual path sends a real key.
    ''' </summary>
    Public Function SetMAESTROSHRS(Tiponomina As String, CveEmpresa As String, Periodo As String, CveTrabajador As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetMaestrosHoras_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CVEEMPRESA", CveEmpresa.Trim)
            SQLCMD.Parameters.Add("@Tiponomina", Tiponomina.Trim)
            SQLCMD.Parameters.Add("@CVEPERIODO", Periodo.Trim)
            SQLCMD.Parameters.Add("@CVETRABAJADOR", CveTrabajador.Trim)

            gdtMAESTROSHRS = New DataTable
            DA.Fill(gdtMAESTROSHRS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetMAESTROSHRS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Returns the SIEXISTE text when sp_CLS_CALCULO_GetMaestrosHoras_ exists in the database and
    ''' "" when it does not. When the check itself fails it returns Nothing, because the Catch
    ''' leaves the function result unassigned.
    ''' </summary>
    Private Function ExisteStp() As String
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Dim resp As String = ""
        Dim DT As DataTable = New DataTable
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.Text
            ' OBJECT_ID yields NULL for a missing object, and then the batch returns no result set
            ' at all. Fill then adds no rows, so resp stays "".
            SQLCMD.CommandText = "IF OBJECT_ID('[dbo].[sp_CLS_CALCULO_GetMaestrosHoras_]') IS NOT NULL BEGIN select '1' AS SIEXISTE END"
            SQLCMD.CommandTimeout = 30000

            DA.Fill(DT)
            If Not DT Is Nothing Then
                If DT.Rows.Count > 0 Then
                    resp = DT.Rows(0)("SIEXISTE")
                Else
                    resp = ""
                End If
            Else
                resp = ""
            End If

            ExisteStp = resp

        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.ExisteStp : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
            DT.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs sp_CLS_CALCULO_ExisteMaestrosHoras_ for a company and period on the CONN_STRING_SIST
    ''' connection. It returns the SIEXISTE column of the first row, and the general path loads
    ''' gdtMAESTROSHRS only when that is SI.
    ''' </summary>
    Private Function ExisteMaestroHrs(cveemp As String, cveper As String) As String
        Dim CONN As SqlConnection
        Dim SQLCMD As SqlCommand
        Dim DA As SqlDataAdapter
        Dim DT As New DataTable
        Try
            CONN = New SqlConnection(gCONFIG.CONN_STRING_SIST)
            CONN.Open()
            SQLCMD = New SqlCommand
            SQLCMD.Connection = CONN
            SQLCMD.CommandTimeout = 30000
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_ExisteMaestrosHoras_"

            SQLCMD.Parameters.Add("@CVEEMPRESA", cveemp.Trim)
            SQLCMD.Parameters.Add("@CVEPERIODO", cveper.Trim)

            DA = New SqlDataAdapter(SQLCMD)

            DA.Fill(DT)
            ' With no rows, Rows(0) throws. The Catch shows the message and the function returns
            ' Nothing, which the caller's = "SI" test treats as not SI.
            ExisteMaestroHrs = DT.Rows(0)("SIEXISTE")
        Catch ex As Exception
            MessageBox.Show("ExisteMaestroHrs : " & ex.Message)
        Finally
            ' Each object is checked for Nothing because a failure before its assignment leaves it
            ' unset. The connection is closed first and disposed last.
            If CONN IsNot Nothing Then CONN.Close()
            If SQLCMD IsNot Nothing Then SQLCMD.Dispose()
            DT.Dispose()
            If DA IsNot Nothing Then DA.Dispose()
            If CONN IsNot Nothing Then CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtTRABAJADORES with one worker by key, replacing a general run's list; the key is
    ''' sent untrimmed.
    ''' </summary>
    Public Function SetTRABAJADOrINDIVIDUAL(ClaveTrabajador As String)

        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorACalcular_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            gdtTRABAJADORES = New DataTable
            DA.Fill(gdtTRABAJADORES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetTRABAJADOrINDIVIDUAL : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtMOVIMIENTOS with one worker's movements between FechaI and FechaF; the finiquito
    ''' path ends the window at FechaBaja.
    ''' </summary>
    Public Function SetMOVIMIENTOsIndividual(ClaveTrabajador As String, FechaI As Date, FechaF As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorMovimientos_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)

            gdtMOVIMIENTOS = New DataTable
            DA.Fill(gdtMOVIMIENTOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetMOVIMIENTOsIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtFALTAS with one worker's rows from sp_CLS_CALCULO_GetTrabajadorAusentismos_.
    ''' SetFALTAsREINGRESoIndividual and GetAusentismosByTrabajador run the same procedure.
    ''' </summary>
    Public Function SetAUSENTISMOsIndividual(ClaveTrabajador As String, FechaI As Date, FechaF As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorAusentismos_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)

            gdtFALTAS = New DataTable
            DA.Fill(gdtFALTAS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetAUSENTISMOsIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Runs the same query as SetAUSENTISMOsIndividual but returns the table instead of storing it,
    ''' so no global changes. If Open or Fill fails, the result is never assigned and the caller
    ''' gets Nothing.
    ''' </summary>
    Public Function GetAusentismosByTrabajador(ClaveTrabajador As String, FechaI As Date, FechaF As Date) As DataTable
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorAusentismos_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)

            Dim dt As DataTable = New DataTable
            DA.Fill(dt)
            GetAusentismosByTrabajador = dt

        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.GetAusentismosByTrabajador : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtAUSENTISMOSc with one worker's rows from the ConSueldo procedure, replacing the
    ''' general run's rows.
    ''' </summary>
    Public Function SetAUSENTISMOsConSueldoIndividual(ClaveTrabajador As String, FechaI As Date, FechaF As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorAusentismosConSueldo_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)

            gdtAUSENTISMOSc = New DataTable
            DA.Fill(gdtAUSENTISMOSc)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetAUSENTISMOsConSueldoIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtINCAPACIDADES with one worker's rows. gdtINCAPACIDADEsFIN reads the same procedure,
    ''' on the individual path for a different window.
    ''' </summary>
    Public Function SetINCAPACIDADESIndividual(Clavetrabajador As String, FechaI As Date, FechaF As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorIncapacidades_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", Clavetrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)

            gdtINCAPACIDADES = New DataTable
            DA.Fill(gdtINCAPACIDADES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtVACACIONES with one worker's rows in the window given; the finiquito path ends it
    ''' at FechaBaja.
    ''' </summary>
    Public Function SetVACACIONEsIndividual(ClaveTrabajador As String, FechaI As Date, FechaF As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorVacaciones_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)

            gdtVACACIONES = New DataTable
            DA.Fill(gdtVACACIONES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetVACACIONEsIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtVACACIONESSALDOS from the FINIQUITO procedure for one worker. Only the worker key
    ''' is sent, with no date.
    ''' </summary>
    Public Function SetVACACIONEsSALDOS(ClaveTrabajador As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN

            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_FINIQUITO_GetTrabajadorVacacionesSaldos_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)

            gdtVACACIONESSALDOS = New DataTable
            DA.Fill(gdtVACACIONESSALDOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetVACACIONEsSALDOS : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDESCANSOS with one worker's rows for the window given.
    ''' </summary>
    Public Function SetDESCANSOsIndividual(ClaveTrabajador As String, FechaI As Date, FechaF As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorDescansos_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)

            gdtDESCANSOS = New DataTable
            DA.Fill(gdtDESCANSOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetDESCANSOsIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same procedure and parameters as SetAUSENTISMOsIndividual, stored in gdtFALTAsREINGRESO
    ''' instead of gdtFALTAS.
    ''' </summary>
    Public Function SetFALTAsREINGRESoIndividual(ClaveTrabajador As String, FechaI As Date, FechaF As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorAusentismos_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)

            gdtFALTAsREINGRESO = New DataTable
            DA.Fill(gdtFALTAsREINGRESO)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetFALTAsREINGRESoIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as SetINCAPACIDADESIndividual, stored in gdtINCAPACIDADEsFIN. The individual
    ''' path passes the absence window here; the finiquito path passes the disability range.
    ''' </summary>
    Public Function SetINCAPACIDADEsFINIndividual(ClaveTrabajador As String, FechaI As Date, FechaF As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN

            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorIncapacidades_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_i", FechaI)
            SQLCMD.Parameters.Add("@fecha_f", FechaF)


            gdtINCAPACIDADEsFIN = New DataTable
            DA.Fill(gdtINCAPACIDADEsFIN)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetINCAPACIDADEsFINIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtDATOsANTERIORES for one worker by sending the month name and year of FechaI to a
    ''' procedure, where SetDATOsANTERIORES joins the month into SQL text instead. Errors here are
    ''' shown under the label SetINCAPACIDADESIndividual.
    ''' </summary>
    Public Function SetDATOsANTERIOREsIndividual(ClaveTrabajador As String, FechaI As Date)
        Dim mes As String
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            ' Month returns 1 to 12, so mes is always set before it is sent.
            Select Case Month(FechaI)
                Case 1 : mes = "enero"
                Case 2 : mes = "febrero"
                Case 3 : mes = "marzo"
                Case 4 : mes = "abril"
                Case 5 : mes = "mayo"
                Case 6 : mes = "junio"
                Case 7 : mes = "julio"
                Case 8 : mes = "agosto"
                Case 9 : mes = "septiembre"
                Case 10 : mes = "octubre"
                Case 11 : mes = "noviembre"
                Case 12 : mes = "diciembre"
            End Select
            CONN.Open()
            SQLCMD.Connection = CONN

            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorDatosAnteriores_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            ' The month goes in as a parameter value, so the procedure receives the month name as
            ' text, such as julio for a date in July. @anio gets the year as an Integer.
            SQLCMD.Parameters.Add("@mes", mes)
            SQLCMD.Parameters.Add("@anio", FechaI.Year)

            gdtDATOsANTERIORES = New DataTable
            DA.Fill(gdtDATOsANTERIORES)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetINCAPACIDADESIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtACUMULADOS for one worker as of FechaI. The individual path passes the cut start
    ''' date; the finiquito path passes FechaFiniquito.
    ''' </summary>
    Public Function SetACUMULADOsIndividual(ClaveTrabajador As String, FechaI As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandTimeout = 30000
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetAcumuladosByTrabajador_"

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@fecha_inicio_periodo", FechaI)

            gdtACUMULADOS = New DataTable
            DA.Fill(gdtACUMULADOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetACUMULADOsIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills gdtSALDOS with one worker's rows; no date or company is sent.
    ''' </summary>
    Public Function SetSALDOsIndividual(ClaveTrabajador As String)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetTrabajadorSaldos_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)

            gdtSALDOS = New DataTable
            DA.Fill(gdtSALDOS)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetSALDOsIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as SetPERcNOMINaANTERIORByTrabajador, but the keys go in untrimmed and there
    ''' is no company argument. SetTablasCalculoIndividual uses this one.
    ''' </summary>
    Public Function SetPERcNOMINaANTERIOrIndividual(ClaveTrabajador As String, ClaveNomina As String, FechaInicioPeriodo As Date)
        Dim CONN As SqlConnection = New SqlConnection(gCONFIG.CONN_STRING_BOOK)
        Dim SQLCMD As SqlCommand = New SqlCommand
        Dim DA As SqlDataAdapter = New SqlDataAdapter(SQLCMD)
        Try
            CONN.Open()
            SQLCMD.Connection = CONN
            SQLCMD.CommandType = CommandType.StoredProcedure
            SQLCMD.CommandText = "sp_CLS_CALCULO_GetPERCNominaAnteriorByTrabajador_"
            SQLCMD.CommandTimeout = 30000

            SQLCMD.Parameters.Add("@CLAVE_TRABAJADOR", ClaveTrabajador)
            SQLCMD.Parameters.Add("@CLAVE_NOMINA", ClaveNomina)
            SQLCMD.Parameters.Add("@fecha_inicio_periodo", FechaInicioPeriodo)

            gdtPERcNOMINaANTERIOR = New DataTable
            DA.Fill(gdtPERcNOMINaANTERIOR)
        Catch ex As Exception
            MessageBox.Show("MOD_TABLAS.SetPERcNOMINaANTERIOrIndividual : " & ex.Message)
        Finally
            DA.Dispose()
            SQLCMD.Dispose()
            CONN.Close()
            CONN.Dispose()
        End Try
    End Function
End Module

End Namespace
