' Computes payroll concept amounts for one worker and one pay period. Each public function reads
' capture flags and captured values (Cap1, Cap2, Cap3), or day counts kept in other entries of the
' shared mCONCEPTOS collection. Where days are involved, it multiplies them by the worker's daily
' salary, then writes Total, Exento and Gravado back into that same collection. The earnings 01,
' 01A, 01B, 03 and 04 also add their Total to the PGR1 entry, and nothing here resets it, so PGR1
' is a running sum across calls. Day counters read in the uncaptured branches must already hold
' their values, and because 01 assigns DNOM while 02 adds to it, 01 must run before 02; no
' function sets a return value, and any exception is shown in a message box and swallowed.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO


    Dim OPERACION As String

#Region "POR/01 SUELDO"
    ''' <summary>
    ''' Salary for concept 01. A captured entry takes Cap1 as days paid at SueldoDiario, otherwise
    ''' Cap2 as a ready amount, otherwise zero; an uncaptured one takes its days from DVIG.Total.
    ''' Only modo "N" lets the vigencia path replace the days-times-salary product. Example:
    ''' SueldoDiario 300 and 7 days give Total 2100 and Gravado 2100, and add 2100 to PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                   , ByVal modo As String) _
                   As Object

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    ' Captured values win over anything derived from day counters, and a non-zero
                    ' Cap1 takes precedence over Cap2.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to; p_02_SeptimoDia later adds its
                            ' captured days on top, so running 02 before 01 would lose those days.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    ' With DVIG captured, its Total supplies the day count, and Cap1 is
                    ' overwritten so the entry shows the days actually used.
                    ElseIf .Item("DVIG").Capturado Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        ' Cap1 is filled with the DVIG days before the kardex check so the
                        ' fallback branch below can multiply by it.
                        .Item("01").Cap1 = .Item("DVIG").Total

                        mTRABAJADOR.LoadKardexBasico()
                        ' VB's And does not short-circuit, so GetValidaSueldosVigenciaMovimiento
                        ' is called on this path even when modo is not "N"; only when both are
                        ' true is the vigencia amount used.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                            ' On this path the total is read from vig_sueldo_diario right after
                            ' MovimientoEnPeriodoActualVigenciasSueldoDiario is called, instead of
                            ' multiplying Cap1 by SueldoDiario, so Cap1 and Total need not agree.
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If

                    End If


                    ' The whole salary is treated as taxable: with Exento forced to zero, Gravado
                    ' equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is accumulated with +=, so whatever value it held before this call
                    ' carries over.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

        Catch ex As Exception
            ' The error is reported to the user and not rethrown; assignments already made to the
            ' collection stay in place, and the caller gets the same Nothing result as on success.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function
#End Region
#Region "POR/01-A Honorarios"
    ''' <summary>
    ''' Fee concept 01A. A captured Cap1 is taken as the amount itself; otherwise the worker's full
    ''' SueldoMensual is paid for the period, with no proration by days.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                   As Object

        Try

            With mCONCEPTOS
                If .Item("01A").Capturado = True Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                End If

                ' PGR1 receives the total before Exento and Gravado are set; the order has no
                ' effect because Exento is always zero here.
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function
#End Region
#Region "POR/01-B Honorarios Asimilables"
    ''' <summary>
    ''' Concept 01B: only a captured Cap1 sets Total. When the entry is not captured, Total keeps
    ''' whatever value it already had, and that value is still added to PGR1 and reported as fully
    ''' taxable.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                   As Object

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
#End Region
#Region "POR/02 SEPTIMO DIA"
    ''' <summary>
    ''' Seventh-day pay, concept 02. A captured Cap1 is a number of days at SueldoDiario and is also
    ''' recorded into DNOM and SEPD; Cap2 or Cap3 is a direct amount. Uncaptured, the days come from
    ''' SEPD, using Cap1 or Total according to gPARAMS02.PagoVigencia. Unlike 01, this Total is not
    ''' added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                   As Object

        Try

            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM accumulates here with += on top of the value p_01_Sueldo assigned,
                        ' which is why 01 has to run first.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total is overwritten with the captured days, so later readers see
                        ' the days actually paid.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ' Cap2 and then Cap3 are taken as final amounts, not days; the first non-zero
                    ' one wins, and all three zero give a Total of zero.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' PagoVigencia "NO" reads SEPD.Cap1, and any other value reads SEPD.Total.
                    ' Example: SEPD.Total 1 with SueldoDiario 300 gives Cap1 1 and Total 300.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' These lines name the same "02" entry as the With block; the concept is fully
                ' taxable.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function
#End Region
#Region "POR/02-A Falta Injustificada"
    ''' <summary>
    ''' Unjustified absence, concept 02A, a deduction. A captured Cap1 counts days and is copied to
    ''' DIASF, and Total is those days at SueldoDiario times -1. Cap2 and Cap3 are stored as given
    ''' with no sign change, so their sign is whatever was captured.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                       , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                       As Object

        Try

            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: Cap1 2 with SueldoDiario 300 gives Total -600, and later
                        ' Gravado -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Uncaptured, DIASF supplies the days and is mirrored into Cap1 so the entry
                    ' shows the days deducted.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    ' Both outcomes of the 15-day test compute the same negative amount, so only
                    ' the count of days determines Total.
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                ' With Exento at zero, Gravado carries the same negative value as Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function
#End Region
#Region "POR/02-B Incapacidad por Enfermedad General"

    ''' <summary>
    ''' Sick-leave concept 02B uses the same scheme as 02A, with DINCAP as the day counter. Captured
    ''' days go into DINCAP and are charged at SueldoDiario with a negative sign, while a captured
    ''' Cap2 or Cap3 is kept as entered.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                   As Object

        Try

            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    ' Example: DINCAP 3 with SueldoDiario 250 gives Cap1 3 and Total -750; zero
                    ' days give a zero Total.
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

#End Region
#Region "POR/02-C Incapacidad por Gravidez"

    ''' <summary>
    ''' Concept 02C uses the 02A scheme with DIASM as the day counter. Captured days are written to
    ''' DIASM, and uncaptured runs read it back, so each day removes one SueldoDiario from the
    ''' total.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                   As Object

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
                    ' Cap1 mirrors DIASM so the entry shows the days; zero days leave Total and
                    ' Gravado at zero.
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

#End Region
#Region "POR/02-D Incapacidad por RT"

    ''' <summary>
    ''' Concept 02D uses the 02A scheme with DIAST as the day counter: each day is deducted at
    ''' SueldoDiario, and Cap2 or Cap3 are stored unchanged.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
            , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
            As Object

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

