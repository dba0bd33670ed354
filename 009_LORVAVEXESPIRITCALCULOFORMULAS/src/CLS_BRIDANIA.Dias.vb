' Computes per-worker day counts for absence, leave and incapacity concepts of one payroll period.
' Each method writes into one named entry of the concept collection it receives. Most methods
' share one pattern. If the entry was captured by hand, its Cap1 is copied into Total. Otherwise,
' when gPARAMS02.PagoVigencia is "NO", the method picks a date window (cut-off dates or period
' dates), raises the window start to the worker's FechaUltimoMov when that date falls inside, and
' counts the matching rows in a shared global DataTable. DAUS adds five of these entries, so it
' depends on them having run first. Errors are caught and shown in a message box, not raised.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.ACCION
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO

#Region "Ausentismos"
    ''' <summary>
    ''' Counts rows with tipo 'F' in gdtFALTAS for this worker inside the window and stores the
    ''' count in both Cap1 and Total of DIASF. When the entry is not captured and PagoVigencia is
    ''' anything other than "NO", neither field is written, so both keep the values they held before
    ''' the call.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The With blocks are nested so that leading-dot references such as .FechaInicial
            ' resolve against mPERIODO, the innermost block, and not against the worker or the
            ' concept collection.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        ' Capturado marks a value entered by hand. In that case the manual Cap1 is
                        ' kept and copied into Total, and no table is queried at all.
                        If Not mCONCEPTOS.Item("DIASF").Capturado Then
                            ' Only the exact value "NO" runs the count. With any other value this
                            ' method leaves DIASF untouched.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ' TipoCorteAusentismo "A" selects the period's cut-off dates;
                                    ' any other value, including an empty one, falls to the
                                    ' period's own start and end dates.
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' The window start was first raised to FechaUltimoMov when that
                                ' date lies inside the window, bounds included. For example, a
                                ' window of 01/03 to 15/03 with FechaUltimoMov 10/03 becomes 10/03
                                ' to 15/03, so rows dated 01/03 to 09/03 are not counted. The
                                ' filter matches the trimmed worker key against cve146, fha194
                                ' against the two bounds written as dd/MM/yyyy text, and tipo 'F'.
                                ' The count of matching rows is the result.
                                lCantidad = gdtFALTAS.Select(lCondicion).Length
                                ' Cap1 is written as well as Total so that DAUS, which also sums
                                ' the Cap1 values of its five sources, sees the computed count and
                                ' not a stale one.
                                mCONCEPTOS.Item("DIASF").Cap1 = lCantidad
                                mCONCEPTOS.Item("DIASF").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On any exception the message names this method. The function then ends without a
            ' value, and DIASF keeps whatever was assigned before the failure.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'PP' in gdtAUSENTISMOSc for this worker and stores the count in Cap1
    ''' and Total of DPXP. Unlike the gdtFALTAS-based methods, there is no PagoVigencia condition
    ''' here, so an uncaptured DPXP is recalculated on every call whatever that parameter holds.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DPXP").Capturado Then
                            'Definimos las fechas de los ausentismos
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                ' The window choice follows TipoCorteAusentismo, the same
                                ' parameter used by the gdtFALTAS counts, so both kinds of absence
                                ' are counted over the same dates.
                                lFechaInicial = .FechaCorteInicial
                                lFechaFinal = .FechaCorteFinal
                            Else
                                lFechaInicial = .FechaInicial
                                lFechaFinal = .FechaFinal
                            End If
                            'Validamos si el baja esta entre las fechas del periodo
                            If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                            'Definimos la condición del filtro
                            lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            ' gdtAUSENTISMOSc is filtered with the same column names, cve146 and
                            ' fha194, as gdtFALTAS, so the same filter shape works on both tables;
                            ' only the table and the tipo value change.
                            lCantidad = gdtAUSENTISMOSc.Select(lCondicion).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = lCantidad
                            mCONCEPTOS.Item("DPXP").Total = lCantidad
                        Else
                            ' A captured DPXP keeps its manual Cap1 as the Total, exactly as in
                            ' the other methods.
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of gdtINCAPACIDADES with tipo 'I' and clasificacion 'E' for this worker into
    ''' Cap1 and Total of DINCAP. It differs from the absence counts in three ways: the window
    ''' follows TipoCorteIncapacidades instead of TipoCorteAusentismo, the key and date columns are
    ''' CLAVE_TRABAJADOR and FECHA, and a second filter on clasificacion applies.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DINCAP").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    ' TipoCorteIncapacidades is independent of
                                    ' TipoCorteAusentismo. Incapacity counts can therefore use the
                                    ' cut-off window while absence counts use the period dates, or
                                    ' the reverse.
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                ' The equality test on clasificacion means DINCAP ('E'), DIASM
                                ' ('M') and DIAST ('T') count disjoint subsets of the same rows. A
                                ' row with any other clasificacion adds to none of them.
                                lCantidad = gdtINCAPACIDADES.Select(lCondicion).Length
                                mCONCEPTOS.Item("DINCAP").Cap1 = lCantidad
                                mCONCEPTOS.Item("DINCAP").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' On failure the message is shown and DINCAP keeps its earlier values; nothing is
            ' reset to zero.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as DINCAP over gdtINCAPACIDADES, with the same window rule from
    ''' TipoCorteIncapacidades, but restricted to clasificacion 'M' and written to Cap1 and Total of
    ''' DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DIASM").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                lCantidad = gdtINCAPACIDADES.Select(lCondicion).Length
                                mCONCEPTOS.Item("DIASM").Cap1 = lCantidad
                                mCONCEPTOS.Item("DIASM").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same counting as DINCAP over gdtINCAPACIDADES, restricted to clasificacion 'T' and written
    ''' to Cap1 and Total of DIAST. The PagoVigencia and Capturado rules are the same as in the
    ''' other incapacity methods.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DIAST").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                ' tipo 'I' is required together with clasificacion 'T'. A row with
                                ' clasificacion 'T' but another tipo is not counted.
                                lCantidad = gdtINCAPACIDADES.Select(lCondicion).Length
                                mCONCEPTOS.Item("DIAST").Cap1 = lCantidad
                                mCONCEPTOS.Item("DIAST").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'O' in gdtFALTAS into Cap1 and Total of DIASO, following the same
    ''' window, clamp, capture and PagoVigencia rules as DIASF. DIASO is one of the five sources
    ''' summed by DAUS.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DIASO").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                                ' Each row of gdtFALTAS carries one tipo. A row therefore adds to
                                ' at most one of DIASF, DIASO, DIASP, DIASR and DIASS, and DAUS,
                                ' which adds all five, counts it once.
                                lCantidad = gdtFALTAS.Select(lCondicion).Length
                                mCONCEPTOS.Item("DIASO").Cap1 = lCantidad
                                mCONCEPTOS.Item("DIASO").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'P' in gdtFALTAS into Cap1 and Total of DIASP, using the same rules as
    ''' DIASF. DIASP is another DAUS source.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DIASP").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                                ' Example: three 'P' rows dated inside the window and one dated
                                ' before the clamped start give lCantidad 3, so DIASP Cap1 and
                                ' Total both become 3.
                                lCantidad = gdtFALTAS.Select(lCondicion).Length
                                mCONCEPTOS.Item("DIASP").Cap1 = lCantidad
                                mCONCEPTOS.Item("DIASP").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'R' in gdtFALTAS into Cap1 and Total of DIASR, using the same rules as
    ''' DIASF. The count of 'R' rows also feeds DAUS.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DIASR").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                                ' Each matching row adds one to the count, regardless of any other
                                ' column in the row.
                                lCantidad = gdtFALTAS.Select(lCondicion).Length
                                mCONCEPTOS.Item("DIASR").Cap1 = lCantidad
                                mCONCEPTOS.Item("DIASR").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'S' in gdtFALTAS into Cap1 and Total of DIASS, the last of the five
    ''' DAUS sources. It uses the same rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DIASS").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                                lCantidad = gdtFALTAS.Select(lCondicion).Length
                                mCONCEPTOS.Item("DIASS").Cap1 = lCantidad
                                mCONCEPTOS.Item("DIASS").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' Because each method has its own Try block, a failure here does not stop the caller
            ' from running the next concept method.
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds DIASF, DIASO, DIASP, DIASR and DIASS into DAUS, with Cap1 and Total summed separately.
    ''' No table is queried here, so those five methods must run earlier in the same calculation, or
    ''' stale values are summed. Nothing is written unless PagoVigencia is "NO", and DAUS itself has
    ''' no Capturado check.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        If gPARAMS02.PagoVigencia = "NO" Then
                            'Definimos las fechas de los ausentismos
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                lFechaInicial = .FechaCorteInicial
                                lFechaFinal = .FechaCorteFinal
                            Else
                                lFechaInicial = .FechaInicial
                                lFechaFinal = .FechaFinal
                            End If
                            'Validamos si el baja esta entre las fechas del periodo
                            If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                            ' Once each source has run with PagoVigencia "NO", its Total equals
                            ' its Cap1, either computed or copied, so the two sums match. For
                            ' example, DIASF 2, DIASR 1 and the rest 0 give DAUS Cap1 3 and Total
                            ' 3. The sums differ only when a source was not run or failed partway.
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo_ausentismo 'PE' from the worker's own table returned by
    ''' GetAusentismos, not from a global table. The window is always the period's FechaInicial to
    ''' FechaFinal. There is no cut-off choice, no FechaUltimoMov clamp, no Capturado check and no
    ''' PagoVigencia condition, and only Total is written.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim lDatos As System.Data.DataTable
                        Dim lCondicion As String
                        Dim lCantidad As Integer

                        lDatos = mTRABAJADOR.GetAusentismos
                        ' If GetAusentismos returns Nothing, lCantidad keeps the Integer default
                        ' of 0, so DPE Total is set to 0 and not left unchanged.
                        If Not lDatos Is Nothing Then
                            ' This filter writes dates as #...# literals in MM/dd/yyyy order, the
                            ' DataTable expression form for date values, and uses the columns
                            ' fecha_ausentismo and tipo_ausentismo. The other methods compare
                            ' against quoted dd/MM/yyyy text instead.
                            lCondicion = "(fecha_ausentismo>=#" & Format(.FechaInicial, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('PE'))"
                            lCantidad = lDatos.Select(lCondicion).Length
                        End If
                        mCONCEPTOS.Item("DPE").Total = lCantidad
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'C' in gdtAUSENTISMOSc into DIASC. Unlike DIASF and the incapacity
    ''' methods, the computed count goes only to Total, and Cap1 keeps whatever value it already
    ''' had.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DIASC").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                                lCantidad = gdtAUSENTISMOSc.Select(lCondicion).Length
                                ' Only Total is assigned here, so a later reader of DIASC Cap1
                                ' does not see this computed count.
                                mCONCEPTOS.Item("DIASC").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'D' in gdtAUSENTISMOSc into DDESC. As with DIASC, a computed count is
    ''' written only to Total, while a captured entry still has its Cap1 copied into Total.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DDESC").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                                ' The window is the one chosen by TipoCorteAusentismo and clamped
                                ' by FechaUltimoMov. For example, FechaUltimoMov before the window
                                ' start leaves the whole window in use.
                                lCantidad = gdtAUSENTISMOSc.Select(lCondicion).Length
                                mCONCEPTOS.Item("DDESC").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows with tipo 'X' in gdtAUSENTISMOSc into DIASX, using the same rules as DDESC. The
    ''' computed count goes only to Total; a captured entry copies its Cap1 into Total.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Obtenemos las faltas
                        Dim lCondicion As String
                        Dim lFechaInicial As Date
                        Dim lFechaFinal As Date

                        Dim lCantidad As Integer = 0
                        If Not mCONCEPTOS.Item("DIASX").Capturado Then
                            If gPARAMS02.PagoVigencia = "NO" Then
                                'Definimos las fechas de los ausentismos
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    lFechaInicial = .FechaCorteInicial
                                    lFechaFinal = .FechaCorteFinal
                                Else
                                    lFechaInicial = .FechaInicial
                                    lFechaFinal = .FechaFinal
                                End If
                                'Validamos si el baja esta entre las fechas del periodo
                                If mTRABAJADOR.FechaUltimoMov >= lFechaInicial And mTRABAJADOR.FechaUltimoMov <= lFechaFinal Then lFechaInicial = mTRABAJADOR.FechaUltimoMov
                                'Definimos la condición del filtro
                                lCondicion = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(lFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(lFechaFinal, "dd/MM/yyyy") & "') and (tipo ='X')"
                                ' 'X' rows sit in the same table as 'PP', 'C' and 'D' rows, and
                                ' the tipo equality keeps each row in only one of these four
                                ' counts.
                                lCantidad = gdtAUSENTISMOSc.Select(lCondicion).Length
                                mCONCEPTOS.Item("DIASX").Total = lCantidad
                            End If
                        Else
                            mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("DIASX").Cap1
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message prefix names this method so that a failure can be told apart from the
            ' identical handlers in the other methods.
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function

#End Region

End Class
