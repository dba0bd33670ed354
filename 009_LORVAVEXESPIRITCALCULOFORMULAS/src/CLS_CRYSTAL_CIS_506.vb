' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' the shared mCONCEPTOS collection, which are keyed by concept code. Most methods follow one
' pattern: when the concept was captured, the first nonzero of Cap1 (days, multiplied by
' SueldoDiario), Cap2 or Cap3 (amounts) sets Total; otherwise the day count comes from a companion
' counter concept and is multiplied by SueldoDiario. Absence concepts are negated, and several
' methods add their Total into the PGR1 accumulator, so each should run once per calculation.
' p_01_Sueldo sets DNOM and p_02_SeptimoDia adds to it, so their order matters. No function
' assigns a return value, so each returns Nothing, and errors are shown in a message box rather
' than rethrown.
Imports System.Windows.Forms
Imports MinetraLogic
Imports MinetraCore.CORE
Imports Procnasa.SDK

Partial Public Class CLS_CRYSTAL_CIS_506
    Implements I_FORMULARIO
    Dim OPERACION As String
    ''' <summary>
    ''' Base salary (concept 01). A nonzero Cap1 is a day count: with SueldoDiario 300 and Cap1 7,
    ''' Total is 2100 and DNOM.Total becomes 7. A nonzero Cap2 is taken as a ready amount and leaves
    ''' DNOM untouched. If the concept was not captured, the days come from DVIG.Total. The modo
    ''' argument is not read in this body.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal modo As String) As Object

        Try

            With mTRABAJADOR

                With mCONCEPTOS

                    If .Item("01").Capturado Then

                        ' Cap1 takes priority over Cap2; when both are zero the salary is forced
                        ' to 0 instead of keeping any earlier Total.
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM receives the captured day count by plain assignment, and
                            ' p_02_SeptimoDia later adds to it, so this method must run first for
                            ' DNOM to hold their sum.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then

                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If

                    Else
                        ' Both branches copy DVIG.Total into Cap1, so the result does not depend
                        ' on whether DVIG itself was captured. Cap1 is overwritten so that it
                        ' records the days actually used.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If

                    ' With Exento fixed at 0, the whole Total counts as Gravado.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' Adds the salary into the PGR1 accumulator. Because this uses +=, calling the
                    ' method twice in one calculation counts the salary twice.
                    .Item("PGR1").Total += .Item("01").Total

                End With

            End With

        Catch ex As Exception

            ' The exception is only displayed and then swallowed. Any fields assigned before the
            ' failure keep their new values, and the caller carries on.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)


        End Try

    End Function

    ''' <summary>
    ''' Fee concept 01A. A captured Cap1 is used directly as the amount; otherwise the worker's full
    ''' SueldoMensual is used. Either way the result is added into PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If
                    ' PGR1 is updated before Exento and Gravado are set, which is harmless because
                    ' only Total is added.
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
    ''' Concept 01B takes Cap1 as its amount only when captured. If it was not captured, Total keeps
    ''' whatever value it already held. Unlike 01 and 01A, this concept is not added into PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay (concept 02). Captured days in Cap1 are paid at SueldoDiario, added to DNOM
    ''' and stored in SEPD.Total. Cap2 and Cap3 are fixed amounts. If the concept was not captured,
    ''' the day count comes from SEPD, and gPARAMS02.PagoVigencia decides which SEPD field supplies
    ''' it.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Accumulates into DNOM, which p_01_Sueldo assigned earlier, so DNOM ends
                        ' up as salary days plus seventh days.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' Assigning SEPD.Total here means a later non-captured path with
                        ' PagoVigencia not equal to "NO" would read this same count.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else


                    ' This is an exact, case-sensitive string comparison. Only the literal "NO"
                    ' selects SEPD.Cap1; any other value, including "no" or an empty string,
                    ' selects SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' For example, 1 seventh day at SueldoDiario 300 gives 300. This Total is not
                    ' added into PGR1 here.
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
    ''' Unjustified absences (concept 02A) produce a negative amount. With Cap1 = 2 and SueldoDiario
    ''' 300, Total is -600 and DIASF.Total becomes 2.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02A")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ' Cap2 and Cap3 are copied without the -1 factor, so the sign of the amount is
                    ' whatever was captured.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' If the concept was not captured, the day count comes from DIASF.Total. It is
                    ' stored back into Cap1 so the concept records the days it charged.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    ' Both sides of the 15-day test compute the same product, so reaching 15 days
                    ' does not change the amount.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                End If
                ' Exento stays 0, so the negative Total flows entirely into Gravado and reduces
                ' the taxable base.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sickness incapacity (02B) follows the same shape as 02A, using DINCAP as its day counter and
    ''' producing a negative day-based amount.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02B")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A captured Cap1 overwrites DINCAP.Total, so the counter then reflects
                        ' the manual entry rather than any value it held before.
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
                    ' If the concept was not captured, 3 DINCAP days at SueldoDiario 250 give Cap1
                    ' 3 and Total -750.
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
    ''' Maternity incapacity (02C) follows the same pattern, with DIASM as its day counter and a
    ''' negative day-based amount.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02C")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days are written into DIASM so that it matches the
                        ' deduction applied.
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
                    ' If the concept was not captured, the deduction is DIASM.Total times
                    ' SueldoDiario, negated. A zero count gives 0.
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
    ''' Work-risk incapacity (02D) uses DIAST as its day counter and produces a negative amount.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02D")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days replace DIAST.Total.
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
                    ' If the concept was not captured, DIAST.Total becomes Cap1 and is charged at
                    ' SueldoDiario with a negative sign.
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
    ''' Concept 02E uses DIASO as its day counter and deducts days at SueldoDiario with a negative
    ''' sign.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02E")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days are written back to DIASO.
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
                    ' If the concept was not captured, the day count is taken from DIASO.Total, so
                    ' whatever set that counter earlier determines this deduction.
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
    ''' Concept 02F deducts days counted in DIASP at SueldoDiario, negated.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02F")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured Cap1 overwrites DIASP.Total before the amount is computed.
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
                    ' If the concept was not captured, for example 1 DIASP day at SueldoDiario
                    ' 400, Total is -400.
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
    ''' Concept 02G deducts the DIASR count at SueldoDiario, following the same capture-first
    ''' pattern.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02G")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured Cap1 replaces DIASR.Total.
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
                    ' If the concept was not captured, the DIASR count is multiplied by
                    ' SueldoDiario and negated, so a fractional count gives a fractional
                    ' deduction.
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
    ''' Concept 02H deducts days counted in DIASS at SueldoDiario, negated.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02H")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days are stored in DIASS.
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
                    ' If the concept was not captured, Cap1 mirrors DIASS.Total and Total is that
                    ' count times SueldoDiario, negated.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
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
    ''' Concept 02I is a positive amount: days counted in DIASC are paid at SueldoDiario with no -1
    ''' factor. For example, 2 days at 300 give 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02I")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured Cap1 overwrites DIASC.Total, as in the deduction concepts.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' If the concept was not captured, the days are taken from DIASC.Total, and
                    ' the resulting positive Total is not added into PGR1.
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
    ''' Concept 02P reads Cap1 differently when captured: Cap1 is the amount itself, not a day
    ''' count, and Cap2 and Cap3 are ignored. If it was not captured, DPXP days are paid at
    ''' SueldoDiario as a positive amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02P")
            With mCONCEPTO

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' No multiplication by SueldoDiario takes place here, and DPXP is not
                        ' updated from the captured value.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If

                Else
                    ' For example, 5 DPXP days at SueldoDiario 300 give Cap1 5 and Total 1500.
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
    ''' Concept 02J deducts days counted in DIASX at SueldoDiario, negated, using the same
    ''' capture-first pattern.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("02J")
            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days are written into DIASX.
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' If the concept was not captured, DIASX.Total becomes Cap1 and is charged at
                    ' SueldoDiario with a negative sign.
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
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
    ''' Commissions (03) ignore the Capturado flag: Total is set from the first nonzero of Cap1,
    ''' Cap2 and Cap3. When all three are zero, Total keeps its prior value, and that value is still
    ''' added into PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' Each call adds Total into PGR1 again, so this method must run once per
                ' calculation.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extra rooms (04). Total is reset to 0 first. A captured entry prices Cap1 at
    ''' gPARAMS02.CuartosExtras and adds Cap2; for example, 4 × 50 + 100 gives 300. Otherwise the
    ''' count and cost come from CLS_CALCULO.CalculoCuartosExtras for the worker and the period
    ''' dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim objTabla As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO


                        Dim objRegistro As DataRow
                        Dim dblImporte As Double = 0
                        Dim intCantidad As Integer = 0

                        ' This reset guarantees that, if the lookup returns Nothing, Total is 0
                        ' instead of a stale amount. In that case Cap1 keeps its prior value.
                        mCONCEPTOS.Item("04").Total = 0


                        If mCONCEPTOS.Item("04").Capturado Then

                            ' Cap2 is added as a flat amount on top of the priced room count, not
                            ' used as an alternative to it.
                            mCONCEPTOS.Item("04").Total = (mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2

                        Else

                            ' .FechaInicial and .FechaFinal resolve to mPERIODO, the innermost
                            ' With, while the worker keys are trimmed and the form key is
                            ' upper-cased before the lookup.
                            objTabla = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, _
                                                                        mTRABAJADOR.Clave.Trim, _
                                                                        .FechaInicial, _
                                                                        .FechaFinal, _
                                                                        gPARAMS02.CuartosExtras, _
                                                                        gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            If Not objTabla Is Nothing Then

                                ' Only the first row is read. An empty table leaves intCantidad
                                ' and dblImporte at 0, so Cap1 and Total both become 0.
                                If objTabla.Rows.Count > 0 Then
                                    objRegistro = objTabla.Rows(0)
                                    ' A DBNull column is replaced by 0. IIf evaluates both
                                    ' branches, which is harmless here because both are plain
                                    ' reads.
                                    dblImporte = IIf(Not IsDBNull(objRegistro.Item("COSTO_TOTAL")), objRegistro.Item("COSTO_TOTAL"), 0)
                                    intCantidad = IIf(Not IsDBNull(objRegistro.Item("TOTAL_CUARTOS")), objRegistro.Item("TOTAL_CUARTOS"), 0)

                                End If
                                mCONCEPTOS.Item("04").Cap1 = intCantidad
                                mCONCEPTOS.Item("04").Total = dblImporte

                            End If

                        End If

                        ' The lookup or captured amount is added into PGR1, and Exento 0 leaves it
                        ' fully taxable.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento

                    End With
                End With
            End With


        Catch ex As Exception
            ' The exception is displayed and swallowed. Total may keep the 0 from the reset if the
            ' failure happened after it.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
