' Works out payroll day counts for one worker and period. Each result is written into the concepts
' collection passed in, keyed by concept code; none is returned. Each absence method keeps a
' manually captured value as it is. Otherwise, when gPARAMS02.PagoVigencia is "NO", it counts
' matching rows in a global table over a date window picked by a cut-type setting and clipped to
' the worker's last movement date. c_DAUS_DiasDeAusentismos and c_DNOM_DiasDeNomina read the
' totals the absence methods leave, so they must run after them, and c_49_PREVISION_SOCIAL_ reads
' DNOM, so it must run after that. Every method catches its own exceptions and shows them in a
' message box, and concepts written before the failure keep their values.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CIS
    Implements I_FORMULARIO

    '------------------------------DIAS_INCAPACIDAD_RT-------------------------------
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Incapacity days, counted from gdtINCAPACIDADES rows with tipo 'I' and clasificacion 'T'.
        ' A captured concept keeps its Cap1 as the total. When nothing was captured and
        ' PagoVigencia is anything other than "NO", the concept is not touched at all.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO
            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DIAST").Capturado Then
                iConceptos("DIAST").Total = iConceptos("DIAST").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                ' Setting "A" uses the period's cut dates. Any other value uses the period's own
                ' start and end dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                ' A worker whose last movement falls inside the window is counted only from that
                ' date. For a window of 01/03 to 15/03 and a movement on 10/03, the count covers
                ' 10/03 to 15/03. A movement on 20/02 leaves the window unchanged.
                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                ' The worker key is trimmed before it goes into the filter, and both ends of the
                ' date range are inclusive.
                Filtro = "(CLAVE_TRABAJADOR='" & iTrabajador.Clave.Trim & "') and (FECHA>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                ' Each matching row counts as one day, so two rows for the same date count twice
                ' and no rows give zero.
                Dias = gdtINCAPACIDADES.Select(Filtro).Length()
                ' Periods whose category starts with "S" are capped at 6 days, so 8 rows give 6.
                ' In periods starting with "Q", workers with CategoriaFactor "C" are capped at 15
                ' when PagoConfianza is on.
                If Mid(iPeriodo.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                'Exclusion 31
                If Mid(iPeriodo.Categoria, 1, 1) = "Q" And iTrabajador.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And Dias > 15 Then Dias = 15
                ' Cap1 and Total both receive the count, so later steps that read either field see
                ' the same figure.
                iConceptos("DIAST").Cap1 = Dias
                iConceptos("DIAST").Total = Dias
            End If
        Catch ex As Exception
            ' The message names the method, and any write made before the exception stays in
            ' place.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    '------------------------------DIAS_PERMISO_SOLIDARIO-------------------------------
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same flow as the incapacity count, but over gdtFALTAS using its cve146 and fha194
        ' columns, tipo 'O', and the absence cut-type setting.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO
            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DIASO").Capturado Then
                iConceptos("DIASO").Total = iConceptos("DIASO").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                ' TipoCorteAusentismo drives the window for DIASO, DIASP, DIASR, DIASS, DIASC,
                ' DDESC and DIASX together, so changing it moves all of them. Incapacity and
                ' vacations read their own cut settings.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & iTrabajador.Clave.Trim() & "') and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                Dias = gdtFALTAS.Select(Filtro).Length()
                ' Workers whose ClaveTipoNomina is "1" are capped at 6 days. Every other payroll
                ' type keeps the raw count.
                If iTrabajador.ClaveTipoNomina.Trim() = "1" And Dias > 6 Then Dias = 6
                iConceptos("DIASO").Cap1 = Dias
                iConceptos("DIASO").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    '------------------------------DIAS_PERMISO_SS-------------------------------
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'P' rows in gdtFALTAS, with the same window, cap and write-back as
        ' c_DIASO_DiasPermisoSolidario.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO
            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DIASP").Capturado Then
                iConceptos("DIASP").Total = iConceptos("DIASP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & iTrabajador.Clave.Trim() & "') and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                Dias = gdtFALTAS.Select(Filtro).Length()
                If iTrabajador.ClaveTipoNomina.Trim() = "1" And Dias > 6 Then Dias = 6
                iConceptos("DIASP").Cap1 = Dias
                iConceptos("DIASP").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    '------------------------------DIAS_RETARDOS-------------------------------
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'R' rows in gdtFALTAS, with the same window, 6-day cap for payroll type "1",
        ' and write to both Cap1 and Total.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO


            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DIASR").Capturado Then
                iConceptos("DIASR").Total = iConceptos("DIASR").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & iTrabajador.Clave.Trim() & "') and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                Dias = gdtFALTAS.Select(Filtro).Length()
                If iTrabajador.ClaveTipoNomina.Trim() = "1" And Dias > 6 Then Dias = 6
                iConceptos("DIASR").Cap1 = Dias
                iConceptos("DIASR").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    '------------------------------DIAS_SUSPENCION-------------------------------
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'S' rows in gdtFALTAS, following the same steps as the other gdtFALTAS
        ' counts.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO

            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DIASS").Capturado Then
                iConceptos("DIASS").Total = iConceptos("DIASS").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & iTrabajador.Clave.Trim() & "') and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                Dias = gdtFALTAS.Select(Filtro).Length()
                If iTrabajador.ClaveTipoNomina.Trim() = "1" And Dias > 6 Then Dias = 6
                iConceptos("DIASS").Cap1 = Dias
                iConceptos("DIASS").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    '------------------------------Dias de ausentismos y falta(DAUS)---------------------------
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds up DIASF, DIASO, DIASP, DIASR and DIASS, Cap1 with Cap1 and Total with Total, so
        ' those five must already hold their values. It does nothing when PagoVigencia is not
        ' "NO", and it does not check whether DAUS itself was captured.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO

            'DIAS CORRESPONDIENTES AL PERIODO
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                ' Totals of 1, 0, 2, 0 and 1 days give a DAUS of 4. Incapacity concepts are not in
                ' this sum. The last branch of c_DNOM_DiasDeNomina rebuilds DAUS with them and
                ' overwrites this result when it runs later.
                iConceptos("DAUS").Cap1 = iConceptos("DIASF").Cap1 + iConceptos("DIASO").Cap1 + iConceptos("DIASP").Cap1 + iConceptos("DIASR").Cap1 + iConceptos("DIASS").Cap1
                iConceptos("DAUS").Total = iConceptos("DIASF").Total + iConceptos("DIASO").Total + iConceptos("DIASP").Total + iConceptos("DIASR").Total + iConceptos("DIASS").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    '------------------------------DIAS_PERMISO_CS-------------------------------
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'C' rows in gdtAUSENTISMOSc. Unlike the gdtFALTAS counts, only Total is
        ' written and no cap applies, so Cap1 keeps whatever it held.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO

            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DIASC").Capturado Then
                iConceptos("DIASC").Total = iConceptos("DIASC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & iTrabajador.Clave.Trim & "') and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' Reads gdtAUSENTISMOSc rather than gdtFALTAS, with the same cve146 and fha194
                ' column names.
                Dias = gdtAUSENTISMOSc.Select(Filtro).Length()
                iConceptos("DIASC").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    '------------------------------DIAS_DESCANSO-------------------------------
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'D' rows in gdtAUSENTISMOSc. It writes only Total and applies no cap, like
        ' c_DIASC_DiasPermisoConSueldo.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO

            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DDESC").Capturado Then
                iConceptos("DDESC").Total = iConceptos("DDESC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & iTrabajador.Clave.Trim & "') and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                Dias = gdtAUSENTISMOSc.Select(Filtro).Length()
                iConceptos("DDESC").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    '------------------------------DIAS_DESCANSO_X_VACACIONES-------------------------------
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Counts tipo 'X' rows in gdtAUSENTISMOSc. It writes only Total and applies no cap.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO

            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DIASX").Capturado Then
                iConceptos("DIASX").Total = iConceptos("DIASX").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                Filtro = "(cve146='" & iTrabajador.Clave.Trim() & "') and (fha194>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                Dias = gdtAUSENTISMOSc.Select(Filtro).Length()
                iConceptos("DIASX").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    '------------------------------DIAS_VACACIONES-------------------------------
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Vacation days, counted from gdtVACACIONES rows with CLAVE_AUSENTISMO 'V' under the
        ' vacation cut-type setting. It runs whatever PagoVigencia holds and writes only Total.
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS
            Dim iPeriodo = mPERIODO
            Dim Dias As Integer = 0
            Dim Filtro As String

            If iConceptos("DVAC").Capturado Then
                iConceptos("DVAC").Total = iConceptos("DVAC").Cap1
            Else
                Dim xFechaInicial As Date
                Dim xFechaFinal As Date
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    xFechaInicial = iPeriodo.FechaCorteInicial
                    xFechaFinal = iPeriodo.FechaCorteFinal
                Else
                    xFechaInicial = iPeriodo.FechaInicial
                    xFechaFinal = iPeriodo.FechaFinal
                End If

                If (iTrabajador.FechaUltimoMov >= xFechaInicial) And (iTrabajador.FechaUltimoMov <= xFechaFinal) Then
                    xFechaInicial = iTrabajador.FechaUltimoMov
                End If
                Filtro = "(CLAVE_TRABAJADOR='" & iTrabajador.Clave.Trim & "') and (FECHA>='" & Format(xFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(xFechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                ' c_DIAS_DiasVacaciones also writes DVAC.Total, so whichever of the two runs last
                ' sets the value that c_DNOM_DiasDeNomina subtracts.
                Dias = gdtVACACIONES.Select(Filtro).Length()
                iConceptos("DVAC").Total = Dias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try

    End Function
    '------------------------------DIAS_DE_NOMINA----------------------------------
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Days to pay, chosen in order. A captured DNOM wins. Next, a captured DVIG supplies
        ' DVIG's Total, not its Cap1, so that total must already be set. After that, PagoVigencia
        ' "SI" and any other value take the two computed branches. Every branch ends with the same
        ' clamp at zero.
        Dim Trabajador As CLS_TRABAJADORc = Nothing
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim DiasAusentismos As Double = 0
        Dim Diasvacaciones As Double = 0
        Dim DiasTrabajados As Double = 0

        Try
            Trabajador = mTRABAJADOR
            Conceptos = mCONCEPTOS

            If Conceptos("DNOM").Capturado Then
                'DIAS DE NOMINA CAPTURADOS
                Conceptos("DNOM").Total = Conceptos("DNOM").Cap1
                ' Copying into DVIG makes the two concepts agree whenever payroll days were
                ' entered by hand.
                Conceptos("DVIG").Total = Conceptos("DNOM").Cap1

            ElseIf Conceptos("DVIG").Capturado Then
                'DIAS DE NOMINA EXTEMPORANEAS
                Conceptos("DNOM").Total = Conceptos("DVIG").Total

            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                'DIAS A PAGAR DE VIGENCIA IGUAL AL PERIODO INDICADO EN EL CONCEPTO DEL TRABAJADOR
                Conceptos("DNOM").Total = Trabajador.DiasTrabajados - Conceptos("DVAC").Total
                ' The two accumulators are still zero in this branch, so the result is worker days
                ' minus vacation days plus SEPD. For example, 15 worked, 3 on vacation and 1 in
                ' SEPD give 13. Absence concepts are not subtracted here.
                DiasTrabajados = Conceptos("DNOM").Total
                Conceptos("DNOM").Total = DiasTrabajados - (Diasvacaciones + DiasAusentismos) + Conceptos("SEPD").Total
            Else
                ' SEPD is added to the worker's days before anything is subtracted.
                DiasTrabajados = Trabajador.DiasTrabajados + Conceptos("SEPD").Total
                ' Paid leave (DIASC) is taken off together with vacations.
                Diasvacaciones = Conceptos("DVAC").Total + Conceptos("DIASC").Total
                DiasAusentismos = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total _
                    + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                Conceptos("DNOM").Total = DiasTrabajados - Diasvacaciones
                ' Because of this clamp, when vacations exceed the days, absences are subtracted
                ' from zero and the final clamp keeps the result at 0.
                If Conceptos("DNOM").Total < 0 Then Conceptos("DNOM").Total = 0

                ' Each absence total is copied into its Cap1, so after this method the captured
                ' fields mirror the computed ones.
                Conceptos("DIASF").Cap1 = Conceptos("DIASF").Total
                Conceptos("DINCAP").Cap1 = Conceptos("DINCAP").Total
                Conceptos("DIASM").Cap1 = Conceptos("DIASM").Total
                Conceptos("DIAST").Cap1 = Conceptos("DIAST").Total
                Conceptos("DIASO").Cap1 = Conceptos("DIASO").Total
                Conceptos("DIASP").Cap1 = Conceptos("DIASP").Total
                Conceptos("DIASR").Cap1 = Conceptos("DIASR").Total
                Conceptos("DIASS").Cap1 = Conceptos("DIASS").Total
                ' DAUS here sums eight concepts, including DINCAP and DIASM, and replaces what
                ' c_DAUS_DiasDeAusentismos wrote.
                Conceptos("DAUS").Cap1 = Conceptos("DINCAP").Cap1 + Conceptos("DIASM").Cap1 + Conceptos("DIAST").Cap1 + Conceptos("DIASF").Cap1 + Conceptos("DIASO").Cap1 _
                    + Conceptos("DIASP").Cap1 + Conceptos("DIASR").Cap1 + Conceptos("DIASS").Cap1
                Conceptos("DAUS").Total = Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASF").Total + Conceptos("DIASO").Total _
                    + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total
                Conceptos("DAUS").Total = Conceptos("DIASF").Total + Conceptos("DINCAP").Total + Conceptos("DIASM").Total + Conceptos("DIAST").Total + Conceptos("DIASO").Total _
                    + Conceptos("DIASP").Total + Conceptos("DIASR").Total + Conceptos("DIASS").Total

                ' For example, 15 worked days, SEPD 0, DVAC 2 and DIASC 1 give 12. With DIASF 1
                ' and DIAST 2 the DAUS total is 3, leaving 9 payroll days.
                Conceptos("DNOM").Total = Conceptos("DNOM").Total - Conceptos("DAUS").Total
            End If

            ' This clamp covers every branch, so a captured negative DNOM also ends as 0.
            If Conceptos("DNOM").Total < 0 Then Conceptos("DNOM").Total = 0

        Catch ex As Exception
            ' The worker key is included to show which worker failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Adds into concept 49 the totals of every concept named in
        ' gPARAMS02.ConceptosPrevisionSocial whose TipoConcepto is "P", then copies the result to
        ' EX49. It reads DNOM and DPEND, so those must already be computed.
        Try
            Dim TotalPrevision As Integer
            Dim SumaPrevision As Double
            Dim Cadena As String
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim item As CLS_CONCEPTO

            Conceptos = mCONCEPTOS


            'CALCULO TOTAL 41,42 Y 44 
            TotalPrevision = Conceptos("DNOM").Total + Conceptos("DPEND").Total

            ' Takes UMA_Diario when concept 49 has AplicaUma "SI", otherwise SalarioMinimoDf. It
            ' multiplies that by DNOM plus DPEND days and truncates toward zero, so 100.50 times
            ' 15 is 1507.5 and is stored as 1507.
            SumaPrevision = Convert.ToDouble(Math.Truncate(CDec(CDbl(IIf(Conceptos("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * TotalPrevision)))

            ' Totals are added onto the current value of concept 49. Nothing here resets it first,
            ' so its starting value carries into the sum.
            For Each item In mCONCEPTOS
                ' The surrounding commas match a whole key in the comma-separated format of
                ' ConceptosPrevisionSocial.
                Cadena = "," & item.Clave.Trim & ","
                ' Spaces are stripped from the list and a leading comma is added. For a list "P01,
                ' P02," the keys ",P01," and ",P02," match, while ",P0," does not. InStr gives the
                ' match position or 0, and And with the type test leaves it nonzero only when the
                ' type is "P".
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), Cadena) And (item.TipoConcepto.Trim = "P") Then
                    Conceptos("49").Total += item.Total
                End If
            Next

            'OPCIONAL
            Conceptos("EX49").Total = Conceptos("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Second source for DVAC. A captured DVAC with a nonzero Cap1 becomes the total; otherwise the
    ''' worker's DiasVacaciones is used when it is above zero. A captured zero, or a worker value of
    ''' zero or less, leaves DVAC.Total as it was.
    ''' </summary>
    Function c_DIAS_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim iTrabajador = mTRABAJADOR
            Dim iConceptos = mCONCEPTOS

            Dim Dias As Integer
            If iConceptos("DVAC").Capturado Then
                If iConceptos("DVAC").Cap1 <> 0 Then iConceptos("DVAC").Total = iConceptos("DVAC").Cap1
            Else
                Dias = iTrabajador.DiasVacaciones
                If Dias > 0 Then
                    iConceptos("DVAC").Total = Dias
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function

End Class
