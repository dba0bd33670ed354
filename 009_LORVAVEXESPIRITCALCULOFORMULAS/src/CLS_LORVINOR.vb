' Computes individual payroll concepts for one worker, each function filling the Total, Exento and
' Gravado fields of one entry in the shared concept collection, looked up by its code. Most
' functions follow a two-branch pattern: when the entry was captured, the first nonzero of Cap1,
' Cap2 and Cap3 decides the amount, with Cap1 read as days times SueldoDiario and the others as
' fixed amounts; otherwise the day count is read from a companion counter entry such as DIASF or
' DINCAP. Some functions also write those counters or add their total into the PGR1 accumulator,
' so the order of calls over one collection changes the results. Each function catches its own
' exceptions and shows them in a message box, so a failure leaves the concept half updated instead
' of stopping the caller.
Imports LORVAVEX.ESPIRIT

Imports VB = Microsoft.VisualBasic
Imports System.Data.Odbc

Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.RULES
Imports LORVAVEX.ESPIRIT.MODELOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_LORVINOR
    Implements I_FORMULARIO

#Region " Propiedades y Metodos de Apoyo "

    Private OPERACION As String

#End Region

    ''' <summary>
    ''' Computes the salary concept 01 and adds it into PGR1. In the captured case with Cap1 = 7 and
    ''' SueldoDiario = 300, DNOM.Total becomes 7 and 01.Total becomes 2100. In the read case the
    ''' days come from DNOM or DVIG, and the wage can come from the worker's validity movements
    ''' instead of SueldoDiario.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)

        Try

            ' The outer With only scopes the worker. The inner With makes every bare .Item refer
            ' to the concept collection, so worker members are always written out through
            ' mTRABAJADOR.
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim status_vig_sueldo_diario As Boolean

                    ' Captured days in Cap1 are assigned to DNOM, which replaces any day count
                    ' placed there earlier. Running p_02_SeptimoDia before this function therefore
                    ' loses the days that p_02 added to DNOM.
                    If .Item("01").Capturado Then

                        If .Item("01").Cap1 <> 0 Then
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        ' A captured Cap2 is a fixed amount and leaves DNOM untouched. When both
                        ' Cap1 and Cap2 are zero, the total is forced to zero.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else

                        'Lee
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DNOM").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If

                        ' The kardex is loaded on every call that reaches the read branch, just
                        ' before the validation query for the worker's company and payroll type.
                        mTRABAJADOR.LoadKardexBasico()
                        status_vig_sueldo_diario = mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim)
                        ' The validity wage replaces days times SueldoDiario only when the
                        ' validation returns True and modo is "N". In that case Cap1 still holds
                        ' the day count, but Total is whatever
                        ' MovimientoEnPeriodoActualVigenciasSueldoDiario left in
                        ' vig_sueldo_diario. Any other modo falls through to days times
                        ' SueldoDiario.
                        If status_vig_sueldo_diario = True And modo = "N" Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If

                    End If

                    ' Exento is zero, so the whole total is taxable and Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' PGR1 is accumulated rather than assigned, so calling this function twice on
                    ' the same collection adds the salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

        Catch ex As Exception
            ' Any exception, such as a missing concept key, is only reported. The function returns
            ' no value, so callers cannot tell that it failed.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the seventh-day concept 02, which is not added into PGR1. With captured Cap1 = 1
    ''' and SueldoDiario = 300, Total becomes 300, DNOM.Total grows by 1 and SEPD.Total becomes 1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With .Item("02")
                    If .Capturado Then

                        If .Cap1 <> 0 Then


                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            ' DNOM is incremented here but assigned in p_01_Sueldo's captured
                            ' branch. The extra day survives only if this function runs after
                            ' p_01_Sueldo.
                            mCONCEPTOS("DNOM").Total += .Cap1
                            mCONCEPTOS("SEPD").Total = .Cap1

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ' Cap3 is used only when both Cap1 and Cap2 are zero. A captured amount is
                        ' taken as entered, without the wage.
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Cap1 = mCONCEPTOS("SEPD").Cap1
                        Else
                            .Cap1 = mCONCEPTOS("SEPD").Total
                        End If
                        ' The read branch always multiplies by SueldoDiario, even when p_01_Sueldo
                        ' used a validity wage for the salary.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the unjustified-absence concept 02A as a negative amount, with DIASF holding the
    ''' day count. With captured Cap1 = 2 and SueldoDiario = 300, DIASF.Total becomes 2 and Total
    ''' becomes -600.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With .Item("02A")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIASF").Total = .Cap1
                            ' Only the days-based amount is negated. Cap2 and Cap3 are copied with
                            ' the sign they were entered with, so a positive Cap2 gives a positive
                            ' Total.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIASF").Total
                        ' Cap1 mirrors the DIASF counter so the day count stays visible on the
                        ' concept. A zero counter gives a zero total.
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the general-illness disability concept 02B as a negative amount, with DINCAP
    ''' holding the day count. The pattern matches p_02A_FaltaInjust: captured Cap1 = 3 at
    ''' SueldoDiario 300 sets DINCAP.Total to 3 and Total to -900.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With .Item("02B")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DINCAP").Total = .Cap1
                            ' The sign is flipped only for the days-based amount. Captured amounts
                            ' in Cap2 or Cap3 keep their entered sign.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DINCAP").Total
                        ' In the read branch the day count comes from DINCAP.Total, and both Cap1
                        ' and Total follow it.
                        .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the maternity disability concept 02C as a negative amount, with DIASM holding the
    ''' day count. Captured Cap1 = 4 at SueldoDiario 250 sets DIASM.Total to 4 and Total to -1000.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With .Item("02C")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIASM").Total = .Cap1
                            ' Writing DIASM here keeps the counter in step with the captured days,
                            ' so a later read of DIASM sees the same count.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIASM").Total
                        ' In the read branch, Cap1 and Total are both derived from DIASM.Total, so
                        ' a zero counter yields zero.
                        .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the work-risk disability concept 02D as a negative amount, with DIAST holding the
    ''' day count. The branch order is Cap1 days, then Cap2, then Cap3, then zero.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With .Item("02D")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIAST").Total = .Cap1
                            ' For example, Cap1 = 1 at SueldoDiario 300 gives -300. Cap2 and Cap3
                            ' are not negated.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIAST").Total
                        ' This line is reached only when 02D was not captured, with the days read
                        ' from DIAST.
                        .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the solidarity-permit concept 02E as a negative amount, with DIASO holding the day
    ''' count. It follows the same captured and read branches as the other day-based deductions.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With .Item("02E")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIASO").Total = .Cap1
                            ' For example, Cap1 = 2 at SueldoDiario 200 sets DIASO.Total to 2 and
                            ' Total to -400.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIASO").Total
                        ' The read branch uses the DIASO counter for both Cap1 and the amount.
                        .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the unpaid-permit concept 02F as a negative amount, with DIASP holding the day
    ''' count.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With .Item("02F")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIASP").Total = .Cap1
                            ' For example, Cap1 = 1 at SueldoDiario 300 gives -300. A captured
                            ' Cap2 or Cap3 replaces the days-based amount unchanged.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIASP").Total
                        ' The read branch takes its days from DIASP and negates days times
                        ' SueldoDiario.
                        .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the late-arrival concept 02G as a negative amount, with DIASR holding the count
    ''' charged at the full daily wage.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With .Item("02G")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIASR").Total = .Cap1
                            ' For example, Cap1 = 2 at SueldoDiario 300 gives -600, so each unit
                            ' in Cap1 costs one full day's wage.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIASR").Total
                        ' The read branch uses DIASR.Total both as Cap1 and as the multiplier.
                        .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the suspension concept 02H as a negative amount, with DIASS holding the day count.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With .Item("02H")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIASS").Total = .Cap1
                            ' For example, Cap1 = 3 at SueldoDiario 300 sets DIASS.Total to 3 and
                            ' Total to -900.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIASS").Total
                        ' Without a capture, the suspension days come only from DIASS.
                        .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paid permit (02I), with DIASC as the day counter. Captured Cap1 days and the read branch
    ''' multiply days by the wage with no sign change.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With .Item("02I")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIASC").Total = .Cap1
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        ' As in the deductions, Cap2 and then Cap3 are used as fixed amounts when
                        ' Cap1 is zero.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIASC").Total
                        .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the paternity-permit concept 02P. In the captured branch, Cap1 becomes the Total
    ''' directly, with no wage multiplication, and Cap2 and Cap3 are not consulted. In the read
    ''' branch, DPXP days are multiplied by SueldoDiario: DPXP.Total = 5 at 300 gives 1500, while a
    ''' captured Cap1 = 5 gives 5.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                With .Item("02P")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            .Total = .Cap1

                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DPXP").Total
                        ' Only the read branch ties the amount to the daily wage, and it does not
                        ' write DPXP back.
                        .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the vacation-rest concept 02J as a negative amount, with DIASX holding the day
    ''' count.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                With .Item("02J")
                    If .Capturado Then

                        If .Cap1 <> 0 Then

                            mCONCEPTOS("DIASX").Total = .Cap1
                            ' For example, Cap1 = 2 at SueldoDiario 300 sets DIASX.Total to 2 and
                            ' Total to -600.
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)

                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    Else

                        'Lee
                        .Cap1 = mCONCEPTOS("DIASX").Total
                        ' Without a capture, the days come from DIASX and the amount is negated
                        ' days times the wage.
                        .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

