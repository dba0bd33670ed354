' Computes a worker's deduction concepts and absence-day quantities for one payroll period by
' reading and writing entries of a concept collection keyed by code. Each method looks up its own
' code and usually lets a captured value (Capturado with Cap1, Cap2, Cap3) take precedence.
' Otherwise it derives Total from global parameters in gPARAMS02, from other concepts' totals, or
' from rows filtered out of global DataTables. Several methods read totals such as PERC, DVIG,
' DPEND, SEPD, 56, TOTA, CHEQ and DEDU, so the caller must have computed those first. Any
' exception is caught inside the method and shown in a message box, leaving the collection updated
' only as far as the method got.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_BAHIA
#Region "FORMULAS CONCEPTOS"

    ''' <summary>
    ''' When 58A is captured, a nonzero Cap1 becomes Total and a zero Cap1 clears it. When it is not
    ''' captured, Total is set from gPARAMS02.InscripcionSindical only for workers whose
    ''' CategoriaFactor is S and whose annual PERC accumulation is zero. In every other uncaptured
    ''' case Total keeps whatever value it already had, because nothing here resets it.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' VB And does not short-circuit, so mANUALES.Item("PERC") is evaluated for
                    ' every uncaptured worker, whatever the category.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If

            End With

        Catch ex As Exception
            ' The message names the method so the failing concept can be identified; the function
            ' then returns normally to its caller.
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike 58A, Total is zeroed first, so an uncaptured 58B always ends at zero and a captured
    ''' one equals Cap1.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    If .Item("58B").Cap1 <> 0 Then
                        .Item("58B").Total = .Item("58B").Cap1
                    Else
                        .Item("58B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The 59 amount is a per-day charge. A captured value wins, and a zero Cap1 clears it.
    ''' Otherwise the worker's row in gdtDATOsEXTRAS decides eligibility, and the day count comes
    ''' from the DVIG, DPEND and SEPD totals, which must already be computed.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim DiasTrabajados As Integer
                Dim lSalarioMinimo As Double

                lSalarioMinimo = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If

                Else
                    Dim desc_alimentos As String = ""
                    ' Only the first matching row is used; with no row, or a DBNull uso_comedor,
                    ' desc_alimentos stays empty.
                    Dim rowsSalarios() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                    If rowsSalarios.Length > 0 Then
                        desc_alimentos = IIf(Not IsDBNull(rowsSalarios(0).Item("uso_comedor")), rowsSalarios(0).Item("uso_comedor"), "")
                    End If
                    ' All three must hold: the global DescuentoComedor flag, a positive PERC
                    ' total, and a first letter of uso_comedor other than N. The comparison is
                    ' upper-case, so a lower-case n also opts out. An empty value gives an empty
                    ' Mid result, which is not N, so workers with no extra-data row are charged.
                    ' If any test fails, Total is not touched.
                    If gPARAMS02.DescuentoComedor And .Item("PERC").Total > 0 And Mid(desc_alimentos.Trim.ToUpper, 1, 1) <> "N" Then
                        DiasTrabajados = .Item("DVIG").Total + .Item("DPEND").Total + .Item("SEPD").Total
                        ' One day is subtracted when TipoNomina is 1 and two days otherwise.
                        ' Example: DVIG 7, DPEND 0, SEPD 0 with TipoNomina 1 gives 6 days, so
                        ' Total = Alimentos × 6; with any other TipoNomina it would be 5 days.
                        DiasTrabajados = DiasTrabajados - IIf(mPERIODO.TipoNomina = 1, 1, 2)

                        ' A count of zero or less charges nothing rather than producing a negative
                        ' deduction.
                        .Item("59").Total = IIf(DiasTrabajados > 0, gPARAMS02.Alimentos * DiasTrabajados, 0)
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern as 58B: Total is reset, then equals Cap1 only when 60A is captured.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    If .Item("60A").Cap1 <> 0 Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is SueldoDiario times Cap1 plus Cap2, recomputed on every call without checking
    ''' Capturado. Example: SueldoDiario 300, Cap1 2, Cap2 50 gives 650; Cap1 0 leaves only the
    ''' fixed Cap2 amount.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2 and Cap3 in that order, ignoring Capturado.
    ''' Example: Cap1 0, Cap2 120, Cap3 80 gives 120. When all three are zero, Total is not reset
    ''' and keeps its prior value.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 65A copies Cap1 into Total, and a zero Cap1 clears it; an uncaptured 65A is left
    ''' unchanged.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Total is Cap1 days at SueldoDiario plus the fixed amount in Cap2, regardless of Capturado.
    ''' Example: Cap1 3, SueldoDiario 250, Cap2 40 gives 790.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("65B").Total = (.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 65C, like 65E, 69, 73, 85 and 86 below, copies Cap1 straight into Total with no Capturado
    ''' check, so Total is zero whenever Cap1 is zero.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("65C").Total = .Item("65C").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65E_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("65E").Total = .Item("65E").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 66 is charged only while concept 56 has a nonzero total; otherwise it is zeroed. A captured
    ''' 66 takes the first nonzero of Cap1, Cap2 and Cap3, and when all are zero the final branch
    ''' copies Cap1, which is zero. An uncaptured 66 tops up the bimonthly amount toward
    ''' gPARAMS02.PolizaSeguroInfonavit.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS
                    ' mANUALES is the innermost With, so every bare .Item("66") below reads
                    ' AcumuladoBimestral from the annual collection, while writes go through the
                    ' explicit mCONCEPTOS prefix.
                    With mANUALES
                        If mCONCEPTOS.Item("56").Total <> 0 Then
                            If mCONCEPTOS.Item("66").Capturado Then
                                If mCONCEPTOS.Item("66").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                ElseIf mCONCEPTOS.Item("66").Cap2 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap2
                                ElseIf mCONCEPTOS.Item("66").Cap3 <> 0 Then
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap3
                                Else
                                    mCONCEPTOS.Item("66").Total = mCONCEPTOS.Item("66").Cap1
                                End If
                            Else
                                ' Once the bimonthly accumulation reaches the policy amount,
                                ' nothing more is charged. Below it, the end and the middle of a
                                ' bimester charge the remainder, while the start charges the full
                                ' amount and ignores the accumulation. Example: policy 15 and
                                ' accumulated 10 give 5 at the end or middle and 15 at the start.
                                ' IsBimestreFin is tested first, so a period flagged as both start
                                ' and end charges the remainder.
                                If .Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
                                    ElseIf mPERIODO.IsBimestreInicio Then
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                    Else
                                        mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("66").AcumuladoBimestral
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
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_69_NotasConsumo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("69").Total = .Item("69").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_NotasConsumo_ : " & ex.Message)
        End Try
    End Function
    Public Function d_73_CuotaEMME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("73").Total = .Item("73").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_CuotaEMME_ : " & ex.Message)
        End Try
    End Function

    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("85").Total = .Item("85").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try
    End Function

    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("86").Total = .Item("86").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is overwritten with the value CLS_CONCEPTO.GetSobreGiro returns for the trimmed worker
    ''' key, the period's current sequence and the period key, so any captured Cap1 is discarded;
    ''' Total then mirrors it.
    ''' </summary>
    Public Function d_99_SobreGiro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("99").Cap1 = CLS_CONCEPTO.GetSobreGiro(
                    mTRABAJADOR.Clave.Trim,
                    mPERIODO.SecuenciaActual, mPERIODO.Clave)

                .Item("99").Total = .Item("99").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_99_SobreGiro_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rounds the net amount to whole units and books the difference as REDO. Cash workers
    ''' (TipoPago EFECTIVO, in any case) round TOTA; every other value, including blank, rounds
    ''' CHEQ. TOTA or CHEQ, and DEDU, must already be final, because this method rewrites them.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim Entera As Double
                Dim [Decimal] As Double
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    ' Math.Round with no mode uses banker's rounding, so 10.5 becomes 10 and 11.5
                    ' becomes 12. Example: TOTA 1234.56 gives Entera 1235 and REDO -0.44; TOTA
                    ' 1234.40 gives 1234 and REDO 0.40.
                    Entera = Math.Round(.Item("TOTA").Total, 0)
                    [Decimal] = .Item("TOTA").Total - Entera
                    ' Rounding to two places trims floating-point residue left by the subtraction,
                    ' so REDO holds at most two decimals.
                    [Decimal] = Math.Round([Decimal], 2)
                    .Item("REDO").Total = [Decimal]
                    .Item("TOTA").Total = Entera
                    ' DEDU moves by the same signed REDO amount taken off TOTA: +0.40 in the
                    ' 1234.40 example and -0.44 in the 1234.56 one.
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    ' Same steps applied to CHEQ for non-cash payment types.
                    Entera = Math.Round(.Item("CHEQ").Total, 0)
                    [Decimal] = .Item("CHEQ").Total - Entera
                    [Decimal] = Math.Round([Decimal], 2)
                    .Item("REDO").Total = [Decimal]
                    .Item("CHEQ").Total = Entera
                    .Item("DEDU").Total += .Item("REDO").Total

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "CANTIDADES"
    ''' <summary>
    ''' Counts unexcused absence rows for the period. A captured DIASF copies Cap1. Otherwise
    ''' counting happens only when gPARAMS02.PagoVigencia is exactly NO; with any other value
    ''' neither Cap1 nor Total is written. Overridable lets a derived class replace the rule.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Cantidad As Integer = 0
                        If mCONCEPTOS.Item("DIASF").Capturado Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then

                                Dim Sql As String
                                Dim Inicial As DateTime
                                Dim Final As DateTime
                                ' TipoCorteAusentismo A selects the period's cut-off dates; any
                                ' other value uses the period's own start and end dates.
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    Inicial = .FechaCorteInicial
                                    Final = .FechaCorteFinal
                                Else
                                    Inicial = .FechaInicial
                                    Final = .FechaFinal

                                End If

                                ' If the worker's last movement date falls inside the window,
                                ' counting starts there instead. Example: with a window from the
                                ' 1st to the 15th and a last movement on the 10th, only absences
                                ' dated 10 to 15 count; both ends are inclusive.
                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then
                                    Inicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                ' The DataTable.Select filter keeps rows of gdtFALTAS for this
                                ' worker key with fha194 inside the window and tipo F. Each
                                ' matching row counts as one day, so two rows for the same date
                                ' count as two.
                                Sql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Final, "dd/MM/yyyy") & "') and (tipo ='F')"
                                Cantidad = gdtFALTAS.Select(Sql).Length
                                ' Workers whose ClaveTipoNomina is 1 are capped at 6 days, so 8
                                ' matching rows become 6. Other payroll types are not capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cantidad > 6 Then
                                    Cantidad = 6
                                End If
                                ' Cap1 receives the computed count as well as Total, so code
                                ' reading Cap1 later sees the computed value.
                                mCONCEPTOS.Item("DIASF").Cap1 = Cantidad
                                mCONCEPTOS.Item("DIASF").Total = Cantidad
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
    ''' Uses the same window logic as DIASF but counts tipo PP rows in gdtAUSENTISMOSc. There is no
    ''' PagoVigencia gate and no 6-day cap, so it runs for every uncaptured worker.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim Cantidad As Integer = 0
                        If mCONCEPTOS.Item("DPXP").Capturado Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else

                            Dim Sql As String
                            Dim Inicial As DateTime
                            Dim Final As DateTime
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                Inicial = .FechaCorteInicial
                                Final = .FechaCorteFinal
                            Else
                                Inicial = .FechaInicial
                                Final = .FechaFinal

                            End If

                            If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then
                                Inicial = mTRABAJADOR.FechaUltimoMov
                            End If
                            Sql = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(Inicial, "dd/MM/yyyy") & "' and fha194<='" & Format(Final, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            Cantidad = gdtAUSENTISMOSc.Select(Sql).Length
                            mCONCEPTOS.Item("DPXP").Cap1 = Cantidad
                            mCONCEPTOS.Item("DPXP").Total = Cantidad

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDiasIncapacidad As Integer = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Sql As String
                                Dim Inicial As DateTime
                                Dim Final As DateTime
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Inicial = .FechaCorteInicial
                                    Final = .FechaCorteFinal
                                Else
                                    Inicial = .FechaInicial
                                    Final = .FechaFinal

                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then
                                    Inicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                Sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(Final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                vDiasIncapacidad = gdtINCAPACIDADES.Select(Sql).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDiasIncapacidad > 6 Then
                                    vDiasIncapacidad = 6
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = vDiasIncapacidad
                                mCONCEPTOS.Item("DINCAP").Total = vDiasIncapacidad
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Identical to DINCAP except that it counts clasificacion M rows into DIASM.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDiasIncapacidad As Integer = 0
                        If mCONCEPTOS.Item("DIASM").Capturado Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Sql As String
                                Dim Inicial As DateTime
                                Dim Final As DateTime
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Inicial = .FechaCorteInicial
                                    Final = .FechaCorteFinal
                                Else
                                    Inicial = .FechaInicial
                                    Final = .FechaFinal

                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then
                                    Inicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                Sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(Final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                vDiasIncapacidad = gdtINCAPACIDADES.Select(Sql).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDiasIncapacidad > 6 Then
                                    vDiasIncapacidad = 6
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = vDiasIncapacidad
                                mCONCEPTOS.Item("DIASM").Total = vDiasIncapacidad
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
    ''' Identical to DINCAP except that it counts clasificacion T rows into DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim vDiasIncapacidad As Integer = 0
                        If mCONCEPTOS.Item("DIAST").Capturado Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            If gPARAMS02.PagoVigencia = "NO" Then
                                Dim Sql As String
                                Dim Inicial As DateTime
                                Dim Final As DateTime
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    Inicial = .FechaCorteInicial
                                    Final = .FechaCorteFinal
                                Else
                                    Inicial = .FechaInicial
                                    Final = .FechaFinal

                                End If

                                If mTRABAJADOR.FechaUltimoMov >= Inicial And mTRABAJADOR.FechaUltimoMov <= Final Then
                                    Inicial = mTRABAJADOR.FechaUltimoMov
                                End If
                                Sql = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(Inicial, "dd/MM/yyyy") & "' and FECHA<='" & Format(Final, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                vDiasIncapacidad = gdtINCAPACIDADES.Select(Sql).Length
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And vDiasIncapacidad > 6 Then
                                    vDiasIncapacidad = 6
                                End If
                                mCONCEPTOS.Item("DIAST").Cap1 = vDiasIncapacidad
                                mCONCEPTOS.Item("DIAST").Total = vDiasIncapacidad
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

#End Region
End Class
