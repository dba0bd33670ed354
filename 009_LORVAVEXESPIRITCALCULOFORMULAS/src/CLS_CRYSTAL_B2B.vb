' Computes pay concepts for one worker in a payroll run. Each method reads and writes entries of
' the shared concepts collection, keyed by code. When a concept is marked Capturado, Cap1 holds
' days that are multiplied by SueldoDiario, or Cap2/Cap3 hold a fixed amount. Otherwise the day
' count is taken from another concept's Total, which must already be filled in. The earnings
' methods add their Total into PGR1, and most absence concepts produce negative totals.
' p_01_Sueldo must run before p_02_SeptimoDia because the first assigns DNOM and the second adds
' to it. Errors are shown in a message box and swallowed, so concepts can be left partly updated.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Produces the salary Total for concept 01 and adds it into PGR1. Because the function has no
    ''' return type and no Return, it always returns Nothing under Option Strict Off. Inside the
    ''' nested With blocks, a leading dot refers to mPERIODO.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        ' A captured Cap1 is a day count: DNOM.Total is overwritten with it, and
                        ' Total = SueldoDiario × days. For example, 7 days × 300 = 2100. A
                        ' non-zero Cap2 is taken as a ready amount and leaves DNOM untouched.
                        If mCONCEPTOS("01").Capturado Then
                            If mCONCEPTOS("01").Cap1 <> 0 Then
                                mCONCEPTOS("DNOM").Total = mCONCEPTOS("01").Cap1
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                            ElseIf mCONCEPTOS("01").Cap2 <> 0 Then
                                mCONCEPTOS("01").Total = mCONCEPTOS("01").Cap2
                            Else
                                mCONCEPTOS("01").Total = 0
                            End If

                        ElseIf mCONCEPTOS("DVIG").Capturado Then
                            mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total
                            mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1
                        Else
                            ' Cap1 is copied from DVIG here too, but it only affects Total in the
                            ' Else branch below. The vigencia path ignores it.
                            mCONCEPTOS("01").Cap1 = mCONCEPTOS("DVIG").Total

                            ' The kardex is loaded before the validation call, which runs on this
                            ' worker's data.
                            mTRABAJADOR.LoadKardexBasico()

                            ' The And operator does not short-circuit, so
                            ' GetValidaSueldosVigenciaMovimiento runs even when modo is not "N".
                            ' Only mode "N" with a True result takes the vigencia path. TipoNomina
                            ' is read from the period, which is the innermost With.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, .TipoNomina.ToString.Trim) And modo = "N" Then

                                ' The worker is passed to its own method, and the result is read
                                ' back from vig_sueldo_diario. That value becomes Total as is,
                                ' with no multiplication by Cap1.
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, .TipoNomina.ToString.Trim)
                                mCONCEPTOS("01").Total = mTRABAJADOR.vig_sueldo_diario

                            Else

                                ' This is the fallback for every other mode or a failed
                                ' validation: days from DVIG × SueldoDiario.
                                mCONCEPTOS("01").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("01").Cap1

                            End If

                        End If

                        ' With Exento fixed at 0, Gravado always equals Total, so the whole salary
                        ' counts as taxable.
                        mCONCEPTOS("01").Exento = 0
                        mCONCEPTOS("01").Gravado = mCONCEPTOS("01").Total - mCONCEPTOS("01").Exento
                        ' PGR1 only ever grows. Running this method twice in the same run would
                        ' add the salary twice.
                        With mCONCEPTOS("PGR1")
                            .Total = .Total + mCONCEPTOS("01").Total
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the Total for concept 01A and adds it into PGR1. The concept is either a captured
    ''' amount or the worker's monthly salary.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Here Cap1 is an amount, not days, so no daily wage is applied.
                    If mCONCEPTOS("01A").Capturado Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1
                    Else
                        ' Without a capture, the full SueldoMensual is paid, whatever the period
                        ' length.
                        mCONCEPTOS("01A").Total = .SueldoMensual
                    End If
                    With mCONCEPTOS("PGR1")
                        .Total = .Total + mCONCEPTOS("01A").Total
                    End With
                    mCONCEPTOS("01A").Exento = 0
                    mCONCEPTOS("01A").Gravado = mCONCEPTOS("01A").Total - mCONCEPTOS("01A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds concept 01B into PGR1 and marks it fully taxable. Total is set only when the concept is
    ''' captured.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' When the concept is not captured, Total keeps whatever value it already had, and
                ' that value is still added to PGR1 below.
                If mCONCEPTOS("01B").Capturado Then
                    mCONCEPTOS("01B").Total = mCONCEPTOS("01B").Cap1
                End If
                With mCONCEPTOS("PGR1")
                    .Total = .Total + mCONCEPTOS("01B").Total
                End With
                mCONCEPTOS("01B").Exento = 0
                mCONCEPTOS("01B").Gravado = mCONCEPTOS("01B").Total - mCONCEPTOS("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the amount for concept 02 from days × SueldoDiario. Unlike the salary methods, this
    ''' one does not add its Total into PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    ' For captured days, DNOM accumulates them onto the value p_01_Sueldo
                    ' assigned, and SEPD.Total is overwritten with them. For example, DNOM of 6
                    ' plus Cap1 of 1 gives 7.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        With mCONCEPTOS("DNOM")
                            .Total = .Total + mCONCEPTOS("02").Cap1
                        End With
                        With mCONCEPTOS("SEPD")
                            .Total = mCONCEPTOS("02").Cap1
                        End With
                    ' Cap2 and then Cap3 are taken as fixed amounts, checked in that order.
                    ' Neither updates DNOM or SEPD.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The global PagoVigencia parameter chooses the day source: SEPD.Cap1 when it
                    ' is exactly "NO", and SEPD.Total for any other value.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    ' The chosen days are stored in Cap1, so later readers see the days that were
                    ' actually used.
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
    ''' Turns days in DIASF into a negative amount for concept 02A. When captured, it also writes
    ''' the captured days back into DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02A")
                If .Capturado Then
                    ' Captured days are written back to DIASF and charged negatively. For example,
                    ' 2 days × 300 gives -600.
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ' Cap2 and Cap3 are stored as entered, with no sign flip. A deduction entered
                    ' this way must already be negative.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, DIASF supplies the days. Both branches of the 15-day test
                    ' compute -(DIASF × SueldoDiario), so the result is the same on either side of
                    ' 15.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    End If

                End If
                ' Gravado equals Total, so it carries the same negative sign.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 02A, but with DINCAP as the day store. Captured days go into
    ''' DINCAP, and uncaptured runs read days from it.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        ' Days are multiplied by -1 to make the amount a deduction. For example, 3
                        ' × 250 gives -750.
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
                    ' If DINCAP is 0, the result is 0.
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
    ''' Follows the same pattern as 02A, with DIASM holding the days. Day-based amounts are
    ''' negative, while Cap2/Cap3 amounts keep the sign they were entered with.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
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
                    ' The days read from DIASM are copied into Cap1 so the concept records the
                    ' count it was charged for.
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
    ''' Follows the same pattern as 02A, with DIAST holding the days. A captured Cap1 overwrites
    ''' DIAST.Total.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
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
                    ' For example, DIAST of 4 × 200 gives -800.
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
    ''' Follows the same pattern as 02A, with DIASO holding the days. A non-zero Cap1 takes priority
    ''' over Cap2 and Cap3.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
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
                    ' A DIASO of 0 yields a 0 total.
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
    ''' Follows the same pattern as 02A, with DIASP holding the days. A captured day count is
    ''' charged as a negative amount.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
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
                    ' For example, DIASP of 1 × 300 gives -300.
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
    ''' Follows the same pattern as 02A, with DIASR holding the count. DIASR is multiplied by the
    ''' full SueldoDiario.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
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
                    ' The count in DIASR is treated as whole days of wage.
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
    ''' Follows the same pattern as 02A, with DIASS holding the days. Captured days overwrite DIASS
    ''' before the amount is computed.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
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
                    ' For example, DIASS of 2 × 300 gives -600.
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
    ''' Uses DIASC as the day store, like 02A, but the amount stays positive. These days are paid
    ''' rather than deducted.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        ' There is no -1 factor here. For example, 2 days × 300 gives +600.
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
                    ' The uncaptured path is also positive: DIASC × SueldoDiario.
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
    ''' Computes concept 02P. A captured Cap1 is a ready amount, not days. Without a capture, the
    ''' days come from DPXP.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Cap2 and Cap3 are ignored in this method. A captured concept with Cap1
                        ' of 0 ends with a Total of 0.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    ' This is positive: DPXP days × SueldoDiario. For example, 5 × 300 gives 1500.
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
    ''' Follows the same pattern as 02A, with DIASX holding the days. The result is negative,
    ''' offsetting pay for those days.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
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
                    ' For example, DIASX of 6 × 300 gives -1800.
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
    ''' Takes the commission amount from the first non-zero of Cap1, Cap2 and Cap3, then adds it
    ''' into PGR1. It does not check Capturado.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("03").Cap1 <> 0 Then
                    mCONCEPTOS("03").Total = mCONCEPTOS("03").Cap1
                ElseIf mCONCEPTOS("03").Cap2 <> 0 Then
                    mCONCEPTOS("03").Total = mCONCEPTOS("03").Cap2
                ElseIf mCONCEPTOS("03").Cap3 <> 0 Then
                    mCONCEPTOS("03").Total = mCONCEPTOS("03").Cap3
                End If

                With mCONCEPTOS("PGR1")
                    .Total = .Total + mCONCEPTOS("03").Total
                End With
                mCONCEPTOS("03").Exento = 0
                mCONCEPTOS("03").Gravado = mCONCEPTOS("03").Total - mCONCEPTOS("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 04 either from captured counts or from CLS_CALCULO.CalculoCuartosExtras,
    ''' then adds it into PGR1. The gPARAMS02.CuartosExtras parameter is the unit price in the
    ''' captured formula and is also passed to the query.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim _DT_Incidencias As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim _Row_Resultado As DataRow
                        Dim _CostoTotal As Double = 0
                        Dim _CuartosExtras As Integer = 0
                        ' Total is reset first, so any earlier value does not leak into this run.
                        ' This is unlike 01B and 03.
                        mCONCEPTOS("04").Total = 0
                        If mCONCEPTOS("04").Capturado Then
                            ' Captured count × unit price, plus Cap2 as an extra amount. For
                            ' example, 3 × 50 + 20 gives 170.
                            mCONCEPTOS("04").Total = mCONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                            With mCONCEPTOS("04")
                                .Total = .Total + mCONCEPTOS("04").Cap2
                            End With
                        Else
                            ' The lookup is scoped by company, worker, the period's
                            ' FechaInicial–FechaFinal range, the unit price and the upper-cased
                            ' form key.
                            _DT_Incidencias = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, .FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            ' If the lookup returns Nothing, Cap1 is left untouched and Total
                            ' stays at the 0 set above.
                            If _DT_Incidencias IsNot Nothing Then
                                If _DT_Incidencias.Rows.Count > 0 Then
                                    ' Only the first row is read. Any further rows are ignored.
                                    _Row_Resultado = _DT_Incidencias.Rows.Item(0)
                                    ' A DBNull in either column becomes 0. Under Option Strict
                                    ' Off, TOTAL_CUARTOS is implicitly converted to Integer.
                                    _CostoTotal = IIf(Not IsDBNull(_Row_Resultado("COSTO_TOTAL")), _Row_Resultado("COSTO_TOTAL"), 0)
                                    _CuartosExtras = IIf(Not IsDBNull(_Row_Resultado("TOTAL_CUARTOS")), _Row_Resultado("TOTAL_CUARTOS"), 0)
                                End If
                                ' An empty table still reaches these lines, so Cap1 and Total are
                                ' both set to 0.
                                mCONCEPTOS("04").Cap1 = _CuartosExtras
                                mCONCEPTOS("04").Total = _CostoTotal
                            End If
                        End If

                        With mCONCEPTOS("PGR1")
                            .Total = .Total + mCONCEPTOS("04").Total
                        End With
                        ' As in the other earnings, Exento is 0 and the full amount is taxable.
                        mCONCEPTOS("04").Exento = 0
                        mCONCEPTOS("04").Gravado = mCONCEPTOS("04").Total - mCONCEPTOS("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
