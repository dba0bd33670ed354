' Implements two ways of running a payroll calculation for one worker and period. The partial
' CLS_DISENOS runs its special-period calculation by calling in-process concept routines in a
' fixed order. CLS_NOMINA_BASE_SQL does each calculation kind the same way: it fetches a list of
' concepts by a numeric id and hands it to ProcesarCalculo. ProcesarCalculo saves a per-worker
' calculation row, with absence counts taken from global DataTables, and then runs one stored
' procedure per concept. Each procedure's outputs are written back into mCONCEPTOS and saved per
' concept. All entry points share mCONCEPTOS as the place where results build up.
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessEntities
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.EntityObjects
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.Espirit.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports System.Runtime.CompilerServices
Imports LORVAVEX.ESPIRIT.EntityObjects.CLS_EVENTOSNOMINAInfo
Partial Public Class CLS_DISENOS
    Implements I_FORMULARIO


    ''' <summary>
    ''' Runs the special-period calculation as an ordered chain over the same mCONCEPTOS collection.
    ''' Worked days and salary come first, then perceptions, exempt amounts, tax, IMSS, Infonavit
    ''' and FONACOT. Perceptions and deductions are totaled last, and c_CHEQ_NOMINA_ELECTRONICA2_
    ''' runs at the end. Later steps read what earlier steps wrote, so reordering the calls changes
    ''' the results.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            ' When CalcularNomina is False, no step runs and mCONCEPTOS is left as received.
            If mTRABAJADOR.CalcularNomina Then

                ' Worked days are computed before the salary call on the next line, which is
                ' passed "N" as its last argument.
                Call c_DVIG_DiasTrabajadosContingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                Call p_01C_Sueldo_Contingencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, "N")

                Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' First perception total, taken before any tax or deduction step has run.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The table code is trimmed before the compare, so " 99 " also matches. For that
                ' code, the tax routine is chosen by gPARAMS02.ISPTProyectaPeriodo. Any other code
                ' goes to d_51_ISPT_SegunTabla.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    ' Only the values 1, 2 and 3 are handled. Any other value runs no tax step and
                    ' leaves the tax concept as it was.
                    Select Case gPARAMS02.ISPTProyectaPeriodo
                        Case 1
                            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 2
                            d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                        Case 3
                            d_51_ISPT_ProyectaSUBSMen(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "N")
                    End Select
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' The IMSS, Infonavit and FONACOT steps run after tax. The first two also receive
                ' the balances and overtime collections.
                Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                Call d_57A_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' Perceptions are totaled a second time, after the tax and deduction steps, so
                ' this total reflects the concept values as they stand at this point.
                Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs last, after both totals have been refreshed.
                Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            ' An exception stops the remaining steps and is passed on to the caller. Values
            ' already written to mCONCEPTOS by earlier steps stay in place.
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' The body is empty, so a call changes nothing. The catch shows a message and does not
    ''' rethrow, so the caller continues.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Same empty shape as ProcesarCalculoContingencia: nothing is computed, and any exception is
    ''' only shown, never passed on.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class


#Region "PROCEDIMIENTOS PARA CALCULO NOMINA MINETRA"

