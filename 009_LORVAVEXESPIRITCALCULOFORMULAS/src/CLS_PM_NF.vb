' Computes the perception concepts of one worker's payroll. Each public function reads and writes
' entries of the shared mCONCEPTOS collection, keyed by concept code, setting Cap1, Total, Exento
' and Gravado. Most follow one pattern: when a concept is Capturado, a nonzero Cap1 is a day count
' priced at SueldoDiario, and otherwise Cap2 is taken as a ready amount; when the concept is not
' captured, the day count comes from a counter concept that must already hold its Total. Captured
' runs also write those counters, so the order in which the caller runs these functions decides
' what later ones see. Deductions 02A to 02G price their days negatively, and every function shows
' errors in a message box instead of rethrowing them.
Imports Lorvavex.Formulas.Utils
Imports System.Data
Imports System.Windows.Forms
Imports Lorvavex
Imports Lorvavex.Formulas
Imports LORVAVEX.Data
Imports LORVAVEX.BO

Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

    Dim OPERACION As String

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Computes concept 01. A captured Cap1 is a day count and a captured Cap2 a fixed amount.
    ''' Otherwise the days come from DVIG, and modo decides whether the vig_sueldo_diario path may
    ''' run, since that path is taken only when modo is "N".
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                  ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Captured case: Cap1 = 7 with SueldoDiario = 300 gives Total 2100 and
                        ' sets DNOM.Total to 7. Cap1 wins whenever both Cap1 and Cap2 are nonzero,
                        ' and when both are zero Total is 0.
                        If .Item("01").Capturado Then

                            If .Item("01").Cap1 <> 0 Then
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If

                        Else

                            If gPARAMS02.PagoVigencia = "NO" Then
                                ' The days come from DVIG's Total, so that concept must be
                                ' computed before this function runs.
                                .Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            Else
                                .Item("01").Cap1 = mCONCEPTOS.Item("DVIG").Total
                            End If

                            ' LoadKardexBasico runs before the check. Because the condition uses
                            ' And rather than AndAlso, GetValidaSueldosVigenciaMovimiento is
                            ' called even when modo is not "N".
                            mTRABAJADOR.LoadKardexBasico()
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                ' This call fills mTRABAJADOR.vig_sueldo_diario, which then
                                ' becomes the whole Total without being multiplied by Cap1, so in
                                ' this branch Cap1 only records the days.
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' Outside that path, Total is days times daily salary: for
                                ' example, 15 DVIG days at 200 gives 3000.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If

                        End If

                            ' no es salario integrado por decreto es ISR
                            .Item("01").Exento = 0
                            ' With Exento fixed at zero, Gravado equals Total for this concept,
                            ' whether it was captured or not.
                            .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            ' The exception is only shown, not rethrown, so the run continues with whatever fields
            ' of 01 or DNOM were written before the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Handles concept 01B. Only a captured Cap1 replaces its Total; when the concept is not
    ''' captured, the Total already in the collection is kept and is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If

                ' PGR1 accumulates with +=, so each call adds this Total again, and PGR1 must hold
                ' its starting value before this function runs.
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 02. Captured Cap1 days are priced at SueldoDiario, added to DNOM and stored
    ''' in SEPD.Total; otherwise the days come from SEPD, which must be filled first.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is incremented rather than set: if p_01_Sueldo already stored 6
                        ' days there, capturing Cap1 = 1 here leaves DNOM at 7.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' When PagoVigencia is "NO", the days come from SEPD.Cap1; for any other value
                    ' they come from SEPD.Total. For example, 1 day at SueldoDiario 300 gives
                    ' Total 300.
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
    ''' Concept 02A is a deduction. A captured Cap1 day count is stored in DIASF and priced
    ''' negatively, Cap2 is a direct amount, and when the concept is not captured, DIASF's Total
    ''' drives the days. The same layout is repeated by 02B through 02G, each with its own counter
    ''' concept.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: Cap1 = 2 with SueldoDiario = 250 gives Total -500 and
                        ' DIASF.Total 2.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Makes the captured result non-positive, so a Cap2 typed as 500 becomes -500,
                    ' while -500 stays as it is.
                    If .Total > 0 Then .Total *= -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Uncaptured days are taken from DIASF and copied into Cap1, so the concept
                    ' shows the count used; zero days yields a Total of 0.
                    .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                ' Exento is zero, so Gravado carries the negative amount and lowers the taxable
                ' base.
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 02B follows the 02A pattern with DINCAP as its day counter: a captured Cap1 is
    ''' stored in DINCAP, and uncaptured runs read DINCAP's Total.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' Same sign rule as 02A: a positive captured amount is negated, so the
                    ' captured concept never adds to pay.
                    If .Total > 0 Then .Total *= -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 02C uses DIASM as its counter. A captured Cap1 is written into it, and uncaptured
    ''' runs are priced from it at SueldoDiario times -1.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    If .Total > 0 Then .Total *= -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' For example, DIASM.Total = 3 with SueldoDiario 400 gives Total -1200.
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 02D uses DIAST as its counter, in the same captured and uncaptured layout.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    If .Total > 0 Then .Total *= -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    ' Uncaptured days come from DIAST, so that counter must be filled before this
                    ' function runs.
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction 02E uses DIASO as its counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' A captured positive amount is negated here too, so Cap2 = 150 ends as -150.
                    If .Total > 0 Then .Total *= -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 02F uses DIASP as its counter: a captured Cap1 writes it, and uncaptured runs read
    ''' it.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    If .Total > 0 Then .Total *= -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    ' For example, DIASP.Total = 1 at SueldoDiario 280 gives Total -280.
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 02G uses DIASR as its counter. A captured Cap1 overwrites DIASR.Total, so any
    ''' count placed there earlier is replaced.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    If .Total > 0 Then .Total *= -1
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 02H uses DIASS as its counter. Unlike 02A to 02G, it also accepts Cap3 as an
    ''' amount after Cap2 and has no sign correction, so a positive Cap2 or Cap3 stays positive in
    ''' Total.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ' Cap3 is checked only when both Cap1 and Cap2 are zero.
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02I uses DIASC in the same captured and uncaptured layout as the deductions above,
    ''' but without the -1 factor or sign correction, so positive days give a positive Total.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' DIASC is the day counter; the days are paid, as c_DVIG_DiasTrabajados leaves them out.
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' Example: Cap1 = 2 at SueldoDiario 350 gives Total 700 and DIASC.Total 2.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02P is also priced positively. DPXP is its day counter, written from a captured Cap1
    ''' and read when the concept is not captured.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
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
                    ' For example, DPXP.Total = 5 at SueldoDiario 300 gives Total 1500.
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 03, a captured Cap1 is the amount itself. When the concept is not captured, the
    ''' Total already in the collection is kept and made fully taxable.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("03").Capturado Then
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
    ''' Concept 04 has three sources. A captured Cap1 count is priced at gPARAMS02.CuartosExtras,
    ''' and a captured Cap2 is used as an amount. When not captured, it asks
    ''' CLS_CALCULO.CalculoCuartosExtras for the worker's count and cost in the period.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim dt As New DataTable
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim dr As DataRow
                        Dim costoTotal As Double = 0
                        Dim totalCuartos As Integer = 0

                        ' Total is cleared first, so an uncaptured run with no result table ends
                        ' at 0 instead of keeping an earlier value.
                        .Item("04").Total = 0
                        If .Item("04").Capturado Then
                            If .Item("04").Cap1 <> 0 Then
                                ' Example: Cap1 = 3 with CuartosExtras = 120 gives Total 360.
                                .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            ElseIf .Item("04").Cap2 <> 0 Then
                                .Item("04").Total = .Item("04").Cap2
                            Else
                                .Item("04").Total = 0
                            End If
                        Else
                            ' The query is keyed by company, worker, the period's start and end
                            ' dates, the same CuartosExtras value and the upper-cased form key.
                            dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim,
                                                                  mTRABAJADOR.Clave.Trim,
                                                                  mPERIODO.FechaInicial,
                                                                  mPERIODO.FechaFinal,
                                                                  gPARAMS02.CuartosExtras,
                                                                  gPARAMS02.ClaveFormulario.ToUpper.Trim)
                            If dt IsNot Nothing Then
                                If dt.Rows.Count > 0 Then
                                    ' Only the first row is read, and a null COSTO_TOTAL or
                                    ' TOTAL_CUARTOS column counts as 0.
                                    dr = dt.Rows(0)
                                    costoTotal = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                                    totalCuartos = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                                End If

                                ' If the table has no rows, Cap1 and Total are both set to 0. If
                                ' the table is Nothing, Cap1 keeps its prior value and Total stays
                                ' at the 0 set above.
                                .Item("04").Cap1 = totalCuartos
                                .Item("04").Total = costoTotal
                            End If
                        End If
                        .Item("04").Exento = 0
                        ' Exento is zero here as well, so the whole cost found or captured is
                        ' taxable.
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 05 pays pending days through DPEND. The priority is a captured DPEND first, then a
    ''' captured 05, then automatic detection of an entry made in the previous period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Both totals are cleared, so a branch that finds nothing, such as a captured
                ' DPEND with Cap1 = 0, leaves 05 and DPEND at 0.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    If .Item("05").Cap1 <> 0 Then
                        ' Here Cap1 of 05 is taken as an amount, not as days.
                        .Item("05").Total = .Item("05").Cap1
                    End If
                Else
                    ' The automatic case needs no perceptions in the previous period, a last
                    ' movement of "A" or "R", and that movement dated inside the previous period's
                    ' range.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And _
                        (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso _
                        (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                        mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then

                        ' Days are counted from the movement date to the current period's start. A
                        ' movement on the 10th and a period starting on the 16th give 6 days,
                        ' which at SueldoDiario 250 yields 1500. A movement dated after the start
                        ' gives a negative count, which is clamped to 0 below.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' For concept 06, a captured Cap1 replaces Total; when the concept is not
                ' captured, the existing Total is used.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If

                ' Unlike the other concepts here, the whole amount is exempt and nothing is
                ' taxable.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function


#End Region


End Class
