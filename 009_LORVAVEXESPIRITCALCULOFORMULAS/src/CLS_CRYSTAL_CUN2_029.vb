' Computes one worker's payroll concepts for one period. Each public function fills the Total,
' Exento and Gravado fields of one entry in a concept collection keyed by code strings. When a
' concept was captured by hand, its capture fields decide the total: in most functions the first
' nonzero of Cap1, Cap2 and Cap3 wins, with Cap1 read as days times SueldoDiario and the others as
' amounts. Otherwise the days come from a companion counter concept. The collection is shared
' state: several functions write day counters or add into PGR1, so their order matters to any
' formula that reads those entries later.
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO

    Dim OPERACION As String
    ''' <summary>
    ''' Builds base salary concept 01. A nonzero Cap1 is a day count: it is copied into DNOM's
    ''' Total, and the total is days times SueldoDiario, so 15 days at 400 gives 6000. DNOM is
    ''' assigned here, and p_02_SeptimoDia adds to it, so this function has to run first. The
    ''' mTIEMPoEXTRA, mSALDOS, mANUALES, mPERIODO and modo parameters are not read.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal modo As String)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Capturado marks a concept entered by hand for this period. Without it, the
                    ' day count comes from DVIG instead.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            'CORRECCION 27/05/2013
                            'SE REEMPLAZÓ EL CA2 POR EL CAP1 YA QUE YA QUE ES LA CAPTURA CON DIAS
                            'SE UTILIZABA PARA SUELDOS NO COMPLETOS, YA NO ES NECESARIO (PERO LO DEJAMOS POR SI LO ESTAN OCUPANDO, PARA EL CALCULO SE UTILIZA EL CAP1)
                            'SOLO SE CARGAN LAS VARIABLES QUE SE OCUPARAN EN LOS CALCULOS FUTUROS
                            .Item("DNOM").Total = .Item("01").Cap1
                            ' DNOM is set only on this path. A capture through Cap2 leaves DNOM at
                            ' whatever it held before.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                            'HASTA EL MOMENTO NO SE ESTA UTILIZANDO
                        ElseIf .Item("01").Cap2 <> 0 Then
                            ' Cap2 is taken as a ready amount, with no SueldoDiario
                            ' multiplication, so 5000 in Cap2 yields a Total of 5000.
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' The uncaptured path writes DVIG's Total back into Cap1, so on every path
                        ' that uses days, Cap1 holds the days that produced the total.
                        If .Item("DVIG").Capturado Then
                            'CORRECCION 27/05/2013
                            'COMO YA NO ES NECESARIO EL VARIAR EL SUELDO CUANDO SE RECIBE MENOS SE DEJO EL SUELDO DIRECTO A LA PRIMERA QUINCENA, SE TOMA EL CA1
                            .Item("01").Cap1 = .Item("DVIG").Total
                            ' For example, DVIG Total 14 at SueldoDiario 350 gives 4900.
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1

                        Else
                            'COMO YA NO ES NECESARIO EL VARIAR EL SUELDO CUANDO SE RECIBE MENOS SE DEJO EL SUELDO DIRECTO A LA PRIMERA QUINCENA, SE TOMA EL CA1
                            .Item("01").Cap1 = .Item("DVIG").Total
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If

                    'HASTA EL MOMENTO TODOS LOS CONCEPTOS SON GRAVADOS, LA EXCEPCION SON LOS 
                    'PARA EFECTO IMSS Y PARA CALCULO INFONAVIT
                    .Item("01").Exento = 0
                    ' Exento is forced to zero just before, so Gravado always equals Total and the
                    ' whole salary counts as taxable.
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is accumulated with += rather than assigned, so it must start the run
                    ' at its intended base, and each accumulating function must run only once per
                    ' worker and period.
                    .Item("PGR1").Total += .Item("01").Total

                End With
            End With

        Catch ex As Exception
            ' The exception is caught and shown, and the function returns normally, so the caller
            ' keeps calculating with whatever fields were already written.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fee concept 01A. A captured entry uses Cap1 directly as the amount. Otherwise the total is
    ''' the worker's monthly salary, with no day proration. The result is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                With mTRABAJADOR
                    ' Inside the inner With block the dot refers to the worker, so concept entries
                    ' are reached through mCONCEPTOS explicitly, while .SueldoMensual reads the
                    ' worker's monthly salary.
                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        ' If SueldoMensual is 12000 and nothing was captured, Total becomes 12000
                        ' and PGR1 grows by 12000.
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' PGR1 is added to before Exento and Gravado are set. Those fields do not feed
                    ' PGR1 here, so the order does not change the sum.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                End With
                ' The inner With has closed, so the dot refers to the concept collection again.
                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 01B takes Cap1 as its amount only when captured. Otherwise Total keeps the value it
    ''' already had. Unlike 01 and 01A, this function does not add into PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' Exento is zero, so Gravado mirrors Total, whatever value Total carried in.
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Seventh-day pay, concept 02. Captured days are multiplied by SueldoDiario, added to DNOM and
    ''' stored in SEPD's Total. Cap2 and Cap3 are plain amounts. Without a capture, the days come
    ''' from SEPD, and a global parameter chooses which SEPD field to read. The total is positive
    ''' and fully taxable.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        'CUANDO SE CAPTURA CON DIAS SE TOMA EL SUELDO DIARIO M.N.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is incremented rather than assigned, so it depends on p_01_Sueldo
                        ' having set it earlier in the same run. Calling this twice adds the days
                        ' twice.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        ' SEPD's Total is overwritten with the captured days, not accumulated.
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        ' Like Cap2, Cap3 is used only when the earlier capture fields are zero,
                        ' and it is taken as an amount without SueldoDiario.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The comparison is exact and case-sensitive: only the literal "NO" reads
                    ' SEPD's Cap1, and any other value reads SEPD's Total.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        'PARA PAGOS DE VIGENCIA DEBEMOS DE CONTABilizar
                        'DE ACUERDO A LAS QUINCENAS PAGADAS POR ESO SE TOMA ACUMULADO Y NO EL FISCAL
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If

                    ' With 2 days from SEPD and SueldoDiario 300, Total is 600. Cap1 is stored
                    ' first so the days stay visible on the concept.
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' The entry is reached through the full collection path, but it is the same 02
                ' item as the With target.
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unjustified absence, concept 02A, a deduction. Captured days go to DIASF, and the total is
    ''' negated days times SueldoDiario, so 2 days at 400 gives -800. Cap2 and Cap3 are stored as
    ''' entered, so their sign is whatever the user typed. Without a capture, DIASF supplies the
    ''' days.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASF is overwritten with the captured days, so any later reader sees
                        ' this period's capture.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors DIASF so the day count shows on the concept even when it was
                    ' not captured.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        ' Multiplying by -1 makes the total negative, so the concept reduces pay.
                        ' With DIASF 3 at SueldoDiario 250, Total is -750.
                        .Total = (mCONCEPTOS.Item("DIASF").Total) * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total) * mTRABAJADOR.SueldoDiario * -1
                    End If
                End If
                ' Gravado equals the negative Total, which lowers the taxable base by the same
                ' amount.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' General illness leave, concept 02B. It follows the 02A pattern with DINCAP as the day
    ''' counter: captured Cap1 days are written to DINCAP, otherwise DINCAP's Total feeds Cap1.
    ''' Day-based totals are negated.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        ' For example, 3 days at SueldoDiario 500 gives -1500.
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Maternity leave, concept 02C. It uses DIASM as the day counter in the same
    ''' capture-or-counter pattern, and the day-based total is negative.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    ' Without a capture, DIASM's Total becomes Cap1. With 7 days at 200 the total
                    ' is -1400.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total) * mTRABAJADOR.SueldoDiario * -1


                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Work-risk leave, concept 02D, with DIAST as the counter. Captured days overwrite DIAST. Cap2
    ''' and Cap3 are used as amounts with no sign change.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02D")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    ' The day-based result is negated, so a zero DIAST yields a total of zero.
                    .Total = (mCONCEPTOS.Item("DIAST").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Leave concept 02E, with DIASO as the day counter, computed with the same negative day-rate
    ''' formula as the other absence deductions.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02E")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unpaid leave, concept 02F, with DIASP as the counter. 4 days at SueldoDiario 300 gives
    ''' -1200.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Late arrivals, concept 02G. The counter DIASR is a day count multiplied by SueldoDiario and
    ''' negated, like the other absence concepts, so one unit equals one full day's pay.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Suspension, concept 02H, with DIASS as the counter. The sign and capture-order rules are the
    ''' same as in 02A.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Paid leave, concept 02I, with DIASC as the counter. Unlike the other 02 deductions there is
    ''' no -1, so the day-based total is positive: 2 days at 400 gives 800.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02I")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total) * mTRABAJADOR.SueldoDiario
                End If

                ' Exento is zero here too, so the positive total is fully taxable.
                .Exento = 0
                'PERMISOS CON SUELDO SON GRAVADOS
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Paternity leave, concept 02P. A captured Cap1 is taken as an amount, not days, and Cap2 and
    ''' Cap3 are not considered. Without a capture, DPXP's Total gives the days, and the positive
    ''' total is days times SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' DPXP is only read here, never written, so its value has to be set before
                    ' this call.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total) * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation-rest concept 02J, with DIASX as the counter. The day-based total is negated like
    ''' the absence deductions.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02J")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    ' For example, DIASX 5 at SueldoDiario 320 gives -1600.
                    .Total = (mCONCEPTOS.Item("DIASX").Total) * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Commissions, concept 03. This function reads the capture fields without checking Capturado,
    ''' and the first nonzero of Cap1, Cap2 and Cap3 becomes the total directly, with no
    ''' SueldoDiario. If all three are zero, Total keeps its prior value. The total is added to PGR1
    ''' and is fully taxable.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                ' Whatever Total holds, including a value carried in when all capture fields are
                ' zero, is added into PGR1.
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Extra-rooms concept 04. A manual capture multiplies the Cap1 count by the global
    ''' CuartosExtras rate and adds Cap2 as an extra amount: 3 rooms at a rate of 150 plus 50 gives
    ''' 500. Otherwise one row is fetched from CLS_CALCULO.CalculoCuartosExtras for the worker and
    ''' period, and its COSTO_TOTAL and TOTAL_CUARTOS are used.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' The new DataTable is replaced by the query result on the automatic path, and the manual
        ' path never reads it.
        Dim RS As New DataTable

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim rowCuartos As DataRow
                        Dim DBLDespensa As Double = 0
                        Dim INTcuartos As Integer = 0
                        ' Total is reset first, so if the query returns Nothing, the concept stays
                        ' at zero and adds nothing to PGR1.
                        mCONCEPTOS.Item("04").Total = 0
                        If mCONCEPTOS.Item("04").Capturado Then
                            'CALCULOS HECHOS EN FORMA MANUAL ***************
                            mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras
                            mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                        Else
                            ' Company and worker keys are trimmed, and the form key is upper-cased
                            ' and trimmed before the query, so stray spaces or letter case in
                            ' those values do not change the lookup.
                            RS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, .FechaInicial, _
                                                                .FechaFinal, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.CuartosExtras, _
                                                                LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            ' With a table but no rows, both locals stay zero, so Cap1 and Total
                            ' are written as zero. Only the first row is read when several come
                            ' back.
                            If RS IsNot Nothing Then
                                If RS.Rows.Count > 0 Then
                                    rowCuartos = RS.Rows.Item(0)
                                    ' IIf evaluates both branches, which is harmless here, and
                                    ' maps a DBNull column to 0. The Object result is converted
                                    ' implicitly into DBLDespensa as Double and INTcuartos as
                                    ' Integer.
                                    DBLDespensa = IIf(Not IsDBNull(rowCuartos.Item("COSTO_TOTAL")), rowCuartos.Item("COSTO_TOTAL"), 0)
                                    INTcuartos = IIf(Not IsDBNull(rowCuartos.Item("TOTAL_CUARTOS")), rowCuartos.Item("TOTAL_CUARTOS"), 0)
                                End If
                                mCONCEPTOS.Item("04").Cap1 = INTcuartos
                                mCONCEPTOS.Item("04").Total = DBLDespensa
                            End If
                        End If
                        ' Manual and query results both reach PGR1 the same way, after Total is
                        ' final.
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                        mCONCEPTOS.Item("04").Exento = 0
                        mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                    End With
                End With
            End With

        Catch ex As Exception
            ' On failure the message is shown, and PGR1 and the 04 fields keep whatever was
            ' written before the exception.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

End Class
