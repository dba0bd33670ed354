' Computes per-worker day counts for one payroll period for absence-related concepts: unjustified
' absences, permits, disabilities, tardiness, suspensions and rest days. Most formulas follow the
' same path. A captured value is copied from Cap1 to Total. Otherwise, when the global
' PagoVigencia parameter is "NO", the formula picks a date window from either the period's cut-off
' dates or its own dates, moves the window start to the worker's last movement date when that date
' falls inside, and counts matching rows in a shared global DataTable. Results go into the
' concept's Total, and for most concepts also Cap1. No formula sets a return value. The DAUS
' formula adds up five of these concepts, so it must run after them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO


#Region "DIAS_VARIABLES"

    ''' <summary>
    ''' Counts unjustified absences (tipo 'F') for the worker in gdtFALTAS and stores the count in
    ''' the DIASF concept. The function returns Nothing; its only output is what it writes into
    ''' CONCEPTOS.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '***************************************************************
        'DESCRIPCION:   Formula que calcula los dias de falta injustifi-
        '               cada de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasFaltaInjustificada As Integer = 0

            ' A captured concept keeps the value entered in Cap1 and only mirrors it into Total,
            ' without reading any table. If the concept is not captured and PagoVigencia is
            ' anything other than "NO", neither field is touched, so both keep whatever they held
            ' before.
            If CONCEPTOS("DIASF").Capturado Then
                CONCEPTOS("DIASF").Total = CONCEPTOS("DIASF").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                ' With absence cut-off type "A", the count uses the period's cut-off dates. Any
                ' other value uses the period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                ' If the worker's last movement falls inside the window, earlier records are
                ' excluded by starting the window on that date. Example: window 01/03 to 15/03
                ' with a last movement on 10/03 counts only rows from 10/03 to 15/03. A last
                ' movement outside the window leaves the window unchanged.
                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                ' Both bounds are inclusive and written as day/month/year text. The worker key is
                ' trimmed before it is placed between quotes.
                sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='F')"
                ' Each matching row adds one day, so two rows with the same date count as two
                ' days.
                nDiasFaltaInjustificada = gdtFALTAS.Select(sFiltro).Length

                ' Workers whose payroll type key is "1" are capped at 6 days. For example, 8
                ' matching rows give 6. Other payroll types have no cap.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDiasFaltaInjustificada > 6 Then
                    nDiasFaltaInjustificada = 6
                End If

                ' Cap1 is filled as well as Total because c_DAUS_DiasDeAusentismos adds up the
                ' Cap1 values of this and four other concepts.
                CONCEPTOS("DIASF").Cap1 = nDiasFaltaInjustificada
                CONCEPTOS("DIASF").Total = nDiasFaltaInjustificada
            End If

        Catch ex As Exception
            ' Exceptions, such as a concept key that is missing from the collection, are shown in
            ' a message box prefixed with the method name and are not rethrown. Processing
            ' continues with whatever was written before the failure.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts paternity-permit rows (tipo 'PP') in gdtAUSENTISMOSc and stores the count in the DPXP
    ''' concept. Unlike the other counting formulas here, it does not check PagoVigencia, so an
    ''' uncaptured DPXP is recomputed under any setting. It applies no day cap.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '**********************************************************************
        'DESCRIPCION:   Formula que calcula los dias de permiso de paternidad  
        '               de un Trabajador cuando hay ausentismo
        'RECIBE:        Objeto Trabajador, objeto concepto
        '***********************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasDiasPermisoPaternidad As Integer = 0

            If CONCEPTOS("DPXP").Capturado Then
                CONCEPTOS("DPXP").Total = CONCEPTOS("DPXP").Cap1
            Else

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                ' Uses the same absence cut-off parameter as the faltas-based formulas, even
                ' though it reads a different table.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                ' gdtAUSENTISMOSc is filtered with the same column names as gdtFALTAS: cve146 for
                ' the worker key and fha194 for the date.
                sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='PP')"
                nDiasDiasPermisoPaternidad = gdtAUSENTISMOSc.Select(sFiltro).Length

                ' Cap1 and Total both receive the count, so a later run sees Cap1 set while
                ' Capturado still decides which branch runs.
                CONCEPTOS("DPXP").Cap1 = nDiasDiasPermisoPaternidad
                CONCEPTOS("DPXP").Total = nDiasDiasPermisoPaternidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts disability rows of type 'I' with classification 'E' in gdtINCAPACIDADES and stores
    ''' them in the DINCAP concept. The count is capped by the period category.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '****************************************************************
        'DESCRIPCION:   Formula que calcula los dias de Incapacidad por
        '               Enfermedad o Accidente de Civil de un Trabajador
        '               cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasEnfermedadAccidente As Integer = 0

            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                ' Disability formulas choose their window from a separate parameter,
                ' TipoCorteIncapacidades. The absence and disability windows can therefore differ
                ' within the same period.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                ' This table uses CLAVE_TRABAJADOR and FECHA instead of cve146 and fha194. Rows
                ' must match both tipo 'I' and classification 'E'.
                sFiltro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                nDiasEnfermedadAccidente = gdtINCAPACIDADES.Select(sFiltro).Length

                ' The cap depends on the first letter of the period category, not on the worker's
                ' payroll type. A category starting with "S" and 9 rows gives 6. An empty category
                ' yields "" from Mid, so neither cap applies.
                If Mid(PERIODO.Categoria, 1, 1) = "S" And nDiasEnfermedadAccidente > 6 Then 'Solo Diario limitado a 6 Dias
                    nDiasEnfermedadAccidente = 6
                End If

                ' The 15-day cap needs all of these: a category starting with "Q", a worker
                ' CategoriaFactor of "C", and PagoConfianza true. For example, 18 rows give 15,
                ' but 18 stays 18 when PagoConfianza is false. VB's And evaluates every operand.
                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And nDiasEnfermedadAccidente > 15 Then 'Solo quincenal confianza limitado a 15 Dias
                    nDiasEnfermedadAccidente = 15
                End If

                CONCEPTOS("DINCAP").Cap1 = nDiasEnfermedadAccidente
                CONCEPTOS("DINCAP").Total = nDiasEnfermedadAccidente
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts disability rows of type 'I' with classification 'M' into the DIASM concept. It uses
    ''' the same disability window and the same 6-day and 15-day caps as c_DINCAP_DiasIncapacidadEG.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '****************************************************************
        'DESCRIPCION:   Formula que calcula los dias de Incapacidad por
        '               Maternidad de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasIncapactidadMaternidad As Integer = 0

            If CONCEPTOS("DIASM").Capturado Then
                CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                ' Only the classification letter differs from the DINCAP filter. A row cannot
                ' count under both concepts unless the table holds separate rows for each.
                sFiltro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                nDiasIncapactidadMaternidad = gdtINCAPACIDADES.Select(sFiltro).Length

                If Mid(PERIODO.Categoria, 1, 1) = "S" And nDiasIncapactidadMaternidad > 6 Then 'Solo Diario limitado a 6 Dias
                    nDiasIncapactidadMaternidad = 6
                End If

                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And nDiasIncapactidadMaternidad > 15 Then 'Solo quincenal confianza limitado a 15 Dias
                    nDiasIncapactidadMaternidad = 15
                End If

                ' Both fields are written with the capped value, so Cap1 never exceeds the
                ' applicable cap when it is computed here.
                CONCEPTOS("DIASM").Cap1 = nDiasIncapactidadMaternidad
                CONCEPTOS("DIASM").Total = nDiasIncapactidadMaternidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts disability rows of type 'I' with classification 'T' into the DIAST concept, with the
    ''' same window, caps and capture handling as the other two disability formulas.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '****************************************************************
        'DESCRIPCION:   Formula que calcula los dias de Incapacidad por
        '               Riesgo de Trabajo de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasIncapactidadRT As Integer = 0

            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                sFiltro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(FechaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                nDiasIncapactidadRT = gdtINCAPACIDADES.Select(sFiltro).Length

                ' Example: a category starting with "S" and 7 rows gives 6. A category starting
                ' with "Q" for a worker with factor "C" stays at 7, because 7 is under 15.
                If Mid(PERIODO.Categoria, 1, 1) = "S" And nDiasIncapactidadRT > 6 Then 'Solo Diario limitado a 6 Dias
                    nDiasIncapactidadRT = 6
                End If

                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And nDiasIncapactidadRT > 15 Then 'Solo quincenal confianza limitado a 15 Dias
                    nDiasIncapactidadRT = 15
                End If

                CONCEPTOS("DIAST").Cap1 = nDiasIncapactidadRT
                CONCEPTOS("DIAST").Total = nDiasIncapactidadRT
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'O' in gdtFALTAS for the DIASO concept. It follows the same window and
    ''' 6-day cap rules as c_DIASF_DiasFaltaInjustificada.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '***************************************************************
        'DESCRIPCION:   Formula que calcula los dias de permiso solidario
        '               de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasPermisoSolidario As Integer = 0

            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                ' Shares the gdtFALTAS table with DIASF, DIASP, DIASR and DIASS. Only the tipo
                ' letter tells them apart, so each row counts toward exactly one of these
                ' concepts.
                sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='O')"
                nDiasPermisoSolidario = gdtFALTAS.Select(sFiltro).Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDiasPermisoSolidario > 6 Then
                    nDiasPermisoSolidario = 6
                End If

                ' Cap1 feeds the DAUS Cap1 sum, and Total feeds the DAUS Total sum.
                CONCEPTOS("DIASO").Cap1 = nDiasPermisoSolidario
                CONCEPTOS("DIASO").Total = nDiasPermisoSolidario
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of tipo 'P' in gdtFALTAS for the DIASP concept, with the same capture handling,
    ''' window and payroll-type cap as the other faltas formulas.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '***************************************************************
        'DESCRIPCION:   Formula que calcula los dias de permiso sin 
        '               sueldo de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasPermisoSinSueldo As Integer = 0

            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='P')"
                nDiasPermisoSinSueldo = gdtFALTAS.Select(sFiltro).Length

                ' The cap is applied per concept. A type "1" worker with 5 'F' rows and 4 'P' rows
                ' keeps 5 and 4, totalling 9.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDiasPermisoSinSueldo > 6 Then
                    nDiasPermisoSinSueldo = 6
                End If

                CONCEPTOS("DIASP").Cap1 = nDiasPermisoSinSueldo
                CONCEPTOS("DIASP").Total = nDiasPermisoSinSueldo

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Counts rows of tipo 'R' in gdtFALTAS for the DIASR concept. Each matching row counts as one
    ''' day, however many days that row covers.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '***************************************************************
        'DESCRIPCION:   Formula que calcula los dias de retardo
        '               falta de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasRetardo As Integer = 0

            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='R')"
                nDiasRetardo = gdtFALTAS.Select(sFiltro).Length

                ' Example: a type "1" worker with 7 'R' rows in the window gets 6. A worker of any
                ' other payroll type gets 7.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDiasRetardo > 6 Then
                    nDiasRetardo = 6
                End If

                CONCEPTOS("DIASR").Cap1 = nDiasRetardo
                CONCEPTOS("DIASR").Total = nDiasRetardo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows of tipo 'S' in gdtFALTAS for the DIASS concept, using the same window, capture
    ''' and cap logic as the other faltas-based formulas.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '***************************************************************
        'DESCRIPCION:   Formula que calcula los dias suspendido
        '               de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasSuspendido As Integer = 0

            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='S')"
                nDiasSuspendido = gdtFALTAS.Select(sFiltro).Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And nDiasSuspendido > 6 Then
                    nDiasSuspendido = 6
                End If

                ' Writing both Cap1 and Total keeps them equal after calculation, which makes the
                ' two DAUS sums agree for this concept.
                CONCEPTOS("DIASS").Cap1 = nDiasSuspendido
                CONCEPTOS("DIASS").Total = nDiasSuspendido
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the DAUS concept with the sum of DIASF, DIASO, DIASP, DIASR and DIASS. It must run
    ''' after those five formulas, or it adds up stale or unset values. It does not check Capturado,
    ''' so any value captured for DAUS is overwritten when PagoVigencia is "NO". Under other
    ''' settings it writes nothing.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '***************************************************************
        'DESCRIPCION:   Formula que calcula los dias de ausentismo  
        '               de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give 6. DIASC, DDESC,
                ' DPXP and the three disability concepts are not included.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                ' Totals are added up separately from Cap1. The two sums match whenever each
                ' source concept has Total equal to Cap1, which holds after its own formula writes
                ' both fields or mirrors a captured Cap1.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If
        Catch ex As Exception
            ' A missing key among the six concepts aborts the sum before either DAUS field is
            ' assigned, and the error is only shown in a message box.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'C' in gdtAUSENTISMOSc for the DIASC concept, using the absence cut-off
    ''' window and applying no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '****************************************************************
        'DESCRIPCION:   Formula que calcula los dias de permiso con          
        '               sueldo de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasPermisoConSueldo As Integer = 0

            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' The same gdtAUSENTISMOSc table also holds the 'PP' and 'D' rows read by the
                ' paternity and rest-day formulas.
                nDiasPermisoConSueldo = gdtAUSENTISMOSc.Select(sFiltro).Length

                ' Only Total is assigned here, so Cap1 keeps whatever value it had before the
                ' call.
                CONCEPTOS("DIASC").Total = nDiasPermisoConSueldo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'D' in gdtAUSENTISMOSc for the DDESC concept. Like DIASC, it writes only
    ''' Total when computing and applies no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        '****************************************************************
        'DESCRIPCION:   Formula que calcula los dias de                  
        '               Descanso por Trabajo de un Trabajador cuando hay ausentismo
        '****************************************************************
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR, CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS, PERIODO As CLS_PERIODO = mPERIODO

            Dim sFiltro As String

            Dim nDiasDescanso As Integer = 0

            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaI As DateTime
                Dim FechaF As DateTime

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then
                    FechaI = TRABAJADOR.FechaUltimoMov
                End If

                sFiltro = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(FechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaF, "dd/MM/yyyy") & "') and (tipo ='D')"
                ' Each row matching the worker, the inclusive date window and tipo 'D' adds one
                ' rest day. An empty table or no matches gives 0.
                nDiasDescanso = gdtAUSENTISMOSc.Select(sFiltro).Length

                CONCEPTOS("DDESC").Total = nDiasDescanso
            End If
        Catch ex As Exception
            ' On error, DDESC keeps whatever Total it had before the call, and the message box
            ' names this method.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

#End Region

End Class
