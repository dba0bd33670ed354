' Computes payroll perception concepts for one worker. Each method takes a concept from the shared
' collection by its code and sets its Total, then sets Exento to 0 so that Gravado equals Total. A
' captured concept takes days, an amount or a percentage from its Cap1, Cap2 and Cap3 fields; an
' uncaptured one takes its days from a counter concept such as DVIG, SEPD or DIASF. The methods
' write into the same collection the caller passed in, so counters like DNOM and the PGR1
' accumulator carry over from one method to the next, and the order of calls decides what each
' method reads. Errors are shown in a message box; only the salary formula throws them on, and the
' others return with whatever they had already written.
Imports System.Windows.Forms

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO

    Dim OPERACION As String

#Region "Percepciones"
#Region "ingresos"
    ''' <summary>
    ''' Every formula here reads its concept's capture fields in order: Cap1 (days), then Cap2
    ''' (amount), then Cap3 (percentage), and the first nonzero one wins. Exento is always set to 0,
    ''' so all of Total is taxable. No function assigns a return value. An exception is shown in a
    ''' message box and then thrown again to the caller, so the run does not go on with partial
    ''' totals.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured value takes priority over DVIG. Captured days overwrite DNOM
                    ' instead of adding to it, so a DNOM value that another formula set earlier is
                    ' lost; for example, 7 days at a daily salary of 300 give 2100.
                    If .Item("01").Capturado Then '*****SE HA CAPTURADO ALGUN VALOR EN EL CONCEPTO****
                        If .Item("01").Cap1 <> 0 Then 'ES DIAS
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then 'ES IMPORTE
                            .Item("01").Total = .Item("01").Cap2
                        Else 'ES PORCENTAJE
                            ' Cap3 is not read in this formula, so a salary captured only as a
                            ' percentage comes out as 0 rather than as the percentage value.
                            .Item("01").Total = 0
                        End If
                    ' Both uncaptured branches take the day count from DVIG.Total. This branch
                    ' skips the kardex load and the validity check and simply multiplies those
                    ' days by the daily salary.
                    ElseIf .Item("DVIG").Capturado Then '******SE VAN A PAGAR UNAS VIGENCIAS (SUELDOS ANTERIORES)
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else '******SUELDO normal
                        .Item("01").Cap1 = .Item("DVIG").Total
                        ' The kardex is loaded on the worker object before the validity check and
                        ' the movement calculation that follow use that worker.
                        mTRABAJADOR.LoadKardexBasico()
                        ' VB's And does not short-circuit, so GetValidaSueldosVigenciaMovimiento
                        ' runs even when modo is not "N"; only when the check is true and modo is
                        ' "N" is the vigencia amount used.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And (modo = "N") Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                            ' Here Total is the worker's vig_sueldo_diario as left by the call
                            ' above, taken whole and not multiplied by Cap1.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            ' With 15 days from DVIG and a daily salary of 400, Total becomes
                            ' 6000.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        End If
                    End If
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is only incremented, so its value depends on the caller resetting it
                    ' before a run, and calling this formula twice in one run counts the salary
                    ' twice.
                    .Item("PGR1").Total += .Item("01").Total

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            ' Throw without an argument keeps the original stack trace, so the caller sees the
            ' real failing line after the message box closes.
            Throw
        End Try
    End Function

