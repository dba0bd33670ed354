' Computes payroll concept amounts for one worker and period, reading and writing entries of the
' shared mCONCEPTOS collection by key. Each method follows the same pattern: when a value was
' captured by hand (Capturado), the first nonzero capture field decides the amount; otherwise a
' counter concept such as DVIG, DIASF or DPXP supplies a day count, which is multiplied by
' SueldoDiario. Income concepts add their Total into the running PGR1 entry, and incidence
' concepts negate the day-based amount so it acts as a deduction. Because some methods read
' counters that others write (DNOM, SEPD), the order in which a caller invokes them changes the
' results.
Imports LorvavexTipos
Partial Public Class CLS_CRYSTAL_MELTANIA_CV
    Implements I_FORMULARIO
    Dim OPERACION As String

#Region "gpo 1 percepciones"

    ''' <summary>
    ''' PERCEPCION SUELDO (01)
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos</param>
    ''' <param name="mANUALES">Manuales</param>
    ''' <param name="mSALDOS">Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Tiempo extra</param>
    ''' <param name="modo">modo</param>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        ' The function returns nothing. Results are written into the mCONCEPTOS entries, and a
        ' failure is shown in a message box and then raised to the caller. Values written before
        ' the failure stay in place.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured entry takes precedence: Cap1 is read as a day count, Cap2 as a
                    ' ready-made amount, and Cap1 wins when both are nonzero.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to, so p_02_SeptimoDia's later
                            ' addition of rest days survives only if this method runs first.
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' For example, Cap1 = 15 days and SueldoDiario = 400 give Total =
                            ' 6000.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else

                        ' Without a capture, the day count comes from DVIG's Total and is copied
                        ' into Cap1, so the entry keeps the days it was paid on.
                        If .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else

                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        End If
                    End If
                    ' Exento is forced to zero, so Gravado always ends equal to Total for this
                    ' concept, and likewise for every other concept in this class.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento


                    ' PGR1 is a running sum that each income method adds into, so it must be reset
                    ' before a calculation, and calling this method twice counts the salary twice.
                    .Item("PGR1").Total += .Item("01").Total

                End With

            End With
        Catch ex As Exception
            ' The exception is shown and then raised again, so the caller knows the totals are
            ' incomplete.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Uses the captured Cap1 as the fee amount or, when nothing was captured, the worker's whole
    ''' SueldoMensual, and adds it into PGR1. A failure is shown but not raised, so the caller
    ''' continues with whatever had been written.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                ' PGR1 is updated before Exento and Gravado are set, which is harmless because
                ' only Total is read.
                .Item("PGR1").Total += .Item("01A").Total

                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured entry changes Total, taking Cap1 as the amount. Otherwise Total keeps
    ''' whatever value the entry already held, and that value is still added into PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' Adds to the PGR1 running sum even when Total was not set here, so a stale Total
                ' from an earlier run would be counted again.
                .Item("PGR1").Total += .Item("01B").Total

                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SEPTIMO DIA (02)
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos</param>
    ''' <param name="mANUALES">Manuales</param>
    ''' <param name="mSALDOS">Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Tiempo extra</param>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            ' The With block targets the "02" entry directly, so the unqualified members below
            ' belong to it, while other entries are reached through mCONCEPTOS by key.
            With mCONCEPTOS("02")

                If .Capturado = True Then

                    ' Capture fields are checked in order Cap1, Cap2, Cap3, and only the first
                    ' nonzero one is used. Cap1 counts days and the other two are amounts.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Rest days captured here are added onto the DNOM day count that
                        ' p_01_Sueldo assigned, and SEPD's Total records the same count.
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

                    ' The global PagoVigencia setting picks the source of the rest-day count. Only
                    ' the exact text "NO" selects SEPD's Cap1, and any other value uses SEPD's
                    ' Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If

                    ' For example, 1 rest day at SueldoDiario 400 gives Total = 400. Unlike the
                    ' incidence concepts, this amount stays positive.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "gpo 2 incidencias"
    ''' <summary>
    ''' Unjustified absences follow the shared incidence pattern. Captured days are written to the
    ''' DIASF counter and charged as a negative amount. Without a capture, the DIASF count is read
    ''' back and turned into the same negative amount.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02A")

                If .Capturado = True Then
                    ' Cap1 is a day count: it overwrites the DIASF counter so other code sees the
                    ' captured days, and the amount is negated so it reduces pay.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' For example, Cap1 = 2 and SueldoDiario = 300 give Total = -600, and
                        ' Gravado then also becomes -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Cap2 and Cap3 are taken as finished amounts with their sign unchanged, so a
                    ' deduction entered this way must already be negative to reduce pay.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Cap1 is filled from the counter so that the entry shows the days that were
                    ' charged even when nothing was captured.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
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
    ''' Illness incapacity follows the same rule as p_02A_FaltaInjust, using DINCAP as its day
    ''' counter. Captured days overwrite DINCAP, and both paths produce a negative amount.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02B")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0

                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Maternity incapacity applies the shared incidence rule with DIASM as its day counter, so
    ''' each day costs one SueldoDiario as a negative amount.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02C")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0

                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Work-risk incapacity applies the shared incidence rule with DIAST as its day counter.
    ''' Captured Cap1 days overwrite DIAST before they are charged.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02D")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0

                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the shared incidence rule with DIASO as its day counter, giving a negative amount of
    ''' days times SueldoDiario.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02E")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0

                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid leave applies the shared incidence rule with DIASP as its day counter. For example, 3
    ''' days at 250 give Total = -750.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Late arrivals apply the shared incidence rule with DIASR as its day counter, so each counted
    ''' unit is priced at one full SueldoDiario.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension applies the shared incidence rule with DIASS as its day counter and produces a
    ''' negative amount in both paths.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid leave reads and writes the DIASC counter the same way as the other incidences, but the
    ''' amount is not negated, so it adds to pay. For example, 2 days at 300 give Total = 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other incidences, a captured Cap1 here is taken directly as the amount, not as
    ''' days, and Cap2 and Cap3 are ignored.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then

                        .Total = .Cap1

                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the DPXP counter's Total gives the days, which are paid
                    ' at SueldoDiario with a positive sign.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the shared incidence rule with DIASX as its day counter, so vacation rest days are
    ''' charged as a negative amount.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02J")

                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0

                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No Capturado check is made here: whichever capture field is nonzero decides the amount, and
    ''' the result is added into PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                ' Priority is Cap1, then Cap2, then Cap3. If all three are zero, Total is not
                ' touched and keeps its previous value, which is then added into PGR1.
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
    ''' CUARTOS EXTRAS (04)
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos</param>
    ''' <param name="mANUALES">Manuales</param>
    ''' <param name="mSALDOS">Saldos</param>
    ''' <param name="mTIEMPoEXTRA">Tiempo extra</param>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Holds the result of the extra-rooms query. It is only filled when the entry was not
        ' captured.
        Dim DtsCuartosExtras As New DataTable
        Try
            With mCONCEPTOS

                Dim FilaCuartosExtras As DataRow
                Dim Importe As Double = 0
                Dim Dias As Integer = 0

                ' Total is cleared first, so a query that returns Nothing leaves the concept at
                ' zero instead of a value from an earlier run.
                .Item("04").Total = 0

                If .Item("04").Capturado = True Then
                    ' A captured entry is priced as Cap1 rooms at the global CuartosExtras rate
                    ' plus Cap2 as an extra amount. For example, Cap1 = 3, a rate of 50 and Cap2 =
                    ' 20 give Total = 170.
                    .Item("04").Total = .Item("04").Cap1 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' The query is scoped by trimmed company and worker keys, the period's start
                    ' and end dates, the configured rate, and the form key in uppercase and
                    ' trimmed.
                    DtsCuartosExtras = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If Not DtsCuartosExtras Is Nothing Then
                        ' Only the first row is read, and any further rows are ignored.
                        If DtsCuartosExtras.Rows.Count > 0 Then
                            FilaCuartosExtras = DtsCuartosExtras.Rows(0)
                            ' Null columns fall back to 0, so a row with no cost still yields a
                            ' zero amount rather than an error.
                            Importe = IIf(Not IsDBNull(FilaCuartosExtras("COSTO_TOTAL")), FilaCuartosExtras("COSTO_TOTAL"), 0)
                            Dias = IIf(Not IsDBNull(FilaCuartosExtras("TOTAL_CUARTOS")), FilaCuartosExtras("TOTAL_CUARTOS"), 0)
                        End If

                        ' When the table exists but has no rows, Dias and Importe are still 0, so
                        ' both Cap1 and Total become zero. When the table is Nothing, Cap1 keeps
                        ' its old value.
                        .Item("04").Cap1 = Dias : .Item("04").Total = Importe
                    End If
                End If

                .Item("PGR1").Total += .Item("04").Total

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
            ' The error is raised again after it is shown, so a caller learns that PGR1 and the
            ' extra-rooms entry may be incomplete.
            Throw
        End Try

    End Function
#End Region

End Class
