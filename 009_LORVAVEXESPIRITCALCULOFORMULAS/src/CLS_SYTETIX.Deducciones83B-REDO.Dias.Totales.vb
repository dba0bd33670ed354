' These routines fill entries of a shared concepts collection, keyed by short codes, for one
' worker and one period. Each routine takes the worker, the period and the collection, and writes
' the entry's Total and sometimes its Exento and Gravado. Day counts come either from captured
' values (Cap1 to Cap3) or from counting rows in the global tables gdtAUSENTISMOSc, gdtFALTAS and
' gdtINCAPACIDADES, filtered by worker key, date range and type. Order matters:
' c_DVIG_DiasTrabajados reads the DPXP total, c_49_PrevisionSocial reads the DVIG, DVAC, DPEND and
' DICG totals, and d_REDO_REDONDEO_ rewrites TOTA and adds to DEDU. Every routine catches its own
' exceptions and shows them in a message box, so the caller goes on with whatever values were
' already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO

Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO
#Region " FORMULAS "


    ''' <summary>
    ''' Total takes the first nonzero capture, checked in the order Cap1, Cap2, Cap3. For example,
    ''' Cap1=0, Cap2=150, Cap3=80 gives Total=150. When all three are zero, no branch runs and Total
    ''' keeps its earlier value; DVAC and DIPE instead reset it to 0 in that case.
    ''' </summary>
    Public Function d_83B_DTO_OFTALMOLOGO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("83B").Cap1 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap1
                ElseIf .Item("83B").Cap2 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap2
                ElseIf .Item("83B").Cap3 <> 0 Then
                    .Item("83B").Total = .Item("83B").Cap3
                End If
            End With
        Catch exception As Exception
            ' Any exception raised while reading or writing an entry is shown with the routine
            ' name and then swallowed, so calculation continues with the entry as it stood.
            System.Windows.Forms.MessageBox.Show("d_83B_DTO_OFTALMOLOGO() : " & exception.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule as the 83B routine, applied to the 83C entry. An
    ''' all-zero capture leaves Total unchanged.
    ''' </summary>
    Public Function d_83C_DTO_DENTISTA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("83C").Cap1 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap1
                ElseIf .Item("83C").Cap2 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap2
                ElseIf .Item("83C").Cap3 <> 0 Then
                    .Item("83C").Total = .Item("83C").Cap3
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("d_83C_DTO_DENTISTA() : " & exception.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule, applied to the 83D entry.
    ''' </summary>
    Public Function d_83D_TARJETA_SALUD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("83D").Cap1 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap1
                ElseIf .Item("83D").Cap2 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap2
                ElseIf .Item("83D").Cap3 <> 0 Then
                    .Item("83D").Total = .Item("83D").Cap3
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("d_83D_TARJETA_SALUD() : " & exception.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule, applied to the 83E entry.
    ''' </summary>
    Public Function d_83E_LLAMADA_TEL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("83E").Cap1 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap1
                ElseIf .Item("83E").Cap2 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap2
                ElseIf .Item("83E").Cap3 <> 0 Then
                    .Item("83E").Total = .Item("83E").Cap3
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("d_83E_LLAMADA_TEL() : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Only a payment type that reads EFECTIVO after trimming and uppercasing is
                ' rounded. For any other payment type, TOTA, REDO and DEDU are left untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with zero digits uses the .NET default midpoint rule, which
                    ' rounds to even. So 1234.50 becomes 1234 and 1235.50 becomes 1236.
                    Dim logTOTAL As Double = Math.Round(.Item("TOTA").Total, 0)
                    ' The rounding amount is the original total minus the whole-number total. For
                    ' example, 1234.37 gives 0.37, and 1234.62 rounds up to 1235, giving -0.38.
                    Dim logREDO As Double = .Item("TOTA").Total - logTOTAL
                    ' Rounding to two decimals removes floating-point residue from the
                    ' subtraction, so a value such as 0.369999 is stored as 0.37.
                    logREDO = Math.Round(logREDO, 2)
                    ' REDO is written before TOTA is replaced, because its value comes from the
                    ' unrounded TOTA.
                    .Item("REDO").Total = logREDO
                    'Reemplaza valor bruto
                    .Item("TOTA").Total = logTOTAL
                    ' DEDU absorbs the cents taken off TOTA: it grows when TOTA was rounded down
                    ' and shrinks when TOTA was rounded up. A second run finds TOTA already whole,
                    ' so REDO becomes 0 and DEDU does not change.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("d_REDO_REDONDEO_ : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Only a captured entry gets Total = Cap1. An uncaptured DAGU keeps whatever Total
                ' it already held.
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Uses the same rule as DAGU: Total is copied from Cap1 only when the entry was
                ' captured.
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DPTU_DIAS_PTU_ : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Function c_49_PrevisionSocial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim logTOTAL As Double
            Dim logCLAVE As Object
            Dim logLIMITE As Double

            With mCONCEPTOS
                Dim logDIAS As Integer
                ' The exempt day count adds the totals of DVIG, DVAC, DPEND and DICG, so those
                ' routines must run first. Storing the sum in an Integer rounds any fractional
                ' sum.
                logDIAS = (.Item("DVIG").Total + _
                           .Item("DVAC").Total + _
                           .Item("DPEND").Total + _
                           .Item("DICG").Total)
                ' The daily rate is the UMA when the 49 entry's AplicaUma is exactly "SI", and
                ' SalarioMinimoDf otherwise. IIf evaluates both values before choosing one.
                ' Example: a rate of 100.81 times 15 days gives 1512.15.
                logLIMITE = IIf(.Item("49").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * logDIAS
                ' Truncation drops the fraction of the limit toward zero, so 1512.15 becomes 1512.
                logLIMITE = Decimal.Truncate(logLIMITE)

                ' Each key listed in ConceptosPrevisionSocial adds its Total to the 49 entry.
                ' Because the loop uses +=, any amount already in 49 stays part of the sum.
                For Each logCLAVE In gPARAMS02.ConceptosPrevisionSocial
                    .Item("49").Total += .Item(logCLAVE).Total
                Next

                ' The exempt amount is the smaller of the 49 total and the limit. A total of 2000
                ' against a limit of 1512 gives 1512 exempt and 488 taxed. A total of 900 gives
                ' 900 exempt and 0 taxed.
                logTOTAL = IIf(.Item("49").Total <= logLIMITE, .Item("49").Total, logLIMITE)
                .Item("EX49").Total = logTOTAL
                ' EXEN accumulates the exempt part, and PGR1 accumulates the excess over the
                ' limit. Both use +=, so they must have been prepared before this routine runs.
                .Item("EXEN").Total += .Item("EX49").Total
                .Item("PGR1").Total += (.Item("49").Total - .Item("EX49").Total)
                ' Exento and Gravado on entry 49 repeat the same split, so together they always
                ' equal the 49 total.
                .Item("49").Exento = logTOTAL
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_49_PrevisionSocial : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS.Item("DVAC")
                ' A captured entry takes its first nonzero capture. When all captures are zero,
                ' Total becomes 0 rather than keeping its earlier value.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the worker's DiasVacaciones is used, clamped so that
                    ' negatives become 0. For example, -2 gives 0 and 6 gives 6.
                    .Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DVAC_DiasVacaciones : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Inicializa variables
                        Dim logDIAS As Integer = 0
                        'Validar si el concepto fue capturado ó calculado
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            Dim logFECHA1 As Date
                            Dim logFECHA2 As Date
                            Dim logWHERE As String

                            'Validar el tipo de corte dependiendo el tipo de patrón
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                logFECHA1 = mPERIODO.FechaCorteInicial
                                logFECHA2 = mPERIODO.FechaCorteFinal
                            Else
                                logFECHA1 = mPERIODO.FechaInicial
                                logFECHA2 = mPERIODO.FechaFinal
                            End If

                            'Valida el periodo con la fecha de ingreso del trabajador
                            If mTRABAJADOR.FechaUltimoMov >= logFECHA1 And mTRABAJADOR.FechaUltimoMov <= logFECHA2 Then
                                logFECHA1 = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The row filter is a DataTable.Select expression. It matches the
                            ' trimmed worker key in cve146, fha194 between the two dates
                            ' inclusive, and type PP, with both dates written as dd/MM/yyyy
                            ' literals.
                            logWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                       " and (fha194>='" & Format(logFECHA1, "dd/MM/yyyy") & "'" & _
                                       " and fha194<='" & Format(logFECHA2, "dd/MM/yyyy") & "')" & _
                                       " and (tipo ='PP')"

                            ' Each matching absence row counts as one day, and an empty match
                            ' gives 0.
                            logDIAS = gdtAUSENTISMOSc.Select(logWHERE).Length
                            ' The computed count is also written to Cap1, so later code reading
                            ' Cap1 sees the same number as Total.
                            mCONCEPTOS.Item("DPXP").Cap1 = logDIAS
                            mCONCEPTOS.Item("DPXP").Total = logDIAS
                        End If

                    End With
                End With
            End With

        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & exception.Message)
        End Try

    End Function

    '/////////////////////////////////////////////////////////////////////////
    Public Function c_DPEND_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS.Item("DPEND")
                ' Only a captured DPEND entry gets Total = Cap1. Otherwise the pending days keep
                ' their earlier total, which c_49_PrevisionSocial then adds into its day count.
                If .Capturado Then
                    .Total = .Cap1
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DPEND_DiasPendientes : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DVIG_DiasTrabajados(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS.Item("DVIG")
                ' A captured DVIG entry is taken directly as Cap1, skipping every subtraction
                ' below.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    Dim logTRABAJADOS As Double
                    Dim logVACACIONES As Integer
                    Dim logPERMISOS As Integer

                    logTRABAJADOS = IIf(mTRABAJADOR.DiasTrabajados = 0 And mTRABAJADOR.DiasIncapacidad = 0, 0, mTRABAJADOR.DiasTrabajados)
                    logVACACIONES = mTRABAJADOR.DiasVacaciones
                    logPERMISOS = mTRABAJADOR.DiasPermiso
                    ' Worked days are reduced by vacation days, permit days and the current DPXP
                    ' total, so DPXP must be calculated first. Example: 15 worked, 2 vacation, 1
                    ' permit and 3 paternity days give 9.
                    mCONCEPTOS.Item("DVIG").Total = logTRABAJADOS - logVACACIONES - logPERMISOS - mCONCEPTOS.Item("DPXP").Total

                    ' Negative results are clamped to zero. For example, 5 - 4 - 1 - 3 = -3 is
                    ' stored as 0.
                    .Total = IIf(.Total > 0, .Total, 0)
                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DiasTrabajados : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DVIG_DiasTrabajadosContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS.Item("DVIG")
                ' This variant writes the same DVIG entry as c_DVIG_DiasTrabajados, and a capture
                ' wins over the calculation here as well.
                If .Capturado Then
                    .Total = .Cap1
                Else
                    Dim logTRABAJADOS As Double


                    logTRABAJADOS = mTRABAJADOR.DiasTrabajados


                    ' Uncaptured, DVIG becomes the worker's DiasTrabajados unchanged, with no
                    ' vacation, permit or paternity subtraction and no clamp at zero.
                    .Total = logTRABAJADOS


                End If
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DVIG_DiasTrabajadosContingencia : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DAUS_DiasAusentismo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Inicializa variables
                        Dim logDIAS As Integer = 0
                        Dim logWHERE As String
                        Dim logFECHA As Date

                        'Valida el periodo con la fecha de ingreso del trabajador
                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            logFECHA = mTRABAJADOR.FechaUltimoMov
                        Else
                            logFECHA = .FechaCorteInicial
                        End If

                        ' In gdtFALTAS, only rows of type F or R count as absence days.
                        logWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                   " and (fha194>='" & Format(logFECHA, "dd/MM/yyyy") & "'" & _
                                   " and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "')" & _
                                   " and (tipo in ('F','R'))"

                        logDIAS = gdtFALTAS.Select(logWHERE).Length
                        ' A worker with zero DiasTrabajados gets DAUS = 0 even when matching
                        ' absence rows exist.
                        If mTRABAJADOR.DiasTrabajados = 0 Then
                            mCONCEPTOS.Item("DAUS").Total = 0
                        Else
                            mCONCEPTOS.Item("DAUS").Total = logDIAS
                        End If

                    End With
                End With
            End With

        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DAUS_DiasAusentismo: " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DIPE_DiasPermisoSinGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Inicializa variables
                        Dim logDIAS As Integer = 0
                        With mCONCEPTOS.Item("DIPE")
                            ' A captured entry takes its first nonzero capture, or 0 when all
                            ' captures are zero, and no table lookup is done.
                            If .Capturado Then
                                If .Cap1 <> 0 Then
                                    .Total = .Cap1
                                ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                                ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                                Else
                                    .Total = 0
                                End If
                            Else
                                Dim logWHERE As String
                                Dim logFECHA As Date

                                'Valida el periodo con la fecha de ingreso del trabajador
                                If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                                    logFECHA = mTRABAJADOR.FechaUltimoMov
                                Else
                                    logFECHA = mPERIODO.FechaCorteInicial
                                End If

                                ' In gdtFALTAS, rows of type P or O count as unpaid permit days,
                                ' up to the cutoff end date.
                                logWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                           " and (fha194>='" & Format(logFECHA, "dd/MM/yyyy") & "'" & _
                                           " and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" & _
                                           " and (tipo in ('P','O'))"

                                logDIAS = gdtFALTAS.Select(logWHERE).Length
                                mCONCEPTOS.Item("DIPE").Total = logDIAS
                            End If
                        End With

                    End With
                End With
            End With

        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DIPE_DiasPermisoSinGoce: " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DICG_DiasPermisoConGoce(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' DICG has no capture branch, so every run recounts it from gdtAUSENTISMOSc and replaces
        ' any earlier Total. The count also feeds the exempt day total in c_49_PrevisionSocial.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        'Inicializa variables
                        Dim logDIAS As Integer = 0
                        Dim logWHERE As String
                        Dim logFECHA As Date

                        'Valida el periodo con la fecha de ingreso del trabajador
                        If mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Then
                            logFECHA = mTRABAJADOR.FechaUltimoMov
                        Else
                            logFECHA = .FechaCorteInicial
                        End If

                        logWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                   " and (fha194>='" & Format(logFECHA, "dd/MM/yyyy") & "'" & _
                                   " and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "')" & _
                                   " and (tipo ='C')"

                        ' The count uses gdtAUSENTISMOSc, not gdtFALTAS, with type C rows between
                        ' the start date and the cutoff end.
                        logDIAS = gdtAUSENTISMOSc.Select(logWHERE).Length
                        mCONCEPTOS.Item("DICG").Total = logDIAS
                    End With
                End With
            End With

        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DICG_DiasPermisoConGoce: " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Function c_DDESC_DiasDescanso(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS.Item("DDESC")
                ' A captured entry takes its first nonzero capture, or 0. Without a capture, Total
                ' comes from the worker's DiasDescanso as is.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mTRABAJADOR.DiasDescanso
                End If
                ' Exento and Gravado are reset to 0 on every run, whichever branch set Total.
                .Exento = 0
                .Gravado = 0
            End With

        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DDESC_DiasDescanso : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DINC_DiasIncapacidadGeneral(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim logINCAPACIDADES As Integer = 0
            With mTRABAJADOR
                ' The general disability count is kept in the DINCAP entry. Capture handling
                ' follows the same first-nonzero-or-zero rule used above.
                With mCONCEPTOS.Item("DINCAP")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    Else
                        Dim logSELECT As String
                        Dim logROWS() As DataRow
                        logSELECT = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "')" & _
                                    " and (fecha>='" & Format(gPARAMS02.FechaIncapacidadInicial, "dd/MM/yyyy") & "'" & _
                                    " and fecha<='" & Format(gPARAMS02.FechaIncapacidadFinal, "dd/MM/yyyy") & "')" & _
                                    " and (tipo = 'I')" & _
                                    " and (clasificacion = 'E')"

                        logROWS = gdtINCAPACIDADES.Select(logSELECT)
                        ' logINCAPACIDADES starts at 0, so if Select returns Nothing the Total is
                        ' still set, to 0.
                        If Not logROWS Is Nothing Then logINCAPACIDADES = logROWS.Length
                        .Total = logINCAPACIDADES
                    End If
                    ' Exento and Gravado are zeroed after either branch.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DINC_DiasIncapacidadGeneral : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DIMA_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim logINCAPACIDADES As Integer

            With mTRABAJADOR
                ' The maternity count is kept in the DIASM entry. It uses the same capture rule
                ' and the same global disability date range as the DINCAP count.
                With mCONCEPTOS.Item("DIASM")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else
                        Dim logSELECT As String
                        Dim logROWS() As DataRow
                        logSELECT = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "')" & _
                                    " and (fecha>='" & Format(gPARAMS02.FechaIncapacidadInicial, "dd/MM/yyyy") & "'" & _
                                    " and fecha<='" & Format(gPARAMS02.FechaIncapacidadFinal, "dd/MM/yyyy") & "')" & _
                                    " and (tipo = 'I')" & _
                                    " and (clasificacion = 'M')"

                        logROWS = gdtINCAPACIDADES.Select(logSELECT)
                        ' logINCAPACIDADES has the Integer default of 0, so Total becomes 0 when
                        ' no array comes back.
                        If Not logROWS Is Nothing Then logINCAPACIDADES = logROWS.Length
                        .Total = logINCAPACIDADES

                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DIMA_DiasIncapacidadMaternidad : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DIRT_DiasIncapacidadRiesgo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim logINCAPACIDADES As Integer

            ' The work-risk count is kept in the DIAST entry, and a capture again takes priority
            ' over the table.
            With mCONCEPTOS.Item("DIAST")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    Dim logROWS() As DataRow
                    ' This filter has no tipo condition, so every 'T' row of the worker within the
                    ' disability dates counts. Like the general and maternity counts, it is limited
                    ' to the disability dates.
                    logROWS = gdtINCAPACIDADES.Select("CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave & "' and clasificacion='T'" & _
                                    " and (fecha>='" & Format(gPARAMS02.FechaIncapacidadInicial, "dd/MM/yyyy") & "'" & _
                                    " and fecha<='" & Format(gPARAMS02.FechaIncapacidadFinal, "dd/MM/yyyy") & "')")
                    ' The row count becomes Total; with no array, the Integer default of 0 is
                    ' used.
                    If Not logROWS Is Nothing Then logINCAPACIDADES = logROWS.Length
                    .Total = logINCAPACIDADES
                End If
                ' Exento and Gravado are cleared after either branch.
                .Exento = 0
                .Gravado = 0

            End With
        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DIRT_DiasIncapacidadRiesgo : " & exception.Message)
        End Try

    End Function
    '/////////////////////////////////////////////////////////////////////////
    Public Overridable Function c_DIASS_DiasSuspensionoCastigo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS.Item("DIASS")

                        'Validar si el concepto fue capturado
                        If .Capturado Then
                            .Total = .Cap1
                        Else
                            Dim logWHERE As String
                            Dim logROWS() As DataRow

                            'Seleccionando faltas del trabajador según el periodo de corte
                            logWHERE = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                        " and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "'" & _
                                        " and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" & _
                                        " and (tipo IN ('S'))"

                            logROWS = gdtFALTAS.Select(logWHERE)

                            'Se graba el total de faltas seleccionadas
                            If Not logROWS Is Nothing Then
                                .Total = logROWS.Length
                            End If
                        End If

                        'Se inicializan Gravado y Exento
                        .Exento = 0
                        .Gravado = 0
                    End With
                End With
            End With

        Catch exception As Exception
            System.Windows.Forms.MessageBox.Show("c_DIASS_DiasSuspensionoCastigo : " & exception.Message)
        End Try

    End Function
#End Region

End Class
