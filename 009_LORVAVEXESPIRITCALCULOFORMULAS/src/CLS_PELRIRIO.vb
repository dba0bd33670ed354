' Works out the amounts of individual payroll concepts for one worker in one period. Each function
' writes Total, Exento and Gravado in place on entries of the concept collection, which is keyed
' by concept code. When a concept is flagged Capturado, its Cap1 is usually a count of days or
' units priced at SueldoDiario and its Cap2 a direct amount. Otherwise its count is copied from a
' companion counter concept such as DVIG, SEPD or DIASF, so those counters must already be filled
' before these functions run. p_01 must run before p_02 for DNOM to end up holding both day
' counts. Any exception is shown in a message box and the calculation continues, so a concept can
' be left partly updated.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_PELRIRIO
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Regular salary, concept 01. A captured Cap1 of 7 days with SueldoDiario 300 gives DNOM 7 and
    ''' Total 2100. A captured Cap2 is taken as the amount itself. When nothing is captured, the
    ''' days come from DVIG and the pay may come from a validity-based daily wage instead. Returns
    ''' nothing: every result stays in mCONCEPTOS.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim Dpadre As CLS_PERIODO = mPERIODO

                    ' Captured values always override the computed path, and Cap1 is checked
                    ' before Cap2, so Cap2 is ignored whenever Cap1 is nonzero.
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, not added to, which resets any earlier count;
                            ' p_02 later adds its seventh-day count on top.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Cap1 takes the day count from DVIG's Total under either PagoVigencia
                        ' setting.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If

                        mTRABAJADOR.LoadKardexBasico()

                        ' The validity-based path is used only in mode "N". VB's And does not
                        ' short-circuit, so the validity check runs even when modo differs.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, Dpadre.TipoNomina.ToString.Trim) And modo = "N" Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, Dpadre.TipoNomina.ToString.Trim)

                            ' The vigencia value is used as the whole amount for the period and is
                            ' not multiplied by Cap1, unlike the branch below.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                        Else
                            ' Plain days times daily wage, e.g. DVIG 15 at 300 gives 4500.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If

                    End If

                    ' Salary is fully taxable: Exento 0 makes Gravado equal Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento


                End With
            End With
        Catch ex As Exception
            ' The handler only reports the error, so a failure after Total was set leaves Exento
            ' and Gravado from an earlier run.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay, concept 02. A captured Cap1 is priced at SueldoDiario and adds to the
    ''' payroll day count; otherwise the day count comes from SEPD.
    ''' </summary>
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Accumulates into DNOM, which p_01 set first. Calling this without p_01
                        ' in between adds to whatever DNOM already held, so the count grows on
                        ' repeated runs.
                        mCONCEPTOS("DNOM").Total += .Cap1
                        ' SEPD's Total is overwritten with the captured days so that later readers
                        ' see the captured count.
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    ' PagoVigencia "NO" reads SEPD's captured Cap1; any other value reads SEPD's
                    ' computed Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If

                    ' For example, 1 day at 300 gives Total 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
            End With
            ' Taxed in full; this runs outside the With block but on the same 02 entry.
            mCONCEPTOS("02").Exento = 0
            mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
#Region "IMSS"

    ''' <summary>
    ''' Unjustified absence, concept 02A, the first of a family of deductions sharing one pattern. A
    ''' captured day count is written to its counter (DIASF here) and priced as a negative amount;
    ''' otherwise the counter's Total supplies the days. For example, 2 days at SueldoDiario 250
    ''' gives -500.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Writing the captured days back to the counter lets other calculations
                        ' that read DIASF see the same count.
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Forces deductions negative whatever sign was typed: a captured Cap2 of 400
                    ' becomes -400, while -400 stays as is.
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    ' Cap1 mirrors the counter so the day count appears on the concept itself.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                ' Gravado equals the negative Total, so the deduction lowers the taxable base by
                ' the same amount.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sickness disability, concept 02B: the same negative pattern with DINCAP as its day counter.
    ''' </summary>
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS("DINCAP").Total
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
    ''' Maternity disability, concept 02C: the same pattern with DIASM as its day counter.
    ''' </summary>
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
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
    ''' Work-risk disability, concept 02D: the same pattern with DIAST as its day counter.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS("DIAST").Total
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
    ''' Concept 02E: the same negative pattern with DIASO as its day counter.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS("DIASO").Total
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
    ''' Unpaid leave, concept 02F: the same pattern with DIASP as its day counter.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS("DIASP").Total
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
    ''' Late arrivals, concept 02G: priced as whole days at SueldoDiario, with DIASR as its counter.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    If .Total > 0 Then .Total = .Total * -1
                Else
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
    ''' Suspension, concept 02H, with DIASS as its counter. A third captured field, Cap3, is used as
    ''' the amount when both Cap1 and Cap2 are zero. There is no sign-forcing step here, so Cap2 or
    ''' Cap3 keep the sign that was entered.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        ' Only the Cap1 branch records days in DIASS and prices them negative; 3
                        ' days at 200 gives -600.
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
    ''' Paid leave, concept 02I, with DIASC as its counter. Captured values are made negative, but
    ''' the computed branch keeps the counter's sign.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' Applies only to captured input; the computed branch below does not pass
                    ' through it.
                    If .Total > 0 Then .Total = .Total * -1
                Else
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    'Eliminamos el -1 por que trae la incidencia S(-)
                    'Jamas se resto si no que se le resto la cantidad a la cuantos que ya habia antes. 27-10-2015
                    .Total = (mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity leave, concept 02P, with DPXP as its counter. Unlike the deductions above, its
    ''' totals stay positive, e.g. 5 days at 300 gives 1500.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DPXP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = (mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Commissions, concept 03: only a captured Cap1 sets the amount. If it was not captured, Total
    ''' keeps whatever value the entry already held, and the whole amount is taxed.
    ''' </summary>
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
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
    ''' Extra rooms, concept 04. Total is cleared first, then set from captured input or from a
    ''' database calculation over the period dates.
    ''' </summary>
    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim Dt As New DataTable
        Try
            With mCONCEPTOS
                Dim Dr As DataRow
                Dim DblCosto As Double = 0
                Dim intCuartos As Integer = 0
                ' The reset means a captured entry with both Cap1 and Cap2 at zero, or a query
                ' that returns Nothing, ends with Total 0 rather than a stale amount.
                .Item("04").Total = 0

                If .Item("04").Capturado = True Then
                    If .Item("04").Cap1 <> 0 Then
                        ' Captured rooms are priced at the CuartosExtras parameter, so 3 rooms at
                        ' a parameter of 150 gives 450.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    ElseIf .Item("04").Cap2 <> 0 Then
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If
                Else
                    ' The company and worker keys are trimmed and the form key is upper-cased and
                    ' trimmed before the call, so padding or case in the stored values does not
                    ' change the lookup.
                    Dt = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    If Dt IsNot Nothing Then
                        If Dt.Rows.Count > 0 Then
                            Dr = Dt.Rows(0)
                            ' Only the first row is read. IIf evaluates both branches, but a
                            ' DBNull column still yields 0 here.
                            DblCosto = IIf(IsDBNull(Dr("COSTO_TOTAL")) = False, Dr("COSTO_TOTAL"), 0)
                            intCuartos = IIf(IsDBNull(Dr("TOTAL_CUARTOS")) = False, Dr("TOTAL_CUARTOS"), 0)
                        End If
                        ' When the table has no rows, Cap1 and Total are set to 0 from the initial
                        ' values; they are left untouched only when the table is Nothing.
                        .Item("04").Cap1 = intCuartos
                        .Item("04").Total = DblCosto
                    End If
                End If

                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pending days from a previous period, concept 05. The DPEND counter and the 05 amount are
    ''' cleared first, then filled from captured days, a captured amount, or a date rule for recent
    ''' hires and rehires.
    ''' </summary>
    Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                .Item("05").Total = 0
                ' A captured DPEND takes precedence over a captured 05. Its days are priced at
                ' SueldoDiario, and a zero Cap1 leaves both values at 0.
                If .Item("DPEND").Capturado = True Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ' Here Cap1 is read as an amount, not a day count, and DPEND stays 0.
                ElseIf .Item("05").Capturado = True Then
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") Then
                    ' The movement date must fall inside the previous period, both ends included.
                    If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' Counts days from the movement to this period's start. A movement three
                        ' days before the start gives 3, and at 300 a day Total becomes 900.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after this period's start would give a negative count,
                        ' so it is clamped to 0.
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
    ''' Infonavit refund, concept 06: only a captured Cap1 sets the amount, and otherwise the
    ''' existing Total is kept.
    ''' </summary>
    Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado = True Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The reverse of the other concepts: the whole amount is exempt and Gravado is 0,
                ' so this refund never adds to the taxable base.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

End Class
