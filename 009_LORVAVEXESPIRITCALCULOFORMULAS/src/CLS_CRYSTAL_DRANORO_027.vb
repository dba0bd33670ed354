' Computes payroll concept amounts for one worker and one period. Each p_ method fills the Total,
' Exento and Gravado of one entry in the mCONCEPTOS collection, looked up by code string. A method
' uses values captured for that entry (Capturado, Cap1 to Cap3) or, when nothing was captured, a
' day count held in another entry's Total multiplied by the worker's SueldoDiario. The collection
' is the shared state: day-counter entries are written by the captured branch of one method and
' read by the non-captured branch of another. The 01, 01A, 01B, 03 and 04 methods add their totals
' into PGR1.Total, so each should run only once per calculation. The methods return no value, and
' any exception is shown in a message box and swallowed, leaving whatever was written before it.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLIPPER
Imports LORVAVEX.PROCNOM.RECIBOS
Partial Public Class CLS_CRYSTAL_DRANORO_027 : Implements I_FORMULARIO
    Private OPERACION As String

    ''' <summary>
    ''' Salary is worked out in one of three ways. If 01 was captured, Cap1 is a day count; if Cap1
    ''' is zero, Cap2 is a ready amount. If 01 was not captured but DVIG was, the day count comes
    ''' from DVIG.Total. Otherwise the kardex is loaded and the amount may come from the worker's
    ''' vig_sueldo_diario. The modo argument only matters in that last branch.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mPERIODO
                    ' With blocks nest, so inside this one every leading dot, such as .Item,
                    ' refers to mCONCEPTOS and not to the worker or the period.
                    With mCONCEPTOS
                        If .Item("01").Capturado Then

                            If .Item("01").Cap1 <> 0 Then
                                ' The captured day count is also stored as DNOM.Total.
                                ' p_02_SeptimoDia later adds its own captured days to that same
                                ' counter.
                                .Item("DNOM").Total = .Item("01").Cap1
                                ' For example, SueldoDiario 300 and Cap1 7 give DNOM.Total 7 and a
                                ' Total of 2100.
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            ElseIf .Item("01").Cap2 <> 0 Then
                                ' Cap2 is taken as the final amount, so DNOM is left untouched on
                                ' this path.
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If

                        ElseIf .Item("DVIG").Capturado Then

                            ' DVIG.Total is used as the number of days. It is copied into Cap1 so
                            ' that the day count is kept with the concept.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)

                        Else
                            ' The default day count again comes from DVIG.Total. The kardex load
                            ' must happen before the validation call, which looks at the worker's
                            ' salary movements.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            mTRABAJADOR.LoadKardexBasico()

                            ' And is not short-circuiting in VB, so
                            ' GetValidaSueldosVigenciaMovimiento is called even when modo is not
                            ' "N". Only when both conditions hold is the validity-based amount
                            ' used.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' On this path vig_sueldo_diario, after it is filled by the call
                                ' above, is used as the whole Total without being multiplied by
                                ' Cap1.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                            Else
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                            End If

                        End If

                        .Item("01").Exento = 0
                        ' Exento is fixed at zero, so Gravado always equals Total.
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' PGR1 accumulates totals across several methods. Running this method
                        ' twice for the same calculation would add the salary twice.
                        .Item("PGR1").Total += .Item("01").Total

                    End With
                End With
            End With
        Catch ex As Exception
            ' The message names the method. The exception is not rethrown, so the caller goes on
            ' with any values already written.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fees come from the captured Cap1 amount or, when nothing was captured, from the worker's
    ''' SueldoMensual. The amount is not multiplied by days.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    If .Item("01A").Capturado Then
                        .Item("01A").Total = .Item("01A").Cap1
                    Else
                        .Item("01A").Total = mTRABAJADOR.SueldoMensual
                    End If

                    ' The total is added to PGR1 before Exento and Gravado are set. This is
                    ' harmless because only Total is read.
                    .Item("PGR1").Total += .Item("01A").Total

                    .Item("01A").Exento = 0
                    .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only the captured case sets a new Total. When 01B was not captured, Total keeps whatever
    ''' value it already held in the collection, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_01B_HonorariosAsimilables : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Inside this With block the dot refers to concept 02 itself, so other entries are reached
    ''' through mCONCEPTOS.Item. Unlike the 01, 03 and 04 methods, this total is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' The captured days are added to DNOM.Total, which p_01_Sueldo may already
                        ' have set to its own captured days. For example, 7 salary days and 1 rest
                        ' day leave DNOM at 8.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1

                        ' SEPD.Total is overwritten with the captured days. The non-captured
                        ' branch reads SEPD.Total back when PagoVigencia is not "NO".
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and then Cap3 are taken as ready amounts, in that order of
                        ' priority. Only the first non-zero one is used.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The global PagoVigencia parameter picks the day source. With "NO" the days
                    ' come from SEPD.Cap1, and with any other value they come from SEPD.Total.
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' The chosen day count is stored in Cap1 and priced at SueldoDiario. For
                    ' example, 1 day at 300 gives 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified absences are a deduction, so the computed total is negative. The DIASF entry is
    ''' the day counter shared between the captured and non-captured paths.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1

                        ' For example, Cap1 2 with SueldoDiario 300 sets DIASF.Total to 2 and
                        ' Total to -600.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1

                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 amounts are copied with their sign unchanged. The negative
                        ' sign is applied only to day-based amounts.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without captured input, the day count comes from DIASF.Total, which is
                    ' filled elsewhere. It is copied into Cap1 to keep it with the concept.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total

                    ' Both branches compute the same negative amount, so the 15-day test does not
                    ' change the result as written.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1
                    End If

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows the same pattern as the absence deduction, with DINCAP as the day counter.
    ''' Captured days are written to DINCAP, while non-captured runs read DINCAP and price it
    ''' negatively at SueldoDiario.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity leave days are deducted using DIASM as the shared day counter. Captured Cap2 or
    ''' Cap3 amounts are taken as they are, without a sign change.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This deduction is kept in step with the DIAST day counter. Day-based totals are negative and
    ''' priced at SueldoDiario.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The DIASO entry holds the day count. Captured days are written to it, and it is read back
    ''' when 02E was not captured, with the total negated.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unpaid permission days are deducted using DIASP as the day counter. For example, 3 days at
    ''' 300 give -900.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Late arrivals are deducted through the DIASR counter. Cap1 is multiplied by a full
    ''' SueldoDiario just like any other day count.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension days are deducted using DIASS as the shared counter. The branch order is Cap1
    ''' days, then a Cap2 amount, then a Cap3 amount, then zero.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The pattern matches the deductions above, except that no negation is applied, so
    ''' paid-permission days give a positive amount. DIASC is the shared day counter.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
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
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 here is an amount, not days, and Cap2 and Cap3 are ignored. When not
    ''' captured, the DPXP day count is priced at SueldoDiario as a positive amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' For example, DPXP.Total 5 with SueldoDiario 300 gives 1500, and Cap1 becomes
                    ' 5.
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation rest days are deducted through the DIASX counter. Day-based totals are negated, for
    ''' example 2 days at 300 give -600.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Capturado flag is not checked here. The first non-zero of Cap1, Cap2 and Cap3 becomes
    ''' the total. When all three are zero, Total keeps its previous value, and that value is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
            MessageBox.Show("p_03_COMISIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is reset to zero first, so no earlier value carries over on any path. When
    ''' captured, Cap1 is a count priced at the global CuartosExtras rate and Cap2 is added as an
    ''' extra amount. Otherwise the count and cost come from a calculation by company, worker and
    ''' period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim tabla As New DataTable

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim row As DataRow
                        Dim lcosto As Double = 0
                        Dim lCuartos As Integer = 0
                        .Item("04").Total = 0
                        If .Item("04").Capturado Then
                            ' For example, Cap1 3 with a CuartosExtras rate of 50 and Cap2 20
                            ' gives 3 × 50 + 20 = 170.
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2
                        Else
                            ' The call receives the trimmed company and worker keys, the period's
                            ' date range, the rate and the upper-cased form key. Only the first
                            ' returned row is used.
                            tabla = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim(), _
                                                                mTRABAJADOR.Clave.Trim(), _
                                                                mPERIODO.FechaInicial, _
                                                                mPERIODO.FechaFinal, _
                                                                gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim())
                            If tabla IsNot Nothing Then
                                If tabla.Rows.Count > 0 Then
                                    row = tabla.Rows(0)
                                    ' DBNull in COSTO_TOTAL or TOTAL_CUARTOS is treated as zero.
                                    lcosto = IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0)
                                    lCuartos = IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0)
                                End If
                                ' With an empty table both locals stay at zero, so Cap1 and Total
                                ' become 0. With no table at all, Cap1 keeps its prior value and
                                ' Total stays at the zero set above.
                                .Item("04").Cap1 = lCuartos
                                .Item("04").Total = lcosto

                            End If

                        End If

                        ' The total is added to PGR1 on every path, including zero.
                        .Item("PGR1").Total += .Item("04").Total

                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " + ex.Message)
        End Try
    End Function

End Class
