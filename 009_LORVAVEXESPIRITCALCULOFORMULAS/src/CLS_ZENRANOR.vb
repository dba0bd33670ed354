' Computes payroll concept amounts for one worker in one period, with each Public Function
' handling one key of the concept collection. When a concept's Capturado flag is set, its method
' reads the captured values Cap1 to Cap3; otherwise it derives them from companion day-count
' concepts such as DVIG, SEPD, DPEND or the DIAS entries. Every method then writes Total, sets
' Exento to zero and sets Gravado to Total minus Exento in the same collection. State is shared
' only through that collection and the global gPARAMS02. Order matters: p_01 assigns DNOM before
' p_02 adds to it, and p_01 and p_03 through p_08 only ever add to PGR1, so each should run once
' per calculation. Errors are caught inside each method and shown in a message box instead of
' propagating to the caller.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Partial Public Class CLS_ZENRANOR
    Implements I_FORMULARIO
    Private OPERACION As String

    ''' <summary>
    ''' Computes concept 01 as days times daily wage and adds it to PGR1. When captured, Cap1 is a
    ''' day count that also overwrites DNOM.Total, Cap2 is a ready amount, and with neither set the
    ''' concept pays zero. When not captured, the days come from DVIG.Total, and the amount is split
    ''' between two wages if MovimientoEnPeriodoActual reports a movement between the period's
    ''' initial and final dates.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim dMONTO_NUEVO As Double, dMONTO_ANTES As Double, iORDEN As Integer
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to, so p_02 must run after this
                            ' method or the seventh-day days it adds to DNOM are overwritten.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Cap1 is overwritten with the DVIG days so the concept records the days
                        ' it paid, the same field that holds captured days in the other branch.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            ' iORDEN is fixed at zero, so the subtractions below leave
                            ' DiasMovimiento unchanged.
                            iORDEN = 0
                            ' Days from the movement on are paid at SueldoDiario and the remaining
                            ' DVIG days at SalarioAnterior. With DVIG 15, DiasMovimiento 5,
                            ' SueldoDiario 400 and SalarioAnterior 350: 5 × 400 = 2000 plus 10 ×
                            ' 350 = 3500, for a Total of 5500. A DiasMovimiento above DVIG would
                            ' give negative days at the old wage.
                            dMONTO_NUEVO = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - iORDEN)
                            dMONTO_ANTES = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - iORDEN))
                            .Item("01").Total = dMONTO_NUEVO + dMONTO_ANTES
                        Else
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If
                    ' Exento is always zero here, so Gravado ends equal to Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is only added to, never reset in this method; running it twice for the
                    ' same worker counts the amount twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch excepcion As Exception
            ' Any failure shows the method name and message and then returns normally, so later
            ' concepts still run with 01 possibly half updated.
            MessageBox.Show("p_01_SUELDO_ : " & excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 02 as days times SueldoDiario. Captured Cap1 days are added to DNOM and
    ''' written to SEPD, while Cap2 or Cap3, checked in that order, are taken as amounts. When not
    ''' captured, the days come from SEPD: its Cap1 when gPARAMS02.PagoVigencia is "NO", otherwise
    ''' its Total. This concept is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is added to rather than assigned, which keeps the days p_01 stored
                        ' there; this is why p_01 must run first.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD.Total is replaced by the captured days, so later readers of SEPD
                        ' see the captured figure.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' For example, with PagoVigencia other than "NO", a SEPD Total of 2 and a
                    ' SueldoDiario of 300, Total becomes 600.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' These lines name mCONCEPTOS.Item("02") in full; it is the same object the With
                ' block refers to.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_02_SeptimoDia : " & excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns the days held in DIASF into a negative amount for concept 02A. Captured Cap1 days are
    ''' stored in DIASF first, Cap2 or Cap3 are taken as amounts, and uncaptured runs read the days
    ''' back from DIASF.Total. The deduction methods that follow repeat this pattern, each with its
    ''' own day concept.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Multiplying by -1 makes this a deduction: Cap1 of 2 with a SueldoDiario
                        ' of 300 gives a Total of -600 and a Gravado of -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        ' Cap2 and Cap3 are copied as entered, without the sign change applied to
                        ' Cap1, so their own sign decides the direction.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' A DIASF.Total of zero gives a Total of zero; fractional days are multiplied
                    ' as they are.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_02A pattern with DINCAP as the day concept. Cap1 days go to DINCAP and give a
    ''' negative Total, Cap2 or Cap3 are copied as amounts, and uncaptured runs reuse DINCAP.Total.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        ' For example, 3 days at a SueldoDiario of 250 give -750.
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
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_02B_IncapEG : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_02A pattern with DIASM as the day concept. Captured Cap1 days are stored in
    ''' DIASM and deducted at SueldoDiario, Cap2 or Cap3 are taken as amounts, and uncaptured runs
    ''' deduct DIASM.Total days.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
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
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_02A pattern with DIAST as the day concept. Captured Cap1 days are stored in
    ''' DIAST and deducted at SueldoDiario, Cap2 or Cap3 are taken as amounts, and uncaptured runs
    ''' deduct DIAST.Total days.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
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
        Catch excepcion As Exception
            MessageBox.Show("p_02D_IncapRT : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_02A pattern with DIASO as the day concept. Captured Cap1 days are stored in
    ''' DIASO and deducted at SueldoDiario, Cap2 or Cap3 are taken as amounts, and uncaptured runs
    ''' deduct DIASO.Total days.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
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
        Catch excepcion As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_02A pattern with DIASP as the day concept. Captured Cap1 days are stored in
    ''' DIASP and deducted at SueldoDiario, Cap2 or Cap3 are taken as amounts, and uncaptured runs
    ''' deduct DIASP.Total days.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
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
        Catch excepcion As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_02A pattern with DIASR as the day concept. Cap1 is treated as whole or
    ''' fractional days at SueldoDiario, Cap2 or Cap3 as amounts, and uncaptured runs deduct
    ''' DIASR.Total days.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        ' For example, Cap1 of 0.5 at a SueldoDiario of 300 gives -150.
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
        Catch excepcion As Exception
            MessageBox.Show("p_02G_Retardos : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_02A pattern with DIASS as the day concept. Captured Cap1 days are stored in
    ''' DIASS and deducted at SueldoDiario, Cap2 or Cap3 are taken as amounts, and uncaptured runs
    ''' deduct DIASS.Total days.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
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
        Catch excepcion As Exception
            MessageBox.Show("p_02H_Suspendido : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other 02 letter methods here except 02P, the days in DIASC are paid rather than
    ''' deducted: Total is a positive count of days times SueldoDiario. Cap2 or Cap3 are taken as
    ''' amounts, in that order.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Captured days are stored in DIASC and paid, as c_DVIG leaves them out.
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
                    ' For example, 4 days in DIASC at a SueldoDiario of 300 give 1200.
                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is taken directly as the amount, not as days, and Cap2 and Cap3 are not
    ''' consulted. Only the uncaptured path multiplies, using the days in DPXP, and the result is
    ''' positive.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' For example, a captured Cap1 of 1500 pays 1500, while DPXP at 5 days and
                        ' 300 per day would pay the same 1500 on the other path.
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
        Catch excepcion As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the p_02A pattern with DIASX as the day concept. Captured Cap1 days are stored in
    ''' DIASX and deducted at SueldoDiario, Cap2 or Cap3 are taken as amounts, and uncaptured runs
    ''' deduct DIASX.Total days.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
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
        Catch excepcion As Exception
            MessageBox.Show("p_02J_DescansoXVac : " + excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero value among Cap1, Cap2 and Cap3 as the amount, without checking
    ''' Capturado. When all three are zero, Total is not reset and keeps whatever value it already
    ''' had, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 is updated before Exento and Gravado are set; the order does not change the
                ' sum, since only Total is read.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is multiplied by gPARAMS02.CuartosExtras and Cap2 is added as an amount.
    ''' For example, Cap1 of 3, CuartosExtras of 50 and Cap2 of 20 give 170.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If

                    ' When Cap1 is zero, Total is not reset first, so Cap2 is added to whatever
                    ' Total already held.
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' When not captured, Total is left untouched but is still added to PGR1.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 05 from a count of pending days held in DPEND. That count is either
    ''' captured in DPEND.Cap1 or derived from a movement that fell in the previous period. The days
    ''' are copied to 05.Cap1 and paid at SueldoDiario, and the result is added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' DPEND is cleared on every run, so days from an earlier calculation do not remain
                ' when neither branch below applies.
                .Item("DPEND").Total = 0

                ' When captured with Cap1 of zero, DPEND stays at zero and concept 05 is left as
                ' it was.
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then
                    ' Reached only when DPEND is not captured, PercPeriodoAnt is 0, the last
                    ' movement is "A" or "R", and that movement falls within the previous period's
                    ' dates. The pending days are the calendar days from that movement to this
                    ' period's FechaInicial: a movement 6 days earlier gives 6, and at a
                    ' SueldoDiario of 300 concept 05 pays 1800.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
                ' The Total of 05 is added to PGR1 whether or not it was recomputed in this run.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero value among Cap1, Cap2 and Cap3 as the amount, without checking
    ''' Capturado. When all three are zero, Total keeps its prior value, and that value is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 days are multiplied by SueldoDiario and Cap2 is added as an amount: 2
    ''' days at 300 plus 50 give 650. When not captured, Total keeps its prior value and is still
    ''' added to PGR1.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2
                End If
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch excepcion As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & excepcion.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is paid at double SueldoDiario and Cap2 is added as an amount: 1.5 at a
    ''' SueldoDiario of 300 gives 900, plus Cap2. When not captured, Total is left as it was and is
    ''' still added to PGR1.
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2
                End If
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch excepcion As Exception
            ' As in every method here, a failure shows the method name and message and lets the
            ' remaining concepts continue.
            MessageBox.Show("p_08_DescDespensa_() : " & excepcion.Message)
        End Try
    End Function

End Class
