' Computes one worker's pay-period deduction concepts, a cash rounding adjustment and several
' day-count concepts by reading and rewriting entries of the concept collection it is given. Each
' routine receives the worker, the period and the concept collection, looks concepts up by code,
' and stores its result in that entry's Total (for counted days, also in Cap1) instead of
' returning a value. A captured entry or a nonzero Cap1–Cap3 usually sets the result directly.
' Otherwise, day counts come from counting rows in global absence and incapacity tables, filtered
' by worker key and by a date window that global parameters choose. Some routines read results of
' others: the housing policy needs concept 56's Total, and rounding rewrites TOTA and DEDU, so
' call order matters. Any exception is caught and shown in a message box, which leaves the
' affected totals as they stood at that point.
Imports Espirit_INVERT.MOD_VACACIONES
Imports LORVAVEX.ESPIRIT.MOD_EMPRESAS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Uses the first nonzero value among Cap1, Cap2 and Cap3 as the Total of concept 65. For
    ''' example, Cap1 0, Cap2 150 and Cap3 80 give 150. When all three are zero, Total keeps
    ''' whatever value it already had. The worker and period arguments are not read.
    ''' </summary>
    Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If
            End With
        Catch ex As Exception
            ' The error is shown to the user and then swallowed, so the calculation run continues
            ' with concept 65 left at its previous Total.
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 into Total only when the concept is flagged as captured; otherwise Total is left
    ''' untouched. The balances collection parameter is accepted but not read.
    ''' </summary>
    Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("65A").Capturado = True Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is the day count in Cap1 valued at the worker's daily salary, plus the flat amount in
    ''' Cap2. For example, Cap1 2, SueldoDiario 300 and Cap2 50 give 2*300+50 = 650. There is no
    ''' capture check, so empty captures set Total to 0 rather than leaving it unchanged.
    ''' </summary>
    Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'FECHA = 15/09/2009
                'Modificación Solicitada.
                'Cap1 * SueldoDiario
                .Item("65B").Total = .Item("65B").Cap1 * mTRABAJADOR.SueldoDiario + .Item("65B").Cap2

            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rule as concept 65A: only a captured entry sets Total, and it takes Cap1 as
    ''' is.
    ''' </summary>
    Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("65C").Capturado = True Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies Cap1 unconditionally, so when nothing was captured Total is overwritten with zero
    ''' instead of keeping an earlier value.
    ''' </summary>
    Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the housing insurance policy deduction. It is allowed only when concept 56 has a
    ''' nonzero Total for the period. Captured amounts take precedence; otherwise the deduction tops
    ''' up the bimonthly accumulation to the policy amount from the global parameters.
    ''' </summary>
    Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '         TPOL	CONCEPTO :	PÓLIZA SEGURO DE VIVIENDA , 
        'Cuando se aplique una apefa ó reintegro y GRUPO=IMSS  "56" solo podrá ser mayor de Cero­
        'El calculo este será por periodo, tomando en cuenta las fechas iniciales de cada bimestre. Parametros.

        Try
            With mPERIODO
                With mCONCEPTOS
                    ' Concept 56 must already be calculated for this period, because a zero Total
                    ' there forces this deduction to 0 whatever was captured.
                    If .Item("56").Total <> 0 Then
                        If .Item("66").Capturado = True Then

                            ' For a captured entry, the first nonzero of Cap1, Cap2 and Cap3 wins,
                            ' in that order.
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                ' This branch is reached only when all three captures are zero, so
                                ' it sets Total to zero.
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' Without a capture, the deduction charges only what is still missing
                            ' to reach PolizaSeguroInfonavit, using the bimonthly accumulation
                            ' held in the annual concept collection. Once the accumulation reaches
                            ' or passes the policy amount, the Else below charges 0.
                            If mANUALES.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                ' IsBimestreFin is tested first, so a period flagged as both start
                                ' and end charges the remainder rather than the full amount. For
                                ' example, a policy of 15 with 10 accumulated charges 5.
                                If mPERIODO.IsBimestreFin Then
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                ElseIf mPERIODO.IsBimestreInicio Then
                                    ' At the start of a bimester, the full policy amount is
                                    ' charged and the existing accumulation is not subtracted.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                Else
                                    ' Periods that are neither the start nor the end also charge
                                    ' only the remainder: 15 - 10 = 5 in the same example.
                                    .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                End If
                            Else

                                .Item("66").Total = 0
                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Straight copy of Cap1 into Total with no capture check; a zero Cap1 clears any previous
    ''' Total.
    ''' </summary>
    Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67A").Total = .Item("67A").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same unconditional Cap1-to-Total copy as concept 67A, applied to concept 67B.
    ''' </summary>
    Function d_67B_DEUDORES_DIVERSOS2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("67B").Total = .Item("67B").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_67B_DEUDORES_DIVERSOS2 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional copy of Cap1 into Total for concept 69.
    ''' </summary>
    Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional copy of Cap1 into Total for concept 73.
    ''' </summary>
    Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional copy of Cap1 into Total for concept 85.
    ''' </summary>
    Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unconditional copy of Cap1 into Total for concept 86.
    ''' </summary>
    Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is always replaced by the looked-up amount for the trimmed worker key, the
                ' period's current sequence and the period key, so any manually captured value is
                ' lost. Total then mirrors the looked-up value.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Rounding applies only to workers whose payment type, trimmed and upper-cased, is
                ' EFECTIVO. All other payment types leave TOTA, REDO and DEDU untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    Dim TempX As Double
                    ' Math.Round with zero decimals uses round-half-to-even. So 1234.5 becomes
                    ' 1234, while 1235.5 becomes 1236.
                    TempX = Math.Round(.Item("TOTA").Total, 0)

                    Dim REDONDEO As Double
                    ' The adjustment is the original total minus the rounded total. For example,
                    ' 1234.56 - 1235 = -0.44, and 1234.5 - 1234 = 0.5. Rounding it to two decimals
                    ' removes floating-point residue left by the subtraction.
                    REDONDEO = .Item("TOTA").Total - TempX
                    REDONDEO = Math.Round(REDONDEO, 2)

                    ' REDO has to be derived before TOTA is overwritten on the next line. Swapping
                    ' these steps would always give an adjustment of zero.
                    .Item("REDO").Total = REDONDEO
                    .Item("TOTA").Total = TempX
                    ' DEDU is shifted by the same adjustment, for example by -0.44 when TOTA went
                    ' from 1234.56 to 1235. Running this routine twice in one calculation would
                    ' add the adjustment to DEDU again.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets Total from Cap1 only when the entry is captured; otherwise the existing Total stays as
    ''' it was.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Follows the same captured-only rule as DAGU, for the DPTU entry.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Counts unjustified absence days when none were captured. It counts rows of type F in
    ''' gdtFALTAS inside the chosen date window, caps the count for categories starting with S, and
    ''' stores it in both Cap1 and Total.
    ''' </summary>
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim I_DIAS As Integer = 0
                        ' A captured entry wins: its Cap1 becomes Total and no table is consulted.
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            ' When PagoVigencia is anything other than "NO", nothing is counted,
                            ' and Cap1 and Total keep their prior values.
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim sSQL_DIAS As String, _FECHA_INI, _FECHA_FIN As Date
                                ' A TipoCorteAusentismo of "A" selects the period's cut-off dates.
                                ' Any other value selects its ordinary start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    _FECHA_INI = .FechaCorteInicial : _FECHA_FIN = .FechaCorteFinal
                                Else
                                    _FECHA_INI = .FechaInicial : _FECHA_FIN = .FechaFinal
                                End If

                                ' When the worker's last movement date falls inside the window,
                                ' counting starts there, so earlier rows are ignored. For example,
                                ' a window of 01/03–15/03 with a last movement on 10/03 counts
                                ' only from 10/03. A date outside the window leaves the window
                                ' unchanged.
                                If mTRABAJADOR.FechaUltimoMov >= _FECHA_INI And mTRABAJADOR.FechaUltimoMov <= _FECHA_FIN Then _FECHA_INI = mTRABAJADOR.FechaUltimoMov

                                ' Single quotes in the worker key are doubled, so the key stays a
                                ' valid string literal in the DataTable filter expression. Both
                                ' date bounds are inclusive, and the dates are written as
                                ' dd/MM/yyyy.
                                sSQL_DIAS = "" _
                                        & "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                        & "(fha194>='" & Format(_FECHA_INI, "dd/MM/yyyy") & "' and " _
                                        & "fha194<='" & Format(_FECHA_FIN, "dd/MM/yyyy") & "') and " _
                                        & "(tipo ='F')"

                                ' The day count is the number of matching rows, not a sum over any
                                ' column.
                                I_DIAS = gdtFALTAS.Select(sSQL_DIAS).Length

                                ' Categories starting with S are capped at 6 days. For example, 8
                                ' matching rows give 6, while 5 rows stay 5.
                                If Mid(.Categoria, 1, 1) = "S" And I_DIAS > 6 Then I_DIAS = 6

                                ' Cap1 is written as well as Total, so anything that later reads
                                ' Cap1 sees the computed count.
                                mCONCEPTOS.Item("DIASF").Cap1 = I_DIAS
                                mCONCEPTOS.Item("DIASF").Total = I_DIAS

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same flow as DIASF, counting type U rows in gdtFALTAS, but with no 6-day cap for
    ''' any category.
    ''' </summary>
    Overridable Function c_DIASU_DiasPermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim I_DIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASU").Capturado Then
                            mCONCEPTOS.Item("DIASU").Total = mCONCEPTOS.Item("DIASU").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim sSQL_DIAS As String, _FECHA_INI, _FECHA_FIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    _FECHA_INI = .FechaCorteInicial : _FECHA_FIN = .FechaCorteFinal
                                Else
                                    _FECHA_INI = .FechaInicial : _FECHA_FIN = .FechaFinal
                                End If
                                ' Moves the window start to the last movement date when that date
                                ' lies within the window, as in DIASF.
                                If mTRABAJADOR.FechaUltimoMov >= _FECHA_INI And mTRABAJADOR.FechaUltimoMov <= _FECHA_FIN Then _FECHA_INI = mTRABAJADOR.FechaUltimoMov

                                sSQL_DIAS = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                & "(fha194>='" & Format(_FECHA_INI, "dd/MM/yyyy") & "' and " _
                                & "fha194<='" & Format(_FECHA_FIN, "dd/MM/yyyy") & "') and " _
                                & "(tipo ='U')"
                                ' The result is the row count of the filtered absence table.
                                I_DIAS = gdtFALTAS.Select(sSQL_DIAS).Length

                                mCONCEPTOS.Item("DIASU").Cap1 = I_DIAS
                                mCONCEPTOS.Item("DIASU").Total = I_DIAS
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
    ''' Counts type Z rows from gdtAUSENTISMOSc rather than gdtFALTAS. It uses the same capture
    ''' check, PagoVigencia gate and window rules, and applies no category cap.
    ''' </summary>
    Overridable Function c_DIASZ_DiasPermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim I_DIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASZ").Capturado Then
                            mCONCEPTOS.Item("DIASZ").Total = mCONCEPTOS.Item("DIASZ").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim sSQL_DIAS As String, _FECHA_INI, _FECHA_FIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    _FECHA_INI = .FechaCorteInicial : _FECHA_FIN = .FechaCorteFinal
                                Else
                                    _FECHA_INI = .FechaInicial : _FECHA_FIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= _FECHA_INI And mTRABAJADOR.FechaUltimoMov <= _FECHA_FIN Then _FECHA_INI = mTRABAJADOR.FechaUltimoMov

                                sSQL_DIAS = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                & "(fha194>='" & Format(_FECHA_INI, "dd/MM/yyyy") & "' and " _
                                & "fha194<='" & Format(_FECHA_FIN, "dd/MM/yyyy") & "') and " _
                                & "(tipo ='Z')"

                                I_DIAS = gdtAUSENTISMOSc.Select(sSQL_DIAS).Length

                                mCONCEPTOS.Item("DIASZ").Cap1 = I_DIAS
                                mCONCEPTOS.Item("DIASZ").Total = I_DIAS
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
    ''' Counts type PP rows in gdtAUSENTISMOSc. Unlike its neighbours, it has no PagoVigencia check,
    ''' so it counts whenever the entry is not captured, whatever that parameter holds.
    ''' </summary>
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim I_DIAS As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            Dim sSQL_DIAS As String, _FECHA_INI, _FECHA_FIN As Date
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                _FECHA_INI = .FechaCorteInicial : _FECHA_FIN = .FechaCorteFinal
                            Else
                                _FECHA_INI = .FechaInicial : _FECHA_FIN = .FechaFinal
                            End If
                            ' Starts counting at the last movement date when that date lies inside
                            ' the window.
                            If mTRABAJADOR.FechaUltimoMov >= _FECHA_INI And mTRABAJADOR.FechaUltimoMov <= _FECHA_FIN Then _FECHA_INI = mTRABAJADOR.FechaUltimoMov

                            sSQL_DIAS = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                            & "(fha194>='" & Format(_FECHA_INI, "dd/MM/yyyy") & "' and " _
                            & "fha194<='" & Format(_FECHA_FIN, "dd/MM/yyyy") & "') and " _
                            & "(tipo ='PP')"

                            I_DIAS = gdtAUSENTISMOSc.Select(sSQL_DIAS).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = I_DIAS
                            mCONCEPTOS.Item("DPXP").Total = I_DIAS
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts type J rows in gdtFALTAS, with the same window rules and the same 6-day cap for S
    ''' categories as DIASF.
    ''' </summary>
    Overridable Function c_DIASJ_DiasFaltaJustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim I_DIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASJ").Capturado Then
                            mCONCEPTOS.Item("DIASJ").Total = mCONCEPTOS.Item("DIASJ").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim sSQL_DIAS As String, _FECHA_INI, _FECHA_FIN As Date
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    _FECHA_INI = .FechaCorteInicial : _FECHA_FIN = .FechaCorteFinal
                                Else
                                    _FECHA_INI = .FechaInicial : _FECHA_FIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= _FECHA_INI And mTRABAJADOR.FechaUltimoMov <= _FECHA_FIN Then _FECHA_INI = mTRABAJADOR.FechaUltimoMov

                                sSQL_DIAS = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                & "(fha194>='" & Format(_FECHA_INI, "dd/MM/yyyy") & "' and " _
                                & "fha194<='" & Format(_FECHA_FIN, "dd/MM/yyyy") & "') and " _
                                & "(tipo ='J')"

                                I_DIAS = gdtFALTAS.Select(sSQL_DIAS).Length

                                ' Caps the count at 6 days for S categories; for example, 7 rows
                                ' become 6.
                                If Mid(.Categoria, 1, 1) = "S" And I_DIAS > 6 Then I_DIAS = 6

                                mCONCEPTOS.Item("DIASJ").Cap1 = I_DIAS
                                mCONCEPTOS.Item("DIASJ").Total = I_DIAS

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASJ_DiasFaltaJustificada : " & ex.Message)
        End Try
    End Function

    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim I_DIAS As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim sSQL_DIAS As String, _FECHA_INI, _FECHA_FIN As Date
                                ' "A" selects the cut-off dates and any other value the ordinary
                                ' period dates, now controlled by the incapacity parameter.
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    _FECHA_INI = .FechaCorteInicial : _FECHA_FIN = .FechaCorteFinal
                                Else
                                    _FECHA_INI = .FechaInicial : _FECHA_FIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= _FECHA_INI And mTRABAJADOR.FechaUltimoMov <= _FECHA_FIN Then _FECHA_INI = mTRABAJADOR.FechaUltimoMov

                                sSQL_DIAS = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                & "(FECHA>='" & Format(_FECHA_INI, "dd/MM/yyyy") & "' and " _
                                & "FECHA<='" & Format(_FECHA_FIN, "dd/MM/yyyy") & "') and " _
                                & "(tipo ='I') and " _
                                & "(clasificacion = 'E')"

                                I_DIAS = gdtINCAPACIDADES.Select(sSQL_DIAS).Length

                                ' Categoria is trimmed before its first character is tested, so
                                ' leading spaces do not stop the 6-day cap from applying.
                                If Mid(.Categoria.Trim, 1, 1) = "S" And I_DIAS > 6 Then I_DIAS = 6

                                mCONCEPTOS.Item("DINCAP").Cap1 = I_DIAS
                                mCONCEPTOS.Item("DINCAP").Total = I_DIAS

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
    ''' Counts maternity incapacity days the same way as DINCAP, but with rows of clasificacion M.
    ''' </summary>
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim I_DIAS As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim sSQL_DIAS As String, _FECHA_INI, _FECHA_FIN As Date
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    _FECHA_INI = .FechaCorteInicial : _FECHA_FIN = .FechaCorteFinal
                                Else
                                    _FECHA_INI = .FechaInicial : _FECHA_FIN = .FechaFinal
                                End If
                                If mTRABAJADOR.FechaUltimoMov >= _FECHA_INI And mTRABAJADOR.FechaUltimoMov <= _FECHA_FIN Then _FECHA_INI = mTRABAJADOR.FechaUltimoMov

                                sSQL_DIAS = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and " _
                                & "(FECHA>='" & Format(_FECHA_INI, "dd/MM/yyyy") & "' and " _
                                & "FECHA<='" & Format(_FECHA_FIN, "dd/MM/yyyy") & "') and " _
                                & "(tipo ='I') and " _
                                & "(clasificacion = 'M')"

                                I_DIAS = gdtINCAPACIDADES.Select(sSQL_DIAS).Length

                                ' Caps maternity days at 6 for S categories, testing the first
                                ' character of Categoria as stored.
                                If Mid(.Categoria, 1, 1) = "S" And I_DIAS > 6 Then I_DIAS = 6

                                mCONCEPTOS.Item("DIASM").Cap1 = I_DIAS
                                mCONCEPTOS.Item("DIASM").Total = I_DIAS

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

End Class
