' Fills day-count concepts in a shared concept collection for one worker and period. Most counts
' come from the number of rows in global DataTables (incapacities, faltas, ausentismos,
' vacaciones) whose date falls inside the period or cut-off window. Every counting method first
' checks for a captured value (Capturado) and copies Cap1 into Total instead of counting. c_DAUS
' and c_DNOM then combine those Totals, so they must run after the counters. c_DNOM takes
' vacation, paid leave and absence days off the worker's DiasTrabajados, and c_49 uses the
' resulting DNOM to cap the exempt part of concept 49. Most counters do their work only when
' gPARAMS02.PagoVigencia is "NO"; c_DVAC counts regardless of that setting.
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftLogic.MOD_GLOBAL
Imports ConsoftLogic.MOD_CAMBIOS_SALARIALES
Imports LORVAVEX.ESPIRIT.BO
Imports Calculos_INVERT.Calculos
Imports CapaNegocio
Imports LORVAVEX.ESPIRIT.MOD_CAMBIOS_SALARIALES

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region "Dias Ausentismos"

    ''' <summary>
    ''' Counts gdtINCAPACIDADES rows for the worker with tipo 'I' and clasificacion 'T' inside the
    ''' chosen window. It caps the count according to the period category and stores it in both Cap1
    ''' and Total of DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias Incapacidad por Riesgo de Trabajo
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            ' A captured concept keeps its typed-in Cap1 as the Total and skips the table count
            ' entirely. The same guard opens the other counting methods below.
            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
                Exit Function
            End If
            ' When PagoVigencia is anything other than "NO", nothing is written, so DIAST keeps
            ' whatever Total it already had.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Fecha1, Fecha2 As Date
                Dim filtro As String
                ' A TipoCorteIncapacidades of "A" uses the period's cut-off dates as the window;
                ' any other value uses FechaInicial through FechaFinal.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    Fecha1 = PERIODO.FechaCorteInicial
                    Fecha2 = PERIODO.FechaCorteFinal
                Else
                    Fecha1 = PERIODO.FechaInicial
                    Fecha2 = PERIODO.FechaFinal
                End If
                ' A last-movement date inside the window moves the start forward, so earlier days
                ' are not counted. A date outside the window leaves it unchanged. Both ends stay
                ' inclusive.
                If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
                filtro = "(" & "CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim() & "') and " & _
                                "(FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                                "FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='I') and (clasificacion = 'T')"
                ' Each matching row adds one day. An empty table or no match gives 0, which still
                ' overwrites Cap1 and Total below.
                irow = gdtINCAPACIDADES.Select(filtro).Length
                ' Example: a category starting with "S" and 8 matching rows gives 6. A "Q"
                ' category is capped at 15 only for worker factor "C" with PagoConfianza on; any
                ' other case keeps the full count.
                If (Mid(PERIODO.Categoria, 1, 1)) = "S" And irow > 6 Then irow = 6
                If (Mid(PERIODO.Categoria, 1, 1)) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                    If irow > 15 Then irow = 15
                End If
                ' Cap1 is overwritten with the computed count as well. c_DAUS_DiasDeAusentismos
                ' sums Cap1 values, so it sees this number.
                CONCEPTOS("DIAST").Cap1 = irow
                CONCEPTOS("DIAST").Total = irow
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same scheme as c_DIAST_DiasIncapacidadRT, but counts gdtFALTAS rows of tipo 'O',
    ''' keyed by cve146 and dated by fha194. The window follows TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias Permiso Solidario
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Fecha1, Fecha2 As Date
                Dim filtro As String
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha1 = PERIODO.FechaCorteInicial
                    Fecha2 = PERIODO.FechaCorteFinal
                Else
                    Fecha1 = PERIODO.FechaInicial
                    Fecha2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
                filtro = "(" & "cve146='" & TRABAJADOR.Clave.Trim() & "') and " & _
                                "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='O')"
                irow = gdtFALTAS.Select(filtro).Length
                ' Workers whose ClaveTipoNomina trims to "1" are capped at 6 days. For example, 9
                ' rows become 6, while other payroll types keep all 9.
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And irow > 6 Then irow = 6
                CONCEPTOS("DIASO").Cap1 = irow
                CONCEPTOS("DIASO").Total = irow
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as c_DIASO_DiasPermisoSolidario, except that it counts gdtFALTAS rows of tipo 'P' into
    ''' DIASP.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias Permiso sin Sueldo
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Fecha1, Fecha2 As Date
                Dim filtro As String
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha1 = PERIODO.FechaCorteInicial
                    Fecha2 = PERIODO.FechaCorteFinal
                Else
                    Fecha1 = PERIODO.FechaInicial
                    Fecha2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
                filtro = "(" & "cve146='" & TRABAJADOR.Clave.Trim() & "') and " & _
                                "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='P')"
                irow = gdtFALTAS.Select(filtro).Length
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And irow > 6 Then irow = 6
                CONCEPTOS("DIASP").Cap1 = irow
                CONCEPTOS("DIASP").Total = irow
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as c_DIASO_DiasPermisoSolidario, except that it counts gdtFALTAS rows of tipo 'R' into
    ''' DIASR.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias Retardos
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
                Exit Function
            End If
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Fecha1, Fecha2 As Date
                Dim filtro As String
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha1 = PERIODO.FechaCorteInicial
                    Fecha2 = PERIODO.FechaCorteFinal
                Else
                    Fecha1 = PERIODO.FechaInicial
                    Fecha2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
                filtro = "(" & "cve146='" & TRABAJADOR.Clave.Trim() & "') and " & _
                                "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='R')"
                irow = gdtFALTAS.Select(filtro).Length
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And irow > 6 Then irow = 6
                CONCEPTOS("DIASR").Cap1 = irow
                CONCEPTOS("DIASR").Total = irow
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as c_DIASO_DiasPermisoSolidario, except that it counts gdtFALTAS rows of tipo 'S' into
    ''' DIASS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias Suspendido
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Fecha1, Fecha2 As Date
                Dim filtro As String
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha1 = PERIODO.FechaCorteInicial
                    Fecha2 = PERIODO.FechaCorteFinal
                Else
                    Fecha1 = PERIODO.FechaInicial
                    Fecha2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
                filtro = "(" & "cve146='" & TRABAJADOR.Clave.Trim() & "') and " & _
                                "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='S')"
                irow = gdtFALTAS.Select(filtro).Length
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And irow > 6 Then irow = 6
                CONCEPTOS("DIASS").Cap1 = irow
                CONCEPTOS("DIASS").Total = irow
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the Cap1 and Total values of DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, so those
    ''' five must already be filled. It has no Capturado guard, so a captured DAUS is overwritten
    ''' whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de Ausentismos
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim FechaI, FechaF As Date
                Dim filtro As String
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaI = PERIODO.FechaCorteInicial
                    FechaF = PERIODO.FechaCorteFinal
                Else
                    FechaI = PERIODO.FechaInicial
                    FechaF = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= FechaI And TRABAJADOR.FechaUltimoMov <= FechaF Then FechaI = TRABAJADOR.FechaUltimoMov
                ' The incapacity concepts DIAST, DINCAP and DIASM are not part of this sum.
                ' c_DNOM_DiasDeNomina writes DAUS again using all eight concepts, so whichever of
                ' the two runs later decides DAUS.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + _
                                         CONCEPTOS("DIASO").Cap1 + _
                                         CONCEPTOS("DIASP").Cap1 + _
                                         CONCEPTOS("DIASR").Cap1 + _
                                         CONCEPTOS("DIASS").Cap1
                ' Example: DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give a DAUS.Total of 4.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + _
                                         CONCEPTOS("DIASO").Total + _
                                         CONCEPTOS("DIASP").Total + _
                                         CONCEPTOS("DIASR").Total + _
                                         CONCEPTOS("DIASS").Total


            End If
        Catch Ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'C' in the window into DIASC.Total only. Cap1 is left
    ''' untouched and no day cap applies.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias Permiso con Sueldo
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Fecha1, Fecha2 As Date
                Dim filtro As String
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha1 = PERIODO.FechaCorteInicial
                    Fecha2 = PERIODO.FechaCorteFinal
                Else
                    Fecha1 = PERIODO.FechaInicial
                    Fecha2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
                filtro = "(" & "cve146='" & TRABAJADOR.Clave.Trim() & "') and " & _
                                "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='C')"

                irow = gdtAUSENTISMOSc.Select(filtro).Length
                ' c_DNOM_DiasDeNomina subtracts this Total from the payable days together with
                ' DVAC.
                CONCEPTOS("DIASC").Total = irow
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'D' into DDESC.Total. It uses the same window rules as
    ''' DIASC, with no cap and no write to Cap1.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de Descanso
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Fecha1, Fecha2 As Date
                Dim filtro As String
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha1 = PERIODO.FechaCorteInicial
                    Fecha2 = PERIODO.FechaCorteFinal
                Else
                    Fecha1 = PERIODO.FechaInicial
                    Fecha2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
                filtro = "(" & "cve146='" & TRABAJADOR.Clave.Trim() & "') and " & _
                                "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='D')"

                irow = gdtAUSENTISMOSc.Select(filtro).Length
                CONCEPTOS("DDESC").Total = irow
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts gdtAUSENTISMOSc rows of tipo 'X' into DIASX.Total. It uses the same window rules as
    ''' DIASC, with no cap and no write to Cap1.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de Descanso por Vacaciones
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
                Exit Function
            End If

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim Fecha1, Fecha2 As Date
                Dim filtro As String
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    Fecha1 = PERIODO.FechaCorteInicial
                    Fecha2 = PERIODO.FechaCorteFinal
                Else
                    Fecha1 = PERIODO.FechaInicial
                    Fecha2 = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
                filtro = "(" & "cve146='" & TRABAJADOR.Clave.Trim() & "') and " & _
                                "(fha194>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                                "fha194<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                                "(tipo ='X')"

                irow = gdtAUSENTISMOSc.Select(filtro).Length
                CONCEPTOS("DIASX").Total = irow
            End If
        Catch Ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' into DVAC.Total. Unlike the other
    ''' counters, it runs whatever PagoVigencia is, and its window follows TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'Dias de Vacaciones
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim irow As Integer = 0
            If CONCEPTOS("DVAC").Capturado Then
                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Exit Function
            End If
            Dim Fecha1, Fecha2 As Date
            Dim filtro As String
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                Fecha1 = PERIODO.FechaCorteInicial
                Fecha2 = PERIODO.FechaCorteFinal
            Else
                Fecha1 = PERIODO.FechaInicial
                Fecha2 = PERIODO.FechaFinal
            End If
            ' Uses the same inclusive window trimming by the worker's last movement date as the
            ' other counters.
            If TRABAJADOR.FechaUltimoMov >= Fecha1 And TRABAJADOR.FechaUltimoMov <= Fecha2 Then Fecha1 = TRABAJADOR.FechaUltimoMov
            filtro = "(" & "CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim() & "') and " & _
                            "(FECHA>='" & Format(Fecha1, "dd/MM/yyyy") & "' and " & _
                            "FECHA<='" & Format(Fecha2, "dd/MM/yyyy") & "') and " & _
                            "(CLAVE_AUSENTISMO ='V')"
            irow = gdtVACACIONES.Select(filtro).Length
            ' c_DIAS_DiasVacaciones also writes DVAC.Total, so the later of the two calls decides
            ' it. c_DNOM_DiasDeNomina then reads the result.
            CONCEPTOS("DVAC").Total = irow
        Catch Ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives the payable days DNOM from the worker's DiasTrabajados. It takes the first case that
    ''' applies: a captured DNOM, a captured DVIG, pay by vigencia, or a detailed subtraction of
    ''' vacation, paid leave and absences. Every concept Total it reads must be filled beforehand.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasNomina As Double = 0, DiasAusentismos As Double = 0
        Dim Dias As Double = 0
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DNOM").Capturado Then
                ' A captured DNOM is mirrored into DVIG.Total so that both concepts agree.
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1 : CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            ElseIf CONCEPTOS("DVIG").Capturado Then
                ' DVIG.Total is read as it stands; this method does not compute it.
                CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                ' DiasAusentismos and DiasNomina are still zero on this path, so the result is
                ' DiasTrabajados − DVAC + SEPD, for example 15 − 2 + 1 = 14. Absence concepts are
                ' not subtracted here.
                CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                Dias = CONCEPTOS("DNOM").Total
                CONCEPTOS("DNOM").Total = Dias - (DiasAusentismos + DiasNomina) + CONCEPTOS("SEPD").Total
            Else
                ' SEPD days are added to the worked days before anything is taken off.
                Dias = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                DiasNomina = CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total
                DiasAusentismos = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + _
                                  CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + _
                                  CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + _
                                  CONCEPTOS("DIASS").Total
                ' This first floor keeps the vacation and paid-leave step from going negative
                ' before absences are subtracted.
                CONCEPTOS("DNOM").Total = Dias - DiasNomina
                If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
                ' Each absence concept's Cap1 is overwritten with its Total. Any later read of
                ' Cap1, such as by c_DAUS_DiasDeAusentismos, then sees the final figures, whether
                ' captured or counted.
                CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total
                ' On this path DAUS covers all eight absence concepts, including the incapacity
                ' ones DINCAP, DIASM and DIAST.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + _
                                         CONCEPTOS("DIASM").Cap1 + _
                                         CONCEPTOS("DIAST").Cap1 + _
                                         CONCEPTOS("DIASF").Cap1 + _
                                         CONCEPTOS("DIASO").Cap1 + _
                                         CONCEPTOS("DIASP").Cap1 + _
                                         CONCEPTOS("DIASR").Cap1 + _
                                         CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + _
                                         CONCEPTOS("DIASM").Total + _
                                         CONCEPTOS("DIAST").Total + _
                                         CONCEPTOS("DIASF").Total + _
                                         CONCEPTOS("DIASO").Total + _
                                         CONCEPTOS("DIASP").Total + _
                                         CONCEPTOS("DIASR").Total + _
                                         CONCEPTOS("DIASS").Total


                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + _
                                         CONCEPTOS("DINCAP").Total + _
                                         CONCEPTOS("DIASM").Total + _
                                         CONCEPTOS("DIAST").Total + _
                                         CONCEPTOS("DIASO").Total + _
                                         CONCEPTOS("DIASP").Total + _
                                         CONCEPTOS("DIASR").Total + _
                                         CONCEPTOS("DIASS").Total

                ' Worked example: DiasTrabajados 15, SEPD 0, DVAC 2, DIASC 1, DIASF 1, DIAST 2 and
                ' all others 0. That gives 15 − 3 = 12 days, DAUS 3, and a final DNOM of 9.
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
            End If
            ' This final floor at zero covers every branch. Absences larger than the remaining
            ' days give 0 rather than a negative count.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
        Catch Ex As Exception
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim() & "): " & Ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Adds the Total of every perception ("P") concept listed in ConceptosPrevisionSocial into
    ''' concept 49, then copies the sum into EX49, up to the worked days' minimum-wage or UMA limit.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            CONCEPTOS = mCONCEPTOS
            Dim DiasTrabajados As Integer
            ' DNOM must be computed before this method runs. The sum is stored as an Integer, so
            ' any fractional day total is rounded to a whole number before the limit is derived.
            DiasTrabajados = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total
            Dim nProporcionMin As Decimal
            ' An AplicaUma of "SI" on concept 49 selects the daily UMA; anything else selects the
            ' daily minimum wage. For example, 15 days at 100.50 gives 1507.5, which is truncated
            ' below to 1507.
            nProporcionMin = CDec(DiasTrabajados * IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim ArrLimiteSalario As Double = Math.Truncate(nProporcionMin)

            ' Totals are added onto whatever concept 49 already holds; this method does not reset
            ' it first.
            For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                Dim clave As String
                ' Commas are added around the key and a leading comma is added to the list, so
                ' the list must end every key with a comma, e.g. "P01,P02,".
                clave = "," & Concepto.Clave.Trim & ","
                ' Example: the list "P01, P02," becomes ",P01,P02," and the key "P02" matches
                ' ",P02,", while "P0" would not. A nonzero InStr position together with a true
                ' type check makes the condition pass, so only type "P" concepts are added.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), clave) And Concepto.TipoConcepto.Trim = "P" Then
                    CONCEPTOS("49").Total += Concepto.Total
                End If
            Next
            ' EX49 starts as the full sum and is then capped at the day-based limit. For example,
            ' a sum of 2000 against a limit of 1507 leaves EX49 at 1507, while 49 keeps 2000.
            CONCEPTOS("EX49").Total = CONCEPTOS("49").Total
            If CONCEPTOS("EX49").Total > ArrLimiteSalario Then CONCEPTOS("EX49").Total = ArrLimiteSalario

        Catch Ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & Ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets DVAC.Total from the worker's DiasVacaciones when DVAC is not captured, and leaves it
    ''' unchanged when that value is zero or negative. Only the worker and concept arguments are
    ''' read.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim irow As Integer
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVAC").Capturado Then
                ' A captured Cap1 of 0 leaves DVAC.Total as it was, unlike the counting methods,
                ' which copy Cap1 even when it is zero.
                If CONCEPTOS("DVAC").Cap1 <> 0 Then CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                Exit Function
            Else
                irow = TRABAJADOR.DiasVacaciones
                If irow > 0 Then
                    CONCEPTOS("DVAC").Total = irow
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
