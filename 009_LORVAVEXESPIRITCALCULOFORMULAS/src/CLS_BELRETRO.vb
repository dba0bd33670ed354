' Computes one worker's payroll concept amounts by reading and writing entries of a concepts
' collection keyed by short codes. Most methods follow one shape: when an entry was captured by
' hand, its Cap1/Cap2/Cap3 fields set the amount; otherwise the amount comes from a day-count
' entry (DVIG, SEPD, DIASF and similar) times the worker's daily salary. Absence-type concepts
' store negative totals so they reduce pay, and each method ends by setting Exento to 0 and
' Gravado to Total. Salary, fee and commission methods also add their totals into the shared PGR1
' accumulator, and the salary and seventh-day methods share the DNOM counter, so the order in
' which the caller invokes them matters.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.CORE.LOGIC

Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    Dim OPERACION As String
#Region "CONCEPTOS PRIMADOS (QUE VAN A UNO SOLO)"

#Region "  INGRESOS"

    ''' <summary>
    ''' Computes concept 01 from either captured days or an amount, or from the DVIG day count. When
    ''' the derived path runs with modo "N" and the worker has a salary change in force, it uses the
    ''' worker's effective-salary figure instead. The result is added into PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal modo As String)

        Try
            With mCONCEPTOS
                ' Captured input: Cap1 is a number of days and wins over Cap2, which is a ready
                ' amount. When both are zero the total is 0.
                If .Item("01").Capturado = True Then
                    If .Item("01").Cap1 <> 0 Then
                        ' DNOM is assigned here, not added to, so it is reset to the salary days.
                        ' p_02_SeptimoDia later adds its captured days with +=, so it must run
                        ' after this method, or this assignment would wipe its days out.
                        .Item("DNOM").Total = .Item("01").Cap1
                        ' Example: SueldoDiario 250 and Cap1 15 give Total 3750 and DNOM.Total 15.
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    ElseIf .Item("01").Cap2 <> 0 Then
                        .Item("01").Total = .Item("01").Cap2
                    Else
                        .Item("01").Total = 0
                    End If
                Else

                    ' In the derived case, the days to pay are copied from DVIG.Total into Cap1,
                    ' so the multiplication below and any later reader of Cap1 see the same
                    ' figure.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                    Else
                        .Item("01").Cap1 = .Item("DVIG").Total
                    End If
                    ' The worker's basic history is loaded before the validity check on the next
                    ' line, which runs on the worker's data.
                    mTRABAJADOR.LoadKardexBasico()
                    ' VB's And does not short-circuit, so GetValidaSueldosVigenciaMovimiento runs
                    ' and its side effects happen even when modo is not "N". Switching to AndAlso
                    ' would change that.
                    If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim) And modo = "N" Then
                        ' This call works on the worker passed to it and sets vig_sueldo_diario,
                        ' which the next line reads.
                        mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim)
                        ' Total is taken as it stands from vig_sueldo_diario. It is not multiplied
                        ' by Cap1 here, unlike the fallback branch.
                        .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                    Else
                        ' Fallback: DVIG days times the daily salary. For example, 14 days at 300
                        ' gives 4200.
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    End If

                End If

                ' Exento is 0, so Gravado always equals Total for this concept.
                .Item("01").Exento = 0
                .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                ' PGR1 accumulates with +=, so calling this method twice in one run adds the
                ' salary twice. If an exception is thrown earlier, nothing is added.
                .Item("PGR1").Total += .Item("01").Total
            End With

        Catch ex As Exception
            ' Any exception, such as a failed key lookup, is shown to the user and swallowed.
            ' Entries already written above keep their new values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 01A is the captured Cap1 amount, or else the worker's monthly salary. It is always
    ''' added into PGR1, before Exento and Gravado are set.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                ' Unlike p_01_Sueldo, the PGR1 addition comes before Exento and Gravado are set.
                ' An exception on those two lines therefore leaves PGR1 already updated.
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 01B has no derived amount. When it was not captured, whatever Total the entry
    ''' already holds is what gets added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' If Capturado is false, Total is not reset, so a value left from an earlier call
                ' is added into PGR1 again.
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

#End Region

