' Computes day-count payroll concepts for one worker and one period, reading and writing entries
' of the concept collection by key such as "DIAST" or "DNOM". Most methods follow one path: a
' captured concept keeps its Cap1 as Total; otherwise, when gPARAMS02.PagoVigencia is "NO", a date
' window is taken from the period's cutoff or calendar dates, its start is moved to the worker's
' last movement if that falls inside, and matching rows in a shared global DataTable are counted
' as days. c_DAUS and c_DNOM combine the Cap1 and Total values the counting methods store, and
' c_49_PREVISION_SOCIAL_ builds on DNOM, so each sees whatever the other concepts hold when it is
' called. No method assigns a return value; results live only in the collection, and any exception
' is caught and shown in a message box naming the method.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_SOLTANEX : Implements I_FORMULARIO
    ''' <summary>
    ''' Counts DIAST days as rows of gdtINCAPACIDADES for this worker inside the window whose tipo
    ''' is 'I' and clasificacion is 'T', and stores the count in both Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASINCAPRIESGO As Integer = 0

            'Verifica que si el concepto fue capturado en el Timecard o se ha exportado
            If mCONC("DIAST").Capturado Then
                ' A captured value wins: Total copies Cap1 and no table is read, so a captured 0
                ' gives 0 even when matching rows exist.
                mCONC("DIAST").Total = mCONC("DIAST").Cap1
            Else
                ' The count runs only when PagoVigencia is exactly "NO"; with "SI" or any other
                ' text neither Cap1 nor Total is written, so both keep what they held on entry.
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mStrIncRiesgo As String
                    Dim mIncFechaS As Date
                    Dim mIncFechaF As Date

                    ' TipoCorteIncapacidades "A" takes the period's cutoff dates; any other value
                    ' takes its calendar dates. Both ends are inclusive in the filter below.
                    If gPARAMS02.TipoCorteIncapacidades = "A" Then
                        mIncFechaS = mPER.FechaCorteInicial
                        mIncFechaF = mPER.FechaCorteFinal
                    Else
                        mIncFechaS = mPER.FechaInicial
                        mIncFechaF = mPER.FechaFinal
                    End If
                    'MANGUERA
                    If oTRABAJADOR.FechaUltimoMov >= mIncFechaS And
                    oTRABAJADOR.FechaUltimoMov <= mIncFechaF Then
                        ' A last movement inside the window moves the start up to that day, so
                        ' earlier rows stop counting. Example: a window from day 1 to day 15 with
                        ' the movement on day 10 becomes day 10 to day 15; a movement on day 20
                        ' leaves the window as it was.
                        mIncFechaS = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' The worker key is trimmed before it is quoted, and both window ends are
                    ' written into the filter as dd/MM/yyyy text.
                    mStrIncRiesgo = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') and " &
                           "(FECHA>='" & Format(mIncFechaS, "dd/MM/yyyy") & "' and FECHA<='" & Format(mIncFechaF, "dd/MM/yyyy") & "') and " &
                           "(tipo ='I') and (clasificacion = 'T')"

                    ' Select returns the matching rows, so each row counts as one day and no match
                    ' gives 0.
                    mDIASINCAPRIESGO = gdtINCAPACIDADES.Select(mStrIncRiesgo).Length

                    'Check Maximo de dias por periodo
                    If Mid(mPER.Categoria, 1, 1) = "S" And mDIASINCAPRIESGO > 6 Then
                        ' For a category whose first letter is "S" the count is limited to 6: 8
                        ' rows give 6, 5 rows stay 5. Other categories are not limited here.
                        mDIASINCAPRIESGO = 6
                    End If

                    ' Cap1 is set along with Total because c_DAUS sums the Cap1 fields and c_DNOM
                    ' later copies Total into Cap1.
                    mCONC("DIAST").Cap1 = mDIASINCAPRIESGO
                    mCONC("DIAST").Total = mDIASINCAPRIESGO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same path as DIAST, but for DIASO: rows of gdtFALTAS matched on cve146 and fha194 with tipo
    ''' 'O', and the window follows TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASSOLIDARIO As Integer = 0

            'Verifica que si el concepto fue capturado en el Timecard o se ha exportado
            If mCONC("DIASO").Capturado Then
                mCONC("DIASO").Total = mCONC("DIASO").Cap1
            Else
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mStrAusSolidario As String
                    Dim mAusFechaS As Date
                    Dim mAusFechaF As Date

                    ' TipoCorteAusentismo decides the window for every gdtFALTAS and
                    ' gdtAUSENTISMOSc count in this class, so changing it moves all of them
                    ' together.
                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mAusFechaS = mPER.FechaCorteInicial
                        mAusFechaF = mPER.FechaCorteFinal
                    Else
                        mAusFechaS = mPER.FechaInicial
                        mAusFechaF = mPER.FechaFinal
                    End If

                    'MANGUERA
                    If oTRABAJADOR.FechaUltimoMov >= mAusFechaS And
                    oTRABAJADOR.FechaUltimoMov <= mAusFechaF Then
                        mAusFechaS = oTRABAJADOR.FechaUltimoMov
                    End If

                    mStrAusSolidario = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and " &
                           "(fha194>='" & Format(mAusFechaS, "dd/MM/yyyy") & "' and fha194<='" & Format(mAusFechaF, "dd/MM/yyyy") & "') and " &
                           "(tipo ='O')"

                    ' One gdtFALTAS row per day; the 6-day limit below applies before the count is
                    ' stored.
                    mDIASSOLIDARIO = gdtFALTAS.Select(mStrAusSolidario).Length

                    'Check Maximo de dias por periodo
                    If Mid(mPER.Categoria, 1, 1) = "S" And mDIASSOLIDARIO > 6 Then
                        mDIASSOLIDARIO = 6
                    End If

                    mCONC("DIASO").Cap1 = mDIASSOLIDARIO
                    mCONC("DIASO").Total = mDIASSOLIDARIO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts DIASP days as gdtFALTAS rows with tipo 'P' for this worker in the window, limited to
    ''' 6 for "S" categories, stored in Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASPERMISO As Integer = 0

            'Verifica que si el concepto fue capturado en el Timecard o se ha exportado
            If mCONC("DIASP").Capturado Then
                mCONC("DIASP").Total = mCONC("DIASP").Cap1
            Else 'Se calcula si el sistema cierra antes de tiempo
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mStrAusPermiso As String
                    Dim mAusFechaS As Date
                    Dim mAusFechaF As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mAusFechaS = mPER.FechaCorteInicial
                        mAusFechaF = mPER.FechaCorteFinal
                    Else
                        mAusFechaS = mPER.FechaInicial
                        mAusFechaF = mPER.FechaFinal
                    End If
                    'MANGUERA
                    If oTRABAJADOR.FechaUltimoMov >= mAusFechaS And
                    oTRABAJADOR.FechaUltimoMov <= mAusFechaF Then
                        mAusFechaS = oTRABAJADOR.FechaUltimoMov
                    End If

                    mStrAusPermiso = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and " &
                           "(fha194>='" & Format(mAusFechaS, "dd/MM/yyyy") & "' and fha194<='" & Format(mAusFechaF, "dd/MM/yyyy") & "') and " &
                           "(tipo ='P')"

                    ' Rows of other tipo values in gdtFALTAS are counted by the sibling methods,
                    ' so each row lands in at most one of DIASO, DIASP, DIASR or DIASS.
                    mDIASPERMISO = gdtFALTAS.Select(mStrAusPermiso).Length

                    'Check Maximo de dias por periodo
                    If Mid(mPER.Categoria, 1, 1) = "S" And mDIASPERMISO > 6 Then
                        mDIASPERMISO = 6
                    End If

                    mCONC("DIASP").Cap1 = mDIASPERMISO
                    mCONC("DIASP").Total = mDIASPERMISO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DIASR as gdtFALTAS rows with tipo 'R'; since rows are counted, each matching record
    ''' adds one regardless of its content.
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASRETARDO As Integer = 0

            If mCONC("DIASR").Capturado Then
                mCONC("DIASR").Total = mCONC("DIASR").Cap1
            Else
                ' Si capturaron y el sistema cerro antes de tiempo
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mStrAusRetardo As String
                    Dim mAusFechaS As Date
                    Dim mAusFechaF As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mAusFechaS = mPER.FechaCorteInicial
                        mAusFechaF = mPER.FechaCorteFinal
                    Else
                        mAusFechaS = mPER.FechaInicial
                        mAusFechaF = mPER.FechaFinal
                    End If
                    'MANGUERA
                    If oTRABAJADOR.FechaUltimoMov >= mAusFechaS And
                    oTRABAJADOR.FechaUltimoMov <= mAusFechaF Then
                        mAusFechaS = oTRABAJADOR.FechaUltimoMov
                    End If

                    mStrAusRetardo = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and " &
                           "(fha194>='" & Format(mAusFechaS, "dd/MM/yyyy") & "' and fha194<='" & Format(mAusFechaF, "dd/MM/yyyy") & "') and " &
                           "(tipo ='R')"

                    ' Same limit rule follows: more than 6 rows in an "S" category store 6.
                    mDIASRETARDO = gdtFALTAS.Select(mStrAusRetardo).Length

                    'Check Maximo de dias por periodo 
                    If Mid(mPER.Categoria, 1, 1) = "S" And mDIASRETARDO > 6 Then
                        mDIASRETARDO = 6
                    End If

                    mCONC("DIASR").Cap1 = mDIASRETARDO
                    mCONC("DIASR").Total = mDIASRETARDO

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DIASS days as gdtFALTAS rows with tipo 'S' for the worker in the window, with the
    ''' same capture check, 6-day limit and Cap1/Total storage as DIASP.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASSUSPENDIDO As Integer = 0


            If mCONC("DIASS").Capturado Then
                mCONC("DIASS").Total = mCONC("DIASS").Cap1
            Else
                ' Si capturaron y el sistema cerro antes de tiempo
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mStrAusSuspender As String
                    Dim mAusFechaS As Date
                    Dim mAusFechaF As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mAusFechaS = mPER.FechaCorteInicial
                        mAusFechaF = mPER.FechaCorteFinal
                    Else
                        mAusFechaS = mPER.FechaInicial
                        mAusFechaF = mPER.FechaFinal
                    End If
                    'MANGUERA
                    If oTRABAJADOR.FechaUltimoMov >= mAusFechaS And
                    oTRABAJADOR.FechaUltimoMov <= mAusFechaF Then
                        mAusFechaS = oTRABAJADOR.FechaUltimoMov
                    End If

                    mStrAusSuspender = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and " &
                           "(fha194>='" & Format(mAusFechaS, "dd/MM/yyyy") & "' and fha194<='" & Format(mAusFechaF, "dd/MM/yyyy") & "') and " &
                           "(tipo ='S')"

                    mDIASSUSPENDIDO = gdtFALTAS.Select(mStrAusSuspender).Length

                    'Check Maximo de dias por periodo
                    If Mid(mPER.Categoria, 1, 1) = "S" And mDIASSUSPENDIDO > 6 Then
                        mDIASSUSPENDIDO = 6
                    End If

                    mCONC("DIASS").Cap1 = mDIASSUSPENDIDO
                    mCONC("DIASS").Total = mDIASSUSPENDIDO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Has no capture check: when PagoVigencia is "NO" both Cap1 and Total of DAUS are overwritten
    ''' with sums, otherwise DAUS is left untouched.
    ''' </summary>
    Public Overridable Function c_DAUS_DiasDeAusentismos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            If gPARAMS02.PagoVigencia = "NO" Then
                Dim mAusFechaS As Date
                Dim mAusFechaF As Date

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    mAusFechaS = mPER.FechaCorteInicial
                    mAusFechaF = mPER.FechaCorteFinal
                Else
                    mAusFechaS = mPER.FechaInicial
                    mAusFechaF = mPER.FechaFinal
                End If
                'MANGUERA
                If oTRABAJADOR.FechaUltimoMov >= mAusFechaS And
                oTRABAJADOR.FechaUltimoMov <= mAusFechaF Then
                    mAusFechaS = oTRABAJADOR.FechaUltimoMov
                End If

                ' Seven concepts are added: DIASF, DIASO, DIASP, DIASR, DIASS, DIASJ and DIASU.
                ' Example: Cap1 values 1, 0, 2, 0, 0, 1, 0 give 4. DIASF, DIASJ and DIASU are read
                ' as they stand, so they should already hold this period's values.
                mCONC("DAUS").Cap1 = mCONC("DIASF").Cap1 + mCONC("DIASO").Cap1 + mCONC("DIASP").Cap1 + mCONC("DIASR").Cap1 + _
                                     mCONC("DIASS").Cap1 + mCONC("DIASJ").Cap1 + mCONC("DIASU").Cap1

                ' Total is summed on its own, so it differs from the Cap1 sum wherever one of the
                ' seven concepts holds different values in its two fields.
                mCONC("DAUS").Total = mCONC("DIASF").Total + mCONC("DIASO").Total + mCONC("DIASP").Total + mCONC("DIASR").Total + _
                                      mCONC("DIASS").Total + mCONC("DIASJ").Total + mCONC("DIASU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasDeAusentismos: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts DIASC days as gdtAUSENTISMOSc rows with tipo 'C' for the worker in the window; unlike
    ''' the gdtFALTAS counts there is no 6-day limit.
    ''' </summary>
    Public Overridable Function c_DIASC_DiasPermisoConSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASPERMISOCONSUELDO As Integer = 0

            'Verifica que si el concepto fue capturado en el Timecard o se ha expotado
            If mCONC("DIASC").Capturado Then
                mCONC("DIASC").Total = mCONC("DIASC").Cap1
            Else
                ' Si capturaron y el sistema cerro antes de tiempo
                If gPARAMS02.PagoVigencia = "NO" Then

                    Dim mStrFalPerConSueldo As String
                    Dim mAusFechaS As Date
                    Dim mAusFechaF As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mAusFechaS = mPER.FechaCorteInicial
                        mAusFechaF = mPER.FechaCorteFinal
                    Else
                        mAusFechaS = mPER.FechaInicial
                        mAusFechaF = mPER.FechaFinal
                    End If

                    'MANGUERA
                    If oTRABAJADOR.FechaUltimoMov >= mAusFechaS And
                    oTRABAJADOR.FechaUltimoMov <= mAusFechaF Then
                        mAusFechaS = oTRABAJADOR.FechaUltimoMov
                    End If

                    mStrFalPerConSueldo = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and " &
                           "(fha194>='" & Format(mAusFechaS, "dd/MM/yyyy") & "' and fha194<='" & Format(mAusFechaF, "dd/MM/yyyy") & "') and " &
                           "(tipo ='C')"

                    mDIASPERMISOCONSUELDO = gdtAUSENTISMOSc.Select(mStrFalPerConSueldo).Length

                    ' Only Total is written; Cap1 keeps its value, and c_DNOM's later copy of
                    ' Totals into Cap1 does not include DIASC either.
                    mCONC("DIASC").Total = mDIASPERMISOCONSUELDO
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASC_DiasPermisoConSueldo: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts DDESC days as gdtAUSENTISMOSc rows with tipo 'D' for the worker in the window, with
    ''' no 6-day limit.
    ''' </summary>
    Public Overridable Function c_DDESC_DiasDeDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASDESCANSO As Integer = 0

            'Verifica que si el concepto fue capturado en el Timecard o se ha exportado
            If mCONC("DDESC").Capturado Then
                mCONC("DDESC").Total = mCONC("DDESC").Cap1
            Else
                ' Si capturaron y el sistema cerro antes de tiempo
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mStrDDescanso As String
                    Dim mAusFechaS As Date
                    Dim mAusFechaF As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mAusFechaS = mPER.FechaCorteInicial
                        mAusFechaF = mPER.FechaCorteFinal
                    Else
                        mAusFechaS = mPER.FechaInicial
                        mAusFechaF = mPER.FechaFinal
                    End If
                    'MANGUERA
                    If oTRABAJADOR.FechaUltimoMov >= mAusFechaS And
                    oTRABAJADOR.FechaUltimoMov <= mAusFechaF Then
                        mAusFechaS = oTRABAJADOR.FechaUltimoMov
                    End If

                    mStrDDescanso = "(cve146='" & oTRABAJADOR.Clave.Trim & "') and " &
                           "(fha194>='" & Format(mAusFechaS, "dd/MM/yyyy") & "' and fha194<='" & Format(mAusFechaF, "dd/MM/yyyy") & "') and " &
                           "(tipo ='D')"

                    mDIASDESCANSO = gdtAUSENTISMOSc.Select(mStrDDescanso).Length

                    ' As with DIASC, only Total is set, so Cap1 keeps whatever it held on entry.
                    mCONC("DDESC").Total = mDIASDESCANSO
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DiasDeDescanso: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts DIASX as rows of gdtDESCANSOSANTI for this worker, storing the count in Total only.
    ''' </summary>
    Public Overridable Function c_DIASX_DiasDescansoXVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASXVACACION As Integer = 0
            'Verifica que si el concepto fue capturado en el Timecard o se ha exportado para recalcular
            If mCONC("DIASX").Capturado Then
                mCONC("DIASX").Total = mCONC("DIASX").Cap1
            Else
                ' Si capturaron y el sistema cerro antes de tiempo
                If gPARAMS02.PagoVigencia = "NO" Then
                    Dim mStrVacDScto As String
                    Dim mVACFechaS As Date
                    Dim mVACFechaF As Date

                    If gPARAMS02.TipoCorteAusentismo = "A" Then
                        mVACFechaS = mPER.FechaCorteInicial
                        mVACFechaF = mPER.FechaCorteFinal
                    Else
                        mVACFechaS = mPER.FechaInicial
                        mVACFechaF = mPER.FechaFinal
                    End If

                    If oTRABAJADOR.FechaUltimoMov >= mVACFechaS And
                        oTRABAJADOR.FechaUltimoMov <= mVACFechaF Then
                        mVACFechaS = oTRABAJADOR.FechaUltimoMov
                    End If

                    ' The filter matches only on the worker key and CLAVE_AUSENTISMO 'X', with no
                    ' date condition, so every such row of the worker counts.
                    mStrVacDScto = "(CLAVE_TRABAJADOR='" & oTRABAJADOR.Clave.Trim & "') and (CLAVE_AUSENTISMO ='X')"
                    mDIASXVACACION = gdtDESCANSOSANTI.Select(mStrVacDScto).Length()

                    mCONC("DIASX").Total = mDIASXVACACION
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("c_DIASX_DiasDescansoXVacaciones: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets DVAC from two vacation tables; unlike the other counts it runs whatever PagoVigencia
    ''' holds, and its window follows TipoCorteVacaciones.
    ''' </summary>
    Public Overridable Function c_DVAC_DiasDeVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCONC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mDIASVACACION As Integer = 0
            Dim mDIASANTERIOR As Integer = 0
            'Verifica que si el concepto fue capturado en el Timecard o se ha exportado para recalcular
            If mCONC("DVAC").Capturado Then
                mCONC("DVAC").Total = mCONC("DVAC").Cap1
            Else
                Dim linea As String
                Dim mVACFechaS As Date
                Dim mVACFechaF As Date

                If gPARAMS02.TipoCorteVacaciones = "A" Then
                    mVACFechaS = mPER.FechaCorteInicial
                    mVACFechaF = mPER.FechaCorteFinal
                Else
                    mVACFechaS = mPER.FechaInicial
                    mVACFechaF = mPER.FechaFinal
                End If

                If oTRABAJADOR.FechaUltimoMov >= mVACFechaS And
                        oTRABAJADOR.FechaUltimoMov <= mVACFechaF Then
                    mVACFechaS = oTRABAJADOR.FechaUltimoMov
                End If

                linea = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim & "') " &
                            "and (fecha >= '" & Format(mVACFechaS, "dd/MM/yyyy") & "' " &
                            "and fecha <='" & Format(mVACFechaF, "dd/MM/yyyy") & "') " &
                            "and (CLAVE_AUSENTISMO ='V')"
                ' Cap1 part: 'V' rows of gdtVACACIONES for the worker inside the window, both ends
                ' inclusive.
                mDIASVACACION = gdtVACACIONES.Select(linea).Length

                linea = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim & "') " &
                            "and (CLAVE_AUSENTISMO ='V')"
                ' Cap2 part: every 'V' row of the worker in gdtVACACIONESANTI, with no date
                ' condition.
                mDIASANTERIOR = gdtVACACIONESANTI.Select(linea).Length

                mCONC("DVAC").Cap1 = mDIASVACACION
                mCONC("DVAC").Cap2 = mDIASANTERIOR
                ' The two parts stay apart in Cap1 and Cap2 and are added for Total: 3 in-window
                ' days and 2 earlier days give Total 5. c_DNOM subtracts only Cap1.
                mCONC("DVAC").Total = mDIASVACACION + mDIASANTERIOR
            End If
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasDeVacaciones " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works out DNOM, the payroll days, from the worker's DiasTrabajados, SEPD and the permit and
    ''' absence concepts, and in the non-"SI" path also copies absence Totals into Cap1 and
    ''' recomputes DAUS.
    ''' </summary>
    Public Function c_DNOM_DiasDeNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim mPERIODOc As CLS_PERIODO
        Dim mCONC As CLS_COLLECTION_CONCEPTOS

        Dim mDiasPermiso As Double = 0
        Dim mDiasAusentismo As Double = 0
        Dim mDiaTrabajados As Double = 0

        Try
            oTRABAJADOR = mTRABAJADOR
            mPERIODOc = mPERIODO
            mCONC = mCONCEPTOS
            Dim mPERI As CLS_PERIODO = mPERIODO
            Dim mVACFechaS As Date
            Dim mVACFechaF As Date
            Dim linea As String
            Dim Dias_Anticipados As Integer = 0

            ' Same window rule as DVAC, using TipoCorteVacaciones.
            If gPARAMS02.TipoCorteVacaciones = "A" Then
                mVACFechaS = mPERI.FechaCorteInicial
                mVACFechaF = mPERI.FechaCorteFinal
            Else
                mVACFechaS = mPERI.FechaInicial
                mVACFechaF = mPERI.FechaFinal
            End If

            If oTRABAJADOR.FechaUltimoMov >= mVACFechaS And
                    oTRABAJADOR.FechaUltimoMov <= mVACFechaF Then
                mVACFechaS = oTRABAJADOR.FechaUltimoMov
            End If
            linea = "(CLAVE_TRABAJADOR = '" & oTRABAJADOR.Clave.Trim & "') " &
                          "and (fecha >= '" & Format(mVACFechaS, "dd/MM/yyyy") & "' " &
                          "and fecha <='" & Format(mVACFechaF, "dd/MM/yyyy") & "') " &
                          "and (CLAVE_AUSENTISMO ='V')"
            ' Dias_Anticipados counts 'V' rows of gdtVACACIONESPERANT in the window; it is worked
            ' out before the capture check but subtracted only in the two calculated branches.
            Dias_Anticipados = gdtVACACIONESPERANT.Select(linea).Length

            If mCONC("DNOM").Capturado Then
                mCONC("DNOM").Total = mCONC("DNOM").Cap1
                ' A captured DNOM sets both DNOM and DVIG Total to Cap1, with no subtraction,
                ' limit or floor.
                mCONC("DVIG").Total = mCONC("DNOM").Cap1

            Else
                If gPARAMS02.PagoVigencia = "SI" Then
                    ' In the "SI" branch DNOM starts as DiasTrabajados minus the in-window
                    ' vacation days of DVAC.Cap1.
                    mCONC("DNOM").Total = oTRABAJADOR.DiasTrabajados - mCONC("DVAC").Cap1
                    mDiaTrabajados = mCONC("DNOM").Total
                    ' mDiasPermiso and mDiasAusentismo are both still 0 here, so this step adds
                    ' SEPD. Example: 15 worked, DVAC.Cap1 2, SEPD 1 and 1 anticipated day give 15
                    ' - 2 = 13, then 14, then 13.
                    mCONC("DNOM").Total = mDiaTrabajados - (mDiasPermiso + mDiasAusentismo) + mCONC("SEPD").Total
                    mCONC("DNOM").Total -= Dias_Anticipados
                Else
                    ' Base days: an "S" category with DVIG Total above 6 takes 6 plus SEPD;
                    ' otherwise DiasTrabajados plus SEPD. Example: DVIG 7 and SEPD 0 give 6.
                    If Mid(mPERIODOc.Categoria, 1, 1) = "S" And mCONC("DVIG").Total > 6 Then
                        mDiaTrabajados = 6 + mCONC("SEPD").Total
                    Else
                        mDiaTrabajados = oTRABAJADOR.DiasTrabajados + mCONC("SEPD").Total
                    End If

                    ' Permit days are vacation days in the window plus DIASC and DIASZ Totals;
                    ' DVAC.Cap2 is not included.
                    mDiasPermiso = mCONC("DVAC").Cap1 + mCONC("DIASC").Total + mCONC("DIASZ").Total
                    mDiasAusentismo = mCONC("DIASF").Total + mCONC("DINCAP").Total + mCONC("DIASM").Total + _
                                          mCONC("DIAST").Total + mCONC("DIASO").Total + mCONC("DIASP").Total + _
                                          mCONC("DIASR").Total + mCONC("DIASS").Total + mCONC("DIASU").Total

                    ' Example: base 6, DVAC.Cap1 1, DIASC 1 and DIASZ 0 give DNOM 4.
                    mCONC("DNOM").Total = mDiaTrabajados - mDiasPermiso

                    If Mid(mPERI.Categoria, 1, 1) = "S" And mCONC("DNOM").Total > 6 Then
                        ' The 6-day limit for "S" categories is applied to the result as well as
                        ' to the base.
                        mCONC("DNOM").Total = 6
                    End If

                    If mCONC("DNOM").Total < 0 Then
                        ' A permit count larger than the base would go negative, so it is raised
                        ' to 0 here.
                        mCONC("DNOM").Total = 0
                    End If

                    ' Se respaldan los dias de ausentismos
                    mCONC("DIASF").Cap1 = mCONC("DIASF").Total
                    ' These copies make Cap1 equal Total for DIASF and the nine concepts that
                    ' follow; DIASC and DIASJ are not copied.
                    mCONC("DINCAP").Cap1 = mCONC("DINCAP").Total
                    mCONC("DIASM").Cap1 = mCONC("DIASM").Total
                    mCONC("DIAST").Cap1 = mCONC("DIAST").Total
                    mCONC("DIASO").Cap1 = mCONC("DIASO").Total
                    mCONC("DIASP").Cap1 = mCONC("DIASP").Total
                    mCONC("DIASR").Cap1 = mCONC("DIASR").Total
                    mCONC("DIASS").Cap1 = mCONC("DIASS").Total
                    mCONC("DIASU").Cap1 = mCONC("DIASU").Total
                    mCONC("DIASZ").Cap1 = mCONC("DIASZ").Total

                    ' DAUS is rebuilt from the refreshed Cap1 values, with the same seven concepts
                    ' and sums as c_DAUS.
                    mCONC("DAUS").Cap1 = mCONC("DIASF").Cap1 + mCONC("DIASO").Cap1 + mCONC("DIASP").Cap1 + mCONC("DIASR").Cap1 + _
                                         mCONC("DIASS").Cap1 + mCONC("DIASJ").Cap1 + mCONC("DIASU").Cap1

                    mCONC("DAUS").Total = mCONC("DIASF").Total + mCONC("DIASO").Total + mCONC("DIASP").Total + mCONC("DIASR").Total + _
                                          mCONC("DIASS").Total + mCONC("DIASJ").Total + mCONC("DIASU").Total

                    'Al final tenemos que resetear los dias de ISR
                    If gPARAMS02.PagoVigencia = "NO" AndAlso mCONC("DVIG").Capturado Then
                        ' A captured DVIG replaces the result outright, so that value skips the
                        ' 6-day limit and the floor above; only the floor after this branch still
                        ' applies.
                        mCONC("DNOM").Total = mCONC("DVIG").Total
                    End If
                    ' Anticipated vacation days come off last, after any DVIG replacement.
                    mCONC("DNOM").Total -= Dias_Anticipados
                End If

                If mCONC("DNOM").Total < 0 Then
                    ' The final floor covers both calculated branches: 1 day less 2 anticipated
                    ' days gives -1, stored as 0.
                    mCONC("DNOM").Total = 0
                End If

            End If

        Catch ex As Exception
            ' The message adds the worker key so the failing worker can be found in the payroll
            ' run.
            MessageBox.Show("c_DNOM_DiasDeNomina(" & oTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Builds concept 49 by adding the Totals of listed "P" concepts, then sets its exempt part
    ''' EX49 from a daily wage base times the payroll days.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCONC As CLS_COLLECTION_CONCEPTOS
        Dim mDIAS As Integer
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCONCEPTOS_PREVISION_SOCIAL As String
        Dim mSalarioDiario As Double


        Try
            mCONC = mCONCEPTOS
            ' Days are the payroll days in DNOM plus DPEND, read as those concepts hold them when
            ' this runs.
            mDIAS = mCONC("DNOM").Total + mCONC("DPEND").Total
            ' The daily base is the UMA when concept 49 has AplicaUma "SI", otherwise the minimum
            ' wage SalarioMinimoDf.
            mSalarioDiario = IIf(mCONC("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The base times the days is truncated toward zero: 108.57 for 6 days is 651.42, kept
            ' as 651.
            mSalarioDiario = Convert.ToDouble(Decimal.Truncate(mSalarioDiario * mDIAS)) ' Toma el SM por sus dias trabajados

            For Each mCONCEPTO In mCONCEPTOS
                ' Example: ConceptosPrevisionSocial "A1, B2," becomes ",A1,B2," once spaces go, so
                ' key "B2" is found as ",B2," while key "2" is not, since ",2," does not occur.
                mCONCEPTOS_PREVISION_SOCIAL = mCONCEPTO.Clave.Trim & ","
                ' A concept counts when its key appears as a whole entry in
                ' ConceptosPrevisionSocial and its type is "P". InStr gives 0 when absent, which
                ' makes the test false, so the list needs a comma after every key, the last one
                ' included.
                If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", ""), "," & mCONCEPTOS_PREVISION_SOCIAL) And mCONCEPTO.TipoConcepto.Trim = "P" Then
                    ' Totals are added to concept 49 as it stands, with no reset first, so it ends
                    ' up holding its value on entry plus the listed "P" concept Totals.
                    mCONC("49").Total += mCONCEPTO.Total
                End If
            Next
            ' The exempt part EX49 is the concept 49 total, limited to mSalarioDiario, plus the
            ' exempt amount of concept 45.
            mCONC("EX49").Total = IIf(mCONC("49").Total > mSalarioDiario, mSalarioDiario, mCONC("49").Total) + mCONC("45").Exento

        Catch ex As Exception
            ' An exception here leaves 49 and EX49 with whatever part of the work was done before
            ' it.
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try
    End Function


End Class
