' Computes payroll concept amounts for one worker. It reads the captured inputs (Capturado, Cap1,
' Cap2, Cap3) of concepts that mCONCEPTOS looks up by string code, and writes Total, Exento and
' Gravado back on those same concepts. Most concepts have a paired method ending in R that runs
' the same arithmetic on its own concept and its own day counter (DIASRR, DIASSR, DIASCR, DPXPR,
' DPENDR); none of these R methods touch PGR1. Day-based concepts trade values with a day-count
' concept: a captured day count is written into the counter's Total, and when nothing is captured
' the counter's Total is read back and multiplied by the worker's SueldoDiario, so the counter has
' to be filled before the method runs. Methods for 03, 04, 06, 07 and 08 add their Total into PGR1
' with +=, and errors are shown in a message box rather than rethrown.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO


    ''' <summary>
    '''    Calcula el descuento por retardos
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Captured input is tried in order: Cap1 as days, then Cap2 as hours, then Cap3 as a
        ' finished amount, and the first nonzero one wins. With SueldoDiario 400, Cap1 = 2 gives
        ' Total -800; Cap1 = 0 with Cap2 = 3 gives (400 / 8) * 3 * -1 = -150.
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02G")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    ' Writing the captured days into DIASR keeps the day counter matched to the
                    ' capture, so any later reader of DIASR sees these same days.
                    mCONCEPTOS.Item("DIASR").Total = mC.Cap1
                    mC.Total = mC.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mC.Cap2 <> 0 Then
                        ' Cap2 counts hours against an eight-hour day, so the hourly rate is
                        ' SueldoDiario / 8 and the result is negated like the day branch.
                        mC.Total = (mTRABAJADOR.SueldoDiario / 8) * mC.Cap2 * -1
                    Else
                        If mC.Cap3 <> 0 Then
                            ' Cap3 keeps the sign it was entered with, while the day and hour
                            ' branches force a negative result; a Cap3 of 500 yields +500.
                            mC.Total = mC.Cap3
                        Else
                            ' A captured concept whose three inputs are all zero ends at 0 instead
                            ' of keeping an earlier Total.
                            mC.Total = 0
                        End If
                    End If
                End If
            Else
                ' Without a capture the days come from DIASR, and Cap1 is overwritten with them so
                ' the concept shows the days used. For example, 3 days at 400 give -1200, and a
                ' zero counter gives 0.
                mC.Cap1 = mCONCEPTOS.Item("DIASR").Total
                mC.Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            ' Exento is fixed at 0, so the whole Total is taxable and Gravado equals Total.
            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            ' Any exception, including one raised by a lookup in mCONCEPTOS, is shown and
            ' swallowed; fields written before the failure keep their new values.
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''    Descuentos por retardos por recuperacion
    ''' </summary>
    Public Function p_02G_R_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same priority chain and signs as p_02G_Retardos, applied to concept 02GR with counter
        ' DIASRR, so the two calculations never share a day count.
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02GR")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASRR").Total = mC.Cap1
                    mC.Total = mC.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mC.Cap2 <> 0 Then
                        ' Hours use the same eight-hour rate: with a wage of 400 and Cap2 = 4,
                        ' Total is -200.
                        mC.Total = (mTRABAJADOR.SueldoDiario / 8) * mC.Cap2 * -1
                    Else
                        If mC.Cap3 <> 0 Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0
                        End If
                    End If
                End If
            Else
                ' The uncaptured path reads DIASRR, which must hold its days before this runs; 2
                ' days at 400 give -800.
                mC.Cap1 = mCONCEPTOS.Item("DIASRR").Total
                mC.Total = mCONCEPTOS.Item("DIASRR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_R_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''    Calcula el descuento por dias de suspension
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Unlike the retardos calculation, Cap2 here is a finished amount copied as entered rather
        ' than hours, so Cap2 = 4 gives Total 4. Only the Cap1 day branch is multiplied by the
        ' wage and negated.
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02H")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    ' The captured days are written into DIASS so that the suspension counter
                    ' matches the capture.
                    mCONCEPTOS.Item("DIASS").Total = mC.Cap1
                    mC.Total = mC.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mC.Cap2 <> 0 Then
                        mC.Total = mC.Cap2
                    Else
                        If mC.Cap3 <> 0 Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0
                        End If
                    End If
                End If
            Else
                mC.Cap1 = mCONCEPTOS.Item("DIASS").Total
                ' Uncaptured days come from DIASS and are negated: 2 days at 400 give -800.
                mC.Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paired calculation for concept 02HR with counter DIASSR, using the same branch order and
    ''' signs as p_02H_Suspendido: Cap1 days are negated, while Cap2 and Cap3 are copied.
    ''' </summary>
    Public Function p_02H_R_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02HR")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASSR").Total = mC.Cap1
                    mC.Total = mC.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mC.Cap2 <> 0 Then
                        ' As in p_02H_Suspendido, Cap2 is taken as an amount and not as hours.
                        mC.Total = mC.Cap2
                    Else
                        If mC.Cap3 <> 0 Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0
                        End If
                    End If
                End If
            Else
                mC.Cap1 = mCONCEPTOS.Item("DIASSR").Total
                ' 1 day in DIASSR at 400 gives -400.
                mC.Total = mCONCEPTOS.Item("DIASSR").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_R_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''    Calcula los dias de permiso con sueldo
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same priority chain, but the day branch is not negated, so days times wage give a
        ' positive amount: Cap1 = 2 at 400 gives 800. Cap2 and Cap3 are copied as entered.
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02I")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    ' The captured days go into DIASC, which the uncaptured branch reads on later
                    ' runs when no capture is present.
                    mCONCEPTOS.Item("DIASC").Total = mC.Cap1
                    mC.Total = mC.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mC.Cap2 <> 0 Then
                        mC.Total = mC.Cap2
                    Else
                        If mC.Cap3 <> 0 Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0
                        End If
                    End If
                End If
            Else
                mC.Cap1 = mCONCEPTOS.Item("DIASC").Total
                ' Without a capture the amount is not negated: DIASC days times the daily wage,
                ' e.g. 3 days at 400 give 1200. The captured Cap1 branch above also gives 1200
                ' for the same input.
                mC.Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
            End If

            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paired calculation for concept 02IR with counter DIASCR. As in p_02I_PermisoCSueldo, the
    ''' results stay positive: Cap1 = 1 at 400 gives 400.
    ''' </summary>
    Public Function p_02I_R_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02IR")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASCR").Total = mC.Cap1
                    mC.Total = mC.Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mC.Cap2 <> 0 Then
                        mC.Total = mC.Cap2
                    Else
                        If mC.Cap3 <> 0 Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0
                        End If
                    End If
                End If
            Else
                mC.Cap1 = mCONCEPTOS.Item("DIASCR").Total
                ' The uncaptured path also stays positive: 3 days in DIASCR at 400 give 1200.
                mC.Total = mCONCEPTOS.Item("DIASCR").Total * mTRABAJADOR.SueldoDiario
            End If

            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_R_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' In the captured case Cap1 is taken as the final amount, not as days: Cap1 = 1200 gives Total
    ''' 1200 with no wage multiplication. Cap2 and Cap3 are never read in this method.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02P")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then

                    mC.Total = mC.Cap1

                Else

                    ' A capture with Cap1 at zero yields 0.
                    mC.Total = 0

                End If
            Else
                ' Only the uncaptured path uses DPXP days times wage, with a positive result: 5
                ' days at 400 give 2000. The captured branch never writes DPXP, so here the
                ' counter is only read.
                mC.Cap1 = mCONCEPTOS.Item("DPXP").Total
                mC.Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
            End If

            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paired calculation for concept 02PR with counter DPXPR, under the same rules: a captured
    ''' Cap1 is the amount, and otherwise DPXPR days are multiplied by the wage.
    ''' </summary>
    Public Function p_02P_R_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02PR")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then

                    mC.Total = mC.Cap1

                Else

                    mC.Total = 0

                End If
            Else
                mC.Cap1 = mCONCEPTOS.Item("DPXPR").Total
                ' 4 days in DPXPR at 400 give 1600.
                mC.Total = mCONCEPTOS.Item("DPXPR").Total * mTRABAJADOR.SueldoDiario
            End If

            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_R_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    '''    Calcula los DIAS DESCANSO X VACACIONES
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same shape as the suspension calculation: captured Cap1 days are negated and written
        ' into DIASX, while Cap2 and Cap3 are copied as entered.
        Try
            Dim mC As CLS_CONCEPTO = mCONCEPTOS.Item("02J")
            If mC.Capturado = True Then
                If mC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASX").Total = mC.Cap1
                    mC.Total = mC.Cap1 * mTRABAJADOR.SueldoDiario * -1
                Else
                    If mC.Cap2 <> 0 Then
                        mC.Total = mC.Cap2
                    Else
                        If mC.Cap3 <> 0 Then
                            mC.Total = mC.Cap3
                        Else
                            mC.Total = 0
                        End If
                    End If
                End If
            Else
                mC.Cap1 = mCONCEPTOS.Item("DIASX").Total
                ' Uncaptured DIASX days are negated: 4 days at 400 give -1600.
                mC.Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
            End If

            mC.Exento = 0
            mC.Gravado = mC.Total - mC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    '''   Calcula Comisiones Sueldo
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' There is no Capturado check here; the first nonzero of Cap1, Cap2 and Cap3 becomes
        ' Total. If all three are zero, Total keeps whatever value it already held, and that value
        ' is still added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' PGR1 accumulates with +=, so with PGR1 at 1000 and Total at 300 it becomes 1300.
                ' Running this twice without PGR1 being reset adds the amount twice.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero chain on concept 03R, without adding to PGR1; when all inputs are zero
    ''' the earlier Total is kept.
    ''' </summary>
    Public Function p_03_R_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03R").Cap1 <> 0 Then
                    .Item("03R").Total = .Item("03R").Cap1
                ElseIf .Item("03R").Cap2 <> 0 Then
                    .Item("03R").Total = .Item("03R").Cap2
                ElseIf .Item("03R").Cap3 <> 0 Then
                    .Item("03R").Total = .Item("03R").Cap3
                End If
                .Item("03R").Exento = 0
                .Item("03R").Gravado = .Item("03R").Total - .Item("03R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_R_Comisiones : " & ex.Message)
        End Try
    End Function

    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only a captured concept is recomputed; an uncaptured one keeps its existing Total, and
        ' that Total is still added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Cap1 units are priced by the shared gPARAMS02.CuartosExtras, which is
                        ' not passed in. If it were 150, Cap1 = 2 would give 300.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' Cap2 is added on top, so the 300 above with Cap2 = 50 becomes 350. When Cap1
                    ' is zero, Total is not overwritten first, so Cap2 is added onto the Total
                    ' already held.
                    .Item("04").Total += .Item("04").Cap2
                End If
                ' As with commissions, PGR1 grows by this Total on every call.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paired calculation for concept 04R, with the same Cap1 × CuartosExtras + Cap2 arithmetic and
    ''' no contribution to PGR1.
    ''' </summary>
    Public Function p_04_R_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04R").Capturado Then
                    If .Item("04R").Cap1 <> 0 Then
                        .Item("04R").Total = .Item("04R").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' The same carry-over applies here: with Cap1 at zero, Cap2 is added onto the
                    ' existing 04R Total.
                    .Item("04R").Total += .Item("04R").Cap2
                End If
                .Item("04R").Exento = 0
                .Item("04R").Gravado = .Item("04R").Total - .Item("04R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_R_CuartosExtras : " & ex.Message)
        End Try
    End Function

    '05
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' DPEND is cleared on every call, so only a fresh capture carries days into concept 05.
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                ' AndAlso skips the Cap1 test when DPEND is not captured. When the capture is
                ' missing or zero, concept 05 keeps its previous Cap1 and Total.
                If .Item("DPEND").Capturado AndAlso .Item("DPEND").Cap1 <> 0 Then
                    .Item("DPEND").Total = .Item("DPEND").Cap1
                    .Item("05").Cap1 = .Item("DPEND").Total
                    ' The result is positive days times wage: 2 days at 400 give 800.
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If

                ' Exento and Gravado are refreshed only when Total is nonzero; a zero Total leaves
                ' both as they were.
                If .Item("05").Total <> 0 Then
                    .Item("05").Exento = 0
                    .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    Public Function p_05_R_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Paired calculation using DPENDR and concept 05R; DPENDR is likewise cleared on every
        ' call before it is checked.
        Try
            With mCONCEPTOS
                .Item("DPENDR").Total = 0
                If .Item("DPENDR").Capturado AndAlso .Item("DPENDR").Cap1 <> 0 Then
                    .Item("DPENDR").Total = .Item("DPENDR").Cap1
                    .Item("05R").Cap1 = .Item("DPENDR").Total
                    .Item("05R").Total = .Item("DPENDR").Total * mTRABAJADOR.SueldoDiario
                End If

                ' Unlike p_05_DiasPendientes, Exento and Gravado are set here whatever the Total,
                ' so Gravado always follows Total.
                .Item("05R").Exento = 0
                .Item("05R").Gravado = .Item("05R").Total - .Item("05R").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_05_R_DiasPendientes : " & ex.Message)
        End Try
    End Function

    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same first-nonzero chain as the commissions calculation, without a Capturado check. If
        ' all three inputs are zero, the earlier Total is kept and still added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                ' Each call adds this Total into PGR1 again.
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_06_R_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' For 06R only Capturado and Cap1 matter. A captured concept takes Cap1 as Total, even
        ' when Cap1 is zero; Cap2 and Cap3 are not read, and an uncaptured concept keeps its
        ' Total.
        Try
            With mCONCEPTOS
                If .Item("06R").Capturado Then
                    .Item("06R").Total = .Item("06R").Cap1
                End If
                .Item("06R").Exento = 0
                .Item("06R").Gravado = .Item("06R").Total - .Item("06R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_R_Destajos : " & ex.Message)
        End Try
    End Function

    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' A captured concept is valued as days at the wage plus a fixed amount: Cap1 1.5
                ' at 400 plus Cap2 100 gives 700. An uncaptured one keeps its Total, which is
                ' still added to PGR1.
                If .Item("07").Capturado Then

                    .Item("07").Total = .Item("07").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07").Cap2

                End If

                ' The Total goes into PGR1 whether it was just computed or kept.
                .Item("PGR1").Total += .Item("07").Total
                .Item("07").Exento = 0
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paired calculation for concept 07R, with the same Cap1 × SueldoDiario + Cap2 arithmetic and
    ''' nothing added to PGR1.
    ''' </summary>
    Public Function p_07_R_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("07R").Capturado Then

                    .Item("07R").Total = .Item("07R").Cap1 * mTRABAJADOR.SueldoDiario + .Item("07R").Cap2

                End If

                .Item("07R").Exento = 0
                .Item("07R").Gravado = .Item("07R").Total - .Item("07R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_R_NivelacionPuesto : " & ex.Message)
        End Try
    End Function

    Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only a captured concept is recomputed; otherwise the existing Total is kept and added to
        ' PGR1.
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then

                    ' Each Cap1 unit is worth twice the daily wage, plus Cap2, with no negation:
                    ' Cap1 2 at 400 with Cap2 0 gives 2 × 800 = 1600.
                    .Item("08").Total = .Item("08").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08").Cap2

                End If
                ' As with the other concepts that feed PGR1, repeated calls add the Total again.
                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paired calculation for concept 08R, valuing Cap1 at twice the daily wage plus Cap2, without
    ''' touching PGR1.
    ''' </summary>
    Function p_08_R_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("08R").Capturado Then

                    ' Cap1 = 1 at 400 with Cap2 = 50 gives 850.
                    .Item("08R").Total = .Item("08R").Cap1 * (mTRABAJADOR.SueldoDiario * 2) + .Item("08R").Cap2

                End If

                .Item("08R").Exento = 0
                .Item("08R").Gravado = .Item("08R").Total - .Item("08R").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_R_DescDespensa : " & ex.Message)
        End Try
    End Function


End Class
