' Computes a worker's payroll concepts for one period. Each p_ method reads and rewrites entries
' of the shared concept collection, which is keyed by code strings such as "01", "02A", "DNOM" and
' "PGR1". Most methods follow one pattern. When the concept was captured, a nonzero Cap1 is a day
' count multiplied by SueldoDiario and copied into a day-counter concept; otherwise Cap2 or Cap3
' is an amount used as given. When it was not captured, the day count is read back from that
' counter concept. Results travel only through the mutated concept objects, and errors are shown
' in a message box tagged with the method name.
Partial Public Class CLS_CBMAESTROS
    Implements I_FORMULARIO

    Private OPERACION As String

#Region "Calculos de Conceptos Reales"

    ''' <summary>
    ''' Sets the salary concept "01" and adds it to the PGR1 accumulator. A captured Cap1 counts
    ''' days and also sets DNOM: 7 days at a SueldoDiario of 300 gives 2100 and DNOM = 7. A captured
    ''' Cap2 is a flat amount. When nothing was captured, the total comes from the gdtMAESTROSHRS
    ''' table row for this worker.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("01").Capturado Then
                        ' Cap1 takes priority over Cap2. If both are zero, the total is forced to
                        ' 0 rather than left at any earlier value.
                        If Not .Item("01").Cap1 = 0 Then
                            ' DNOM is assigned here, while p_02_SeptimoDia adds to it. When both
                            ' are captured, this method must run first or the seventh-day days are
                            ' lost.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf Not .Item("01").Cap2 = 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else

                        Dim datos() As DataRow
                        ' Trimming the key and doubling any apostrophe keeps the filter expression
                        ' valid for keys that contain a quote.
                        datos = gdtMAESTROSHRS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        ' With no matching row, Total is not touched and keeps whatever value it
                        ' held before this call.
                        If datos.Length > 0 Then
                            ' Only the first matching row is read, and a DBNull TOTAL becomes 0
                            ' instead of failing the CDbl conversion.
                            .Item("01").Total = CDbl(IIf(Not IsDBNull(datos(0)("TOTAL")), datos(0)("TOTAL"), 0))
                        End If
                    End If
                    ' Exento is 0, so the whole salary is taxable and Gravado equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is accumulated, not assigned. It therefore has to start from zero
                    ' before the concept methods run, and this method must run once per
                    ' calculation or the salary is counted twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With

            End With

        Catch EX As Exception
            MessageBox.Show("p_01_SUELDO_ : " & EX.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the seventh-day payment "02" from days times SueldoDiario. It feeds the day count
    ''' into DNOM and SEPD when captured, and reads it back from SEPD when not.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario

                        ' Adds to DNOM rather than replacing it, so DNOM ends as salary days plus
                        ' seventh days, for example 6 + 1 = 7.
                        mCONCEPTOS("DNOM").Total += .Cap1

                        ' Records the captured days in SEPD.Total so that SEPD reflects the user's
                        ' entry.
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ElseIf Not .Cap2 = 0 Then
                        ' Cap2 and then Cap3 are flat amounts, taken only when the preceding
                        ' fields are zero.
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The PagoVigencia parameter picks the day source: "NO" reads SEPD.Cap1, and
                    ' any other value reads SEPD.Total. With 1 day and a SueldoDiario of 300 the
                    ' total is 300.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Cap1 is overwritten so that the concept shows the day count actually
                        ' used.
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Refers to the same object as the With block, so the seventh day is fully taxable
                ' and is not added to PGR1 here.
                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02_SeptimoDia : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Deducts unjustified absences as a negative amount: 2 days at a SueldoDiario of 300 gives
    ''' -600. The counter concept DIASF is written when the concept was captured by days and read
    ''' when it was not.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02A")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        ' The -1 makes the concept reduce pay. A Cap2 or Cap3 amount is used
                        ' without a sign change, so a deduction entered that way must already be
                        ' negative.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Copies the counter into Cap1 so that the stored day count matches the total
                    ' computed on the next line.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                ' Gravado inherits the negative sign, which lowers the taxable base by the
                ' deducted amount.
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same deduction pattern as p_02A_FaltaInjust, with DINCAP as the day counter: days times
    ''' SueldoDiario times -1, or a captured Cap2 or Cap3 amount as given.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        ' Publishes the captured day count so that other calculations reading
                        ' DINCAP see it.
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' When not captured, the days must already be in DINCAP.Total. If they are
                    ' zero, the deduction is 0.
                    .Cap1 = mCONCEPTOS("DINCAP").Total
                    .Total = mCONCEPTOS("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02B_IncapEG : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same negative day-based deduction, with DIASM as the counter concept. For example, 3 days at
    ''' 250 gives -750.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The days are taken from DIASM.Total, so that counter must be filled before
                    ' this method runs.
                    .Cap1 = mCONCEPTOS("DIASM").Total
                    .Total = mCONCEPTOS("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same negative day-based deduction, with DIAST as the counter concept.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, Cap1 and Total both derive from DIAST.Total.
                    .Cap1 = mCONCEPTOS("DIAST").Total
                    .Total = mCONCEPTOS("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02D_IncapRT : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same negative day-based deduction, with DIASO as the counter concept.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from DIASO.Total, and zero days give a zero
                    ' deduction.
                    .Cap1 = mCONCEPTOS("DIASO").Total
                    .Total = mCONCEPTOS("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same negative day-based deduction, with DIASP as the counter concept.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from DIASP.Total.
                    .Cap1 = mCONCEPTOS("DIASP").Total
                    .Total = mCONCEPTOS("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same negative pattern with DIASR, so each counted unit deducts one full SueldoDiario: 2
    ''' units at 300 gives -600.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the units come from DIASR.Total.
                    .Cap1 = mCONCEPTOS("DIASR").Total
                    .Total = mCONCEPTOS("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02G_Retardos : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same negative day-based deduction, with DIASS as the counter concept.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from DIASS.Total.
                    .Cap1 = mCONCEPTOS("DIASS").Total
                    .Total = mCONCEPTOS("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02H_Suspendido : " & EX.Message)
        End Try

    End Function


    ''' <summary>
    ''' Same pattern as the absence concepts but without the -1, so days counted in DIASC are paid:
    ''' 2 days at 300 gives +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02I")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Cap2 = 0 Then
                        .Total = .Cap2
                    ElseIf Not .Cap3 = 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the days come from DIASC.Total.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Differs from its siblings. A captured Cap1 is an amount, not a day count, and Cap2 and Cap3
    ''' are ignored. Without a capture, the days in DPXP are multiplied by SueldoDiario, for example
    ''' 5 days at 300 gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02P")
                If .Capturado Then
                    If Not .Cap1 = 0 Then
                        ' The captured value is used as money directly, with no SueldoDiario
                        ' factor and no counter update.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Commissions do not check Capturado. The first nonzero of Cap1, Cap2 and Cap3 becomes the
    ''' total, and the result is added to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                'PAGO DE COMISIONES
                If .Item("03").Cap1 <> 0 Then
                    ' If all three capture fields are zero, none of the branches runs and Total
                    ' keeps its previous value before being added to PGR1.
                    .Item("03").Total = .Item("03").Cap1
                ElseIf Not .Item("03").Cap2 = 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf Not .Item("03").Cap3 = 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With
        Catch EX As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept "04" to a count in Cap1 times the rate gPARAMS02.CuartosExtras, plus a flat
    ''' amount in Cap2. For example, 2 × 150 + 50 = 350.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' The reset makes a concept that was not captured end at 0 instead of a stale
                ' value.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes pending days in DPEND and pays them as concept "05" at SueldoDiario per day. A
    ''' captured day count wins; otherwise the days are derived from the worker's last movement. The
    ''' result is added to PGR1.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                .Item("DPEND").Total = 0
                'SI EL USUARIO LA CAPTURO, ESTA SE LOQ UE PREVALECERA
                If .Item("DPEND").Capturado Then
                    ' A captured concept with Cap1 = 0 leaves "05" unchanged, although DPEND stays
                    ' at the 0 set above.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    'SI NO HA RECIBIDO PAGO EN EL PERIODO ANTERIOR Y SE DIO DE BAJA EN EL PERIODO ACTUAL ENTONCES OBTENEMOS LOS DIAS COMO EL TOTAL DE DIAS DEL PERIODO ACTUAL 
                    If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso ((mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt) And (mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt)) Then
                        ' Counts calendar days from the last movement to the start of the current
                        ' period. A movement on the 10th with the period starting on the 16th
                        ' gives 6 days.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        ' A movement dated after the period start would give a negative count, so
                        ' the count is clamped to 0.
                        If .Item("DPEND").Total < 0 Then
                            .Item("DPEND").Total = 0
                        End If
                        ' Cap1 mirrors the derived days so that "05" shows the count it was paid
                        ' for.
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                ' Runs on every path, so "05" is added to PGR1 even when neither branch set it.
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch EX As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Reimbursement "06" takes a captured Cap1 as its amount. When not captured, it keeps its
    ''' existing Total.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole reimbursement is exempt and nothing of it is taxable. Unlike salary,
                ' it is not added to PGR1.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With
        Catch EX As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & EX.Message)
        End Try

    End Function

#End Region
End Class
