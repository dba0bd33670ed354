' Computes day counts for absence, leave and incapacity concepts of one worker in one pay period,
' and writes them into that worker's concept collection. Most methods follow one path. A
' hand-captured concept just copies its Cap1 into Total. Otherwise the method picks a date window
' from the period, moves its start to the worker's last movement date when that date falls inside,
' counts matching rows in a DataTable, may cap the count, and stores it. None of the methods has a
' Return statement, so results travel only through the CONCEPTOS entries. The DAUS total sums five
' of these concepts, so it must run after them.
Partial Public Class CLS_CRYSTAL_TORTANOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows of type 'PP' in gdtAUSENTISMOSc for this worker. Unlike most of its siblings it
    ''' has no PagoVigencia check, so it recomputes whenever the concept is not captured.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' Stays 0 when no row matches, so an empty table or an empty window stores a count of
            ' zero rather than leaving old values.
            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            ' A captured concept skips the lookup entirely. Its hand-entered Cap1 is taken as the
            ' result and Total is synced to it.
            If CONCEPTOS("DPXP").Capturado Then
                CONCEPTOS("DPXP").Total = CONCEPTOS("DPXP").Cap1
            Else
                ' "A" selects the period's cut dates instead of its own start and end dates. Any
                ' other value falls through to the period dates.
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                ' Worked example: a window of 01/03 to 15/03 and a last movement on 10/03 becomes
                ' 10/03 to 15/03, so days before the movement are not counted. A movement date
                ' outside the window leaves the window as it was. Both ends are inclusive.
                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                ' The filter matches the worker's trimmed key, a closed date range whose bounds
                ' are written as dd/MM/yyyy text, and the type code. The key is concatenated as
                ' is, so a single quote inside it makes Select throw, and the Catch below handles
                ' that.
                Dim sSQLAsis As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(fha194>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and fha194<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='PP')" 'BUSCA LOS ASISTENCIA

                ' Each matching row counts as one day. Two rows on the same date therefore count
                ' as two.
                Value = gdtAUSENTISMOSc.Select(sSQLAsis).Length
                CONCEPTOS("DPXP").Cap1 = Value
                ' Cap1 is overwritten with the computed count as well, so after this path Cap1 and
                ' Total hold the same number.
                CONCEPTOS("DPXP").Total = Value
            End If

        Catch ex As Exception
            ' Errors are shown in a message box and swallowed. Any concept fields written before
            ' the failure keep their new values, and the caller carries on.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts incapacity rows of classification 'E' in gdtINCAPACIDADES, whose columns are
    ''' CLAVE_TRABAJADOR and FECHA instead of cve146 and fha194. It computes only when the concept
    ''' is not captured and PagoVigencia is exactly "NO".
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                ' Incapacities use their own setting, TipoCorteIncapacidades. Their window can
                ' therefore differ from the one the ausentismo concepts use for the same period.
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                ' Both tipo 'I' and the classification letter must match. The three incapacity
                ' methods differ only in that letter (E, M, T) and in the concept key.
                Dim sSQLAsis As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(FECHA>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and FECHA<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='I') and (clasificacion = 'E')" 'BUSCA LOS ASISTENCIA
                Value = gdtINCAPACIDADES.Select(sSQLAsis).Length
                ' The count is capped at 6 when the period's Categoria starts with "S". Example: 8
                ' rows found gives 6 stored, while 4 rows gives 4.
                If Mid(PERIODO.Categoria, 1, 1) = "S" And Value > 6 Then
                    Value = 6
                End If

                ' A cap of 15 applies only when all three hold: the Categoria starts with "Q", the
                ' worker's CategoriaFactor is "C", and PagoConfianza is on. Example: 17 rows gives
                ' 15. Other workers in such periods keep the raw count.
                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    If Value > 15 Then
                        Value = 15
                    End If
                End If

                ' Writing Cap1 too means that a later run seeing Capturado false recomputes from
                ' the table instead of reusing this number.
                CONCEPTOS("DINCAP").Cap1 = Value
                CONCEPTOS("DINCAP").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as the 'E' incapacity count, for classification 'M' into DIASM, with
    ''' the same 6-day and 15-day caps.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DIASM").Capturado Then
                CONCEPTOS("DIASM").Total = CONCEPTOS("DIASM").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(FECHA>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and FECHA<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='I') and (clasificacion = 'M')" 'BUSCA LOS ASISTENCIA
                Value = gdtINCAPACIDADES.Select(sSQLAsis).Length
                If Mid(PERIODO.Categoria, 1, 1) = "S" And Value > 6 Then
                    Value = 6
                End If

                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    If Value > 15 Then
                        Value = 15
                    End If
                End If

                CONCEPTOS("DIASM").Cap1 = Value
                CONCEPTOS("DIASM").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            ' Same swallow-and-continue handling as the other counts. A failure before the two
            ' assignments leaves DIASM unchanged.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as the 'E' incapacity count, for classification 'T' into DIAST, with
    ''' the same caps and the same incapacity cut setting.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DIAST").Capturado Then
                CONCEPTOS("DIAST").Total = CONCEPTOS("DIAST").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If

                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(CLAVE_TRABAJADOR='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(FECHA>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and FECHA<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='I') and (clasificacion = 'T')" 'BUSCA LOS ASISTENCIA
                Value = gdtINCAPACIDADES.Select(sSQLAsis).Length
                If Mid(PERIODO.Categoria, 1, 1) = "S" And Value > 6 Then
                    Value = 6
                End If

                If Mid(PERIODO.Categoria, 1, 1) = "Q" And TRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                    If Value > 15 Then
                        Value = 15
                    End If
                End If

                CONCEPTOS("DIAST").Cap1 = Value
                CONCEPTOS("DIAST").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Counts rows of type 'O' in gdtFALTAS for this worker. It uses the ausentismo cut setting and
    ''' is gated on the concept not being captured and on PagoVigencia being "NO".
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DIASO").Capturado Then
                CONCEPTOS("DIASO").Total = CONCEPTOS("DIASO").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(fha194>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and fha194<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='O')" 'BUSCA LOS ASISTENCIA

                ' This reads gdtFALTAS, not gdtAUSENTISMOSc. The two tables share the
                ' cve146/fha194 column names but are separate sources.
                Value = gdtFALTAS.Select(sSQLAsis).Length

                ' Here the cap depends on the worker's payroll type rather than the period
                ' category. A trimmed ClaveTipoNomina of "1" limits the count to 6, so 7 rows
                ' gives 6. Other payroll types are not capped.
                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Value > 6 Then
                    Value = 6
                End If

                ' Both fields are written, so DAUS later sums the same value whether it reads Cap1
                ' or Total.
                CONCEPTOS("DIASO").Cap1 = Value
                CONCEPTOS("DIASO").Total = Value

            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as the 'O' count, for tipo 'P' into DIASP, capped at 6 for payroll
    ''' type "1".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DIASP").Capturado Then
                CONCEPTOS("DIASP").Total = CONCEPTOS("DIASP").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(fha194>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and fha194<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='P')" 'BUSCA LOS ASISTENCIA  

                Value = gdtFALTAS.Select(sSQLAsis).Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Value > 6 Then
                    Value = 6
                End If

                CONCEPTOS("DIASP").Cap1 = Value
                CONCEPTOS("DIASP").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as the 'O' count, for tipo 'R' into DIASR, capped at 6 for payroll
    ''' type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DIASR").Capturado Then
                CONCEPTOS("DIASR").Total = CONCEPTOS("DIASR").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(fha194>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and fha194<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='R')" 'BUSCA LOS ASISTENCIA

                Value = gdtFALTAS.Select(sSQLAsis).Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Value > 6 Then
                    Value = 6
                End If
                CONCEPTOS("DIASR").Cap1 = Value
                CONCEPTOS("DIASR").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as the 'O' count, for tipo 'S' into DIASS, capped at 6 for payroll
    ''' type "1".
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DIASS").Capturado Then
                CONCEPTOS("DIASS").Total = CONCEPTOS("DIASS").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(fha194>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and fha194<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='S')" 'BUSCA LOS ASISTENCIA
                Value = gdtFALTAS.Select(sSQLAsis).Length

                If TRABAJADOR.ClaveTipoNomina.Trim = "1" And Value > 6 Then
                    Value = 6
                End If
                CONCEPTOS("DIASS").Cap1 = Value
                CONCEPTOS("DIASS").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Builds DAUS as the sum of DIASF, DIASO, DIASP, DIASR and DIASS, adding Cap1 values and Total
    ''' values separately. It reads those concepts as they stand, so the counts they depend on must
    ''' be computed first. It does not check DAUS's own Capturado flag.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO


            ' With PagoVigencia other than "NO", DAUS is left exactly as it was before the call.
            If gPARAMS02.PagoVigencia = "NO" Then
                Dim iniFechaPer As Date
                Dim finFechaPer As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                ' Example: DIASF 2, DIASO 0, DIASP 1, DIASR 3 and DIASS 0 give a Cap1 of 6. A
                ' captured source concept contributes its hand-entered Cap1, because its Total was
                ' synced to that value.
                CONCEPTOS("DAUS").Cap1 = CONCEPTOS("DIASF").Cap1 + CONCEPTOS("DIASO").Cap1 + CONCEPTOS("DIASP").Cap1 + CONCEPTOS("DIASR").Cap1 + CONCEPTOS("DIASS").Cap1
                ' This is summed separately from Cap1. It matches the Cap1 sum only while every
                ' source concept holds equal Cap1 and Total.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DIASF").Total + CONCEPTOS("DIASO").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASR").Total + CONCEPTOS("DIASS").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts 'PE' rows in the worker's own ausentismo table. It always uses the period's own
    ''' dates: no cut setting, no last-movement adjustment and no PagoVigencia gate. Unlike the
    ''' others it is not Overridable.
    ''' </summary>
    Public Function c_DPE_DiasPermisoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO
        Dim ausentismos As DataTable
        Dim sFiltro As String
        Dim iDias As Integer = 0

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' A captured DPE keeps its Cap1 as Total, just as in the other counts.
            If CONCEPTOS("DPE").Capturado Then
                CONCEPTOS("DPE").Total = CONCEPTOS("DPE").Cap1
            Else
                ' The table comes from the worker object, so the filter below carries no worker
                ' key.
                ausentismos = TRABAJADOR.GetAusentismos()

                ' When GetAusentismos returns Nothing, iDias stays 0 and Total is still set to 0,
                ' not left as before.
                If Not ausentismos Is Nothing Then
                    ' Unlike the other methods, these bounds are #MM/dd/yyyy# date literals in
                    ' DataTable expression syntax. The columns are fecha_ausentismo and
                    ' tipo_ausentismo, the range is inclusive, and the IN list currently holds a
                    ' single code.
                    sFiltro = "(fecha_ausentismo>=#" & Format(PERIODO.FechaInicial, "MM/dd/yyyy") & "#) AND" & _
                        " (fecha_ausentismo<=#" & Format(PERIODO.FechaFinal, "MM/dd/yyyy") & "#) AND (tipo_ausentismo" & _
                        " IN ('PE'))"

                    iDias = ausentismos.Select(sFiltro).Length
                End If

                ' Only Total is written, so Cap1 keeps any earlier value.
                CONCEPTOS("DPE").Total = iDias
            End If
        Catch ex As Exception
            MessageBox.Show("c_DPE_DiasPermisoEspecial : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of type 'C' in gdtAUSENTISMOSc. It uses the PagoVigencia gate and the ausentismo
    ''' cut window, and applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DIASC").Capturado Then
                CONCEPTOS("DIASC").Total = CONCEPTOS("DIASC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(fha194>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and fha194<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='C')" 'BUSCA LOS ASISTENCIA

                ' Counts one day per matching row, as in the other lookups.
                Value = gdtAUSENTISMOSc.Select(sSQLAsis).Length

                ' Only Total is set here. Unlike DPXP and the faltas counts, Cap1 keeps its
                ' earlier value.
                CONCEPTOS("DIASC").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as the 'C' count, for tipo 'D' into DDESC. It writes Total only and
    ''' applies no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DDESC").Capturado Then
                CONCEPTOS("DDESC").Total = CONCEPTOS("DDESC").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(fha194>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and fha194<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='D')" 'BUSCA LOS ASISTENCIA

                ' Uses the same gdtAUSENTISMOSc table as DPXP and DIASC, told apart only by the
                ' type code.
                Value = gdtAUSENTISMOSc.Select(sSQLAsis).Length

                CONCEPTOS("DDESC").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same steps as the 'C' count, for tipo 'X' into DIASX. It writes Total only and
    ''' applies no cap.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim Value As Integer = 0
            Dim iniFechaPer As Date
            Dim finFechaPer As Date

            If CONCEPTOS("DIASX").Capturado Then
                CONCEPTOS("DIASX").Total = CONCEPTOS("DIASX").Cap1
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    iniFechaPer = PERIODO.FechaCorteInicial
                    finFechaPer = PERIODO.FechaCorteFinal
                Else
                    iniFechaPer = PERIODO.FechaInicial
                    finFechaPer = PERIODO.FechaFinal
                End If


                If TRABAJADOR.FechaUltimoMov >= iniFechaPer And TRABAJADOR.FechaUltimoMov <= finFechaPer Then
                    iniFechaPer = TRABAJADOR.FechaUltimoMov
                End If

                Dim sSQLAsis As String = "(cve146='" & TRABAJADOR.Clave.Trim & "') and " _
                                         & "(fha194>='" & Format(iniFechaPer, "dd/MM/yyyy") & "' and fha194<='" & Format(finFechaPer, "dd/MM/yyyy") & "') and " _
                                         & "(tipo ='X')" 'BUSCA LOS ASISTENCIA

                Value = gdtAUSENTISMOSc.Select(sSQLAsis).Length

                ' Cap1 is left as it was, so a concept later marked captured would reuse that
                ' older Cap1, not this count.
                CONCEPTOS("DIASX").Total = Value
            Else
                'se deja en la matriz antes capturado
                'por lo de checandoinas que calcula las faltas
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones : " & ex.Message)
        End Try

    End Function

End Class
