' Computes day-count payroll concepts for one worker and one period. It counts dated rows in
' shared in-memory tables (incapacities, absences, absence types and vacations) and writes the
' counts into a keyed concept collection. Each counter follows the same path: if the concept was
' captured by hand, its Cap1 becomes the Total; otherwise a date window is chosen from global
' parameters, narrowed by the worker's last movement date, and the number of matching rows becomes
' the day count. Results travel only through the concept collection, and the functions return no
' value. The payroll-days and social-welfare methods read totals that the counters write, so the
' counters must run before them. Errors are shown in a message box and swallowed, which leaves the
' affected totals as they were.
Imports LORVAVEX.ESPIRIT.MOD_COMISION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Espirit_INVERT.ESPIRIT
Imports LORVAVEX.GLOBALES
Imports LORVAVEX.ESPIRIT.MOD_BASE
Imports LORVAVEX.ESPIRIT.MOD_OPERACIONES_SQL
Imports LORVAVEX.LOGIC
Imports System.Data.OleDb
Imports LORVAVEX.CLIENTE

' *****************************************************************************************
' *   NOMBRE: CLS_IXLEDOR ** DIAS
' * CREACION: 6 DE SEPTIEMBRE DEL 2012
' *****************************************************************************************
Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim j As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            ' A captured concept keeps the value typed into Cap1, and the incapacity table is not
            ' consulted at all in that case.
            If Conceptos("DIAST").Capturado Then
                Conceptos("DIAST").Total = Conceptos("DIAST").Cap1
            Else
                ' Only the exact string "NO" enables counting. Any other value leaves DIAST's
                ' Total unchanged from whatever it held before this call.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    ' Incapacities use their own cut type. Setting TipoCorteIncapacidades to "A"
                    ' switches this counter to the period's cut-off dates, while the absence
                    ' counters follow TipoCorteAusentismo independently.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mFechaInicial = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicial = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    ' When the last movement date falls inside the window, counting starts there.
                    ' For example, a window from the 1st to the 15th with a movement on the 10th
                    ' counts only the 10th to the 15th. A movement outside the window leaves the
                    ' window untouched. Both bounds are inclusive.
                    If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = Trabajador.FechaUltimoMov
                    End If

                    ' The worker key is trimmed before it is embedded in the filter, and both
                    ' dates are written as day/month/year text.
                    mSelect = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                    ' Each matching row counts as one day, so two rows for the same date add two
                    ' to the count.
                    j = gdtINCAPACIDADES.Select(mSelect).Length
                    ' Caps the count by period category: a category whose first character is "S"
                    ' allows at most 6 days, so 8 matching rows become 6.
                    If Mid(Periodo.Categoria, 1, 1) = "S" And j > 6 Then
                        j = 6
                    End If
                    ' A category starting with "Q" caps at 15, but only when the worker's
                    ' CategoriaFactor is "C" and PagoConfianza is enabled. Other categories keep
                    ' the raw count.
                    If Mid(Periodo.Categoria, 1, 1) = "Q" And Trabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And j > 15 Then
                        j = 15
                    End If
                    ' Unlike the C, D, X and vacation counters, this one writes Cap1 as well, so
                    ' later sums over Cap1 see the computed count.
                    Conceptos("DIAST").Cap1 = j
                    Conceptos("DIAST").Total = j
                End If
            End If
        Catch ex As Exception
            ' Any failure, such as a missing concept key or table, is reported and swallowed.
            ' DIAST keeps whatever values were set before the failure.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts absence rows of type O for the worker and stores the count in Cap1 and Total of
    ''' DIASO. It uses the absence cut type and the same window rules as the incapacity counter.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mFalta As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("DIASO").Capturado Then
                Conceptos("DIASO").Total = Conceptos("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicial = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = Trabajador.FechaUltimoMov
                    End If

                    ' Absence rows are filtered on their own columns, cve146 for the worker key
                    ' and fha194 for the date, with inclusive bounds on both ends.
                    mSelect = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                    mFalta = gdtFALTAS.Select(mSelect).Length

                    ' Workers whose trimmed ClaveTipoNomina is "1" are capped at 6 days, so 9 rows
                    ' give 6. Any other payroll type keeps the raw count.
                    If Trabajador.ClaveTipoNomina.Trim = "1" And mFalta > 6 Then
                        mFalta = 6
                    End If
                    Conceptos("DIASO").Cap1 = mFalta
                    Conceptos("DIASO").Total = mFalta

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same counting as the type O counter to type P rows, writing DIASP with the same
    ''' 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mFalta As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("DIASP").Capturado Then
                Conceptos("DIASP").Total = Conceptos("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicial = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = Trabajador.FechaUltimoMov
                    End If

                    ' Only the tipo letter differs from the other gdtFALTAS filters; the window
                    ' and worker match are identical.
                    mSelect = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                    mFalta = gdtFALTAS.Select(mSelect).Length

                    If Trabajador.ClaveTipoNomina.Trim = "1" And mFalta > 6 Then
                        mFalta = 6
                    End If
                    Conceptos("DIASP").Cap1 = mFalta
                    Conceptos("DIASP").Total = mFalta

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same counting to type R rows, written to DIASR. Each matching row adds one to
    ''' the count, with the 6-day cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mFalta As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("DIASR").Capturado Then
                Conceptos("DIASR").Total = Conceptos("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicial = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = Trabajador.FechaUltimoMov
                    End If

                    ' Rows come from gdtFALTAS, the same table as the O, P and S counters, so each
                    ' row feeds only the counter whose tipo letter it carries.
                    mSelect = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    mFalta = gdtFALTAS.Select(mSelect).Length

                    If Trabajador.ClaveTipoNomina.Trim = "1" And mFalta > 6 Then
                        mFalta = 6
                    End If
                    Conceptos("DIASR").Cap1 = mFalta
                    Conceptos("DIASR").Total = mFalta

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same counting to type S rows, written to both Cap1 and Total of DIASS, with the
    ''' same cap for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mFalta As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("DIASS").Capturado Then
                Conceptos("DIASS").Total = Conceptos("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicial = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = Trabajador.FechaUltimoMov
                    End If

                    mSelect = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    mFalta = gdtFALTAS.Select(mSelect).Length

                    If Trabajador.ClaveTipoNomina.Trim = "1" And mFalta > 6 Then
                        mFalta = 6
                    End If
                    Conceptos("DIASS").Cap1 = mFalta
                    Conceptos("DIASS").Total = mFalta

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the five gdtFALTAS-based counters into DAUS, both Cap1 and Total, when PagoVigencia is
    ''' "NO". It does not check Capturado, so a captured DAUS is overwritten. It must run after the
    ''' counters it reads.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaInicial = Periodo.FechaCorteInicial
                    mFechaFinal = Periodo.FechaCorteFinal
                Else
                    mFechaInicial = Periodo.FechaInicial
                    mFechaFinal = Periodo.FechaFinal
                End If
                If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = Trabajador.FechaUltimoMov
                End If

                ' The Cap1 sum covers DIASF, DIASO, DIASP, DIASR and DIASS, so 1+0+2+0+1 gives 4.
                ' Incapacity concepts such as DIAST are not part of this sum, unlike the DAUS
                ' built in the payroll-days method.
                Conceptos("DAUS").Cap1 = Conceptos("DIASF").Cap1 + Conceptos("DIASO").Cap1 + Conceptos("DIASP").Cap1 + Conceptos("DIASR").Cap1 + Conceptos("DIASS").Cap1

                ' The Total sum covers the same five concepts as the Cap1 sum, read from their
                ' Totals.
                Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type C rows from gdtAUSENTISMOSc and writes only DIASC.Total. Cap1 stays as it was,
    ''' so the payroll-days method sees this count through Total.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mFalta As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("DIASC").Capturado Then
                Conceptos("DIASC").Total = Conceptos("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicial = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = Trabajador.FechaUltimoMov
                    End If

                    ' No cap applies to this count, whatever the payroll type or period category.
                    mSelect = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    mFalta = gdtAUSENTISMOSc.Select(mSelect).Length
                    Conceptos("DIASC").Total = mFalta

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type D rows from gdtAUSENTISMOSc into DDESC.Total only. It uses the absence cut type,
    ''' the same window narrowing and no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mFalta As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("DDESC").Capturado Then
                Conceptos("DDESC").Total = Conceptos("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicial = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = Trabajador.FechaUltimoMov
                    End If

                    mSelect = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    mFalta = gdtAUSENTISMOSc.Select(mSelect).Length
                    Conceptos("DDESC").Total = mFalta

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type X rows from gdtAUSENTISMOSc into DIASX.Total only, with the same window rules
    ''' and no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mFalta As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("DIASX").Capturado Then
                Conceptos("DIASX").Total = Conceptos("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mFechaInicial As Date
                    Dim mFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaInicial = Periodo.FechaCorteInicial
                        mFechaFinal = Periodo.FechaCorteFinal
                    Else
                        mFechaInicial = Periodo.FechaInicial
                        mFechaFinal = Periodo.FechaFinal
                    End If
                    If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                        mFechaInicial = Trabajador.FechaUltimoMov
                    End If

                    mSelect = "(cve146='" & Trabajador.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    mFalta = gdtAUSENTISMOSc.Select(mSelect).Length
                    Conceptos("DIASX").Total = mFalta

                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows with CLAVE_AUSENTISMO V for the worker into DVAC.Total. Unlike the
    ''' other counters, it runs whatever PagoVigencia holds.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                  ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim mFalta As Integer = 0
            Dim mSelect As String

            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            Periodo = mPERIODO

            If Conceptos("DVAC").Capturado Then
                Conceptos("DVAC").Total = Conceptos("DVAC").Cap1
            Else
                Dim mFechaInicial As Date
                Dim mFechaFinal As Date
                ' Vacations use TipoCorteVacaciones: "A" selects the cut-off dates, and any other
                ' value selects the calendar dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mFechaInicial = Periodo.FechaCorteInicial
                    mFechaFinal = Periodo.FechaCorteFinal
                Else
                    mFechaInicial = Periodo.FechaInicial
                    mFechaFinal = Periodo.FechaFinal
                End If
                If Trabajador.FechaUltimoMov >= mFechaInicial And Trabajador.FechaUltimoMov <= mFechaFinal Then
                    mFechaInicial = Trabajador.FechaUltimoMov
                End If

                ' The vacation table is filtered on CLAVE_TRABAJADOR and FECHA, the same column
                ' names as the incapacity table, not the cve146/fha194 columns of the absence
                ' tables.
                mSelect = "(CLAVE_TRABAJADOR='" & Trabajador.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                mFalta = gdtVACACIONES.Select(mSelect).Length
                Conceptos("DVAC").Total = mFalta

            End If


        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Derives the payroll days DNOM from the worker's worked days minus vacation and absence
    ''' totals. It reads totals from many concepts, so every counter it reads must already have run,
    ''' and the result is clamped at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Trabajador As CLS_TRABAJADORc
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mDvac As Double = 0.0
        Dim mDComp As Double = 0.0
        Dim mDauset As Double = 0.0
        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS
            ' A captured DNOM takes precedence and also sets DVIG's Total to the same value.
            If Conceptos("DNOM").Capturado Then
                Conceptos("DNOM").Total = Conceptos("DNOM").Cap1
                Conceptos("DVIG").Total = Conceptos("DNOM").Cap1
            ElseIf Conceptos("DVIG").Capturado Then
                Conceptos("DNOM").Total = Conceptos("DVIG").Total
            Else
                ' With PagoVigencia "SI", none of the absence or incapacity concepts are
                ' subtracted.
                If gPARAMS02.PagoVigencia = "SI" Then
                    Conceptos("DNOM").Total = Trabajador.DiasTrabajados - Conceptos("DVAC").Total

                    mDComp = Conceptos("DNOM").Total
                    ' mDvac and mDauset are still zero at this point, so the result is
                    ' DiasTrabajados minus DVAC plus SEPD; for example, 15 − 2 + 1 gives 14.
                    Conceptos("DNOM").Total = mDComp - (mDvac + mDauset) + Conceptos("SEPD").Total
                Else
                    ' SEPD is added to the worked days before any subtraction.
                    mDComp = Trabajador.DiasTrabajados + Conceptos("SEPD").Total
                    ' DIASC days are subtracted together with vacation days.
                    mDvac = Conceptos("DVAC").Total + Conceptos("DIASC").Total
                    mDauset = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

                    ' For example, 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12. A negative
                    ' result is raised to 0 before the absences are subtracted.
                    Conceptos("DNOM").Total = mDComp - mDvac
                    If Conceptos("DNOM").Total < 0 Then
                        Conceptos("DNOM").Total = 0
                    End If

                    ' Copies each absence Total into Cap1 so the two agree for these eight
                    ' concepts, including a captured one whose Total came from Cap1.
                    Conceptos("DIASF").Cap1 = Conceptos("DIASF").Total
                    Conceptos("DINCAP").Cap1 = Conceptos("DINCAP").Total
                    Conceptos("DIASM").Cap1 = Conceptos("DIASM").Total
                    Conceptos("DIAST").Cap1 = Conceptos("DIAST").Total
                    Conceptos("DIASO").Cap1 = Conceptos("DIASO").Total
                    Conceptos("DIASP").Cap1 = Conceptos("DIASP").Total
                    Conceptos("DIASR").Cap1 = Conceptos("DIASR").Total
                    Conceptos("DIASS").Cap1 = Conceptos("DIASS").Total

                    ' DAUS here covers eight concepts, adding DINCAP, DIASM and DIAST to the five
                    ' used by the absence-summing method, and overwrites any value that method
                    ' stored.
                    Conceptos("DAUS").Cap1 = Conceptos("DINCAP").Cap1 + Conceptos("DIASM").Cap1 + Conceptos("DIAST").Cap1 + Conceptos("DIASF").Cap1 + Conceptos("DIASO").Cap1 + Conceptos("DIASP").Cap1 + Conceptos("DIASR").Cap1 + Conceptos("DIASS").Cap1
                    Conceptos("DAUS").Total = Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASF").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

                    Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                    ' Continuing the example, DIASF 1 and DIAST 2 give DAUS 3, and DNOM becomes 12
                    ' − 3 = 9.
                    Conceptos("DNOM").Total = Conceptos("DNOM").Total - Conceptos("DAUS").Total

                End If

            End If
            ' This final clamp covers every branch, including a captured DNOM or DVIG that was
            ' negative.
            If Conceptos("DNOM").Total < 0 Then
                Conceptos("DNOM").Total = 0
            End If
        Catch ex As Exception
            ' The message includes the trimmed worker key so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds into concept 49 the totals of every perception concept whose key appears in
    ''' ConceptosPrevisionSocial, then copies the result to EX49. It reads totals written by other
    ''' methods, so it must run after them.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim mDNOM As Integer
        Dim mImporteDiario As Decimal
        Dim xClave As String

        Try

            Conceptos = mCONCEPTOS
            ' DNOM plus DPEND is converted by CInt, which rounds halves to even: 14.5 becomes 14
            ' and 15.5 becomes 16.
            mDNOM = CInt(Conceptos("DNOM").Total + Conceptos("DPEND").Total)

            ' The daily base is UMA_Diario when concept 49 has AplicaUma "SI", otherwise
            ' SalarioMinimoDf. It is multiplied by the days and truncated toward zero, so 100.5 ×
            ' 15 = 1507.5 gives 1507.
            mImporteDiario = CDbl(Decimal.Truncate(CDbl(IIf(Conceptos("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDNOM))

            Dim mConcepto As CLS_CONCEPTO
            ' Iterates the same collection that Conceptos refers to. The total of 49 is not reset
            ' first, so the sum starts from whatever 49 already holds.
            For Each mConcepto In mCONCEPTOS
                ' A trailing comma is appended so that the key must be followed by a separator in
                ' the comma-separated parameter list.
                xClave = mConcepto.Clave.Trim & ","
                ' InStr returns a 1-based position or 0. Combined by bitwise And with the Boolean,
                ' where True is -1, the result is nonzero only when the key is found and the
                ' concept type is "P".
                If InStr(gPARAMS02.ConceptosPrevisionSocial, xClave) And (mConcepto.TipoConcepto.Trim = "P") Then
                    Conceptos("49").Total += mConcepto.Total
                End If
            Next
            ' EX49 receives the final 49 total.
            Conceptos("EX49").Total = Conceptos("49").Total
            Exit Function
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC from a captured value or from the worker's DiasVacaciones. It writes the same
    ''' concept as the vacation-row counter, so whichever of the two runs later decides DVAC.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mMANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Trabajador As CLS_TRABAJADORc
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Manuales As CLS_COLLECTION_CONCEPTOS
            Dim Periodo As CLS_PERIODO
            Dim TiempoExtra As CLS_TIEMPoEXTRA_COLLECTION
            Dim Saldos As CLS_SALDOS_COLLECTION

            Dim mDVac As Integer
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Conceptos = mCONCEPTOS
            Manuales = mMANUALES
            TiempoExtra = mTIEMPoEXTRA
            Saldos = mSALDOS
            If Conceptos("DVAC").Capturado Then
                ' A captured Cap1 of zero leaves Total untouched rather than forcing it to zero.
                If Conceptos("DVAC").Cap1 <> 0.0 Then
                    Conceptos("DVAC").Total = Conceptos("DVAC").Cap1
                End If
            Else
                mDVac = Trabajador.DiasVacaciones
                ' A DiasVacaciones of zero or less also leaves Total as it was.
                If mDVac > 0 Then
                    Conceptos("DVAC").Total = mDVac
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