#Region "Campos no usados"
    ''' <summary>
    ''' Computes the commissions concept 03 from the first nonzero of Cap1, Cap2 and Cap3, without
    ''' checking Capturado. If all three are zero, Total keeps its prior value, and that value is
    ''' still added into PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' PGR1 is added to before Exento and Gravado are set, so the accumulator receives
                ' Total regardless of the taxable split.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 04 as Cap1 times gPARAMS02.CuartosExtras plus Cap2, only when captured.
    ''' With Cap1 = 4, a parameter of 25 and Cap2 = 10, Total becomes 110.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then

                    If .Item("04").Cap1 <> 0 Then
                        ' When Cap1 is zero, Total is not reset here, so the Cap2 added next lands
                        ' on whatever Total already held.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' Cap2 is always added, even after the Cap1 product, so the two captures
                    ' combine rather than exclude each other.
                    .Item("04").Total += .Item("04").Cap2
                End If

                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes pending days (DPEND) and pays them through concept 05, which is then added into
    ''' PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DPEND is reset first, so it stays zero when neither branch below applies.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then

                    ' A captured Cap1 of 3 at SueldoDiario 300 sets DPEND.Total to 3, 05.Cap1 to 3
                    ' and 05.Total to 900.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And _
                    (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' The movement date must fall within the previous period, with both bounds
                    ' inclusive.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                        mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' DateDiff with DayOfYear counts whole days from the movement date to the
                        ' current period's start. For example, a movement on the 10th and a start
                        ' on the 16th give 6 days, and at 300 a day 05.Total becomes 1800.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, _
                                                mTRABAJADOR.FechaUltimoMov, _
                                                mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' If neither branch set 05.Total, its prior value is still added into PGR1.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes piecework concept 06 from the first nonzero of Cap1, Cap2 and Cap3, without a
    ''' Capturado check. When all three are zero, the existing Total is kept and accumulated into
    ''' PGR1.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 07 as Cap1 days times SueldoDiario plus Cap2, only when captured. For
    ''' example, Cap1 = 2, wage 300 and Cap2 = 50 give 650. When not captured, the existing Total is
    ''' kept and added into PGR1.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If

                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 08 as Cap1 times twice SueldoDiario plus Cap2, only when captured. For
    ''' example, Cap1 = 1 at a wage of 300 with Cap2 = 0 gives 600. When not captured, the prior
    ''' Total is kept and added into PGR1.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