#Region "FALTAS"

    ''' <summary>
    ''' Computes the seventh-day pay (concept 02). A captured day count is valued at the daily
    ''' salary and also recorded in DNOM and SEPD. Without capture, days are read from SEPD: its
    ''' Cap1 or its Total, depending on PagoVigencia. This concept is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    ' Priority is Cap1 (days) over Cap2 over Cap3 (amounts). Only the days case
                    ' touches DNOM and SEPD.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM grows by these days, on top of the salary days p_01_Sueldo
                        ' assigned. For example, 15 plus 2 gives 17.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total is overwritten with the captured days, so any later reader of
                        ' SEPD sees the captured figure.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' With PagoVigencia "NO", the days come from SEPD.Cap1. Any other value uses
                    ' SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' Example: 2 days at SueldoDiario 300 gives Total 600, a positive amount,
                    ' unlike the absence deductions below.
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
    ''' Deducts unjustified absences (concept 02A) as a negative amount. Captured days are also
    ''' written to DIASF; otherwise the DIASF total supplies the days.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' DIASF.Total is overwritten with the captured days, so it stays in step
                        ' with Cap1 for later readers.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Multiplying by -1 makes the concept a deduction. For example, 3 days at
                        ' 200 gives -600. Captured Cap2 and Cap3 amounts are used as entered, so
                        ' their sign is up to the user.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Both branches compute the same value: DIASF days times the daily salary,
                    ' negated.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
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
    ''' Deducts sick-leave days (concept 02B) through the DINCAP counter. It follows the same
    ''' captured-or-derived pattern as p_02A_FaltaInjust.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Captured days replace DINCAP.Total, so a second run with Capturado false
                        ' would read back these same days.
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
                    ' Example: DINCAP.Total 4 at SueldoDiario 250 gives Total -1000.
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
    ''' Deducts maternity-leave days (concept 02C) through the DIASM counter, using the same
    ''' captured-or-derived pattern as the other absence concepts.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' Cap1 is refreshed from DIASM so the entry shows the days it was computed
                    ' from.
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
    ''' Deducts work-risk leave days (concept 02D) through the DIAST counter. Captured days win over
    ''' captured amounts, and the derived case multiplies DIAST days by the negated daily salary.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
    ''' Deducts days of concept 02E through the DIASO counter, using the same captured-or-derived
    ''' pattern and a negative total.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
    ''' Deducts unpaid-leave days (concept 02F) through the DIASP counter. A captured day count is
    ''' written back to DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' Example: 2 DIASP days at 180 gives Total -360.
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
    ''' Deducts lateness (concept 02G). It is the only method here that sums all three captured
    ''' fields: Cap1 days, Cap2 hours and Cap3 minutes, each valued from the daily salary on an
    ''' 8-hour day.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    ' DIASR is reset first, so when Cap1 is zero the counter ends at 0 rather than
                    ' holding a stale day count.
                    mCONCEPTOS.Item("DIASR").Total = 0
                    Dim lValorXdia As Double = 0
                    Dim lValorXhora As Double = 0
                    Dim lValorXminuto As Double = 0
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        lValorXdia = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    End If
                    If .Cap2 <> 0 Then
                        ' Hourly rate is the daily salary / 8. For example, 2 hours at
                        ' SueldoDiario 400 gives -100.
                        lValorXhora = .Cap2 * (mTRABAJADOR.SueldoDiario / 8) * -1
                    End If
                    If .Cap3 <> 0 Then
                        ' Per-minute rate is the daily salary / 8 / 60. For example, 30 minutes at
                        ' 400 gives -25. With 1 day also captured, the total is -400 - 100 - 25 =
                        ' -525.
                        lValorXminuto = .Cap3 * (mTRABAJADOR.SueldoDiario / 8 / 60) * -1
                    End If
                    .Total = lValorXdia + lValorXhora + lValorXminuto
                Else
                    ' The derived path values only whole days from DIASR. Hours and minutes are
                    ' counted only when captured.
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
    ''' Deducts suspension days (concept 02H) through the DIASS counter. It follows the same
    ''' captured-or-derived pattern with a negative total.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Values paid-leave days (concept 02I) through the DIASC counter. Unlike the neighbouring
    ''' absence concepts, the result is positive because there is no -1 factor.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' Example: 2 days at 300 gives +600.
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
    ''' Paternity leave (concept 02P): a captured Cap1 is taken directly as the amount, not as days.
    ''' Otherwise the DPXP days are valued at the positive daily salary.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    ' DPXP.Total is the day count. For example, 5 days at 250 gives 1250.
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
    ''' Marriage leave (concept 02Q): a captured Cap1 is the amount itself. Otherwise the DMAT days
    ''' times the daily salary give a positive total.
    ''' </summary>
    Public Function p_02Q_PermisoMatrimonio(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02Q")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DMAT").Total
                    .Total = mCONCEPTOS.Item("DMAT").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02Q_PermisoMatrimonio : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bereavement leave (concept 02S): a captured Cap1 is the amount itself. Otherwise the DDEF
    ''' days times the daily salary give a positive total.
    ''' </summary>
    Public Function p_02S_PermisoDefunsion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02S")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    .Cap1 = mCONCEPTOS.Item("DDEF").Total
                    .Total = mCONCEPTOS.Item("DDEF").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02S_PermisoDefunsion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts hourly leave (concept 02T) from captured hours only, at the daily salary / 8 per
    ''' hour.
    ''' </summary>
    Public Function p_02T_Permiso_Por_Horas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("02T").Capturado = True Then
                    ' Example: SueldoDiario 320 and Cap1 3 hours give 320 / 8 * 3 = 120, stored as
                    ' -120.
                    .Item("02T").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("02T").Cap1 * -1
                End If
                ' When the concept was not captured, Total is not reset, so Gravado copies
                ' whatever value the entry already held.
                .Item("02T").Exento = 0
                .Item("02T").Gravado = .Item("02T").Total - .Item("02T").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02T_Permiso_Por_Horas : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deducts rest-for-vacation days (concept 02J) through the DIASX counter, using the same
    ''' captured-or-derived pattern and a negative total.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' The derived case reads DIASX days. For example, 2 days at 200 gives -400.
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
    ''' Takes commissions (concept 03) from the first non-zero field of Cap1, Cap2 and Cap3, without
    ''' looking at Capturado, and adds the result into PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' When all three fields are zero no branch runs, so Total keeps its previous value
                ' and that value is still added to PGR1.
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
    ''' Computes concept 04 from captured hours at the hourly rate (daily salary / 8) plus a
    ''' captured extra amount in Cap2. This concept is not added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Total is cleared first, so an uncaptured entry always ends at 0 instead of
                ' keeping a stale value.
                .Item("04").Total = 0
                If .Item("04").Capturado = True Then
                    ' Example: SueldoDiario 400, Cap1 2 hours and Cap2 50 give 100 + 50 = 150.
                    .Item("04").Total = mTRABAJADOR.SueldoDiario / 8 * .Item("04").Cap1
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With
        Catch ex As Exception
            ' Errors are reported and swallowed, so the caller goes on to the next concept even if
            ' this one failed part way through.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

End Class
