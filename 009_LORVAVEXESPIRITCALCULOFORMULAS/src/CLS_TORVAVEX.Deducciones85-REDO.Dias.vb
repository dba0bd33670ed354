' Payroll formula routines for one worker and one period. Each routine reads and writes concept
' entries in the shared CLS_COLLECTION_CONCEPTOS by code, setting Cap1 and/or Total. The simple
' deductions copy a captured amount into Total, and the overdraft concept pulls its amount from
' CLS_CONCEPTO.GetSobreGiro. REDO rounds the net total TOTA for cash-paid workers and moves the
' cents into DEDU, so it needs TOTA and DEDU already computed. The day-count concepts use a
' captured value when present; otherwise they count matching rows in the global DataTables
' gdtFALTAS, gdtAUSENTISMOSc or gdtINCAPACIDADES within a date window set by gPARAMS02. Every
' routine returns Nothing and reports any exception in a message box instead of rethrowing it.
Imports LORVAVEX.ESPIRIT.CALCULO.BASE
Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO

#Region " CONCEPTOS NORMALES "

    ''' <summary>
    ''' Sets concept "85" Total to its captured Cap1 amount as is. The worker and period arguments
    ''' are not used. With no Return statement, the Object result is always Nothing.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("85").Total = .Item("85").Cap1

            End With

        Catch ex As Exception
            ' An exception, for example from a failed Item lookup, is shown with the routine name
            ' and then swallowed, so the calculation goes on and concept 85 keeps the Total it had
            ' before.
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same copy of Cap1 into Total as concept 85, applied to concept "86". Errors are likewise
    ''' shown and swallowed.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                .Item("86").Total = .Item("86").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the overdraft concept "99" from an external lookup rather than from captured input,
    ''' then mirrors it into Total.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                ' Cap1 is overwritten on every run with the value GetSobreGiro returns for the
                ' trimmed worker key, the period's current sequence and the period key, so any
                ' amount captured by hand for "99" is replaced before Total copies it.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net total TOTA to whole units for cash-paid workers and records the removed
    ''' fraction as concept REDO, folded into DEDU. Run it only after TOTA and DEDU hold their final
    ''' values for the period. A second call finds TOTA already whole, so it sets REDO to 0 and adds
    ''' nothing more, while DEDU keeps the first adjustment.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                ' Trim and UCase let padded or mixed-case values such as " Efectivo " match. Any
                ' other pay type skips the whole block and leaves REDO, TOTA and DEDU untouched.
                Dim mTIPO_PAGO As String = UCase(mTRABAJADOR.TipoPago.Trim)

                'solo para empleados con pago en efectivo

                If mTIPO_PAGO = "EFECTIVO" Then

                    Dim mTOTA_redondeo As Double

                    mTOTA_redondeo = .Item("TOTA").Total  'injerta el redondeo decimal primero
                    ' Math.Round without a mode uses banker's rounding at the midpoint: 1234.5
                    ' becomes 1234 and 1235.5 becomes 1236.
                    mTOTA_redondeo = Math.Round(mTOTA_redondeo, 0)

                    ' REDO is the original TOTA minus the rounded value, rounded again to two
                    ' decimals to drop floating-point residue. Example: TOTA 1234.56 rounds to
                    ' 1235, giving REDO -0.44. TOTA 1234.40 rounds to 1234, giving REDO 0.40.
                    Dim mREDO As Double = (.Item("TOTA").Total - mTOTA_redondeo)
                    mREDO = Math.Round(mREDO, 2)

                    .Item("REDO").Total = mREDO

                    .Item("TOTA").Total = mTOTA_redondeo

                    ' Adding REDO to DEDU moves the same amount the total lost or gained. With
                    ' TOTA 1234.56, DEDU falls by 0.44 while TOTA rises by 0.44. With 1234.40,
                    ' DEDU rises by 0.40 while TOTA falls by 0.40.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#End Region
