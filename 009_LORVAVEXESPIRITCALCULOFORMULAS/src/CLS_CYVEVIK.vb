' Computes payroll concept amounts for one worker and one period by reading and writing entries of
' a shared concept collection, keyed by codes such as "01", "02A" or "DIASF". A function usually
' reads Cap1 as a count priced at the worker's SueldoDiario (or at a gPARAMS02 rate) when its
' entry is Capturado, falls back to Cap2 as a direct amount, and otherwise uses zero. When the
' entry is not captured, it takes its count from a companion entry instead. Several functions
' write companion entries (DNOM, SEPD, DIASF and others) that other functions read, so the
' caller's order decides what those reads see. Every function ends with Gravado equal to Total
' minus Exento and shows any exception in a message box instead of raising it.
Imports System.Windows.Forms
Partial Public Class CLS_CYVEVIK
    Implements I_FORMULARIO

    Dim OPERACION As String

    ''' <summary>
    ''' Fills concept "01" in three ways. A captured entry is priced from its own Cap1 or Cap2. A
    ''' captured DVIG supplies the day count. Otherwise the count comes from DVIG.Total and the
    ''' amount comes either from the vigencia routine or from that count times SueldoDiario. The
    ''' mANUALES, mSALDOS and mTIEMPoEXTRA arguments are not read here.
    ''' </summary>
    Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    'PROCESO PARA EL SUELDO EN EL PRIMER PERIODO
                    If .Item("01").Capturado Then
                        '''''''31/Sep/2009
                        '''''''Se manejan tres opciones para las incidencias
                        '''''''1.-Los dos campos viene llenos capturados y calculados el sistema toma la incidencia capturada para el calculo
                        '''''''2.-El sistema toma el importe calculado anteriormente y lo almacena en el concepto 01 para realizar el calculo
                        '''''''3.- El sistema toma en cuenta el importe de la incidencia capturada para el calculo pues solo muestra el texto la cantidad
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM.Total is assigned here, while p_02_SeptimoDia adds to it with
                            ' +=, so the sum holds both counts only if this function runs first;
                            ' in the other order this line overwrites the seventh-day days.
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' With SueldoDiario 300 and Cap1 7, Total becomes 2100 and DNOM.Total
                            ' becomes 7.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If

                    ' Reached only when "01" itself is not captured; the captured DVIG total is
                    ' treated as the day count and no kardex lookup or vigencia check takes place.
                    ElseIf .Item("DVIG").Capturado Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                    Else

                        '''''''31/Sep/2009
                        '''''''Sino se ha capturado incidencias realiza el calculo normal consigue el importe calculado en el concepto DVIG
                        '''''''para calcular el concepto 01 debido a que esto conceptos solo contienen los dias siete dias o los dias del mes completo
                        ''''''' que son los mismos que percibe en el periodo.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        ' Runs on every non-captured path, before the vigencia check, whatever the
                        ' value of modo.
                        mTRABAJADOR.LoadKardexBasico()
                        ' Because And does not short-circuit, GetValidaSueldosVigenciaMovimiento
                        ' is called even when modo is not "N"; only the combination of a True
                        ' result and mode "N" selects the vigencia path.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                            ' On this path Total is taken directly from vig_sueldo_diario as set
                            ' by the call above, not multiplied by Cap1; Cap1 still keeps the DVIG
                            ' day count.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else

                            ' Example: DVIG.Total 15 and SueldoDiario 250 give Total 3750.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If

                    End If

                    'DETERMINACION DEL EXENTO
                    .Item("01").Exento = 0
                    ' Exento is forced to zero, so the whole Total is gravado.
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    'DETERMINACION DEL EXENTO

                End With
            End With
        Catch ex As Exception
            ' The exception is only displayed; any values already written to "01" or DNOM before
            ' the failure stay in the collection.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    '18/Ago/2010
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Prices concept "02" from a day count. A captured Cap1 also adds to DNOM and sets SEPD,
        ' which is why p_01_Sueldo, which assigns DNOM, has to run before this. A captured Cap2 is
        ' a direct amount.
        Try
            With mCONCEPTOS.Item("02")
                'Primer periodo
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' Accumulates rather than assigns, so if the function runs twice in one
                        ' calculation the days are counted twice in DNOM.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                Else
                    '''''28/jul/2010 Se valida si se realiza el pago en vigencias o no.-
                    If gPARAMS02.PagoVigencia = "NO" Then
                        'Periodos restantes
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        'Periodos restantes
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' Example: Cap1 1 from SEPD and SueldoDiario 300 give Total 300.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'DETERMINACION DEL EXENTO PARA EL SEPTIMO DIA
                mCONCEPTOS.Item("02").Exento = 0

                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
                'DETERMINACION DEL EXENTO PARA EL SEPTIMO DIA
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction "02A" as a negative amount. A captured day count is stored in DIASF and
    ''' priced at SueldoDiario. A non-captured run reads its count back from DIASF. Functions 02B to
    ''' 02G repeat this pattern, each with its own companion key.
    ''' </summary>
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Recording the count in DIASF keeps the companion entry in step with the
                        ' captured days, so the non-captured branch reads the same count.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Example: Cap1 2 and SueldoDiario 300 give Total -600.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1


                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If

                    ' Forces any captured result to be non-positive: a Cap2 entered as 500 or as
                    ' -500 both end as -500, and zero stays zero.
                    If .Total > 0 Then .Total = .Total * -1
                Else


                    ' If DIASF has no days, both Cap1 and Total end as zero.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If

                .Exento = 0

                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
    '18/Ago/2010
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1


                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    Else
                        .Total = 0
                    End If
                    ' A captured Cap2 typed as a positive amount is flipped here, so the deduction
                    ' is always zero or negative.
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
    ''' Same negative-deduction pattern, with DIASM as the companion day count; for example, 4 days
    ''' at a SueldoDiario of 200 give -800.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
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
    ''' Same negative-deduction pattern, with DIAST as the companion day count.
    ''' </summary>
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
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
    ''' Same negative-deduction pattern, with DIASO as the companion day count.
    ''' </summary>
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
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
    ''' Same negative-deduction pattern, with DIASP as the companion day count.
    ''' </summary>
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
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
    ''' Same negative-deduction pattern, with DIASR as the companion day count, priced at a full
    ''' SueldoDiario per unit.
    ''' </summary>
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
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
    ''' Follows the deduction pattern with DIASS as the companion key but also accepts Cap3 as a
    ''' direct amount. It has no sign-forcing step, so Cap2 or Cap3 amounts keep the sign they were
    ''' entered with, while the Cap1 and non-captured paths produce negative totals.
    ''' </summary>
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ' Checked only when both Cap1 and Cap2 are zero.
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
    ''' Unlike the deduction functions, concept "02I" is positive: days from Cap1, or from DIASC
    ''' when not captured, times SueldoDiario, with no -1 factor.
    ''' </summary>
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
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
    ''' Positive like "02I", using DPXP as the companion day count; for example, 5 days at 300 give
    ''' 1500.
    ''' </summary>
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DPXP").Total = .Cap1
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


    '18/Ago/2010
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured entry changes Total, using Cap1 as the amount itself; otherwise
                ' whatever Total the collection already held is kept and made fully gravado.
                If .Item("03").Capturado Then .Item("03").Total = .Item("03").Cap1

                '*****DETERMINAR EL EXENTO*****
                .Item("03").Exento = 0
                'DETERMINACION DEL GRAVADO 
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

                '*****DETERMINAR EL EXENTO*****
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try
    End Function

    '8-09-2010
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' This empty table is replaced by the result of CalculoCuartosExtras on the non-captured
        ' path.
        Dim dtb_cuartos As New DataTable
        Try
            With mCONCEPTOS
                Dim row As DataRow
                Dim importe As Double = 0
                Dim cuartos As Integer = 0
                ' Resetting Total first means a non-captured run that gets Nothing back from the
                ' calculation leaves "04" at zero instead of at an earlier value.
                .Item("04").Total = 0

                '*****DETERMINAR EL TOTAL*****

                If .Item("04").Capturado Then

                    If .Item("04").Cap1 <> 0 Then
                        'POR CANTIDAD
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    ElseIf .Item("04").Cap2 <> 0 Then
                        'POR VALOR
                        .Item("04").Total = .Item("04").Cap2
                    Else
                        .Item("04").Total = 0
                    End If
                Else

                    ' The company and worker keys are trimmed, the period dates bound the search,
                    ' and the form key is uppercased and trimmed before the query.
                    dtb_cuartos = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim,
                                            mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper().Trim)

                    If Not dtb_cuartos Is Nothing Then

                        ' With an empty table, importe and cuartos keep their zero defaults, so
                        ' Cap1 and Total are both set to zero below.
                        If dtb_cuartos.Rows.Count > 0 Then
                            ' Only the first row is read; any further rows are ignored.
                            row = dtb_cuartos.Rows(0)

                            ' A DBNull column becomes 0 before conversion, because CDbl or CInt on
                            ' DBNull would throw.
                            importe = CDbl(IIf(Not IsDBNull(row("COSTO_TOTAL")), row("COSTO_TOTAL"), 0))
                            cuartos = CInt(IIf(Not IsDBNull(row("TOTAL_CUARTOS")), row("TOTAL_CUARTOS"), 0))

                        End If

                        'SE ASIGNAN LOS IMPORTES DE LOS CUARTOS EXTRAS Y SUS CUARTOS TOTALES AL CONCEPTO 04 EN SUS RESPECTIVOS CAMPOS
                        .Item("04").Cap1 = cuartos
                        ' The Total is the COSTO_TOTAL from the query, not Cap1 times the rate.
                        .Item("04").Total = importe

                    End If
                End If
                '*****DETERMINAR EL EXENTO*****
                .Item("04").Exento = 0
                'DETERMINACION DEL GRAVADO 
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
                '*****DETERMINAR EL EXENTO*****
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    '8-09-2010
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Pays pending days as concept "05". A captured DPEND takes priority, then a captured
        ' "05", and otherwise days are computed from the worker's last movement when it fell
        ' inside the previous period.
        Try
            With mCONCEPTOS
                '*****DETERMINAR EL TOTAL*****
                .Item("DPEND").Total = 0
                ' Both entries start at zero, so any path that assigns nothing leaves them zeroed.
                .Item("05").Total = 0
                If .Item("DPEND").Capturado Then 'CONCEPTO ANUAL 
                    ' A captured DPEND with Cap1 zero leaves both DPEND and "05" at zero.
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1 'DIAS PENDIENTES
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf .Item("05").Capturado Then
                    'DIAS PENDIENTES CONCEPTO 05
                    If .Item("05").Cap1 <> 0 Then .Item("05").Total = .Item("05").Cap1 'DIAS PENDIENTES
                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso (DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaInicialPeriodoAnt) >= 0 And DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaFinalPeriodoAnt) <= 0) Then
                    ' DayOfYear counts whole days in DateDiff; a movement on the 10th and a period
                    ' starting on the 16th give 6 days, which at a SueldoDiario of 200 pay 1200.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                    ' A movement dated after the period start would give a negative count, so it
                    ' is clamped to zero.
                    If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If

                '*****DETERMINAR EL EXENTO*****
                .Item("05").Exento = 0
                'DETERMINACION DEL GRAVADO 
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
                '*****DETERMINAR EL EXENTO*****
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function


    '18/Ago/2010
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole Total is exempt, including a Total that was already set before this
                ' call when the entry is not captured.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    '===============================================================================================
    'Description :FUNCION PARA EL CALCULO DE LA JUBILACION I PENSION
    'Creacion : 30/MAY/2019
    'Parametros : 1.-mTRABAJADOR  
    '2.-mPERIODO 
    '3.- mCONCEPTOS 
    '==============================================================================================
    Function p_07_JUBILACION_PENSION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes only the worker, period and concepts, unlike the other concept functions.
        Dim pvExento As Double
        Dim gUMA As Double = gPARAMS02.UMA_Diario

        Try
            With mCONCEPTOS

                ' Clearing Exento, Gravado and EX07 first means a non-captured run ends with all
                ' three at zero, whatever Total holds.
                .Item("07").Exento = 0
                .Item("07").Gravado = 0
                .Item("EX07").Total = 0

                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1

                    ' The exempt ceiling scales with UMA_Diario; a UMA of 100 gives 100 × 90 × 365
                    ' = 3,285,000.
                    Dim maxExento As Double = gUMA * 90 * 365

                    ' Exempt is the smaller of Total and the ceiling. With that ceiling, a Total
                    ' of 4,000,000 gives 3,285,000 exempt and 715,000 gravado, while a Total of
                    ' 1,000,000 is fully exempt.
                    pvExento = CDbl(IIf(.Item("07").Total > maxExento, maxExento, .Item("07").Total))

                    .Item("07").Exento = pvExento
                    .Item("07").Gravado = .Item("07").Total - pvExento
                    ' EX07 mirrors the exempt part so other code can read it as a separate
                    ' concept.
                    .Item("EX07").Total = pvExento

                End If
            End With
        Catch ex As Exception
            ' The resets above have already run by this point, so a failure leaves "07" with zero
            ' exempt and gravado.
            MessageBox.Show("p_07_JUBILACION_PENSION_ : " & ex.Message)
        End Try
    End Function

End Class
