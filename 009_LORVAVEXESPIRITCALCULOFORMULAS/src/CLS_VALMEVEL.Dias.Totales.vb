' Computes a worker's day counts for payroll concepts: permission, late-arrival, suspension,
' paid-permission, rest, vacation-rest and vacation days, the absence total, payroll days (DNOM),
' effective days (DVIG), plus the exempt and taxed split of concept 49. Every method reads and
' writes Cap1, Total, Exento or Gravado on concepts in the shared CLS_COLLECTION_CONCEPTOS, so
' later methods depend on totals left by earlier ones. DAUS, DVIG and DNOM sum the single-type
' counts, DNOM reads DVIG, and concept 49 reads DNOM. Several methods read the global settings
' gPARAMS02.PagoVigencia and TipoCorteAusentismo, and the counting methods filter the global
' tables gdtFALTAS or gdtAUSENTISMOSc. On any exception a method shows a message box with its name
' and keeps whatever it had already written.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES.OPERACIONBD
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MinetraLogic
Imports System.Windows.Forms
Imports System.IO.StringWriter
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.REPORTES.MODELOS

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

#Region "Calculo Personalizado"

    ''' <summary>
    ''' Counts type 'P' rows in gdtFALTAS for the worker inside the period window and stores the
    ''' count in DIASP.Cap1 and DIASP.Total, capped at 6 for payroll type "1". When DIASP was
    ''' captured by hand, Total simply takes Cap1. When PagoVigencia is anything but "NO" and
    ''' nothing was captured, DIASP keeps its earlier values.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOa As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            Dim mConsulta As String
            Dim mFechaI As Date
            Dim mFechaF As Date
            ' A captured value wins over the table count, so the user's Cap1 is never overwritten
            ' here.
            If mCONCEPTOSc.Item("DIASP").Capturado Then
                mCONCEPTOSc.Item("DIASP").Total = mCONCEPTOSc.Item("DIASP").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Setting "A" counts by the period's cut dates; any other value uses the
                    ' period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaI = mPERIODOa.FechaCorteInicial
                        mFechaF = mPERIODOa.FechaCorteFinal
                    Else
                        mFechaI = mPERIODOa.FechaInicial
                        mFechaF = mPERIODOa.FechaFinal
                    End If
                    ' If the worker's last movement falls inside the window, counting starts at
                    ' that date. For example, with a window of the 1st to the 15th and a last
                    ' movement on the 10th, only rows from the 10th to the 15th are counted; a
                    ' movement outside the window leaves the start unchanged.
                    If mTRABAJADORa.FechaUltimoMov >= mFechaI And mTRABAJADORa.FechaUltimoMov <= mFechaF Then
                        mFechaI = mTRABAJADORa.FechaUltimoMov
                    End If

                    ' Builds a DataTable.Select filter on worker key, date range (both ends
                    ' inclusive, dates written as day/month/year text) and absence type.
                    mConsulta = "(cve146='" & mTRABAJADORa.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='P')"
                    ' Each matching row counts as one day, so two rows on the same date add two
                    ' days; no match gives 0.
                    mDias = gdtFALTAS.Select(mConsulta).Length
                    ' For payroll type "1" the count is capped at 6; for example, 8 matching rows
                    ' become 6, while other payroll types keep the full count.
                    If mTRABAJADORa.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                        mDias = 6
                    End If
                    ' Writing Cap1 as well as Total keeps both values equal for the DAUS sum,
                    ' which adds Cap1 values.
                    mCONCEPTOSc.Item("DIASP").Cap1 = mDias
                    mCONCEPTOSc.Item("DIASP").Total = mDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the permission count, but over type 'R' rows of gdtFALTAS, written to DIASR
    ''' with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOa As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            Dim mConsulta As String
            Dim mFechaI As Date
            Dim mFechaF As Date
            If mCONCEPTOSc.Item("DIASR").Capturado Then
                mCONCEPTOSc.Item("DIASR").Total = mCONCEPTOSc.Item("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaI = mPERIODOa.FechaCorteInicial
                        mFechaF = mPERIODOa.FechaCorteFinal
                    Else
                        mFechaI = mPERIODOa.FechaInicial
                        mFechaF = mPERIODOa.FechaFinal
                    End If
                    If mTRABAJADORa.FechaUltimoMov >= mFechaI And mTRABAJADORa.FechaUltimoMov <= mFechaF Then
                        mFechaI = mTRABAJADORa.FechaUltimoMov
                    End If

                    mConsulta = "(cve146='" & mTRABAJADORa.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='R')"
                    mDias = gdtFALTAS.Select(mConsulta).Length
                    If mTRABAJADORa.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                        mDias = 6
                    End If
                    mCONCEPTOSc.Item("DIASR").Cap1 = mDias
                    mCONCEPTOSc.Item("DIASR").Total = mDias

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as the permission count, but over type 'S' rows of gdtFALTAS, written to DIASS
    ''' with the same cap of 6 for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOa As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            Dim mConsulta As String
            Dim mFechaI As Date
            Dim mFechaF As Date
            If mCONCEPTOSc.Item("DIASS").Capturado Then
                mCONCEPTOSc.Item("DIASS").Total = mCONCEPTOSc.Item("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaI = mPERIODOa.FechaCorteInicial
                        mFechaF = mPERIODOa.FechaCorteFinal
                    Else
                        mFechaI = mPERIODOa.FechaInicial
                        mFechaF = mPERIODOa.FechaFinal
                    End If
                    If mTRABAJADORa.FechaUltimoMov >= mFechaI And mTRABAJADORa.FechaUltimoMov <= mFechaF Then
                        mFechaI = mTRABAJADORa.FechaUltimoMov
                    End If

                    mConsulta = "(cve146='" & mTRABAJADORa.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='S')"
                    mDias = gdtFALTAS.Select(mConsulta).Length
                    If mTRABAJADORa.ClaveTipoNomina.Trim = "1" And mDias > 6 Then
                        mDias = 6
                    End If
                    mCONCEPTOSc.Item("DIASS").Cap1 = mDias
                    mCONCEPTOSc.Item("DIASS").Total = mDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, both the Cap1 and the Total sums, so
    ''' those five concepts must already be computed. The date window is worked out but does not
    ''' feed the sums. When PagoVigencia is not "NO", DAUS is left untouched.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOa As CLS_PERIODO = mPERIODO

            Dim mFechaI As Date
            Dim mFechaF As Date
            If gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mFechaI = mPERIODOa.FechaCorteInicial
                    mFechaF = mPERIODOa.FechaCorteFinal
                Else
                    mFechaI = mPERIODOa.FechaInicial
                    mFechaF = mPERIODOa.FechaFinal
                End If
                If mTRABAJADORa.FechaUltimoMov >= mFechaI And mTRABAJADORa.FechaUltimoMov <= mFechaF Then
                    mFechaI = mTRABAJADORa.FechaUltimoMov
                End If

                ' The Cap1 sum and the Total sum are kept apart, so a concept whose Total differs
                ' from its Cap1 makes the two DAUS values differ.
                mCONCEPTOSc.Item("DAUS").Cap1 = mCONCEPTOSc.Item("DIASF").Cap1 + mCONCEPTOSc.Item("DIASO").Cap1 + mCONCEPTOSc.Item("DIASP").Cap1 + mCONCEPTOSc.Item("DIASR").Cap1 + mCONCEPTOSc.Item("DIASS").Cap1
                mCONCEPTOSc.Item("DAUS").Total = mCONCEPTOSc.Item("DIASF").Total + mCONCEPTOSc.Item("DIASO").Total + mCONCEPTOSc.Item("DIASP").Total + mCONCEPTOSc.Item("DIASR").Total + mCONCEPTOSc.Item("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'C' rows in gdtAUSENTISMOSc, not gdtFALTAS, within the same window. It writes
    ''' only Total, with no cap by payroll type, and leaves Cap1 as it was.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOa As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            Dim mConsulta As String
            Dim mFechaI As Date
            Dim mFechaF As Date
            If mCONCEPTOSc.Item("DIASC").Capturado Then
                mCONCEPTOSc.Item("DIASC").Total = mCONCEPTOSc.Item("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaI = mPERIODOa.FechaCorteInicial
                        mFechaF = mPERIODOa.FechaCorteFinal
                    Else
                        mFechaI = mPERIODOa.FechaInicial
                        mFechaF = mPERIODOa.FechaFinal
                    End If
                    If mTRABAJADORa.FechaUltimoMov >= mFechaI And mTRABAJADORa.FechaUltimoMov <= mFechaF Then
                        mFechaI = mTRABAJADORa.FechaUltimoMov
                    End If

                    mConsulta = "(cve146='" & mTRABAJADORa.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' The count comes from the absence table, so its rows must have been loaded
                    ' into gdtAUSENTISMOSc before this runs.
                    mDias = gdtAUSENTISMOSc.Select(mConsulta).Length
                    mCONCEPTOSc.Item("DIASC").Total = mDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as the paid-permission count, over type 'D' rows of gdtAUSENTISMOSc, written
    ''' only to DDESC.Total with no cap; DVIG later subtracts this value.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOa As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            Dim mConsulta As String
            Dim mFechaI As Date
            Dim mFechaF As Date
            If mCONCEPTOSc.Item("DDESC").Capturado Then
                mCONCEPTOSc.Item("DDESC").Total = mCONCEPTOSc.Item("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaI = mPERIODOa.FechaCorteInicial
                        mFechaF = mPERIODOa.FechaCorteFinal
                    Else
                        mFechaI = mPERIODOa.FechaInicial
                        mFechaF = mPERIODOa.FechaFinal
                    End If
                    If mTRABAJADORa.FechaUltimoMov >= mFechaI And mTRABAJADORa.FechaUltimoMov <= mFechaF Then
                        mFechaI = mTRABAJADORa.FechaUltimoMov
                    End If

                    mConsulta = "(cve146='" & mTRABAJADORa.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='D')"
                    mDias = gdtAUSENTISMOSc.Select(mConsulta).Length
                    mCONCEPTOSc.Item("DDESC").Total = mDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the paid-permission count, over type 'X' rows of gdtAUSENTISMOSc, written
    ''' only to DIASX.Total with no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOa As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            Dim mConsulta As String
            Dim mFechaI As Date
            Dim mFechaF As Date
            If mCONCEPTOSc.Item("DIASX").Capturado Then
                mCONCEPTOSc.Item("DIASX").Total = mCONCEPTOSc.Item("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mFechaI = mPERIODOa.FechaCorteInicial
                        mFechaF = mPERIODOa.FechaCorteFinal
                    Else
                        mFechaI = mPERIODOa.FechaInicial
                        mFechaF = mPERIODOa.FechaFinal
                    End If
                    If mTRABAJADORa.FechaUltimoMov >= mFechaI And mTRABAJADORa.FechaUltimoMov <= mFechaF Then
                        mFechaI = mTRABAJADORa.FechaUltimoMov
                    End If

                    mConsulta = "(cve146='" & mTRABAJADORa.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='X')"
                    mDias = gdtAUSENTISMOSc.Select(mConsulta).Length
                    mCONCEPTOSc.Item("DIASX").Total = mDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type 'V' rows in gdtAUSENTISMOSc into DVAC.Total. It runs whatever Capturado and
    ''' PagoVigencia hold, and it picks its window with TipoCorteVacaciones instead of
    ''' TipoCorteAusentismo. c_DIAS_DiasVacaciones also writes DVAC.Total, so when both run and that
    ''' method writes, the value from whichever ran last is kept.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADORa As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPERIODOa As CLS_PERIODO = mPERIODO
            Dim mDias As Integer = 0

            Dim mConsulta As String
            Dim mFechaI As Date
            Dim mFechaF As Date
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mFechaI = mPERIODOa.FechaCorteInicial
                mFechaF = mPERIODOa.FechaCorteFinal
            Else
                mFechaI = mPERIODOa.FechaInicial
                mFechaF = mPERIODOa.FechaFinal
            End If
            If mTRABAJADORa.FechaUltimoMov >= mFechaI And mTRABAJADORa.FechaUltimoMov <= mFechaF Then
                mFechaI = mTRABAJADORa.FechaUltimoMov
            End If

            mConsulta = "(cve146='" & mTRABAJADORa.Clave.Trim & "') and (fha194>='" & Format(mFechaI, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaF, "dd/MM/yyyy") & "') and (tipo ='V')"
            mDias = gdtAUSENTISMOSc.Select(mConsulta).Length
            mCONCEPTOSc.Item("DVAC").Total = mDias
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out payroll days into DNOM.Total from worked days, separation days (SEPD), vacation
    ''' days and paid permission days. In the non-"SI" path it also copies the absence totals into
    ''' their Cap1 values, rebuilds DAUS and may overwrite DVIG. It reads DVIG, DVAC, DIASC, SEPD
    ''' and the absence concepts, so those must be computed first.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mDiasTodos As Double = 0
        Dim mDiasAusentismo As Double = 0
        Dim mDiasVig As Double = 0

        Try
            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS

            ' A captured DNOM is copied into both DNOM and DVIG, and nothing else is recalculated.
            If mCONCEPTOSc.Item("DNOM").Capturado Then
                mCONCEPTOSc.Item("DNOM").Total = mCONCEPTOSc.Item("DNOM").Cap1
                mCONCEPTOSc.Item("DVIG").Total = mCONCEPTOSc.Item("DNOM").Cap1
            Else
                If gPARAMS02.PagoVigencia = "SI" Then

                    '*** si tiene pago en vigencia tomare en cuenta solo sus días de vacacones ----------
                    mCONCEPTOSc.Item("DNOM").Total = mTRABAJADORa.DiasTrabajados - mCONCEPTOSc.Item("DVAC").Total
                    mDiasTodos = mCONCEPTOSc.Item("DNOM").Total
                    ' mDiasAusentismo and mDiasVig are still 0 at this point, so DNOM ends as
                    ' DiasTrabajados - DVAC + SEPD; for example, 15 - 2 + 0 gives 13.
                    mCONCEPTOSc.Item("DNOM").Total = (mDiasTodos - (mDiasAusentismo + mDiasVig)) + mCONCEPTOSc.Item("SEPD").Total
                Else
                    ' For payroll type "1", a DVIG total above 6 replaces worked days with 6; for
                    ' example, DVIG 7 with SEPD 1 gives 7 days before any deductions.
                    If mTRABAJADORa.ClaveTipoNomina.Trim = "1" And mCONCEPTOSc.Item("DVIG").Total > 6 Then
                        mDiasTodos = 6 + mCONCEPTOSc.Item("SEPD").Total
                    Else
                        mDiasTodos = mTRABAJADORa.DiasTrabajados + mCONCEPTOSc.Item("SEPD").Total
                    End If

                    ' Only vacation and paid-permission days come off DNOM here; the absence sum
                    ' on the next line is not subtracted from DNOM in this branch.
                    mDiasVig = mCONCEPTOSc.Item("DVAC").Total + mCONCEPTOSc.Item("DIASC").Total
                    mDiasAusentismo = mCONCEPTOSc.Item("DIASF").Total + mCONCEPTOSc.Item("DINCAP").Total + mCONCEPTOSc.Item("DIASM").Total + _
                                        mCONCEPTOSc.Item("DIAST").Total + mCONCEPTOSc.Item("DIASO").Total + mCONCEPTOSc.Item("DIASP").Total + _
                                        mCONCEPTOSc.Item("DIASR").Total + mCONCEPTOSc.Item("DIASS").Total

                    ' Example for payroll type "2": 15 worked days, SEPD 0, DVAC 3 and DIASC 1
                    ' give DNOM 11.
                    mCONCEPTOSc.Item("DNOM").Total = mDiasTodos - mDiasVig
                    If mTRABAJADORa.ClaveTipoNomina.Trim = "1" And mCONCEPTOSc.Item("DNOM").Total > 6 Then
                        mCONCEPTOSc.Item("DNOM").Total = 6
                    End If

                    ' The cap to 6 runs before this floor, so a negative result such as 4 - 5
                    ' becomes 0.
                    If mCONCEPTOSc.Item("DNOM").Total < 0 Then
                        mCONCEPTOSc.Item("DNOM").Total = 0
                    End If

                    ' No mover asignaciones de estos conceptos, aqui ya tienen su total -------------
                    mCONCEPTOSc.Item("DIASF").Cap1 = mCONCEPTOSc.Item("DIASF").Total
                    mCONCEPTOSc.Item("DINCAP").Cap1 = mCONCEPTOSc.Item("DINCAP").Total
                    mCONCEPTOSc.Item("DIASM").Cap1 = mCONCEPTOSc.Item("DIASM").Total
                    mCONCEPTOSc.Item("DIAST").Cap1 = mCONCEPTOSc.Item("DIAST").Total
                    mCONCEPTOSc.Item("DIASO").Cap1 = mCONCEPTOSc.Item("DIASO").Total
                    mCONCEPTOSc.Item("DIASP").Cap1 = mCONCEPTOSc.Item("DIASP").Total
                    mCONCEPTOSc.Item("DIASR").Cap1 = mCONCEPTOSc.Item("DIASR").Total
                    mCONCEPTOSc.Item("DIASS").Cap1 = mCONCEPTOSc.Item("DIASS").Total
                    ' After the copies above, Cap1 equals Total for each of the five components,
                    ' so the DAUS.Cap1 and DAUS.Total set next start out equal.
                    mCONCEPTOSc.Item("DAUS").Cap1 = mCONCEPTOSc.Item("DIASF").Cap1 + mCONCEPTOSc.Item("DIASO").Cap1 + _
                                                    mCONCEPTOSc.Item("DIASP").Cap1 + mCONCEPTOSc.Item("DIASR").Cap1 + _
                                                    mCONCEPTOSc.Item("DIASS").Cap1
                    mCONCEPTOSc.Item("DAUS").Total = mCONCEPTOSc.Item("DIASF").Total + mCONCEPTOSc.Item("DIASO").Total + _
                                                     mCONCEPTOSc.Item("DIASP").Total + mCONCEPTOSc.Item("DIASR").Total + _
                                                     mCONCEPTOSc.Item("DIASS").Total

                    ' Any value other than "SI" reaches this branch, but DVIG is replaced by DNOM
                    ' only when the setting is exactly "NO".
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mCONCEPTOSc.Item("DVIG").Total = mCONCEPTOSc.Item("DNOM").Total
                    End If
                    ' This replaces the DAUS.Total set just above, so DAUS.Total ends up also
                    ' holding DINCAP, DIASM and DIAST, while DAUS.Cap1 sums only five concepts.
                    mCONCEPTOSc.Item("DAUS").Total = mCONCEPTOSc.Item("DIASF").Total + mCONCEPTOSc.Item("DINCAP").Total + _
                                                       mCONCEPTOSc.Item("DIASM").Total + mCONCEPTOSc.Item("DIAST").Total + _
                                                       mCONCEPTOSc.Item("DIASO").Total + mCONCEPTOSc.Item("DIASP").Total + _
                                                       mCONCEPTOSc.Item("DIASR").Total + mCONCEPTOSc.Item("DIASS").Total
                End If

                ' This floor also covers the "SI" path; for example, 2 worked days minus 5
                ' vacation days gives -3, which is raised to 0.
                If mCONCEPTOSc.Item("DNOM").Total < 0 Then
                    mCONCEPTOSc.Item("DNOM").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRABAJADORa.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of each concept listed in gPARAMS02.ConceptosPrevisionSocial onto concept
    ''' 49. The exempt part is limited to the minimum wage times the paid days (DNOM plus DPEND),
    ''' and each part is added to EXEN and to PGR1. Because the totals are added onto what 49, EXEN
    ''' and PGR1 already hold, one call per calculation is assumed.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mEx49 As Double, mPrevisiones As Object
        Dim mSalario As Double
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Dim mPERIODOa As CLS_PERIODO
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS
        Dim mDiasTrabajados As Integer
        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            mTRABAJADORa = mTRABAJADOR
            mPERIODOa = mPERIODO
            mCONCEPTOSc = mCONCEPTOS

            ''/******* PREVISION SOCIAL ******************/
            mDiasTrabajados = mCONCEPTOSc.Item("DNOM").Total + mCONCEPTOSc.Item("DPEND").Total
            ' GetSalarioMinimo_ supplies the daily minimum for this worker and period; the product
            ' is the exemption limit.
            mSalario = CDbl(GetSalarioMinimo_(mTRABAJADORa, mPERIODOa)) * mDiasTrabajados
            ' Truncation drops the fraction; for example, 100.5 times 7 days gives 703.5, which
            ' becomes 703.
            mSalario = Decimal.Truncate(mSalario)

            ' Each listed code must exist in the collection; a missing key throws, and the catch
            ' then skips everything after it.
            For Each mPrevisiones In gPARAMS02.ConceptosPrevisionSocial
                mCONCEPTO = mCONCEPTOSc.Item("49")
                mCONCEPTO.Total = mCONCEPTO.Total + mCONCEPTOSc.Item(mPrevisiones).Total
            Next

            ' Exempt is the smaller of the concept total and the limit; for example, total 900
            ' with limit 703 gives EX49 703, and total 500 gives 500.
            mEx49 = IIf(mCONCEPTOSc.Item("49").Total <= mSalario, mCONCEPTOSc.Item("49").Total, mSalario)
            mCONCEPTOSc.Item("EX49").Total = mEx49

            '*** Modificación agrega EX49 ---------
            mCONCEPTO = mCONCEPTOSc.Item("EXEN")
            ' The exempt part is added to the running EXEN total.
            mCONCEPTO.Total = mCONCEPTO.Total + mCONCEPTOSc.Item("EX49").Total

            mCONCEPTO = mCONCEPTOSc.Item("PGR1")
            ' Continuing the example, PGR1 grows by 900 - 703 = 197, the taxed remainder.
            mCONCEPTO.Total = mCONCEPTO.Total + (mCONCEPTOSc.Item("49").Total - mCONCEPTOSc.Item("EX49").Total)

            ' The split is also stored on concept 49, so Exento plus Gravado always equals its
            ' Total.
            mCONCEPTOSc.Item("49").Exento = mEx49
            mCONCEPTOSc.Item("49").Gravado = mCONCEPTOSc.Item("49").Total - mCONCEPTOSc.Item("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC.Total from a captured Cap1 or from the worker's DiasVacaciones. A zero capture or
    ''' a non-positive DiasVacaciones writes nothing, so any DVAC.Total already there is kept. The
    ''' annual, balance and overtime collections are accepted but not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mDias As Integer
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

        Try
            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS

            ' A captured value of 0 does not reset DVAC; only a nonzero capture replaces the
            ' total.
            If mCONCEPTOSc.Item("DVAC").Capturado Then
                If mCONCEPTOSc.Item("DVAC").Cap1 <> 0 Then
                    mCONCEPTOSc.Item("DVAC").Total = mCONCEPTOSc.Item("DVAC").Cap1
                End If
            Else
                ' The worker object already holds the vacation day count, so no table lookup is
                ' needed here.
                mDias = mTRABAJADORa.DiasVacaciones
                If mDias > 0 Then
                    mCONCEPTOSc.Item("DVAC").Total = mDias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out effective days into DVIG.Total: worked days minus vacation, paid-permission and
    ''' rest days, capped at 6 for payroll type "1", then reduced by absences when PagoVigencia is
    ''' "NO", and never below 0. It needs DVAC, DIASC, DDESC and the eight absence concepts first,
    ''' and DNOM later reads its result.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADORa As CLS_TRABAJADORc
        Dim mCONCEPTOSc As CLS_COLLECTION_CONCEPTOS

        Dim mDiasVacacionesFaltas As Double = 0
        Dim mDiasAusentismo As Double = 0
        Try
            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSc = mCONCEPTOS

            If mCONCEPTOSc.Item("DVIG").Capturado Then
                mCONCEPTOSc.Item("DVIG").Total = mCONCEPTOSc.Item("DVIG").Cap1
            Else
                ' Vacation, paid permission and rest days are taken off first, in every setting.
                mDiasVacacionesFaltas = mCONCEPTOSc.Item("DVAC").Total + mCONCEPTOSc.Item("DIASC").Total + mCONCEPTOSc.Item("DDESC").Total
                mDiasAusentismo = mCONCEPTOSc.Item("DIASF").Total + mCONCEPTOSc.Item("DINCAP").Total + _
                                    mCONCEPTOSc.Item("DIASM").Total + mCONCEPTOSc.Item("DIAST").Total + _
                                    mCONCEPTOSc.Item("DIASO").Total + mCONCEPTOSc.Item("DIASP").Total + _
                                    mCONCEPTOSc.Item("DIASR").Total + mCONCEPTOSc.Item("DIASS").Total

                ' Example for payroll type "1": 7 worked days with no vacation or rest days gives
                ' 7, and the next step caps it at 6.
                mCONCEPTOSc.Item("DVIG").Total = mTRABAJADORa.DiasTrabajados - mDiasVacacionesFaltas
                If mTRABAJADORa.ClaveTipoNomina.Trim = "1" And mCONCEPTOSc.Item("DVIG").Total > 6 Then
                    mCONCEPTOSc.Item("DVIG").Total = 6
                End If

                ' El concepto DVIG sólo considera las faltas y SIN goce injustificada
                ' y NO se suman estos días si está en Vigencia (PagoVigencia='SI')
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Reaching the threshold zeroes DVIG: 6 absence days for payroll type "1", 15
                    ' for type "2". Below the threshold the absences are subtracted; for example,
                    ' 6 - 2 gives 4 for type "1".
                    If mTRABAJADORa.ClaveTipoNomina.Trim = "1" And mDiasAusentismo >= 6 Then
                        mCONCEPTOSc.Item("DVIG").Total = 0
                    ElseIf mTRABAJADORa.ClaveTipoNomina.Trim = "2" And mDiasAusentismo >= 15 Then
                        mCONCEPTOSc.Item("DVIG").Total = 0
                    Else
                        mCONCEPTOSc.Item("DVIG").Total -= mDiasAusentismo
                    End If
                End If

                ' Subtraction can go negative, for example 3 days with 5 absences under payroll
                ' type "3"; the result is raised to 0.
                If mCONCEPTOSc.Item("DVIG").Total < 0 Then
                    mCONCEPTOSc.Item("DVIG").Total = 0
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADORa.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