#Region " CONCEPTOS ESPECIALES "
    ''' <summary>
    ''' Copies the captured aguinaldo day count into Total only when DAGU was captured. When it was
    ''' not, nothing is computed and Total keeps its previous value.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("DAGU").Capturado Then

                    .Item("DAGU").Total = .Item("DAGU").Cap1

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Same rule as DAGU for concept DPTU: Total takes Cap1 only when captured, and is otherwise
    ''' left unchanged.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS

                If .Item("DPTU").Capturado Then

                    .Item("DPTU").Total = .Item("DPTU").Cap1

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Day count for concept DIASF. A captured Cap1 wins. Otherwise, when PagoVigencia is "NO", it
    ''' counts the worker's rows of tipo 'F' in gdtFALTAS inside the absence window. The count is
    ''' capped at 6 for categories starting with "S" and written to both Cap1 and Total. The other
    ''' absence and incapacity routines below repeat this pattern with a different table, type code
    ''' or cap rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
         ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIASF As Integer = 0

                        If mCONCEPTOS.Item("DIASF").Capturado Then 'Si se capturo concepto

                            ' A captured value is copied as is, with no window, table lookup or
                            ' six-day cap applied.
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                        Else

                            ' Counting happens only when this parameter equals "NO" exactly. For
                            ' any other value, including "no", DIASF is not recomputed and keeps
                            ' whatever Cap1 and Total it already had.
                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia

                            If mCondicionVigencia = "NO" Then

                                Dim mCondicionCAUSA, mCondicionFECHA As String
                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                ' "A" selects the period's cut-off dates as the window; any other
                                ' value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If


                                ' When the worker's last movement date falls inside the window
                                ' (both ends inclusive), counting starts from that date instead.
                                ' Example: window 01/03 to 15/03 and last movement on 10/03 means
                                ' only rows from 10/03 to 15/03 are counted. A movement outside
                                ' the window leaves the start unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                mCondicionCAUSA = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                                ' Both bounds are inclusive and are written into the
                                ' DataTable.Select filter as dd/MM/yyyy literals. The tipo 'F'
                                ' clause keeps only rows of that type from the shared table.
                                mCondicionFECHA = "(fha194>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='F')"

                                ' The number of matching rows becomes the day count. It is 0 when
                                ' the worker has no rows in the window.
                                mDIASF = gdtFALTAS.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                ' Only the first character of Categoria is tested, without
                                ' trimming. A category like "SEM" with 8 matching rows yields 6,
                                ' while any category not starting with "S" keeps the full count.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASF > 6 Then

                                    mDIASF = 6

                                End If

                                ' Both fields get the computed count, so later formulas reading
                                ' either Cap1 or Total see the same value.
                                mCONCEPTOS.Item("DIASF").Cap1 = mDIASF
                                mCONCEPTOS.Item("DIASF").Total = mDIASF

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            ' On error the message names DIASF and the concept keeps whatever values were set
            ' before the failure.
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day count for concept DIASU, following the DIASF pattern with rows of tipo 'U' from
    ''' gdtFALTAS.
    ''' </summary>
    Public Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
             ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIASU As Integer = 0

                        If mCONCEPTOS.Item("DIASU").Capturado Then 'Si se capturo concepto

                            mCONCEPTOS.Item("DIASU").Total = mCONCEPTOS.Item("DIASU").Cap1

                        Else

                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia

                            If mCondicionVigencia = "NO" Then

                                Dim mCondicionCAUSA, mCondicionFECHA As String

                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If


                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                mCondicionCAUSA = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                                mCondicionFECHA = "(fha194>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='U')"

                                ' Unlike DIASF, this count has no six-day cap for "S" categories,
                                ' so every matching row in the window is counted.
                                mDIASU = gdtFALTAS.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                mCONCEPTOS.Item("DIASU").Cap1 = mDIASU
                                mCONCEPTOS.Item("DIASU").Total = mDIASU

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASU_DiasPermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Day count for concept DIASZ. It follows the DIASF window and capture rules but reads
    ''' gdtAUSENTISMOSc instead of gdtFALTAS, filtering on tipo 'Z'.
    ''' </summary>
    Public Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIASZ As Integer = 0

                        If mCONCEPTOS.Item("DIASZ").Capturado Then 'Si se capturo concepto

                            mCONCEPTOS.Item("DIASZ").Total = mCONCEPTOS.Item("DIASZ").Cap1

                        Else

                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia

                            If mCondicionVigencia = "NO" Then

                                Dim mCondicionCAUSA, mCondicionFECHA As String

                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If


                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                mCondicionCAUSA = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                                mCondicionFECHA = "(fha194>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='Z')"

                                ' No six-day cap follows, so the full row count from
                                ' gdtAUSENTISMOSc is stored.
                                mDIASZ = gdtAUSENTISMOSc.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                mCONCEPTOS.Item("DIASZ").Cap1 = mDIASZ
                                mCONCEPTOS.Item("DIASZ").Total = mDIASZ

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASZ_DiasPermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day count for concept DPXP from gdtAUSENTISMOSc rows of tipo 'PP'. Unlike the other counters
    ''' here, it does not check PagoVigencia, so an uncaptured DPXP is recomputed whatever that
    ''' parameter holds.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIASPXP As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado Then 'Si se capturo concepto

                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1

                        Else

                            Dim mCondicionCAUSA, mCondicionFECHA As String

                            Dim mFechaA_Vigencia As Date
                            Dim mFechaS_Vigencia As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then

                                mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                            Else

                                mFechaA_Vigencia = mPERIODO.FechaInicial
                                mFechaS_Vigencia = mPERIODO.FechaFinal

                            End If


                            If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                            End If

                            mCondicionCAUSA = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                            ' The type code here is the two-character 'PP'; the filter matches it
                            ' exactly.
                            mCondicionFECHA = "(fha194>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            ' No six-day cap is applied to this count.
                            mDIASPXP = gdtAUSENTISMOSc.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                            mCONCEPTOS.Item("DPXP").Cap1 = mDIASPXP
                            mCONCEPTOS.Item("DPXP").Total = mDIASPXP

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Day count for concept DIASJ, following the DIASF pattern and six-day cap with gdtFALTAS rows
    ''' of tipo 'J'.
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIASJ As Integer = 0

                        If mCONCEPTOS.Item("DIASJ").Capturado Then 'Si se capturo concepto

                            mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1

                        Else

                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia

                            If mCondicionVigencia = "NO" Then


                                Dim mCondicionCAUSA, mCondicionFECHA As String

                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If


                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                mCondicionCAUSA = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                                mCondicionFECHA = "(fha194>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='J')"

                                mDIASJ = gdtFALTAS.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                ' Same cap as DIASF: at most 6 days when the untrimmed category
                                ' starts with "S".
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASJ > 6 Then

                                    mDIASJ = 6

                                End If

                                mCONCEPTOS.Item("DIASJ").Cap1 = mDIASJ
                                mCONCEPTOS.Item("DIASJ").Total = mDIASJ

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day count for concept DINCAP from gdtINCAPACIDADES. It keeps the capture and PagoVigencia
    ''' rules, but its window comes from TipoCorteIncapacidades rather than TipoCorteAusentismo.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDINCAP As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado Then

                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1

                        Else

                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia

                            If mCondicionVigencia = "NO" Then

                                Dim mCondicionCAUSA, mCondicionFECHA As String

                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                ' The incapacity counters share this parameter, so changing it
                                ' moves the window for DINCAP, DIASM and DIAST together but not
                                ' for the absence counters.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If

                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                ' This table uses its own column names (CLAVE_TRABAJADOR, FECHA)
                                ' instead of cve146 and fha194.
                                mCondicionCAUSA = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')"

                                ' Rows must have tipo 'I' and clasificacion 'E'. The sibling
                                ' routines split the same table by clasificacion 'M' and 'T', so a
                                ' row counts toward at most one of them.
                                mCondicionFECHA = "(FECHA>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                                mDINCAP = gdtINCAPACIDADES.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                ' Here Categoria is trimmed before its first character is tested,
                                ' so " S..." is capped at 6 in this routine but not in the others,
                                ' which test the untrimmed value.
                                If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And mDINCAP > 6 Then

                                    mDINCAP = 6

                                End If

                                mCONCEPTOS.Item("DINCAP").Cap1 = mDINCAP
                                mCONCEPTOS.Item("DINCAP").Total = mDINCAP

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day count for concept DIASM, same as DINCAP but counting gdtINCAPACIDADES rows with
    ''' clasificacion 'M'.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIASM As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado Then

                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1

                        Else

                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia

                            If mCondicionVigencia = "NO" Then

                                Dim mCondicionCAUSA, mCondicionFECHA As String

                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If


                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                mCondicionCAUSA = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')"

                                mCondicionFECHA = "(FECHA>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                                mDIASM = gdtINCAPACIDADES.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                ' The category is not trimmed here, unlike DINCAP, so a leading
                                ' space prevents the six-day cap.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASM > 6 Then

                                    mDIASM = 6

                                End If

                                mCONCEPTOS.Item("DIASM").Cap1 = mDIASM
                                mCONCEPTOS.Item("DIASM").Total = mDIASM

                            End If

                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day count for concept DIAST, same as DINCAP but counting gdtINCAPACIDADES rows with
    ''' clasificacion 'T'.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIAST As Integer = 0

                        If mCONCEPTOS.Item("DIAST").Capturado Then

                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1

                        Else

                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia

                            If mCondicionVigencia = "NO" Then


                                Dim mCondicionCAUSA, mCondicionFECHA As String

                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                If gPARAMS02.TipoCorteIncapacidades = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If


                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                mCondicionCAUSA = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "')"

                                mCondicionFECHA = "(FECHA>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and FECHA<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"

                                mDIAST = gdtINCAPACIDADES.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                ' Cap to 6 days for categories whose untrimmed first character is
                                ' "S".
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIAST > 6 Then

                                    mDIAST = 6

                                End If

                                mCONCEPTOS.Item("DIAST").Cap1 = mDIAST
                                mCONCEPTOS.Item("DIAST").Total = mDIAST

                            End If


                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Day count for concept DIASO, following the DIASF pattern with gdtFALTAS rows of tipo 'O' and
    ''' the absence cut-off parameter.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIASO As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado Then

                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1

                        Else

                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia

                            If mCondicionVigencia = "NO" Then


                                Dim mCondicionCAUSA, mCondicionFECHA As String

                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If


                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                mCondicionCAUSA = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                                mCondicionFECHA = "(fha194>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='O')"

                                mDIASO = gdtFALTAS.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                ' For "S" categories, more than 6 matching rows still store 6.
                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASO > 6 Then

                                    mDIASO = 6

                                End If

                                mCONCEPTOS.Item("DIASO").Cap1 = mDIASO
                                mCONCEPTOS.Item("DIASO").Total = mDIASO

                            End If


                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Day count for concept DIASP, following the DIASF pattern with gdtFALTAS rows of tipo 'P'. It
    ''' is recomputed only when not captured and PagoVigencia is "NO".
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDIASP As Integer = 0

                        If mCONCEPTOS.Item("DIASP").Capturado Then

                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1

                        Else

                            Dim mCondicionVigencia As String = gPARAMS02.PagoVigencia


                            If mCondicionVigencia = "NO" Then

                                Dim mCondicionCAUSA, mCondicionFECHA As String

                                Dim mFechaA_Vigencia As Date
                                Dim mFechaS_Vigencia As Date

                                If gPARAMS02.TipoCorteAusentismo = "A" Then

                                    mFechaA_Vigencia = mPERIODO.FechaCorteInicial
                                    mFechaS_Vigencia = mPERIODO.FechaCorteFinal

                                Else

                                    mFechaA_Vigencia = mPERIODO.FechaInicial
                                    mFechaS_Vigencia = mPERIODO.FechaFinal

                                End If


                                If mTRABAJADOR.FechaUltimoMov >= mFechaA_Vigencia And mTRABAJADOR.FechaUltimoMov <= mFechaS_Vigencia Then

                                    mFechaA_Vigencia = mTRABAJADOR.FechaUltimoMov

                                End If

                                mCondicionCAUSA = "(cve146='" & mTRABAJADOR.Clave.Trim & "')"

                                mCondicionFECHA = "(fha194>='" & Format(mFechaA_Vigencia, "dd/MM/yyyy") & "' and fha194<='" & Format(mFechaS_Vigencia, "dd/MM/yyyy") & "') and (tipo ='P')"

                                ' Rows of tipo 'P' are counted separately from 'F', 'J', 'O' and
                                ' 'U' in the same table, so each row adds to exactly one of these
                                ' counters.
                                mDIASP = gdtFALTAS.Select(mCondicionCAUSA & " and " & mCondicionFECHA).Length()

                                If Mid(mPERIODO.Categoria, 1, 1) = "S" And mDIASP > 6 Then

                                    mDIASP = 6

                                End If

                                ' Both fields receive the possibly capped count, replacing any
                                ' earlier uncaptured value.
                                mCONCEPTOS.Item("DIASP").Cap1 = mDIASP
                                mCONCEPTOS.Item("DIASP").Total = mDIASP

                            End If


                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function


End Class
