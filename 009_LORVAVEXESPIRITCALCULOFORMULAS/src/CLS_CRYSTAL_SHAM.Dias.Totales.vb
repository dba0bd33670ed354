' Computes the day-count payroll concepts for one worker and one period by reading and writing the
' Total and Cap1 fields of entries in the concept collection, which are looked up by code. The
' absence counters count rows of the shared tables gdtFALTAS, gdtAUSENTISMOSc and gdtVACACIONES
' that fall inside a date window chosen from gPARAMS02, and a captured value overrides the lookup.
' The aggregating methods (DAUS, DVIG, DNOM, SEPD and concept 49) then combine those totals, so
' the counters have to run before them. Several methods write the same entries, such as DAUS.Total
' and DVAC.Total, so the last one called decides the value. Errors are caught and shown in a
' message box instead of being raised to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.PROCESOS
Imports LORVAVEX.ESPIRIT.CALCULO.DATOS.GENERALES


Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

#Region "Metodos para manejar grupos de conceptos"

    ''' <summary>
    ''' Counts unpaid-leave days (records with tipo 'P' in gdtFALTAS) for the worker in the period
    ''' and stores the count in both Cap1 and Total of DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim lngCantidadDias As Integer = 0

            ' A captured concept keeps its manual Cap1 as the Total and skips the lookup. If the
            ' value is not captured and PagoVigencia is not "NO", neither branch runs, so Total
            ' keeps whatever it already held.
            If gCONCEPTOS("DIASP").Capturado = True Then
                gCONCEPTOS("DIASP").Total = gCONCEPTOS("DIASP").Cap1
                Exit Function
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim SQL_REGISTROS As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                ' Cut type "A" counts within the period's cut dates. Any other value uses the
                ' period's own start and end dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                ' If the worker's last movement date falls inside the window, counting starts from
                ' that date. For example, with a window of the 1st to the 15th and a movement on
                ' the 10th, only records from the 10th to the 15th are counted. Both ends of the
                ' window are inclusive.
                If gTRABAJADOR.FechaUltimoMov >= FechaInicial And gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = gTRABAJADOR.FechaUltimoMov
                End If

                ' Builds a DataTable.Select filter on worker key, date range and record type.
                ' Dates are written as dd/MM/yyyy text, and the trimmed worker key is placed
                ' inside single quotes.
                SQL_REGISTROS = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"

                ' Each matching row counts as one day, so duplicate rows for the same date are
                ' counted twice.
                lngCantidadDias = gdtFALTAS.Select(SQL_REGISTROS).Length
                'Si la nómina del empleado es semanal, validamos que si los días pagados sin sueldo son mayores a 6, se pagaran sólo 6, de lo contrario nos regresa calculos de más de 7 días en la semana.
                If gTRABAJADOR.ClaveTipoNomina.Trim = "1" And lngCantidadDias > 6 Then
                    lngCantidadDias = 6
                End If

                ' Cap1 is filled as well as Total so that later aggregations that sum Cap1 (DAUS)
                ' see the computed value.
                gCONCEPTOS("DIASP").Cap1 = lngCantidadDias


                gCONCEPTOS("DIASP").Total = lngCantidadDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure as the unpaid-leave count, but for tardiness records (tipo 'R') in gdtFALTAS,
    ''' writing DIASR. The weekly cap of 6 also applies here.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim lngCantidadDias As Integer = 0

            If gCONCEPTOS("DIASR").Capturado = True Then
                gCONCEPTOS("DIASR").Total = gCONCEPTOS("DIASR").Cap1
                Exit Function
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim SQL_REGISTROS As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= FechaInicial And gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = gTRABAJADOR.FechaUltimoMov
                End If

                SQL_REGISTROS = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"

                lngCantidadDias = gdtFALTAS.Select(SQL_REGISTROS).Length
                'Si la nómina del empleado es semanal, validamos que si los días pagados sin sueldo son mayores a 6, se pagaran sólo 6, de lo contrario nos regresa calculos de más de 7 días en la semana.
                If gTRABAJADOR.ClaveTipoNomina.Trim = "1" And lngCantidadDias > 6 Then
                    lngCantidadDias = 6
                End If

                gCONCEPTOS("DIASR").Cap1 = lngCantidadDias


                gCONCEPTOS("DIASR").Total = lngCantidadDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same procedure again for suspension records (tipo 'S') in gdtFALTAS, writing DIASS with the
    ''' weekly cap of 6.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim lngCantidadDias As Integer = 0

            If gCONCEPTOS("DIASS").Capturado = True Then
                gCONCEPTOS("DIASS").Total = gCONCEPTOS("DIASS").Cap1
                Exit Function
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim SQL_REGISTROS As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= FechaInicial And gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = gTRABAJADOR.FechaUltimoMov
                End If

                SQL_REGISTROS = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"

                lngCantidadDias = gdtFALTAS.Select(SQL_REGISTROS).Length
                'Si la nómina del empleado es semanal, validamos que si los días pagados sin sueldo son mayores a 6, se pagaran sólo 6, de lo contrario nos regresa calculos de más de 7 días en la semana.
                If gTRABAJADOR.ClaveTipoNomina.Trim = "1" And lngCantidadDias > 6 Then
                    lngCantidadDias = 6
                End If

                gCONCEPTOS("DIASS").Cap1 = lngCantidadDias


                gCONCEPTOS("DIASS").Total = lngCantidadDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    'Días de ausentismos, se puso para que en el reporte de faltas diarias saquemos los días de cada concepto, anteriormente en el reporte de faltas diarias, los días de ausentismos siempre era cero
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sums the five absence counters into DAUS, both Cap1 and Total, but only when
        ' PagoVigencia is "NO". DIASF, DIASO, DIASP, DIASR and DIASS must already be computed.
        ' Unlike the sum in c_DNOM_DiasDeNomina, this one leaves out DINCAP, DIASM and DIAST.
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= FechaInicial And gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = gTRABAJADOR.FechaUltimoMov
                End If

                ' Cap1 and Total are summed separately, so a captured counter contributes its Cap1
                ' to the first sum and its Total to the second. For example, DIASF=1, DIASP=2 and
                ' the rest 0 give DAUS=3.
                gCONCEPTOS("DAUS").Cap1 = gCONCEPTOS("DIASF").Cap1 + gCONCEPTOS("DIASO").Cap1 + gCONCEPTOS("DIASP").Cap1 + gCONCEPTOS("DIASR").Cap1 + gCONCEPTOS("DIASS").Cap1

                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                Exit Function
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts paid-leave days (tipo 'C') from gdtAUSENTISMOSc instead of gdtFALTAS. Only Total is
    ''' written, and the count has no weekly cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim lngCantidadDias As Integer = 0

            If gCONCEPTOS("DIASC").Capturado = True Then
                gCONCEPTOS("DIASC").Total = gCONCEPTOS("DIASC").Cap1
                Exit Function
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim SQL_REGISTROS As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= FechaInicial And gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = gTRABAJADOR.FechaUltimoMov
                End If

                SQL_REGISTROS = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"

                ' The filter uses the same date window rules as the unpaid counters, and each
                ' matching row is one day.
                lngCantidadDias = gdtAUSENTISMOSc.Select(SQL_REGISTROS).Length

                gCONCEPTOS("DIASC").Total = lngCantidadDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest days (tipo 'D') from gdtAUSENTISMOSc into DDESC.Total, with the same window
    ''' rules and no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim lngCantidadDias As Integer = 0

            If gCONCEPTOS("DDESC").Capturado = True Then
                gCONCEPTOS("DDESC").Total = gCONCEPTOS("DDESC").Cap1
                Exit Function
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim SQL_REGISTROS As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= FechaInicial And gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = gTRABAJADOR.FechaUltimoMov
                End If

                SQL_REGISTROS = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"

                lngCantidadDias = gdtAUSENTISMOSc.Select(SQL_REGISTROS).Length

                gCONCEPTOS("DDESC").Total = lngCantidadDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rest-for-vacation days (tipo 'X') from gdtAUSENTISMOSc into DIASX.Total, with the
    ''' same window rules and no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim lngCantidadDias As Integer = 0

            If gCONCEPTOS("DIASX").Capturado = True Then
                gCONCEPTOS("DIASX").Total = gCONCEPTOS("DIASX").Cap1
                Exit Function
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim SQL_REGISTROS As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= FechaInicial And gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = gTRABAJADOR.FechaUltimoMov
                End If

                SQL_REGISTROS = "(cve146='" & gTRABAJADOR.Clave.Trim & "') and " &
                                "(fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"

                lngCantidadDias = gdtAUSENTISMOSc.Select(SQL_REGISTROS).Length

                gCONCEPTOS("DIASX").Total = lngCantidadDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation days from gdtVACACIONES into DVAC.Total. This table is filtered on its own
    ''' column names (CLAVE_TRABAJADOR, FECHA, CLAVE_AUSENTISMO).
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim lngCantidadDias As Integer = 0

            ' This count runs whatever PagoVigencia is, unlike the absence counters, which only
            ' count when it is "NO".
            If gCONCEPTOS("DVAC").Capturado = True Then
                gCONCEPTOS("DVAC").Total = gCONCEPTOS("DVAC").Cap1
                Exit Function
            Else

                Dim SQL_REGISTROS As String
                Dim FechaInicial As Date
                Dim FechaFinal As Date

                ' The window follows TipoCorteVacaciones rather than TipoCorteAusentismo, so
                ' vacations and absences can use different cut dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = gPERIODO.FechaCorteInicial
                    FechaFinal = gPERIODO.FechaCorteFinal
                Else
                    FechaInicial = gPERIODO.FechaInicial
                    FechaFinal = gPERIODO.FechaFinal
                End If

                If gTRABAJADOR.FechaUltimoMov >= FechaInicial And gTRABAJADOR.FechaUltimoMov <= FechaFinal Then
                    FechaInicial = gTRABAJADOR.FechaUltimoMov
                End If

                SQL_REGISTROS = "(CLAVE_TRABAJADOR='" & gTRABAJADOR.Clave.Trim & "') and " &
                                "(FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"

                ' c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever of the two runs later
                ' sets the value.
                lngCantidadDias = gdtVACACIONES.Select(SQL_REGISTROS).Length

                gCONCEPTOS("DVAC").Total = lngCantidadDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payroll days (DNOM) from days worked, vacation, paid leave, seventh-day and absence
    ''' totals. All of those concepts must be computed before this method runs. The result is never
    ''' left below zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Calcula los dias de nomina en el periodo
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        'Variable para pago vacaciones
        Dim DDISFRUTES As Double = 0
        'variables para calcular dias de nomina para varios periodos
        Dim turnoPer As Double = 0
        Dim ausentismos As Double = 0
        Try
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS 'Buscamos reducir los accesos a mConceptos ya que es una clase pesada y consume recursos

            ' A captured DNOM sets both DNOM and DVIG to its Cap1. A captured DVIG instead copies
            ' DVIG's current Total into DNOM, which relies on c_DVIG_DiasTrabajados having already
            ' run.
            If gCONCEPTOS("DNOM").Capturado = True Then
                gCONCEPTOS("DNOM").Total = gCONCEPTOS("DNOM").Cap1
                gCONCEPTOS("DVIG").Total = gCONCEPTOS("DNOM").Cap1
                Exit Function
            ElseIf gCONCEPTOS("DVIG").Capturado = True Then
                gCONCEPTOS("DNOM").Total = gCONCEPTOS("DVIG").Total
                Exit Function
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                'Nuevo proceso para calcular los dias de nomina cuando el pago es por vigencia
                gCONCEPTOS("DNOM").Total = gTRABAJADOR.DiasTrabajados - gCONCEPTOS("DVAC").Total
                ' On the pay-by-validity path, turnoPer and ausentismos are still 0, so DNOM =
                ' DiasTrabajados - DVAC + SEPD. For example, 15 - 2 + 0 gives 13.
                DDISFRUTES = gCONCEPTOS("DNOM").Total
                gCONCEPTOS("DNOM").Total = DDISFRUTES - (turnoPer + ausentismos) + gCONCEPTOS("SEPD").Total

            Else
                'Nuevo proceso para calcular los dias de nomina cuando no es pago por vigencia
                DDISFRUTES = gTRABAJADOR.DiasTrabajados + gCONCEPTOS("SEPD").Total

                ' turnoPer holds paid days off (vacation plus paid leave). ausentismos is summed
                ' here but is not used further in this branch.
                turnoPer = (gCONCEPTOS("DVAC").Total + gCONCEPTOS("DIASC").Total)
                ausentismos = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total + gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                ' Example: DiasTrabajados 15 and SEPD 0 give DDISFRUTES 15. With DVAC 2 and DIASC
                ' 1, DNOM becomes 12 before absences are subtracted.
                gCONCEPTOS("DNOM").Total = DDISFRUTES - turnoPer
                If gCONCEPTOS("DNOM").Total < 0 Then gCONCEPTOS("DNOM").Total = 0

                ' Copies each absence Total into its Cap1, which overwrites any manual Cap1 with
                ' the computed or captured Total.
                gCONCEPTOS("DIASF").Cap1 = gCONCEPTOS("DIASF").Total
                gCONCEPTOS("DINCAP").Cap1 = gCONCEPTOS("DINCAP").Total
                gCONCEPTOS("DIASM").Cap1 = gCONCEPTOS("DIASM").Total
                gCONCEPTOS("DIAST").Cap1 = gCONCEPTOS("DIAST").Total
                gCONCEPTOS("DIASO").Cap1 = gCONCEPTOS("DIASO").Total
                gCONCEPTOS("DIASP").Cap1 = gCONCEPTOS("DIASP").Total
                gCONCEPTOS("DIASR").Cap1 = gCONCEPTOS("DIASR").Total
                gCONCEPTOS("DIASS").Cap1 = gCONCEPTOS("DIASS").Total

                ' DAUS here adds all eight absence concepts, including incapacity (DINCAP), DIASM
                ' and DIAST. It replaces whatever c_DAUS_DiasDeAusentismos stored.
                gCONCEPTOS("DAUS").Cap1 = gCONCEPTOS("DINCAP").Cap1 + gCONCEPTOS("DIASM").Cap1 + gCONCEPTOS("DIAST").Cap1 + gCONCEPTOS("DIASF").Cap1 + gCONCEPTOS("DIASO").Cap1 + gCONCEPTOS("DIASP").Cap1 + gCONCEPTOS("DIASR").Cap1 + gCONCEPTOS("DIASS").Cap1
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total + gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASF").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total + gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total

                ' Continuing the example, absences of 3 take DNOM from 12 to 9. If absences exceed
                ' DNOM, the clamp below brings the result back to 0.
                gCONCEPTOS("DNOM").Total = gCONCEPTOS("DNOM").Total - gCONCEPTOS("DAUS").Total
            End If


            'Si el numero de dias de nomina es menor a cero (0), se iguala a cero
            If gCONCEPTOS("DNOM").Total < 0 Then gCONCEPTOS("DNOM").Total = 0

        Catch ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Adds up the perception concepts listed in gPARAMS02.ConceptosPrevisionSocial into concept
    ''' 49. It then limits EX49 to a daily amount times the payroll plus pending days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Calcula el concepto de Prevision social sumando las percepciones configuradas en los parametros
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The Double sum is stored in an Integer, so VB rounds it, with halves going to the
            ' even number (14.5 becomes 14).
            Dim numVeces As Integer = gCONCEPTOS("DNOM").Total + gCONCEPTOS("DPEND").Total
            ' The daily amount is UMA_Diario when concept 49 has AplicaUma "SI", and
            ' SalarioMinimoDf otherwise. The product is truncated. For example, 100.50 × 15 =
            ' 1507.5 becomes 1507.
            Dim dblCantidad As Double = Decimal.Truncate(CDec(CDbl(IIf(gCONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * numVeces))
            Dim CONCEPTO As CLS_CONCEPTO, SubClave As String
            ' The loop adds onto the Total that concept 49 already holds, so a value set earlier
            ' is kept and added to.
            For Each CONCEPTO In mCONCEPTOS

                SubClave = CONCEPTO.Clave.Trim & ","

                ' Wrapping the list in a leading comma and the key in a trailing comma forces
                ' whole-code matches. Key "12" searches ",12," in ",10,12,5" and matches, while
                ' key "1" searches ",1," and does not. A nonzero InStr position counts as a match,
                ' and only concepts of type "P" are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & SubClave) And CONCEPTO.TipoConcepto.Trim = "P" Then
                    gCONCEPTOS("49").Total += CONCEPTO.Total
                End If
            Next
            ' EX49 takes the social-welfare total, up to the daily amount times the days.
            gCONCEPTOS("EX49").Total = gCONCEPTOS("49").Total
            If gCONCEPTOS("EX49").Total > dblCantidad Then gCONCEPTOS("EX49").Total = dblCantidad

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Sets DVAC.Total from the worker's vacation balance for the period, unless it has been
    ''' captured. mANUALES, mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim GtRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TotBanco As Integer

            ' A captured value of 0 exits without touching Total. Any other captured value
            ' replaces Total.
            If gCONCEPTOS("DVAC").Capturado = True Then
                If gCONCEPTOS("DVAC").Cap1 = 0 Then Exit Function
                gCONCEPTOS("DVAC").Total = gCONCEPTOS("DVAC").Cap1
            Else

                ' Toma los dias que le corresponden en el periodo

                TotBanco = GtRABAJADOR.DiasVacaciones

                ' A balance of zero or less leaves DVAC.Total unchanged, so a value set earlier by
                ' c_DVAC_DiasDeVacaciones survives.
                If TotBanco > 0 Then gCONCEPTOS("DVAC").Total = TotBanco

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes days in force (DVIG) as days worked minus vacation, paid leave and DPXP, unless
    ''' DVIG was captured. Those concepts must have been computed already.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasAusent As Double = 0 ' Variable agregada para hacer más rápido el cálculo
        Dim DiasAusent2 As Double = 0 ' Variable agregada para hacer más rápido el cálculo
        Try
            gTRABAJADOR = mTRABAJADOR 'Buscamos reducir los accesos a mTRABAJADOR ya que es una clase pesada y consume recursos
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS  'Buscamos reducir los accesos a mConceptos ya que es una clase pesada y consume recursos

            If gCONCEPTOS("DVIG").Capturado = True Then
                gCONCEPTOS("DVIG").Total = gCONCEPTOS("DVIG").Cap1
            Else

                ' Calcula Dias efectivos en el periodo

                DiasAusent = gCONCEPTOS("DVAC").Total + gCONCEPTOS("DIASC").Total + gCONCEPTOS("DPXP").Total
                ' DiasAusent2 holds only the five absence counters. It is not subtracted and is
                ' used only in the quincena check below.
                DiasAusent2 = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
                ' Example: DiasTrabajados 15 with DVAC 3, DIASC 0 and DPXP 0 gives DVIG 12.
                gCONCEPTOS("DVIG").Total = gTRABAJADOR.DiasTrabajados - DiasAusent
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' For periods whose category starts with "Q" and when not paying by validity,
                    ' absences above days worked reset DVIG to the full days worked. For example,
                    ' 16 absences against 15 days worked gives DVIG 15.
                    If Mid(gPERIODO.Categoria, 1, 1) = "Q" And DiasAusent2 > gTRABAJADOR.DiasTrabajados Then
                        gCONCEPTOS("DVIG").Total = gTRABAJADOR.DiasTrabajados
                    End If
                End If
                ' Negative results, such as when vacation exceeds days worked, become 0.
                If gCONCEPTOS("DVIG").Total < 0 Then gCONCEPTOS("DVIG").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets the seventh-day concept (SEPD) to one sixth of DNOM in Cap1 and one sixth of DVIG in
    ''' Total. It also overwrites DAUS.Total. It reads DNOM and DVIG, while c_DNOM_DiasDeNomina
    ''' reads SEPD.Total, so the call order decides which values each one sees.
    ''' </summary>
    Public Function c_SEPD_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim dblCantidad As Double
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            gTRABAJADOR = mTRABAJADOR
            gPERIODO = mPERIODO
            gCONCEPTOS = mCONCEPTOS

            If gPARAMS02.PagoVigencia = "NO" Then
                dblCantidad = gCONCEPTOS("DNOM").Total / 6
            Else
                dblCantidad = gCONCEPTOS("DVIG").Total / 6
            End If

            ' Example: DNOM 12 gives Cap1 2, and DVIG 9 gives Total 1.5. The division keeps
            ' fractions.
            gCONCEPTOS("SEPD").Cap1 = gCONCEPTOS("DNOM").Total / 6
            gCONCEPTOS("SEPD").Total = gCONCEPTOS("DVIG").Total / 6

            ' Periods of exactly 7 days get no seventh-day amount in either field.
            If gPERIODO.Dias = 7 Then
                gCONCEPTOS("SEPD").Cap1 = 0
                gCONCEPTOS("SEPD").Total = 0
            End If

            ' Without pay by validity, DAUS.Total is rebuilt from the eight absence totals. With
            ' pay by validity, it is set to the fixed value 7.
            If gPARAMS02.PagoVigencia = "NO" Then
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DIASF").Total + gCONCEPTOS("DINCAP").Total + gCONCEPTOS("DIASM").Total + gCONCEPTOS("DIAST").Total + gCONCEPTOS("DIASO").Total + gCONCEPTOS("DIASP").Total + gCONCEPTOS("DIASR").Total + gCONCEPTOS("DIASS").Total
            Else
                gCONCEPTOS("DAUS").Total = 7
            End If

        Catch ex As Exception

            MessageBox.Show("c_SEPD_SeptimoDia (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Sets DAUS.Total from a captured or nonzero Cap1, and otherwise from the worker's
    ''' DiasAusentismo. The extra collection parameters are not read.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Copia los dias de ausentismos capturados en el concepto DAUS, solo si ya estan capturados
            Dim GtRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A nonzero Cap1 counts as captured even if the Capturado flag is False.
            ' c_DNOM_DiasDeNomina and c_DAUS_DiasDeAusentismos also write DAUS.Cap1, so this
            ' result depends on which of them ran earlier.
            If gCONCEPTOS("DAUS").Cap1 <> 0 Or gCONCEPTOS("DAUS").Capturado = True Then
                gCONCEPTOS("DAUS").Total = gCONCEPTOS("DAUS").Cap1
            Else
                gCONCEPTOS("DAUS").Total = GtRABAJADOR.DiasAusentismo
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function
#End Region

End Class
