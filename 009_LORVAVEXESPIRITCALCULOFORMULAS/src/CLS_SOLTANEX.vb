' Each routine computes one payroll concept for one worker and period by changing records in a
' shared concept collection keyed by code, and returns no value of its own. Most follow one
' pattern: if the concept was captured, Cap1 is a day count multiplied by the worker's
' SueldoDiario, and Cap2 or Cap3 are amounts used as entered. If it was not captured, the day
' count is read from the Total of a companion record, such as DIASF. Deductions are negated, and
' Exento is then zeroed so that Gravado equals Total. p_02_SeptimoDia can read the "01" total, so
' p_01_Sueldo must run first, and several routines add into the PGR1 record.
Imports ConsoftLogic
Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Computes salary concept "01" from a captured day count, a captured amount, or days taken
    ''' from DVIG or DNOM. For example, with SueldoDiario 300 and a captured Cap1 of 7, DNOM becomes
    ''' 7 and the total is 2100. In the uncaptured path, modo must be "N" before the period-movement
    ''' amount replaces days times wage. mANUALES, mSALDOS and mTIEMPoEXTRA are not read here.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' In a captured entry, Cap1 (days) takes priority over Cap2 (amount), and both
                    ' being zero gives a total of zero.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' The captured day count overwrites DNOM's total rather than adding to
                            ' it, so anything DNOM held before is lost.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' When "01" itself was not captured but DVIG was, DVIG's total becomes the
                        ' day count, and the kardex/validity logic below is skipped.
                        If .Item("DVIG").Capturado Then
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        Else
                            ' Only the exact string "NO" selects DNOM as the day source. Any other
                            ' PagoVigencia value, including an empty one, selects DVIG.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Item("01").Cap1 = .Item("DNOM").Total
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                            End If

                            ' The kardex is reloaded on each uncaptured, non-DVIG call, before the
                            ' validity check, whichever branch that check then takes.
                            mTRABAJADOR.LoadKardexBasico()
                            ' And, unlike AndAlso, evaluates GetValidaSueldosVigenciaMovimiento
                            ' even when modo is not "N". Any side effects of that call happen in
                            ' every mode.
                            If (mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N") Then
                                ' This call is expected to leave the worker's vig_sueldo_diario
                                ' filled in. The next line uses that value as the whole total, not
                                ' multiplied by Cap1, although Cap1 still holds the day count
                                ' chosen above.
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                ' Plain case: days times daily wage. For example, 15 days at 250
                                ' gives 3750.
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            End If

                        End If

                    End If
                    ' The concept is treated as fully taxable: Exento is forced to 0, so Gravado
                    ' equals Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is a running sum. Calling this routine twice for the same worker
                    ' without resetting PGR1 adds the salary twice.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

        Catch ex As Exception
            ' Any failure, such as a missing concept key, is only reported in a message box.
            ' Writes made before the failure, for instance to DNOM, stay in place.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes seventh-day concept "02" only for periods whose Categoria starts with "S". Captured
    ''' input uses Cap1 days × wage, Cap2 or Cap3. Otherwise the total is either 0.1666 of the "01"
    ''' total or one sixth of the daily wage per DVIG day. The first of those needs p_01_Sueldo to
    ''' have already set "01".
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miSEPTIMO As CLS_CONCEPTO
            With mPERIODO
                miSEPTIMO = mCONCEPTOS.Item("02")
                ' The total is reset first, so periods outside category "S" end with a zero total.
                ' Their Exento and Gravado are left as they were.
                miSEPTIMO.Total = 0
                ' Only the first character of Categoria is compared. An empty Categoria yields an
                ' empty string and never matches.
                If Mid(.Categoria, 1, 1) = "S" Then
                    If miSEPTIMO.Capturado Then
                        If miSEPTIMO.Cap1 <> 0 Then
                            miSEPTIMO.Total = (miSEPTIMO.Cap1 * mTRABAJADOR.SueldoDiario)
                            ' Unlike p_01_Sueldo, which assigns DNOM, this adds to it. With 7
                            ' captured salary days and 1 captured seventh day, DNOM ends at 8.
                            ' SEPD is set to the same Cap1.
                            mCONCEPTOS.Item("DNOM").Total += miSEPTIMO.Cap1
                            mCONCEPTOS.Item("SEPD").Total = miSEPTIMO.Cap1
                        ElseIf miSEPTIMO.Cap2 <> 0 Then
                            ' Cap2 and then Cap3 are taken as finished amounts, and neither
                            ' changes DNOM or SEPD.
                            miSEPTIMO.Total = miSEPTIMO.Cap2

                        ElseIf miSEPTIMO.Cap3 <> 0 Then
                            miSEPTIMO.Total = miSEPTIMO.Cap3
                        Else
                            miSEPTIMO.Total = 0
                        End If
                    Else
                        ' The day count recorded in Cap1 comes from SEPD's Cap1 when PagoVigencia
                        ' is "NO", and from SEPD's Total otherwise. Neither branch below
                        ' multiplies by this Cap1.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            miSEPTIMO.Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                        Else
                            miSEPTIMO.Cap1 = mCONCEPTOS.Item("SEPD").Total
                        End If

                        mTRABAJADOR.LoadKardexBasico()
                        ' This check has no modo condition, unlike the one in p_01_Sueldo, so it
                        ' applies in every calling mode.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) Then
                            ' 0.1666 of the salary total. For example, a "01" total of 2100 gives
                            ' 349.86.
                            miSEPTIMO.Total = mCONCEPTOS.Item("01").Total * 0.1666
                        Else
                            ' Daily wage divided by 6, times DVIG days. For example, 300 / 6 × 6
                            ' days gives 300.
                            miSEPTIMO.Total = ((mTRABAJADOR.SueldoDiario / 6) * mCONCEPTOS.Item("DVIG").Total)
                        End If

                    End If
                    ' These two lines sit inside the category "S" test, so only those periods get
                    ' their taxable split recalculated.
                    mCONCEPTOS.Item("02").Exento = 0
                    mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unjustified-absence deduction "02A". Captured Cap1 days are stored in DIASF and charged as a
    ''' negative amount: 2 days at 300 gives -600. Uncaptured, the days come from DIASF.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miFALTAINJUST As CLS_CONCEPTO
            miFALTAINJUST = mCONCEPTOS.Item("02A")
            If miFALTAINJUST.Capturado Then
                If miFALTAINJUST.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASF").Total = miFALTAINJUST.Cap1
                    miFALTAINJUST.Total = ((miFALTAINJUST.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miFALTAINJUST.Cap2 <> 0 Then
                    ' Captured amounts in Cap2 and Cap3 are not negated. To make them deductions,
                    ' they must be entered with a negative sign.
                    miFALTAINJUST.Total = miFALTAINJUST.Cap2
                ElseIf miFALTAINJUST.Cap3 <> 0 Then
                    miFALTAINJUST.Total = miFALTAINJUST.Cap3
                Else
                    miFALTAINJUST.Total = 0
                End If
            Else
                ' The day count is copied into Cap1, so the record shows the days that produced
                ' its total.
                miFALTAINJUST.Cap1 = mCONCEPTOS.Item("DIASF").Total
                miFALTAINJUST.Total = ((mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            ' Exento is 0, so a negative Total gives an equally negative Gravado, which lowers the
            ' taxable base.
            miFALTAINJUST.Exento = 0
            miFALTAINJUST.Gravado = miFALTAINJUST.Total - miFALTAINJUST.Exento
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sickness-incapacity deduction "02B". It follows the 02A pattern with DINCAP as the day
    ''' holder: captured Cap1 days are written there, and uncaptured runs read them back. The total
    ''' is negative, for example 3 days at 200 gives -600.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miINCAPACIDAD As CLS_CONCEPTO
            miINCAPACIDAD = mCONCEPTOS.Item("02B")
            If miINCAPACIDAD.Capturado Then
                If miINCAPACIDAD.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DINCAP").Total = miINCAPACIDAD.Cap1
                    miINCAPACIDAD.Total = ((miINCAPACIDAD.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miINCAPACIDAD.Cap2 <> 0 Then
                    ' Cap2 is checked before Cap3, so Cap3 counts only when both Cap1 and Cap2 are
                    ' zero.
                    miINCAPACIDAD.Total = miINCAPACIDAD.Cap2
                ElseIf miINCAPACIDAD.Cap3 <> 0 Then
                    miINCAPACIDAD.Total = miINCAPACIDAD.Cap3
                Else
                    miINCAPACIDAD.Total = 0
                End If
            Else
                miINCAPACIDAD.Cap1 = mCONCEPTOS.Item("DINCAP").Total
                miINCAPACIDAD.Total = ((mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            miINCAPACIDAD.Exento = 0
            miINCAPACIDAD.Gravado = miINCAPACIDAD.Total - miINCAPACIDAD.Exento
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Maternity-incapacity deduction "02C", using DIASM as its day holder in both directions, with
    ''' the total negated as days × daily wage.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miINCAPACIDAD As CLS_CONCEPTO
            miINCAPACIDAD = mCONCEPTOS.Item("02C")
            If miINCAPACIDAD.Capturado Then
                If miINCAPACIDAD.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASM").Total = miINCAPACIDAD.Cap1
                    miINCAPACIDAD.Total = ((miINCAPACIDAD.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miINCAPACIDAD.Cap2 <> 0 Then
                    miINCAPACIDAD.Total = miINCAPACIDAD.Cap2
                ElseIf miINCAPACIDAD.Cap3 <> 0 Then
                    miINCAPACIDAD.Total = miINCAPACIDAD.Cap3
                Else
                    miINCAPACIDAD.Total = 0
                End If
            Else
                ' Uncaptured runs read DIASM and copy that value into Cap1 alongside the computed
                ' total.
                miINCAPACIDAD.Cap1 = mCONCEPTOS.Item("DIASM").Total
                miINCAPACIDAD.Total = ((mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            miINCAPACIDAD.Exento = 0
            miINCAPACIDAD.Gravado = miINCAPACIDAD.Total - miINCAPACIDAD.Exento
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Work-risk incapacity deduction "02D", using DIAST as its day holder. A captured Cap1 of 4 at
    ''' 150 per day gives -600.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miINCAPACIDAD As CLS_CONCEPTO
            miINCAPACIDAD = mCONCEPTOS.Item("02D")
            If miINCAPACIDAD.Capturado Then
                If miINCAPACIDAD.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIAST").Total = miINCAPACIDAD.Cap1
                    miINCAPACIDAD.Total = ((miINCAPACIDAD.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miINCAPACIDAD.Cap2 <> 0 Then
                    miINCAPACIDAD.Total = miINCAPACIDAD.Cap2
                ElseIf miINCAPACIDAD.Cap3 <> 0 Then
                    miINCAPACIDAD.Total = miINCAPACIDAD.Cap3
                Else
                    miINCAPACIDAD.Total = 0
                End If
            Else
                ' DIAST supplies both Cap1 and the multiplier, so a zero or absent day count
                ' yields a zero total.
                miINCAPACIDAD.Cap1 = mCONCEPTOS.Item("DIAST").Total
                miINCAPACIDAD.Total = ((mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            miINCAPACIDAD.Exento = 0
            miINCAPACIDAD.Gravado = miINCAPACIDAD.Total - miINCAPACIDAD.Exento
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction "02E", using DIASO as its day holder: captured Cap1 is written to DIASO and
    ''' charged as negative days × wage, and uncaptured runs read DIASO back.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miPERMChico As CLS_CONCEPTO
            miPERMChico = mCONCEPTOS.Item("02E")
            If miPERMChico.Capturado Then
                If miPERMChico.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASO").Total = miPERMChico.Cap1
                    miPERMChico.Total = ((miPERMChico.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miPERMChico.Cap2 <> 0 Then
                    ' Amount entries take precedence only when Cap1 is zero and are kept with the
                    ' sign they were captured with.
                    miPERMChico.Total = miPERMChico.Cap2
                ElseIf miPERMChico.Cap3 <> 0 Then
                    miPERMChico.Total = miPERMChico.Cap3
                Else
                    miPERMChico.Total = 0
                End If
            Else
                miPERMChico.Cap1 = mCONCEPTOS.Item("DIASO").Total
                miPERMChico.Total = ((mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            miPERMChico.Exento = 0
            miPERMChico.Gravado = miPERMChico.Total - miPERMChico.Exento
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unpaid-permission deduction "02F", using DIASP as its day holder. The days are charged at
    ''' the full daily wage and negated.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miPERMSINSUEl As CLS_CONCEPTO
            miPERMSINSUEl = mCONCEPTOS.Item("02F")
            If miPERMSINSUEl.Capturado Then
                If miPERMSINSUEl.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASP").Total = miPERMSINSUEl.Cap1
                    miPERMSINSUEl.Total = ((miPERMSINSUEl.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miPERMSINSUEl.Cap2 <> 0 Then
                    miPERMSINSUEl.Total = miPERMSINSUEl.Cap2
                ElseIf miPERMSINSUEl.Cap3 <> 0 Then
                    miPERMSINSUEl.Total = miPERMSINSUEl.Cap3
                Else
                    miPERMSINSUEl.Total = 0
                End If
            Else
                ' Uncaptured runs take the DIASP total, so the routine that fills DIASP must run
                ' before this one.
                miPERMSINSUEl.Cap1 = mCONCEPTOS.Item("DIASP").Total
                miPERMSINSUEl.Total = ((mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            miPERMSINSUEl.Exento = 0
            miPERMSINSUEl.Gravado = miPERMSINSUEl.Total - miPERMSINSUEl.Exento
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Lateness deduction "02G". Captured Cap1 is written to DIASR as a day count and charged as
    ''' negative days × daily wage. For example, 0.5 at 300 gives -150.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miRETARDOS As CLS_CONCEPTO
            miRETARDOS = mCONCEPTOS.Item("02G")
            If miRETARDOS.Capturado Then
                If miRETARDOS.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASR").Total = miRETARDOS.Cap1
                    miRETARDOS.Total = ((miRETARDOS.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miRETARDOS.Cap2 <> 0 Then
                    miRETARDOS.Total = miRETARDOS.Cap2
                ElseIf miRETARDOS.Cap3 <> 0 Then
                    miRETARDOS.Total = miRETARDOS.Cap3
                Else
                    miRETARDOS.Total = 0
                End If
            Else
                ' Without capture, DIASR supplies the days, and the record's Cap1 is overwritten
                ' with them.
                miRETARDOS.Cap1 = mCONCEPTOS.Item("DIASR").Total
                miRETARDOS.Total = ((mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            miRETARDOS.Exento = 0
            miRETARDOS.Gravado = miRETARDOS.Total - miRETARDOS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Suspension deduction "02H", using DIASS as its day holder, with the same captured/uncaptured
    ''' split and negative total as 02A.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miSSS As CLS_CONCEPTO
            miSSS = mCONCEPTOS.Item("02H")
            If miSSS.Capturado Then
                If miSSS.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASS").Total = miSSS.Cap1
                    miSSS.Total = ((miSSS.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miSSS.Cap2 <> 0 Then
                    miSSS.Total = miSSS.Cap2
                ElseIf miSSS.Cap3 <> 0 Then
                    miSSS.Total = miSSS.Cap3
                Else
                    miSSS.Total = 0
                End If
            Else
                ' DIASS is read and copied into Cap1, and its value times SueldoDiario is negated
                ' into Total.
                miSSS.Cap1 = mCONCEPTOS.Item("DIASS").Total
                miSSS.Total = ((mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            miSSS.Exento = 0
            miSSS.Gravado = miSSS.Total - miSSS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Paid-permission concept "02I". It is shaped like the deductions, with DIASC as its day
    ''' holder, but its total is not negated: 2 days at 300 gives +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miPERMCSUELDO As CLS_CONCEPTO
            miPERMCSUELDO = mCONCEPTOS.Item("02I")
            If miPERMCSUELDO.Capturado Then
                If miPERMCSUELDO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASC").Total = miPERMCSUELDO.Cap1
                    miPERMCSUELDO.Total = ((miPERMCSUELDO.Cap1) * mTRABAJADOR.SueldoDiario)
                ElseIf miPERMCSUELDO.Cap2 <> 0 Then
                    miPERMCSUELDO.Total = miPERMCSUELDO.Cap2
                ElseIf miPERMCSUELDO.Cap3 <> 0 Then
                    miPERMCSUELDO.Total = miPERMCSUELDO.Cap3
                Else
                    miPERMCSUELDO.Total = 0
                End If
            Else
                ' DIASC supplies the days when nothing was captured, and the result is positive.
                miPERMCSUELDO.Cap1 = mCONCEPTOS.Item("DIASC").Total
                miPERMCSUELDO.Total = ((mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario))
            End If
            miPERMCSUELDO.Exento = 0
            miPERMCSUELDO.Gravado = miPERMCSUELDO.Total - miPERMCSUELDO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "02J", using DIASX as its day holder. Days × daily wage are paid as a positive
    ''' amount, and Cap2 or Cap3 are used as captured amounts.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miDONXVAC As CLS_CONCEPTO
            miDONXVAC = mCONCEPTOS.Item("02J")
            If miDONXVAC.Capturado Then
                If miDONXVAC.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASX").Total = miDONXVAC.Cap1
                    miDONXVAC.Total = ((miDONXVAC.Cap1) * mTRABAJADOR.SueldoDiario)
                ElseIf miDONXVAC.Cap2 <> 0 Then
                    miDONXVAC.Total = miDONXVAC.Cap2
                ElseIf miDONXVAC.Cap3 <> 0 Then
                    miDONXVAC.Total = miDONXVAC.Cap3
                Else
                    miDONXVAC.Total = 0
                End If
            Else
                ' Without capture, DIASX's total becomes both Cap1 and the multiplier for the
                ' daily wage.
                miDONXVAC.Cap1 = mCONCEPTOS.Item("DIASX").Total
                miDONXVAC.Total = ((mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario))
            End If
            miDONXVAC.Exento = 0
            miDONXVAC.Gravado = miDONXVAC.Total - miDONXVAC.Exento
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A second calculation for the same "02J" record as p_02J_DescansoXVac. Here captured Cap1 is
    ''' taken as an amount, not days, and the result is also added to PGR1. If both routines run,
    ''' the later one sets 02J's Total, and only this one changes PGR1.
    ''' </summary>
    Public Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("02J").Capturado Then
                        ' Cap2 and Cap3 are ignored here. A captured entry with only Cap2 set
                        ' gives a total equal to Cap1, which may be zero.
                        .Item("02J").Total = .Item("02J").Cap1
                    Else
                        .Item("02J").Cap1 = .Item("DIASX").Total
                        .Item("02J").Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                    End If
                    ' The addition to PGR1 happens before Exento and Gravado are set, but uses
                    ' only Total, so the order of these three lines does not change the result.
                    .Item("PGR1").Total += .Item("02J").Total
                    .Item("02J").Exento = 0
                    .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "02K": a captured Cap1 is used as the amount. Without capture, Total is left as the
    ''' record already held it and is still added to PGR1.
    ''' </summary>
    Public Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("02K").Capturado Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                ' PGR1 receives the total whether or not the concept was captured, so an
                ' uncaptured 02K still contributes whatever Total it arrived with.
                .Item("PGR1").Total += .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Justified-absence deduction "02L". Captured Cap1 days are written to DIASL. Uncaptured runs
    ''' read their days from DIASJ, and in both cases the days are charged as negative days × daily
    ''' wage.
    ''' </summary>
    Public Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mFALJUST As CLS_CONCEPTO
            mFALJUST = mCONCEPTOS.Item("02L")
            If mFALJUST.Capturado Then
                If mFALJUST.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASL").Total = mFALJUST.Cap1
                    mFALJUST.Total = ((mFALJUST.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf mFALJUST.Cap2 <> 0 Then
                    mFALJUST.Total = mFALJUST.Cap2
                ElseIf mFALJUST.Cap3 <> 0 Then
                    mFALJUST.Total = mFALJUST.Cap3
                Else
                    mFALJUST.Total = 0
                End If
            Else
                ' The day source for the uncaptured path is DIASJ. For example, 1 day at 300 gives
                ' -300.
                mFALJUST.Cap1 = mCONCEPTOS.Item("DIASJ").Total
                mFALJUST.Total = ((mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            mFALJUST.Exento = 0
            mFALJUST.Gravado = mFALJUST.Total - mFALJUST.Exento
        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction "02U", using DIASU as its day holder. Captured Cap1 days are stored and negated
    ''' against the daily wage, and uncaptured runs read DIASU back.
    ''' </summary>
    Public Function p_02U_PermisoSinGoceApoyo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERSINSINAPOYO As CLS_CONCEPTO
            mPERSINSINAPOYO = mCONCEPTOS.Item("02U")
            If mPERSINSINAPOYO.Capturado Then
                If mPERSINSINAPOYO.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASU").Total = mPERSINSINAPOYO.Cap1
                    mPERSINSINAPOYO.Total = ((mPERSINSINAPOYO.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf mPERSINSINAPOYO.Cap2 <> 0 Then
                    mPERSINSINAPOYO.Total = mPERSINSINAPOYO.Cap2
                ElseIf mPERSINSINAPOYO.Cap3 <> 0 Then
                    mPERSINSINAPOYO.Total = mPERSINSINAPOYO.Cap3
                Else
                    mPERSINSINAPOYO.Total = 0
                End If
            Else
                ' The DIASU total is copied into Cap1 and multiplied by SueldoDiario, then
                ' negated.
                mPERSINSINAPOYO.Cap1 = mCONCEPTOS.Item("DIASU").Total
                mPERSINSINAPOYO.Total = ((mCONCEPTOS.Item("DIASU").Total * mTRABAJADOR.SueldoDiario * -1))
            End If
            mPERSINSINAPOYO.Exento = 0
            mPERSINSINAPOYO.Gravado = mPERSINSINAPOYO.Total - mPERSINSINAPOYO.Exento
        Catch ex As Exception
            MessageBox.Show("p_02U_PermisoSinGoceApoyo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Contingency paid-permission concept "02Z", using DIASZ as its day holder, with a positive
    ''' total of days × daily wage. For example, 5 days at 200 gives 1000.
    ''' </summary>
    Public Function p_02Z_PermisoConGoceContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mPERCONGCONT As CLS_CONCEPTO
            mPERCONGCONT = mCONCEPTOS.Item("02Z")
            If mPERCONGCONT.Capturado Then
                If mPERCONGCONT.Cap1 <> 0 Then
                    mCONCEPTOS.Item("DIASZ").Total = mPERCONGCONT.Cap1
                    mPERCONGCONT.Total = ((mPERCONGCONT.Cap1) * mTRABAJADOR.SueldoDiario)
                ElseIf mPERCONGCONT.Cap2 <> 0 Then
                    mPERCONGCONT.Total = mPERCONGCONT.Cap2
                ElseIf mPERCONGCONT.Cap3 <> 0 Then
                    mPERCONGCONT.Total = mPERCONGCONT.Cap3
                Else
                    mPERCONGCONT.Total = 0
                End If
            Else
                ' Uncaptured runs read DIASZ. The total stays positive, unlike the deduction
                ' routines above.
                mPERCONGCONT.Cap1 = mCONCEPTOS.Item("DIASZ").Total
                mPERCONGCONT.Total = ((mCONCEPTOS.Item("DIASZ").Total * mTRABAJADOR.SueldoDiario))
            End If
            mPERCONGCONT.Exento = 0
            mPERCONGCONT.Gravado = mPERCONGCONT.Total - mPERCONGCONT.Exento
        Catch ex As Exception
            MessageBox.Show("p_02Z_PermisoConGoceContingencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "02M" changes its total only when captured. Cap1 days are negated against the daily
    ''' wage, Cap2 is used as entered, and Cap3 is not consulted. No day-holder record is written.
    ''' </summary>
    Public Function p_02M_DiasPagadosMas(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miDIASPAGOMAS As CLS_CONCEPTO
            miDIASPAGOMAS = mCONCEPTOS.Item("02M")
            If miDIASPAGOMAS.Capturado Then
                If miDIASPAGOMAS.Cap1 <> 0 Then
                    miDIASPAGOMAS.Total = ((miDIASPAGOMAS.Cap1) * mTRABAJADOR.SueldoDiario * -1)
                ElseIf miDIASPAGOMAS.Cap2 <> 0 Then
                    miDIASPAGOMAS.Total = miDIASPAGOMAS.Cap2
                Else
                    miDIASPAGOMAS.Total = 0
                End If
            End If
            ' This split also runs when nothing was captured. In that case it uses whatever Total
            ' the record arrived with.
            miDIASPAGOMAS.Exento = 0
            miDIASPAGOMAS.Gravado = miDIASPAGOMAS.Total - miDIASPAGOMAS.Exento
        Catch ex As Exception
            MessageBox.Show("p_02M_DiasPagadosMas : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Paternity-permission concept "02P". A captured Cap1 is used directly as the amount.
    ''' Otherwise the DPXP days times the daily wage give a positive total, for example 5 days at
    ''' 300 gives 1500.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miPermPaternidad As CLS_CONCEPTO
            miPermPaternidad = mCONCEPTOS.Item("02P")
            If miPermPaternidad.Capturado Then
                If miPermPaternidad.Cap1 <> 0 Then
                    miPermPaternidad.Total = miPermPaternidad.Cap1
                Else
                    miPermPaternidad.Total = 0
                End If
            Else

                ' DPXP is only read here. Nothing in this routine writes it, so its day count must
                ' already be in the collection.
                miPermPaternidad.Cap1 = mCONCEPTOS.Item("DPXP").Total
                miPermPaternidad.Total = ((mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario))
            End If
            miPermPaternidad.Exento = 0
            miPermPaternidad.Gravado = miPermPaternidad.Total - miPermPaternidad.Exento
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

End Class
