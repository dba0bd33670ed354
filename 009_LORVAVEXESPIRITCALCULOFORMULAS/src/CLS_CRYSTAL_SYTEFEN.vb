' Computes one worker's payroll concepts for one period by writing Cap1, Total, Exento and Gravado
' into entries of the shared concept collection, keyed by codes such as "01", "02A" or "DNOM".
' Most methods follow the same shape: when the concept was captured, Cap1 is priced as a count
' times SueldoDiario (or a rate) and Cap2 is taken as a direct amount; otherwise the count comes
' from a companion concept or from worker and period data. The methods share state only through
' the collection, so call order matters: p_01_Sueldo assigns DNOM before p_02_SeptimoDia adds to
' it, and each companion day concept must hold its count before the method that reads it runs.
' None of the functions assigns a return value, so every result lives in mCONCEPTOS.
Option Explicit On

Imports System.Data
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_CRYSTAL_SYTEFEN : Implements I_FORMULARIO
    ''' <summary>
    ''' Inside p_05_DiasPendientes the parameter Operacion hides this field, because Visual Basic
    ''' names are case-insensitive, so that method reads only its argument.
    ''' </summary>
    Private OPERACION As String

    ''' <summary>
    ''' Computes concept 01 from days times SueldoDiario, from a captured amount, or from a
    ''' salary-validity calculation. When captured days are used, it records them in DNOM.Total,
    ''' which p_02_SeptimoDia later adds to.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        '//REGLA:AÑADIR CONDICIONAL CAPTURACION1 PARA CUANDO HAY MOVIMIENTO A MITAD DE PERIODO
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' When 01 is not captured, the day count comes from DVIG.Total. If DVIG
                        ' itself was captured, days times SueldoDiario is used directly, with no
                        ' kardex load or validity check.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Cap1 still takes DVIG.Total here, so the day count is stored on the
                            ' concept even when the amount below comes from vig_sueldo_diario
                            ' instead of days times salary.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            mTRABAJADOR.LoadKardexBasico()
                            ' And (not AndAlso) evaluates both operands, so
                            ' GetValidaSueldosVigenciaMovimiento runs even when modo is not "N".
                            ' Only when it returns True and modo is "N" is Total read from
                            ' vig_sueldo_diario, right after
                            ' MovimientoEnPeriodoActualVigenciasSueldoDiario is called. Any other
                            ' outcome falls back to days times SueldoDiario.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If
                    ' Exento is forced to 0 for every path, so Gravado equals Total. For example,
                    ' 4500 earned is 4500 taxable.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With
        Catch ex As Exception
            ' Exceptions are shown in a message box and not rethrown. The caller carries on, and
            ' any concept fields set before the failure keep their new values; the same holds for
            ' every method below.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 02. A captured Cap1 is days: they are priced at SueldoDiario, added to
    ''' DNOM.Total and stored in SEPD.Total. When 02 is not captured, the days are read back from
    ''' SEPD.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario 'Dias * Sueldo

                        ' += accumulates onto whatever DNOM holds. With DNOM at 12 from
                        ' p_01_Sueldo and a Cap1 of 2, DNOM becomes 14. Calling this again without
                        ' p_01_Sueldo in between would add the 2 days a second time.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1       'Se toma de los dias trabajados
                        mCONCEPTOS.Item("SEPD").Total = .Cap1       'Se guardan de los dias trabajados para los dias pendientes en el total

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    Else
                        .Total = 0
                    End If
                Else
                    'REGLA:MODIFICACIÓN
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02A as a deduction. Captured days are written to DIASF.Total, and
    ''' uncaptured runs read the days back from there. The amount is turned negative in both
    ''' branches.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    ' Cap1 is days. Two days at a SueldoDiario of 250 gives -500, and DIASF.Total
                    ' becomes 2.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Cap2 is an amount that may be typed as positive, so this flips it: 300 and
                    ' -300 both end as -300. Results from Cap1 are already negative and pass
                    ' through unchanged.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    ' When 02A is not captured, the days come from whatever DIASF.Total holds at
                    ' this point. Cap1 mirrors that value so the day count is kept with the
                    ' concept.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                ' Exento is 0, so Gravado carries the negative Total, for example -500.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same rules as p_02A_FaltaInjust, with DINCAP as the day concept. Captured days
    ''' go to DINCAP.Total, uncaptured runs price DINCAP.Total at SueldoDiario, and the result is
    ''' negated.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' A positive Cap2 such as 1200 becomes -1200, and a zero stays zero.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    ' The count is taken from DINCAP.Total. For example, 4 days at 200 gives -800.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same deduction pattern with DIASM as the day concept. Captured Cap1 days are stored in
    ''' DIASM.Total and priced negatively, and uncaptured runs read DIASM.Total back.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Only a positive captured total is flipped, so an amount entered as negative
                    ' is kept as it is.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same deduction pattern with DIAST as the day concept. For example, 3 captured days at 250
    ''' store 3 in DIAST.Total and give a Total of -750.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Forces a captured Cap2 amount to be negative, matching the sign of the Cap1
                    ' branch.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same deduction pattern with DIASO as the day concept. Captured days are written there, and
    ''' uncaptured runs multiply DIASO.Total by SueldoDiario and -1.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Keeps a captured amount on the deduction side, whatever sign it was typed
                    ' with.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same deduction pattern with DIASP as the day concept. For example, 1 day at 300 gives -300
    ''' and sets DIASP.Total to 1.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Flips a positive Cap2 amount to negative, as in the other deduction methods.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same deduction pattern with DIASR as the day concept. Each unit of Cap1 is priced at a full
    ''' SueldoDiario, so 2 units at 250 give -500.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' A captured Cap2 of 100 ends as -100.
                    If .Total > 0 Then .Total = .Total * -1

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Works like the other deductions, with DIASS as the day concept, but tries a third capture,
    ''' Cap3, when Cap1 and Cap2 are both zero. No sign flip follows, so a captured Cap2 or Cap3
    ''' keeps the sign it was entered with.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Three days at 200 gives -600 and sets DIASS.Total to 3.
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                ' Total() with empty parentheses reads the same parameterless property as Total.
                .Gravado = .Total() - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 02I uses the same capture rules, with DIASC as the day concept, but keeps the amount
    ''' positive. For example, 2 days at 250 pays 500 instead of deducting it.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Positive, like p_02I_PermisoCSueldo, with DPXP as the day concept. Captured days are stored
    ''' in DPXP.Total, and uncaptured runs price that value; for example, 5 days at 250 gives 1250.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 03 is overwritten only when captured, with Cap1 taken as the amount. Otherwise Total
    ''' keeps whatever value it already had in the collection and is only split into Exento 0 and
    ''' Gravado equal to Total.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("03").Capturado Then
                    'REGLA:MODIFICACIÓN
                    .Item("03").Total = .Item("03").Cap1
                End If

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 04 in one of three ways: a captured count times the global CuartosExtras
    ''' rate, a captured amount, or, when not captured, the first row returned by
    ''' CLS_CALCULO.CalculoCuartosExtras for this company, worker and period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dt_tabla As New DataTable
        Try
            With mCONCEPTOS
                Dim dr_fila As DataRow
                Dim vg_importe_cuartos_extra As Double = 0
                Dim vg_cuartos_extras As Integer = 0
                ' Total is reset first, so a Nothing table below leaves it at 0 rather than at an
                ' earlier value. Cap1 is not reset, so in that case it keeps its prior value.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Cap1 is a count priced at gPARAMS02.CuartosExtras. For example, 3 at a
                        ' rate of 150 gives 450.
                        .Item("04").Total = .Item("04").Cap1 * LORVAVEX.ESPIRIT.gPARAMS02.CuartosExtras
                    ElseIf .Item("04").Cap2 <> 0 Then
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If
                Else
                    dt_tabla = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, LORVAVEX.ESPIRIT.gPARAMS02.CuartosExtras, LORVAVEX.ESPIRIT.gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    ' A table with no rows still reaches the assignments below, which set Cap1 and
                    ' Total to 0 from the starting locals. Only the first row is read, even if
                    ' more come back.
                    If dt_tabla IsNot Nothing Then
                        If dt_tabla.Rows.Count > 0 Then
                            dr_fila = dt_tabla.Rows(0)
                            ' IIf returns Object and evaluates both branches. The DBNull test
                            ' replaces a null column with 0 before the implicit conversion to
                            ' Double or Integer.
                            vg_importe_cuartos_extra = IIf(Not IsDBNull(dr_fila("COSTO_TOTAL")), dr_fila("COSTO_TOTAL"), 0)
                            vg_cuartos_extras = IIf(Not IsDBNull(dr_fila("TOTAL_CUARTOS")), dr_fila("TOTAL_CUARTOS"), 0)
                        End If
                        .Item("04").Cap1 = vg_cuartos_extras
                        .Item("04").Total = vg_importe_cuartos_extra
                    End If
                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes pending days (DPEND) and their pay (05). Both totals are cleared first. The result
    ''' then comes from a captured DPEND day count, a captured 05 amount, or, when Operacion is "N",
    ''' a day gap measured from the previous period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            With mCONCEPTOS

                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                ' A captured DPEND takes priority over a captured 05. With DPEND.Cap1 of 2 and a
                ' SueldoDiario of 300, DPEND.Total is 2, 05.Cap1 is 2 and 05.Total is 600. A zero
                ' Cap1 leaves both totals at 0 from the reset.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1

                        .Item("05").Cap1 = .Item("DPEND").Total


                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                    End If
                ' When only 05 is captured, its Cap1 is taken as an amount, not days, and DPEND
                ' stays at 0.
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else

                    ' Automatic days are computed only when the trimmed Operacion is exactly "N".
                    ' Any other value leaves both totals at 0.
                    If Operacion.Trim = "N" Then

                        ' This branch applies when the worker had no perceptions in the previous
                        ' period and the last movement is "A" or "R". The movement date must also
                        ' fall within the previous period's dates for any days to count.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then

                            If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt _
                            And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                ' DateDiff with DayOfYear counts whole days between the two dates.
                                ' A movement on the 13th and a period starting on the 16th gives
                                ' 3, which is then paid as 3 times SueldoDiario.
                                .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear,
                                                                     mTRABAJADOR.FechaUltimoMov,
                                                                     mPERIODO.FechaInicial)

                                'CORRECCION: DEPENDIENDO EL MOVIMIENTO EN EL PERIODO NO SALDRAN DIAS PENDIENTES, INDEPENDIENTEMENTE DEL DIA DE INICIO

                                If .Item("DPEND").Total < 0 Then
                                    ' A movement dated after the period start gives a negative
                                    ' gap, which is clamped to 0 so no negative pay results.
                                    .Item("DPEND").Total = 0

                                End If
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        Else
                            ' With no perceptions and a blank movement code, the hire date is used
                            ' the same way when it falls within the previous period. Workers with
                            ' a movement code other than "A" or "R", or with prior-period
                            ' perceptions, get no automatic days.
                            If mTRABAJADOR.PercPeriodoAnt = 0 And mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                                If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt _
                                    And mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear,
                                                                     mTRABAJADOR.FechaIngreso,
                                                                     mPERIODO.FechaInicial)

                                    ' The same clamp applies: a hire date after the current
                                    ' period's start yields 0 days, not a negative count.
                                    If .Item("DPEND").Total < 0 Then
                                        .Item("DPEND").Total = 0

                                    End If
                                    .Item("05").Cap1 = .Item("DPEND").Total
                                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                                End If
                            End If
                        End If

                    End If

                End If

                ' Pending-day pay is fully taxable. Exento is 0, so Gravado equals Total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 06 is replaced by Cap1 only when captured; otherwise it keeps its existing Total.
    ''' Unlike every other concept here, it is recorded as fully exempt.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("06").Capturado Then
                    'REGLA:MODIFICACIÓN
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' Exento takes the whole Total and Gravado is 0. For example, 800 becomes 800
                ' exempt and 0 taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

End Class
