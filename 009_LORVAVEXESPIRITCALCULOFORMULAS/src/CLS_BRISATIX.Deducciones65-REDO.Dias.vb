' Computes one pay period's values for a worker's payroll concepts: deduction amounts, a rounding
' adjustment and several day counts for absences, leave and disability. Each public function reads
' a concept's captured inputs (Cap1 to Cap3 and the Capturado flag) from the collection passed in
' and writes its Total; the day-count functions also write their count back into Cap1. Deduction
' 66 depends on concept 56's Total and on annual accumulations. REDO adjusts TOTA and DEDU, so
' those totals must be computed before it runs. The day counts come from filtering the global
' tables in MOD_TABLAS by worker key, a date window and a record type, under settings held in
' gPARAMS02. No function sets its Object return value, and every exception is shown in a message
' box and swallowed.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

#Region "  CALCULOS  "

    ''' <summary>
    ''' Picks the first non-zero captured value for concept 65, checking Cap1, then Cap2, then Cap3.
    ''' For example, Cap1 = 0, Cap2 = 150 and Cap3 = 80 gives Total = 150. When all three are zero,
    ''' no branch runs and Total keeps whatever value it already had rather than being reset.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        ' If a lookup or assignment throws, the modal message box names the function and the
        ' concept's Total stays as it was, so the payroll run continues with the earlier value.
        Try
            With mCONCEPTOS
                If .Item("65").Cap1 <> 0.0# Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0.0# Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0.0# Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 into Total only when the concept is marked as captured. Otherwise Total is left
    ''' untouched, which differs from 65F and the other copy functions below that overwrite it
    ''' unconditionally.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then .Item("65A").Total = .Item("65A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is Cap1 scaled by the worker's daily wage plus Cap2 as a flat amount. With Cap1 = 2,
    ''' SueldoDiario = 300 and Cap2 = 50, this gives 2 * 300 + 50 = 650. Total is overwritten on
    ''' every call, captured or not, so empty inputs yield 0.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured-only copy, like 65A. An uncaptured concept keeps its prior Total.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional copy: Total always becomes Cap1, so an uncaptured concept with Cap1 = 0 ends
    ''' with Total = 0.
    ''' </summary>
    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Derives concept 66 from three inputs: concept 56's Total for this period, the annual
    ''' collection's bimonthly accumulation for 66, and the global policy amount
    ''' gPARAMS02.PolizaSeguroInfonavit. Concept 56 must therefore be computed before this function.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' With no amount in concept 56, deduction 66 is forced to 0, even if
                        ' values were captured for it.
                        If mCONCEPTOS.Item("56").Total <> 0.0# Then
                            ' A captured value takes precedence over the policy calculation, using
                            ' the same Cap1, Cap2, Cap3 priority as concept 65. When all three are
                            ' zero, the Else branch assigns Cap1, so Total becomes 0 instead of
                            ' keeping its old value.
                            If mCONCEPTOS.Item("66").Capturado Then
                                If mCONCEPTOS.Item("66").Cap1 <> 0.0# Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0.0# Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0.0# Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else

                                ' Charges only the part of the policy amount not yet accumulated
                                ' in the current bimester. Once the accumulation reaches or passes
                                ' the policy amount, Total is 0.
                                If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    ' The end-of-bimester test comes first, so a period flagged as
                                    ' both start and end charges the remaining difference. For
                                    ' example, with a policy of 15 and 5 already accumulated, the
                                    ' end period charges 10, the start period charges the full 15,
                                    ' and any other period also charges 10.
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                    End If
                                Else
                                    mCONCEPTOS.Item("66").Total = 0
                                End If
                            End If

                        Else
                            mCONCEPTOS.Item("66").Total = 0
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is always overwritten with Cap1, whether or not the concept was captured.
    ''' </summary>
    Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("67A").Total = .Item("67A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same unconditional Cap1 copy as 67A, applied to concept 67B.
    ''' </summary>
    Public Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("67B").Total = .Item("67B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional Cap1 copy for concept 69; an empty capture leaves Total at 0.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional Cap1 copy for concept 73.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional Cap1 copy for concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional Cap1 copy for concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fetches the amount from CLS_CONCEPTO.GetSobreGiro, keyed by the trimmed worker key, the
    ''' period's current sequence and the period key. Any captured Cap1 is replaced on every call,
    ''' and Total mirrors the fetched value.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies only to workers whose payment type, trimmed and upper-cased, is EFECTIVO. It rounds
    ''' the net total TOTA to a whole amount, stores the difference in REDO and adds that difference
    ''' to DEDU. Other payment types leave all three concepts unchanged.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses banker's rounding, so a value exactly halfway
                    ' goes to the even whole number: 1234.5 becomes 1234, while 1235.5 becomes
                    ' 1236.
                    Dim cReal As Double = Math.Round(.Item("TOTA").Total, 0)
                    Dim cDif As Double = .Item("TOTA").Total - cReal
                    ' Rounding the difference to cents removes floating-point residue. For
                    ' example, 1234.56 - 1235 evaluates to about -0.4399999, which becomes -0.44.
                    cDif = Math.Round(cDif, 2)

                    ' With TOTA = 1234.56, REDO becomes -0.44, TOTA becomes 1235 and DEDU
                    ' decreases by 0.44, so the amount moved out of TOTA is recorded among the
                    ' deductions. A second call on an already whole TOTA sets REDO to 0 and adds
                    ' nothing.
                    .Item("REDO").Total = cDif
                    .Item("TOTA").Total = cReal
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only a captured day count for the year-end bonus is copied. Otherwise Total is left as is.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same captured-only copy for the profit-sharing day count.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts unjustified-absence days for the period. A captured value wins. Otherwise, when
    ''' PagoVigencia is "NO", the count comes from rows of type F in gdtFALTAS. For any other
    ''' PagoVigencia value and no capture, the concept is not touched. Being Overridable, a derived
    ''' class can replace this rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Qy As String
                            Dim dFechaInicial As Date
                            Dim dFechaFinal As Date

                            ' TipoCorteAusentismo "A" selects the period's cut-off dates. Any
                            ' other value selects its nominal start and end dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicial = .FechaCorteInicial
                                dFechaFinal = .FechaCorteFinal
                            Else
                                dFechaInicial = .FechaInicial
                                dFechaFinal = .FechaFinal
                            End If
                            ' If the worker's last movement falls inside the window, counting
                            ' starts there, so absences before that movement are ignored. For a
                            ' window of 01/03 to 15/03 with a movement on 10/03, only 10/03 to
                            ' 15/03 is searched. A movement on 20/02 leaves the start at 01/03.
                            If ((mTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= dFechaFinal)) Then dFechaInicial = mTRABAJADOR.FechaUltimoMov
                            'REALIZA EL FILTRO DE BUSQUEDA POR CLAVE DE TRABAJADOR Y FECHA
                            Qy = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') " & _
                                "and (fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & _
                                Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='F')"

                            ' Each matching row counts as one day. The filter doubles single
                            ' quotes in the worker key so they stay inside the string literal, and
                            ' it writes the dates as dd/MM/yyyy text for the comparison.
                            Dias = MOD_TABLAS.gdtFALTAS.Select(Qy).Length

                            ' For a period category starting with "S", the count is capped at 6,
                            ' so 8 matching rows record 6. Other categories are not capped.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                            ' Writing the count into Cap1 as well as Total makes the stored input
                            ' reflect the computed days.
                            mCONCEPTOS.Item("DIASF").Cap1 = Dias
                            mCONCEPTOS.Item("DIASF").Total = Dias
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as DIASF, but for type U rows in gdtFALTAS and with no cap on the count, whatever
    ''' the period category.
    ''' </summary>
    Public Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASU").Capturado Then
                            mCONCEPTOS.Item("DIASU").Total = mCONCEPTOS.Item("DIASU").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Qy As String
                            Dim dFechaInicial As Date
                            Dim dFechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicial = .FechaCorteInicial
                                dFechaFinal = .FechaCorteFinal
                            Else
                                dFechaInicial = .FechaInicial
                                dFechaFinal = .FechaFinal
                            End If
                            If ((mTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= dFechaFinal)) Then dFechaInicial = mTRABAJADOR.FechaUltimoMov
                            'REALIZA EL FILTRO DE BUSQUEDA POR CLAVE DE TRABAJADOR Y FECHA
                            Qy = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') " & _
                                "and (fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & _
                                Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='U')"

                            ' Every matching row adds one day, so duplicate rows for one date are
                            ' counted twice.
                            Dias = MOD_TABLAS.gdtFALTAS.Select(Qy).Length
                            mCONCEPTOS.Item("DIASU").Cap1 = Dias
                            mCONCEPTOS.Item("DIASU").Total = Dias
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASU_DiasPermisoSinGoceApoyo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same flow as DIASU, but it counts type Z rows in gdtAUSENTISMOSc instead of gdtFALTAS, using
    ''' the same column names and uncapped.
    ''' </summary>
    Public Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASZ").Capturado Then
                            mCONCEPTOS.Item("DIASZ").Total = mCONCEPTOS.Item("DIASZ").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Qy As String
                            Dim dFechaInicial As Date
                            Dim dFechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicial = .FechaCorteInicial
                                dFechaFinal = .FechaCorteFinal
                            Else
                                dFechaInicial = .FechaInicial
                                dFechaFinal = .FechaFinal
                            End If
                            If ((mTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= dFechaFinal)) Then dFechaInicial = mTRABAJADOR.FechaUltimoMov
                            'REALIZA EL FILTRO DE BUSQUEDA POR CLAVE DE TRABAJADOR Y FECHA
                            Qy = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') " & _
                                "and (fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & _
                                Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='Z')"

                            ' With no matching rows, both Cap1 and Total are set to 0, overwriting
                            ' any earlier values.
                            Dias = MOD_TABLAS.gdtAUSENTISMOSc.Select(Qy).Length
                            mCONCEPTOS.Item("DIASZ").Cap1 = Dias
                            mCONCEPTOS.Item("DIASZ").Total = Dias
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASZ_DiasPermisoConGoceContingencia : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other day counts, this one is not gated by PagoVigencia. Whenever the concept is
    ''' not captured, it counts type PP rows in gdtAUSENTISMOSc, whatever that setting is.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            ' The window and filter follow the same rules as DIASF: cut-off or
                            ' nominal dates chosen by TipoCorteAusentismo, a start moved to the
                            ' last movement, and doubled quotes in the worker key.
                            Dim Qy As String
                            Dim dFechaInicial As Date
                            Dim dFechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicial = .FechaCorteInicial
                                dFechaFinal = .FechaCorteFinal
                            Else
                                dFechaInicial = .FechaInicial
                                dFechaFinal = .FechaFinal
                            End If
                            If ((mTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= dFechaFinal)) Then dFechaInicial = mTRABAJADOR.FechaUltimoMov
                            'REALIZA EL FILTRO DE BUSQUEDA POR CLAVE DE TRABAJADOR Y FECHA
                            Qy = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') " & _
                                "and (fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & _
                                Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='PP')"

                            ' The count is not capped, so a category starting with "S" can still
                            ' record more than 6 days here.
                            Dias = MOD_TABLAS.gdtAUSENTISMOSc.Select(Qy).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = Dias
                            mCONCEPTOS.Item("DPXP").Total = Dias
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors DIASF, but counts type J rows in gdtFALTAS with the same 6-day cap for categories
    ''' starting with "S".
    ''' </summary>
    Public Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASJ").Capturado Then
                            mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Qy As String
                            Dim dFechaInicial As Date
                            Dim dFechaFinal As Date

                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFechaInicial = .FechaCorteInicial
                                dFechaFinal = .FechaCorteFinal
                            Else
                                dFechaInicial = .FechaInicial
                                dFechaFinal = .FechaFinal
                            End If
                            If ((mTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= dFechaFinal)) Then dFechaInicial = mTRABAJADOR.FechaUltimoMov
                            'REALIZA EL FILTRO DE BUSQUEDA POR CLAVE DE TRABAJADOR Y FECHA
                            Qy = "(cve146='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') " & _
                                "and (fha194>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and fha194<='" & _
                                Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='J')"

                            Dias = MOD_TABLAS.gdtFALTAS.Select(Qy).Length

                            ' As in DIASF, 9 matching rows in a category starting with "S" record
                            ' 6, while other categories keep 9.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                            mCONCEPTOS.Item("DIASJ").Cap1 = Dias
                            mCONCEPTOS.Item("DIASJ").Total = Dias
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " + ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Qy As String
                            Dim dFechaInicial As Date
                            Dim dFechaFinal As Date

                            ' The window choice here follows TipoCorteIncapacidades, a separate
                            ' setting from the one used for absences, so the two kinds of count
                            ' can use different date ranges.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFechaInicial = .FechaCorteInicial
                                dFechaFinal = .FechaCorteFinal
                            Else
                                dFechaInicial = .FechaInicial
                                dFechaFinal = .FechaFinal
                            End If
                            If ((mTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= dFechaFinal)) Then dFechaInicial = mTRABAJADOR.FechaUltimoMov
                            'REALIZA EL FILTRO DE BUSQUEDA POR CLAVE DE TRABAJADOR Y FECHA
                            Qy = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') " & _
                                "and (FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & _
                                Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"

                            Dias = MOD_TABLAS.gdtINCAPACIDADES.Select(Qy).Length
                            ' The category is trimmed before its first character is taken, so a
                            ' leading space does not prevent the 6-day cap. DIASM does not trim
                            ' before this test.
                            If Mid(mPERIODO.Categoria.Trim, 1, 1) = "S" And Dias > 6 Then Dias = 6
                            mCONCEPTOS.Item("DINCAP").Cap1 = Dias
                            mCONCEPTOS.Item("DINCAP").Total = Dias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " + ex.Message)
        End Try
    End Function
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Dias As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim Qy As String
                            Dim dFechaInicial As Date
                            Dim dFechaFinal As Date

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFechaInicial = .FechaCorteInicial
                                dFechaFinal = .FechaCorteFinal
                            Else
                                dFechaInicial = .FechaInicial
                                dFechaFinal = .FechaFinal
                            End If
                            If ((mTRABAJADOR.FechaUltimoMov >= dFechaInicial) And (mTRABAJADOR.FechaUltimoMov <= dFechaFinal)) Then dFechaInicial = mTRABAJADOR.FechaUltimoMov
                            'REALIZA EL FILTRO DE BUSQUEDA POR CLAVE DE TRABAJADOR Y FECHA
                            Qy = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "') " & _
                                "and (FECHA>='" & Format(dFechaInicial, "dd/MM/yyyy") & "' and FECHA<='" & _
                                Format(dFechaFinal, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"

                            ' Rows outside the window, of another classification or for another
                            ' worker are excluded. The row count alone becomes both Cap1 and Total
                            ' before the cap is applied.
                            Dias = MOD_TABLAS.gdtINCAPACIDADES.Select(Qy).Length
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And Dias > 6 Then Dias = 6
                            mCONCEPTOS.Item("DIASM").Cap1 = Dias
                            mCONCEPTOS.Item("DIASM").Total = Dias
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " + ex.Message)
        End Try
    End Function


#End Region

End Class
