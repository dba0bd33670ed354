' Computes payroll concept amounts for one worker. Each method reads and rewrites entries of the
' shared mCONCEPTOS collection in place, looked up by code strings such as "01", "02A" or "DNOM".
' Most methods follow one pattern. A captured Cap1 counts days and is multiplied by SueldoDiario.
' Cap2 or Cap3 is taken as a ready amount. When nothing is captured, the days come from a counter
' entry. Every path then sets Exento to 0, so Gravado equals Total. Methods share counters
' ("DNOM", "SEPD", "DVIG") and the running sum "PGR1", so their calling order changes results.
' Errors are caught per method and shown in a message box rather than thrown.
Imports LORVAVEX.ESPIRIT.DATA
Imports system.Data.SqlClient
Imports system.Math
Partial Public Class CLS_TORVAVEX
    Implements I_FORMULARIO
    Dim OPERACION As String

#Region "CALCULOS_TIEMPO"
    ''' <summary>
    ''' Sets "01".Total from a day count and the daily salary, then adds it to "PGR1". Captured
    ''' input has priority in this order: Cap1 as days, then Cap2 as an amount, then 0. Without
    ''' capture, the days come from "DVIG" if it was captured, otherwise from "DNOM" or "DVIG"
    ''' depending on PagoVigencia. Example: SueldoDiario 300 and Cap1 7 give Total 2100, "DNOM" 7,
    ''' and "PGR1" grows by 2100.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado = True Then
                        If .Item("01").Cap1 <> 0 Then
                            ' Overwrites the "DNOM" counter with the captured days, so any method
                            ' reading "DNOM" afterwards sees this value instead of what was
                            ' loaded.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Cap2 is a finished amount and is not multiplied by the salary; with
                            ' Cap1 and Cap2 both zero the concept pays nothing.
                            If .Item("01").Cap2 <> 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        End If
                    Else
                        If .Item("DVIG").Capturado = True Then
                            ' A captured "DVIG" wins over the PagoVigencia setting and skips the
                            ' vigencia salary check below entirely.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        Else
                            ' Only the exact text "NO" selects "DNOM"; any other value of
                            ' PagoVigencia falls through to "DVIG".
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Item("01").Cap1 = .Item("DNOM").Total
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If
                            ' Runs on every uncaptured path that reaches here, always before the
                            ' vigencia check on the next line.
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And does not short-circuit, so
                            ' GetValidaSueldosVigenciaMovimiento is called even when modo is not
                            ' "N". Both conditions must hold to use the vigencia salary.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) = True And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                ' In this branch the total is vig_sueldo_diario as set by the
                                ' previous call, not multiplied by Cap1; Cap1 still holds the day
                                ' count chosen above.
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' Example: SueldoDiario 250 with 15 days from "DNOM" gives Total
                                ' 3750.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If
                        End If
                    End If
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' "PGR1" is added to, not assigned, so calling this method twice in one run
                    ' counts the salary twice.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' Values written to the concepts before the failing statement are kept; the method
            ' returns normally after the message.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets "02" for periods whose Categoria starts with "S". For any other period, "02".Total is
    ''' left at 0 and Exento and Gravado are not touched. Captured Cap1 is days at the full daily
    ''' salary. Without capture, the amount is either a sixth of the salary already in "01" or a
    ''' sixth of the daily salary per day in "DVIG".
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            With mPERIODO
                mCONCEPTO = mCONCEPTOS("02")
                ' Clearing first means a non-"S" period or a captured concept with all Cap values
                ' zero always ends with 0 rather than a stale total.
                mCONCEPTO.Total = 0
                If Mid(.Categoria, 1, 1) = "S" Then
                    If mCONCEPTO.Capturado = True Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                            ' Adds to "DNOM" instead of assigning. p_01_Sueldo's captured path
                            ' assigns "DNOM", so running it after this method discards the days
                            ' added here.
                            mCONCEPTOS("DNOM").Total += mCONCEPTO.Cap1
                            ' "SEPD".Total is replaced by the captured days, so later readers of
                            ' "SEPD" see the capture.
                            mCONCEPTOS("SEPD").Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If gPARAMS02.PagoVigencia = "NO" Then
                            ' The Cap1 recorded here, from "SEPD", is not used by either total
                            ' computed below.
                            mCONCEPTO.Cap1 = mCONCEPTOS("SEPD").Cap1
                        Else
                            mCONCEPTO.Cap1 = mCONCEPTOS("SEPD").Total
                        End If
                        mTRABAJADOR.LoadKardexBasico()
                        ' Unlike p_01_Sueldo, no modo test applies here, so the vigencia check
                        ' alone picks the branch.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, .TipoNomina.ToString.Trim) = True Then
                            ' This uses whatever "01".Total holds at this point, so
                            ' p_01_Sueldo must run before this method. The total is one sixth
                            ' of it. For example, 2100 gives 350.
                            mCONCEPTO.Total = (mCONCEPTOS("01").Total / 6)
                        Else
                            ' Example: SueldoDiario 300 and "DVIG" 7 give (300 / 6) * 7 = 350.
                            mCONCEPTO.Total = (mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS("DVIG").Total
                        End If
                    End If
                    ' Reached only for "S" periods; otherwise Exento and Gravado keep whatever
                    ' they held before.
                    mCONCEPTOS("02").Exento = 0
                    mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction pattern shared by the methods that multiply by -1. Captured Cap1 is days, stored
    ''' in "DIASF" and charged as a negative amount. Cap2 or Cap3 is copied as entered. Without
    ''' capture, the days come from "DIASF". Example: Cap1 2 with SueldoDiario 300 gives Total -600
    ''' and "DIASF" 2. Nothing is added to "PGR1".
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02A")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        ' Writing the counter keeps "DIASF" in step with the captured days for any
                        ' method that reads it later.
                        mCONCEPTOS("DIASF").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        ' Captured amounts keep the sign they were entered with; only day counts
                        ' are negated.
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    ' Cap1 is overwritten with the counter, so any earlier Cap1 value is lost when
                    ' Capturado is false.
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASF").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with counter "DINCAP". Example: 3 days at a SueldoDiario of 200 give
    ''' -600.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02B")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    ' With "DINCAP" at 0 the total is 0, not an error.
                    mCONCEPTO.Cap1 = mCONCEPTOS("DINCAP").Total
                    mCONCEPTO.Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with counter "DIASM". Captured Cap1 days replace "DIASM".Total before
    ''' the negative total is taken.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02C")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASM").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with counter "DIAST". Example: "DIAST" 4 and SueldoDiario 250 give
    ''' -1000 when nothing is captured.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02D")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIAST").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with counter "DIASO"; Cap2 is checked before Cap3, so Cap3 counts
    ''' only when Cap1 and Cap2 are both zero.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02E")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASO").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with counter "DIASP". A fractional day count such as 0.5 at 300 gives
    ''' -150.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02F")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASP").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with counter "DIASR". Each unit in Cap1 or "DIASR" is charged at one
    ''' full SueldoDiario.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02G")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASR").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with counter "DIASS"; the counter is written only when Cap1 is
    ''' nonzero.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02H")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASS").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture rules as the deduction methods with counter "DIASC", but the day count gives a
    ''' positive amount. Example: 2 days at 300 give 600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02I")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASC").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Positive-amount variant with counter "DIASX". It writes the same "02J" entry as
    ''' p_02J_DESCANSO_X_VAC, so when both run, the one called last decides "02J".
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02J")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASX").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Descanso X Vacaciones --> TORVAVEX
    ''' </summary>
    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Here a captured Cap1 is an amount copied straight into Total, not a day count, and Cap2
        ' and Cap3 are ignored. Without capture, days come from "DIASX". Unlike
        ' p_02J_DescansoXVac, the result is also added to "PGR1". Example: "DIASX" 3 at 300 gives
        ' 900 and adds 900 to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("02J").Capturado = True Then
                    .Item("02J").Total = .Item("02J").Cap1
                Else
                    .Item("02J").Cap1 = .Item("DIASX").Total
                    .Item("02J").Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("02J").Total
                .Item("02J").Exento = 0
                .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Descanso X Permisos al 50% --> TORVAVEX
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Only a captured Cap1 sets "02K".Total. Otherwise the Total already held by the entry is
        ' kept and still added to "PGR1".
        Try
            With mCONCEPTOS
                If .Item("02K").Capturado = True Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same deduction pattern with counter "DIASJ". Example: "DIASJ" 1 and SueldoDiario 320 give
    ''' -320.
    ''' </summary>
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02L")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASJ").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASJ").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured Cap1 days give a negative amount, Cap2 is copied, and Cap3 is ignored. No counter
    ''' is read or written. When not captured, Total keeps its prior value. Example: Cap1 1.5 at 300
    ''' gives -450.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02M")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is used as the amount itself; Cap2 and Cap3 are ignored. When not captured,
    ''' days come from "DPXP" and are paid positive: "DPXP" 5 at 300 gives 1500. "DPXP" is never
    ''' written here.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02P")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DPXP").Total
                    mCONCEPTO.Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same deduction pattern with counter "DIASU". Example: 2 days at 280 give -560.
    ''' </summary>
    Public Function p_02U_PermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02U")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASU").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASU").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASU").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02U_PermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Positive-amount variant with counter "DIASZ", like p_02I_PermisoCSueldo. Example: "DIASZ" 3
    ''' at 300 gives 900. Nothing is added to "PGR1".
    ''' </summary>
    Public Function p_02Z_PermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            With mTRABAJADOR
                mCONCEPTO = mCONCEPTOS("02Z")
                If mCONCEPTO.Capturado = True Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTOS("DIASZ").Total = mCONCEPTO.Cap1
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    mCONCEPTO.Cap1 = mCONCEPTOS("DIASZ").Total
                    mCONCEPTO.Total = mCONCEPTOS("DIASZ").Total * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02Z_PermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function
#End Region
End Class
