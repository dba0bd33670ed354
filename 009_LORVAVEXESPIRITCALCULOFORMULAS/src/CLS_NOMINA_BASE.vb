' Computes, for one worker and one period, the amount of each payroll concept, reading and writing
' items of mCONCEPTOS by key and returning nothing. Almost every function follows one shape: if
' the concept was captured, Cap1 is a day count priced at SueldoDiario and copied into a helper
' day-count item, Cap2 is a fixed amount, and with neither the total is zero. If it was not
' captured, the day count is read back from that helper item (DVIG, SEPD, DIASF, DINCAP and so
' on), so those items must be filled before these functions run. p_01_Sueldo assigns DNOM and
' p_02_SeptimoDia adds to it, so p_01 must run first. Each function ends by splitting Total into
' Exento and Gravado, and any exception is shown in a message box rather than passed to the
' caller.
Imports System.Windows.Forms
Imports LORVAVEX.NOMINA.DATOS

Partial Public Class CLS_NOMINA_BASE
    Implements I_FORMULARIO
    Private OPERACION As String


#Region "P_01_SUELDO_DIARIO_"
    ''' <summary>
    ''' Computes concept 01, the salary. When captured, Cap1 days are priced at SueldoDiario, for
    ''' example 7 days at 250 giving 1750, and Cap2 is taken as a fixed amount. When not captured,
    ''' the day count comes from DVIG's total. In mode "N", if the worker has a validated
    ''' salary-vigency movement, the total is taken from vig_sueldo_diario instead of days times
    ''' salary.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                ByVal modo As String) As Object
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to, so p_02_SeptimoDia's += on DNOM
                            ' only accumulates correctly if it runs after this function.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        'Si se manda la Vigencia
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' DVIG's total is used as the day count on both branches, so DVIG must
                            ' already be filled when this function is called.
                            .Item("01").Cap1 = .Item("DVIG").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If

                        ' Runs before GetValidaSueldosVigenciaMovimiento and
                        ' MovimientoEnPeriodoActualVigenciasSueldoDiario. Keep that order if these
                        ' calls are moved or split.
                        mTRABAJADOR.LoadKardexBasico()

                        ' The VB And operator does not short-circuit, so the validation call runs
                        ' even when modo is not "N". Only the combination of a true result and
                        ' mode "N" takes the vigency path.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString.Trim()) And modo = "N" Then

                            ' The worker is passed to its own method. The amount it computes is
                            ' read back from vig_sueldo_diario on the next statement.
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim())

                            ' vig_sueldo_diario becomes the whole total as it stands; it is not
                            ' multiplied by Cap1, unlike the other path.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                        Else

                            ' Example: 15 days read from DVIG at a SueldoDiario of 400 gives a
                            ' total of 6000.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        End If

                    End If

                    ' Runs for both the captured and the derived path. Salary is wholly taxable
                    ' here, so Gravado always ends equal to Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                End With
            End With
        Catch ex As Exception
            ' The error is reported and swallowed. The caller cannot tell the concept failed, and
            ' the concept keeps whatever fields were written before the exception.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P_02_SEPTIMO_DIA_"
    ''' <summary>
    ''' Computes concept 02. Captured Cap1 days are priced at SueldoDiario, added to DNOM and copied
    ''' into SEPD's total, and Cap2 is a fixed amount. When not captured, the day count is SEPD's
    ''' Cap1 if PagoVigencia is "NO", otherwise SEPD's Total, and it is then priced at SueldoDiario.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Uses += so these days are added to the days p_01_Sueldo assigned to
                        ' DNOM. Running this function twice in one calculation counts the days
                        ' twice.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0

                    End If
                Else
                    'Si se manda la Vigencia
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Example: SEPD.Cap1 of 1 with SueldoDiario 300 gives a total of 300.
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Concept 02 is fully taxable: Exento is zero and Gravado equals Total.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#End Region
#Region "P_02A_FALTA_INJUSTIFICADA_"
    ''' <summary>
    ''' Computes concept 02A as a deduction. Captured Cap1 days are copied into DIASF and priced at
    ''' SueldoDiario with the sign flipped, Cap2 is taken as an amount, and any positive captured
    ''' total is then negated. When not captured, DIASF's day count is priced and negated the same
    ''' way.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Keeps DIASF holding the captured day count, so DIASF agrees with what
                        ' was entered on 02A.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Catches a positive Cap2 amount: for example, Cap2 = 500 becomes -500. A Cap1
                    ' total is already negative when SueldoDiario is positive, so it is left
                    ' unchanged.
                    If .Total > 0 Then .Total = .Total * (-1)
                Else
                    ' DIASF must already hold the day count. Example: 2 days at 350 gives -700.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_02B_IncapacidadEG_()"
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust, applied to concept 02B with DINCAP as its day-count item.
    ''' The captured total is forced to zero or below, and the derived total is DINCAP days times
    ''' SueldoDiario, negated.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Same sign rule as 02A: a positive Cap2 amount entered by the user is stored
                    ' as its negative.
                    If .Total > 0 Then .Total = .Total * (-1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total       'Traigo el calculado en P_00
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_02C_IncapacidadMAT_()"
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust, applied to concept 02C with DIASM as its day-count item.
    ''' Example of the derived path: DIASM of 4 at SueldoDiario 250 gives -1000.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Forces any positive captured amount to be negative, so 02C always reduces
                    ' pay when captured.
                    If .Total > 0 Then .Total = .Total * (-1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total       'Traigo el calculado en P_00
                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
#End Region
#Region "p_02D_IncapacidadRT_()"
    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust, applied to concept 02D with DIAST as its day-count item.
    ''' Captured days are copied into DIAST, and derived days are read from it.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If


                    ' A captured Cap2 of 800 is stored as -800. A total that is already negative
                    ' or zero stays as it is.
                    If .Total > 0 Then .Total = .Total * (-1)

                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total       'Traigo el calculado en P_00
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust, applied to concept 02E with DIASO as its day-count item.
    ''' Both paths produce a total that is negative whenever the days and SueldoDiario are positive.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Only the captured path gets this sign correction. The derived path depends
                    ' on the -1 factor in its own formula.
                    If .Total > 0 Then .Total = .Total * (-1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total       'Traigo el calculado en P_00
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * (-1)

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust, applied to concept 02F with DIASP as its day-count item.
    ''' Example of a captured Cap1 of 3 at SueldoDiario 200: DIASP becomes 3 and Total becomes -600.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                  ByVal mPERIODO As CLS_PERIODO, _
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    If .Total > 0 Then .Total = .Total * (-1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total       'Traigo el calculado en P_00
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_02A_FaltaInjust, applied to concept 02G with DIASR as its day-count item.
    ''' Here Cap1 is priced as whole days at SueldoDiario, the same as for the other absence
    ''' concepts.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' A positive Cap2 amount is negated here, the same as for 02A through 02F.
                    If .Total > 0 Then .Total = .Total * (-1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total       'Traigo el calculado en P_00
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the 02A pattern for concept 02H with DIASS as its day-count item, with two
    ''' differences. Cap3 serves as a third fallback amount, and the captured total is not forced
    ''' negative, so a positive Cap2 or Cap3 is stored as entered.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ' Reached only when both Cap1 and Cap2 are zero. Cap3 is not consulted by any
                    ' other function in this file.
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If


                Else
                    ' The derived path still negates: for example, DIASS of 2 at SueldoDiario 300
                    ' gives -600.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total       'Traigo el calculado en P_00
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 02I, with DIASC as its day-count item. The captured path negates like 02A. The
    ''' derived path multiplies DIASC days by SueldoDiario without a -1 factor, so it comes out
    ''' positive for positive inputs.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    'Para que mande negativos
                    If .Total > 0 Then .Total = .Total * (-1)
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total       'Traigo el calculado en P_00
                    ' Example: 3 days at 200 gives 600 here, whereas a captured Cap1 of 3 gives
                    ' -600.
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
    ''' Concept 02P, with DPXP as its day-count item, follows the same capture and derive shape, but
    ''' neither path negates. Captured Cap1 days are copied into DPXP and priced at SueldoDiario,
    ''' and derived days are read from DPXP and priced the same way.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
                        ' Example: 5 days at SueldoDiario 320 gives 1600, a positive amount.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total       'Traigo el calculado en P_00
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


#Region "p_03_COMISIONES_()"
    ''' <summary>
    ''' Concept 03 takes its total from Cap1 only when captured. When not captured, Total keeps
    ''' whatever value the item already had, and it is wholly taxable either way.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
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
#End Region

#Region "P_04_CUARTOS_EXTRAS_() AUTOMATIZADO"
    ''' <summary>
    ''' Concept 04. When captured, Cap1 is a count priced at gPARAMS02.CuartosExtras, for example 4
    ''' at 120 giving 480, and Cap2 is a fixed amount. Otherwise, CLS_CALCULO.CalculoCuartosExtras
    ''' returns a table whose first row supplies the total cost and count for the period's date
    ''' range.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim Vtbl As New DataTable
        Dim DR As DataRow

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' Both start at zero and change only if the table has rows, so an empty
                        ' result writes Cap1 = 0 and Total = 0.
                        Dim MTOTAL As Double = 0
                        Dim NTOTAL As Integer = 0

                        'MODIF 17 / 04 / 2007
                        mCONCEPTOS.Item("04").Total = 0
                        ' Total was reset to zero just above. If the calculation returns Nothing,
                        ' Total stays 0 and Cap1 keeps its previous value.
                        If mCONCEPTOS.Item("04").Capturado Then
                            If mCONCEPTOS.Item("04").Cap1 <> 0 Then
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                            ElseIf mCONCEPTOS.Item("04").Cap2 <> 0 Then
                                mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap2
                            Else
                                mCONCEPTOS.Item("04").Total = 0
                            End If
                        Else
                            ' Receives the trimmed company and worker keys, the period's start and
                            ' end dates, the unit price and the upper-cased form key.
                            Vtbl = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim,
                                                                mTRABAJADOR.Clave.Trim,
                                                                .FechaInicial,
                                                                .FechaFinal,
                                                                gPARAMS02.CuartosExtras,
                                                                gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            If Vtbl IsNot Nothing Then
                                If Vtbl.Rows.Count > 0 Then
                                    DR = Vtbl.Rows(0)
                                    ' A DBNull column becomes 0. Only the first row is read, even
                                    ' if the table holds several.
                                    MTOTAL = IIf(IsDBNull(DR.Item("COSTO_TOTAL")) = False, DR.Item("COSTO_TOTAL"), 0)
                                    NTOTAL = IIf(IsDBNull(DR.Item("TOTAL_CUARTOS")) = False, DR.Item("TOTAL_CUARTOS"), 0)
                                End If

                                ' In the derived path, Cap1 receives the count from the table, so
                                ' the count can be seen alongside the cost.
                                mCONCEPTOS.Item("04").Cap1 = NTOTAL
                                mCONCEPTOS.Item("04").Total = MTOTAL
                            End If
                        End If

                        ' Concept 04 is fully taxable whichever path set the total.
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_05_DIAS_PENDIENTES_()"
    ''' <summary>
    ''' Concept 05 has three sources, tried in this order. First, captured DPEND days, which set
    ''' DPEND and are priced at SueldoDiario. Second, a captured Cap1 on 05, taken as an amount.
    ''' Third, an automatic day count for a worker with no perceptions in the previous period whose
    ''' last movement is "A" or "R" and falls inside that period.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                ' Both totals are reset first, so a worker who meets none of the conditions ends
                ' with zero on both items.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then
                    ' If DPEND is captured with Cap1 zero, 05 stays at zero. The capture on 05 is
                    ' never consulted because of the ElseIf.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                ElseIf .Item("05").Capturado Then

                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If

                Else

                    ' The automatic path needs PercPeriodoAnt to be zero and a last movement of
                    ' "A" or "R". The date check on the next line then confines it to movements
                    ' inside the previous period's dates.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                            ' With DayOfYear, DateDiff counts calendar days between the dates, the
                            ' same as with Day. Example: a movement on the 10th and a period
                            ' starting on the 16th give 6 days, which at SueldoDiario 300 makes
                            ' 1800.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                            ' The difference is negative when the movement date falls after the
                            ' period start, and it is clamped to zero.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    End If

                End If

                ' Concept 05 is fully taxable, whichever of the three sources set the total.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_06_RembolsoInfonavit_()"
    ''' <summary>
    ''' Concept 06 takes its total from Cap1 only when captured, and otherwise keeps its existing
    ''' Total. Unlike every other concept here, the whole amount goes to Exento and Gravado is zero.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' Example: a Total of 1200 gives Exento 1200 and Gravado 0.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
#End Region


End Class
