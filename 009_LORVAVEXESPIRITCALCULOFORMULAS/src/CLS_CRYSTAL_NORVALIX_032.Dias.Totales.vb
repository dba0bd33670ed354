' Computes the day-count payroll concepts for one worker and one period and writes them into the
' shared concept collection through each concept's Cap1 and Total. Most methods follow one
' pattern. A captured concept copies Cap1 into Total. Otherwise, when gPARAMS02.PagoVigencia is
' "NO", the method picks a date window, counts matching rows in a global DataTable and stores that
' count. c_DAUS, c_DNOM and c_49 then read totals left by the other methods, so the counting
' methods must run first, then DNOM, then concept 49. Errors are shown in a message box, and every
' method returns Nothing.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO
    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES for this worker with tipo 'I' and clasificacion 'T' inside
    ''' the chosen window. Each matching row counts as one day. The count is capped by period
    ''' category and worker type before it is stored in both Cap1 and Total of DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            ' A captured concept skips the lookup, and its manual Cap1 becomes Total. When it is
            ' not captured and PagoVigencia is anything other than "NO", nothing is written, so
            ' DIAST keeps whatever values it already held.
            If CONCEPTOS("DIAST").Capturado() = True Then

                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                ' TipoCorteIncapacidades "A" selects the period's cut-off dates. Any other value,
                ' including an empty one, selects the ordinary period dates.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov


                ' Both date bounds are inclusive, and the worker key is trimmed before it is
                ' compared. The start may already have moved forward to FechaUltimoMov. For
                ' example, with a period of 01/03–15/03 and a last movement on 10/03, the window
                ' becomes 10/03–15/03, so earlier rows are not counted.
                Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                ' Select returns one element per matching row, so the day count is the array
                ' length. A worker with no matching rows gets 0.
                DiasNomina = gdtINCAPACIDADES.Select(Filtro).Length

                ' Mid(...,1,1) takes the first character of the category. For example, 8 matching
                ' rows in a category starting with "S" are stored as 6. A "Q" category caps at 15
                ' only when CategoriaFactor is "C" and PagoConfianza is True, so 17 rows become
                ' 15.
                If Mid(PERIODO.Categoria, 1, 1) = "S" And DiasNomina > 6 Then DiasNomina = 6
                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" Then If gPARAMS02.PagoConfianza = True And DiasNomina > 15 Then DiasNomina = 15

                ' Writes the count to Cap1 as well as Total, so later sums see it whichever of the
                ' two fields they read.
                CONCEPTOS("DIAST").Cap1 = DiasNomina
                CONCEPTOS("DIAST").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'O' in gdtFALTAS, which is keyed by cve146 and fha194. It uses
    ''' TipoCorteAusentismo to choose the window and caps by pay type instead of by period category.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            If CONCEPTOS("DIASO").Capturado() = True Then

                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                ' "A" selects cut-off dates, and any other value selects the period dates. This
                ' matches the other absence counters that share TipoCorteAusentismo.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If

                ' Moves the window start to the worker's last movement date only when that date
                ' lies inside the window. A date outside the window leaves the start unchanged.
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                DiasNomina = gdtFALTAS.Select(Filtro).Length

                ' The cap applies only when the trimmed ClaveTipoNomina is exactly "1". For
                ' example, 9 rows become 6. Every other pay type keeps the full count.
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasNomina > 6 Then DiasNomina = 6

                ' Stores the count in both Cap1 and Total, which c_DAUS and c_DNOM later add up.
                CONCEPTOS("DIASO").Cap1 = DiasNomina
                CONCEPTOS("DIASO").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as the DIASO counter, but it counts gdtFALTAS rows of tipo 'P' into DIASP, with
    ''' the same 6-day cap for pay type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            If CONCEPTOS("DIASP").Capturado() = True Then

                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                ' The tipo 'P' condition is the only part of this filter that differs from the
                ' other gdtFALTAS counters.
                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                DiasNomina = gdtFALTAS.Select(Filtro).Length

                ' For example, 7 rows on pay type "1" are stored as 6.
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasNomina > 6 Then DiasNomina = 6

                CONCEPTOS("DIASP").Cap1 = DiasNomina
                CONCEPTOS("DIASP").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'R' into DIASR, using the shared absence window and the 6-day
    ''' cap for pay type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            If CONCEPTOS("DIASR").Capturado() = True Then

                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                ' Each matching row adds one to the count, so two rows on the same date count as
                ' two.
                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                DiasNomina = gdtFALTAS.Select(Filtro).Length

                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasNomina > 6 Then DiasNomina = 6

                CONCEPTOS("DIASR").Cap1 = DiasNomina
                CONCEPTOS("DIASR").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'S' into DIASS, using the same window rules and the same cap.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            If CONCEPTOS("DIASS").Capturado() = True Then

                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                DiasNomina = gdtFALTAS.Select(Filtro).Length

                ' The cap is tested after counting, so it limits only the stored value and not the
                ' rows that were selected.
                If TRABAJADOR.ClaveTipoNomina.Trim() = "1" And DiasNomina > 6 Then DiasNomina = 6

                CONCEPTOS("DIASS").Cap1 = DiasNomina
                CONCEPTOS("DIASS").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the five gdtFALTAS-based concepts into DAUS. It has no captured check, so any manual
    ''' DAUS value is overwritten whenever PagoVigencia is "NO". It must run after DIASF, DIASO,
    ''' DIASP, DIASR and DIASS are set.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                ' For example, DIASF 1, DIASO 0, DIASP 2, DIASR 0 and DIASS 1 give a DAUS of 4.
                ' These sums leave out DINCAP, DIASM and DIAST, which c_DNOM later adds when it
                ' rebuilds DAUS.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total

            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'C' in gdtAUSENTISMOSc into DIASC. There is no cap, and only Total is
    ''' written, so Cap1 stays at whatever value it had.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            If CONCEPTOS("DIASC").Capturado() = True Then

                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                ' gdtAUSENTISMOSc uses the same cve146 and fha194 columns as gdtFALTAS, which is
                ' why the filter has the same shape.
                DiasNomina = gdtAUSENTISMOSc.Select(Filtro).Length

                ' c_DNOM subtracts this Total, together with DVAC, from the worked days.
                CONCEPTOS("DIASC").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'D' in gdtAUSENTISMOSc into DDESC's Total, with no cap. c_DNOM does not
    ''' read DDESC.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            If CONCEPTOS("DDESC").Capturado() = True Then

                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                DiasNomina = gdtAUSENTISMOSc.Select(Filtro).Length

                ' Only Total is written, so a non-captured DDESC keeps its earlier Cap1.
                CONCEPTOS("DDESC").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'X' in gdtAUSENTISMOSc into DIASX's Total, using the shared absence
    ''' window and no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            If CONCEPTOS("DIASX").Capturado() = True Then

                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1

            ElseIf gPARAMS02.PagoVigencia = "NO" Then

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                Filtro = "(cve146='" & TRABAJADOR.Clave.Trim() & "') and (fha194>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                DiasNomina = gdtAUSENTISMOSc.Select(Filtro).Length

                ' As with DDESC, Cap1 is left untouched.
                CONCEPTOS("DIASX").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts vacation rows with CLAVE_AUSENTISMO 'V' in gdtVACACIONES into DVAC's Total. Unlike
    ''' the other counters, it runs whatever PagoVigencia holds, and it uses TipoCorteVacaciones for
    ''' the window.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim DiasNomina As Integer = 0

            If CONCEPTOS("DVAC").Capturado() = True Then

                CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1

            Else

                Dim FechaInicial As Date
                Dim FechaFinal As Date
                Dim Filtro As String

                ' "A" picks the cut-off dates, and any other value picks the period dates.
                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    FechaInicial = PERIODO.FechaCorteInicial
                    FechaFinal = PERIODO.FechaCorteFinal
                Else
                    FechaInicial = PERIODO.FechaInicial
                    FechaFinal = PERIODO.FechaFinal
                End If
                'SI EL TRABAJADOR ES DE MOVIMIENTO
                If TRABAJADOR.FechaUltimoMov >= FechaInicial And TRABAJADOR.FechaUltimoMov <= FechaFinal Then FechaInicial = TRABAJADOR.FechaUltimoMov

                ' Uses the same inclusive dd/MM/yyyy bounds as the incapacity filter, with one row
                ' per vacation day.
                Filtro = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim() & "') and (FECHA>='" & Format(FechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(FechaFinal, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
                DiasNomina = gdtVACACIONES.Select(Filtro).Length

                ' c_DIAS_DiasVacaciones also writes DVAC's Total, so whichever of the two methods
                ' runs last decides the value.
                CONCEPTOS("DVAC").Total = DiasNomina

            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives payable days (DNOM) by trying four cases in order: captured DNOM, captured DVIG,
    ''' PagoVigencia "SI", and otherwise a rebuild from worked days minus paid leave and absences.
    ''' Every case ends with DNOM clamped at zero.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasVigentes As Double = 0
        Dim DiasAusentismos As Double = 0
        Dim aDiasNomina As Double = 0
        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS

            ' A captured DNOM wins, and DVIG mirrors it so both concepts agree.
            If CONCEPTOS("DNOM").Capturado() = True Then
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Cap1

                ' Copies Cap1 rather than Total, so DVIG gets the captured value even when DNOM's
                ' Total held something else.
                CONCEPTOS("DVIG").Total = CONCEPTOS("DNOM").Cap1
            ElseIf CONCEPTOS("DVIG").Capturado() = True Then
                ' A captured DVIG supplies DNOM directly. This branch reads DVIG's Total, not its
                ' Cap1.
                CONCEPTOS("DNOM").Total = CONCEPTOS("DVIG").Total
            ElseIf gPARAMS02.PagoVigencia = "SI" Then
                'Se usa DIASTRAB en DNOM
                CONCEPTOS("DNOM").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DVAC").Total
                ' In this branch DiasVigentes and DiasAusentismos are still 0, so the next line
                ' works out to DiasTrabajados - DVAC + SEPD. For example, 15 - 3 + 0 = 12.
                aDiasNomina = CONCEPTOS("DNOM").Total
                ' SEPD is added on top of the worked days minus vacation.
                CONCEPTOS("DNOM").Total = aDiasNomina - (DiasVigentes + DiasAusentismos) + CONCEPTOS("SEPD").Total
            Else
                ' For example, DiasTrabajados 15 plus SEPD 0 gives 15. Subtracting DVAC 2 and
                ' DIASC 1 leaves 12, and subtracting a DAUS of 3 then leaves 9.
                aDiasNomina = TRABAJADOR.DiasTrabajados + CONCEPTOS("SEPD").Total
                DiasVigentes = (CONCEPTOS("DVAC").Total + CONCEPTOS("DIASC").Total)
                ' & dias de ausentismo
                DiasAusentismos = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                '-dias vigentes
                CONCEPTOS("DNOM").Total = aDiasNomina - DiasVigentes
                ' Clamps before the absences are subtracted. A worker with 2 worked days and 5
                ' days of paid leave drops to 0 here instead of -3, and the final clamp covers the
                ' later subtraction.
                If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
                ' Copies each absence Total into Cap1, so Cap1 reflects the value actually used.
                ' This includes concepts whose Total was set without Cap1.
                CONCEPTOS("DIASF").Cap1 = CONCEPTOS("DIASF").Total
                CONCEPTOS("DINCAP").Cap1 = CONCEPTOS("DINCAP").Total
                CONCEPTOS("DIASM").Cap1 = CONCEPTOS("DIASM").Total
                CONCEPTOS("DIAST").Cap1 = CONCEPTOS("DIAST").Total
                CONCEPTOS("DIASO").Cap1 = CONCEPTOS("DIASO").Total
                CONCEPTOS("DIASP").Cap1 = CONCEPTOS("DIASP").Total
                CONCEPTOS("DIASR").Cap1 = CONCEPTOS("DIASR").Total
                CONCEPTOS("DIASS").Cap1 = CONCEPTOS("DIASS").Total


                ' Rebuilds DAUS over eight concepts, adding DINCAP, DIASM and DIAST to the five
                ' that c_DAUS sums. This overwrites whatever c_DAUS stored.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DINCAP").Cap1 + CONCEPTOS("DIASM").Cap1 + CONCEPTOS("DIAST").Cap1 + CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1

                CONCEPTOS("DAUS").Total = CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total


                ' Subtracts all absences from the days that remain after paid leave.
                CONCEPTOS("DNOM").Total = CONCEPTOS("DNOM").Total - CONCEPTOS("DAUS").Total
            End If
            ' Applies to every branch, so DNOM is never negative. A captured negative value is
            ' also turned into 0.
            If CONCEPTOS("DNOM").Total < 0 Then CONCEPTOS("DNOM").Total = 0
        Catch ex As Exception
            ' The worker key is added to the message to show which worker failed.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & TRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds the totals of the listed perception concepts into concept 49, then carries that sum
    ''' into EX49. It reads DNOM and DPEND, so c_DNOM must run first.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim DiasCalculo As Integer
        Dim PrevisionSocial As Double

        Try
            CONCEPTOS = mCONCEPTOS
            ' The sum of two Doubles is stored in an Integer. Under Option Strict Off this
            ' converts implicitly and rounds any fractional day count.
            DiasCalculo = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total

            'Limite de Prevision Social/////////////////////////
            PrevisionSocial = Decimal.Truncate(CDbl(IIf(CONCEPTOS("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * DiasCalculo)

            Dim CONCEPTO As CLS_CONCEPTO
            Dim aClave As String

            'Totalizacion de Prevision Social
            For Each CONCEPTO In mCONCEPTOS
                ' The leading and trailing commas make the key match a whole list entry. With a list
                ' such as "12,15,", key 15 is found because ",15," occurs in ",12,15,". InStr is a
                ' plain substring search, so every entry in ConceptosPrevisionSocial must end in a
                ' comma, including the last one.
                aClave = CONCEPTO.Clave.Trim() & ","
                ' Spaces are stripped from the parameter first, so "12, 15," behaves like
                ' "12,15,". Only concepts whose trimmed TipoConcepto is "P" add their Total.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & aClave) > 0 And CONCEPTO.TipoConcepto.Trim() = "P" Then
                    ' Adds to whatever Total concept 49 already holds. Nothing here resets it, so
                    ' its starting value is part of the sum.
                    CONCEPTOS("49").Total += CONCEPTO.Total
                End If
            Next

            ' EX49 also accumulates onto its existing Total. For example, an EX49 of 100 and a 49
            ' of 250 give 350.
            CONCEPTOS("EX49").Total += CONCEPTOS("49").Total
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets DVAC from the worker's precomputed DiasVacaciones unless a value was captured. Zero or
    ''' negative values never overwrite DVAC's Total, so an earlier count from c_DVAC survives in
    ''' those cases.
    ''' </summary>
    Public Function c_DIAS_DiasVacaciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim lDiasCalculados As Integer
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DVAC").Capturado() = True Then
                ' A captured Cap1 of 0 is ignored, which leaves DVAC's Total unchanged instead of
                ' zeroing it.
                If CONCEPTOS("DVAC").Cap1 <> 0 Then
                    CONCEPTOS("DVAC").Total = CONCEPTOS("DVAC").Cap1
                End If
            Else
                lDiasCalculados = TRABAJADOR.DiasVacaciones
                ' For example, 5 vacation days set the Total to 5, while 0 days leave any earlier
                ' Total as it was.
                If lDiasCalculados > 0 Then
                    CONCEPTOS("DVAC").Total = lDiasCalculados
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

End Class
