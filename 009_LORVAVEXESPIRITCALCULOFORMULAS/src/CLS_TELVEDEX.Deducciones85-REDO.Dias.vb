' Computes one worker's payroll concept values for a period by writing Cap1 and Total on entries
' of a shared concept collection keyed by concept code. Each routine receives the worker, the
' period and the collection, reads global parameters and data tables, and changes the collection
' in place; none sets a return value. The fixed-amount deductions copy a captured amount or a
' looked-up overdraft into Total, and the rounding routine moves the cents of TOTA into REDO and
' DEDU for workers paid in cash. The day-count routines use a hand-captured value first; otherwise
' they count the worker's absence or incapacity rows within a date window built from the period
' and the worker's last movement date, and some cap the count at six. Errors are shown in a
' message box and then swallowed, so a failing routine leaves its concepts as they were and the
' caller carries on.
Option Strict Off
Option Explicit On

Partial Public Class CLS_TELVEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 85 takes the amount in Cap1 as its Total without checking Capturado, so an
    ''' uncaptured concept gets whatever value Cap1 currently holds.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With

        Catch ex As Exception
            ' Any failure ends here, such as a concept code missing from the collection. The
            ' message names the routine, Total keeps its previous value, and the caller is not
            ' told.
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 85, applied to concept 86: Total always mirrors Cap1.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overdraft concept 99 is recalculated on every call. Any captured Cap1 is replaced by the
    ''' lookup result, and that result is then copied into Total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                ' The lookup is keyed by the trimmed worker key, the period's current sequence and
                ' the period key, in that order.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, _
                                                             mPERIODO.SecuenciaActual, _
                                                             mPERIODO.Clave)

                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Moves the fractional part of TOTA into the REDO concept so that TOTA becomes a whole amount,
    ''' and adds the same fraction to DEDU.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Only workers whose payment type, after trimming and upper-casing, equals
                ' EFECTIVO are rounded; for every other worker, REDO, TOTA and DEDU are left
                ' untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim mREDO As Double

                    ' Math.Round with zero digits uses banker's rounding, so exact halves go to
                    ' the even whole number: 1234.50 becomes 1234, while 1235.50 becomes 1236.
                    Dim mENTERO As Double = Math.Round(.Item("TOTA").Total, 0)

                    ' The difference is the amount being dropped, and it can be negative. TOTA
                    ' 1234.56 rounds to 1235, giving -0.44; TOTA 1234.40 rounds to 1234, giving
                    ' 0.40.
                    mREDO = .Item("TOTA").Total - mENTERO

                    ' Rounding to two places removes binary floating-point residue left by the
                    ' subtraction, such as 0.40000000000009, before the value is stored.
                    mREDO = Math.Round(mREDO, 2)

                    ' REDO keeps the fraction and TOTA keeps the whole amount, so REDO plus the
                    ' new TOTA equals the TOTA that was read, to two decimals.
                    .Item("REDO").Total = mREDO
                    .Item("TOTA").Total = mENTERO

                    ' DEDU receives the same signed amount, so a negative REDO lowers DEDU: with
                    ' TOTA 1234.56, DEDU drops by 0.44. TOTA is read as it stands at call time, so
                    ' only amounts added to it before this routine are rounded. A second call
                    ' finds TOTA already whole, stores 0 in REDO and leaves DEDU unchanged.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Capturado marks a value entered by hand, and only then is Cap1 used as the day
                ' count. When DAGU is not captured, its Total keeps whatever it already held.
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Same rule as DAGU, applied to DPTU: Total changes only when a value was
                ' captured.
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts the worker's rows of type F in gdtFALTAS within the period window and stores the
    ''' count in DIASF. It is declared Overridable, so a subclass may replace this rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                               ByVal mPERIODO As CLS_PERIODO,
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' Of these nested With blocks, only the innermost one, mPERIODO, supplies the
            ' dot-prefixed names. So .FechaCorteInicial, .FechaInicial and the other dates below
            ' belong to the period, not to the worker or the concepts.
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        ' A captured value wins: Total is copied from Cap1 and the table count is
                        ' skipped entirely.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                            Exit Function
                        End If

                        ' When PagoVigencia holds anything other than NO, nothing is computed and
                        ' DIASF keeps its earlier Cap1 and Total.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            ' TipoCorteAusentismo A selects the period's cut-off dates as the
                            ' window; any other value uses the period's own start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            ' If the worker's last movement date falls inside the window,
                            ' inclusive at both ends, counting starts from that date. With a
                            ' window of 01/03 to 15/03 and a last movement on 08/03, only 08/03
                            ' through 15/03 are counted. A movement date outside the window leaves
                            ' the window unchanged.
                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The filter picks the worker's rows by the trimmed key in cve146,
                            ' with fha194 between the two dates, which are written into the filter
                            ' text as dd/MM/yyyy, and with tipo F.
                            mSTR = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                    " and (tipo ='F')"
                            ' Each matching row counts as one day. No rows gives 0, and that 0 is
                            ' still written to both Cap1 and Total. A malformed filter throws, and
                            ' the handler below catches it.
                            mDIAS = gdtFALTAS.Select(mSTR).Length

                            ' For periods whose category begins with S, the count is capped at
                            ' six: eight matching rows store 6, and five rows store 5. Categoria
                            ' is not trimmed here, so only its very first character is tested.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            ' Cap1 is overwritten as well as Total, so the computed count replaces
                            ' any earlier uncaptured value in both fields.
                            mCONCEPTOS.Item("DIASF").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASF").Total = mDIAS
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try



    End Function

    ''' <summary>
    ''' Same flow as DIASF, but counts tipo U rows in gdtFALTAS into DIASU and applies no six-day
    ''' cap.
    ''' </summary>
    Public Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASU").Capturado = True Then
                            mCONCEPTOS.Item("DIASU").Total = mCONCEPTOS.Item("DIASU").Cap1
                            Exit Function
                        End If

                        ' The count runs only when PagoVigencia is NO; otherwise DIASU is left as
                        ' it was.
                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSTR = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                    " and (tipo ='U')"

                            ' The row count is stored uncapped, whatever the period category is.
                            mDIAS = gdtFALTAS.Select(mSTR).Length

                            mCONCEPTOS.Item("DIASU").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASU").Total = mDIAS

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASU_DiasPermisoSinGoceApoyo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as DIASF, but the rows come from gdtAUSENTISMOSc instead of gdtFALTAS, with tipo Z
    ''' and no cap.
    ''' </summary>
    Public Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASZ").Capturado = True Then
                            mCONCEPTOS.Item("DIASZ").Total = mCONCEPTOS.Item("DIASZ").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSTR = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                    " and (tipo ='Z')"

                            ' gdtAUSENTISMOSc is filtered with the same cve146 and fha194 column
                            ' names used for gdtFALTAS, so the table must carry those columns or
                            ' Select throws.
                            mDIAS = gdtAUSENTISMOSc.Select(mSTR).Length

                            mCONCEPTOS.Item("DIASZ").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASZ").Total = mDIAS

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASZ_DiasPermisoConGoceContingencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Counts tipo PP rows in gdtAUSENTISMOSc into DPXP. Unlike its neighbours, it has no
    ''' PagoVigencia test, so the count runs whatever that parameter holds, and no six-day cap
    ''' applies.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.TipoCorteAusentismo = "A" Then
                            mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                        Else
                            mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                        End If

                        If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                            mFECHA_I = mTRABAJADOR.FechaUltimoMov
                        End If

                        ' The tipo here is the two-character code PP, and the filter's equality
                        ' matches it exactly, so rows of type P are not counted.
                        mSTR = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                " and (fha194>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                " and fha194<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                " and (tipo ='PP')"

                        mDIAS = gdtAUSENTISMOSc.Select(mSTR).Length

                        mCONCEPTOS.Item("DPXP").Cap1 = mDIAS
                        mCONCEPTOS.Item("DPXP").Total = mDIAS

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as DIASF for tipo J rows in gdtFALTAS, stored in DIASJ, including the six-day cap
    ''' for categories starting with S.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASJ").Capturado = True Then
                            mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSTR = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (fha194>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                    " and fha194<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                    " and (tipo ='J')"

                            mDIAS = gdtFALTAS.Select(mSTR).Length

                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASJ").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASJ").Total = mDIAS

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try

    End Function

    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                           ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            ' TipoCorteIncapacidades A picks the period's cut-off dates; any other
                            ' value picks the period's start and end dates.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Both tipo and clasificacion must match, so the three incapacity
                            ' routines split one table by clasificacion: E here, M for DIASM and T
                            ' for DIAST.
                            mSTR = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                   " and (FECHA>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                   " and FECHA<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                   " and (tipo ='I') and (clasificacion = 'E')"
                            mDIAS = gdtINCAPACIDADES.Select(mSTR).Length

                            ' Categoria is trimmed before its first character is tested, so a
                            ' value with leading spaces still triggers the cap of 6 here.
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DINCAP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DINCAP").Total = mDIAS

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same as DINCAP, but for clasificacion M, stored in DIASM; here Categoria is tested without
    ''' trimming.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                  ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSTR = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (FECHA>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                    " and FECHA<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                    " and (tipo ='I') and (clasificacion = 'M')"
                            mDIAS = gdtINCAPACIDADES.Select(mSTR).Length

                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASM").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASM").Total = mDIAS

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as DINCAP, but for clasificacion T, stored in DIAST; here Categoria is tested without
    ''' trimming.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSTR = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')" & _
                                    " and (FECHA>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                    " and FECHA<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                    " and (tipo ='I') and (clasificacion = 'T')"
                            mDIAS = gdtINCAPACIDADES.Select(mSTR).Length

                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIAST").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIAST").Total = mDIAS

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same flow as DIASF for tipo O rows in gdtFALTAS, stored in DIASO with the six-day cap for
    ''' categories starting with S.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            mSTR = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                   " and (fha194>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                   " and fha194<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                   " and (tipo ='O')"
                            mDIAS = gdtFALTAS.Select(mSTR).Length

                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASO").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASO").Total = mDIAS

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Same flow as DIASF for tipo P rows in gdtFALTAS, stored in DIASP with the six-day cap for
    ''' categories starting with S.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                             ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mSTR As String

                        Dim mFECHA_I As DateTime
                        Dim mFECHA_F As DateTime

                        Dim mDIAS As Integer = 0

                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                            Exit Function
                        End If

                        If gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                mFECHA_I = .FechaCorteInicial : mFECHA_F = .FechaCorteFinal
                            Else
                                mFECHA_I = .FechaInicial : mFECHA_F = .FechaFinal
                            End If

                            If (mTRABAJADOR.FechaUltimoMov >= mFECHA_I And mTRABAJADOR.FechaUltimoMov <= mFECHA_F) Then
                                mFECHA_I = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The tipo literal is built by concatenation, but the resulting filter
                            ' text is the same as a plain tipo ='P'.
                            mSTR = "(cve146='" & mTRABAJADOR.Clave.Trim & "')" & _
                                   " and (fha194>='" & Format(mFECHA_I, "dd/MM/yyyy") & "'" & _
                                   " and fha194<='" & Format(mFECHA_F, "dd/MM/yyyy") & "')" & _
                                   " and (tipo ='" & "P" & "')"
                            mDIAS = gdtFALTAS.Select(mSTR).Length

                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAS > 6 Then
                                mDIAS = 6
                            End If

                            mCONCEPTOS.Item("DIASP").Cap1 = mDIAS
                            mCONCEPTOS.Item("DIASP").Total = mDIAS

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try


    End Function

End Class
