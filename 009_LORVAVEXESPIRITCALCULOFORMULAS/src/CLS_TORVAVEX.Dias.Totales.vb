' Computes one worker's day counts for a payroll period: late, suspension, paid-leave, rest and
' vacation days, absence totals, payroll days and vigency days, plus a social-welfare amount
' capped by a UMA or minimum-wage limit. Every method reads and writes Cap1, Cap2 or Total on
' entries of the shared concept collection, keyed by concept code. Several methods read totals
' that others leave there, so call order matters. DIASR and DIASS feed DAUS; DVAC, DIASC, DIASZ,
' DVIG and SEPD feed DNOM; DNOM and DPEND feed concept 49. Counts come from filtering global
' DataTables in MOD_TABLAS by worker key, a date window and a type letter. An exception is shown
' in a message box instead of being passed to the caller.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa.PROCESOS.MAIN

Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts the worker's late days as rows of type 'R' in gdtFALTAS inside the period window, and
    ''' stores the count in DIASR. A captured DIASR is kept as entered.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _Trab As CLS_TRABAJADORc
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim _Periodo As CLS_PERIODO
            Dim _TotDiasFaltas As Integer = 0
            Dim _fleFechaInicial As Date
            Dim _fleFechaFinal As Date
            Dim _Filtro As String

            _Trab = mTRABAJADOR
            _Conceptos = mCONCEPTOS
            _Periodo = mPERIODO

            'Capturado
            If _Conceptos.Item("DIASR").Capturado Then
                ' When the value was entered by hand, Cap1 becomes Total and no counting happens,
                ' so the table is never read.
                _Conceptos.Item("DIASR").Total = _Conceptos.Item("DIASR").Cap1
                Exit Function
            End If

            ' When PagoVigencia is anything other than "NO" and nothing was captured, DIASR is
            ' left exactly as it was before the call.
            If gPARAMS02.PagoVigencia = "NO" Then

                'hay que validar que si el trabajador tuvo movimientos se tiene que considerar
                'tomar la fecha mas alta
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    ' TipoCorteAusentismo "A" counts absences between the period's cutoff dates
                    ' rather than its pay dates.
                    _fleFechaInicial = _Periodo.FechaCorteInicial
                    _fleFechaFinal = _Periodo.FechaCorteFinal
                Else
                    _fleFechaInicial = _Periodo.FechaInicial
                    _fleFechaFinal = _Periodo.FechaFinal
                End If

                ' A last movement inside the window moves the start forward. For example, with a
                ' window of 01/03 to 07/03 and FechaUltimoMov 04/03, only 04/03 to 07/03 is
                ' counted.
                If _Trab.FechaUltimoMov >= _fleFechaInicial And _Trab.FechaUltimoMov <= _fleFechaFinal Then _fleFechaInicial = _Trab.FechaUltimoMov

                ' Dates are written as dd/MM/yyyy text inside the filter expression, and each
                ' matching row counts as one day.
                _Filtro = "(cve146='" & _Trab.Clave.Trim & "') and (fha194>='" & Format(_fleFechaInicial, "dd/MM/yyyy") & "' and " _
                        & "fha194<='" & Format(_fleFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                _TotDiasFaltas = MOD_TABLAS.gdtFALTAS.Select(_Filtro).Length

                ' Weekly periods (category starting with "S") are capped at 6 days, so 8 matching
                ' rows store 6.
                If Mid(_Periodo.Categoria, 1, 1) = "S" And _TotDiasFaltas > 6 Then _TotDiasFaltas = 6

                ' Setting both Cap1 and Total lets c_DAUS_DiasDeAusentismos sum either field and
                ' get the same count.
                _Conceptos.Item("DIASR").Cap1 = _TotDiasFaltas
                _Conceptos.Item("DIASR").Total = _TotDiasFaltas

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Works the same way as c_DIASR_DiasRetardo, but counts rows of type 'S' in gdtFALTAS and
    ''' stores them in DIASS, with the same capture rule, window and weekly cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim _Trab As CLS_TRABAJADORc
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim _Periodo As CLS_PERIODO
            Dim _TotDiasFaltas As Integer = 0
            Dim _fleFechaInicial As Date
            Dim _fleFechaFinal As Date
            Dim _Filtro As String

            _Trab = mTRABAJADOR
            _Conceptos = mCONCEPTOS
            _Periodo = mPERIODO

            'Capturado
            If _Conceptos.Item("DIASS").Capturado Then
                _Conceptos.Item("DIASS").Total = _Conceptos.Item("DIASS").Cap1
                Exit Function
            End If

            ' Outside PagoVigencia "NO", an uncaptured DIASS keeps its earlier values.
            If gPARAMS02.PagoVigencia = "NO" Then

                'hay que validar que si el trabajador tuvo movimientos se tiene que considerar
                'tomar la fecha mas alta
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    _fleFechaInicial = _Periodo.FechaCorteInicial
                    _fleFechaFinal = _Periodo.FechaCorteFinal
                Else
                    _fleFechaInicial = _Periodo.FechaInicial
                    _fleFechaFinal = _Periodo.FechaFinal
                End If

                ' The window start moves to the worker's last movement only when that date lies
                ' inside the window.
                If _Trab.FechaUltimoMov >= _fleFechaInicial And _Trab.FechaUltimoMov <= _fleFechaFinal Then _fleFechaInicial = _Trab.FechaUltimoMov

                _Filtro = "(cve146='" & _Trab.Clave.Trim & "') and (fha194>='" & Format(_fleFechaInicial, "dd/MM/yyyy") & "' and " _
                        & "fha194<='" & Format(_fleFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                _TotDiasFaltas = MOD_TABLAS.gdtFALTAS.Select(_Filtro).Length

                ' For example, a weekly period with 7 suspension rows stores 6.
                If Mid(_Periodo.Categoria, 1, 1) = "S" And _TotDiasFaltas > 6 Then _TotDiasFaltas = 6

                ' Cap1 is filled as well as Total so the Cap1 sum for DAUS includes these days.
                _Conceptos.Item("DIASS").Cap1 = _TotDiasFaltas
                _Conceptos.Item("DIASS").Total = _TotDiasFaltas

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums six absence concepts into DAUS, separately for Cap1 and Total. It reads the values
    ''' already stored, so DIASF, DIASO, DIASP, DIASR, DIASS and DIASJ must be computed first.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim _Trab As CLS_TRABAJADORc
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim _Periodo As CLS_PERIODO
            Dim _fleFechaInicial As Date
            Dim _fleFechaFinal As Date

            _Trab = mTRABAJADOR
            _Conceptos = mCONCEPTOS
            _Periodo = mPERIODO

            ' There is no Capturado check here, so with PagoVigencia "NO" every call overwrites
            ' DAUS. With any other value DAUS is untouched.
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    _fleFechaInicial = _Periodo.FechaCorteInicial
                    _fleFechaFinal = _Periodo.FechaCorteFinal
                Else
                    _fleFechaInicial = _Periodo.FechaInicial
                    _fleFechaFinal = _Periodo.FechaFinal
                End If

                If _Trab.FechaUltimoMov >= _fleFechaInicial And _Trab.FechaUltimoMov <= _fleFechaFinal Then _fleFechaInicial = _Trab.FechaUltimoMov

                ' For example, DIASF 1, DIASO 0, DIASP 0, DIASR 2, DIASS 1 and DIASJ 0 give DAUS
                ' 4. c_DNOM_DiasDeNomina later replaces both sums with versions that also add
                ' DIASU.
                _Conceptos.Item("DAUS").Cap1 = _Conceptos.Item("DIASF").Cap1 +
                                               _Conceptos.Item("DIASO").Cap1 +
                                               _Conceptos.Item("DIASP").Cap1 +
                                               _Conceptos.Item("DIASR").Cap1 +
                                               _Conceptos.Item("DIASS").Cap1 +
                                               _Conceptos.Item("DIASJ").Cap1

                _Conceptos.Item("DAUS").Total = _Conceptos.Item("DIASF").Total +
                                                _Conceptos.Item("DIASO").Total +
                                                _Conceptos.Item("DIASP").Total +
                                                _Conceptos.Item("DIASR").Total +
                                                _Conceptos.Item("DIASS").Total +
                                                _Conceptos.Item("DIASJ").Total


            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's days of paid leave as rows of type 'C' in gdtAUSENTISMOSc inside the
    ''' window, and stores the count in DIASC. Unlike late or suspension days, no weekly cap
    ''' applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim _Trab As CLS_TRABAJADORc
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim _Periodo As CLS_PERIODO
            Dim _TotDiasAusentismos As Integer = 0
            Dim _fleFechaInicial As Date
            Dim _fleFechaFinal As Date
            Dim _Filtro As String

            _Trab = mTRABAJADOR
            _Conceptos = mCONCEPTOS
            _Periodo = mPERIODO

            'Capturado
            If _Conceptos.Item("DIASC").Capturado Then
                _Conceptos.Item("DIASC").Total = _Conceptos.Item("DIASC").Cap1
                Exit Function
            End If

            ' Only when PagoVigencia is "NO" is the count made; otherwise DIASC keeps its previous
            ' values.
            If gPARAMS02.PagoVigencia = "NO" Then

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    _fleFechaInicial = _Periodo.FechaCorteInicial
                    _fleFechaFinal = _Periodo.FechaCorteFinal
                Else
                    _fleFechaInicial = _Periodo.FechaInicial
                    _fleFechaFinal = _Periodo.FechaFinal
                End If

                ' A last movement inside the window becomes its new start date.
                If _Trab.FechaUltimoMov >= _fleFechaInicial And _Trab.FechaUltimoMov <= _fleFechaFinal Then _fleFechaInicial = _Trab.FechaUltimoMov

                _Filtro = "(cve146='" & _Trab.Clave.Trim & "') and (fha194>='" & Format(_fleFechaInicial, "dd/MM/yyyy") & "' and " _
                        & "fha194<='" & Format(_fleFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' Each matching row counts as one day of paid leave.
                _TotDiasAusentismos = MOD_TABLAS.gdtAUSENTISMOSc.Select(_Filtro).Length

                ' Only Total is written; Cap1 keeps whatever it held. Both c_DNOM_DiasDeNomina and
                ' c_DVIG_DiasTrabajados read this Total as paid absence.
                _Conceptos.Item("DIASC").Total = _TotDiasAusentismos

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts rest days as rows of type 'D' in gdtAUSENTISMOSc within the window, and stores the
    ''' count in the Total of DDESC unless that concept was captured.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _Trab As CLS_TRABAJADORc
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim _Periodo As CLS_PERIODO
            Dim _TotDiasAusentismos As Integer = 0
            Dim _fleFechaInicial As Date
            Dim _fleFechaFinal As Date
            Dim _Filtro As String

            _Trab = mTRABAJADOR
            _Conceptos = mCONCEPTOS
            _Periodo = mPERIODO

            'Capturado
            If _Conceptos.Item("DDESC").Capturado Then
                _Conceptos.Item("DDESC").Total = _Conceptos.Item("DDESC").Cap1
                Exit Function
            End If

            ' With any PagoVigencia other than "NO", an uncaptured DDESC is left unchanged.
            If gPARAMS02.PagoVigencia = "NO" Then

                'hay que validar que si el trabajador tuvo movimientos se tiene que considerar
                'tomar la fecha mas alta
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    _fleFechaInicial = _Periodo.FechaCorteInicial
                    _fleFechaFinal = _Periodo.FechaCorteFinal
                Else
                    _fleFechaInicial = _Periodo.FechaInicial
                    _fleFechaFinal = _Periodo.FechaFinal
                End If

                ' The window start moves to FechaUltimoMov when that date falls inside the window.
                If _Trab.FechaUltimoMov >= _fleFechaInicial And _Trab.FechaUltimoMov <= _fleFechaFinal Then _fleFechaInicial = _Trab.FechaUltimoMov

                'hay que validar si se le cubre
                _Filtro = "(cve146='" & _Trab.Clave.Trim & "') and (fha194>='" & Format(_fleFechaInicial, "dd/MM/yyyy") & "' and " _
                        & "fha194<='" & Format(_fleFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                ' For example, two 'D' rows dated inside the window store a DDESC Total of 2.
                _TotDiasAusentismos = MOD_TABLAS.gdtAUSENTISMOSc.Select(_Filtro).Length

                _Conceptos.Item("DDESC").Total = _TotDiasAusentismos

            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the worker's rows with absence key 'X' in gdtDESCANSOSANTI and stores the count in
    ''' the Total of DIASX. c_DVIG_DiasTrabajados treats that Total as paid absence.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _Trab As CLS_TRABAJADORc
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim _Periodo As CLS_PERIODO
            Dim _TotDiasAusentismos As Integer = 0
            Dim _fleFechaInicial As Date
            Dim _fleFechaFinal As Date
            Dim _Filtro As String

            _Trab = mTRABAJADOR
            _Conceptos = mCONCEPTOS
            _Periodo = mPERIODO

            'Capturado
            If _Conceptos.Item("DIASX").Capturado Then
                _Conceptos.Item("DIASX").Total = _Conceptos.Item("DIASX").Cap1
                Exit Function
            End If

            ' Only when PagoVigencia is "NO" is the count made; otherwise DIASX keeps its earlier
            ' values.
            If gPARAMS02.PagoVigencia = "NO" Then

                'hay que validar que si el trabajador tuvo movimientos se tiene que considerar
                'tomar la fecha mas alta
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    _fleFechaInicial = _Periodo.FechaCorteInicial
                    _fleFechaFinal = _Periodo.FechaCorteFinal
                Else
                    _fleFechaInicial = _Periodo.FechaInicial
                    _fleFechaFinal = _Periodo.FechaFinal
                End If

                If _Trab.FechaUltimoMov >= _fleFechaInicial And _Trab.FechaUltimoMov <= _fleFechaFinal Then _fleFechaInicial = _Trab.FechaUltimoMov

                ' This filter has no date condition, so every 'X' row for the worker counts
                ' whatever the period, and the window dates above do not change the result.
                _Filtro = "(CLAVE_TRABAJADOR='" & _Trab.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"
                _TotDiasAusentismos = MOD_TABLAS.gdtDESCANSOSANTI.Select(_Filtro).Length

                ' For example, 3 'X' rows for the worker store 3, whichever period is being
                ' calculated.
                _Conceptos.Item("DIASX").Total = _TotDiasAusentismos

            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts vacation days from two tables and splits them across the DVAC fields. Unlike the
    ''' absence counters, it runs whatever the value of PagoVigencia.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _Trab As CLS_TRABAJADORc
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim _Periodo As CLS_PERIODO
            Dim _TotDiasAusentismos As Integer = 0
            Dim _TotDiasAusentismosAnti As Integer = 0
            Dim _fleFechaInicial As Date
            Dim _fleFechaFinal As Date
            Dim _Filtro As String

            _Trab = mTRABAJADOR
            _Conceptos = mCONCEPTOS
            _Periodo = mPERIODO

            If _Conceptos.Item("DVAC").Capturado Then
                _Conceptos.Item("DVAC").Total = _Conceptos.Item("DVAC").Cap1
                Exit Function
            End If

            ' Vacations have their own cutoff switch, TipoCorteVacaciones, separate from the one
            ' used for absences.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                _fleFechaInicial = _Periodo.FechaCorteInicial
                _fleFechaFinal = _Periodo.FechaCorteFinal
            Else
                _fleFechaInicial = _Periodo.FechaInicial
                _fleFechaFinal = _Periodo.FechaFinal
            End If

            ' The window start moves to FechaUltimoMov when that date falls inside the window.
            If _Trab.FechaUltimoMov >= _fleFechaInicial And _Trab.FechaUltimoMov <= _fleFechaFinal Then _fleFechaInicial = _Trab.FechaUltimoMov

            'hay que validar si se le cubre
            _Filtro = "(CLAVE_TRABAJADOR = '" & _Trab.Clave.Trim & "') and (fecha >= '" & Format(_fleFechaInicial, "dd/MM/yyyy") & "' and " _
                    & "fecha <='" & Format(_fleFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            ' Each 'V' row in gdtVACACIONES dated inside the window counts as one vacation day.
            _TotDiasAusentismos = MOD_TABLAS.gdtVACACIONES.Select(_Filtro).Length

            'carga la de vacaciones del sistema anterior
            _Filtro = "(CLAVE_TRABAJADOR = '" & _Trab.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
            ' Rows from gdtVACACIONESANTI are counted with no date filter, so all of the worker's
            ' 'V' rows there count.
            _TotDiasAusentismosAnti = MOD_TABLAS.gdtVACACIONESANTI.Select(_Filtro).Length

            'YA SE HAN UTILIZADO
            _Conceptos("DVAC").Cap1 = _TotDiasAusentismos

            'VACACIONES DEL SISTEMA ANTERIOR 
            _Conceptos("DVAC").Cap2 = _TotDiasAusentismosAnti

            'TOTAL DE VACACiONES 
            _Conceptos("DVAC").Total = _TotDiasAusentismos + _TotDiasAusentismosAnti

        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DIAS NOMINA 
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' With PagoVigencia "SI", _Dvac and _DiasConFalta stay at 0, so DNOM becomes
        ' DiasTrabajados - DVAC.Cap1 + SEPD - current-period vacation rows.
        Dim _Trab As CLS_TRABAJADORc
        Dim _Dvac As Double = 0
        Dim _DiasConFalta As Double = 0
        Dim _totalDias As Double = 0
        Dim _Periodo As CLS_PERIODO
        Dim _Conceptos As CLS_COLLECTION_CONCEPTOS

        Try

            _Trab = mTRABAJADOR
            _Periodo = mPERIODO
            _Conceptos = mCONCEPTOS
            Dim _fleFechaInicial As Date
            Dim _fleFechaFinal As Date
            Dim _Filtro As String
            Dim _DiasVacActual As Integer = 0

            ' The vacation cutoff switch, not the absence one, decides the window for counting
            ' rows in gdtVACACIONESPERANT.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                _fleFechaInicial = _Periodo.FechaCorteInicial
                _fleFechaFinal = _Periodo.FechaCorteFinal
            Else
                _fleFechaInicial = _Periodo.FechaInicial
                _fleFechaFinal = _Periodo.FechaFinal
            End If

            If _Trab.FechaUltimoMov >= _fleFechaInicial And _Trab.FechaUltimoMov <= _fleFechaFinal Then _fleFechaInicial = _Trab.FechaUltimoMov

            'hay que validar si se le cubre
            _Filtro = "(CLAVE_TRABAJADOR = '" & _Trab.Clave.Trim & "') and (fecha >= '" & Format(_fleFechaInicial, "dd/MM/yyyy") & "' and " _
                    & "fecha <='" & Format(_fleFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            ' This count runs before the capture check below. It is subtracted only when DNOM is
            ' calculated, not when it is captured.
            _DiasVacActual = MOD_TABLAS.gdtVACACIONESPERANT.Select(_Filtro).Length

            ' A captured DNOM also overwrites DVIG's Total with the same Cap1, replacing any value
            ' that c_DVIG_DiasTrabajados stored earlier.
            If _Conceptos.Item("DNOM").Capturado Then
                _Conceptos.Item("DNOM").Total = _Conceptos.Item("DNOM").Cap1
                _Conceptos.Item("DVIG").Total = _Conceptos.Item("DNOM").Cap1
                Exit Function
            End If

            ' For example, DiasTrabajados 15, DVAC.Cap1 2, SEPD 1 and 1 vacation row give 15-2=13,
            ' then 13-0+1=14, then 14-1=13.
            If gPARAMS02.PagoVigencia = "SI" Then
                _Conceptos.Item("DNOM").Total = _Trab.DiasTrabajados - _Conceptos.Item("DVAC").Cap1
                _totalDias = _Conceptos.Item("DNOM").Total
                _Conceptos.Item("DNOM").Total = (_totalDias - (_Dvac + _DiasConFalta) + _Conceptos.Item("SEPD").Total)
                _Conceptos.Item("DNOM").Total -= _DiasVacActual

            Else

                ' This branch covers any PagoVigencia other than "SI". A weekly period whose DVIG
                ' exceeds 6 starts from 6 plus SEPD; any other period starts from DiasTrabajados
                ' plus SEPD. DVIG must therefore be computed before this method.
                If Mid(_Periodo.Categoria, 1, 1) = "S" And _Conceptos.Item("DVIG").Total > 6 Then
                    _totalDias = 6 + _Conceptos.Item("SEPD").Total
                Else
                    _totalDias = _Trab.DiasTrabajados + _Conceptos.Item("SEPD").Total
                End If

                ' Paid absences (current vacations, paid leave and DIASZ) are the days taken out
                ' of the base.
                _Dvac = _Conceptos.Item("DVAC").Cap1 + _Conceptos.Item("DIASC").Total + _Conceptos.Item("DIASZ").Total
                _DiasConFalta = _Conceptos.Item("DIASF").Total + _Conceptos.Item("DINCAP").Total +
                                _Conceptos.Item("DIASM").Total + _Conceptos.Item("DIAST").Total +
                                _Conceptos.Item("DIASO").Total + _Conceptos.Item("DIASP").Total +
                                _Conceptos.Item("DIASR").Total + _Conceptos.Item("DIASS").Total +
                                _Conceptos.Item("DIASU").Total

                ' For example, a weekly period with DVIG 6, SEPD 0, DVAC.Cap1 1 and DIASC and
                ' DIASZ both 0 gives 6-1=5.
                _Conceptos.Item("DNOM").Total = _totalDias - _Dvac

                ' After the subtraction, weekly periods are capped at 6 and negative results are
                ' raised to 0, in that order.
                If Mid(_Periodo.Categoria, 1, 1) = "S" And _Conceptos.Item("DNOM").Total > 6 Then
                    _Conceptos.Item("DNOM").Total = 6
                End If

                If _Conceptos.Item("DNOM").Total < 0 Then
                    _Conceptos.Item("DNOM").Total = 0
                End If

                'DIAS DE AUSENTISMO 
                _Conceptos.Item("DIASF").Cap1 = _Conceptos.Item("DIASF").Total
                ' Each absence Total is copied into its Cap1, so the Cap1 and Total sums for DAUS
                ' below come out equal.
                _Conceptos.Item("DINCAP").Cap1 = _Conceptos.Item("DINCAP").Total
                _Conceptos.Item("DIASM").Cap1 = _Conceptos.Item("DIASM").Total
                _Conceptos.Item("DIAST").Cap1 = _Conceptos.Item("DIAST").Total
                _Conceptos.Item("DIASO").Cap1 = _Conceptos.Item("DIASO").Total
                _Conceptos.Item("DIASP").Cap1 = _Conceptos.Item("DIASP").Total
                _Conceptos.Item("DIASR").Cap1 = _Conceptos.Item("DIASR").Total
                _Conceptos.Item("DIASS").Cap1 = _Conceptos.Item("DIASS").Total
                _Conceptos.Item("DIASU").Cap1 = _Conceptos.Item("DIASU").Total
                _Conceptos.Item("DIASZ").Cap1 = _Conceptos.Item("DIASZ").Total
                'DIAS DE AUSENTISMO 

                'Dias de aut total
                _Conceptos.Item("DAUS").Cap1 = _Conceptos.Item("DIASF").Cap1 +
                                               _Conceptos.Item("DIASO").Cap1 +
                                               _Conceptos.Item("DIASP").Cap1 +
                                               _Conceptos.Item("DIASR").Cap1 +
                                               _Conceptos.Item("DIASS").Cap1 +
                                               _Conceptos.Item("DIASJ").Cap1 +
                                               _Conceptos.Item("DIASU").Cap1

                ' This replaces the six-term sums from c_DAUS_DiasDeAusentismos with seven-term
                ' sums that add DIASU. For example, an earlier DAUS of 4 with DIASU 1 becomes 5.
                _Conceptos.Item("DAUS").Total = _Conceptos.Item("DIASF").Total +
                                                _Conceptos.Item("DIASO").Total +
                                                _Conceptos.Item("DIASP").Total +
                                                _Conceptos.Item("DIASR").Total +
                                                _Conceptos.Item("DIASS").Total +
                                                _Conceptos.Item("DIASJ").Total +
                                                _Conceptos.Item("DIASU").Total
                'Dias de aut total

                If gPARAMS02.PagoVigencia = "NO" AndAlso _Conceptos.Item("DVIG").Capturado Then
                    ' Inside this branch PagoVigencia may hold any value other than "SI", so this
                    ' test narrows the case to "NO". In that case a captured DVIG replaces the
                    ' calculated DNOM.
                    _Conceptos.Item("DNOM").Total = _Conceptos.Item("DVIG").Total
                End If

                ' Current-period vacation rows are subtracted even after the DVIG override. For
                ' example, DVIG 6 with 2 rows gives DNOM 4.
                _Conceptos.Item("DNOM").Total -= _DiasVacActual
            End If

            ' This final floor also covers the "SI" branch, which has no clamp of its own. For
            ' example, 2-5 gives 0.
            If _Conceptos.Item("DNOM").Total < 0 Then _Conceptos.Item("DNOM").Total = 0

        Catch ex As Exception
            ' The worker key goes into the message so the user can tell which worker's calculation
            ' failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & _Trab.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adds up the perception concepts listed in ConceptosPrevisionSocial into concept 49, then
    ''' sets EX49 to 49 plus the exempt part of concept 45, capped at a limit based on days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Days for the limit are payroll days plus DPEND, so DNOM and DPEND must already be
            ' computed.
            Dim _DiasUMAUS As Integer = _Conceptos.Item("DNOM").Total + _Conceptos.Item("DPEND").Total

            ' The daily rate is UMA_Diario when concept 49 has AplicaUma "SI"; otherwise it is
            ' SalarioMinimoDf. The rate times the days is truncated to a whole number, so 100.5
            ' over 6 days gives 603.
            Dim _UMA As Double = Decimal.Truncate(CDec(CDbl(IIf(_Conceptos.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * _DiasUMAUS))

            Dim _Percepcion As CLS_CONCEPTO
            Dim _PercepcionesPrevision As String

            ' Amounts are added onto 49's existing Total, which is not reset first, so each call
            ' accumulates on top of the previous value.
            For Each _Percepcion In mCONCEPTOS

                ' Wrapping the key in commas keeps "1" from matching inside "10". For example, the
                ' list "10, 12," becomes ",10,12," and matches ",10," and ",12,".
                _PercepcionesPrevision = "," & _Percepcion.Clave.Trim & ","

                ' Only concepts with TipoConcepto "P" (perceptions) are added.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), _PercepcionesPrevision) And _Percepcion.TipoConcepto.Trim = "P") Then
                    _Conceptos.Item("49").Total += _Percepcion.Total
                End If
            Next

            ' Example: 49 at 300 and an exempt part of 45 at 120 give EX49 = 420, when that is
            ' within the UMA limit.
            _Conceptos.Item("EX49").Total = _Conceptos.Item("49").Total + _Conceptos.Item("45").Exento
            ' For example, an EX49 of 700 against a limit of 603 is lowered to 603.
            If _Conceptos.Item("EX49").Total > _UMA Then _Conceptos.Item("EX49").Total = _UMA

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Replaces the Total of DVAC with either the captured Cap1 or the worker's DiasVacaciones.
    ''' This overwrites the Total that c_DVAC_DiasDeVacaciones stored when this method runs after
    ''' it.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim _VacDevengadas As Integer
            Dim _Trab As CLS_TRABAJADORc
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS

            _Trab = mTRABAJADOR
            _Conceptos = mCONCEPTOS

            ' A captured DVAC with Cap1 of 0 leaves Total unchanged instead of setting it to 0.
            If _Conceptos("DVAC").Capturado Then
                If _Conceptos.Item("DVAC").Cap1 <> 0 Then
                    _Conceptos.Item("DVAC").Total = _Conceptos.Item("DVAC").Cap1
                End If
            Else
                ' An uncaptured DVAC takes the worker's DiasVacaciones only when it is positive.
                ' With 0 or less, the earlier Total stays.
                _VacDevengadas = _Trab.DiasVacaciones
                If _VacDevengadas > 0 Then
                    _Conceptos("DVAC").Total = _VacDevengadas
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes vigency days in DVIG as days worked minus paid absences, then applies the weekly
    ''' and biweekly rules and a floor of 0. A captured DVIG keeps its Cap1.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim _Trab As CLS_TRABAJADORc
        Dim _Periodo As CLS_PERIODO
        Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim _DiasAusentismoConSueldo As Double = 0
        Dim _DiastotAUsent As Double = 0

        Try
            _Trab = mTRABAJADOR
            _Periodo = mPERIODO
            _Conceptos = mCONCEPTOS

            Dim _TotalDiasVacaciones As Integer
            Dim _Filtro As String

            If _Conceptos.Item("DVIG").Capturado Then
                _Conceptos.Item("DVIG").Total = _Conceptos.Item("DVIG").Cap1
            Else

                ' Paid absences are current vacations (DVAC.Cap1), paid leave, DIASX, DPXP and
                ' DIASZ. For example, DiasTrabajados 7 with DVAC.Cap1 1 and the rest 0 gives 6.
                _DiasAusentismoConSueldo = _Conceptos.Item("DVAC").Cap1 +
                                           _Conceptos.Item("DIASC").Total +
                                           _Conceptos.Item("DIASX").Total +
                                           _Conceptos.Item("DPXP").Total +
                                           _Conceptos.Item("DIASZ").Total

                ' These are the unpaid absence concepts; they are subtracted only when
                ' PagoVigencia is "NO".
                _DiastotAUsent = _Conceptos.Item("DIASF").Total +
                                 _Conceptos.Item("DINCAP").Total +
                                 _Conceptos.Item("DIASM").Total +
                                 _Conceptos.Item("DIAST").Total +
                                 _Conceptos.Item("DIASO").Total +
                                 _Conceptos.Item("DIASP").Total +
                                 _Conceptos.Item("DIASR").Total +
                                 _Conceptos.Item("DIASS").Total +
                                 _Conceptos.Item("DIASU").Total

                _Conceptos.Item("DVIG").Total = _Trab.DiasTrabajados - _DiasAusentismoConSueldo

                ' Weekly periods are capped at 6 before the unpaid absences are taken off.
                If Mid(_Periodo.Categoria.Trim, 1, 1) = "S" And _Conceptos.Item("DVIG").Total > 6 Then _Conceptos.Item("DVIG").Total = 6

                If gPARAMS02.PagoVigencia = "NO" Then

                    ' When a weekly period has 6 or more unpaid absence days, DVIG is set to 6
                    ' rather than reduced. A biweekly ("Q") period gets 15 when it has 15 or more
                    ' and PagoConfianza is set. Otherwise the absences are subtracted, so DVIG 6
                    ' with 2 absence days gives 4.
                    If Mid(_Periodo.Categoria.Trim, 1, 1) = "S" And _DiastotAUsent >= 6 Then
                        _Conceptos.Item("DVIG").Total = 6
                    ElseIf Mid(_Periodo.Categoria.Trim, 1, 1) = "Q" And _DiastotAUsent >= 15 And gPARAMS02.PagoConfianza Then
                        _Conceptos.Item("DVIG").Total = 15
                    Else
                        _Conceptos.Item("DVIG").Total -= _DiastotAUsent
                    End If

                End If

                'hay que validar si se le cubre
                Dim _fleFechaCorteInicial As Date
                Dim _fleFechaCorteFinal As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    _fleFechaCorteInicial = _Periodo.FechaCorteInicial
                    _fleFechaCorteFinal = _Periodo.FechaCorteFinal
                Else
                    _fleFechaCorteInicial = _Periodo.FechaInicial
                    _fleFechaCorteFinal = _Periodo.FechaFinal
                End If

                If _Trab.FechaUltimoMov >= _fleFechaCorteInicial And _Trab.FechaUltimoMov <= _fleFechaCorteFinal Then _fleFechaCorteInicial = _Trab.FechaUltimoMov

                _Filtro = "(CLAVE_TRABAJADOR = '" & _Trab.Clave.Trim & "') and (fecha >= '" & Format(_fleFechaCorteInicial, "dd/MM/yyyy") & "' and " _
                        & "fecha <='" & Format(_fleFechaCorteFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                _TotalDiasVacaciones = MOD_TABLAS.gdtVACACIONES.Select(_Filtro).Length

                ' For example, a "Q" period without PagoConfianza, with DVIG 13 and 16 absence
                ' days, gives -3, which is raised to 0.
                If _Conceptos.Item("DVIG").Total < 0 Then _Conceptos.Item("DVIG").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & _Trab.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
