' Works out day counts and related amounts for a worker in one payroll period, writing each result
' into the shared concepts collection rather than returning it; none of the functions sets a
' return value. The counting methods build a date window from the period and gPARAMS02 settings,
' count the worker's matching rows in a global DataTable (gdtINCAPACIDADES, gdtFALTAS,
' gdtAUSENTISMOSc or gdtVACACIONES), and store the count in Total and sometimes Cap1. The
' aggregate methods (DAUS, DNOM, 49) only read totals other methods have already stored, so
' callers must run the counters first. Errors are shown in a message box and the run continues.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO
    ''' <summary>
    ''' Counts the worker's incapacity rows of tipo 'I' and clasificacion 'T' in gdtINCAPACIDADES
    ''' and stores the count in both Cap1 and Total of DIAST. It uses TipoCorteIncapacidades to pick
    ''' its window, while the absence counters below use TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            ' A captured concept keeps its hand-entered Cap1 as the Total, and no table is read.
            If CONCEPTOS.Item("DIAST").Capturado Then
                CONCEPTOS.Item("DIAST").Total = CONCEPTOS.Item("DIAST").Cap1
            Else
                ' With any PagoVigencia value other than "NO", neither Cap1 nor Total is touched,
                ' so DIAST keeps whatever it held before the call.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' "A" selects the period's cut-off dates; any other value selects the period's
                    ' own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mINICIALFECHA = PERIODO.FechaCorteInicial
                        mFINALFECHA = PERIODO.FechaCorteFinal
                    Else
                        mINICIALFECHA = PERIODO.FechaInicial
                        mFINALFECHA = PERIODO.FechaFinal
                    End If
                    ' A last movement that falls inside the window moves the start forward to that
                    ' date. For example, a window of 01/03 to 15/03 with FechaUltimoMov 07/03
                    ' counts rows from 07/03 to 15/03 only, while a movement dated 20/02 leaves
                    ' the window unchanged.
                    If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                        mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                    End If
                    ' The filter uses the trimmed worker key and both dates rendered as dd/MM/yyyy
                    ' text. The range is inclusive at both ends, and each matching row counts as
                    ' one day.
                    mFILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                    mCuantos = gdtINCAPACIDADES.Select(mFILTRO).Length
                    ' A period category starting with "S" caps the count at 6, so 8 matching rows
                    ' give 6.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And mCuantos > 6 Then
                        mCuantos = 6
                    End If
                    ' A category starting with "Q" caps the count at 15 only for workers whose
                    ' CategoriaFactor is "C", and only when PagoConfianza is set. Any other worker
                    ' in a "Q" period keeps the full row count.
                    If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mCuantos > 15 Then
                        mCuantos = 15
                    End If
                    ' Cap1 is overwritten with the computed count, so later readers of Cap1, such
                    ' as c_DAUS_DiasDeAusentismos, see the calculated figure.
                    CONCEPTOS.Item("DIAST").Cap1 = mCuantos
                    CONCEPTOS.Item("DIAST").Total = mCuantos
                End If
            End If
        Catch ex As Exception
            ' An exception is only reported. Any values already written to DIAST stay in the
            ' collection and the payroll run continues.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's tipo 'O' rows in gdtFALTAS for DIASO. It follows the same capture check,
    ''' PagoVigencia gate and window rules as c_DIAST_DiasIncapacidadRT.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            If CONCEPTOS.Item("DIASO").Capturado Then
                CONCEPTOS.Item("DIASO").Total = CONCEPTOS.Item("DIASO").Cap1
            Else
                ' Only "NO" triggers the calculation. Any other value leaves DIASO as it already
                ' was.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINICIALFECHA = PERIODO.FechaCorteInicial
                        mFINALFECHA = PERIODO.FechaCorteFinal
                    Else
                        mINICIALFECHA = PERIODO.FechaInicial
                        mFINALFECHA = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                        mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                    End If
                    ' gdtFALTAS uses the columns cve146 for the worker key and fha194 for the
                    ' date, not the CLAVE_TRABAJADOR/FECHA names used by the other tables.
                    mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and fha194<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (tipo ='O')"
                    mCuantos = gdtFALTAS.Select(mFILTRO).Length
                    ' The cap here depends on the worker's payroll type rather than the period
                    ' category: a trimmed ClaveTipoNomina of "1" limits the count to 6.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mCuantos > 6 Then
                        mCuantos = 6
                    End If
                    CONCEPTOS.Item("DIASO").Cap1 = mCuantos
                    CONCEPTOS.Item("DIASO").Total = mCuantos
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as c_DIASO_DiasPermisoSolidario, but counts tipo 'P' rows of gdtFALTAS into
    ''' DIASP, with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            If CONCEPTOS.Item("DIASP").Capturado Then
                CONCEPTOS.Item("DIASP").Total = CONCEPTOS.Item("DIASP").Cap1
            Else
                ' Windows come from TipoCorteAusentismo, shared with the other gdtFALTAS counters,
                ' so changing that setting moves all of their windows together.
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINICIALFECHA = PERIODO.FechaCorteInicial
                        mFINALFECHA = PERIODO.FechaCorteFinal
                    Else
                        mINICIALFECHA = PERIODO.FechaInicial
                        mFINALFECHA = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                        mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                    End If
                    mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and fha194<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (tipo ='P')"
                    mCuantos = gdtFALTAS.Select(mFILTRO).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mCuantos > 6 Then
                        mCuantos = 6
                    End If
                    ' Writing both Cap1 and Total keeps DIASP in step with the two sums that
                    ' c_DAUS_DiasDeAusentismos builds.
                    CONCEPTOS.Item("DIASP").Cap1 = mCuantos
                    CONCEPTOS.Item("DIASP").Total = mCuantos
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as the other gdtFALTAS counters, here for tipo 'R' rows stored in DIASR,
    ''' capped at 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            If CONCEPTOS.Item("DIASR").Capturado Then
                CONCEPTOS.Item("DIASR").Total = CONCEPTOS.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINICIALFECHA = PERIODO.FechaCorteInicial
                        mFINALFECHA = PERIODO.FechaCorteFinal
                    Else
                        mINICIALFECHA = PERIODO.FechaInicial
                        mFINALFECHA = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                        mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                    End If
                    ' Only the tipo letter differs from the DIASO, DIASP and DIASS filters. A row
                    ' carrying another letter is counted by none of these methods.
                    mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and fha194<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (tipo ='R')"
                    mCuantos = gdtFALTAS.Select(mFILTRO).Length
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mCuantos > 6 Then
                        mCuantos = 6
                    End If
                    CONCEPTOS.Item("DIASR").Cap1 = mCuantos
                    CONCEPTOS.Item("DIASR").Total = mCuantos
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same procedure as the other gdtFALTAS counters, for tipo 'S' rows stored in DIASS, capped at
    ''' 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            If CONCEPTOS.Item("DIASS").Capturado Then
                CONCEPTOS.Item("DIASS").Total = CONCEPTOS.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINICIALFECHA = PERIODO.FechaCorteInicial
                        mFINALFECHA = PERIODO.FechaCorteFinal
                    Else
                        mINICIALFECHA = PERIODO.FechaInicial
                        mFINALFECHA = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                        mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                    End If
                    mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and fha194<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (tipo ='S')"
                    mCuantos = gdtFALTAS.Select(mFILTRO).Length
                    ' Example: a payroll type "1" worker with 9 'S' rows in the window gets 6. Any
                    ' other payroll type keeps all 9.
                    If TRABAJADOR.ClaveTipoNomina.Trim = "1" And mCuantos > 6 Then
                        mCuantos = 6
                    End If
                    CONCEPTOS.Item("DIASS").Cap1 = mCuantos
                    CONCEPTOS.Item("DIASS").Total = mCuantos
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the five counted absence concepts (DIASF, DIASO, DIASP, DIASR and DIASS) into DAUS,
    ''' separately for Cap1 and Total. Those concepts must already be computed, because only their
    ''' stored values are read here.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            ' DAUS is written only when PagoVigencia is "NO". Otherwise it keeps its previous
            ' values.
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mINICIALFECHA = PERIODO.FechaCorteInicial
                    mFINALFECHA = PERIODO.FechaCorteFinal
                Else
                    mINICIALFECHA = PERIODO.FechaInicial
                    mFINALFECHA = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                    mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed independently. A captured concept whose Cap1 differs
                ' from its Total therefore makes the two DAUS figures differ. For example, DIASF
                ' Cap1 2 / Total 2 plus DIASO Cap1 1 / Total 1 gives DAUS 3 / 3.
                CONCEPTOS.Item("DAUS").Cap1 = (CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1)
                CONCEPTOS.Item("DAUS").Total = (CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'C' rows in gdtAUSENTISMOSc into DIASC with no cap. Unlike the gdtFALTAS
    ''' counters, only Total is written and Cap1 is left as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            If CONCEPTOS.Item("DIASC").Capturado Then
                CONCEPTOS.Item("DIASC").Total = CONCEPTOS.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINICIALFECHA = PERIODO.FechaCorteInicial
                        mFINALFECHA = PERIODO.FechaCorteFinal
                    Else
                        mINICIALFECHA = PERIODO.FechaInicial
                        mFINALFECHA = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                        mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                    End If
                    mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and fha194<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' This table is filtered with the same cve146/fha194 column names as
                    ' gdtFALTAS.
                    mCuantos = gdtAUSENTISMOSc.Select(mFILTRO).Length
                    ' c_DNOM_DiasDeNomina subtracts this Total from the worked days when
                    ' PagoVigencia is "NO".
                    CONCEPTOS.Item("DIASC").Total = mCuantos
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'D' rows of gdtAUSENTISMOSc into DDESC.Total only, with the same capture check,
    ''' gate and window as c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            If CONCEPTOS.Item("DDESC").Capturado Then
                CONCEPTOS.Item("DDESC").Total = CONCEPTOS.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINICIALFECHA = PERIODO.FechaCorteInicial
                        mFINALFECHA = PERIODO.FechaCorteFinal
                    Else
                        mINICIALFECHA = PERIODO.FechaInicial
                        mFINALFECHA = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                        mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                    End If
                    ' A row of tipo 'D' is counted only here. c_DNOM_DiasDeNomina does not read
                    ' DDESC.
                    mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and fha194<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (tipo ='D')"
                    mCuantos = gdtAUSENTISMOSc.Select(mFILTRO).Length
                    CONCEPTOS.Item("DDESC").Total = mCuantos
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'X' rows of gdtAUSENTISMOSc into DIASX.Total only, with no cap, by the same
    ''' window rules.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            If CONCEPTOS.Item("DIASX").Capturado Then
                CONCEPTOS.Item("DIASX").Total = CONCEPTOS.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mINICIALFECHA = PERIODO.FechaCorteInicial
                        mFINALFECHA = PERIODO.FechaCorteFinal
                    Else
                        mINICIALFECHA = PERIODO.FechaInicial
                        mFINALFECHA = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                        mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                    End If
                    ' The window may already have been shortened by FechaUltimoMov, exactly as in
                    ' the other counters.
                    mFILTRO = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and fha194<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (tipo ='X')"
                    mCuantos = gdtAUSENTISMOSc.Select(mFILTRO).Length
                    CONCEPTOS.Item("DIASX").Total = mCuantos
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation rows (CLAVE_AUSENTISMO 'V') in gdtVACACIONES into DVAC.Total. Unlike the
    ''' absence counters it runs whatever PagoVigencia holds, and its window is chosen by
    ''' TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO
            PERIODO = mPERIODO
            Dim mCuantos As Integer = 0
            Dim mFILTRO As String
            Dim mINICIALFECHA As Date, mFINALFECHA As Date
            If CONCEPTOS.Item("DVAC").Capturado Then
                CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1       '-------------- la captura de dias de vacaciones 
            Else
                ' "A" selects the cut-off dates, as in the other counters, but this switch is read
                ' only for vacations.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mINICIALFECHA = PERIODO.FechaCorteInicial
                    mFINALFECHA = PERIODO.FechaCorteFinal
                Else
                    mINICIALFECHA = PERIODO.FechaInicial
                    mFINALFECHA = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= mINICIALFECHA And TRABAJADOR.FechaUltimoMov <= mFINALFECHA Then
                    mINICIALFECHA = TRABAJADOR.FechaUltimoMov
                End If
                ' gdtVACACIONES uses CLAVE_TRABAJADOR and FECHA as its columns, like
                ' gdtINCAPACIDADES.
                mFILTRO = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mINICIALFECHA, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFINALFECHA, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                mCuantos = gdtVACACIONES.Select(mFILTRO).Length
                ' No cap applies, so every matching vacation row in the window adds one day.
                ' c_DIAS_DiasVacaciones writes to the same DVAC.Total.
                CONCEPTOS.Item("DVAC").Total = mCuantos
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the payable days DNOM. A captured DNOM wins first and a captured DVIG second;
    ''' otherwise DNOM is computed from DiasTrabajados, SEPD and the vacation, permission and
    ''' absence totals that must already be stored. Unlike the other methods it is not Overridable.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TotalAusentismos As Double = 0
        Dim TotalIncapacidades As Double = 0
        Dim TotaldiaLaborados As Double = 0

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("DNOM").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Cap1
                ' Copying the captured days into DVIG keeps both concepts equal whenever DNOM is
                ' entered by hand.
                CONCEPTOS.Item("DVIG").Total = CONCEPTOS.Item("DNOM").Cap1   '---------------- mantener concordancia con el monto de la participación
            ElseIf CONCEPTOS.Item("DVIG").Capturado Then
                CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DVIG").Total
            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' Under PagoVigencia "SI", TotalAusentismos and TotalIncapacidades are still 0
                    ' at this point, so the result is DiasTrabajados - DVAC + SEPD. For example,
                    ' 15 - 2 + 1 = 14.
                    CONCEPTOS.Item("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS.Item("DVAC").Total
                    TotaldiaLaborados = CONCEPTOS.Item("DNOM").Total
                    CONCEPTOS.Item("DNOM").Total = TotaldiaLaborados - (TotalAusentismos + TotalIncapacidades) + CONCEPTOS.Item("SEPD").Total
                Else
                    ' Example for the "NO" branch: DiasTrabajados 15 and SEPD 0 give 15 labored
                    ' days.
                    TotaldiaLaborados = TRABAJADOR.DiasTrabajados + CONCEPTOS.Item("SEPD").Total '-------el sepd se debe de caluclar antes que el dnom
                    TotalAusentismos = CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DIASC").Total  '---------vacaciones categoria q y permiso con sueldo
                    ' This sum is kept in TotalIncapacidades, but the subtraction below uses DAUS,
                    ' which adds the same eight concepts.
                    TotalIncapacidades = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

                    CONCEPTOS.Item("DNOM").Total = TotaldiaLaborados - TotalAusentismos
                    ' An early floor keeps DNOM from going negative before the absence days are
                    ' taken off.
                    If CONCEPTOS.Item("DNOM").Total < 0 Then
                        CONCEPTOS.Item("DNOM").Total = 0
                    End If

                    ' Copying each Total into Cap1 makes the Cap1 and Total sums of DAUS agree,
                    ' and stores the capped counts as the Cap1 values.
                    CONCEPTOS.Item("DIASF").Cap1 = CONCEPTOS.Item("DIASF").Total
                    CONCEPTOS.Item("DINCAP").Cap1 = CONCEPTOS.Item("DINCAP").Total
                    CONCEPTOS.Item("DIASM").Cap1 = CONCEPTOS.Item("DIASM").Total
                    CONCEPTOS.Item("DIAST").Cap1 = CONCEPTOS.Item("DIAST").Total
                    CONCEPTOS.Item("DIASO").Cap1 = CONCEPTOS.Item("DIASO").Total
                    CONCEPTOS.Item("DIASP").Cap1 = CONCEPTOS.Item("DIASP").Total
                    CONCEPTOS.Item("DIASR").Cap1 = CONCEPTOS.Item("DIASR").Total
                    CONCEPTOS.Item("DIASS").Cap1 = CONCEPTOS.Item("DIASS").Total
                    CONCEPTOS.Item("DAUS").Cap1 = CONCEPTOS.Item("DINCAP").Cap1 + CONCEPTOS.Item("DIASM").Cap1 + CONCEPTOS.Item("DIAST").Cap1 + CONCEPTOS.Item("DIASF").Cap1 + CONCEPTOS.Item("DIASO").Cap1 + CONCEPTOS.Item("DIASP").Cap1 + CONCEPTOS.Item("DIASR").Cap1 + CONCEPTOS.Item("DIASS").Cap1
                    CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total

                    ' DAUS is rebuilt from DINCAP and DIASM as well, so it is wider than the
                    ' five-concept DAUS written by c_DAUS_DiasDeAusentismos.
                    CONCEPTOS.Item("DAUS").Total = CONCEPTOS.Item("DIASF").Total + CONCEPTOS.Item("DINCAP").Total + CONCEPTOS.Item("DIASM").Total + CONCEPTOS.Item("DIAST").Total + CONCEPTOS.Item("DIASO").Total + CONCEPTOS.Item("DIASP").Total + CONCEPTOS.Item("DIASR").Total + CONCEPTOS.Item("DIASS").Total
                    ' Continuing the example: DIASF 1 and DIAST 2 give DAUS 3, so DNOM becomes 12
                    ' - 3 = 9.
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("DNOM").Total - CONCEPTOS.Item("DAUS").Total
                End If
            End If
            ' The final floor applies to every branch, including captured values. A captured -1 is
            ' stored as 0.
            If CONCEPTOS.Item("DNOM").Total < 0 Then
                CONCEPTOS.Item("DNOM").Total = 0
            End If

        Catch ex As Exception
            ' The message includes the worker key so a failure can be traced to one worker in a
            ' batch.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds the totals of the perception concepts listed in ConceptosPrevisionSocial onto concept
    ''' 49. EX49 then receives that amount limited to a per-period exempt cap, which is built from a
    ''' daily rate and the payable days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim iDiasNomina As Integer
            ' Assigning the Double sum to an Integer rounds to the nearest whole number, with
            ' halves going to the even neighbour. For example, DNOM 14.5 plus DPEND 0 gives 14.
            iDiasNomina = CONCEPTOS.Item("DNOM").Total + CONCEPTOS.Item("DPEND").Total
            Dim mexentoPS As Double
            ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf
            ' otherwise. It is multiplied by the days and the decimals are truncated. For example,
            ' a rate of 100.75 over 15 days gives 1511.25, which becomes 1511.
            mexentoPS = CDbl(Decimal.Truncate(CDec(CDbl(IIf(CONCEPTOS.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * iDiasNomina)))
            ' Adding uses +=, so whatever Total concept 49 held before the loop is kept and the
            ' listed amounts are added to it.
            For Each mCON As CLS_CONCEPTO In mCONCEPTOS
                Dim mBuscar As String = mCON.Clave.Trim & ","
                ' Spaces are removed from the list and a comma is put in front, then ",KEY," is
                ' searched for. For example, a list of "10, 12," matches key 12 but not key 1.
                ' Only concepts whose TipoConcepto is "P" are added.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mBuscar) And mCON.TipoConcepto.Trim = "P") Then
                    CONCEPTOS.Item("49").Total += mCON.Total
                End If
            Next
            ' EX49 gets the amount of 49 up to the exempt limit, set only after the loop has finished adding.
            CONCEPTOS.Item("EX49").Total = CONCEPTOS.Item("49").Total
            ' Example: 49 totals 2000 against a cap of 1511, so EX49 gets 1511. A 49 total of 900
            ' passes through unchanged.
            If CONCEPTOS.Item("EX49").Total > mexentoPS Then CONCEPTOS.Item("EX49").Total = mexentoPS
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DVAC from the worker's stored DiasVacaciones, unless the concept is captured. The
    ''' extra annual, balance and overtime collections, and the period, are not read here.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            CONCEPTOS = mCONCEPTOS
            Dim mCuantos As Integer
            If CONCEPTOS.Item("DVAC").Capturado Then
                ' A captured Cap1 of 0 leaves DVAC.Total as it was, so a value counted earlier by
                ' c_DVAC_DiasDeVacaciones survives.
                If CONCEPTOS.Item("DVAC").Cap1 <> 0 Then
                    CONCEPTOS.Item("DVAC").Total = CONCEPTOS.Item("DVAC").Cap1
                End If
            Else
                mCuantos = TRABAJADOR.DiasVacaciones
                ' Zero or negative DiasVacaciones also leaves DVAC.Total unchanged, so this method
                ' only ever replaces the total with a positive figure.
                If mCuantos > 0 Then
                    CONCEPTOS.Item("DVAC").Total = mCuantos
                End If
            End If

        Catch ex As Exception
            ' The message label differs from the method name, so a search for the method name will
            ' not find this text.
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
End Class
