' Computes one worker's payroll concepts for a period. Each function reads and writes entries of
' the shared concepts collection, keyed by codes such as "01", "02A" or "DNOM", and leaves its
' result in that entry's Total, Exento and Gravado rather than in its return value. Most functions
' follow one pattern. A captured Cap1 is a day count that is multiplied by SueldoDiario and also
' copied into a companion counter entry. A captured Cap2 is a direct amount. Without a capture,
' the day count is read back from that counter entry, so counters such as DVIG, SEPD, DIASF or
' DINCAP must already hold their values when a non-captured concept is calculated.
Option Strict Off
Imports System.Windows.Forms

Partial Public Class CLS_SOLBENO
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Resolves concept "01" from either a capture or the days in DVIG. With a captured Cap1 of 7
    ''' and SueldoDiario 300, Total becomes 2100 and DNOM.Total becomes 7. The local variables point
    ''' at the same objects the caller passed in, so every assignment updates the caller's
    ''' collection.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        '00) SUELDO
        Dim TRABAJADOR As CLS_TRABAJADORc =                 mTRABAJADOR
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS =         mCONCEPTOS
        Dim PERIODO As CLS_PERIODO =                        mPERIODO

        Try
            If CONCEPTOS.Item("01").Capturado = True Then
                If CONCEPTOS.Item("01").Cap1 <> 0 Then
                    ' This assigns DNOM.Total outright, while p_02_SeptimoDia adds to it with +=.
                    ' When both concepts are captured, this function must run first, or the days
                    ' added by "02" are overwritten.
                    CONCEPTOS.Item("DNOM").Total = CONCEPTOS.Item("01").Cap1
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                ElseIf CONCEPTOS.Item("01").Cap2 <> 0 Then
                    ' Cap2 is taken as a ready amount and is not multiplied by the daily salary.
                    ' DNOM is left unchanged on this branch.
                    CONCEPTOS.Item("01").Total = CONCEPTOS.Item("01").Cap2
                Else
                    CONCEPTOS.Item("01").Total = 0
                End If
            Else
                ' With no capture of its own, the day count comes from DVIG.Total. This happens
                ' whether or not DVIG itself was captured; only the way Total is priced differs.
                If CONCEPTOS.Item("DVIG").Capturado = True Then
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total
                    CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                Else
                    CONCEPTOS.Item("01").Cap1 = CONCEPTOS.Item("DVIG").Total

                    ' The kardex is loaded before the validation below, which queries this
                    ' worker's salary movements.
                    TRABAJADOR.LoadKardexBasico()

                    ' VB's And does not short-circuit. GetValidaSueldosVigenciaMovimiento is
                    ' called even when modo is not "N", and only the combined result selects the
                    ' branch.
                    If TRABAJADOR.GetValidaSueldosVigenciaMovimiento(TRABAJADOR.ClaveCompania.Trim, PERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                        TRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(TRABAJADOR, PERIODO.TipoNomina.ToString.Trim)
                        ' On this branch Total is the amount the worker object computed in
                        ' vig_sueldo_diario. It is not recomputed from Cap1, so a mid-period
                        ' salary change can be priced in place of the flat days × SueldoDiario
                        ' product.
                        CONCEPTOS.Item("01").Total = TRABAJADOR.vig_sueldo_diario
                    Else
                        CONCEPTOS.Item("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS.Item("01").Cap1
                    End If

                End If
            End If
            ' Exento is fixed at zero, so Gravado equals Total in every branch.
            CONCEPTOS.Item("01").Exento = 0
            CONCEPTOS.Item("01").Gravado = CONCEPTOS.Item("01").Total - CONCEPTOS.Item("01").Exento
        Catch ex As Exception
            ' Any error, including a missing concept key, is only shown in a message box. The
            ' function then returns normally, and entries written before the error keep their new
            ' values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "02" from captured days, a captured amount or the day count stored in SEPD.
    ''' Captured days are priced at SueldoDiario and also pushed into DNOM and SEPD.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' '02) SEPTIMO DIA'
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' This adds to DNOM.Total instead of assigning it, so the sum depends on
                        ' p_01_Sueldo having set DNOM earlier in the same run.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total is overwritten with the captured days, so any later reader of
                        ' SEPD sees the captured count.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' This is an exact string comparison. Only "NO" takes SEPD.Cap1; any other
                    ' value, including an empty or lower-case one, takes SEPD.Total.
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' On the non-captured path Total is always days × SueldoDiario. For example, 1
                    ' day at 300 gives 300.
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
    ''' Computes deduction "02A" paired with the DIASF counter. Captured days give a negative Total,
    ''' for example 2 days × 300 × -1 = -600, and they are also written to DIASF.Total. Without a
    ''' capture, DIASF.Total supplies the days. Either way the result is a reduction in pay.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' This forces a captured amount to be negative. A Cap2 of 150 becomes -150,
                    ' while a Cap2 of -150 is kept as entered. A total of zero stays zero.
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    ' Cap1 mirrors the counter, so the stored entry shows the same days that
                    ' produced Total.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                ' Gravado is negative here because Total is negative and Exento is zero.
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same negative-days pattern as p_02A_FaltaInjust, using DINCAP as the counter
    ''' entry for "02B".
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' A positive captured amount is turned negative, as in "02A".
                    If .Total > 0 Then .Total = .Total * -1
                Else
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
    ''' Follows the same negative-days pattern, using DIASM as the counter entry for "02C".
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then .Total = .Total * -1
                Else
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
    ''' Follows the same negative-days pattern, using DIAST as the counter entry for "02D".
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then .Total = .Total * -1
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
    ''' Follows the same negative-days pattern, using DIASO as the counter entry for "02E".
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then .Total = .Total * -1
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
    ''' Follows the same negative-days pattern, using DIASP as the counter entry for "02F".
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then .Total = .Total * -1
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

    ''' <summary>
    ''' Follows the same negative-days pattern, using DIASR as the counter entry for "02G". Here
    ''' Cap1 is a count multiplied by the full SueldoDiario.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then .Total = .Total * -1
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

    ''' <summary>
    ''' Computes "02H" with DIASS as its counter. Captured or counted days give a negative Total.
    ''' Unlike the other deductions, a third capture field is checked after Cap2, and there is no
    ''' sign flip afterwards, so a Cap2 or Cap3 amount is stored with whatever sign was entered.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ' Cap3 is consulted only when both Cap1 and Cap2 are zero.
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
    ''' Paid leave, with DIASC as the day counter. c_DVIG takes these days out of the days in
    ''' force, so they are paid here as an earning, captured or not.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        ' This has no -1 factor, so captured days give a positive amount. For
                        ' example, 3 days × 300 = 900.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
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
    ''' Computes "02P" as a positive amount, with DPXP as its day counter. Captured days are written
    ''' to DPXP.Total and priced at SueldoDiario. Without a capture, DPXP.Total supplies the days.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        ' The total is positive, matching "02I" rather than the deductions above.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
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

    ''' <summary>
    ''' Concept "03" is amount-only: a captured Cap1 becomes Total unchanged.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '03) COMISIONES'
        Try
            With mCONCEPTOS
                ' Without a capture, Total is not reset here. Whatever value the entry already
                ' holds is kept and becomes Gravado below.
                If .Item("03").Capturado = True Then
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
    ''' Computes "04" either from a captured count or amount, or by asking CLS_CALCULO for the
    ''' period's total count and cost. The unit price is gPARAMS02.CuartosExtras, and the company
    ''' and worker keys are trimmed before the query.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '04)CUARTOS EXTRAS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim PERIODO As CLS_PERIODO

        Dim tablaDatos As New DataTable
        Dim rowCuartosExtras As DataRow
        Dim costoTotal As Double = 0
        Dim ogCuartosExtras As Integer = 0

        Try
            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO

            ' Total is cleared first, so every path that writes nothing, such as a query returning
            ' Nothing, ends with zero.
            CONCEPTOS("04").Total = 0

            If CONCEPTOS("04").Capturado = True Then

                If CONCEPTOS("04").Cap1 <> 0 Then
                    ' Captured Cap1 is a count priced at the configured unit value. For example, 3
                    ' × 250 = 750.
                    CONCEPTOS("04").Total = CONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                ElseIf CONCEPTOS("04").Cap2 <> 0 Then
                    CONCEPTOS("04").Total = CONCEPTOS("04").Cap2
                Else
                    CONCEPTOS("04").Total = 0
                End If

            Else
                ' The query receives the period's start and end dates plus the same unit price,
                ' and its first row is expected to hold COSTO_TOTAL and TOTAL_CUARTOS.
                tablaDatos = CLS_CALCULO.CalculoCuartosExtras(TRABAJADOR.ClaveCompania.Trim, TRABAJADOR.Clave.Trim, PERIODO.FechaInicial, PERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                If tablaDatos IsNot Nothing Then

                    If tablaDatos.Rows.Count > 0 Then
                        rowCuartosExtras = tablaDatos.Rows(0)
                        ' A DBNull column falls back to 0. Under Option Strict Off, the Object
                        ' returned by IIf is converted implicitly to Double here and to Integer on
                        ' the next line.
                        costoTotal = IIf(Not IsDBNull(rowCuartosExtras("COSTO_TOTAL")), rowCuartosExtras("COSTO_TOTAL"), 0)
                        ogCuartosExtras = IIf(Not IsDBNull(rowCuartosExtras("TOTAL_CUARTOS")), rowCuartosExtras("TOTAL_CUARTOS"), 0)
                    End If

                    ' If the table came back with no rows, the zero defaults are written, so Cap1
                    ' and Total both end at 0. Only the first row is read.
                    CONCEPTOS("04").Cap1 = ogCuartosExtras
                    CONCEPTOS("04").Total = costoTotal
                End If

            End If

            CONCEPTOS("04").Exento = 0
            CONCEPTOS("04").Gravado = CONCEPTOS("04").Total - CONCEPTOS("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes "05" with DPEND as its day counter. Both totals are cleared first, and then exactly
    ''' one source is used: a capture on DPEND, a capture on "05", or an automatic count of days
    ''' between the worker's last movement and the start of the current period.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '05) DIAS PENDIENTES
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND takes priority. If its Cap1 is zero, both totals stay 0, and a
                ' capture on "05" is not consulted because of the ElseIf.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' A captured "05" Cap1 is a direct amount with no salary multiplication. A zero
                ' Cap1 leaves Total at 0.
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                        ' A negative difference, from a movement dated after the period start, is
                        ' clamped to zero days.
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

    ''' <summary>
    ''' Computes "06" as a fully exempt amount. A captured Cap1 becomes Total; without a capture,
    ''' the existing Total is kept as it is.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO _
                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                        , ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' Unlike the other concepts, the whole Total is recorded as Exento and Gravado is
                ' zero. For example, a Total of 500 gives Exento 500 and Gravado 0.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

End Class
