' Computes day counts for payroll concepts for one worker and one period, and writes them into the
' Cap1 and Total fields of concepts in the collection. Nearly every method follows the same path.
' A captured concept has its Total copied from Cap1. Otherwise, usually only when
' gPARAMS02.PagoVigencia is "NO", the method counts matching rows for the worker in one of the
' global tables gdtFALTAS, gdtAUSENTISMOSc or gdtINCAPACIDADES, inside a date window that
' gPARAMS02 chooses and that FechaUltimoMov can shorten, and then applies a cap.
' c_DAUS_DiasDeAusentismos adds up five of the other results, so it must run after them. Errors
' are shown in a message box and are not passed to the caller.
Imports LORVAVEX.ESPIRIT.BD_CRYSTAL.MOD_CRYSTAL
Imports LORVAVEX.ESPIRIT.BD_ESPIRIT.MOD_ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Imports MINETRA.NOMINA.BD_BRARARO.MOD_BRARARO

Partial Public Class CLS_DRATAVO_518 : Implements I_FORMULARIO

    ''' <summary>
    ''' Only passes a captured value through: when DPTU is not captured, nothing is written and
    ''' Total keeps whatever value it already had. The worker and period arguments are not read.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If


            End With

        Catch ex As Exception
            ' The exception is not rethrown, so the caller goes on with the concept values as they
            ' stood when the error happened.
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Counts type 'F' rows in gdtFALTAS for the worker inside the window. When DIASF is not
    ''' captured and PagoVigencia is anything other than "NO", neither Cap1 nor Total is written.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    ' mPERIODO is the innermost With block, so the dot-prefixed Fecha members
                    ' below are read from the period, not from the worker.
                    With mPERIODO

                        ' Stays 0 when no row matches, so an empty table gives a count of 0 rather
                        ' than an error.
                        Dim _DIAS As Integer = 0

                        ' A captured value always wins over the table count, and Cap1 is left
                        ' exactly as it was captured.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            ' Only the value "A" selects the period's cut dates. Any other value,
                            ' including an empty one, uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            ' Moves the start of the window to the worker's last movement date
                            ' when that date falls inside the window. For example, with a window
                            ' of 01/03 to 15/03 and a last movement on 10/03, only rows from 10/03
                            ' to 15/03 are counted. A date outside the window leaves it unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            ' Builds a DataTable.Select filter on the trimmed worker key, with
                            ' both date bounds inclusive. The dates are inserted as dd/MM/yyyy
                            ' text, and the tipo column must equal 'F'.
                            _where = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (fha194>='" & Format(_fhaini, "dd/MM/yyyy") & "' and fha194<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='F')"

                            ' The count is the number of matching rows: each row adds one day, so
                            ' two rows on the same date count as two days.
                            _DIAS = gdtFALTAS.Select(_where).Length

                            ' Caps the count at 6 only when ClaveTipoNomina is "1". For example, 8
                            ' matching rows give 6. Other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then _DIAS = 6

                            ' Cap1 and Total are both set to the same count, so
                            ' c_DAUS_DiasDeAusentismos gets the same figure whichever of the two
                            ' it sums.
                            mCONCEPTOS.Item("DIASF").Cap1 = _DIAS
                            mCONCEPTOS.Item("DIASF").Total = _DIAS

                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the other table-counting methods, there is no PagoVigencia check here: whenever DPXP
    ''' is not captured, the type 'PP' rows in gdtAUSENTISMOSc are counted, and no cap is applied.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1

                        Else

                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            ' The same start-date adjustment as in the other methods: a last
                            ' movement inside the window becomes the first day counted.
                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (fha194>='" & Format(_fhaini, "dd/MM/yyyy") & "' and fha194<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='PP')"

                            ' Each matching row in gdtAUSENTISMOSc adds one day, with no upper
                            ' limit.
                            _DIAS = gdtAUSENTISMOSc.Select(_where).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = _DIAS
                            mCONCEPTOS.Item("DPXP").Total = _DIAS

                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts rows in gdtINCAPACIDADES whose tipo is 'I' and clasificacion is 'E'. This table is
    ''' filtered on the CLAVE_TRABAJADOR and FECHA columns rather than cve146 and fha194.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            ' Incapacity methods choose their window with TipoCorteIncapacidades,
                            ' so this window can differ from the one the absence methods use in
                            ' the same run.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            ' The filter rules are the same as for the absence tables: a trimmed
                            ' key, inclusive dd/MM/yyyy bounds, and one row per day.
                            _where = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (FECHA>='" & Format(_fhaini, "dd/MM/yyyy") & "' and FECHA<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='I') and (clasificacion = 'E')"

                            _DIAS = gdtINCAPACIDADES.Select(_where).Length

                            ' The caps depend on the first character of the period's Categoria,
                            ' not on ClaveTipoNomina. "S" caps at 6, so 9 rows give 6. "Q" caps at
                            ' 15 only for workers whose CategoriaFactor is "C" and only when
                            ' PagoConfianza is set, so 18 rows give 15. Any other "Q" worker, and
                            ' any other category, keeps the full count.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And _DIAS > 6 Then _DIAS = 6
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If _DIAS > 15 Then _DIAS = 15
                            End If
                            ' Cap1 is written along with Total, so the stored captured value
                            ' reflects the capped count.
                            mCONCEPTOS.Item("DINCAP").Cap1 = _DIAS
                            mCONCEPTOS.Item("DINCAP").Total = _DIAS


                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Works the same way as c_DINCAP_DiasIncapacidadEG, but counts rows whose clasificacion is
    ''' 'M', under the same window and the same caps.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (FECHA>='" & Format(_fhaini, "dd/MM/yyyy") & "' and FECHA<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='I') and (clasificacion = 'M')"

                            _DIAS = gdtINCAPACIDADES.Select(_where).Length

                            ' Same caps as the other incapacity counts: 6 for "S" periods, and 15
                            ' for "Q" periods only when both the CategoriaFactor and PagoConfianza
                            ' conditions hold.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And _DIAS > 6 Then _DIAS = 6
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If _DIAS > 15 Then _DIAS = 15
                            End If
                            mCONCEPTOS.Item("DIASM").Cap1 = _DIAS
                            mCONCEPTOS.Item("DIASM").Total = _DIAS


                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as c_DINCAP_DiasIncapacidadEG, but counts rows whose clasificacion is
    ''' 'T'.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (FECHA>='" & Format(_fhaini, "dd/MM/yyyy") & "' and FECHA<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='I') and (clasificacion = 'T')"

                            _DIAS = gdtINCAPACIDADES.Select(_where).Length

                            ' A count at or below the cap passes through unchanged. For example, 4
                            ' rows in an "S" period stay 4.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And _DIAS > 6 Then _DIAS = 6
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                If _DIAS > 15 Then _DIAS = 15
                            End If
                            mCONCEPTOS.Item("DIAST").Cap1 = _DIAS
                            mCONCEPTOS.Item("DIAST").Total = _DIAS


                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as c_DIASF_DiasFaltaInjustificada, but counts type 'O' rows in gdtFALTAS,
    ''' with the same cap of 6 for ClaveTipoNomina "1".
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (fha194>='" & Format(_fhaini, "dd/MM/yyyy") & "' and fha194<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='O')"

                            ' Rows of other types in gdtFALTAS, such as 'F' or 'P', are excluded
                            ' by the tipo condition, so each type is counted only by its own
                            ' method.
                            _DIAS = gdtFALTAS.Select(_where).Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then _DIAS = 6

                            mCONCEPTOS.Item("DIASO").Cap1 = _DIAS
                            mCONCEPTOS.Item("DIASO").Total = _DIAS

                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as c_DIASF_DiasFaltaInjustificada, but counts type 'P' rows in gdtFALTAS.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (fha194>='" & Format(_fhaini, "dd/MM/yyyy") & "' and fha194<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='P')"

                            _DIAS = gdtFALTAS.Select(_where).Length

                            ' The cap of 6 applies only to ClaveTipoNomina "1", and the key is
                            ' trimmed first, so " 1 " also matches.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then _DIAS = 6

                            mCONCEPTOS.Item("DIASP").Cap1 = _DIAS
                            mCONCEPTOS.Item("DIASP").Total = _DIAS

                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'R' rows in gdtFALTAS. Each row counts as one day, whatever else the row holds.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (fha194>='" & Format(_fhaini, "dd/MM/yyyy") & "' and fha194<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='R')"

                            _DIAS = gdtFALTAS.Select(_where).Length

                            ' For example, a payroll type "1" worker with 7 rows gets 6, while a
                            ' worker of another payroll type with 7 rows gets 7.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then _DIAS = 6

                            mCONCEPTOS.Item("DIASR").Cap1 = _DIAS
                            mCONCEPTOS.Item("DIASR").Total = _DIAS
                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as c_DIASF_DiasFaltaInjustificada, but counts type 'S' rows in gdtFALTAS.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (fha194>='" & Format(_fhaini, "dd/MM/yyyy") & "' and fha194<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='S')"

                            _DIAS = gdtFALTAS.Select(_where).Length

                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And _DIAS > 6 Then _DIAS = 6

                            mCONCEPTOS.Item("DIASS").Cap1 = _DIAS
                            mCONCEPTOS.Item("DIASS").Total = _DIAS


                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Adds up the DIASF, DIASO, DIASP, DIASR and DIASS results into DAUS, so those five methods
    ''' must run first or stale values are summed. The Capturado flag of DAUS is never checked, so a
    ''' captured DAUS is overwritten whenever PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        ' When PagoVigencia is not "NO", DAUS is left untouched. The five source
                        ' concepts then also skip their table counts, keeping only captured
                        ' values.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            ' Cap1 and Total are summed separately. For example, DIASF 2, DIASO 0,
                            ' DIASP 1, DIASR 3 and DIASS 0 give 6. DIASC, DDESC, DPXP and the
                            ' incapacity counts are not part of this sum.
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
    ''' Counts type 'C' rows in gdtAUSENTISMOSc, with no cap on the count.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            ' The window clipping by last movement date works the same way as in
                            ' the other methods.
                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (fha194>='" & Format(_fhaini, "dd/MM/yyyy") & "' and fha194<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='C')"

                            _DIAS = gdtAUSENTISMOSc.Select(_where).Length

                            ' Only Total receives the count here; Cap1 is not written in the
                            ' computed branch.
                            mCONCEPTOS.Item("DIASC").Total = _DIAS

                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts type 'D' rows in gdtAUSENTISMOSc, under the same window and capture rules as
    ''' c_DIASC_DiasPermisoConSueldo.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim _DIAS As Integer = 0

                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim _where As String
                            Dim _fhaini, _fhafin As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _fhaini = .FechaCorteInicial
                                _fhafin = .FechaCorteFinal
                            Else
                                _fhaini = .FechaInicial
                                _fhafin = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= _fhaini And mTRABAJADOR.FechaUltimoMov <= _fhafin Then _fhaini = mTRABAJADOR.FechaUltimoMov
                            _where = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                     " and (fha194>='" & Format(_fhaini, "dd/MM/yyyy") & "' and fha194<='" & Format(_fhafin, "dd/MM/yyyy") & "')" & _
                                     " and (tipo ='D')"

                            ' One day per matching row, with no cap for any payroll type or
                            ' category.
                            _DIAS = gdtAUSENTISMOSc.Select(_where).Length

                            ' As in c_DIASC_DiasPermisoConSueldo, only Total is set from the
                            ' count, and Cap1 keeps whatever value it had before.
                            mCONCEPTOS.Item("DDESC").Total = _DIAS

                        End If


                    End With
                End With
            End With


        Catch ex As Exception
            ' The error is shown and the function ends without rethrowing, so DDESC may keep its
            ' previous Total.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try


    End Function

End Class
