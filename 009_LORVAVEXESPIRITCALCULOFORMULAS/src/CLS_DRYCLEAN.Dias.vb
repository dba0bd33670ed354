' Members of a partial class that fill day-count payroll concepts for one worker in one period by
' counting incapacity, absence, permit, rest and vacation rows. Each method takes the worker, the
' period and the shared concept collection, and works only by writing Cap1, Cap2 or Total on named
' entries of that collection. No method assigns its Object result, so callers get Nothing. A
' concept flagged as captured keeps its manual Cap1 as Total; otherwise the method counts the
' worker's rows in a preloaded global DataTable inside a date window chosen from gPARAMS02
' settings. DAUS only adds up other concepts, so it has to run after those are filled for the same
' worker.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO

#Region "Tiempo por Ausentismos"
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Conceptos
            Dim valor As Integer = 0

            ' A captured concept copies Cap1 into Total and skips the count, so a manual entry
            ' overrides the table data.
            If CONCEPTOS("DINCAP").Capturado = True Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                ' When PagoVigencia is anything other than NO, neither Cap1 nor Total is written,
                ' so the concept keeps whatever values it held before the call.
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteIncapacidades A selects the period's cut-off dates; any other
                    ' value, blank included, falls back to the period's own start and end dates.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    ' A last movement date inside the window, both ends inclusive, moves the start
                    ' up to that date, so earlier days are not counted; a date outside the window
                    ' leaves it unchanged. Example: in a fourteen-day window with the last
                    ' movement on its fifth day, only the last ten days are counted.
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    ' The result is a count of matching rows, not a sum of any day column. The
                    ' trimmed worker key is placed between quotes, and both bounds are written as
                    ' dd/MM/yyyy text.
                    Criterio = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fini, "dd/MM/yyyy") & "' and FECHA<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='I')"
                    ' Select returns the matching rows and Length is their count, which is 0 when
                    ' nothing matches.
                    valor = gdtINCAPACIDADES.Select(Criterio).Length
                    ' For periods whose category starts with S, a count of six or more is set to
                    ' seven: 5 stays 5, 6 becomes 7 and 9 becomes 7. The other concepts instead
                    ' cap at six and only above six. Here the category is trimmed before its first
                    ' character is taken.
                    If Mid(PERIODO.Categoria.Trim, 1, 1) = "S" And valor >= 6 Then
                        valor = 7
                    End If
                    ' Cap1 is overwritten with the computed count as well as Total.
                    CONCEPTOS("DINCAP").Cap1 = valor
                    CONCEPTOS("DINCAP").Total = valor
                End If
            End If
        Catch ex As Exception
            ' Any exception, such as an invalid filter expression from Select, is shown in a
            ' message box prefixed with the method name and then swallowed, so the run goes on
            ' with the concept unchanged.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as DINCAP, but it counts type M rows of gdtINCAPACIDADES and caps at six instead
    ''' of raising to seven.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            'Conceptos
            Dim valor As Integer = 0
            If CONCEPTOS("DIASM").Capturado = True Then
                CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    Criterio = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fini, "dd/MM/yyyy") & "' and FECHA<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='M')"
                    valor = gdtINCAPACIDADES.Select(Criterio).Length
                    ' Category S clamps the count to six: 8 becomes 6 and 6 stays 6. The category
                    ' is not trimmed here, so a leading space would make the test fail.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And valor > 6 Then
                        valor = 6
                    End If
                    CONCEPTOS("DIASM").Cap1 = valor
                    CONCEPTOS("DIASM").Total = valor

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow, counting type T rows of gdtINCAPACIDADES, with the six-day cap for category S.
    ''' </summary>
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            'Conceptos
            Dim valor As Integer = 0

            If CONCEPTOS("DIAST").Capturado = True Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    Criterio = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fini, "dd/MM/yyyy") & "' and FECHA<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='T')"
                    valor = gdtINCAPACIDADES.Select(Criterio).Length
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And valor > 6 Then
                        valor = 6
                    End If
                    ' Zero matches give 0, which is written to both Cap1 and Total and replaces
                    ' any earlier value.
                    CONCEPTOS("DIAST").Cap1 = valor
                    CONCEPTOS("DIAST").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type O rows for the worker in gdtFALTAS, whose filter uses cve146 for the worker key
    ''' and fha194 for the date; the window follows the absence setting rather than the incapacity
    ''' one.
    ''' </summary>
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Conceptos
            Dim valor As Integer = 0

            If CONCEPTOS("DIASO").Capturado = True Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    ' TipoCorteAusentismo, not TipoCorteIncapacidades, chooses between cut-off and
                    ' period dates for every concept read from gdtFALTAS or gdtAUSENTISMOSc.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    Criterio = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='O')"
                    valor = gdtFALTAS.Select(Criterio).Length
                    ' With category S, seven or more matches are clamped to six.
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And valor > 6 Then
                        valor = 6
                    End If
                    ' Cap1 is written too, and DAUS later adds it into its own Cap1.
                    CONCEPTOS("DIASO").Cap1 = valor
                    CONCEPTOS("DIASO").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same gdtFALTAS count for type P rows, including the six-day cap for category S; DAUS sums
    ''' both its Cap1 and its Total.
    ''' </summary>
    Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Conceptos
            Dim valor As Integer = 0

            If CONCEPTOS("DIASP").Capturado = True Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    Criterio = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='P')"
                    valor = gdtFALTAS.Select(Criterio).Length
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And valor > 6 Then
                        valor = 6
                    End If
                    CONCEPTOS("DIASP").Cap1 = valor
                    CONCEPTOS("DIASP").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type R rows of gdtFALTAS the same way, with one day per matching row and the six-day
    ''' cap for category S.
    ''' </summary>
    Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Conceptos
            Dim valor As Integer = 0

            If CONCEPTOS("DIASR").Capturado = True Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    Criterio = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='R')"
                    valor = gdtFALTAS.Select(Criterio).Length
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And valor > 6 Then
                        valor = 6
                    End If
                    CONCEPTOS("DIASR").Cap1 = valor
                    CONCEPTOS("DIASR").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type S rows of gdtFALTAS; this tipo letter is unrelated to the category test, which
    ''' looks only at PERIODO.Categoria.
    ''' </summary>
    Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Conceptos
            Dim valor As Integer = 0

            If CONCEPTOS("DIASS").Capturado = True Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    Criterio = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='S')"
                    valor = gdtFALTAS.Select(Criterio).Length
                    If Mid(PERIODO.Categoria, 1, 1) = "S" And valor > 6 Then
                        valor = 6
                    End If
                    CONCEPTOS("DIASS").Cap1 = valor
                    CONCEPTOS("DIASS").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives DAUS as the sum of six other concepts and runs no table query, so DIASF, DIASO,
    ''' DIASP, DIASR, DIASS and DIASJ must already hold this worker's values when it runs.
    ''' </summary>
    Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            ' With PagoVigencia other than NO the sum is skipped and DAUS is left as it was; there
            ' is no Capturado check, so a captured DAUS is overwritten.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    fini = PERIODO.FechaCorteInicial
                    ffin = PERIODO.FechaCorteFinal
                Else
                    fini = PERIODO.FechaInicial
                    ffin = PERIODO.FechaFinal
                End If
                If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                    fini = TRABAJADOR.FechaUltimoMov
                End If
                'Conceptos
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1 + CONCEPTOS("DIASJ").Cap1
                ' Cap1 and Total are summed separately, so a component whose Cap1 and Total differ
                ' makes the two DAUS values differ. Example: DIASO 2, DIASP 1, DIASS 3 and the
                ' rest 0 give 6 in both. DIASC, DDESC, DIASX, DVAC and the incapacity concepts are
                ' not part of the sum.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total + CONCEPTOS("DIASJ").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
#End Region

#Region "Dias Adicionales/ Deduccion"

    ''' <summary>
    ''' Counts type C rows in gdtAUSENTISMOSc through the cve146 and fha194 columns. Unlike the
    ''' absence concepts, it writes only Total and leaves Cap1 untouched.
    ''' </summary>
    Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'Conceptos
            Dim valor As Integer = 0
            If CONCEPTOS("DIASC").Capturado = True Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    Criterio = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='C')"
                    ' No clamp applies for category S here, so a count of 9 stays 9.
                    valor = gdtAUSENTISMOSc.Select(Criterio).Length
                    CONCEPTOS("DIASC").Total = valor

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts type D rows in gdtAUSENTISMOSc the same way as DIASC, writing only Total and applying
    ''' no category cap.
    ''' </summary>
    Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            'Conceptos
            Dim valor As Integer = 0


            If CONCEPTOS("DDESC").Capturado = True Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    Criterio = "(cve146='" & TRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fini, "dd/MM/yyyy") & "' and fha194<='" & Format(ffin, "dd/MM/yyyy") & "') and (tipo ='D')"
                    valor = gdtAUSENTISMOSc.Select(Criterio).Length
                    CONCEPTOS("DDESC").Total = valor

                End If

            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DIASX with the number of the worker's rows in gdtDESCANSOSANTI whose CLAVE_AUSENTISMO
    ''' is X.
    ''' </summary>
    Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            'Conceptos
            Dim valor As Integer = 0


            If CONCEPTOS("DIASX").Capturado = True Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            Else
                Dim Criterio As String = ""
                Dim fini As Date
                Dim ffin As Date
                If gPARAMS02.PagoVigencia = "NO" Then
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        fini = PERIODO.FechaCorteInicial
                        ffin = PERIODO.FechaCorteFinal
                    Else
                        fini = PERIODO.FechaInicial
                        ffin = PERIODO.FechaFinal
                    End If
                    If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                        fini = TRABAJADOR.FechaUltimoMov
                    End If
                    ' The filter has no date condition, so the count does not depend on the period
                    ' window; all of the worker's X rows held by the table are counted.
                    Criterio = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"
                    valor = gdtDESCANSOSANTI.Select(Criterio).Length
                    ' Only Total is set, and no category cap applies.
                    CONCEPTOS("DIASX").Total = valor
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fills DVAC from two tables with no Capturado check and no PagoVigencia gate, so every call
    ''' overwrites Cap1, Cap2 and Total.
    ''' </summary>
    Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            'dias de vacaciones

            Dim dias_vac As Integer = 0
            Dim dias_vace As Integer = 0
            Dim Criterio As String
            Dim Criterio2 As String
            Dim fini As Date
            Dim ffin As Date
            ' The window follows TipoCorteVacaciones, with the same A-versus-other rule and the
            ' same last-movement adjustment used by the other concepts.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                fini = PERIODO.FechaCorteInicial
                ffin = PERIODO.FechaCorteFinal
            Else
                fini = PERIODO.FechaInicial
                ffin = PERIODO.FechaFinal
            End If
            If TRABAJADOR.FechaUltimoMov >= fini And TRABAJADOR.FechaUltimoMov <= ffin Then
                fini = TRABAJADOR.FechaUltimoMov
            End If
            Criterio = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "') and (fecha >= '" & Format(fini, "dd/MM/yyyy") & "' and fecha <='" & Format(ffin, "dd/MM/yyyy") & "') and (CLAVE_AUSENTISMO ='V')"
            dias_vac = gdtVACACIONES.Select(Criterio).Length
            ' The second count reads gdtVACACIONESANTI with no date filter, so every V row the
            ' table holds for the worker goes into Cap2.
            Criterio2 = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='V')"
            dias_vace = gdtVACACIONESANTI.Select(Criterio2).Length
            'Tiempo adicional por vacaciones
            CONCEPTOS("DVAC").Cap1 = dias_vac
            CONCEPTOS("DVAC").Cap2 = dias_vace
            ' Total is the sum of both counts. For example, 4 rows in the window plus 3 rows in
            ' gdtVACACIONESANTI give Cap1 4, Cap2 3 and Total 7; no category cap applies.
            CONCEPTOS("DVAC").Total = dias_vac + dias_vace
        Catch ex As Exception
            ' All three assignments come after both counts, so if either Select fails, none of
            ' them is written before the message is shown.
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function

#End Region
End Class
