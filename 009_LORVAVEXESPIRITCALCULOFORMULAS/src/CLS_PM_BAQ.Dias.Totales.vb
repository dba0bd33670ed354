' Computes day counts and exemption totals for one worker's payroll period. Each routine reads and
' writes entries of the shared concept collection, keyed by concept code, where Cap1 holds a
' captured or base value and Total holds the computed result. Most routines first honour a manual
' capture by copying Cap1 into Total; otherwise they count matching absence or vacation rows for
' the worker, or combine the Totals of other concepts. The gPARAMS02 settings steer the paths:
' PagoVigencia picks the arithmetic, and the cut-off types pick between period dates and cut-off
' dates. Because routines read each other's Totals (DVIG reads DVAC and DIASC, DNOM reads SEPD and
' DVAC, SEPD reads DNOM or DVIG, SEPVA reads DVAA, EXDED reads EXEN), the caller's order decides
' the values. Every routine catches its own errors and shows them in a message box, so writes made
' before a failure stay and the run continues.
Option Strict Off
Option Explicit On
Imports System
Imports System.String
Imports System.Data.OleDb
Imports System.Math
Imports System.Data.SqlClient

Partial Public Class CLS_PM_BAQ
    Implements I_FORMULARIO


    ''' <summary>
    ''' Results are written into the concept collection rather than returned; like the other
    ''' routines here, it assigns no return value. DAUS gets no capture check, so any Cap1 it had is
    ''' overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _periodo As CLS_PERIODO = mPERIODO


            With _conceptos

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = _periodo.FechaCorteInicial
                        FechaFinal = _periodo.FechaCorteFinal
                    Else
                        FechaInicial = _periodo.FechaInicial
                        FechaFinal = _periodo.FechaFinal
                    End If

                    Dim FechaInicioTrabajo As Date
                    FechaInicioTrabajo = tra.FechaUltimoMov

                    If FechaInicioTrabajo >= FechaInicial And FechaInicioTrabajo <= FechaFinal Then
                        FechaInicial = FechaInicioTrabajo
                    End If

                    ' Sums only five absence concepts, for both Cap1 and Total.
                    ' c_DNOM_DiasDeNomina and c_SEPD_SeptimoDia later rebuild DAUS.Total from
                    ' eight concepts, adding DINCAP, DIASM and DIAST, so the last of these to run
                    ' decides DAUS.Total.
                    _conceptos("DAUS").Cap1 = _conceptos("DIASF").Cap1 + _conceptos("DIASO").Cap1 + _conceptos("DIASP").Cap1 + _conceptos("DIASR").Cap1 + _conceptos("DIASS").Cap1
                    _conceptos("DAUS").Total = _conceptos("DIASF").Total + _conceptos("DIASO").Total + _conceptos("DIASP").Total + _conceptos("DIASR").Total + _conceptos("DIASS").Total

                End If


            End With

        Catch ex As Exception
            ' The exception is swallowed after the message, so DAUS keeps whatever was written
            ' before the failing step.
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other counters, it ignores PagoVigencia, the cut-off dates and the last-movement
    ''' shift, and uses the period's own start and end dates. The last three parameters are not
    ''' read.
    ''' </summary>
    Function c_DPE_DiasPermisoEspecial(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tot As Integer = 0

        Try

            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _periodo As CLS_PERIODO = mPERIODO

            ' A capture always wins: Cap1 is copied to Total and no rows are counted.
            If _conceptos("DPE").Capturado = True Then
                _conceptos("DPE").Total = _conceptos("DPE").Cap1
            Else
                ' Reads the worker's own absence table rather than the shared gdtAUSENTISMOSc used
                ' by the other counters.
                Dim tablaAusentismos As DataTable = tra.GetAusentismos
                ' When GetAusentismos returns Nothing, tot stays 0, so DPE.Total becomes 0 rather
                ' than keeping an earlier value.
                If tablaAusentismos IsNot Nothing Then
                    Dim cadSelect As String
                    ' The # date literals in DataTable.Select are read as month/day/year whatever
                    ' the current culture, so this format must stay MM/dd/yyyy. Both ends of the
                    ' range are inclusive. Strings.Format: the file imports System.String, whose Format gives the date in the culture.
                    cadSelect = "(fecha_ausentismo>=#" & Strings.Format(_periodo.FechaInicial, "MM/dd/yyyy") &
                        "#) AND (fecha_ausentismo<=#" & Strings.Format(_periodo.FechaFinal, "MM/dd/yyyy") &
                        "#) AND (tipo_ausentismo IN ('PE'))"
                    ' Each matching row adds one day, so two rows on the same date count as two.
                    tot = tablaAusentismos.Select(cadSelect).Length
                End If

                _conceptos("DPE").Total = tot
            End If

        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When not captured, counts the rows in the shared table gdtAUSENTISMOSc for this worker with
    ''' tipo 'C' inside the date window. If PagoVigencia is anything other than "NO", an uncaptured
    ''' DIASC keeps whatever Total it already had.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tot As Integer = 0

            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _periodo As CLS_PERIODO = mPERIODO

            If _conceptos("DIASC").Capturado = True Then
                _conceptos("DIASC").Total = _conceptos("DIASC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    ' TipoCorteAusentismo "A" selects the period's cut-off dates; any other value
                    ' selects the period's own start and end dates.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = _periodo.FechaCorteInicial
                        FechaFinal = _periodo.FechaCorteFinal
                    Else
                        FechaInicial = _periodo.FechaInicial
                        FechaFinal = _periodo.FechaFinal
                    End If


                    Dim FechaInicioTrabajo As Date
                    FechaInicioTrabajo = tra.FechaUltimoMov

                    ' If the worker's last movement date lies inside the window, counting starts
                    ' there instead. Example: a window from the 1st to the 15th with a last
                    ' movement on the 10th counts only rows dated 10 to 15. A movement date
                    ' outside the window leaves the window unchanged.
                    If FechaInicioTrabajo >= FechaInicial And FechaInicioTrabajo <= FechaFinal Then
                        FechaInicial = FechaInicioTrabajo
                    End If

                    ' The worker key is trimmed before it is compared with cve146. Both date
                    ' bounds are quoted dd/MM/yyyy text and both ends are inclusive; each matching
                    ' row counts as one day.
                    Dim cad As String = "(cve146='" & tra.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                    tot = gdtAUSENTISMOSc.Select(cad).Length
                    _conceptos("DIASC").Total = tot

                End If


            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same steps as c_DIASC_DiasPermisoConSueldo, including the window choice and the
    ''' last-movement shift, but it counts gdtAUSENTISMOSc rows of tipo 'D' into DDESC. It also
    ''' leaves DDESC unchanged when PagoVigencia is not "NO".
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tot As Integer = 0

            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _periodo As CLS_PERIODO = mPERIODO

            If _conceptos("DDESC").Capturado = True Then
                _conceptos("DDESC").Total = _conceptos("DDESC").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = _periodo.FechaCorteInicial
                        FechaFinal = _periodo.FechaCorteFinal
                    Else
                        FechaInicial = _periodo.FechaInicial
                        FechaFinal = _periodo.FechaFinal
                    End If

                    Dim FechaInicioTrabajo As Date
                    FechaInicioTrabajo = tra.FechaUltimoMov

                    If FechaInicioTrabajo >= FechaInicial And FechaInicioTrabajo <= FechaFinal Then
                        FechaInicial = FechaInicioTrabajo
                    End If

                    ' Only the tipo letter differs from the DIASC filter; the same worker key and
                    ' inclusive bounds apply.
                    Dim cad As String = "(cve146='" & tra.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                    tot = gdtAUSENTISMOSc.Select(cad).Length
                    _conceptos("DDESC").Total = tot

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as c_DIASC_DiasPermisoConSueldo, but it counts gdtAUSENTISMOSc rows of tipo 'X'
    ''' into DIASX, and only when PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tot As Integer = 0

            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _periodo As CLS_PERIODO = mPERIODO

            If _conceptos("DIASX").Capturado = True Then
                _conceptos("DIASX").Total = _conceptos("DIASX").Cap1
            Else

                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim FechaInicial As Date
                    Dim FechaFinal As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        FechaInicial = _periodo.FechaCorteInicial
                        FechaFinal = _periodo.FechaCorteFinal
                    Else
                        FechaInicial = _periodo.FechaInicial
                        FechaFinal = _periodo.FechaFinal
                    End If

                    Dim FechaInicioTrabajo As Date
                    FechaInicioTrabajo = tra.FechaUltimoMov

                    If FechaInicioTrabajo >= FechaInicial And FechaInicioTrabajo <= FechaFinal Then
                        FechaInicial = FechaInicioTrabajo
                    End If

                    Dim cad As String = "(cve146='" & tra.Clave.Trim & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                    tot = gdtAUSENTISMOSc.Select(cad).Length
                    _conceptos("DIASX").Total = tot

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the rows of gdtVACACIONES for the worker with CLAVE_AUSENTISMO 'V' inside the window.
    ''' Unlike the absence counters, it runs whatever PagoVigencia is.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tot As Integer = 0

            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _periodo As CLS_PERIODO = mPERIODO

            If _conceptos("DVAC").Capturado = True Then
                _conceptos("DVAC").Total = _conceptos("DVAC").Cap1
            Else
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                ' The window follows TipoCorteVacaciones, not TipoCorteAusentismo, so vacations
                ' and absences can be cut on different dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = _periodo.FechaCorteInicial
                    FechaFinal = _periodo.FechaCorteFinal
                Else
                    FechaInicial = _periodo.FechaInicial
                    FechaFinal = _periodo.FechaFinal
                End If


                Dim FechaInicioTrabajo As Date
                FechaInicioTrabajo = tra.FechaUltimoMov

                If FechaInicioTrabajo >= FechaInicial And FechaInicioTrabajo <= FechaFinal Then
                    FechaInicial = FechaInicioTrabajo
                End If

                ' Uses the same inclusive dd/MM/yyyy bounds and last-movement shift as the absence
                ' counters, applied to the CLAVE_TRABAJADOR and FECHA columns.
                Dim cad = "(CLAVE_TRABAJADOR='" & tra.Clave.Trim & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                tot = gdtVACACIONES.Select(cad).Length
                _conceptos("DVAC").Total = tot

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts the worker's rows in gdtVACACIONESANTI; c_SEPVA_SepDiaVacAnticipadas derives SEPVA
    ''' from the result.
    ''' </summary>
    Public Overridable Function c_DVAA_DiasDeVacAnticipadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim tot As Integer = 0

            Dim tra As CLS_TRABAJADORc = mTRABAJADOR
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim _periodo As CLS_PERIODO = mPERIODO

            If _conceptos("DVAA").Capturado = True Then
                _conceptos("DVAA").Total = _conceptos("DVAA").Cap1
            Else
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = _periodo.FechaCorteInicial
                    FechaFinal = _periodo.FechaCorteFinal
                Else
                    FechaInicial = _periodo.FechaInicial
                    FechaFinal = _periodo.FechaFinal
                End If


                Dim FechaInicioTrabajo As Date
                FechaInicioTrabajo = tra.FechaUltimoMov

                If FechaInicioTrabajo >= FechaInicial And FechaInicioTrabajo <= FechaFinal Then
                    FechaInicial = FechaInicioTrabajo
                End If

                ' The filter has no date condition, so every 'V' row for the worker in
                ' gdtVACACIONESANTI counts, whatever its date.
                Dim cad = "(CLAVE_TRABAJADOR = '" & tra.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                tot = gdtVACACIONESANTI.Select(cad).Length
                ' Writes Cap1 as well as Total, unlike DVAC, which sets only Total.
                _conceptos("DVAA").Cap1 = tot
                _conceptos("DVAA").Total = tot

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVAA_DiasDeVacAnticipadas: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives DVIG from the worker's DiasTrabajados minus DVAC, DIASC and DPXP, so those three
    ''' must already be computed when this runs.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tra As CLS_TRABAJADORc
        Dim _periodo As CLS_PERIODO
        Dim _conceptos As CLS_COLLECTION_CONCEPTOS

        Dim DVIGa As Double = 0
        Dim DVIGAU As Double = 0

        Try

            tra = mTRABAJADOR
            _periodo = mPERIODO
            _conceptos = mCONCEPTOS


            If _conceptos("DVIG").Capturado = True Then
                _conceptos("DVIG").Total = _conceptos("DVIG").Cap1
            Else

                DVIGa = _conceptos("DVAC").Total + _conceptos("DIASC").Total + _conceptos("DPXP").Total
                ' DVIGAU sums the five absence concepts only for the cap test below; it is never
                ' subtracted from DVIG.
                DVIGAU = _conceptos("DIASF").Total + _conceptos("DIASO").Total + _conceptos("DIASP").Total + _conceptos("DIASR").Total + _conceptos("DIASS").Total

                ' Example: DiasTrabajados 15, DVAC 3, DIASC 1 and DPXP 0 give DVIG 11.
                _conceptos("DVIG").Total = tra.DiasTrabajados - DVIGa

                If gPARAMS02.PagoVigencia = "NO" Then
                    ' With PagoVigencia "NO", a period whose Categoria starts with "Q" and whose
                    ' five absence concepts total 15 or more gets DVIG forced to 15, overriding
                    ' the subtraction. Example: absences of 16 give DVIG 15 even if the
                    ' subtraction gave 3.
                    If Mid(_periodo.Categoria, 1, 1) = "Q" And DVIGAU >= 15 Then
                        _conceptos("DVIG").Total = 15
                    End If
                End If

                ' The clamp means more leave than worked days yields 0, never a negative day
                ' count.
                If _conceptos("DVIG").Total < 0 Then
                    _conceptos("DVIG").Total = 0
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & tra.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Priority order: a captured DNOM wins and is also pushed into DVIG.Total. Otherwise a
    ''' captured DVIG is copied through its Total, which c_DVIG_DiasTrabajados fills from Cap1 if it
    ''' has already run. Otherwise DNOM is computed according to PagoVigencia.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tra As CLS_TRABAJADORc
        Dim _conceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasTrab As Double = 0
        Dim DiasOb As Double = 0
        Dim DiasO As Double = 0

        Try

            tra = mTRABAJADOR
            _conceptos = mCONCEPTOS

            If _conceptos("DNOM").Capturado = True Then
                _conceptos("DNOM").Total = _conceptos("DNOM").Cap1
                _conceptos("DVIG").Total = _conceptos("DNOM").Cap1
            ElseIf _conceptos("DVIG").Capturado = True Then
                _conceptos("DNOM").Total = _conceptos("DVIG").Total
            Else

                If gPARAMS02.PagoVigencia = "SI" Then

                    ' DiasTrab and DiasO are still 0 on this path, so the result is DiasTrabajados
                    ' minus DVAC plus SEPD. Example: 15 − 2 + 2.5 = 15.5.
                    _conceptos("DNOM").Total = tra.DiasTrabajados - _conceptos("DVAC").Total
                    DiasOb = _conceptos("DNOM").Total
                    _conceptos("DNOM").Total = DiasOb - (DiasTrab + DiasO) + _conceptos("SEPD").Total

                Else


                    ' SEPD is added to the worked days. In this mode c_SEPD_SeptimoDia derives
                    ' SEPD from DNOM, so the value used here is whatever SEPD holds when this
                    ' routine runs.
                    DiasOb = tra.DiasTrabajados + _conceptos("SEPD").Total

                    DiasTrab = _conceptos("DVAC").Total + _conceptos("DIASC").Total

                    DiasO = _conceptos("DIASF").Total + _conceptos("DINCAP").Total + _conceptos("DIASM").Total + _conceptos("DIAST").Total + _conceptos("DIASO").Total + _conceptos("DIASP").Total + _conceptos("DIASR").Total + _conceptos("DIASS").Total

                    ' Only DVAC and DIASC come off at this step; absences are subtracted further
                    ' down once DAUS has been rebuilt. The clamp that follows keeps the
                    ' intermediate value at 0 or above.
                    _conceptos("DNOM").Total = DiasOb - (DiasTrab)

                    If _conceptos("DNOM").Total < 0 Then
                        _conceptos("DNOM").Total = 0
                    End If

                    'Cap1
                    _conceptos("DIASF").Cap1 = _conceptos("DIASF").Total
                    _conceptos("DINCAP").Cap1 = _conceptos("DINCAP").Total
                    _conceptos("DIASM").Cap1 = _conceptos("DIASM").Total
                    _conceptos("DIAST").Cap1 = _conceptos("DIAST").Total
                    _conceptos("DIASO").Cap1 = _conceptos("DIASO").Total
                    _conceptos("DIASP").Cap1 = _conceptos("DIASP").Total
                    _conceptos("DIASR").Cap1 = _conceptos("DIASR").Total
                    _conceptos("DIASS").Cap1 = _conceptos("DIASS").Total

                    ' This DAUS covers eight absence concepts, three more than
                    ' c_DAUS_DiasDeAusentismos uses. Because each Cap1 was just copied from its
                    ' Total, DAUS.Cap1 and DAUS.Total come out equal.
                    _conceptos("DAUS").Cap1 = _conceptos("DINCAP").Cap1 + _conceptos("DIASM").Cap1 + _conceptos("DIAST").Cap1 + _conceptos("DIASF").Cap1 + _conceptos("DIASO").Cap1 + _conceptos("DIASP").Cap1 + _conceptos("DIASR").Cap1 + _conceptos("DIASS").Cap1

                    'Total

                    _conceptos("DAUS").Total = _conceptos("DINCAP").Total + _conceptos("DIASM").Total + _conceptos("DIAST").Total + _conceptos("DIASF").Total + _conceptos("DIASO").Total + _conceptos("DIASP").Total + _conceptos("DIASR").Total + _conceptos("DIASS").Total


                    _conceptos("DAUS").Total = _conceptos("DIASF").Total + _conceptos("DINCAP").Total + _conceptos("DIASM").Total + _conceptos("DIAST").Total + _conceptos("DIASO").Total + _conceptos("DIASP").Total + _conceptos("DIASR").Total + _conceptos("DIASS").Total
                    ' Example, continuing: DiasTrabajados 15 plus SEPD 2.5, minus DVAC 1 and DIASC
                    ' 0, gives 16.5; with absences summing to 3, DNOM ends at 13.5.
                    _conceptos("DNOM").Total = _conceptos("DNOM").Total - _conceptos("DAUS").Total

                End If

            End If

            ' This final clamp applies on all three paths. A negative captured DNOM becomes 0
            ' here, while DVIG keeps the captured number.
            If _conceptos("DNOM").Total < 0 Then
                _conceptos("DNOM").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & tra.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Reads DNOM under PagoVigencia "NO" and DVIG otherwise, so whichever of those applies must be
    ''' computed before this runs.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tra As CLS_TRABAJADORc

        Try

            tra = mTRABAJADOR
            Dim _periodo As CLS_PERIODO = mPERIODO
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If _conceptos("SEPD").Capturado = True Then
                _conceptos("SEPD").Total = _conceptos("SEPD").Cap1
            Else
                Dim tot As Object
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' One sixth of the chosen day count. Example: DNOM 12 gives 2, and DVIG 13.5
                    ' gives 2.25.
                    tot = _conceptos("DNOM").Total / 6
                Else
                    tot = _conceptos("DVIG").Total / 6
                End If
                ' tot is declared Object, so CDbl turns it back into a Double before it is stored
                ' in both Cap1 and Total.
                _conceptos("SEPD").Cap1 = CDbl(tot)
                _conceptos("SEPD").Total = CDbl(tot)

                'Caso especial CDA_6191
                If _periodo.Dias = 7 Then
                    ' A period of exactly 7 days gets no SEPD at all, overriding the division.
                    _conceptos("SEPD").Cap1 = 0
                    _conceptos("SEPD").Total = 0
                End If

            End If

            ' Runs even when SEPD was captured, rebuilding DAUS.Total from the eight absence
            ' concepts; DAUS.Cap1 is left untouched.
            If gPARAMS02.PagoVigencia = "NO" Then
                _conceptos("DAUS").Total = _conceptos("DIASF").Total + _conceptos("DINCAP").Total + _conceptos("DIASM").Total + _conceptos("DIAST").Total + _conceptos("DIASO").Total + _conceptos("DIASP").Total + _conceptos("DIASR").Total + _conceptos("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPD_SeptimoDia (" & tra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' SEPVA is one sixth of DVAA, so c_DVAA_DiasDeVacAnticipadas must run first. Unlike SEPD, it
    ''' has no 7-day rule and no PagoVigencia branch.
    ''' </summary>
    Public Function c_SEPVA_SepDiaVacAnticipadas(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim tra As CLS_TRABAJADORc

        Try

            tra = mTRABAJADOR
            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If _conceptos("SEPVA").Capturado = True Then
                _conceptos("SEPVA").Total = _conceptos("SEPVA").Cap1
            Else
                ' Example: 6 anticipated days give 1, and 3 days give 0.5.
                _conceptos("SEPVA").Total = _conceptos("DVAA").Total / 6
            End If

        Catch ex As Exception
            MessageBox.Show("c_SEPVA_SepDiaVacAnticipadas (" & tra.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds to concept 49 the Total of each perception concept listed in ConceptosPrevisionSocial,
    ''' then mirrors the result into EX49. The sum builds on whatever 49.Total holds on entry, since
    ''' it is not reset here.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim _conceptos As CLS_COLLECTION_CONCEPTOS

        Try

            _conceptos = mCONCEPTOS

            'PROCESO QUE VE SI EXISTE EL LO QUE ESTA EN EL GESRTOR EN EL CAMPO [AFECTADO_POR]
            Dim CadConceptos As String
            Dim _concepto As CLS_CONCEPTO

            For Each _concepto In mCONCEPTOS

                ' Wrapping the key in commas makes the search match whole entries only, so key 1
                ' is not found inside entry 10.
                CadConceptos = "," & _concepto.Clave.Trim & ","
                ' Spaces are removed and a leading comma is added, but no trailing one, so the
                ' last entry matches only if the parameter ends with a comma. Example: "01, 05,"
                ' becomes ",01,05,", and key 05 finds ",05," at position 4. InStr's position is
                ' combined by bitwise And with the Boolean (True is -1), so any nonzero position
                ' paired with type "P" tests True.
                If InStr("," & gPARAMS02.ConceptosPrevisionSocial.Replace(" ", ""), CadConceptos) And
                    _concepto.TipoConcepto.Trim = "P" Then
                    ' Both TipoConcepto and the list decide membership; a listed concept of
                    ' another type is skipped.
                    _conceptos("49").Total += _concepto.Total
                End If

            Next

            ' EX49 is overwritten on every call, so it always equals the final 49 total.
            _conceptos("EX49").Total = _conceptos("49").Total

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Sums Exento over every concept that is either a perception with a nonzero Total or has key
    ''' 49, then replaces EXEN.Total with the sum.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            Dim _concepto As CLS_CONCEPTO
            Dim sumaExento As Double = 0

            For Each _concepto In mCONCEPTOS

                ' Concept 49 is matched by key, so its Exento is included even when its type is
                ' not "P" or its Total is 0.
                If (_concepto.TipoConcepto.Trim = "P" And _concepto.Total <> 0) Or _concepto.Clave.Trim = "49" Then
                    sumaExento += _concepto.Exento
                End If

            Next

            ' Assigned rather than added, so calling this twice gives the same result.
            mCONCEPTOS("EXEN").Total = sumaExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN using FactorSubcidio read as a percentage, so EXEN must be computed before this
    ''' runs. Example: EXEN 1000 with FactorSubcidio 30 gives EXDED 300 and EXNDE 700.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim _conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When the factor is 0, EXDED and EXNDE are not written and keep their previous
            ' values.
            If gPARAMS02.FactorSubcidio <> 0 Then
                Dim factorEx As Double = gPARAMS02.FactorSubcidio / 100
                ' The two parts always add back to EXEN.Total, because EXNDE is taken as the
                ' remainder rather than from a second multiplication.
                Dim exentoDedu As Double = _conceptos("EXEN").Total * factorEx
                Dim exentoNoDedu As Double = _conceptos("EXEN").Total - exentoDedu
                _conceptos("EXDED").Total = exentoDedu
                _conceptos("EXNDE").Total = exentoNoDedu
            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to GENERA_PERCEPCION_GRAVADA_ with the same worker, period and concepts; any
    ''' exception it throws is shown under this routine's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

End Class
