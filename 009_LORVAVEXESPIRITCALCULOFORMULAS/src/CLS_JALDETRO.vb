' Computes one worker's payroll concepts for one period: salary, seventh day, and a set of
' day-based absences, leaves and permits. Each function looks up entries by code in the shared
' concepts collection and writes the results back into them; nothing useful is returned. A
' captured concept usually takes Cap1 as a day count times the worker's daily wage and copies
' those days into a day-counter concept. When Cap1 is zero it falls back to Cap2, then Cap3, as a
' fixed amount. A concept that is not captured reads its days back from that counter's Total, so
' the counters must be filled before these functions run. The salary function's captured branch
' overwrites DNOM while the seventh-day function adds to it, so call order changes the result.
Imports LORVAVEX.ESPIRIT.nomina

Imports nomina.INFONAVIT_CV

Imports nomina_variable

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Sets the salary concept "01" from one of three sources. First, its own capture: days times
    ''' the daily wage, or a fixed Cap2 amount. Second, a captured DVIG day count. Third, a default
    ''' day count chosen by the PagoVigencia parameter, which a movement-based amount can replace.
    ''' Example: SueldoDiario 250 and captured Cap1 7 give DNOM.Total 7 and Total 1750.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("01").Capturado = True Then

                            If .Item("01").Cap1 <> 0 Then
                                ' DNOM is overwritten here rather than added to. If
                                ' p_02_SeptimoDia already added captured seventh-day days to DNOM,
                                ' those days are lost when this runs afterward.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                ' Cap2 is used only when Cap1 is zero. It is taken as a finished
                                ' amount, with no daily wage applied.
                                If .Item("01").Cap2 <> 0 Then
                                    .Item("01").Total = .Item("01").Cap2
                                Else
                                    .Item("01").Total = 0
                                End If
                            End If

                        ' A captured DVIG takes priority over the PagoVigencia choice below. Its
                        ' Total replaces whatever Cap1 held before.
                        ElseIf .Item("DVIG").Capturado = True Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        Else

                            ' With "NO" the days come from DNOM. Any other value takes them from
                            ' DVIG instead.
                            If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                                .Item("01").Cap1 = .Item("DNOM").Total

                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If

                            ' The kardex is loaded before the validation on the next line runs.
                            mTRABAJADOR.LoadKardexBasico()
                            ' VB's And does not short-circuit, so the validation call runs even
                            ' when modo is not "N". Only when both conditions hold does Total take
                            ' vig_sueldo_diario as a ready amount. In that case Cap1 still holds
                            ' the day count but is not used in the total.
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                            Else
                                ' Example: PagoVigencia "NO", DNOM.Total 15 and SueldoDiario 300
                                ' give Cap1 15 and Total 4500.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            End If


                        End If

                        ' With Exento forced to zero, Gravado equals Total in every branch above.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    End With
                End With
            End With
        Catch ex As Exception
            ' Any error is shown in a message box and then raised again to the caller. Values
            ' written before the failing line stay in the concepts.
            MessageBox.Show("p_01_SUELDO_ : " + ex.Message)
            ' Unlike the other functions in this class, this one raises the error again, keeping
            ' the original stack, so the caller sees the failure.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Sets the seventh-day concept "02", but only for periods whose Categoria begins with "S". A
    ''' capture supplies days times the wage (recorded into DNOM and SEPD), or a fixed Cap2 or Cap3
    ''' amount. Without a capture, the days come from SEPD, with the field chosen by PagoVigencia.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim P As CLS_PERIODO = mPERIODO
            mCONCEPTO = mCONCEPTOS("02")
            ' Total is reset before the category check. A period outside "S" therefore ends with
            ' Total 0 even if the concept was captured, and its Exento and Gravado are left
            ' untouched.
            mCONCEPTO.Total = 0
            ' Only the first character of Categoria is compared.
            If Mid(P.Categoria, 1, 1) = "S" Then
                If mCONCEPTO.Capturado Then

                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                        ' Days are added to DNOM, not assigned. Example: DNOM.Total 6 and Cap1 1
                        ' give DNOM.Total 7 and Total 1 × SueldoDiario.
                        mCONCEPTOS("DNOM").Total += mCONCEPTO.Cap1
                        ' SEPD.Total receives the captured days. That is the field the
                        ' non-captured branch below reads when PagoVigencia is not "NO".
                        mCONCEPTOS("SEPD").Total = mCONCEPTO.Cap1
                    Else
                        If mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        Else
                            If mCONCEPTO.Cap3 <> 0 Then
                                mCONCEPTO.Total = mCONCEPTO.Cap3
                            Else
                                mCONCEPTO.Total = 0
                            End If
                        End If
                    End If

                Else
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        ' The two settings read different SEPD fields: Cap1 under "NO", Total
                        ' otherwise.
                        mCONCEPTO.Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        mCONCEPTO.Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    mCONCEPTO.Total = mTRABAJADOR.SueldoDiario * mCONCEPTO.Cap1


                End If
                ' The taxable split is set only inside the "S" block, so other categories keep
                ' whatever Exento and Gravado they had.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento


            End If
        Catch ex As Exception
            ' The error is only shown, not raised again. The caller continues with whatever values
            ' were already written.
            MessageBox.Show("p_02_SeptimoDia : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the deduction concept "02A" as a negative amount. A captured Cap1 is a day count
    ''' that is also stored in DIASF. Example: Cap1 2 and SueldoDiario 200 give DIASF.Total 2 and
    ''' Total -400. Cap2 and Cap3 are copied with their sign unchanged, so only the day-based path
    ''' is negated automatically.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02A")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Without a capture the days come from DIASF.Total, which must already hold
                    ' this period's count. A zero count gives a zero deduction.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured and non-captured logic as p_02A_FaltaInjust, for concept "02B", with DINCAP as
    ''' the day counter and a negative day-based total.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02B")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Cap1 mirrors DINCAP so the day count stays visible on the concept itself.
                    ' Example: DINCAP 3 and SueldoDiario 180 give Total -540.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept "02C" like the other negative day deductions, with DIASM as its counter.
    ''' Captured Cap2 or Cap3 amounts are taken as entered, sign and all.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02C")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' DIASM must be filled before this runs, or the deduction is zero.
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02D" as a negative day deduction whose day counter is DIAST. Cap1 days are
    ''' both written to DIAST and multiplied by the wage.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02D")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Example: DIAST.Total 4 and SueldoDiario 150 give Cap1 4 and Total -600.
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02E" by the same negative-days rule, with DIASO as the day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02E")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Reads the days from DIASO.Total when no capture exists.
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02F" as a negative day deduction, storing captured days in DIASP and
    ''' reading them back from DIASP otherwise.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02F")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Example: DIASP.Total 1 and SueldoDiario 220 give Total -220.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02G" as a negative day deduction with DIASR as its counter. Cap1 is
    ''' treated as a count of days, not of any smaller unit, since it is multiplied by the full
    ''' daily wage.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02G")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Example: DIASR.Total 0.5 and SueldoDiario 200 give Total -100.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept "02H" as a negative day deduction with DIASS as its counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02H")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' The non-captured path depends on DIASS having been set before this call.
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02I" with DIASC as its counter. Unlike the deductions above, the day-based
    ''' total is positive.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02I")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Example: DIASC.Total 2 and SueldoDiario 250 give Cap1 2 and Total 500. The
                    ' next line reads the just-copied Cap1, which holds the same value.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02J" as a positive day amount with DIASX as its counter. The same concept
    ''' is also written by p_02J_DESCANSO_X_VAC, so whichever of the two runs last decides its
    ''' Total.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02J")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Example: DIASX.Total 3 and SueldoDiario 200 give Total 600.
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " + ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A second computation for concept "02J". Here a captured Cap1 is taken as an amount, not as
    ''' days, and DIASX is left unchanged. The resulting Total is also accumulated into PGR1.
    ''' </summary>
    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS


                    If .Item("02J").Capturado = True Then
                        ' Example: captured Cap1 1200 gives Total 1200 directly, whereas
                        ' p_02J_DescansoXVac would multiply it by the daily wage.
                        .Item("02J").Total = .Item("02J").Cap1
                    Else
                        .Item("02J").Cap1 = .Item("DIASX").Total
                        .Item("02J").Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                    End If
                    ' PGR1 is added to, not assigned. Each call adds this Total again, so running
                    ' the function twice in one calculation counts it twice.
                    .Item("PGR1").Total += .Item("02J").Total
                    .Item("02J").Exento = 0
                    .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento


                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept "02K" from a captured Cap1 amount and accumulates it into PGR1.
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS

                ' Without a capture, Total keeps whatever value the concept already held, and that
                ' value is still added to PGR1 below.
                If .Item("02K").Capturado = True Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                ' Example: captured Cap1 500 and PGR1.Total 1000 give PGR1.Total 1500. A repeated
                ' call would add another 500.
                .Item("PGR1").Total += .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02L" as a negative day deduction with DIASJ as its counter.
    ''' </summary>
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02L")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASJ").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Example: DIASJ.Total 1 and SueldoDiario 300 give Total -300.
                    .Cap1 = mCONCEPTOS("DIASJ").Total
                    .Total = mCONCEPTOS("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02M" only from its own capture. Cap1 days give a negative wage amount and
    ''' Cap2 is copied as entered. There is no day counter and no Cap3 fallback.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02M")


            With mCONCEPTO
                ' Without a capture, Total is left as it was, and Gravado is still recomputed from
                ' it below.
                If .Capturado Then

                    If .Cap1 <> 0 Then

                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else

                            .Total = 0
                        End If

                    End If



                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02P". A captured Cap1 is used as an amount, with no daily wage applied,
    ''' and Cap2 and Cap3 are ignored. Without a capture the days come from DPXP and are paid
    ''' positively at the daily wage.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02P")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then

                        .Total = .Cap1
                    Else

                        .Total = 0

                    End If

                Else
                    ' Example: DPXP.Total 5 and SueldoDiario 200 give Cap1 5 and Total 1000.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept "02U" as a negative day deduction with DIASU as its counter.
    ''' </summary>
    Public Function p_02U_PermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02U")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASU").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If


                Else
                    ' Reads the days from DIASU.Total, which must be set beforehand.
                    .Cap1 = mCONCEPTOS("DIASU").Total
                    .Total = mCONCEPTOS("DIASU").Total * mTRABAJADOR.SueldoDiario * -1

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02U_PermisoSinGoceApoyo : " + ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept "02Z" as a positive day amount with DIASZ as its counter, using the same
    ''' capture fallbacks as the other day concepts.
    ''' </summary>
    Public Function p_02Z_PermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS("02Z")


            With mCONCEPTO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        mCONCEPTOS("DIASZ").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If

                    End If

                Else
                    ' Example: DIASZ.Total 2 and SueldoDiario 175 give Total 350.
                    .Cap1 = mCONCEPTOS("DIASZ").Total
                    .Total = mCONCEPTOS("DIASZ").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02Z_PermisoConGoceContingencia : " + ex.Message)
        End Try


    End Function


End Class
