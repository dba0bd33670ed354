' Computes standard payroll concepts for one worker. Each Public Function reads and writes entries
' of the shared concept collection, keyed by codes such as "01", "02A" or "04". Most of them let a
' captured value win: Cap1 holds days or units, and Cap2 or Cap3 hold ready amounts. When nothing
' is captured, Total is derived from a companion counter concept (DVIG, SEPD, DIASF and others)
' times the worker's SueldoDiario. Every function then sets Exento to zero and Gravado to Total,
' so the whole amount is taxable. Because some functions write counters such as DNOM and SEPD, and
' several add into PGR1, the order and number of calls matter; errors only raise a MessageBox and
' each function returns Nothing.
Imports MinetraLogic.CLS_CONCEPTOS_01000
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT


Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

    'Este codigo esta en su forma ORIGINAL y es para usarlo como define el usuario

    '=========================================================================================================================================
    '   Conceptos Estándar de Percepcioens - INICIO
    '   Aquí se define el código estándar del concepto
    '=========================================================================================================================================

    Private OPERACION As String
    ''' <summary>
    ''' Computes salary concept "01" as days times SueldoDiario. Captured days win over everything
    ''' else. Otherwise the days come from DVIG, and in mode "N" a salary-validity movement in the
    ''' period can replace the day product with vig_sueldo_diario. This is the only function here
    ''' that takes a modo argument.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)
        '------------------------------------------------------------------------
        ' Modificaciones
        ' Fecha    Modo  Observaciones
        ' 30/07/14  N    SE CONTEMPLA CONCEPTO SUELDO, MANEJA EL MISMO CONCEPTO COMO SDOSS
        ' 16/03/16  MODO IMPLEMNTACION DE SUELDO COMO SS

        Try
            With mTRABAJADOR
                'Aquí va el código del concepto
                With mCONCEPTOS
                    ' Captured path: Cap1 is days and Cap2 is a fixed amount that is used only
                    ' when Cap1 is 0. When both are zero, the concept pays nothing even though it
                    ' was captured.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here, while p_02_SeptimoDia adds its captured days
                            ' to DNOM. If the seventh-day function ran first, its days would be
                            ' overwritten, so this call has to come before it.
                            .Item("DNOM").Total = mCONCEPTOS.Item("01").Cap1 'Se actualiza una vez que se haya capturado
                            ' Example: 15 captured days at a SueldoDiario of 400 gives a Total of
                            ' 6000.
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1) 'Mod 2076
                        ' Cap2 is taken as the finished amount and is not multiplied by the daily
                        ' wage.
                        ElseIf .Item("01").Cap2 <> 0 Then '4707 para calculo de sueldos prolongados
                            .Item("01").Total = .Item("01").Cap2 ' Mod 01/10/2018 2242
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Not captured: both branches below take the days from DVIG.Total. Whether
                        ' DVIG itself was captured only decides whether the validity-movement
                        ' check can run.
                        If .Item("DVIG").Capturado Then 'Mod 2076
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        Else
                            ' Cap1 is filled with the DVIG days even when the movement path later
                            ' sets Total from another value, so the stored day count does not
                            ' always explain the amount.
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' The basic kardex is loaded just before the validity check on the
                            ' next line, on every pass that reaches this branch, whatever the
                            ' mode.
                            mTRABAJADOR.LoadKardexBasico()
                            ' The condition uses And rather than AndAlso, so
                            ' GetValidaSueldosVigenciaMovimiento is called even when modo is not
                            ' "N". The movement path runs only when that call returns True and
                            ' modo is exactly "N".
                            If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then 'Mod 2076

                                ' The worker object is passed to its own method. Afterwards Total
                                ' is read from vig_sueldo_diario as it stands, with no
                                ' multiplication by Cap1.
                                mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                                .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                            Else
                                .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)


                            End If
                        End If
                    End If

                    ' Salary is treated as fully taxable: Exento is forced to zero, so Gravado
                    ' equals Total.
                    .Item("01").Exento = 0.0
                    ' PGR1 is only ever added to, by this function and by 01A, 03 and 04. Its
                    ' final value therefore depends on what it held before and on how many times
                    ' each of these runs.
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    '15/10/2013 SE AGREGO PARA EL CALCULO DE LA PTU
                    .Item("PGR1").Total += .Item("01").Total

                End With

            End With


        Catch ex As Exception
            ' Any exception, for example from a concept key that is not in the collection, is
            ' shown in a MessageBox and swallowed. Values written to the collection before the
            ' failure stay as they are.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
        ' The function declares no return type and always returns Nothing; its results exist only
        ' in the concept collection.
        Return Nothing
    End Function


    ''' <summary>
    ''' Fee concept "01A" uses a captured Cap1 amount, or else the worker's whole SueldoMensual. The
    ''' result is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '----------------------------------------------------------------
        ' Modificaciones
        ' Fecha     Modo    Observaciones
        ' 08/11/2010    MODO    CORRECCION PARA EVITAR SE TIMBRE EN EL PERIODO.

        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS

                ' Unlike the day-based concepts, Cap1 here is an amount and not a day count, so it
                ' is copied without multiplication.
                If .Item("01A").Capturado Then
                    .Item("01A").Total = .Item("01A").Cap1
                Else
                    ' CORRECCION PARA EVITAR SE TIMBRE EN EL PERIODO.
                    .Item("01A").Total = mTRABAJADOR.SueldoMensual

                End If
                ' PGR1 is incremented before Exento and Gravado are set; since Total is not
                ' touched afterwards, that order does not change the sum.
                .Item("PGR1").Total += .Item("01A").Total
                .Item("01A").Exento = 0.0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Concept "01B" only copies a captured Cap1 amount into Total. When it is not captured, Total
    ''' keeps whatever value it already held. This function does not add anything to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '----------------------------------------------------------------
        ' Modificaciones
        ' Fecha     Modo    Observaciones
        ' 08/11/2010    MODO    CORRECCION PARA EVITAR SE TIMBRE EN EL PERIODO

        '10/6/2008 SE AGREGA PARA EL CALCULO DEL PTU
        ' se agrega a la baja la percepcion 15 - Honorarios asmimilables ya que todos sus conceptos ya se encuentran dados
        '1/1/2011
        Try
            With mCONCEPTOS

                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' Exento is zeroed on both paths, so Gravado mirrors Total even when Total was
                ' left over from before.
                .Item("01B").Exento = 0.0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Seventh-day concept "02" is days times SueldoDiario. The days are either captured or taken
    ''' from SEPD, according to gPARAMS02.PagoVigencia.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' The first nonzero of Cap1 (days), Cap2 (amount) or Cap3 (amount) wins.
                    ' Example: Cap1 = 0, Cap2 = 500, Cap3 = 700 gives a Total of 500.
                    If .Cap1 <> 0 Then
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        ' This adds to the DNOM value that p_01_Sueldo assigned, so DNOM ends as
                        ' salary days plus seventh days. For example, 12 + 2 gives 14.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1 'se movio para que cuando calcule sep da
                        ' SEPD.Total is overwritten with the captured days; the Cap2 and Cap3
                        ' paths leave SEPD and DNOM untouched.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1 'Mod2076
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' The comparison is with exactly "NO". Any other value, including a different
                    ' letter case, makes the days come from SEPD.Total instead of SEPD.Cap1.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: 2 days from SEPD at a SueldoDiario of 350 gives a Total of 700.
                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                End If
                mCONCEPTOS.Item("02").Exento = 0.0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Unjustified-absence concept "02A" is deducted as a negative amount: days times SueldoDiario.
    ''' The days are captured or taken from the DIASF counter.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days are written back to DIASF, so anything that reads that
                        ' counter later sees the captured value.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' The result is negated: 3 days at 300 gives -900.
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ' Cap2 and Cap3 are copied with their sign unchanged, so a captured amount
                    ' must already be negative to reduce pay.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else

                    ' Not captured: the days come from DIASF.Total and are also stored in Cap1.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1) 'Mod 2076
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1) 'Mod 2076
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Sickness-incapacity concept "02B" follows the same deduction pattern as 02A, with DINCAP as
    ''' its day counter.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Multiplica los dÌas de incapacidad de este periodo
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days replace the DINCAP counter so later readers see them.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ' As in 02A, captured amounts in Cap2 or Cap3 keep the sign they were entered
                    ' with.
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    ' Example: DINCAP 4 at a SueldoDiario of 250 gives -1000. A DINCAP of 0 gives
                    ' a Total of 0.
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1) 'Mod 2076
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Maternity-incapacity concept "02C" is deducted the same way, with DIASM as its day counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Multiplica los dÌas de incapacidad de este periodo y descuenta las faltas
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASM.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    ' Example: DIASM 7 at 200 gives -1400.
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1) 'MOD 2076
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Work-risk incapacity concept "02D" is deducted the same way, with DIAST as its day counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '     Multiplica los dÌas de incapacidad de este periodo y descuenta las faltas
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIAST.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    ' The days are read from DIAST on each uncaptured pass, so DIAST must already
                    ' hold this period's value when this runs.
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1) 'MOD 2076
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Concept "02E" is deducted the same way, with DIASO as its day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Multiplica los dÌas de permiso
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASO.
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Unpaid-leave concept "02F" is deducted the same way, with DIASP as its day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Multiplica los dÌas de permiso sin sueldo
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASP.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Lateness concept "02G" is deducted the same way, with DIASR as its day counter. Each counted
    ''' unit costs one full SueldoDiario.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Multiplica los dÌas de retardos
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured value overwrites DIASR.
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total

                    ' Example: DIASR 1 at 300 gives -300.
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Suspension concept "02H" is deducted the same way, with DIASS as its day counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Multiplica los dÌas suspendidos
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASS.
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Paid-leave concept "02I" mirrors the deduction concepts but is not negated, so it adds pay.
    ''' For example, 2 days from DIASC at 300 gives +600.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Multiplica los dÌas permiso con sueldo.
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASC.
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario))
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Paternity-leave concept "02P" is positive. A captured Cap1 is taken as the amount itself,
    ''' and Cap2 and Cap3 are not consulted. When not captured, the result is the DPXP days times
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Multiplica los dÌas permiso.
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' A captured Cap1 is copied as money, not days, and no counter is updated.
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    ' Example: DPXP 5 at 300 gives 1500.
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)

                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Vacation-rest concept "02J" is deducted the same way as 02A, with DIASX as its day counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Multiplica los dÌas permiso con sueldo.
        ' Aquí va el código del concepto
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days overwrite DIASX.
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * (mTRABAJADOR.SueldoDiario) * -1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1)
                End If
                .Exento = 0.0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
        Return Nothing
    End Function
    '=========================================================================================================================================
    '   Conceptos Estándar de Percepciones - FIN
    '=========================================================================================================================================
    '=========================================================================================================================================
    '   Es obligatorio crear la función para cada concepto estándar de percepciones, las funciones que no esten codificadas en me momento
    '   se dejan con codigo estándar sin crear ninguna variable,
    '   el nombre de LA FUNCION no debe ser modificado de lo contrario aunque se codifique, NO APARECERA EN EL FORMULARIO DINAMICO
    '=========================================================================================================================================
    '   Conceptos Estándar de Deducciones - INICIO
    '   Aquí se define el código estándar del concepto
    '   Finaliza el codigo estándar
    '=========================================================================================================================================
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Aquí va el código del concepto COMISIONES
        '02/09/2005
        '----------------------
        Try
            ' Commissions do not check Capturado. The first nonzero of Cap1, Cap2 or Cap3 becomes
            ' Total. When all three are zero, Total keeps its earlier value, and that value is
            ' still added to PGR1 below.
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' This adds the commission to the PGR1 accumulator, like 01, 01A and 04.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0.0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Extra-quarters concept "04" is priced either from captured values or from a lookup of the
    ''' worker's quarters within the period dates.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim dtCuartosExtras As New Data.DataTable
        Try
            Dim drRow As Data.DataRow
            Dim dblCosto As Double = 0.0
            Dim intCuartos As Integer = 0

            With mCONCEPTOS

                ' Total is reset to zero first, so a lookup that returns Nothing leaves the
                ' concept at 0 instead of an earlier amount.
                .Item("04").Total = 0.0
                If .Item("04").Capturado Then
                    ' Captured path: Cap1 quarters times the rate in gPARAMS02.CuartosExtras, plus
                    ' the Cap2 amount. For example, 3 × 150 + 50 gives 500.
                    .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' The lookup receives the trimmed company and worker keys, the period's first
                    ' and last dates, the rate, and the form key upper-cased and trimmed.
                    dtCuartosExtras = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal, gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    ' When the lookup returns Nothing, Cap1 keeps its earlier value and Total
                    ' stays 0.
                    If Not dtCuartosExtras Is Nothing Then
                        ' Only the first row is read. With zero rows, Cap1 and Total are both set
                        ' to 0 from the initial values.
                        If dtCuartosExtras.Rows.Count > 0 Then
                            drRow = dtCuartosExtras.Rows(0)

                            ' DBNull columns become 0. IIf evaluates both arguments, which here
                            ' only reads the same column twice.
                            dblCosto = IIf(Not IsDBNull(drRow.Item("COSTO_TOTAL")), drRow.Item("COSTO_TOTAL"), 0)
                            intCuartos = IIf(Not IsDBNull(drRow.Item("TOTAL_CUARTOS")), drRow.Item("TOTAL_CUARTOS"), 0)
                        End If
                        .Item("04").Cap1 = intCuartos
                        .Item("04").Total = dblCosto
                    End If
                End If
                ' This adds the quarters amount to PGR1, including the 0 that results when nothing
                ' was found.
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0.0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            ' As in the other functions, a failure is only reported; Total may already have been
            ' reset to 0 before it happened.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
        Return Nothing
    End Function
End Class
