' Computes payroll deduction amounts and absence-day counts for one worker in one period, reading
' and writing entries of the shared concept collection by concept code. Most deduction methods
' copy the entry's first captured value (Cap1) into Total when the entry is flagged as captured,
' and otherwise leave Total as it was. The day-count methods either take the captured value or
' count matching rows in a global DataTable. Those rows fall within a date window chosen by a
' global parameter and clipped at the worker's last movement date, and the count is then capped by
' payroll type or category. The rounding method reads TOTA and DEDU, so those entries must already
' hold their final amounts when it runs; every method catches its own exceptions and reports them
' in a message box instead of throwing.
Option Explicit On
Imports LORVAVEX.ESPIRIT.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_COL
    Implements I_FORMULARIO

    ''' <summary>
    ''' If concept 81 was captured, Total becomes Cap1. If it was not captured, nothing resets Total
    ''' here, so it keeps whatever value it held before this call.
    ''' </summary>
    Public Function d_81_MULTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("81").Capturado Then

                    .Item("81").Total = .Item("81").Cap1

                End If

            End With

        Catch ex As Exception
            ' Any exception, including one raised by the collection lookup, is shown here with the
            ' method name as prefix and does not reach the caller; the function then ends without
            ' an explicit return value.
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy as concept 81, applied to concept 82: Total follows Cap1 only when
    ''' Capturado is set.
    ''' </summary>
    Public Function d_82_GASTOS_MEDICOS_MENORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("82").Capturado Then

                    .Item("82").Total = .Item("82").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_82_GASTOS_MEDICOS_MENORES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 83; an uncaptured entry keeps its previous
    ''' Total.
    ''' </summary>
    Public Function d_83_GASTOS_MEDICOS_MAYORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("83").Capturado Then

                    .Item("83").Total = .Item("83").Cap1

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_83_GASTOS_MEDICOS_MAYORES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 84.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("84").Capturado Then

                    .Item("84").Total = .Item("84").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern for the code "84A"; the key is a string, so it is looked up exactly as written,
    ''' separately from "84".
    ''' </summary>
    Public Function d_84A_LITE_SUPPORT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("84A").Capturado Then

                    .Item("84A").Total = .Item("84A").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_84A_LITE_SUPPORT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 69.
    ''' </summary>
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("69").Capturado Then

                    .Item("69").Total = .Item("69").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 73.
    ''' </summary>
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("73").Capturado Then

                    .Item("73").Total = .Item("73").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unlike the plain copy methods, concept 77 can be given either as a number of hours in Cap1
    ''' or as a direct amount in Cap2.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Total is cleared first so that an uncaptured entry, or one whose Cap1 and Cap2
                ' are both zero, ends at 0 instead of keeping a stale amount.
                .Item("77").Total = 0#

                If .Item("77").Capturado Then

                    If .Item("77").Cap1 <> 0 Then

                        ' Cap1 is taken as hours and priced at the daily salary divided by 8. For
                        ' example, SueldoDiario 400 and Cap1 3 give 400 / 8 = 50 per hour, times
                        ' 3, for a Total of 150.
                        .Item("77").Total = ((mTRABAJADOR.SueldoDiario / 8) * .Item("77").Cap1)

                    End If

                    ' This check runs after the hours calculation, so a nonzero Cap2 overrides it.
                    ' With Cap1 3 and Cap2 100, Total ends at 100, not 150.
                    If .Item("77").Cap2 <> 0 Then

                        .Item("77").Total = .Item("77").Cap2

                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 85.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("85").Capturado Then

                    .Item("85").Total = .Item("85").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("86").Capturado Then

                    .Item("86").Total = .Item("86").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 87.
    ''' </summary>
    Public Function d_87_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("87").Capturado Then

                    .Item("87").Total = .Item("87").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_87_FONDO_FIJO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 90.
    ''' </summary>
    Public Function d_90_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("90").Capturado Then

                    .Item("90").Total = .Item("90").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_90_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-value copy applied to concept 91, which is kept separate from concept 90 in
    ''' the collection.
    ''' </summary>
    Public Function d_91_DESC_ANTICIPO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("91").Capturado Then

                    .Item("91").Total = .Item("91").Cap1

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_91_DESC_ANTICIPO_NOMINA_ : " & ex.Message)
        End Try

    End Function

    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' No Capturado check is made here: Cap1 is always replaced by the value from
                ' CLS_CONCEPTO.GetSobreGiro, so any value typed into Cap1 is overwritten. The
                ' worker key is trimmed before it is passed along with the current sequence and
                ' period key.
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mPERIODO.Clave)
                ' Total simply mirrors the fetched Cap1.
                .Item("99").Total = .Item("99").Cap1
            End With

        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try

    End Function

    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' Rounding applies only when the trimmed, upper-cased payment type equals
                ' "EFECTIVO". For any other payment type, REDO, TOTA and DEDU are left untouched.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    Dim vNeto As Double
                    Dim vRedo As Double

                    ' TOTA is read before it is modified below; the rounding difference is
                    ' computed against this original amount.
                    vNeto = .Item("TOTA").Total

                    ' Math.Round with no midpoint argument uses round-half-to-even, so 1234.50
                    ' becomes 1234 while 1235.50 becomes 1236.
                    vNeto = Math.Round(vNeto, 0)

                    ' The difference can have either sign. For example, TOTA 1234.56 rounds to
                    ' 1235, giving -0.44; TOTA 1234.40 rounds to 1234, giving 0.40.
                    vRedo = .Item("TOTA").Total - vNeto

                    ' Rounding to two decimals removes floating-point residue left by the
                    ' subtraction, such as -0.4399999, so REDO holds a cent-exact amount.
                    vRedo = Math.Round(vRedo, 2)

                    ' REDO is set before TOTA is overwritten; reversing these two steps would make
                    ' the difference always zero.
                    .Item("REDO").Total = vRedo

                    ' TOTA now holds the whole-unit net amount.
                    .Item("TOTA").Total = vNeto

                    ' DEDU is adjusted by the signed difference. In the 1234.56 example, DEDU
                    ' drops by 0.44; in the 1234.40 example, it rises by 0.40.
                    .Item("DEDU").Total += .Item("REDO").Total

                End If

            End With

        Catch ex As Exception
            ' Errors from missing TOTA, REDO or DEDU entries, or from a null payment type, end up
            ' here.
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try


    End Function
    '-AGU:Dias Pago de Aguinaldo
    Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same captured-value copy for the DAGU day count. No day total is calculated when the
        ' entry is not captured.
        Try
            With mCONCEPTOS

                If .Item("DAGU").Capturado Then

                    .Item("DAGU").Total = .Item("DAGU").Cap1

                End If

            End With

        Catch ex As Exception
            ' Reports failures with the method name so the DAGU step can be told apart from the
            ' others.
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try


    End Function
    '-PTU:Dias Pago de PTU
    Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Same captured-value copy for the DPTU day count; an uncaptured entry keeps its previous
        ' Total.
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

    'DIASF: Dias Falta Injustificada
    Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The three nested With blocks mean unqualified members such as .FechaInicial bind to the
        ' innermost object, mPERIODO. That is why worker and concept members are written out with
        ' their variable names.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDias As Integer = 0

                        ' A captured value takes precedence and is copied to Total unchanged. When
                        ' the entry is not captured and PagoVigencia is not "NO", neither branch
                        ' runs and DIASF keeps its previous Cap1 and Total.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then

                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim vFiltro As String
                            Dim fI As DateTime
                            Dim fF As DateTime

                            ' Ausentismo cut type "A" counts absences between the period's cut
                            ' dates; any other value uses the period's regular start and end
                            ' dates.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fI = .FechaCorteInicial
                                fF = .FechaCorteFinal
                            Else
                                fI = .FechaInicial
                                fF = .FechaFinal
                            End If
                            ' If the worker's last movement date falls inside the window, the
                            ' start moves up to that date. For example, with a window of 01 to 15
                            ' and a last movement on 08, only absences from 08 to 15 are counted.
                            If mTRABAJADOR.FechaUltimoMov >= fI And mTRABAJADOR.FechaUltimoMov <= fF Then
                                fI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' The worker key has its single quotes doubled so it stays one literal
                            ' inside the DataTable.Select expression. Both dates are written as
                            ' dd/MM/yyyy text, and only rows of tipo 'F' match.
                            vFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & _
                                          Format$(fI, "dd/MM/yyyy") & "' and fha194<='" & _
                                          Format$(fF, "dd/MM/yyyy") & _
                                          "') and (tipo ='F')"
                            ' The day count is the number of matching rows, so two rows for the
                            ' same worker and date add two days.
                            vDias = gdtFALTAS.Select(vFiltro).Length

                            ' For payroll type "1", the count is capped at 6; for example, 8
                            ' matching rows give 6 days. Other payroll types keep the full count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then
                                vDias = 6
                            End If

                            ' The computed count is written to both Cap1 and Total, while
                            ' Capturado is not changed here.
                            mCONCEPTOS.Item("DIASF").Cap1 = vDias
                            mCONCEPTOS.Item("DIASF").Total = vDias
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try

    End Function

    ' Dias de Permiso de Paternidad
    Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Unlike the other day counts, there is no PagoVigencia condition here: any uncaptured
        ' DPXP entry is always recalculated.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDias As Integer = 0

                        If mCONCEPTOS.Item("DPXP").Capturado = True Then

                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1

                        Else
                            Dim vFiltro As String
                            Dim fI As DateTime
                            Dim fF As DateTime

                            ' The window uses the ausentismo cut type, the same parameter as the
                            ' DIASF and DIASO methods.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fI = .FechaCorteInicial
                                fF = .FechaCorteFinal
                            Else
                                fI = .FechaInicial
                                fF = .FechaFinal
                            End If
                            ' The same last-movement clipping applies, so days before the worker's
                            ' most recent movement within the window are skipped.
                            If mTRABAJADOR.FechaUltimoMov >= fI And mTRABAJADOR.FechaUltimoMov <= fF Then
                                fI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Rows are taken from the gdtAUSENTISMOSc table with tipo 'PP'. The
                            ' column names match those used with gdtFALTAS in the DIASF and DIASO
                            ' methods.
                            vFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & _
                                          Format$(fI, "dd/MM/yyyy") & "' and fha194<='" & _
                                          Format$(fF, "dd/MM/yyyy") & _
                                          "') and (tipo ='PP')"
                            ' No cap by payroll type or category follows, so every matching row
                            ' counts as a day.
                            vDias = gdtAUSENTISMOSc.Select(vFiltro).Length

                            mCONCEPTOS.Item("DPXP").Cap1 = vDias
                            mCONCEPTOS.Item("DPXP").Total = vDias
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try

    End Function

    'DINCAP: Dias de Incapacidad Enfermedad General
    Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The structure matches the DIASF method, but it reads the incapacity table and its
        ' cut-date parameter instead of the absence ones.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDias As Integer = 0

                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then

                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim vFiltro As String
                            Dim fI As DateTime
                            Dim fF As DateTime

                            ' Incapacity counts use TipoCorteIncapacidades, so they can use cut
                            ' dates while absences use period dates, or the other way round.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fI = .FechaCorteInicial
                                fF = .FechaCorteFinal
                            Else
                                fI = .FechaInicial
                                fF = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fI And mTRABAJADOR.FechaUltimoMov <= fF Then
                                fI = mTRABAJADOR.FechaUltimoMov
                            End If


                            ' This table uses CLAVE_TRABAJADOR and FECHA as column names. Rows
                            ' must have tipo 'I' and clasificacion 'E'; the DIASM and DIAST
                            ' methods change only the classification letter.
                            vFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & _
                                          Format$(fI, "dd/MM/yyyy") & "' and FECHA<='" & _
                                          Format$(fF, "dd/MM/yyyy") & _
                                          "') and (tipo ='I') and (clasificacion = 'E')"
                            vDias = gdtINCAPACIDADES.Select(vFiltro).Length

                            ' Categoria is tested only on its first character. "S" caps the count
                            ' at 6, and an empty Categoria matches neither cap.
                            If Mid$(.Categoria, 1, 1) = "S" And vDias > 6 Then
                                vDias = 6
                            End If

                            ' A "Q" category with factor "C" is capped at 15, and only when
                            ' PagoConfianza is on; for example, 20 rows give 15 days. The VB And
                            ' here does not short-circuit, so all four conditions are evaluated.
                            If Mid$(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And vDias > 15 Then
                                vDias = 15
                            End If

                            ' Both Cap1 and Total receive the capped count.
                            mCONCEPTOS.Item("DINCAP").Cap1 = vDias
                            mCONCEPTOS.Item("DINCAP").Total = vDias

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try

    End Function

    'DIASM: Dias de Incapacidad Maternidad
    Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Identical to the DINCAP method except for the classification letter and the target
        ' concept DIASM.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDias As Integer = 0

                        If mCONCEPTOS.Item("DIASM").Capturado = True Then

                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim vFiltro As String
                            Dim fI As DateTime
                            Dim fF As DateTime

                            ' Uses the same incapacity cut-date parameter as DINCAP, so both
                            ' counts share one date window.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fI = .FechaCorteInicial
                                fF = .FechaCorteFinal
                            Else
                                fI = .FechaInicial
                                fF = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fI And mTRABAJADOR.FechaUltimoMov <= fF Then
                                fI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Only incapacity rows classified 'M' are counted for this concept.
                            vFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & _
                                          Format$(fI, "dd/MM/yyyy") & "' and FECHA<='" & _
                                          Format$(fF, "dd/MM/yyyy") & _
                                          "') and (tipo ='I') and (clasificacion = 'M')"
                            vDias = gdtINCAPACIDADES.Select(vFiltro).Length

                            ' The same category caps as DINCAP apply: 6 for categories starting
                            ' with "S", and 15 for "Q" with factor "C" and PagoConfianza on.
                            If Mid$(.Categoria, 1, 1) = "S" And vDias > 6 Then
                                vDias = 6
                            End If

                            If Mid$(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And vDias > 15 Then
                                vDias = 15
                            End If

                            ' An uncaptured entry is overwritten in both Cap1 and Total whenever
                            ' PagoVigencia is "NO".
                            mCONCEPTOS.Item("DIASM").Cap1 = vDias
                            mCONCEPTOS.Item("DIASM").Total = vDias

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try

    End Function

    'DIAST: Dias Incapacidad Riesgo de Trabajo
    Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Identical to the DINCAP method except for the classification letter 'T' and the target
        ' concept DIAST.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDias As Integer = 0

                        If mCONCEPTOS.Item("DIAST").Capturado = True Then

                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            Dim vFiltro As String
                            Dim fI As DateTime
                            Dim fF As DateTime

                            ' The window follows the incapacity cut-date parameter and is then
                            ' clipped at the last movement date.
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                fI = .FechaCorteInicial
                                fF = .FechaCorteFinal
                            Else
                                fI = .FechaInicial
                                fF = .FechaFinal
                            End If

                            If mTRABAJADOR.FechaUltimoMov >= fI And mTRABAJADOR.FechaUltimoMov <= fF Then
                                fI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Only incapacity rows classified 'T' are counted for this concept.
                            vFiltro = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & _
                                          Format$(fI, "dd/MM/yyyy") & "' and FECHA<='" & _
                                          Format$(fF, "dd/MM/yyyy") & _
                                          "') and (tipo ='I') and (clasificacion = 'T')"
                            vDias = gdtINCAPACIDADES.Select(vFiltro).Length

                            ' The same first-character category caps as the other incapacity
                            ' counts apply here.
                            If Mid$(.Categoria, 1, 1) = "S" And vDias > 6 Then
                                vDias = 6
                            End If

                            If Mid$(.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True And vDias > 15 Then
                                vDias = 15
                            End If

                            ' The capped count becomes both Cap1 and Total of DIAST.
                            mCONCEPTOS.Item("DIAST").Cap1 = vDias
                            mCONCEPTOS.Item("DIAST").Total = vDias

                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try

    End Function

    'DIASO: Dias Permiso Solidario 
    Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Mirrors the DIASF method line for line, except that it counts absence rows of tipo 'O'
        ' into DIASO.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDias As Integer = 0

                        If mCONCEPTOS.Item("DIASO").Capturado = True Then

                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1

                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            Dim vFiltro As String
                            Dim fI As DateTime
                            Dim fF As DateTime

                            ' Uses the ausentismo cut parameter, the same as DIASF and DPXP.
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fI = .FechaCorteInicial
                                fF = .FechaCorteFinal
                            Else
                                fI = .FechaInicial
                                fF = .FechaFinal
                            End If
                            If mTRABAJADOR.FechaUltimoMov >= fI And mTRABAJADOR.FechaUltimoMov <= fF Then
                                fI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same gdtFALTAS columns as DIASF; only the tipo letter differs.
                            vFiltro = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & _
                                          Format$(fI, "dd/MM/yyyy") & "' and fha194<='" & _
                                          Format$(fF, "dd/MM/yyyy") & _
                                          "') and (tipo ='O')"
                            vDias = gdtFALTAS.Select(vFiltro).Length

                            ' The same cap of 6 days applies to payroll type "1".
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDias > 6 Then
                                vDias = 6
                            End If

                            mCONCEPTOS.Item("DIASO").Cap1 = vDias
                            mCONCEPTOS.Item("DIASO").Total = vDias
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            ' Reports the failure under this method's own name; DIASO keeps whatever it held
            ' before the exception.
            MessageBox.Show("c_DIASO_DiasPermisoSolidario: " & ex.Message)
        End Try

    End Function

End Class