''' <summary>
''' Implements I_FORMULARIO by running database stored procedures instead of in-process routines.
''' Each public entry point differs only in the numeric id it passes to GetConceptosCalculo.
''' </summary>
Public Class CLS_NOMINA_BASE_SQL
    Implements I_FORMULARIO
    ''' <summary>
    ''' Uses concept set 1. Any exception is shown in a message box and then rethrown, so the caller
    ''' still sees the failure.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            Dim ConceptosCalculoBusinessLayer As New CLS_ConceptosCalculoBAL
            Dim ConceptosCalculoInfo As New List(Of CLS_ConceptosCalculoInfo)

            ' ResetCalculo runs only in this entry point. The aguinaldo, savings fund,
            ' special-period and PTU entry points skip it.
            ConceptosCalculoBusinessLayer.ResetCalculo()
            ConceptosCalculoInfo = ConceptosCalculoBusinessLayer.GetConceptosCalculo(1)

            ProcesarCalculo(ConceptosCalculoInfo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoNomina : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>A worker whose payroll is not calculated gets no pay (the engine calls this), as in CLS_NOMINA_BASE.</summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Creates a fresh CLS_NOMINA_BASE on every call, so nothing carries over between calls.
        Return New CLS_NOMINA_BASE().c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
    End Function
    ''' <summary>
    ''' Same flow as ProcesarCalculoNomina but with concept set 2 and no ResetCalculo.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            Dim ConceptosCalculoBusinessLayer As New CLS_ConceptosCalculoBAL
            Dim ConceptosCalculoInfo As New List(Of CLS_ConceptosCalculoInfo)

            ConceptosCalculoInfo = ConceptosCalculoBusinessLayer.GetConceptosCalculo(2)

            ProcesarCalculo(ConceptosCalculoInfo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Concept set 3, no ResetCalculo, and rethrows after the message.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            Dim ConceptosCalculoBusinessLayer As New CLS_ConceptosCalculoBAL
            Dim ConceptosCalculoInfo As New List(Of CLS_ConceptosCalculoInfo)

            ConceptosCalculoInfo = ConceptosCalculoBusinessLayer.GetConceptosCalculo(3)

            ProcesarCalculo(ConceptosCalculoInfo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoFondoAhorro : " & ex.Message)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the CLS_DISENOS version, this runs whatever concepts set 4 returns rather than a
    ''' fixed chain of routines.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try

            Dim ConceptosCalculoBusinessLayer As New CLS_ConceptosCalculoBAL
            Dim ConceptosCalculoInfo As New List(Of CLS_ConceptosCalculoInfo)

            ConceptosCalculoInfo = ConceptosCalculoBusinessLayer.GetConceptosCalculo(4)

            ProcesarCalculo(ConceptosCalculoInfo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)

        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses id 6. No entry point in this class asks for id 5.
    ''' </summary>
    Public Sub ProcesarCalculoPTU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU
        Try
            Dim ConceptosCalculoBusinessLayer As New CLS_ConceptosCalculoBAL
            Dim ConceptosCalculoInfo As New List(Of CLS_ConceptosCalculoInfo)

            ConceptosCalculoInfo = ConceptosCalculoBusinessLayer.GetConceptosCalculo(6)

            ProcesarCalculo(ConceptosCalculoInfo, mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mHORAsEXTRAS, mANUALES)
        Catch ex As Exception
            MessageBox.Show("CLS_NOMINA_BASE_SQL.ProcesarCalculoPTU : " & ex.Message)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Does two phases in order. It first writes the worker's calculation row, with absence counts,
    ''' through CLS_TrabajadoresCalculoBAL. It then runs one stored procedure per concept in list
    ''' order. Every Clave in ConceptosCalculoInfo is used as an index into mCONCEPTOS, so each
    ''' listed concept must already exist there.
    ''' </summary>
    Public Sub ProcesarCalculo(ConceptosCalculoInfo As List(Of CLS_ConceptosCalculoInfo), mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the catch can report the last procedure name that was set.
        Dim StoreProcedure As String = ""
        Try

            ' ACTUALZAR LA TABLA DE TRABAJADORES CALCULO
            Dim BusinessLayerTC As New CLS_TrabajadoresCalculoBAL
            Dim EntityObjectTC As New CLS_TrabajadoresCalculoInfo

            'ACTUALIZAR ENTIDAD DE LA TABLA DE TRABAJADORES CALRULO 
            'SE HACE ESTO PARA QUE TRAIGA LAS PSOCIONES RESERVADAS CONTENIDAS EN EL OBJETO 
            'EntityObjectTC ANTES DE ASIGNARLE LOS VALORES DE LA ENTIDAD DE TRABAJADORES
            ' PORQUE SI NO SE LOS CARGA POR QUE NO VIENEN EN LA ENTIDAD DE TRABAJADORES
            EntityObjectTC = BusinessLayerTC.GetEntityObject(mTRABAJADOR.Clave.Trim)

            ' The worker's current values overwrite the loaded row field by field. Fields not
            ' assigned here keep the values GetEntityObject returned.
            EntityObjectTC.Clave = mTRABAJADOR.Clave.Trim
            EntityObjectTC.ClaveCompania = mTRABAJADOR.ClaveCompania.Trim
            EntityObjectTC.ClaveSucursal = mTRABAJADOR.ClaveSucursal.Trim

            ' A date with a year of 1900 or earlier is stored as 1900-01-01. That includes an
            ' unset Date, whose year is 1, so the row never gets a year-1 date.
            EntityObjectTC.FechaUltimoMov = If(mTRABAJADOR.FechaUltimoMov.Year > 1900, mTRABAJADOR.FechaUltimoMov, "1900-01-01")
            EntityObjectTC.ClaveTipoNomina = mTRABAJADOR.ClaveTipoNomina.Trim
            EntityObjectTC.DiasTrabajados = mTRABAJADOR.DiasTrabajados
            EntityObjectTC.TipoTrabajador = mTRABAJADOR.TipoTrabajador.Trim
            EntityObjectTC.SueldoIntegrado = mTRABAJADOR.SueldoIntegrado
            EntityObjectTC.SueldoDiario = mTRABAJADOR.SueldoDiario
            EntityObjectTC.CategoriaFactor = mTRABAJADOR.CategoriaFactor.Trim
            EntityObjectTC.DiasMovimiento = mTRABAJADOR.DiasMovimiento
            EntityObjectTC.SalarioAnterior = mTRABAJADOR.SalarioAnterior
            EntityObjectTC.ClaveDepartamento = mTRABAJADOR.ClaveDepartamento.Trim
            EntityObjectTC.ClavePuesto = mTRABAJADOR.ClavePuesto.Trim
            EntityObjectTC.Descanso1 = mTRABAJADOR.Descanso1.Trim
            EntityObjectTC.f_pvaca = mTRABAJADOR.f_pvaca

            EntityObjectTC.FechaIngreso = If(mTRABAJADOR.FechaIngreso.Year > 1900, mTRABAJADOR.FechaIngreso, "1900-01-01")
            EntityObjectTC.FechaAlta = If(mTRABAJADOR.FechaAlta.Year > 1900, mTRABAJADOR.FechaAlta, "1900-01-01")

            EntityObjectTC.f_vaca = mTRABAJADOR.f_vaca
            EntityObjectTC.Aplica_Uma = mTRABAJADOR.Aplica_Uma.Trim

            EntityObjectTC.FechaIniciaCredito = If(mTRABAJADOR.FechaIniciaCredito.Year > 1900, mTRABAJADOR.FechaIniciaCredito, "1900-01-01")
            EntityObjectTC.FechaOtorgamiento = If(mTRABAJADOR.FechaOtorgamiento.Year > 1900, mTRABAJADOR.FechaOtorgamiento, "1900-01-01")
            EntityObjectTC.ValorCredito = mTRABAJADOR.ValorCredito
            EntityObjectTC.TipoFactor = mTRABAJADOR.TipoFactor.Trim

            ' The Boolean result is stored as 1 or 0.
            EntityObjectTC.MovimientoEnPeriodoActual = If(mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal), 1, 0)

            'fechas de control de ausentismo : calculo trabajadores tiene fecha cortes [30,60,90,120] pagovigencia.SI =fechas, PagoVigencia.NO = fechas de corte ausentismo
            'aqui se graba el calculo del ausentismo
            With mTRABAJADOR
                Dim FechaInicialAusentismo, FechaFinalAusentismo As Date
                Dim CLAUS As String

                ' Absence counts are recomputed only when PagoVigencia is "NO". Otherwise DIASF,
                ' DVAC and the other counts keep the values loaded from the existing row.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Type "A" counts over the period's cut-off dates. Any other type counts over
                    ' the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicialAusentismo = mPERIODO.FechaCorteInicial
                        FechaFinalAusentismo = mPERIODO.FechaCorteFinal
                    Else
                        FechaInicialAusentismo = mPERIODO.FechaInicial
                        FechaFinalAusentismo = mPERIODO.FechaFinal
                    End If

                    ' A last movement inside the window moves the window start to that date.
                    ' Example: with a window from 1 to 15 and a last movement on the 10th, only 10
                    ' to 15 is counted.
                    If (.FechaUltimoMov >= FechaInicialAusentismo) And (.FechaUltimoMov <= FechaFinalAusentismo) Then
                        FechaInicialAusentismo = .FechaUltimoMov
                    End If

                    ' Each count is the number of matching rows for this worker in the window,
                    ' with both ends included. gdtFALTAS is filtered on cve146/fha194 and a single
                    ' tipo letter.
                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                        "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                        "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                        "(tipo ='F')"
                    EntityObjectTC.DIASF = gdtFALTAS.Select(CLAUS).Length

                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                        "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                        "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                        "(tipo ='PP')"
                    ' DPXP, DIASC, DDESC and DIASX use the same column names as gdtFALTAS, but
                    ' they count rows from gdtAUSENTISMOSc.
                    EntityObjectTC.DPXP = gdtAUSENTISMOSc.Select(CLAUS).Length

                    ' Disability rows are in gdtINCAPACIDADES under CLAVE_TRABAJADOR/FECHA, all
                    ' with tipo 'I'. They are split by clasificacion 'E', 'M' and 'T' into DINCAP,
                    ' DIASM and DIAST.
                    CLAUS = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and " &
                     "(FECHA>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                     "FECHA<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                     "(tipo ='I') and " &
                     "(clasificacion = 'E')"
                    EntityObjectTC.DINCAP = gdtINCAPACIDADES.Select(CLAUS).Length

                    CLAUS = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and " &
                     "(FECHA>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                     "FECHA<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                     "(tipo ='I') and " &
                     "(clasificacion = 'M')"
                    EntityObjectTC.DIASM = gdtINCAPACIDADES.Select(CLAUS).Length

                    CLAUS = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and " &
                    "(FECHA>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                    "FECHA<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                    "(tipo ='I') and " &
                    "(clasificacion = 'T')"
                    EntityObjectTC.DIAST = gdtINCAPACIDADES.Select(CLAUS).Length

                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                        "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                        "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                        "(tipo ='O')"
                    EntityObjectTC.DIASO = gdtFALTAS.Select(CLAUS).Length

                    'SALIDAS MANUALES
                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                    "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                    "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                    "(tipo ='P')"
                    EntityObjectTC.DIASP = gdtFALTAS.Select(CLAUS).Length

                    'DESCANZOS DE CICLO
                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                        "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                        "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                        "(tipo ='R')"
                    EntityObjectTC.DIASR = gdtFALTAS.Select(CLAUS).Length

                    'SUSPENSIONES
                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                         "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                                       "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                                       "(tipo ='S')"
                    EntityObjectTC.DIASS = gdtFALTAS.Select(CLAUS).Length
                    'comision
                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                         "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                                       "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                                       "(tipo ='C')"
                    EntityObjectTC.DIASC = gdtAUSENTISMOSc.Select(CLAUS).Length

                    'dias descompensados
                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                    "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                                  "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                                  "(tipo ='D')"
                    EntityObjectTC.DDESC = gdtAUSENTISMOSc.Select(CLAUS).Length

                    'dias incidencias
                    CLAUS = "(cve146='" & .Clave.Trim & "') and " &
                  "(fha194>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                                  "fha194<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                                  "(tipo ='X')"
                    EntityObjectTC.DIASX = gdtAUSENTISMOSc.Select(CLAUS).Length

                    'dias de vacaciones
                    CLAUS = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and " &
                    "(FECHA>='" & Format(FechaInicialAusentismo, "dd/MM/yyyy") & "' and " &
                     "FECHA<='" & Format(FechaFinalAusentismo, "dd/MM/yyyy") & "') and " &
                     "(CLAVE_AUSENTISMO ='V')"
                    EntityObjectTC.DVAC = gdtVACACIONES.Select(CLAUS).Length
                End If

            End With

            ' The worker row is saved before any concept procedure runs. An error here ends the
            ' method before the loop, so the reported procedure name is still empty.
            BusinessLayerTC.Save(EntityObjectTC)

            ' EJECUTAR EL CALCULO DE NOMINA !!
            Dim cBL As New CLS_ConceptosCalculoBAL
            ' Concepts run one at a time in the order the list gives. Each result is stored in
            ' mCONCEPTOS and saved before the next procedure starts.
            For Each cInfo In ConceptosCalculoInfo
                Dim ProceduresDbInfo As New CLS_ProceduresDbInfo
                Dim ProceduresDbBusinessLayer As New CLS_ProceduresDbBAL
                Dim ProgramParametersBusinessLayer As New CLS_ProgramParametersBAL
                Dim Parameters As New Hashtable
                Dim ReturnValues As New Hashtable

                ' The procedure record is looked up by the concept's IdProcedimiento, and its Name
                ' becomes the stored procedure name.
                ProceduresDbInfo = ProceduresDbBusinessLayer.GetEntityObjects(cInfo.IdProcedimiento)

                ' Every procedure receives the same four inputs: concept key @E, worker key @T,
                ' period key @P, and the captured flag @ISCAP.
                Parameters.Add("@E", cInfo.Clave)
                Parameters.Add("@T", mTRABAJADOR.Clave.ToString.Trim)
                Parameters.Add("@P", mPERIODO.Clave.ToString.Trim)

                ' @ISCAP is "1" when the concept in mCONCEPTOS is marked Capturado, and "0"
                ' otherwise.
                Parameters.Add("@ISCAP", If(mCONCEPTOS(cInfo.Clave).Capturado, "1", "0"))

                ' These six keys are the output parameters read back after the call. Each starts
                ' at 0.
                ReturnValues.Add("@CAP1", 0)
                ReturnValues.Add("@CAP2", 0)
                ReturnValues.Add("@CAP3", 0)
                ReturnValues.Add("@TOTAL", 0)
                ReturnValues.Add("@EXENTO", 0)
                ReturnValues.Add("@GRAVADO", 0)
                ' Lets the Windows Forms message loop process pending events between procedures,
                ' so the window keeps responding during a long run.
                Application.DoEvents()
                ' Prefixes "usp_" to the stored name. For example, a Name of Sueldo runs
                ' usp_Sueldo.
                StoreProcedure = String.Format("usp_{0}", ProceduresDbInfo.Name)
                SqlHelper.ExecuteStoredProcedure(StoreProcedure, Parameters, ReturnValues, LORVAVEX.PROCNASA.[GLOBAL].CONFIG.SystemConnectionString, 0)
                ' An output that comes back as DBNull is stored as "0", so each concept field
                ' always gets a value.
                mCONCEPTOS(cInfo.Clave).Cap1 = If(IsDBNull(ReturnValues("@CAP1")), "0", ReturnValues("@CAP1"))
                mCONCEPTOS(cInfo.Clave).Cap2 = If(IsDBNull(ReturnValues("@CAP2")), "0", ReturnValues("@CAP2"))
                mCONCEPTOS(cInfo.Clave).Cap3 = If(IsDBNull(ReturnValues("@CAP3")), "0", ReturnValues("@CAP3"))
                mCONCEPTOS(cInfo.Clave).Total = If(IsDBNull(ReturnValues("@TOTAL")), "0", ReturnValues("@TOTAL"))
                mCONCEPTOS(cInfo.Clave).Exento = If(IsDBNull(ReturnValues("@EXENTO")), "0", ReturnValues("@EXENTO"))
                mCONCEPTOS(cInfo.Clave).Gravado = If(IsDBNull(ReturnValues("@GRAVADO")), "0", ReturnValues("@GRAVADO"))

                ' Only Cap1 to Cap3 and Total are copied to cInfo before it is saved. Exento and
                ' Gravado stay in mCONCEPTOS only.
                cInfo.Cap1 = mCONCEPTOS(cInfo.Clave).Cap1
                cInfo.Cap2 = mCONCEPTOS(cInfo.Clave).Cap2
                cInfo.Cap3 = mCONCEPTOS(cInfo.Clave).Cap3
                cInfo.Total = mCONCEPTOS(cInfo.Clave).Total

                cBL.Save(cInfo)
            Next
        Catch ex As Exception
            ' Passes the last procedure name that was set and ex.Message on to the caller. A
            ' failure before the loop starts gives no procedure name.
            Throw New Exception(String.Format("Favor de revisar el calculo del StoreProcedure : {0} ", StoreProcedure) & ex.Message, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches the CLS_DISENOS version: the body is empty, and any exception is shown but not
    ''' rethrown.
    ''' </summary>
    Public Sub ProcesarCalculoContingencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The body is empty. An exception produces only a message box, and control returns normally to
    ''' the caller.
    ''' </summary>
    Public Sub ProcesarCalculoEspecial2(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try

            If mTRABAJADOR.CalcularNomina Then

            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
End Class

#End Region
