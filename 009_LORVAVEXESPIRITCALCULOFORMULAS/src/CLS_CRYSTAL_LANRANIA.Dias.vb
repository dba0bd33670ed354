' Counts, for one worker and one payroll period, the rows in shared global DataTables that match
' the worker's key, a date range and a per-method tipo code, and stores each count in a payroll
' concept. Each method gets the worker, the period and the concept collection, and leaves its
' result in the collection's Cap1 and/or Total rather than returning it. A concept marked
' Capturado keeps its manual Cap1 as Total. Otherwise the method picks a date range, moves its
' start to the worker's last movement date, counts matching rows and applies a cap; most methods
' do this only when gPARAMS02.PagoVigencia is "NO". c_DAUS_DiasDeAusentismos adds up five of the
' other results, so it must run after them. Any exception is shown in a message box and swallowed.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.DEFINTIONS

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Counts rows of tipo 'F' in gdtFALTAS and stores the count in DIASF. The result reaches the
    ''' caller only through mCONCEPTOS. c_DAUS_DiasDeAusentismos later adds DIASF's Cap1 and Total
    ''' into DAUS, so this method has to run before it.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Stays 0 unless the counting branch runs, and it is only written to the
                        ' concept inside that branch.
                        Dim mDIAS As Integer = 0   'PRMPT 8

                        ' A captured concept wins: the value entered in Cap1 becomes Total, the
                        ' table is not read and no cap is applied to the manual figure.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            ' Reached only when DIASF is not captured and PagoVigencia is "NO".
                            ' For any other PagoVigencia value the concept is left untouched and
                            ' keeps whatever Cap1 and Total it already had.
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' TipoCorteAusentismo "A" selects the period's cut dates, and any
                            ' other value selects the period's own start and end. Inside With
                            ' mPERIODO the leading dot refers to the period, not to the worker or
                            ' the collection.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' When the worker's last movement date falls inside the range,
                            ' counting starts on that date and earlier rows are dropped. Example:
                            ' range from day 1 to day 15, FechaUltimoMov on day 10, rows on days
                            ' 3, 11 and 14 give 2. A movement date outside the range leaves the
                            ' range unchanged.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter for DataTable.Select uses the worker key with spaces
                            ' trimmed, includes both ends of the date range, writes both dates as
                            ' dd/MM/yyyy text and keeps only tipo 'F'.
                            Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"
                            ' Each matching row counts as one day, so the length of the returned
                            ' row array is the day count, and no matching rows give 0.
                            mDIAS = gdtFALTAS.Select(mWhere).Length

                            'de acuerdo a oficializacion del 12/03/2014 el trabajador no puede tener mas de 6 incapacidades por que de hacer eso se perderian sus dias pagados
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6
                            ' Both fields get the count after the cap above, which applies only
                            ' when ClaveTipoNomina is "1": 9 rows become 6, while any other
                            ' payroll type keeps 9. DAUS sums Cap1 and Total separately, so both
                            ' fields need the value.
                            mCONCEPTOS.Item("DIASF").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASF").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' Any exception is shown with the method name as a prefix and then swallowed. The
            ' caller gets no signal, and DIASF keeps whatever was written before the failure.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts rows of tipo 'PP' in gdtAUSENTISMOSc into DPXP. Unlike the other counting methods in
    ''' this class it has no PagoVigencia condition and no cap, so an uncaptured DPXP is recounted
    ''' on every call.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0
                        ' A manual entry in Cap1 becomes Total, and the table is not read.
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The range rules match DIASF: TipoCorteAusentismo chooses cut dates
                            ' or period dates, and the last movement date can then move the start
                            ' forward.
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same filter shape as DIASF, but it runs against the absenteeism
                            ' table and keeps tipo 'PP'.
                            Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            mDIAS = gdtAUSENTISMOSc.Select(mWhere).Length
                            ' DPXP is not one of the five concepts that DAUS adds up.
                            mCONCEPTOS.Item("DPXP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DPXP").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' The error is only displayed, and DPXP keeps its previous values.
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts incapacity rows with tipo 'I' and clasificacion 'E' in gdtINCAPACIDADES into DINCAP.
    ''' Its caps depend on the period category, not on the payroll type.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'PRMPT 24

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8

                        ' A captured DINCAP skips the count and both caps.
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' Incapacity methods choose the range with TipoCorteIncapacidades
                            ' instead of TipoCorteAusentismo, so incapacities and absences can be
                            ' counted over different ranges in the same run.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' The start moves forward to the last movement date only when that
                            ' date lies within the range chosen above.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' gdtINCAPACIDADES is filtered on CLAVE_TRABAJADOR and FECHA instead
                            ' of cve146 and fha194, and clasificacion adds a second code on top of
                            ' tipo.
                            Dim mWhere As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                            ' As with the absence tables, each matching row counts as one day.
                            mDIAS = gdtINCAPACIDADES.Select(mWhere).Length
                            'de acuerdo a oficializacion del 12/03/2014 el trabajador no puede tener mas de 6 incapacidades por que de hacer eso se perderian sus dias pagados
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                            'el trabajador puede tener mas de 6 incapacidades pero su beneficio es solo de 15 dias al año
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mDIAS > 15 Then mDIAS = 15

                            ' Worked examples of the caps above: 9 rows in a period whose
                            ' Categoria starts with "S" become 6. 20 rows with Categoria starting
                            ' "Q", CategoriaFactor "C" and PagoConfianza true become 15. 20 rows
                            ' with any of those three conditions missing stay 20. Only the first
                            ' character of Categoria is tested.
                            mCONCEPTOS.Item("DINCAP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DINCAP").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' The error is shown and swallowed, and DINCAP keeps what it held before.
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as c_DINCAP_DiasIncapacidadEG but keeps clasificacion 'M' and writes
    ''' DIASM. A change to the range rules or caps has to be repeated in all three incapacity
    ''' methods to keep them aligned.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'PRMPT 24

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8

                        ' Manual input in Cap1 takes precedence over the table.
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' The incapacity setting, not the absenteeism one, governs this range.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' Rows dated before a last movement that falls inside the range are
                            ' not counted.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Only the clasificacion value differs from the DINCAP filter, so a
                            ' single incapacity row is counted by at most one of the three
                            ' incapacity methods.
                            Dim mWhere As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                            mDIAS = gdtINCAPACIDADES.Select(mWhere).Length
                            'de acuerdo a oficializacion del 12/03/2014 el trabajador no puede tener mas de 6 incapacidades por que de hacer eso se perderian sus dias pagados
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                            'el trabajador puede tener mas de 6 incapacidades pero su beneficio es solo de 15 dias al año
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mDIAS > 15 Then mDIAS = 15

                            ' The same two caps apply as for DINCAP: a category starting "S"
                            ' limits the count to 6, and "Q" with factor "C" and PagoConfianza
                            ' limits it to 15.
                            mCONCEPTOS.Item("DIASM").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASM").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' Any failure is reported to the user and then ignored.
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Third incapacity count, keeping clasificacion 'T' and writing DIAST, with the same order of
    ''' steps: captured check, PagoVigencia check, range, movement-date start, count, caps.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'PRMPT 24

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8
                        ' A captured DIAST bypasses both the table count and the caps.
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' TipoCorteIncapacidades "A" selects cut dates, and anything else
                            ' selects the period dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' When the last movement date lies inside the range, the count starts
                            ' on that date.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same filter shape as DINCAP and DIASM, differing only in
                            ' clasificacion 'T'.
                            Dim mWhere As String = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                            mDIAS = gdtINCAPACIDADES.Select(mWhere).Length
                            'de acuerdo a oficializacion del 12/03/2014 el trabajador no puede tener mas de 6 incapacidades por que de hacer eso se perderian sus dias pagados
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then mDIAS = 6
                            'el trabajador puede tener mas de 6 incapacidades pero su beneficio es solo de 15 dias al año
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mDIAS > 15 Then mDIAS = 15

                            ' The count after the category caps goes into both fields.
                            mCONCEPTOS.Item("DIAST").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIAST").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' The message names the method, and DIAST keeps its earlier values.
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'O' rows in gdtFALTAS into DIASO. DIASO is one of the five inputs that
    ''' c_DAUS_DiasDeAusentismos sums.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8

                        ' A manual value skips the count and the cap.
                        If mCONCEPTOS.Item("DIASO").Capturado Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' The range is chosen by the absenteeism setting, as for DIASF.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' A last movement date inside the range becomes the new start date.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same table and columns as DIASF with only tipo changed. Because each
                            ' row has a single tipo, it feeds at most one of DIASF, DIASO, DIASP,
                            ' DIASR and DIASS.
                            Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='O')"
                            mDIAS = gdtFALTAS.Select(mWhere).Length

                            'de acuerdo a oficializacion del 12/03/2014 el trabajador no puede tener mas de 6 incapacidades por que de hacer eso se perderian sus dias pagados
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                            ' Cap1 and Total both hold the count after the cap of 6 for payroll
                            ' type "1"; other payroll types are not capped.
                            mCONCEPTOS.Item("DIASO").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASO").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' The error is shown and swallowed, so DAUS may later add a stale DIASO.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'P' rows in gdtFALTAS into DIASP, another of the five DAUS inputs.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8
                        ' A captured DIASP keeps Cap1 as its Total.
                        If mCONCEPTOS.Item("DIASP").Capturado Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' Cut dates are used when TipoCorteAusentismo is "A", and the period
                            ' dates are used otherwise.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' tipo = 'P' is an equality test, so it does not match 'PP' rows.
                            ' Those rows are counted by c_DPXP_DiasPermisoPaternidad, which reads
                            ' gdtAUSENTISMOSc anyway.
                            Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='P')"
                            mDIAS = gdtFALTAS.Select(mWhere).Length

                            'de acuerdo a oficializacion del 12/03/2014 el trabajador no puede tener mas de 6 incapacidades por que de hacer eso se perderian sus dias pagados
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                            ' Example: 4 rows give 4 for any payroll type, and 8 rows give 6 only
                            ' when ClaveTipoNomina is "1".
                            mCONCEPTOS.Item("DIASP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASP").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' Failures only produce a message, and DIASP is left as it was.
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'R' rows in gdtFALTAS into DIASR, feeding DAUS like the other absence concepts.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8

                        ' Manual capture overrides the table count.
                        If mCONCEPTOS.Item("DIASR").Capturado Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' When the movement date lies within the range, rows before it are
                            ' excluded.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            ' The number of matching rows is taken as the number of days.
                            mDIAS = gdtFALTAS.Select(mWhere).Length

                            'de acuerdo a oficializacion del 12/03/2014 el trabajador no puede tener mas de 6 incapacidades por que de hacer eso se perderian sus dias pagados
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                            ' The count here has the same cap of 6 for payroll type "1" as the
                            ' other gdtFALTAS concepts.
                            mCONCEPTOS.Item("DIASR").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASR").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' The exception is displayed and not rethrown.
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'S' rows in gdtFALTAS into DIASS, the fifth DAUS input.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8

                        ' A captured value is copied to Total unchanged.
                        If mCONCEPTOS.Item("DIASS").Capturado Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same filter as the other gdtFALTAS methods, keeping tipo 'S'.
                            Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='S')"
                            mDIAS = gdtFALTAS.Select(mWhere).Length

                            'de acuerdo a oficializacion del 12/03/2014 el trabajador no puede tener mas de 6 incapacidades por que de hacer eso se perderian sus dias pagados
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mDIAS > 6 Then mDIAS = 6

                            ' Both fields get the count after the cap, so DAUS sums a consistent
                            ' pair.
                            mCONCEPTOS.Item("DIASS").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASS").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' The error is reported, and DIASS keeps its previous value.
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DAUS from DIASF, DIASO, DIASP, DIASR and DIASS, field by field: Cap1 from their Cap1
    ''' values and Total from their Totals. It reads no table, so those five methods must run first
    ''' in the same calculation or DAUS will add values left from earlier.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' Nothing is written when PagoVigencia is not "NO". There is no Capturado
                        ' check, so a manual DAUS entry is replaced whenever this branch runs.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' The caps apply to each concept separately, so the sum can exceed 6.
                            ' Example: DIASF 6, DIASO 0, DIASP 1, DIASR 3, DIASS 0 gives DAUS 10
                            ' for payroll type "1".
                            mCONCEPTOS.Item("DAUS").Cap1 = mCONCEPTOS.Item("DIASF").Cap1 + mCONCEPTOS.Item("DIASO").Cap1 + mCONCEPTOS.Item("DIASP").Cap1 + mCONCEPTOS.Item("DIASR").Cap1 + mCONCEPTOS.Item("DIASS").Cap1
                            ' Each input's Total equals its Cap1 after any of the five methods
                            ' above runs, so both sums match unless a concept was left untouched.
                            mCONCEPTOS.Item("DAUS").Total = mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DIASP").Total + mCONCEPTOS.Item("DIASR").Total + mCONCEPTOS.Item("DIASS").Total

                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' A failure here leaves DAUS with its previous values.
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts tipo 'C' rows in gdtAUSENTISMOSc into DIASC. No cap applies, and DAUS does not read
    ''' DIASC.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8

                        ' A captured DIASC keeps its manual Cap1 as Total.
                        If mCONCEPTOS.Item("DIASC").Capturado Then
                            mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("DIASC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            ' The absenteeism setting picks cut dates or period dates, as for the
                            ' other gdtAUSENTISMOSc counts.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same column names as gdtFALTAS, keeping tipo 'C'.
                            Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='C')"
                            mDIAS = gdtAUSENTISMOSc.Select(mWhere).Length
                            ' Only Total is written on this path, so Cap1 keeps whatever value it
                            ' had before the call.
                            mCONCEPTOS.Item("DIASC").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' The error is shown, and DIASC stays unchanged.
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts tipo 'D' rows in gdtAUSENTISMOSc into DDESC, writing only Total and applying no cap.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDIAS As Integer = 0   'PRMPT 8

                        ' Manual input takes precedence over the table count.
                        If mCONCEPTOS.Item("DDESC").Capturado Then
                            mCONCEPTOS.Item("DDESC").Total = mCONCEPTOS.Item("DDESC").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim mFechaInicial As Date
                            Dim mFechaFinal As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFechaInicial = .FechaCorteInicial
                                mFechaFinal = .FechaCorteFinal
                            Else
                                mFechaInicial = .FechaInicial
                                mFechaFinal = .FechaFinal
                            End If
                            ' The count starts at the last movement date when that date falls
                            ' within the range.
                            If mTRABAJADOR.FechaUltimoMov >= mFechaInicial And mTRABAJADOR.FechaUltimoMov <= mFechaFinal Then
                                mFechaInicial = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Filter on worker key, inclusive date range and tipo 'D'.
                            Dim mWhere As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaFinal, "dd/MM/yyyy") & "') and (tipo ='D')"
                            mDIAS = gdtAUSENTISMOSc.Select(mWhere).Length
                            ' Only Total receives the count, so Cap1 keeps whatever value it had
                            ' before the call.
                            mCONCEPTOS.Item("DDESC").Total = mDIAS
                        End If
                    End With
                End With
            End With

        Catch ex As System.Exception
            ' Failures are displayed and swallowed, leaving DDESC as it was.
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function


End Class
