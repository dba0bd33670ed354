' Computes the day counts for one worker's payroll period: leave without pay, tardies,
' suspensions, paid leave, rest days, vacations, total absences, payroll days, days in force, and
' the social welfare total. Each method takes the worker, the period and the concept collection,
' and writes Total (and for some, Cap1 or Cap2) into named concepts, so results pass between
' methods only through that shared collection. A concept marked Capturado keeps its captured Cap1
' as Total instead of being counted. Counts come from filtering shared in-memory tables by worker
' key, a date window and a type letter. Later methods read totals set by earlier ones, so absences
' and vacations must be filled before DVIG, DVIG before DNOM, and DNOM before the welfare total.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports Espirit_INVERT

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

#Region "Diferentes días (falts, suspsensión, retardos, permiso s/s, permiso c/s)"

    '01.- días de permiso sin sueldo.
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '07/08/2012, saldos, cuando éste este capturado.
        '22/11/2011, aplica regla de seis faltas en periodos semanales y quincenales.
        Dim vTotal As Integer = 0
        ' Counts the worker's leave-without-pay days, meaning rows of type 'P' in gdtFALTAS,
        ' inside the period window. The count goes into both Cap1 and Total of DIASP. When the
        ' concept is captured, only Cap1 is copied to Total. When PagoVigencia is anything other
        ' than "NO", DIASP keeps whatever values it already had.
        Dim vCadena As String
        Dim vFechaInicial As Date
        Dim vFechaFinal As Date
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPERIODO As CLS_PERIODO

        Try
            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            vPERIODO = mPERIODO
            ' A captured concept skips all counting, and its Cap1 is taken as the result, even
            ' when it is zero.
            If vCONCEPTOS("DIASP").Capturado Then 'Si el concepto esta capturado
                vCONCEPTOS("DIASP").Total = vCONCEPTOS("DIASP").Cap1
            Else
                ' Only the exact text "NO" enables counting. "SI" or any other value leaves DIASP
                ' untouched, with no window or query at all.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteAusentismo "A" selects the period's cut dates instead of its
                    ' calendar dates as the counting window.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = vPERIODO.FechaCorteInicial
                        vFechaFinal = vPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = vPERIODO.FechaInicial
                        vFechaFinal = vPERIODO.FechaFinal
                    End If
                    ' When the worker's last movement date falls inside the window, the window
                    ' starts there instead, so days before that movement are not counted. Example:
                    ' a window of 01/03 to 15/03 with a last movement on 10/03 counts 10/03 to
                    ' 15/03, while a movement on 20/02 leaves the window unchanged.
                    If vTRABAJADOR.FechaUltimoMov >= vFechaInicial And vTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = vTRABAJADOR.FechaUltimoMov
                    End If
                    ' The filter matches the trimmed worker key, the fha194 dates written as
                    ' dd/MM/yyyy between both window ends inclusive, and type letter 'P'. Each
                    ' matching row counts as one day.
                    vCadena = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                    vTotal = gdtFALTAS.Select(vCadena).Length()
                    'solo para las quincenas y semanales
                    If Mid(vPERIODO.Categoria, 1, 1) = "S" And vTotal > 6 Then
                        ' Applies only when the period category begins with "S": more than six
                        ' days becomes six, so 8 rows give 6. Other categories keep the raw count.
                        vTotal = 6
                    End If
                    ' Both Cap1 and Total are written so that c_DAUS_DiasDeAusentismos, which sums
                    ' Cap1 and Total separately, sees the same figure in both.
                    vCONCEPTOS("DIASP").Cap1 = vTotal
                    vCONCEPTOS("DIASP").Total = vTotal
                End If
            End If
        Catch ex As Exception
            ' On any error the message names the method and the run goes on, and anything written
            ' to the concepts before the failure keeps its new value.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    '03.- días retardo 
    'Checado 29/11/2011, cambios para quincena y semanal a 6 faltas.
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Follows the same steps as c_DIASP_DiasPermisoSinSueldo, but for tardies. It counts rows
        ' of type 'R' in gdtFALTAS inside the window, caps them at six for categories beginning
        ' with "S", and stores the result in both Cap1 and Total of DIASR.
        Dim vCadena As String
        Dim vTotal As Integer = 0
        Dim vFechaInicial As Date
        Dim vFechaFinal As Date
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPERIODO As CLS_PERIODO

        Try
            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            vPERIODO = mPERIODO
            If vCONCEPTOS("DIASR").Capturado Then 'Si el concepto esta capturado
                vCONCEPTOS("DIASR").Total = vCONCEPTOS("DIASR").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = vPERIODO.FechaCorteInicial
                        vFechaFinal = vPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = vPERIODO.FechaInicial
                        vFechaFinal = vPERIODO.FechaFinal
                    End If
                    If vTRABAJADOR.FechaUltimoMov >= vFechaInicial And vTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = vTRABAJADOR.FechaUltimoMov
                    End If
                    ' Only the type letter 'R' differs from the leave-without-pay filter, and the
                    ' window and date format are the same.
                    vCadena = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                    vTotal = gdtFALTAS.Select(vCadena).Length()
                    'solo para las quincenas y semanales
                    If Mid(vPERIODO.Categoria, 1, 1) = "S" And vTotal > 6 Then
                        vTotal = 6
                    End If
                    vCONCEPTOS("DIASR").Cap1 = vTotal
                    vCONCEPTOS("DIASR").Total = vTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    '04.- días de suspensión (DIASS).
    'Checadito y corregido el 29/11/2011 falta es 6 las quincenas y semanales.
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Follows the same steps as c_DIASP_DiasPermisoSinSueldo, but for suspensions. It counts
        ' rows of type 'S' in gdtFALTAS inside the window, caps them at six for categories
        ' beginning with "S", and writes both Cap1 and Total of DIASS.
        Dim vCadena As String
        Dim vTotal As Integer = 0
        Dim vFechaInicial As Date
        Dim vFechaFinal As Date
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPERIODO As CLS_PERIODO

        Try
            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            vPERIODO = mPERIODO
            If vCONCEPTOS("DIASS").Capturado Then 'Si el concepto esta capturado
                vCONCEPTOS("DIASS").Total = vCONCEPTOS("DIASS").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = vPERIODO.FechaCorteInicial
                        vFechaFinal = vPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = vPERIODO.FechaInicial
                        vFechaFinal = vPERIODO.FechaFinal
                    End If
                    If vTRABAJADOR.FechaUltimoMov >= vFechaInicial And vTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = vTRABAJADOR.FechaUltimoMov
                    End If
                    vCadena = "(cve146='" & vTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                    vTotal = gdtFALTAS.Select(vCadena).Length()
                    'solo para las quincenas y semanales
                    If Mid(vPERIODO.Categoria, 1, 1) = "S" And vTotal > 6 Then
                        vTotal = 6
                    End If
                    vCONCEPTOS("DIASS").Cap1 = vTotal
                    vCONCEPTOS("DIASS").Total = vTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    '00 Total de días de ausentismos 
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '08/10/2014, se agregó los días de política (DIASU)
        '23/04/2013, áplica la vigencia.
        '22/04/2013, carga cap2, con lo del periodo anterior.
        '20/11/2011, Se agregó PROYECTO X, para que se le pagara a estos trabajadores los días de C/S de ausentismo.
        '28/10/2011, la linea de  DAUS no estaba actualizando el total, ni el capturado.
        Try
            ' Adds DIASF, DIASO, DIASP, DIASR, DIASS and DIASJ into DAUS, Cap1 with Cap1 and Total
            ' with Total, so those concepts must already be filled. No table is read, and DAUS has
            ' no Capturado check, so it is overwritten whenever PagoVigencia is "NO" and left as
            ' it was otherwise.
            With mCONCEPTOS
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim vFechaInicial As Date
                    Dim vFechaFinal As Date
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        vFechaInicial = mPERIODO.FechaCorteInicial
                        vFechaFinal = mPERIODO.FechaCorteFinal
                    Else
                        vFechaInicial = mPERIODO.FechaInicial
                        vFechaFinal = mPERIODO.FechaFinal
                    End If
                    If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                        vFechaInicial = mTRABAJADOR.FechaUltimoMov
                    End If

                    ' Example: DIASF 2, DIASP 1 and the rest 0 give DAUS 3. DIASU is not in this
                    ' sum, while c_DNOM_DiasDeNomina later rewrites DAUS with DIASU included.
                    .Item("DAUS").Cap1 = .Item("DIASF").Cap1 + .Item("DIASO").Cap1 + .Item("DIASP").Cap1 + .Item("DIASR").Cap1 + .Item("DIASS").Cap1 + .Item("DIASJ").Cap1
                    .Item("DAUS").Total = .Item("DIASF").Total + .Item("DIASO").Total + .Item("DIASP").Total + .Item("DIASR").Total + .Item("DIASS").Total + .Item("DIASJ").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    'Días de permiso con sueldo (ausentismos del trabajador)
    'checado 13/04/2012, aqui se debe checar si todos los de integración son tipo C.
    'checado 23/06/2012, ya no hay concepto 15.
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts paid-leave days, meaning rows of type 'C' in gdtAUSENTISMOSc inside the window.
        ' Only Total is written, so Cap1 keeps its earlier value, unlike DIASP, DIASR and DIASS.
        Dim vTotal As Integer = 0
        Try
            With mCONCEPTOS
                If .Item("DIASC").Capturado Then 'Si el concepto esta capturado
                    .Item("DIASC").Total = .Item("DIASC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim vFechaInicial As Date
                        Dim vFechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFechaInicial = mPERIODO.FechaCorteInicial
                            vFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            vFechaInicial = mPERIODO.FechaInicial
                            vFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                            vFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' Uses the same window and filter form as the absence counts, with type
                        ' 'C' and no six-day cap for any category.
                        Dim vCadena As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                        vTotal = gdtAUSENTISMOSc.Select(vCadena).Length
                        .Item("DIASC").Total = vTotal
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    'Días de descanso 
    'Checado 13/04/2012
    'Checado 23/06/2012, ya no hay concepto 15.
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts rest days as rows of type 'D' in gdtAUSENTISMOSc, with the same window rules as
        ' c_DIASC_DiasPermisoConSueldo. Only DDESC.Total is written, and only when the concept is
        ' not captured and PagoVigencia is "NO".
        Dim vTotal As Integer = 0
        Try
            With mCONCEPTOS
                If .Item("DDESC").Capturado Then 'Si el concepto esta capturado
                    .Item("DDESC").Total = .Item("DDESC").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim vFechaInicial As Date
                        Dim vFechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFechaInicial = mPERIODO.FechaCorteInicial
                            vFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            vFechaInicial = mPERIODO.FechaInicial
                            vFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                            vFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        Dim vCadena As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                        vTotal = gdtAUSENTISMOSc.Select(vCadena).Length
                        .Item("DDESC").Total = vTotal
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    'Días de descanso por cubrir vacaciones
    'Checado 13/04/2012
    'Checado 23/06/2012, ya no hay concepto 15.
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Writes to DIASX.Total the number of rows in gdtDESCANSOSANTI for this worker with
        ' ausentismo key 'X', unless DIASX is captured or PagoVigencia is not "NO".
        Dim vTotal As Integer = 0
        Try
            With mCONCEPTOS
                If .Item("DIASX").Capturado Then 'Si el concepto esta capturado
                    .Item("DIASX").Total = .Item("DIASX").Cap1
                Else
                    If gPARAMS02.PagoVigencia = "NO" Then
                        Dim vFechaInicial As Date
                        Dim vFechaFinal As Date
                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            vFechaInicial = mPERIODO.FechaCorteInicial
                            vFechaFinal = mPERIODO.FechaCorteFinal
                        Else
                            vFechaInicial = mPERIODO.FechaInicial
                            vFechaFinal = mPERIODO.FechaFinal
                        End If
                        If mTRABAJADOR.FechaUltimoMov >= vFechaInicial And mTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                            vFechaInicial = mTRABAJADOR.FechaUltimoMov
                        End If
                        ' This filter has no date range, so every 'X' row for the worker in the
                        ' table counts whatever the period. Only the worker key and the 'X' key
                        ' select rows.
                        Dim vCadena As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"
                        vTotal = gdtDESCANSOSANTI.Select(vCadena).Length
                        .Item("DIASX").Total = vTotal
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    '02.- días de las vacaciones
    'Checado 13/04/2012
    'Checado 23/06/2012, ya no hay concepto 15.
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'El cap 2, solo se usará para las quincenas,  Junio 15/2012
        Dim vCadena As String
        ' Vacation days come from two tables. Dated 'V' rows inside the window in gdtVACACIONES go
        ' to Cap1, all 'V' rows for the worker in gdtVACACIONESANTI go to Cap2, and Total is their
        ' sum. Unlike the absence counts, this runs whatever PagoVigencia holds.
        Dim vTotal As Integer
        Dim vTotalAcu As Integer
        Dim vFechaInicial As Date
        Dim vFechaFinal As Date
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPERIODO As CLS_PERIODO
        '--
        vTotal = 0
        vTotalAcu = 0

        Try
            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            vPERIODO = mPERIODO
            If vCONCEPTOS("DVAC").Capturado Then 'Si el concepto esta capturado
                vCONCEPTOS("DVAC").Total = vCONCEPTOS("DVAC").Cap1
            Else
                'Si esta en blanco el campo debe obtener los días de la tabla de vacaciones
                'CARGAR LOS DIAS  de vacaciones d la tabla de vacaciones anticipadas ... esos días son del periodo anterior
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    ' The vacation window is chosen by TipoCorteVacaciones, a separate parameter
                    ' from the one used for absences, so the two windows can differ for the same
                    ' period.
                    vFechaInicial = vPERIODO.FechaCorteInicial
                    vFechaFinal = vPERIODO.FechaCorteFinal
                Else
                    vFechaInicial = vPERIODO.FechaInicial
                    vFechaFinal = vPERIODO.FechaFinal
                End If

                If vTRABAJADOR.FechaUltimoMov >= vFechaInicial And vTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = vTRABAJADOR.FechaUltimoMov
                End If

                ' This table uses the columns CLAVE_TRABAJADOR, fecha and CLAVE_AUSENTISMO instead
                ' of cve146, fha194 and tipo. The dates use the same dd/MM/yyyy form, and both
                ' window ends are inclusive.
                vCadena = "(CLAVE_TRABAJADOR = '" & vTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                vTotal = gdtVACACIONES.Select(vCadena).Length()
                '---Esto se hará para poder cargar las anticipadas
                vCadena = "(CLAVE_TRABAJADOR = '" & vTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
                ' The anticipated-vacation count has no date range, so every 'V' row for the
                ' worker in gdtVACACIONESANTI is added.
                vTotalAcu = gdtVACACIONESANTI.Select(vCadena).Length()
                '--
                vCONCEPTOS("DVAC").Cap1 = vTotal
                vCONCEPTOS("DVAC").Cap2 = vTotalAcu
                ' Example: 3 dated rows plus 2 anticipated rows give Cap1 3, Cap2 2 and Total 5.
                ' c_DNOM_DiasDeNomina and c_DVIG_DiasTrabajados read only Cap1, so the anticipated
                ' days do not reach their subtractions.
                vCONCEPTOS("DVAC").Total = vTotal + vTotalAcu
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function

    '############### categoria de nomina
    'Checado 13/04/2012
    'checado 25/06/2012, en aguinaldos semanales el calculo se hace cada 3 meses
    'checado 30/06/2012, el 146 de los aguinaldos, debe tomar postura del 146 del periodo.
    'checado 06/08/2012.
    Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '05/08/2016, Se corrigió, ya que el trabajador (011), cuando esta en períodos semanales, marca error de descuento de más.
        '17/02/2016, Se hicieron modificaciones para los períodos semanales
        Dim vTRABAJADOR As CLS_TRABAJADORc,
            vPERIODO As CLS_PERIODO,
            vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        ' vDiasVacac and vDiasNoRem start at zero and are filled only in the branch where
        ' PagoVigencia is not "SI". The "SI" branch reads them while they are still zero.
        Dim vDiasVacac As Double = 0,
            vDiasNoRem As Double = 0,
            vDiasTrabRem As Double = 0
        Try
            vTRABAJADOR = mTRABAJADOR
            vPERIODO = mPERIODO
            vCONCEPTOS = mCONCEPTOS

            Dim vFechaInicial As Date, vFechaFinal As Date
            ' The window follows the vacation cut parameter and the last-movement rule used in
            ' c_DVAC_DiasDeVacaciones.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                vFechaInicial = vPERIODO.FechaCorteInicial
                vFechaFinal = vPERIODO.FechaCorteFinal
            Else
                vFechaInicial = vPERIODO.FechaInicial
                vFechaFinal = vPERIODO.FechaFinal
            End If

            If vTRABAJADOR.FechaUltimoMov >= vFechaInicial And vTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                vFechaInicial = vTRABAJADOR.FechaUltimoMov
            End If

            Dim vCadena As String = "(CLAVE_TRABAJADOR = '" & vTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            ' vTotVacAnt counts 'V' rows of gdtVACACIONESPERANT that fall in the current window.
            ' The count is subtracted from DNOM in both computed branches, but not when DNOM is
            ' captured.
            Dim vTotVacAnt As Integer = MOD_TABLAS.gdtVACACIONESPERANT.Select(vCadena).Length

            ' A captured DNOM overrides both DNOM and DVIG with its Cap1. The zero floor below is
            ' not reached in this case.
            If vCONCEPTOS("DNOM").Capturado Then 'Si el concepto esta capturado
                vCONCEPTOS("DNOM").Total = vCONCEPTOS("DNOM").Cap1
                vCONCEPTOS("DVIG").Total = vCONCEPTOS("DNOM").Cap1
            Else 'El concepto no esta capturado
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' In this branch DNOM equals worked days minus DVAC.Cap1, plus SEPD, minus
                    ' vTotVacAnt, because both added terms in the next step are still zero.
                    ' Example: 15 worked days, DVAC.Cap1 3, SEPD 1 and vTotVacAnt 2 give 12, then
                    ' 13, then 11.
                    vCONCEPTOS("DNOM").Total = (vTRABAJADOR.DiasTrabajados - vCONCEPTOS("DVAC").Cap1)
                    vDiasTrabRem = vCONCEPTOS("DNOM").Total
                    vCONCEPTOS("DNOM").Total = (vDiasTrabRem - (vDiasVacac + vDiasNoRem)) + vCONCEPTOS("SEPD").Total

                    vCONCEPTOS("DNOM").Total = vCONCEPTOS("DNOM").Total - vTotVacAnt
                Else   'Si el ritmo es semanal, no llegan los días calculados, por ejemplo 7, lo debe convertir a 6.
                    ' For categories beginning with "S" whose DVIG total exceeds six, the base
                    ' becomes six plus SEPD instead of the worker's days, so DVIG must be computed
                    ' before this method.
                    If Mid(vPERIODO.Categoria, 1, 1) = "S" And vCONCEPTOS("DVIG").Total > 6 Then
                        vDiasTrabRem = 6 + vCONCEPTOS("SEPD").Total
                    Else
                        vDiasTrabRem = vTRABAJADOR.DiasTrabajados + vCONCEPTOS("SEPD").Total
                    End If
                    ' vDiasVacac sums the paid days not worked: DVAC.Cap1, DIASC and DIASZ.
                    vDiasVacac = vCONCEPTOS("DVAC").Cap1 + vCONCEPTOS("DIASC").Total + vCONCEPTOS("DIASZ").Total
                    vDiasNoRem = vCONCEPTOS("DIASF").Total +
                                vCONCEPTOS("DINCAP").Total +
                                vCONCEPTOS("DIASM").Total +
                                vCONCEPTOS("DIAST").Total +
                                vCONCEPTOS("DIASO").Total +
                                vCONCEPTOS("DIASP").Total +
                                vCONCEPTOS("DIASR").Total +
                                vCONCEPTOS("DIASS").Total +
                                vCONCEPTOS("DIASU").Total
                    ' Only vDiasVacac is taken from the base here. Example: a weekly period with
                    ' DVIG 7, SEPD 0, DVAC.Cap1 1, and DIASC and DIASZ at 0 gives a base of 6 and
                    ' a DNOM of 5.
                    vCONCEPTOS("DNOM").Total = (vDiasTrabRem - vDiasVacac)
                    ' A second six-day cap follows the subtraction for "S" categories, since SEPD
                    ' can push the base past six; for example, 6 + 2 − 1 = 7 becomes 6. Negative
                    ' results are then raised to 0.
                    If Mid(vPERIODO.Categoria, 1, 1) = "S" And vCONCEPTOS("DNOM").Total > 6 Then
                        vCONCEPTOS("DNOM").Total = 6
                    End If
                    If vCONCEPTOS("DNOM").Total < 0 Then
                        vCONCEPTOS("DNOM").Total = 0
                    End If

                    'LLena los caps con los mismos campos para que se actualice DAUS, 22/06/2012
                    vCONCEPTOS("DIASF").Cap1 = vCONCEPTOS("DIASF").Total
                    ' Together with the DIASF line above, these copies set each absence concept's
                    ' Cap1 to its Total, overwriting any earlier Cap1, so the DAUS sums over Cap1
                    ' and over Total come out equal.
                    vCONCEPTOS("DINCAP").Cap1 = vCONCEPTOS("DINCAP").Total
                    vCONCEPTOS("DIASM").Cap1 = vCONCEPTOS("DIASM").Total
                    vCONCEPTOS("DIAST").Cap1 = vCONCEPTOS("DIAST").Total
                    vCONCEPTOS("DIASO").Cap1 = vCONCEPTOS("DIASO").Total
                    vCONCEPTOS("DIASP").Cap1 = vCONCEPTOS("DIASP").Total
                    vCONCEPTOS("DIASR").Cap1 = vCONCEPTOS("DIASR").Total
                    vCONCEPTOS("DIASS").Cap1 = vCONCEPTOS("DIASS").Total
                    vCONCEPTOS("DIASU").Cap1 = vCONCEPTOS("DIASU").Total
                    vCONCEPTOS("DIASZ").Cap1 = vCONCEPTOS("DIASZ").Total
                    ' DAUS is rebuilt here from seven concepts, now including DIASU, replacing
                    ' what c_DAUS_DiasDeAusentismos wrote.
                    vCONCEPTOS("DAUS").Cap1 = vCONCEPTOS("DIASF").Cap1 + vCONCEPTOS("DIASO").Cap1 + vCONCEPTOS("DIASP").Cap1 + vCONCEPTOS("DIASR").Cap1 + vCONCEPTOS("DIASS").Cap1 + vCONCEPTOS("DIASJ").Cap1 + vCONCEPTOS("DIASU").Cap1
                    vCONCEPTOS("DAUS").Total = vCONCEPTOS("DIASF").Total + vCONCEPTOS("DIASO").Total + vCONCEPTOS("DIASP").Total + vCONCEPTOS("DIASR").Total + vCONCEPTOS("DIASS").Total + vCONCEPTOS("DIASJ").Total + vCONCEPTOS("DIASU").Total

                    ' A captured DVIG replaces the computed DNOM after the six-day cap, so a
                    ' captured figure above six is kept. Only the vTotVacAnt subtraction and the
                    ' zero floor still apply to it.
                    If gPARAMS02.PagoVigencia = "NO" AndAlso vCONCEPTOS("DVIG").Capturado Then
                        vCONCEPTOS("DNOM").Total = vCONCEPTOS("DVIG").Total
                    End If

                    ' Continuing the weekly example, DNOM 5 with vTotVacAnt 1 ends at 4.
                    vCONCEPTOS("DNOM").Total = vCONCEPTOS("DNOM").Total - vTotVacAnt

                End If
                ' This floor covers both computed branches; for example, 2 − 3 = −1 is stored as
                ' 0.
                If vCONCEPTOS("DNOM").Total < 0 Then
                    vCONCEPTOS("DNOM").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The error message includes the worker key so the failing worker can be identified.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '08/08/2012, lo conv del excell.
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The day count is DNOM plus DPEND, rounded by CInt to the nearest integer with halves
            ' going to the even neighbour, so 6.5 gives 6.
            Dim vDias As Integer = CInt(vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total)

            ' Picks the daily UMA when concept 49 has AplicaUma "SI", otherwise the minimum wage.
            ' It multiplies that by the day count and truncates with Fix, so a daily value of
            ' 100.5 over 7 days gives 703.5, kept as 703.
            Dim vSalarioMinimo As Double = Fix(CDec(CDbl(IIf(vCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * vDias))

            ' The total is reset before summing so that running the method again does not add onto
            ' the previous result.
            vCONCEPTOS("49").Total = 0
            'Recorremos la colección de conceptos que aplican para dar previsión social
            For Each vTmpConcepto As CLS_CONCEPTO In mCONCEPTOS
                ' A trailing comma is added to the trimmed key, so a key matches only when a comma
                ' follows it in the list. With "01,05," both keys match, but with "01,05" only 01
                ' does, because ",05," is not found. Spaces are removed from the list only.
                Dim vConcepto As String = vTmpConcepto.Clave.Trim & ","
                ' InStr gives the 1-based position of the key, or 0. Under late binding, And with
                ' the Boolean (True is -1) keeps that position only when the type is "P", so any
                ' nonzero result means the key is listed and the concept is a perception. A comma
                ' is put in front of both the list and the key so only whole keys match.
                If (InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & vConcepto) And vTmpConcepto.TipoConcepto.Trim = "P") Then
                    ' Adds the Total of every listed perception concept into concept 49, so those
                    ' concepts must already be computed.
                    vCONCEPTOS("49").Total += vTmpConcepto.Total
                End If
            Next

            ' EX49 is the welfare total plus concept 45's Exento; for example, 500 and 120 give
            ' 620.
            vCONCEPTOS("EX49").Total = vCONCEPTOS("49").Total + vCONCEPTOS("45").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'DePENDE DE LOS DIAS REMUNERADOS PARA GRABAR LOS DIAS DE VACACIONES 
        Try
            ' When DVAC is captured, its Cap1 becomes Total only if it is nonzero, so a captured
            ' zero leaves Total unchanged. Otherwise the worker's DiasVacaciones is used only when
            ' positive. Cap1 and Cap2 are never written here.
            Dim vTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("DVAC").Capturado Then 'Si el concepto esta capturado
                If vCONCEPTOS("DVAC").Cap1 <> 0 Then
                    vCONCEPTOS("DVAC").Total = vCONCEPTOS("DVAC").Cap1
                End If
            Else
                'TotalRemunerado
                Dim vTotal As Integer = vTRABAJADOR.DiasVacaciones
                If vTotal > 0 Then
                    vCONCEPTOS("DVAC").Total = vTotal
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    'se agregó la instruccion del select de gdtVACACIONES, para que de acuerdo a las vacaciones se actualice DIASV
    ' esto para que a los días vencidos se les reste los días que no devenga
    Public Function c_DVIG_DiasTrabajados(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes days in force (DVIG): worked days minus paid days not worked and, when
        ' PagoVigencia is "NO", minus absences. Weekly and fortnightly categories are handled
        ' specially, and the result is floored at zero.
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim vPERIODO As CLS_PERIODO
        Dim vDias_VacPRIMADOM As Double = 0
        Dim vTotalDiasAusentismo As Double = 0
        Try
            vTRABAJADOR = mTRABAJADOR
            vCONCEPTOS = mCONCEPTOS
            vPERIODO = mPERIODO
            ' A captured DVIG simply takes Cap1, and none of the rules below apply.
            If vCONCEPTOS("DVIG").Capturado Then 'Si el concepto esta capturado
                vCONCEPTOS("DVIG").Total = vCONCEPTOS("DVIG").Cap1
            Else
                '08/08/2012.
                vDias_VacPRIMADOM = vCONCEPTOS("DVAC").Cap1 + vCONCEPTOS("DIASC").Total + vCONCEPTOS("DIASX").Total + vCONCEPTOS("DPXP").Total + vCONCEPTOS("DIASZ").Total
                ' Absences are the sum of nine totals: DIASF, DINCAP, DIASM, DIAST, DIASO, DIASP,
                ' DIASR, DIASS and DIASU. The line above sums the paid days not worked: DVAC.Cap1,
                ' DIASC, DIASX, DPXP and DIASZ.
                vTotalDiasAusentismo = vCONCEPTOS("DIASF").Total +
                                        vCONCEPTOS("DINCAP").Total +
                                        vCONCEPTOS("DIASM").Total +
                                        vCONCEPTOS("DIAST").Total +
                                        vCONCEPTOS("DIASO").Total +
                                        vCONCEPTOS("DIASP").Total +
                                        vCONCEPTOS("DIASR").Total +
                                        vCONCEPTOS("DIASS").Total +
                                        vCONCEPTOS("DIASU").Total
                ' Example: 15 worked days minus 3 paid days not worked gives a DVIG of 12 before
                ' any absence rule.
                vCONCEPTOS("DVIG").Total = (vTRABAJADOR.DiasTrabajados - vDias_VacPRIMADOM)
                ' Absences are subtracted only when PagoVigencia is exactly "NO", and any other
                ' value keeps worked minus paid days.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' Categoria is trimmed before its first letter is read. An "S" category with
                    ' six or more absences skips the subtraction entirely: 7 worked, 0 paid and 6
                    ' absences stays 7, while 3 absences give 4.
                    If Not (Mid(vPERIODO.Categoria.Trim, 1, 1) = "S" And vTotalDiasAusentismo >= 6) Then
                        ' In a "Q" category, fifteen or more absences set DVIG to exactly 15
                        ' whatever the worked days. Fewer absences are subtracted, so 15 worked
                        ' and 4 absences give 11.
                        If Mid(vPERIODO.Categoria.Trim, 1, 1) = "Q" And vTotalDiasAusentismo >= 15 Then 'Aplica criterio de 15 faltas
                            vCONCEPTOS("DVIG").Total = 15
                        Else
                            vCONCEPTOS("DVIG").Total = vCONCEPTOS("DVIG").Total - vTotalDiasAusentismo '08/08/2012.
                        End If
                    End If
                End If

                '01/09/2013
                Dim vFechaInicial As Date
                Dim vFechaFinal As Date
                ' The vacation window follows TipoCorteVacaciones and the last-movement rule, as
                ' in c_DVAC_DiasDeVacaciones.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    vFechaInicial = mPERIODO.FechaCorteInicial                                      'Fecha Inicial
                    vFechaFinal = mPERIODO.FechaCorteFinal                                          'Fecha Final
                Else
                    vFechaInicial = mPERIODO.FechaInicial                                         'Fecha Inicial
                    vFechaFinal = mPERIODO.FechaFinal                                         'Fecha Final
                End If

                If vTRABAJADOR.FechaUltimoMov >= vFechaInicial And vTRABAJADOR.FechaUltimoMov <= vFechaFinal Then
                    vFechaInicial = vTRABAJADOR.FechaUltimoMov
                End If
                Dim vCadena As String = "(CLAVE_TRABAJADOR = '" & vTRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(vFechaInicial, "dd/MM/yyyy") & "' and fecha <='" & Format(vFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                Dim vTotal As Integer = MOD_TABLAS.gdtVACACIONES.Select(vCadena).Length()
                ' Negative results are stored as 0; for example, a "Q" category with 5 worked days
                ' and 8 absences gives −3, which becomes 0.
                If vCONCEPTOS("DVIG").Total < 0 Then
                    vCONCEPTOS("DVIG").Total = 0
                End If
            End If
        Catch ex As Exception
            ' The error message includes the worker key, and values already written before the
            ' failure remain in the collection.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & vTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