#End Region
#Region "Sueldos por honorarios"

    ''' <summary>
    ''' A captured Cap1 is taken as the honorarium amount itself, not as days; otherwise the full
    ''' monthly salary is paid, with no proration by days.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With
        Catch ex As Exception
            ' The exception is not thrown on, so the calculation goes on with whatever Total and
            ' PGR1 held when the error occurred.
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function
#End Region
#Region "honorarios asimilables"

    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When nothing is captured, Total is left as it was before the call, and that
                ' leftover value is still added to PGR1 below.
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
#End Region
#Region "septimo dia"

    ''' <summary>
    ''' Computes the seventh-day pay. Unlike the salary formulas, it does not add its Total to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then ' SI ES DIAS
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is incremented here, but the salary formula's captured-days path
                        ' overwrites DNOM, so these days remain in DNOM only if the salary is
                        ' computed first. SEPD.Total is also set to the captured days.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        'Septimo dia
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then 'si pidieron el importe
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then 'SI PIDIERON EL PORCENTAJE
                        ' The Cap3 value is used directly as the amount, with no percentage
                        ' applied to any base.
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Pago por vigencia
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' When the global parameter PagoVigencia is exactly "NO", the days come
                        ' from SEPD.Cap1; any other value takes SEPD.Total, which the captured
                        ' branch above also writes.
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        'Séptimo día se esta tomando del concepto SEPD
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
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

#Region "falta injustificada"

    ''' <summary>
    ''' Unjustified absences give a negative amount. Captured days are also written to the DIASF
    ''' counter; for example, 2 days at 350 give -700.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02A")
                If .Capturado Then

                    If .Cap1 <> 0 Then 'es dias
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then 'ES IMPORTE
                        ' A captured amount or percentage is used with the sign it was entered
                        ' with; only the days path is negated.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then ' ES PORENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uncaptured absences read their days from DIASF.Total, which has to be filled
                    ' before this formula runs.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    ' Both arms compute the same negative amount, so a count of 15 or more days
                    ' gives the same result as fewer days.
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = ((mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * (-1))
                    Else
                        .Total = ((mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario) * (-1))
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

#End Region
#Region "incapacidad enfermedad general"

    ''' <summary>
    ''' Follows the same scheme as the absence formula, with DINCAP as its day counter: captured
    ''' days are written to DINCAP, and uncaptured days are read from it.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then ' ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    ' For example, 3 days in DINCAP at a daily salary of 500 give -1500.
                    .Total = ((mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario) * (-1))
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function


#End Region
#Region "incapacidad maternidad"

    ''' <summary>
    ''' Follows the same negative-days scheme, with DIASM as its day counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then ' ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = ((mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario) * (-1))
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "incapacidad riego de trabajo"

    ''' <summary>
    ''' Follows the same negative-days scheme, with DIAST as its day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then ' ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = ((mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario) * (-1))
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
#End Region
#Region "permiso solidario"

    ''' <summary>
    ''' Follows the same negative-days scheme, with DIASO as its day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then ' ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = ((mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario) * (-1))
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function
#End Region
#Region "permiso sin sueldo"

    ''' <summary>
    ''' Follows the same negative-days scheme, with DIASP as its day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then ' ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = ((mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario) * (-1))
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function

#End Region

#Region "retardos"

    ''' <summary>
    ''' Follows the same negative-days scheme, with DIASR as its day counter, so each day in that
    ''' counter deducts one full daily salary.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then ' ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = ((mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario) * (-1))
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

#End Region
#Region "suspension"

    ''' <summary>
    ''' Follows the same negative-days scheme, with DIASS as its day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then 'ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = ((mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario) * (-1))
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

#End Region
#Region "Permiso con sueldo"

    ''' <summary>
    ''' Uses DIASC as its day counter in the same way as the absence formulas, but the amount is
    ''' never negated, so these days add pay instead of deducting it.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DIASC").Total = .Cap1
                        ' For example, 2 captured days at 300 give +300 × 2 = 600, and DIASC is
                        ' set to 2.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then ' ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    ' In this branch the total stays positive, as with a captured day count above.
                    ' The same days therefore keep their sign whether or not they were captured.
                    .Total = ((mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)) ' cuando es con sueldo se suma el importe en mov extra
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
#End Region
#Region "Permiso por Paternidad"
    ''' <summary>
    ''' A captured Cap1 is stored as the Total unchanged, so the Total holds a count of days rather
    ''' than money; Cap2 and Cap3 are ignored, so a captured value with Cap1 = 0 gives 0.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        '******************************************************
                        '*****ESTE CONCEPTO ES CON CANTIDAD CAPTURA
                        '*****EL CONCEPTO P02P SOLO AFECTA EL AREA DE PERMISOS
                        '*****DIAS X PATERNIDAD.
                        '*****EL CONCEPTO QUE AFECTAN LAS FALTASY NO GENERA IMPORTE
                        .Total = .Cap1
                    Else
                        .Total = 0 ' ES PORCENTAJE
                    End If

                Else
                    ' Without a captured value, the days come from DPXP and are paid at the daily
                    ' salary as a positive amount, so here the Total is money, unlike in the
                    ' captured branch.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = ((mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)) ' cuando es con sueldo se suma el importe en mov extra
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "DESCANSO X VACACIONES"

    ''' <summary>
    ''' Follows the same negative-days scheme, with DIASX as its day counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then 'ES DIAS
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then ' ES IMPORTE
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then 'ES PORCENTAJE
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = ((mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario) * (-1))

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

#End Region
#Region "Comisiones"

    ''' <summary>
    ''' No Capturado check is made; the first nonzero field among Cap1, Cap2 and Cap3 is copied to
    ''' Total as it stands, so Cap1 is treated as an amount despite the days label.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then ' dias
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then ' importe
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then 'porcentaje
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
#End Region
#Region "Cuartos extras"

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' This empty table is replaced by the query result in the uncaptured branch; the captured
        ' branch never reads it.
        Dim Dt As New DataTable

        Try

            Dim dr As DataRow

            With mCONCEPTOS

                Dim total As Double = 0
                Dim cuartos As Integer = 0

                ' Total is reset first, so a query that returns Nothing leaves the concept at 0
                ' instead of at a stale amount.
                .Item("04").Total = 0

                If .Item("04").Capturado Then
                    ' The captured room count is priced at the global rate gPARAMS02.CuartosExtras
                    ' and Cap2 is added as an extra amount; for example, 3 rooms at 150 plus 50
                    ' give 500.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' The cost is computed elsewhere from the company key, the worker key, the
                    ' period dates, the same rate and the form key; only the first row of the
                    ' result is used.
                    Dt = CLS_CALCULO.CalculoCuartosExtras(
                        mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, _
                        mPERIODO.FechaInicial, mPERIODO.FechaFinal, _
                        gPARAMS02.CuartosExtras, _
                        gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If Not (Dt Is Nothing) Then
                        If Dt.Rows.Count > 0 Then
                            dr = Dt.Rows(0)
                            ' A DBNull in COSTO_TOTAL or TOTAL_CUARTOS becomes 0.
                            total = IIf(Not IsDBNull(dr("COSTO_TOTAL")), dr("COSTO_TOTAL"), 0)
                            cuartos = IIf(Not IsDBNull(dr("TOTAL_CUARTOS")), dr("TOTAL_CUARTOS"), 0)
                        End If
                        ' An empty result table still writes 0 to both Cap1 and Total; a result of
                        ' Nothing leaves Cap1 unchanged.
                        .Item("04").Cap1 = cuartos
                        .Item("04").Total = total
                    End If
                End If


                ' The room amount is added to PGR1 in both branches, even when it is 0.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
#End Region
#End Region

End Class
