' Payroll concept formulas for the shared calculator class. Each routine receives a worker, a
' period and the collection of concept entries, and writes its results back into entries looked up
' by string key. Most deduction and day routines copy a captured Cap1 into Total. A few derive
' values instead: an hour-based deduction from the daily salary, an overdraft amount from a
' lookup, whole-peso rounding of the TOTA amount into REDO and DEDU, and day counts taken by
' filtering global DataTables over a date window. Results travel only through the changed
' collection; with Option Strict Off the untyped Functions return Object and, having no Return,
' hand back Nothing. Each routine catches its own errors and shows them in a MessageBox prefixed
' with its name, keeping any values already written, except the three provision routines, which
' let exceptions reach the caller.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_DAO
Imports ESPIRIT_VB

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Key 78A: Total takes Cap1 only when the entry was captured. An uncaptured entry keeps the
    ''' Total it already had and is not reset to zero. A missing key throws inside Item and ends up
    ''' in the message box.
    ''' </summary>
    Public Function d_78A_PAGO_BOLETOS_AVION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("78A").Capturado Then
                    .Item("78A").Total = .Item("78A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_78A_PAGO_BOLETOS_AVION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 79 follows the same captured-copy rule: Cap1 becomes Total, otherwise Total is left as
    ''' it is.
    ''' </summary>
    Public Function d_79_AGUINALDO_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("79").Capturado Then
                    .Item("79").Total = .Item("79").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_79_AGUINALDO_SINDICATO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 80 follows the captured-copy rule.
    ''' </summary>
    Public Function d_80_AYUDA_PRO_FAMILIAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("80").Capturado Then
                    .Item("80").Total = .Item("80").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_AYUDA_PRO_FAMILIAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 81 follows the captured-copy rule; a captured Cap1 of zero still overwrites Total with
    ''' zero.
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
            MessageBox.Show("d_81_MULTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 82 follows the captured-copy rule.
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
    ''' Key 83 follows the captured-copy rule.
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
    ''' Key 84 follows the captured-copy rule.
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
    ''' Key 84A follows the captured-copy rule. Keys are matched as exact strings, so 84 and 84A are
    ''' separate entries.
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
    ''' Key 69 follows the captured-copy rule.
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
    ''' Key 73 follows the captured-copy rule.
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
    ''' Unlike the copy routines, this one clears Total first, so an uncaptured entry, or one whose
    ''' captures are both zero, ends at 0 instead of keeping a stale amount. The With mTRABAJADOR
    ''' nested inside With mCONCEPTOS makes the leading dot refer to the worker, which is why the
    ''' concept entry is named in full on each line.
    ''' </summary>
    Public Function d_77_HrsNoLaboradas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("77").Total = 0
                    If mCONCEPTOS.Item("77").Capturado Then
                        If mCONCEPTOS.Item("77").Cap1 <> 0 Then
                            ' Cap1 is treated as hours, each worth one eighth of the daily salary;
                            ' for example, SueldoDiario 400 and Cap1 3 give (400 / 8) * 3 = 150.
                            mCONCEPTOS.Item("77").Total = ((.SueldoDiario / 8) * mCONCEPTOS.Item("77").Cap1)
                        End If

                        ' A nonzero Cap2 is a direct amount that replaces the hour-based result,
                        ' so Cap2 wins when both captures are filled; for example, Cap1 3 and Cap2
                        ' 90 leave Total at 90.
                        If mCONCEPTOS.Item("77").Cap2 <> 0 Then
                            mCONCEPTOS.Item("77").Total = mCONCEPTOS.Item("77").Cap2
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_HrsNoLaboradas_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Key 85 follows the captured-copy rule.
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
    ''' Key 86 follows the captured-copy rule.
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
    ''' Key 87 follows the captured-copy rule.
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
    ''' Key 90 follows the captured-copy rule.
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
    ''' Key 91 follows the captured-copy rule. It writes only entry 91, even though its name suffix
    ''' matches the routine for key 90.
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


    ''' <summary>
    ''' This routine runs whether or not the entry was captured. Cap1 is always overwritten by the
    ''' lookup, so a manual capture on key 99 does not survive.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Inside With mPERIODO, .SecuenciaActual and .Clave belong to the period,
                        ' while the worker key is named explicitly and trimmed before the lookup.
                        mCONCEPTOS.Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(mTRABAJADOR.Clave.Trim, .SecuenciaActual, .Clave)
                        ' Total mirrors Cap1, so both fields of entry 99 hold the same looked-up
                        ' amount.
                        mCONCEPTOS.Item("99").Total = mCONCEPTOS.Item("99").Cap1
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Acts only for workers whose TipoPago, trimmed and upper-cased, equals EFECTIVO; for any
    ''' other pay type REDO, TOTA and DEDU are left untouched. It reads TOTA's Total and adds to
    ''' DEDU, so it only gives a meaningful result once those entries have been filled in for this
    ''' worker.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'redondeando a pesos significativos ? 30/marzo/2011
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Dim aux As Double
                    Dim aux2 As Double
                    'Aproximando a pesos
                    aux = System.Math.Round(.Item("TOTA").Total, 0)
                    ' The difference is the centavos removed by rounding and may be negative:
                    ' 1234.56 - 1235 = -0.44, while 1234.40 - 1234 = 0.40.
                    aux2 = .Item("TOTA").Total - aux
                    ' Rounding to two places removes floating-point residue left by the
                    ' subtraction, so REDO holds a plain centavo amount.
                    aux2 = System.Math.Round(aux2, 2)
                    .Item("REDO").Total = aux2
                    .Item("TOTA").Total = aux
                    ' DEDU changes by the signed REDO amount, so it shrinks when TOTA was rounded
                    ' up; with TOTA 1234.56, REDO is -0.44 and DEDU falls by 0.44. Running the
                    ' routine again finds TOTA already whole, sets REDO to 0 and leaves DEDU
                    ' unchanged.
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

#Region "FUNCIONES ESE"

    ''' <summary>
    ''' Key DAGU follows the captured-copy rule: Cap1 becomes Total only when captured.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Key DPTU follows the captured-copy rule.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Passes all four arguments, including the mANUALES collection, to the module routine of the
    ''' same name. No Try block wraps the call, so any exception reaches this routine's caller
    ''' instead of a message box.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        MOD_FUNCIONES.c_PIMSP_PROVISION_IMSS_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)


    End Function


    ''' <summary>
    ''' Same forwarding as the IMSS provision, to the module's PINFP routine, with the same lack of
    ''' local error handling.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        MOD_FUNCIONES.c_PINFP_PROVISION_INFONAVIT_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
    End Function

    ''' <summary>
    ''' Same forwarding as the other provisions, to the module's SAR routine; exceptions propagate
    ''' to the caller.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_G_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        MOD_FUNCIONES.c_SAR_PROVISION_SAR_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace the counting. A captured DIASF value wins.
    ''' Otherwise the count runs only when gPARAMS02.PagoVigencia is exactly "NO"; under any other
    ''' setting an uncaptured DIASF keeps its previous Cap1 and Total.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim atmp As String
                    Dim dFECHAI As Date
                    Dim dFECHAF As Date
                    Dim mCONT As Integer = 0

                    With mPERIODO
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            'Procesando tipo de periodo           
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                ' When TipoCorteAusentismo is "A", the window is the period's cut
                                ' dates; any other value uses the period's own start and end
                                ' dates.
                                dFECHAI = .FechaCorteInicial
                                dFECHAF = .FechaCorteFinal
                            Else
                                dFECHAI = .FechaInicial
                                dFECHAF = .FechaFinal
                            End If
                            ''Fecha Actual
                            If mTRABAJADOR.FechaUltimoMov >= dFECHAI And
                                mTRABAJADOR.FechaUltimoMov <= dFECHAF Then
                                ' When the worker's last movement date falls inside the window,
                                ' counting starts from that date, so absences recorded earlier in
                                ' the window are excluded. A date outside the window leaves the
                                ' start unchanged, and both bounds are inclusive.
                                dFECHAI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Builds a DataTable.Select filter: worker key in cve146, date column
                            ' fha194 between the two bounds written as dd/MM/yyyy text, and tipo
                            ' F.
                            atmp = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                             & "(fha194>='" & Format(dFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFECHAF, "dd/MM/yyyy") & "') and " _
                             & "(tipo ='F')"  'se mostraria solo si tienen incidencia este dia 

                            ' Each matching row counts as one day, so the result is a row count:
                            ' two rows on the same date count as two.
                            mCONT = gdtFALTAS.Select(atmp).Length ' VERIFICAR FALTAS

                            ' For ClaveTipoNomina "1" the count is capped at six; for example, 8
                            ' matching rows yield 6, while other payroll types keep the raw count.
                            If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And mCONT > 6 Then
                                ''semanales maximo 6 al periodo
                                mCONT = 6
                            End If
                            ' Both Cap1 and Total receive the count, so the derived value also
                            ' shows in the capture field.
                            mCONCEPTOS.Item("DIASF").Cap1 = mCONT
                            mCONCEPTOS.Item("DIASF").Total = mCONT
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same window and start-date rule as DIASF but has no PagoVigencia check, so an
    ''' uncaptured DPXP is recounted on every call. Rows come from gdtAUSENTISMOSc with tipo PP, and
    ''' no cap is applied to the count.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim atmp As String
                    Dim dFECHAI As Date
                    Dim dFECHAF As Date
                    Dim mCONT As Integer = 0

                    With mPERIODO
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            'Procesando tipo de periodo           
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                dFECHAI = .FechaCorteInicial
                                dFECHAF = .FechaCorteFinal
                            Else
                                dFECHAI = .FechaInicial
                                dFECHAF = .FechaFinal
                            End If
                            ''Fecha Actual
                            If mTRABAJADOR.FechaUltimoMov >= dFECHAI And
                                mTRABAJADOR.FechaUltimoMov <= dFECHAF Then
                                dFECHAI = mTRABAJADOR.FechaUltimoMov
                            End If
                            ' Same filter shape as the DIASF count, but on tipo PP; it runs
                            ' against gdtAUSENTISMOSc rather than the absence table.
                            atmp = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and " _
                             & "(fha194>='" & Format(dFECHAI, "dd/MM/yyyy") & "' and fha194<='" & Format(dFECHAF, "dd/MM/yyyy") & "') and " _
                             & "(tipo ='PP')"  'se mostraria solo si tienen incidencia este dia 

                            mCONT = gdtAUSENTISMOSc.Select(atmp).Length ' VERIFICAR permisos


                            mCONCEPTOS.Item("DPXP").Cap1 = mCONT
                            mCONCEPTOS.Item("DPXP").Total = mCONT
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts days for key DINCAP, gated like DIASF: a captured value first, then counting only
    ''' when PagoVigencia is "NO". Its window follows TipoCorteIncapacidades rather than the absence
    ''' cut setting.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim atmp As String
                    Dim dFECHAI As Date
                    Dim dFECHAF As Date
                    Dim mCONT As Integer = 0

                    With mPERIODO
                        'Procesando tipo de periodo           
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then
                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFECHAI = .FechaCorteInicial
                                dFECHAF = .FechaCorteFinal
                            Else
                                dFECHAI = .FechaInicial
                                dFECHAF = .FechaFinal
                            End If
                            ''Fecha Actual
                            If mTRABAJADOR.FechaUltimoMov >= dFECHAI And
                                mTRABAJADOR.FechaUltimoMov <= dFECHAF Then
                                dFECHAI = mTRABAJADOR.FechaUltimoMov
                            End If

                            atmp = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " _
                             & "(FECHA>='" & Format(dFECHAI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFECHAF, "dd/MM/yyyy") & "') and " _
                             & "(tipo ='I') and (clasificacion = 'E')"  'se mostraria solo si tienen incidencia este dia 

                            mCONT = gdtINCAPACIDADES.Select(atmp).Length ' VERIFICAR INCAPACIDADES


                            ' The cap depends on the first character of the period's Categoria: S
                            ' limits the count to 6, so 9 rows give 6.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mCONT > 6 Then
                                'Maximo 6 incidencias
                                mCONT = 6
                            End If
                            ' For a Categoria starting with Q, the 15-day cap applies only when
                            ' the worker's CategoriaFactor is C and gPARAMS02.PagoConfianza holds.
                            ' In that case 17 rows give 15; with any other factor the count stays
                            ' at 17. VB's And evaluates all three operands, with no short-circuit.
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                'Maximo 15 incidencias
                                If mCONT > 15 Then mCONT = 15
                            End If
                            mCONCEPTOS.Item("DINCAP").Cap1 = mCONT
                            mCONCEPTOS.Item("DINCAP").Total = mCONT
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as DINCAP, including the incapacity cut setting, the movement-date
    ''' start and the S and Q caps, but counts rows whose clasificacion is M and writes them to
    ''' DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim atmp As String
                    Dim dFECHAI As Date
                    Dim dFECHAF As Date
                    Dim mCONT As Integer = 0

                    With mPERIODO
                        'Procesando tipo de periodo           
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        ElseIf gPARAMS02.PagoVigencia = "NO" Then

                            If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                dFECHAI = .FechaCorteInicial
                                dFECHAF = .FechaCorteFinal
                            Else
                                dFECHAI = .FechaInicial
                                dFECHAF = .FechaFinal
                            End If
                            ''Fecha Actual
                            If mTRABAJADOR.FechaUltimoMov >= dFECHAI And
                                mTRABAJADOR.FechaUltimoMov <= dFECHAF Then
                                dFECHAI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Differs from the DINCAP filter only in clasificacion M, so the two
                            ' counts come from disjoint rows of the same table.
                            atmp = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and " _
                             & "(FECHA>='" & Format(dFECHAI, "dd/MM/yyyy") & "' and FECHA<='" & Format(dFECHAF, "dd/MM/yyyy") & "') and " _
                             & "(tipo ='I') and (clasificacion = 'M')"  'se mostraria solo si tienen incidencia este dia 

                            mCONT = gdtINCAPACIDADES.Select(atmp).Length ' VERIFICAR INCAPACIDADES

                            If Mid(mPERIODO.Categoria, 1, 1) = "S" And mCONT > 6 Then
                                'Maximo 6 incidencias
                                mCONT = 6
                            End If
                            If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza Then
                                'Maximo 15 incidencias
                                If mCONT > 15 Then mCONT = 15
                            End If

                            ' As in the other counters, Cap1 is overwritten with the capped count,
                            ' so a later call sees Capturado unchanged but a refreshed Cap1.
                            mCONCEPTOS.Item("DIASM").Cap1 = mCONT
                            mCONCEPTOS.Item("DIASM").Total = mCONT
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

#End Region


End Class
