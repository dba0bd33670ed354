' Computes one worker's payroll concepts for a period. Each function reads and writes entries of a
' shared concept collection keyed by code: "01" for salary, the "02" to "02P" group, "03" and
' "04", plus day counters such as DNOM, DVIG, SEPD and DIASF. Most functions first check
' Capturado: a captured entry takes its amount from Cap1 (often days times SueldoDiario), else
' from Cap2, else from Cap3. Otherwise batch mode copies the days from a counter entry and
' multiplies them by the daily wage. Counters written by one function are read by another, and
' several functions add into the PGR1 accumulator, so the order of calls and the starting values
' of those entries matter. Any exception is shown in a message box and swallowed.
Imports System.Windows.Forms

Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

    Dim OPERACION As String


    ''' <summary>
    ''' Sets concept 01 (salary) in one of three ways, tried in order: a captured 01 entry; a
    ''' captured DVIG entry whose total gives the days; or batch mode, where the days come from DNOM
    ''' or DVIG according to gPARAMS02.PagoVigencia. modo is compared only with "N", which lets
    ''' batch mode use the worker's validity-based salary; any other value falls back to days times
    ''' SueldoDiario.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                ByVal modo As String)

        Try




            ' The inner With over mCONCEPTOS takes over every leading dot inside it, so the worker
            ' members below are reached through mTRABAJADOR by name rather than through this outer
            ' block.
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then  'CAPTURADO
                        ' Cap1 holds days: with Cap1 = 15 and SueldoDiario 300 the total is 4500,
                        ' and DNOM and DVIG are both set to 15 so the day counters match the
                        ' captured days.
                        If .Item("01").Cap1 <> 0 Then


                            'BANDERAS DE DIAS VIGENCIA

                            .Item("DNOM").Total = .Item("01").Cap1
                            ' DNOM and DVIG are assigned, not added to, so any days an earlier
                            ' step put there are replaced; p_02_SeptimoDia later adds its own days
                            ' to DNOM.
                            .Item("DVIG").Total = .Item("01").Cap1

                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1  'SUELDO = SUELDOxDIA * DIAS pagados
                        ' Reached only when Cap1 is zero. Cap2 is a ready amount, not days, and
                        ' the day counters are left untouched; with both fields zero the salary is
                        ' zero.
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2  'SUELDO TOTAL
                        Else
                            .Item("01").Total = 0
                        End If
                    ' A captured DVIG entry supplies the day count when 01 itself was not
                    ' captured; for example, a DVIG total of 14 with SueldoDiario 300 gives 4200.
                    ElseIf .Item("DVIG").Capturado Then  'VIGENCIA DE SUELDO
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else


                        ' In batch mode the paid days come from DNOM when PagoVigencia is exactly
                        ' "NO" and from DVIG for any other setting. They are stored in Cap1, so
                        ' the entry keeps its day basis.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DNOM").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If

                        ' The kardex is loaded on every batch pass, ahead of the validity check
                        ' and the period-movement calculation below.
                        mTRABAJADOR.LoadKardexBasico()

                        ' And does not short-circuit, so GetValidaSueldosVigenciaMovimiento is
                        ' called even when modo is not "N"; both conditions must hold to take the
                        ' validity path.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim, mPERIODO.TipoNomina.ToString.Trim) And modo = "N" Then
                            ' The worker is passed to its own method. The value read back from
                            ' vig_sueldo_diario becomes the whole salary total and is not
                            ' multiplied by Cap1, although Cap1 still holds the day count set
                            ' above.
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString.Trim)
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                        Else
                            'DIAS NORMALES
                            '-----------------------------
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1 'SUELDO = SUELDOxDIA * DIAS pagados
                        End If

                    End If

                    ' Salary has no exempt part here, so Gravado equals Total, including when
                    ' Total is zero.
                    .Item("01").Exento = 0  'EXENTO
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento   'GRAVADO
                End With
            End With

        Catch ex As Exception
            ' Any exception is reported with the function name and then swallowed. The function
            ' returns no value on any path, and entries written before the failure keep their new
            ' values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    '############################################################################################
    Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' The outer With over mPERIODO is shadowed by the inner With over concept 02, so the
            ' period's category is read through mPERIODO by name.
            With mPERIODO
                With mCONCEPTOS.Item("02")
                    ' Total is reset first, so any period whose category does not start with "S"
                    ' ends with 02 at zero.
                    .Total = 0
                    If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then
                        If .Capturado Then
                            ' Captured days: Cap1 = 1 with SueldoDiario 300 gives 300. The days
                            ' are added to DNOM and written to SEPD.
                            If .Cap1 <> 0 Then
                                .Total = .Cap1 * mTRABAJADOR.SueldoDiario  'SUELDO = SUELDOxDIA * DIAS pagados
                                ' DNOM is incremented here but assigned in p_01_Sueldo's captured
                                ' branch, so the added days survive only if this function runs
                                ' after that assignment; calling it twice counts the days twice.
                                mCONCEPTOS.Item("DNOM").Total += .Cap1  'DIAS
                                mCONCEPTOS.Item("SEPD").Total = .Cap1  'DIAS S.D
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2  'SUELDO TOTAL
                            ' Unlike p_01_Sueldo, a third captured field, Cap3, is accepted as an
                            ' amount when Cap1 and Cap2 are both zero.
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else

                            ' In batch mode the days come from SEPD: its Cap1 when PagoVigencia is
                            ' exactly "NO", its Total otherwise. These are two fields of one
                            ' entry, not two entries as in p_01_Sueldo.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                            Else
                                .Cap1 = mCONCEPTOS.Item("SEPD").Total
                            End If

                            .Total = mTRABAJADOR.SueldoDiario * .Cap1
                        End If
                        ' Exento and Gravado are set only inside the category check, so for other
                        ' categories they keep whatever values they held before.
                        mCONCEPTOS.Item("02").Exento = 0  'EXENTO
                        mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento  'GRAVADO
                    End If
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    '#################################################################################################
    Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Unjustified absence deduction. Captured days go to DIASF and produce a negative
            ' total: Cap1 = 2 with SueldoDiario 300 gives -600. Cap2 or Cap3 amounts are copied
            ' without the sign change, so a deduction entered there must already be negative.
            With mCONCEPTOS.Item("02A")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = .Cap1  'DIAS F.I.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    ' Batch mode reads DIASF.Total, the same counter the captured branch writes,
                    ' and records it in Cap1; a zero counter gives a zero deduction.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total  'DIAS F.I.
                    .Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function


    '#######################################################################################################
    Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Same captured/batch split and negative sign as p_02A_FaltaInjust, with DINCAP as the
            ' day counter.
            With mCONCEPTOS.Item("02B")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    '###########################################################################################
    Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            ' Maternity incapacity keeps its days in DIASM and deducts them the same way as
            ' p_02A_FaltaInjust.
            With mCONCEPTOS.Item("02C")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    ' In batch mode Cap1 is overwritten with the DIASM count, replacing any value
                    ' a previous pass left there.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total

                    .Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    '###########################################################################################

    'INCAPACIDAD RT
    '---------------------
    Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            ' Same deduction pattern, with DIAST as the counter.
            With mCONCEPTOS.Item("02D")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function


    '###############################################################################################

    'PERMISOS SOLIDARIOS
    '-----------------------
    Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Same deduction pattern, with DIASO as the counter.
            With mCONCEPTOS.Item("02E")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    'PERMISOS S/SUELDO
    '-------------------------
    Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Unpaid leave keeps its days in DIASP and produces a negative total.
            With mCONCEPTOS.Item("02F")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    'RETARDOS
    '-------------------------
    Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                 ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Each unit in DIASR or Cap1 deducts a full daily wage: 3 in Cap1 at SueldoDiario 300
            ' gives -900.
            With mCONCEPTOS.Item("02G")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    'SUSPENDIDO
    '-------------------------
    Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Suspension uses DIASS and the same negative deduction.
            With mCONCEPTOS.Item("02H")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function


    'PERMISOS C/SUELDO
    '-------------------------
    Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Paid leave follows the absence pattern but without the -1, so days in DIASC add to
            ' pay: 2 days at 300 give +600.
            With mCONCEPTOS.Item("02I")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total

                    .Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function


    'DESCANSO POR VACACIONES
    '-------------------------
    Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' Vacation rest days in DIASX are paid as a positive amount, like
            ' p_02I_PermisoCSueldo.
            With mCONCEPTOS.Item("02J")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A second routine for concept 02J. Unlike p_02J_DescansoXVac, a captured Cap1 is taken as the
    ''' amount rather than as days, and the result is added to PGR1. Both routines write 02J.Total,
    ''' so the stored value depends on which one ran last.
    ''' </summary>
    Function p_02J_DESCANSO_X_VAC(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("02J").Capturado Then
                    .Item("02J").Total = .Item("02J").Cap1
                Else
                    .Item("02J").Cap1 = .Item("DIASX").Total
                    .Item("02J").Total = .Item("DIASX").Total * mTRABAJADOR.SueldoDiario
                End If
                ' PGR1 grows with +=, so each call adds this total again; the accumulator holds a
                ' correct sum only if it started at zero for the pass.
                .Item("PGR1").Total += .Item("02J").Total
                .Item("02J").Exento = 0
                .Item("02J").Gravado = .Item("02J").Total - .Item("02J").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_02J_DESCANSO_X_VAC : " & ex.Message)
        End Try

    End Function

    'PERMISOS AL 50% 
    '-------------------------
    Function P_02K_PERMISOS_AL_50(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured entry sets Total, using Cap1 as the amount. Otherwise Total
                ' keeps whatever it held, and that value is still added to PGR1.
                If .Item("02K").Capturado Then
                    .Item("02K").Total = .Item("02K").Cap1
                End If
                .Item("PGR1").Total += .Item("02K").Total
                .Item("02K").Exento = 0
                .Item("02K").Gravado = .Item("02K").Total - .Item("02K").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("P_02K_PERMISOS_AL_50 : " & ex.Message)
        End Try

    End Function

    'FALTA JUSTICADA
    '--------------------------
    Function p_02L_FaltaJust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02L")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASJ").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1  'SUELDO = SUELDOxDIA * DIAS pagados
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DIASJ").Total
                    .Total = mCONCEPTOS.Item("DIASJ").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02L_FaltaJust : " & ex.Message)
        End Try
    End Function

    'PERMISOS DE PATERNIDAD
    '----------------------
    Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Paternity leave: a captured Cap1 is an amount, not days, and Cap2 and Cap3 are
            ' ignored. Batch mode pays the DPXP days at the daily wage, so 5 days at 300 give
            ' 1500.
            With mCONCEPTOS.Item("02P")
                If .Capturado Then  'CAPTURADO POR CONCEPTO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else                                'PROCESO BATCH
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total

                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                .Exento = 0  'EXENTO
                .Gravado = .Total - .Exento   'GRAVADO
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


    'COMISIONES
    '-------------------------
    Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' Commissions take the first nonzero of Cap1, Cap2 and Cap3, whatever Capturado says.
            ' If all three are zero, Total is not reset and keeps its earlier value, which is then
            ' added to PGR1.
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    '#####################################################################################################
    'CUARTOS EXTRAS
    '--------------------------

    Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS
                ' Captured extra quarters are Cap1 units times gPARAMS02.CuartosExtras, plus Cap2
                ' as an amount: 4 × 50 + 20 = 220.
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' When Cap1 is zero, Total is not reassigned first, so Cap2 is added onto
                    ' whatever Total already held and repeated runs keep increasing it.
                    .Item("04").Total += .Item("04").Cap2
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

End Class
