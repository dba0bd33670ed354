' Computes payroll concept amounts for one worker and one period, writing each result into the
' shared concept collection keyed by code strings. Each method fills Total from values typed in by
' the user (Capturado with Cap1, Cap2 or Cap3) or, when nothing was typed, from another entry's
' Total, the worker's wage or a query. Each method then sets Exento to zero and Gravado to Total.
' Several methods also add their Total into PGR1. The methods communicate through entries such as
' DNOM, SEPD and the day counters, so their call order matters: p_01_Sueldo assigns DNOM while
' p_02_SeptimoDia adds to it.
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODULE_LISTADOS

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    Private OPERACION As String

    Public Sub New()
    End Sub


    ''' <summary>
    ''' Salary concept 01, chosen in three ways: typed values, the DVIG entry when DVIG was typed,
    ''' or DVIG plus the worker's wage history. Of the methods here, only this one takes modo, which
    ''' gates the vigencia path at the inner check.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' When 01 was typed, Cap1 is taken as a day count and Cap2 as a ready
                        ' amount; Cap1 wins when both are nonzero.
                        If .Item("01").Capturado Then
                            If .Item("01").Cap1 <> 0 Then
                                ' DNOM is assigned here, not added to. If p_02_SeptimoDia ran
                                ' first, the days it added to DNOM would be overwritten. Example:
                                ' Cap1 15 with SueldoDiario 300 gives DNOM 15 and Total 4500.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then
                                ' Cap2 is used as the amount itself, with no multiplication. DNOM
                                ' is left untouched on this path.
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                ' Typed but with both Cap1 and Cap2 at zero, the salary is forced
                                ' to zero instead of being derived from DVIG.
                                .Item("01").Total = 0
                            End If
                        ElseIf .Item("DVIG").Capturado Then
                            ' A typed DVIG overrides the wage-history path: its Total becomes the
                            ' day count, and no kardex is loaded.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Cap1 is copied from DVIG before the branch below, so the fallback
                            ' multiplication always has a day count to use.
                            .Item("01").Cap1 = .Item("DVIG").Total

                            ' Loads the worker's kardex before the validation and vigencia calls
                            ' that follow.
                            mTRABAJADOR.LoadKardexBasico()

                            ' Uses And rather than AndAlso, so GetValidaSueldosVigenciaMovimiento
                            ' runs even when modo is not "N". Both company and payroll type are
                            ' trimmed before being passed.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' On this path Total is vig_sueldo_diario as read from the worker.
                                ' It is not multiplied by Cap1, unlike every other branch.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' Example: DVIG Total 7 with SueldoDiario 250 gives Total 1750.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If

                        End If


                        .Item("01").Exento = 0
                        ' With Exento fixed at zero, Gravado always equals Total, and the same
                        ' holds in every method of this class.
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' Accumulates with +=, so PGR1 keeps whatever earlier formulas added.
                        ' Nothing in this class resets it.
                        .Item("PGR1").Total += .Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is only shown and not rethrown. Totals already written before the failure
            ' stay in the collection, and the caller continues.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Fee concept 01A: the typed Cap1 amount, or else the worker's SueldoMensual taken whole for
    ''' the period.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If

                    ' PGR1 is added to before Exento and Gravado are set. Only Total is read, so
                    ' the order has no effect on the sum.
                    .Item("PGR1").Total += .Item("01A").Total
                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 01B has no derived value. When it was not typed, Total keeps whatever value it
    ''' already held, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02, driven by a day count. Unlike the salary concepts, it does not add into PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: Cap1 1 with SueldoDiario 300 gives Total 300. The same day
                        ' count is added to DNOM and stored as SEPD's Total.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1

                    ' Cap2, then Cap3, are taken as ready amounts. On these paths neither DNOM nor
                    ' SEPD is updated.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' A global parameter decides the source of the day count: SEPD's Cap1 when
                    ' PagoVigencia is "NO", and SEPD's Total otherwise. Any other value, including
                    ' a differently cased "no", takes the Total path.
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' Example: a SEPD count of 2 with SueldoDiario 280 gives Total 560.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If


                ' This is the same entry as the With block, reached through the collection again.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02A follows the pattern shared by 02B to 02H and 02J. A typed Cap1 is a day count
    ''' that is written to its counter (DIASF here) and turned into a negative amount. Typed Cap2 or
    ''' Cap3 amounts keep the sign as entered.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' The -1 makes the amount a discount. Example: Cap1 2 with SueldoDiario
                        ' 300 gives Total -600 and DIASF 2.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' Not typed: the count comes back from DIASF, so the value written by a typed
                    ' run or set elsewhere is used. Cap1 mirrors it for display.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' For any count, including 15 or more, Total works out to count × SueldoDiario
                    ' × -1. Example: DIASF 15 at 200 gives -3000.
                    If (mCONCEPTOS.Item("DIASF").Total >= 15) Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If


                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02B uses the same typed-or-derived scheme as 02A, with DINCAP as its day counter and
    ''' a negative amount.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A typed day count also becomes DINCAP's Total, so later reads of DINCAP
                        ' see the typed value.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' Example: DINCAP 3 with SueldoDiario 300 gives Total -900.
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
    ''' Concept 02C uses the same scheme with DIASM as its counter, and the amount is discounted.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The typed count is written to DIASM before the negative Total is
                        ' computed from it.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' Example: DIASM 0 yields Total 0, so an empty counter leaves nothing to
                    ' discount.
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
    ''' Concept 02D uses the same scheme with DIAST as its counter and a negative amount.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIAST receives the typed count, which keeps the counter and the concept
                        ' in step.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    ' Example: DIAST 4 with SueldoDiario 150 gives Total -600.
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
    ''' Concept 02E uses the same scheme with DIASO as its counter and a negative amount.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASO receives the typed count only when Cap1 is nonzero. Typed Cap2 or
                        ' Cap3 amounts leave it as it was.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    ' Example: DIASO 1 with SueldoDiario 400 gives Total -400.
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
    ''' Concept 02F uses the same scheme with DIASP as its counter and a negative amount.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The typed count overwrites DIASP's Total instead of adding to it.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    ' Example: DIASP 2 with SueldoDiario 350 gives Total -700.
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
    ''' Concept 02G uses the same scheme with DIASR as its counter. The count is priced at the full
    ''' SueldoDiario and discounted.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASR receives the typed count whenever Cap1 is nonzero.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    ' Example: DIASR 1 with SueldoDiario 300 gives Total -300.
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
    ''' Concept 02H uses the same scheme with DIASS as its counter and a negative amount.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The typed count is stored in DIASS, so the untyped path of a later run
                        ' would read it back.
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
                    ' Example: DIASS 5 with SueldoDiario 200 gives Total -1000.
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02I has the same shape with DIASC as its counter, but there is no -1, so the amount
    ''' is paid rather than discounted.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' Example: Cap1 2 with SueldoDiario 300 gives Total +600 and DIASC 2.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    ' The untyped path also stays positive: DIASC 3 at 300 gives 900.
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
    ''' Concept 02P differs from the others. A typed Cap1 is used as a ready amount, not as a day
    ''' count, and Cap2 and Cap3 are ignored. No counter is written.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Example: a typed Cap1 of 1500 gives Total 1500 whatever the wage is.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' Not typed: DPXP's Total is the day count, paid positively. DPXP 5 at 300
                    ' gives 1500.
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
    ''' Concept 02J uses the same discount scheme as 02A, with DIASX as its counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        ' Example: Cap1 3 with SueldoDiario 300 gives Total -900 and DIASX 3.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    ' The untyped path reads DIASX back and discounts it the same way.
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Commissions ignore Capturado and take the first nonzero value among Cap1, Cap2 and Cap3, in
    ''' that order.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    ' When all three are zero, none of these branches runs, so Total keeps its
                    ' prior value. That value still goes into PGR1 below.
                    .Item("03").Total = .Item("03").Cap3
                End If

                ' Adds the commission into the PGR1 accumulator shared with the salary concepts.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 04 is either priced from typed quantities or loaded from a calculation query over
    ''' the period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim dtTable As New DataTable
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim drRegistro As DataRow
                        Dim cCOSTO_CUARTOS_TOTAL As Double = 0
                        Dim iTOTAL_CUARTOS As Integer = 0

                        ' Total is cleared first, so a query that returns Nothing leaves 04 at
                        ' zero. A typed entry always starts from zero.
                        .Item("04").Total = 0
                        If .Item("04").Capturado Then
                            ' Cap1 is a count priced at gPARAMS02.CuartosExtras, and Cap2 is a
                            ' flat amount added to it. Example: 3 at 50 plus 20 gives 170.
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2

                        Else
                            ' Passes the trimmed company and worker keys, the period's start and
                            ' end dates, the configured price, and the form key in upper case.
                            dtTable = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            ' When no table comes back, Cap1 keeps its previous value and Total
                            ' stays at zero.
                            If Not dtTable Is Nothing Then
                                ' An empty table falls through with both locals still zero, so
                                ' Cap1 and Total are set to 0.
                                If dtTable.Rows.Count > 0 Then
                                    ' Only the first row is read, and any further rows are
                                    ' ignored.
                                    drRegistro = dtTable.Rows(0)
                                    ' IIf evaluates both of its arguments; a DBNull column is
                                    ' replaced by 0 before the assignment.
                                    cCOSTO_CUARTOS_TOTAL = IIf(IsDBNull(drRegistro.Item("COSTO_TOTAL")) = False, drRegistro.Item("COSTO_TOTAL"), 0)
                                    iTOTAL_CUARTOS = IIf(IsDBNull(drRegistro.Item("TOTAL_CUARTOS")) = False, drRegistro.Item("TOTAL_CUARTOS"), 0)
                                End If

                                ' The count from the query becomes Cap1 and the query's cost
                                ' becomes Total, so the two are not recomputed from the price
                                ' here.
                                .Item("04").Cap1 = iTOTAL_CUARTOS
                                .Item("04").Total = cCOSTO_CUARTOS_TOTAL
                            End If
                        End If

                        ' Added to PGR1 on every path, including when Total is still zero.
                        .Item("PGR1").Total += .Item("04").Total


                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            ' The error is shown without being rethrown, so a failed query leaves 04's Total at
            ' zero.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
