' Computes day-count payroll concepts for one worker and one period, writing the results into the
' Cap1, Cap2 and Total fields of the shared concept collection. The absence methods share one
' pattern. A captured value is kept. Otherwise the method counts the worker's rows in a global
' DataTable inside a date window, which comes from the period's cut dates or its own dates as set
' in gPARAMS02, and starts later when the worker's last movement date falls inside it. DAUS, DNOM,
' DVIG and 49 read totals that the other methods write, so those concepts must already be filled
' when they run. Any exception is shown in a message box and swallowed, so any fields written
' before the failure keep their new values.
Option Strict Off

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports System.Data
Imports System

Imports System.Windows.Forms
Imports System.Math

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Captured DIASR keeps Cap1 as its total. Otherwise, and only when PagoVigencia is exactly
    ''' "NO", it counts the worker's tipo 'R' rows in gdtFALTAS within the window. With any other
    ''' PagoVigencia and no capture, nothing is written and earlier values stay.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'siempre debe tener este tipo de variables
        Try
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO

            Dim vDiasAusentismoConGoce As Integer = 0
            If mCON("DIASR").Capturado = True Then
                mCON("DIASR").Total = mCON("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sFecha As String
                    Dim vFechaInicialPeriodo As Date
                    Dim vFechaFinalPeriodo As Date

                    ' "A" selects the cut dates (FechaCorteInicial/FechaCorteFinal). Any other
                    ' value uses the period's own FechaInicial/FechaFinal.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                        vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
                    Else
                        vFechaInicialPeriodo = mPERIODO.FechaInicial
                        vFechaFinalPeriodo = mPERIODO.FechaFinal
                    End If

                    Dim sFechaBaja As Date
                    sFechaBaja = mTRAB.FechaUltimoMov
                    ' Both ends are inclusive. With a window of 01/03 to 07/03 and a last movement
                    ' on 04/03, the count covers 04/03 to 07/03. A movement date outside the
                    ' window leaves it unchanged.
                    If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                        vFechaInicialPeriodo = mTRAB.FechaUltimoMov
                    End If

                    ' Each matching row counts as one day, so two rows on the same date count as
                    ' two. The worker key is trimmed before it goes into the filter, and dates are
                    ' written as dd/MM/yyyy.
                    sFecha = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (tipo ='R')"
                    vDiasAusentismoConGoce = gdtFALTAS.Select(sFecha).Length

                    ' Categories whose first letter is "S" are capped at 7, so 9 rows give 7.
                    ' Other categories have no cap.
                    If Mid(mPER.Categoria, 1, 1) = "S" And vDiasAusentismoConGoce > 7 Then
                        vDiasAusentismoConGoce = 7
                    End If 'febrero mensual 22/02/2017

                    ' Cap1 is written as well as Total because DAUS sums the Cap1 values of its
                    ' concepts as well as their totals.
                    mCON("DIASR").Cap1 = vDiasAusentismoConGoce
                    mCON("DIASR").Total = vDiasAusentismoConGoce
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as DIASR, with tipo 'S' rows from gdtFALTAS and the same cap of 7 for "S"
    ''' categories. Nothing is written when the value is not captured and PagoVigencia is not "NO".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'siempre debe tener este tipo de variables
        Try
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO

            Dim vDiasAusentismoConGoce As Integer = 0
            If mCON("DIASS").Capturado = True Then
                mCON("DIASS").Total = mCON("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sFecha As String
                    Dim vFechaInicialPeriodo As Date
                    Dim vFechaFinalPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                        vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
                    Else
                        vFechaInicialPeriodo = mPERIODO.FechaInicial
                        vFechaFinalPeriodo = mPERIODO.FechaFinal
                    End If

                    Dim sFechaBaja As Date
                    sFechaBaja = mTRAB.FechaUltimoMov
                    If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                        vFechaInicialPeriodo = mTRAB.FechaUltimoMov
                    End If

                    ' Only the tipo letter differs from the DIASR filter: 'S' here.
                    sFecha = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (tipo ='S')"
                    vDiasAusentismoConGoce = gdtFALTAS.Select(sFecha).Length

                    If Mid(mPER.Categoria, 1, 1) = "S" And vDiasAusentismoConGoce > 7 Then
                        vDiasAusentismoConGoce = 7
                    End If 'febrero mensual 22/02/2017

                    ' Both fields are set so that the Cap1-based DAUS sum sees the counted value.
                    mCON("DIASS").Cap1 = vDiasAusentismoConGoce
                    mCON("DIASS").Total = vDiasAusentismoConGoce
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums six absence concepts into DAUS, once over their Cap1 values and once over their totals,
    ''' only when PagoVigencia is "NO". DAUS is overwritten without checking Capturado, so DIASF,
    ''' DIASO, DIASP, DIASR, DIASS and DIASJ must already be set. For example, DIASF 2 and DIASR 1
    ''' with the rest at 0 give 3.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'siempre debe tener este tipo de variables
        Try
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim vFechaInicialPeriodo As Date
                Dim vFechaFinalPeriodo As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                    vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
                Else
                    vFechaInicialPeriodo = mPERIODO.FechaInicial
                    vFechaFinalPeriodo = mPERIODO.FechaFinal
                End If

                Dim sFechaBaja As Date
                sFechaBaja = mTRAB.FechaUltimoMov
                If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                    vFechaInicialPeriodo = mTRAB.FechaUltimoMov
                End If
                ' The two sums can differ. For example, DIASF with Cap1 0 and Total 2 gives a DAUS
                ' Cap1 lower than its Total by 2.
                mCON("DAUS").Cap1 = mCON("DIASF").Cap1 + mCON("DIASO").Cap1 + mCON("DIASP").Cap1 + mCON("DIASR").Cap1 + mCON("DIASS").Cap1 + mCON("DIASJ").Cap1

                mCON("DAUS").Total = mCON("DIASF").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total + mCON("DIASJ").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'C' rows in gdtAUSENTISMOSc rather than gdtFALTAS, with no category cap. Only
    ''' Total is written, so DIASC.Cap1 keeps whatever it held before.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'siempre debe tener este tipo de variables
        Try
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO

            Dim vDiasAusentismoConSueldo As Integer = 0
            If mCON("DIASC").Capturado = True Then
                mCON("DIASC").Total = mCON("DIASC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sFecha As String
                    Dim vFechaInicialPeriodo As Date
                    Dim vFechaFinalPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                        vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
                    Else
                        vFechaInicialPeriodo = mPERIODO.FechaInicial
                        vFechaFinalPeriodo = mPERIODO.FechaFinal
                    End If

                    Dim sFechaBaja As Date
                    sFechaBaja = mTRAB.FechaUltimoMov
                    If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                        vFechaInicialPeriodo = mTRAB.FechaUltimoMov
                    End If

                    sFecha = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (tipo ='C')"
                    vDiasAusentismoConSueldo = gdtAUSENTISMOSc.Select(sFecha).Length
                    ' DNOM and DVIG read this Total as a paid absence and subtract it from the
                    ' days.
                    mCON("DIASC").Total = vDiasAusentismoConSueldo
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'D' rows for the worker in gdtAUSENTISMOSc within the absence window and writes
    ''' only DDESC.Total. DVIG later reads this total in its rule for period clave "6".
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'siempre debe tener este tipo de variables
        Try
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO

            Dim vDiasAusentismoDesc As Integer = 0
            If mCON("DDESC").Capturado = True Then
                mCON("DDESC").Total = mCON("DDESC").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sFecha As String
                    Dim vFechaInicialPeriodo As Date
                    Dim vFechaFinalPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                        vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
                    Else
                        vFechaInicialPeriodo = mPERIODO.FechaInicial
                        vFechaFinalPeriodo = mPERIODO.FechaFinal
                    End If

                    Dim sFechaBaja As Date
                    sFechaBaja = mTRAB.FechaUltimoMov
                    If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                        vFechaInicialPeriodo = mTRAB.FechaUltimoMov
                    End If

                    sFecha = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (tipo ='D')"
                    vDiasAusentismoDesc = gdtAUSENTISMOSc.Select(sFecha).Length
                    mCON("DDESC").Total = vDiasAusentismoDesc
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts 'X' rows in gdtDESCANSOSANTI, which uses the columns CLAVE_TRABAJADOR, fecha and
    ''' CLAVE_AUSENTISMO instead of cve146/fha194/tipo. Only DIASX.Total is written, and DVIG
    ''' subtracts it as a paid absence.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'siempre debe tener este tipo de variables
        Try
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO

            Dim vDiasDeDescansoXVac As Integer = 0
            If mCON("DIASX").Capturado = True Then
                mCON("DIASX").Total = mCON("DIASX").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim sFecha As String
                    Dim vFechaInicialPeriodo As Date
                    Dim vFechaFinalPeriodo As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                        vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
                    Else
                        vFechaInicialPeriodo = mPERIODO.FechaInicial
                        vFechaFinalPeriodo = mPERIODO.FechaFinal
                    End If

                    Dim sFechaBaja As Date
                    sFechaBaja = mTRAB.FechaUltimoMov
                    If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                        vFechaInicialPeriodo = mTRAB.FechaUltimoMov
                    End If

                    sFecha = "(CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim & "') and (fecha >= '" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fecha <='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='X')"
                    vDiasDeDescansoXVac = gdtDESCANSOSANTI.Select(sFecha).Length
                    mCON("DIASX").Total = vDiasDeDescansoXVac
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs whatever PagoVigencia says, and takes its window from TipoCorteVacaciones. Cap1 holds
    ''' the in-window 'V' rows from gdtVACACIONES, Cap2 holds all of the worker's 'V' rows in
    ''' gdtVACACIONESANTI, and Total is their sum. For example, 3 rows plus 2 rows give Cap1 3, Cap2
    ''' 2 and Total 5.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'siempre debe tener este tipo de variables
        Try
            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim mPER As CLS_PERIODO
            mPER = mPERIODO

            Dim vDiasVacaciones As Integer = 0
            Dim vDiasVacacionesAnterioresPend As Integer = 0
            If mCON("DVAC").Capturado = True Then
                mCON("DVAC").Total = mCON("DVAC").Cap1
            Else
                Dim sFecha As String

                Dim vFechaInicialPeriodo As Date
                Dim vFechaFinalPeriodo As Date

                ' The vacation window is chosen by its own setting, TipoCorteVacaciones, so it can
                ' differ from the absence window above.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                    vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
                Else
                    vFechaInicialPeriodo = mPERIODO.FechaInicial
                    vFechaFinalPeriodo = mPERIODO.FechaFinal
                End If

                Dim sFechaBaja As Date
                sFechaBaja = mTRAB.FechaUltimoMov
                If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                    vFechaInicialPeriodo = mTRAB.FechaUltimoMov
                End If

                sFecha = "(CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim & "') and (fecha >= '" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fecha <='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                vDiasVacaciones = gdtVACACIONES.Select(sFecha).Length

                ' This filter has no date condition, so every 'V' row for the worker in
                ' gdtVACACIONESANTI counts, whatever its date.
                sFecha = "(CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                vDiasVacacionesAnterioresPend = gdtVACACIONESANTI.Select(sFecha).Length

                ' DNOM and DVIG subtract only Cap1, the in-window count, not the Total that
                ' includes Cap2.
                mCON("DVAC").Cap1 = vDiasVacaciones
                mCON("DVAC").Cap2 = vDiasVacacionesAnterioresPend
                mCON("DVAC").Total = vDiasVacaciones + vDiasVacacionesAnterioresPend
            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out payable days (DNOM) from DiasTrabajados, DVAC.Cap1, DIASC, SEPD and DVIG, all of
    ''' which must be set before this runs. It also syncs absence Cap1 values and recomputes DAUS. A
    ''' captured DNOM copies Cap1 into both DNOM.Total and DVIG.Total.
    ''' </summary>
    Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'siempre debe tener este tipo de variables
        Dim sDiasNominaCalcular As Double = 0
        Dim sDiasAusentismoSinSueldo As Double = 0
        Dim sDiasAusentismoConSueldo As Double = 0
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Try

            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS


            Dim vFechaInicialPeriodo As Date
            Dim vFechaFinalPeriodo As Date
            Dim sFecha As String
            Dim vDiasVacNoPagados As Integer = 0

            ' Uses the vacation window, the same one DVAC and DVIG use, not the absence window.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
            Else
                vFechaInicialPeriodo = mPERIODO.FechaInicial
                vFechaFinalPeriodo = mPERIODO.FechaFinal
            End If

            Dim sFechaBaja As Date
            sFechaBaja = mTRAB.FechaUltimoMov
            If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                vFechaInicialPeriodo = mTRAB.FechaUltimoMov
            End If


            ' The count is taken before the capture check, although only the computed branches use
            ' it. DVIG subtracts this same V/X count from gdtVACACIONESPERANT.
            sFecha = "(CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim & "') and (fecha >= '" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fecha <='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO IN ('V','X'))"
            vDiasVacNoPagados = gdtVACACIONESPERANT.Select(sFecha).Length


            If mCON("DNOM").Capturado = True Then
                mCON("DNOM").Total = mCON("DNOM").Cap1
                mCON("DVIG").Total = mCON("DNOM").Cap1
            Else
                ' With "SI", DNOM = DiasTrabajados − DVAC.Cap1 + SEPD − the V/X count. The two
                ' absence sums are still 0 here. Example: 15 − 2 + 1 − 1 = 13.
                If gPARAMS02.PagoVigencia = "SI" Then
                    mCON("DNOM").Total = mTRAB.DiasTrabajados - mCON("DVAC").Cap1
                    sDiasNominaCalcular = mCON("DNOM").Total
                    mCON("DNOM").Total = sDiasNominaCalcular - (sDiasAusentismoSinSueldo + sDiasAusentismoConSueldo) + mCON("SEPD").Total
                    mCON("DNOM").Total -= vDiasVacNoPagados
                Else
                    ' DVIG.Total is read here, so DVIG has to be computed first or the cap depends
                    ' on a stale value. For "S" with DVIG 7 and SEPD 1, the base is 7.
                    If Mid(mPER.Categoria, 1, 1) = "S" And mCON("DVIG").Total > 6 Then
                        sDiasNominaCalcular = 6 + mCON("SEPD").Total 'se modificó de mCON("DVIG").Total a 6 430
                    Else
                        sDiasNominaCalcular = mTRAB.DiasTrabajados + mCON("SEPD").Total
                    End If

                    ' Only DVAC.Cap1 and DIASC are taken off the base here. For example, a base of
                    ' 6 with DVAC.Cap1 1 gives 5.
                    sDiasAusentismoConSueldo = mCON("DVAC").Cap1 + mCON("DIASC").Total
                    sDiasAusentismoSinSueldo = mCON("DIASF").Total + mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total

                    mCON("DNOM").Total = sDiasNominaCalcular - sDiasAusentismoConSueldo
                    ' The base can still exceed 6 when DVIG was 6 or less. For example, DVIG 5,
                    ' DiasTrabajados 7, SEPD 1 and no vacations give 8, which is capped to 6.
                    If Mid(mPER.Categoria, 1, 1) = "S" And mCON("DNOM").Total > 6 Then
                        mCON("DNOM").Total = 6 '430
                    End If
                    If mCON("DNOM").Total < 0 Then
                        mCON("DNOM").Total = 0
                    End If


                    'Este código se agrego para que el concepto de días de ausentismo con goce NO descuente los periodos
                    'anteriores que se paguen en el periodo en curso.
                    mCON("DIASF").Cap1 = mCON("DIASF").Total
                    ' After these copies Cap1 equals Total for the eight concepts, so the two DAUS
                    ' sums below can differ only through DIASJ.
                    mCON("DINCAP").Cap1 = mCON("DINCAP").Total
                    mCON("DIASM").Cap1 = mCON("DIASM").Total
                    mCON("DIAST").Cap1 = mCON("DIAST").Total
                    mCON("DIASO").Cap1 = mCON("DIASO").Total
                    mCON("DIASP").Cap1 = mCON("DIASP").Total
                    mCON("DIASR").Cap1 = mCON("DIASR").Total
                    mCON("DIASS").Cap1 = mCON("DIASS").Total

                    ' These lines overwrite the DAUS values that c_DAUS wrote, using the freshly
                    ' synced Cap1 values.
                    mCON("DAUS").Cap1 = mCON("DIASF").Cap1 + mCON("DIASO").Cap1 + mCON("DIASP").Cap1 + mCON("DIASR").Cap1 + mCON("DIASS").Cap1 + mCON("DIASJ").Cap1
                    mCON("DAUS").Total = mCON("DIASF").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total + mCON("DIASJ").Total

                    ' This branch runs for any PagoVigencia other than "SI", but the override
                    ' needs exactly "NO". A captured DVIG then replaces the computed DNOM, caps
                    ' included.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        If mCON("DVIG").Capturado = True Then
                            mCON("DNOM").Total = mCON("DVIG").Total
                        End If
                    End If

                    mCON("DAUS").Total = mCON("DIASF").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total + mCON("DIASJ").Total

                    ' The V/X count is still subtracted after the DVIG override. For example, DVIG
                    ' 6 with 2 rows gives 4.
                    mCON("DNOM").Total -= vDiasVacNoPagados

                End If
                ' The final clamp covers both branches. For example, 1 − 3 = −2 becomes 0.
                If mCON("DNOM").Total < 0 Then
                    mCON("DNOM").Total = 0
                End If
            End If

        Catch ex As Exception
            ' The worker key is added to the message so that a failure in a batch run can be
            ' traced to one worker.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the listed perception totals onto concept 49, then sets EX49 to the lower of 49 and a
    ''' limit. The limit is a daily amount times DNOM plus DPEND days, so DNOM has to be final
    ''' first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS
            Dim vSalarioMinimoXDias As Integer
            ' The Double sum goes into an Integer, so a fractional day total is rounded to a whole
            ' number before it is multiplied.
            vSalarioMinimoXDias = mCON("DNOM").Total + mCON("DPEND").Total

            Dim vMontoXSalarioMinimo As Double

            Dim sConcept As String
            Dim mC As CLS_CONCEPTO


#Disable Warning BC42016 ' Conversión de "Double" a "Integer".
            ' Uses UMA_Diario when concept 49 has AplicaUma "SI", and SalarioMinimoDf otherwise.
            ' The product is truncated: 100.5 × 7 = 703.5 gives a limit of 703.
            vMontoXSalarioMinimo = System.Decimal.Truncate(CDbl(IIf(mCON("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * vSalarioMinimoXDias)
#Enable Warning BC42016 ' Conversión de "Double" a "Integer".

            For Each mC In mCONCEPTOS
                sConcept = mC.Clave.Trim & ","
                ' The concept key, between commas, is looked for as a whole entry in the list, so
                ' every key in ConceptosPrevisionSocial must be followed by a comma, including the
                ' last one. Only perceptions (type "P") are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & sConcept) And (mC.TipoConcepto.Trim = "P") Then
                    ' Amounts are added onto whatever 49 already holds, and EX49 is given that
                    ' value, up to the minimum-wage limit.
                    mCON("49").Total += mC.Total
                End If
            Next
            ' For example, a 49 total of 900 against a limit of 703 gives EX49 703. A total of 500
            ' gives 500.
            mCON("EX49").Total = Min(CDbl(mCON("49").Total), vMontoXSalarioMinimo)
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured DVAC sets Total from Cap1 only when Cap1 is nonzero. Otherwise DiasVacaciones
    ''' sets it only when positive. A zero or negative value leaves DVAC.Total as it was.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            Dim mTRAB As CLS_TRABAJADORc
            mTRAB = mTRABAJADOR
            Dim mCON As CLS_COLLECTION_CONCEPTOS
            mCON = mCONCEPTOS

            Dim vDIAS_VACACIONES As Integer
            If mCON("DVAC").Capturado = True Then
                If mCON("DVAC").Cap1 <> 0 Then
                    mCON("DVAC").Total = mCON("DVAC").Cap1
                End If
            Else
                vDIAS_VACACIONES = mTRAB.DiasVacaciones
                If vDIAS_VACACIONES > 0 Then
                    mCON("DVAC").Total = vDIAS_VACACIONES
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function ' termina 25/feb/2011
    ''' <summary>
    ''' Works out the worker's effective days (DVIG): DiasTrabajados minus paid absences (DVAC.Cap1,
    ''' DIASC, DIASX, DPXP), with caps for "S" categories. When PagoVigencia is "NO" it also takes
    ''' off unpaid absences, then the V/X rows in the vacation window, and clamps the result at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Dim mPER As CLS_PERIODO
        Dim mCON As CLS_COLLECTION_CONCEPTOS

        Dim sDiasAusentismoSinSueldo As Double = 0
        Dim sDiasAusentismoConSueldo As Double = 0
        Try

            mTRAB = mTRABAJADOR
            mPER = mPERIODO
            mCON = mCONCEPTOS

            If mCON("DVIG").Capturado = True Then
                mCON("DVIG").Total = mCON("DVIG").Cap1
            Else

                ' Example: DiasTrabajados 7 with DVAC.Cap1 1 gives 6, which is not above 6, so the
                ' cap does not apply.
                sDiasAusentismoConSueldo = mCON("DVAC").Cap1 + mCON("DIASC").Total + mCON("DIASX").Total + mCON("DPXP").Total
                sDiasAusentismoSinSueldo = mCON("DIASF").Total + mCON("DINCAP").Total + mCON("DIASM").Total + mCON("DIAST").Total + mCON("DIASO").Total + mCON("DIASP").Total + mCON("DIASR").Total + mCON("DIASS").Total
                mCON("DVIG").Total = mTRAB.DiasTrabajados - sDiasAusentismoConSueldo

                ' Only the first letter of the trimmed category is checked. Period clave "6" goes
                ' to the second condition, which also depends on DDESC.Total.
                If Mid(mPER.Categoria.Trim, 1, 1) = "S" And CDbl(mCON("DVIG").Total) > 6 And mPER.Clave.Trim <> "6" Then
                    mCON("DVIG").Total = 6
                ElseIf Mid(mPER.Categoria.Trim, 1, 1) = "S" And CDbl(mCON("DVIG").Total) > 6 And mPER.Clave.Trim = "6" And (mCONCEPTOS("DDESC").Total) Then
                    mCON("DVIG").Total = 6
                End If
                Dim sFecha As String
                Dim vFechaInicialPeriodo As Date
                Dim vFechaFinalPeriodo As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    'caso la nómina sea semanal y no se vaya a pagar dias de vacaciones de un periodo anterior para la proxima nómina el máximo de dias vigentes son 6 ; lo mismo para nóminas quincenales se limitará a 15 dias vigentes
                    If Mid(mPER.Categoria.Trim, 1, 1) = "S" And sDiasAusentismoSinSueldo >= 6 And mPER.Clave.Trim <> "6" Then
                        mCON("DVIG").Total -= sDiasAusentismoSinSueldo
                    ElseIf Mid(mPER.Categoria.Trim, 1, 1) = "S" And CDbl(mCON("DVIG").Total) > 6 And mPER.Clave.Trim = "6" And (mCONCEPTOS("DDESC").Total) Then
                        mCON("DVIG").Total = 6
                    ElseIf Mid(mPER.Categoria.Trim, 1, 1) = "Q" And sDiasAusentismoSinSueldo >= 15 Then
                        mCON("DVIG").Total -= sDiasAusentismoSinSueldo
                    Else
                        mCON("DVIG").Total -= sDiasAusentismoSinSueldo
                    End If
                End If

                ' This window is chosen by TipoCorteVacaciones, the same setting DVAC and DNOM
                ' use.
                Dim vDVACPeriodosAnterior As Integer = 0
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    vFechaInicialPeriodo = mPERIODO.FechaCorteInicial
                    vFechaFinalPeriodo = mPERIODO.FechaCorteFinal
                Else
                    vFechaInicialPeriodo = mPERIODO.FechaInicial
                    vFechaFinalPeriodo = mPERIODO.FechaFinal
                End If


                Dim sFechaBaja As Date
                sFechaBaja = mTRAB.FechaUltimoMov
                If sFechaBaja >= vFechaInicialPeriodo And sFechaBaja <= vFechaFinalPeriodo Then
                    vFechaInicialPeriodo = mTRAB.FechaUltimoMov
                End If

                ' The same window runs against two tables: gdtVACACIONES for X rows only, since its
                ' V rows are already in DVAC.Cap1, and gdtVACACIONESPERANT for V/X rows. Both
                ' counts are added together.
                sFecha = "(CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim & "') and (fecha >= '" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fecha <='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO IN ('X'))"
                vDVACPeriodosAnterior = gdtVACACIONES.Select(sFecha).Length
                sFecha = "(CLAVE_TRABAJADOR = '" & mTRAB.Clave.Trim & "') and (fecha >= '" & Format(vFechaInicialPeriodo, "dd/MM/yyyy") & "' and fecha <='" & Format(vFechaFinalPeriodo, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO IN ('V','X'))"
                vDVACPeriodosAnterior += gdtVACACIONESPERANT.Select(sFecha).Length


                ' Continuing the example, one X row takes 5 down to 4.
                mCON("DVIG").Total -= vDVACPeriodosAnterior

                ' The clamp keeps DVIG at 0 or above, so DNOM's cap test against 6 never sees a
                ' negative value.
                If mCON("DVIG").Total < 0 Then
                    mCON("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The worker key is included so that a failure can be traced to one worker.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


End Class