#End Region
#Region "POR/02-E Permiso por Cuidados de Enfermedad de Hijos Menores"

    ''' <summary>
    ''' Concept 02E uses the 02A scheme with DIASO as the day counter: captured days are written to
    ''' DIASO, and uncaptured runs read it back and deduct one SueldoDiario per day.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                    , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                    , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                    As Object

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

#End Region
#Region "POR/02-F Permiso Sin Goce de Sueldo"

    ''' <summary>
    ''' Concept 02F uses the 02A scheme with DIASP as the day counter: days are charged at
    ''' SueldoDiario with a negative sign, and captured amounts are kept as entered.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                   As Object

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
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function
#End Region
#Region "POR/02-G  Retardos"

    ''' <summary>
    ''' Concept 02G uses the 02A scheme with DIASR as the counter; each unit in DIASR is charged a
    ''' full SueldoDiario as a deduction.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                   As Object

        Try

            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

#End Region
#Region "POR/02-H Suspensiones"

    ''' <summary>
    ''' Concept 02H uses the 02A scheme with DIASS as the day counter: captured days are stored in
    ''' DIASS, and uncaptured runs deduct DIASS days at SueldoDiario.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                         As Object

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

#End Region
#Region "POR/02-I Permiso con Goce de Sueldo"

    ''' <summary>
    ''' The captured branch follows the 02A pattern with DIASC as the day counter, but pays the
    ''' days. In both branches DIASC days are multiplied by the daily salary with no -1.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                         As Object

        ' Example: DIASC 2 with SueldoDiario 300 gives Cap1 2 and Total 600; like the other 02
        ' concepts, nothing is added to PGR1.
        Try

            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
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

#End Region
#Region "POR/02-P Paternidad"

    ''' <summary>
    ''' Paternity, concept 02P. Unlike the day-based concepts, a captured Cap1 is the amount itself,
    ''' and Cap2 and Cap3 are ignored. Uncaptured, DPXP days are paid at SueldoDiario with a
    ''' positive sign; DPXP is only read here, never written.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                         As Object

        Try

            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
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

#End Region
#Region "POR/02-J Descanso por Vacaciones"

    ''' <summary>
    ''' Concept 02J uses the 02A scheme with DIASX as the day counter: captured days are written to
    ''' DIASX, and the days are deducted at SueldoDiario in both branches.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                         As Object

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
#End Region
#Region "POR/03 COMISIONES"
    ''' <summary>
    ''' Commission, concept 03, taken from captured values without checking Capturado: the first
    ''' non-zero of Cap1, Cap2 and Cap3 becomes Total. If all three are zero, Total is left
    ''' unchanged, and that previous value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                   , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                   As Object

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
#End Region
#Region "POR/04 CUARTOS EXTRAS"

    ''' <summary>
    ''' Concept 04. Captured: Cap1 units at the rate gPARAMS02.CuartosExtras, plus Cap2 as an extra
    ''' amount; for example, Cap1 3, rate 50 and Cap2 20 give 170. Uncaptured:
    ''' CLS_CALCULO.CalculoCuartosExtras returns a table whose first row supplies COSTO_TOTAL as
    ''' Total and TOTAL_CUARTOS as Cap1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
           , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
           , ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
           As Object

        ' Dtmp starts as an empty table and is replaced by the calculation's result in the
        ' uncaptured branch.
        Dim Dtmp As New DataTable

        Try

            With mCONCEPTOS

                ' Total is reset first, so a Nothing result from the calculation leaves 04 at zero
                ' rather than at a stale value.
                .Item("04").Total = 0

                Dim rToRet As DataRow
                Dim DTotal As Double = 0
                Dim iCantidad As Integer = 0

                If .Item("04").Capturado = True Then
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' The lookup is scoped by trimmed company and worker keys, the period's start
                    ' and end dates, the same per-unit rate, and the form key uppercased and
                    ' trimmed.
                    Dtmp = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim())
                    ' A Nothing table skips both assignments, so Cap1 keeps its prior value while
                    ' Total stays at the zero set above.
                    If Not Dtmp Is Nothing Then
                        ' Only the first row is read; an empty table still writes Cap1 0 and Total
                        ' 0 through the local defaults.
                        If Dtmp.Rows.Count > 0 Then
                            rToRet = Dtmp.Rows(0)
                            ' DBNull columns fall back to 0; IIf evaluates both arguments and
                            ' returns Object, which is converted implicitly to Double here and to
                            ' Integer for the count.
                            DTotal = IIf(Not IsDBNull(rToRet("COSTO_TOTAL")), rToRet("COSTO_TOTAL"), 0)
                            iCantidad = IIf(Not IsDBNull(rToRet("TOTAL_CUARTOS")), rToRet("TOTAL_CUARTOS"), 0)
                        End If
                        .Item("04").Cap1 = iCantidad
                        .Item("04").Total = DTotal
                    End If
                End If
                ' The total is added to PGR1 whichever branch produced it, including a zero from
                ' an empty or missing result.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try


    End Function


#End Region


End Class
