' Computes one worker's payroll earnings and day-based deductions for a period by reading and
' writing entries of a shared concepts collection keyed by code. Each method checks whether its
' concept was entered by hand (Capturado with Cap1, Cap2, Cap3), otherwise derives it from day
' counts left in other concepts such as DVIG, SEPD, DIASF or DINCAP, and then sets Total, Exento
' and Gravado. The salary, fee, commission and extra-rooms methods also add their Total to PGR1
' with +=, so each must run once per calculation or PGR1 counts it twice. Order also matters
' because p_01_Sueldo overwrites DNOM while p_02_SeptimoDia adds to it. Errors are only shown in a
' message box, and the functions set no return value, so callers get Nothing and read results from
' the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.CONCEPTOS
Imports LORVAVEX.ESPIRIT.DATA.VIATICOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO
    Dim OPERACION As String

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Salary concept 01: days times the worker's daily salary, a captured amount, or an amount
    ''' taken from the salary-validity movements, always with Exento 0 and added to PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured input wins: a nonzero Cap1 is a day count, and Cap2 is used only
                    ' when Cap1 is zero, as a ready-made amount.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is overwritten here, so p_02_SeptimoDia, which adds its days to
                            ' DNOM, has to run after this method for DNOM to hold both counts.
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' Example: SueldoDiario 300 and Cap1 7 give Total 2100 and DNOM 7.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' When 01 was not captured but DVIG was, the DVIG total is the number of
                        ' days to pay.
                        If .Item("DVIG").Capturado = True Then

                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        Else
                            ' Cap1 takes the DVIG total here as well, so the fallback formula
                            ' below multiplies by that same day count.
                            .Item("01").Cap1 = .Item("DVIG").Total

                            ' The kardex is loaded first because the validity check and the
                            ' period-movement call below work on the worker's movement data.
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And evaluates both sides, so the validity lookup runs even when
                            ' modo is not "N"; the movement path is taken only in mode "N" with a
                            ' true result.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR,
                                                                                           mPERIODO.TipoNomina.ToString.Trim)
                                ' vig_sueldo_diario is taken as the full amount for the concept
                                ' and is not multiplied by Cap1.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If

                    End If

                    ' No part of the salary is exempt, so Gravado always equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 accumulates the totals of 01, 01A, 01B, 03 and 04 in the order these
                    ' methods are called.
                    With .Item("PGR1")
                        .Total += mCONCEPTOS.Item("01").Total
                    End With
                End With
            End With
        Catch ex As Exception
            ' Values already written before a failure stay in the collection; the error is only
            ' reported on screen.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fees concept 01A: a captured Cap1 is the amount itself, otherwise the whole monthly salary
    ''' is paid, and the result is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Cap1 here is an amount, not a day count, unlike concept 01.
                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If
                With .Item("PGR1")
                    ' PGR1 is updated before Exento and Gravado are set, which does not matter
                    ' because only Total is added.
                    .Total += mCONCEPTOS.Item("01A").Total
                End With
                .Item("01A").Exento = 0.0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Assimilated fees concept 01B: only a captured Cap1 sets the amount, which is then added to
    ''' PGR1 as fully taxable.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' When not captured, Total keeps whatever value the collection already holds, and
                ' that value is still added to PGR1 below.
                If .Item("01B").Capturado = True Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("01B").Total
                End With
                .Item("01B").Exento = 0.0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day concept 02: days times daily salary, from captured days or from the SEPD day
    ''' count; unlike concept 01 it is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02")
                If .Capturado = True Then
                    ' A nonzero Cap1 is a day count; Cap2 and then Cap3 are fixed amounts used
                    ' only when the earlier fields are zero.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adds to DNOM rather than replacing it, so the days from p_01_Sueldo are
                        ' kept, e.g. 6 salary days plus 1 seventh day give DNOM 7.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        ' SEPD records the captured days so that later reads of SEPD.Total see the
                        ' same count.
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The PagoVigencia parameter chooses the day source: "NO" takes SEPD.Cap1, any
                    ' other value takes SEPD.Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' Example: 1 day at SueldoDiario 300 gives Total 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' These lines name mCONCEPTOS("02") explicitly, which is the same entry the With
                ' block refers to.
                mCONCEPTOS("02").Exento = 0.0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unexcused-absence concept 02A: a negative amount equal to absent days times daily salary,
    ''' with the days kept in DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Captured days are copied into DIASF so that other calculations reading
                        ' DIASF see the same count.
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' Multiplying by -1 makes this a deduction: 2 days at SueldoDiario 300
                        ' give Total -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are taken with the sign as entered and are not negated,
                        ' unlike the day-based amount.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the days come from DIASF.Total, and Cap1 mirrors them
                    ' so the entry shows the count used.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                .Exento = 0.0
                ' Gravado carries the same negative value as Total because Exento is 0.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sickness-leave concept 02B: the same deduction pattern as 02A, with the day count exchanged
    ''' through DINCAP.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        ' Example: 3 days at SueldoDiario 250 give Total -750, and DINCAP.Total
                        ' becomes 3.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the DINCAP total gives the days, and Cap1 is set to
                    ' match it.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Maternity-leave concept 02C: a negative day-based amount whose day count is exchanged
    ''' through DIASM.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        ' Captured days are negated like the other absence concepts, while Cap2
                        ' and Cap3 are used as entered.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the days come from DIASM.Total.
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Work-risk leave concept 02D: a negative day-based amount whose day count is exchanged
    ''' through DIAST.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        ' Example: 4 days at SueldoDiario 200 give Total -800, and DIAST.Total
                        ' becomes 4.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the days come from DIAST.Total, and Cap1 is set to
                    ' match it.
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02E: a negative day-based amount whose day count is exchanged through DIASO.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        ' Captured days are negated; Cap2 and Cap3 are used unchanged when Cap1 is
                        ' zero.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the days come from DIASO.Total.
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid-leave concept 02F: a negative day-based amount whose day count is exchanged through
    ''' DIASP.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        ' Example: 1 day at SueldoDiario 400 gives Total -400, and DIASP.Total
                        ' becomes 1.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the days come from DIASP.Total.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Late-arrival concept 02G: a negative amount from the day count in DIASR, using the same
    ''' captured-or-derived pattern as the other absences.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        ' Cap1 is multiplied by the full daily salary, so a fraction such as 0.5
                        ' gives half a day's pay as the deduction.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the count comes from DIASR.Total.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension concept 02H: a negative day-based amount whose day count is exchanged through
    ''' DIASS.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        ' Captured days are negated; Cap2 and Cap3 are used unchanged when Cap1 is
                        ' zero.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the days come from DIASS.Total.
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid-leave concept 02I: same pattern as the absence concepts, with the day count in DIASC,
    ''' but the amount stays positive.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        ' No -1 factor here, so 2 days at SueldoDiario 300 give Total +600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the days come from DIASC.Total and are paid at the
                    ' daily salary.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paternity-leave concept 02P: a captured Cap1 is the amount itself, otherwise DPXP days are
    ''' paid at the daily salary.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Cap1 is an amount here, not a day count, and Cap2 and Cap3 are ignored.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Days come from DPXP.Total; e.g. 5 days at SueldoDiario 300 give Total 1500,
                    ' a positive amount.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 02J: a negative day-based amount whose day count is exchanged through DIASX.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02J")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        ' Captured days are negated and copied into DIASX; Cap2 and Cap3 are used
                        ' as entered.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input the days come from DIASX.Total.
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Commissions concept 03: takes the first nonzero of Cap1, Cap2 or Cap3 as the amount, without
    ''' checking Capturado, and adds it to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' When all three capture fields are zero, Total keeps its earlier value, and that
                ' value is still added to PGR1 below.
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                With .Item("PGR1")
                    .Total += mCONCEPTOS.Item("03").Total
                End With

                .Item("03").Exento = 0.0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Extra-rooms concept 04: a captured count times the configured rate plus an extra amount, or
    ''' a count and cost read from the extra-rooms calculation for the period, then added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        ' The new DataTable is replaced by the result of the calculation call whenever the
        ' non-captured path runs.
        Dim dt As New DataTable
        Try
            With mCONCEPTOS
                Dim dr As DataRow
                Dim importe As Double = 0, cantCuartos As Integer = 0
                ' Total is cleared first, so a lookup that returns nothing leaves 0 instead of an
                ' earlier amount.
                .Item("04").Total = 0
                If .Item("04").Capturado = True Then
                    ' Example: Cap1 3 rooms at a CuartosExtras rate of 150 plus Cap2 50 gives
                    ' Total 500.
                    .Item("04").Total = (.Item("04").Cap1) * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' The lookup is bounded by the company, worker key and the period's start and
                    ' end dates, and is passed the configured rate and form key.
                    dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                    If (dt IsNot Nothing) Then
                        ' Only the first row is read; with no rows, importe and cantCuartos stay 0
                        ' and are still written to Cap1 and Total.
                        If (dt.Rows.Count > 0) Then
                            dr = dt.Rows(0)
                            ' A DBNull cost or room count becomes 0 before conversion, so CDbl and
                            ' CInt never receive DBNull.
                            importe = CDbl(IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0))
                            cantCuartos = CInt(IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0))
                        End If
                        ' Cap1 records how many rooms were counted so the entry matches the amount
                        ' written to Total.
                        .Item("04").Cap1 = cantCuartos
                        .Item("04").Total = importe
                    End If
                End If
                With .Item("PGR1")
                    ' Whichever path ran, the resulting Total, possibly 0, is added to PGR1.
                    .Total += mCONCEPTOS.Item("04").Total
                End With
                .Item("04").Exento = 0.0
                ' With Exento 0 the whole extra-rooms amount is taxable.
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region

End Class
