' Computes individual payroll concepts for one worker in one period, with each method reading and
' writing entries of a shared concept collection keyed by code strings such as "01", "02A" or
' "PGR1". The methods share the same six leading arguments. Most of them choose between a captured
' value (Capturado with Cap1, Cap2, Cap3) and a value derived from the worker's daily or monthly
' salary or from a companion day-count concept, and then set Total, Exento (always 0 here) and
' Gravado. Results are delivered only by changing the collection items, since no function returns
' a value. Several methods add into the shared PGR1 total, and p_01 assigns DNOM while p_02 adds
' to it, so each method should run once per calculation and p_01 should run before p_02.
Imports System.Data
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports System.Windows.Forms

Partial Public Class CLS_PELRELIA
    Implements I_FORMULARIO

    Private OPERACION As String
    ''' <summary>
    ''' Sets the base salary concept 01 and adds it to PGR1. A captured Cap1 is a day count: it is
    ''' copied to DNOM and multiplied by SueldoDiario, so 15 days at 300 gives 4500, while a
    ''' captured Cap2 is a flat amount. Without capture, the day count comes from DVIG.Total, and
    ''' modo decides whether a salary-history amount replaces the day calculation.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                         ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Assigns rather than adds, so DNOM is reset here; p_02 later adds
                            ' seventh-day days onto it, which is why this method must run first.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ' Cap1 takes precedence: Cap2 is used only when Cap1 is zero, and with
                        ' both zero the concept pays nothing.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Not captured: the days come from DVIG. If DVIG itself was captured, the
                        ' days are priced at the current daily salary with no history lookup.
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total

                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' Loads the worker's basic kardex before the salary-validity check and
                            ' period-movement call that follow.
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And does not short-circuit, so
                            ' GetValidaSueldosVigenciaMovimiento is called even when modo is not
                            ' "N". Only when it returns True and modo is exactly "N" is the total
                            ' taken from the history; otherwise it is days times SueldoDiario.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' The total is vig_sueldo_diario as left by the preceding call,
                                ' used as the whole amount and not multiplied by Cap1.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If
                    ' Concept 01 is fully taxed: Exento is forced to 0, so Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' Adds rather than assigns: PGR1 accumulates across concept methods, so
                    ' running this method twice in one calculation counts the salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' Errors are only reported; the caller continues with whatever values were written
            ' before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets fee concept 01A from the captured Cap1 as an amount, or otherwise from the worker's
    ''' full SueldoMensual with no day proration, so 12000 monthly gives 12000. The result is added
    ''' to PGR1 and is fully taxed.
    ''' </summary>
    Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01A").Capturado = True Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If
                    ' PGR1 only reads Total, so incrementing it before Exento and Gravado are set
                    ' does not change the sum.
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
    ''' Concept 01B has no derived value: only a captured Cap1 sets Total. If the concept is not
    ''' captured, Total keeps whatever the item already held, and that value is still added to PGR1.
    ''' </summary>
    Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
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
    ''' Seventh-day concept 02. Captured Cap1 days are priced at SueldoDiario and also recorded in
    ''' DNOM (added) and SEPD (assigned), while Cap2 and then Cap3 are flat amounts. Without
    ''' capture, the days come from SEPD. Unlike concept 01, this method does not add the total to
    ''' PGR1.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' With on the indexer result binds the bare members such as .Cap1 and .Total to
            ' concept 02, while other concepts are reached through mCONCEPTOS explicitly.
            With mCONCEPTOS("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to DNOM, which p_01_Sueldo assigns, so the days accumulate only
                        ' when this runs after p_01; 15 salary days plus 2 seventh days leaves
                        ' DNOM at 17.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The global PagoVigencia flag chooses the source of the days: the text "NO"
                    ' (compared case-sensitively) reads SEPD.Cap1, and any other value reads
                    ' SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' 2 days at a SueldoDiario of 300 gives 600.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified-absence discount 02A. A captured Cap1 is a day count that is copied to DIASF and
    ''' turned into a negative amount, while Cap2 and Cap3 are taken as entered with no sign change.
    ''' Without capture, DIASF.Total supplies the days. The item is marked fully taxed, so its
    ''' Gravado is negative too.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Negated so the concept reduces pay: 3 days at 300 gives -900.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is overwritten with the day count so that it shows the days that were
                    ' priced.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = ((mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1)
                    Else
                        .Total = ((mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1)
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
    ''' Incapacity concept 02B follows the same pattern as 02A with DINCAP as the day source. Cap1
    ''' days become days × SueldoDiario × -1 and are written back to DINCAP, Cap2 and then Cap3 are
    ''' flat amounts, and the non-captured path prices DINCAP.Total the same negative way.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    ' DINCAP 4 at a salary of 250 gives -1000; a zero day count gives 0.
                    .Total = (mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02C uses DIASM as its day source. Captured Cap1 days are stored in DIASM and priced
    ''' negatively, Cap2 or Cap3 override as flat amounts, and otherwise DIASM.Total is priced
    ''' negatively and copied into Cap1.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = (mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02D follows the other discounts with DIAST as its day count, and Cap1 takes
    ''' precedence over Cap2, which takes precedence over Cap3.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DIAST is written before the amount is computed, so the day concept and
                        ' the amount stay in agreement.
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = (mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02E discounts DIASO days at the daily salary. Captured flat amounts in Cap2 or Cap3
    ''' are used as entered, so their sign is whatever was captured.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = (mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02F discounts DIASP days the same way, and because Exento is forced to 0 its Gravado
    ''' equals its negative Total.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = (mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02G prices DIASR as whole days of SueldoDiario with a negative sign, so DIASR 1 at
    ''' 300 gives -300.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = ((mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02H prices DIASS days negatively at SueldoDiario, and a captured Cap1 also
    ''' overwrites DIASS.Total.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = (mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02I uses DIASC as its day count. Its captured Cap1 path stores the days in DIASC and
    ''' negates the amount, while Cap2 or Cap3 are flat amounts.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 02P reads days from DPXP when not captured and prices them at SueldoDiario without
    ''' negation, so 5 days at 300 gives 1500. When captured, Cap1 is taken as the amount itself
    ''' rather than as days, and Cap2 and Cap3 are not consulted.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If

                Else
                    ' Unlike the discount concepts, no path writes a day count back to DPXP.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = (mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 02J discounts DIASX days at the daily salary, using the same captured precedence:
    ''' Cap1 days, then Cap2, then Cap3 amounts.
    ''' </summary>
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = (mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Commission concept 03 ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3
    ''' as an amount. When all three are zero, Total is left as it was, and that prior value is
    ''' still added to PGR1.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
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
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extra-rooms concept 04. If captured, Cap1 is a count priced at gPARAMS02.CuartosExtras, plus
    ''' Cap2 as an extra amount. Otherwise CLS_CALCULO.CalculoCuartosExtras returns a table whose
    ''' first row gives the cost and the count for this worker, company and period.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim dt As New DataTable
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim drTmp As DataRow
                        Dim monto As Double = 0
                        Dim cuartos As Integer = 0
                        ' With this reset, a missing table leaves the concept at 0 instead of any
                        ' value the item held before.
                        .Item("04").Total = 0

                        If .Item("04").Capturado = True Then
                            ' Cap1 of 3 rooms at a CuartosExtras rate of 150, plus a Cap2 of 50,
                            ' gives 500.
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2
                        Else
                            ' Passes the trimmed keys, the period bounds, the rate and the
                            ' upper-cased, trimmed ClaveFormulario; only the first returned row is
                            ' read.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If Not dt Is Nothing Then
                                If dt.Rows.Count > 0 Then
                                    drTmp = dt.Rows(0)
                                    ' A DBNull in COSTO_TOTAL or TOTAL_CUARTOS becomes 0. IIf
                                    ' evaluates both arms, which does no harm here because neither
                                    ' arm can fail.
                                    monto = IIf(Not IsDBNull(drTmp("COSTO_TOTAL")), drTmp("COSTO_TOTAL"), 0)
                                    cuartos = IIf(Not IsDBNull(drTmp("TOTAL_CUARTOS")), drTmp("TOTAL_CUARTOS"), 0)

                                End If

                                ' These lines run whenever a table came back, even an empty one,
                                ' in which case Cap1 and Total both become 0; Cap1 is overwritten
                                ' with the computed count.
                                .Item("04").Cap1 = cuartos
                                .Item("04").Total = monto

                            End If


                        End If


                        ' Added to PGR1 on every path, which adds 0 when nothing was found.
                        .Item("PGR1").Total += .Item("04").Total
                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

End Class
