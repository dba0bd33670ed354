' Computes payroll perception concepts for one worker in one period, with each public function
' reading and writing entries of the shared concept collection, keyed by codes such as "01", "02A"
' or "04". Most functions follow the same path: they take the captured value when the entry is
' flagged Capturado, and otherwise derive days or amounts from counter entries (DVIG, SEPD, DIASF
' and similar), the worker's wage, gPARAMS02 settings or a database query. They then set Exento to
' zero, so Gravado equals Total. Salary, fee, commission and extra-quarter totals are added onto
' PGR1, so the order of calls matters. Errors go to a message box, and only p_01 rethrows.
Partial Public Class CLS_CRYSTAL_INS : Implements I_FORMULARIO
    Dim OPERACION As String

    '¿ Por que hay que inicializar los conceptos de acumulados en "rojo" ?
    'yya que al declarar chaquear normas y declarar verdades generales entonces
    'hay que inicializar los calculos amanuales de acuerdo al contexto de cada quien

#Region "PERCEPCIONES"
    ''' <summary>
    ''' Computes concept 01 from days times SueldoDiario or from a captured amount, then adds the
    ''' result to the PGR1 running total. The modo argument is compared only with "N", which enables
    ''' the wage-validity path in the uncaptured branch. Example: with SueldoDiario 300 and 7
    ''' captured days, Total is 2100 and DNOM becomes 7.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, modo As String) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Inside the captured branch, Cap1 counts days and takes priority over Cap2,
                    ' which is a direct amount. When both are zero, Total is set to 0.
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DNOM is assigned here rather than added to. If p_02 adds its days to
                            ' DNOM before this runs, that addition is lost.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    ' When 01 itself is not captured but the DVIG counter is, the DVIG total
                    ' becomes the day count, so the captured DVIG days drive the salary.
                    ElseIf .Item("DVIG").Capturado Then
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                    Else
                        'si no esta capturado , entonces me voy con el primer concepto
                        .Item("01").Cap1 = .Item("DVIG").Total
                        mTRABAJADOR.LoadKardexBasico()
                        ' VB's And does not short-circuit, so GetValidaSueldosVigenciaMovimiento
                        ' is called even when modo is not "N". Its result is used only in normal
                        ' mode.
                        If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) And modo = "N" Then
                            mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())
                            ' In this path Total is the value the movement lookup left in
                            ' vig_sueldo_diario, not days times wage. Cap1 still holds the DVIG
                            ' days.
                            .Item("01").Total = mTRABAJADOR.vig_sueldo_diario

                        Else
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If
                    .Item("01").Exento = 0
                    ' With Exento fixed at zero, the whole salary is taxable. The same two lines
                    ' close every concept in this class.
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    ' PGR1 accumulates with +=, so calling this method twice for the same worker
                    ' counts the salary twice. PGR1 must hold the right starting value before the
                    ' call.
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' Errors are shown and passed on to the caller. Items already changed before the failure
            ' keep their new values, so the run must not go on with them.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Concept 01A takes the captured Cap1 amount, or the worker's full SueldoMensual when it is
    ''' not captured. No days or daily wage are involved.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        ' When 01A is not captured, the monthly salary is paid as is, whatever the
                        ' period length.
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                    ' PGR1 is increased before Exento and Gravado are set. The order makes no
                    ' difference, because only Total feeds PGR1.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("01A").Total
                    mCONCEPTOS.Item("01A").Exento = 0
                    mCONCEPTOS.Item("01A").Gravado = mCONCEPTOS.Item("01A").Total - mCONCEPTOS.Item("01A").Exento
                End With
            End With
        Catch ex As Exception
            ' Unlike p_01, the exception is not rethrown. The caller carries on, and any items
            ' changed before the failure keep their new values.
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 01B is set only when captured. Otherwise its existing Total is kept and still added
    ''' to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("01B").Capturado Then
                    .Item("01B").Total = .Item("01B").Cap1
                End If
                ' When 01B is not captured, whatever Total the item already held is added to PGR1
                ' again.
                .Item("PGR1").Total += .Item("01B").Total
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the seventh-day concept 02 from captured days, a captured amount, or the SEPD
    ''' counter, all valued at SueldoDiario. The result is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then
                    ' Cap1 days take priority over Cap2, and Cap2 over Cap3. The first non-zero
                    ' value wins, and Cap2 or Cap3 are used as amounts rather than days.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is added to here, while p_01 assigns it. These days count only if
                        ' this method runs after p_01's captured branch.
                        mCONCEPTOS.Item("DNOM").Total += .Cap1
                        'alimentando acumulados
                        mCONCEPTOS.Item("SEPD").Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' gPARAMS02.PagoVigencia selects the source: "NO" takes SEPD.Cap1, and any
                    ' other value takes SEPD.Total. Example: SEPD.Total 1 with SueldoDiario 300
                    ' gives Total 300.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts unjustified absences as a negative concept 02A, using the DIASF counter for days.
    ''' The captured path writes DIASF, and the uncaptured path reads it.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Storing the captured days in DIASF keeps the counter consistent with
                        ' what was deducted, for other code that reads DIASF.
                        mCONCEPTOS.Item("DIASF").Total = .Cap1
                        ' Day counts are turned negative by multiplying by -1. Example: 2 days at
                        ' SueldoDiario 300 gives -600.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        ' Captured amounts in Cap2 or Cap3 are taken as entered, without the sign
                        ' flip applied to day counts.
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 is rewritten with the DIASF days, so after an uncaptured run the item
                    ' shows the days it was based on.
                    .Cap1 = mCONCEPTOS.Item("DIASF").Total
                    If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * (-1)
                    Else
                        .Total = (mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * (-1)
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts general illness disability as negative concept 02B, using DINCAP as its day counter.
    ''' It follows the same captured/uncaptured pattern as 02A.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DINCAP receives the captured days so the counter and the deduction stay
                        ' in step.
                        mCONCEPTOS.Item("DINCAP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the DINCAP days are copied into Cap1 and valued at
                    ' SueldoDiario as a negative amount. Zero days give a Total of zero.
                    .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts maternity disability days as negative concept 02C, with DIASM as the day counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' The captured days replace DIASM.Total. The counter is assigned, not
                        ' added to.
                        mCONCEPTOS.Item("DIASM").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' If DIASM is zero, both Cap1 and Total end up zero.
                    .Cap1 = mCONCEPTOS.Item("DIASM").Total
                    .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts work-risk disability days as negative concept 02D, with DIAST holding the day count.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIAST is overwritten with the captured days before the deduction is
                        ' computed.
                        mCONCEPTOS.Item("DIAST").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' In the uncaptured case, the result depends entirely on DIAST having been
                    ' filled before this call.
                    .Cap1 = mCONCEPTOS.Item("DIAST").Total
                    .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts solidarity-leave days as negative concept 02E, with DIASO as the day counter.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02E")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = .Cap1
                        ' Example: 3 captured days at SueldoDiario 250 gives a Total of -750, and
                        ' DIASO becomes 3.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors DIASO so the entry records the days behind its amount.
                    .Cap1 = mCONCEPTOS.Item("DIASO").Total
                    .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts unpaid-leave days as negative concept 02F, with DIASP as the day counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASP is set only when Cap1 is non-zero. Captured amounts in Cap2 or
                        ' Cap3 leave the counter unchanged.
                        mCONCEPTOS.Item("DIASP").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The uncaptured path reads DIASP, so a value set earlier by the captured path
                    ' is what drives the deduction here.
                    .Cap1 = mCONCEPTOS.Item("DIASP").Total
                    .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts late arrivals as negative concept 02G, valued in whole daily wages through the DIASR
    ''' counter.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = .Cap1
                        ' Each unit in Cap1 is valued at one full SueldoDiario and then negated.
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' DIASR supplies the units when 02G is not captured, and is copied into Cap1.
                    .Cap1 = mCONCEPTOS.Item("DIASR").Total
                    .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deducts suspension days as negative concept 02H, with DIASS as its counter.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASS takes the captured day count, so later readers of DIASS see the
                        ' captured value.
                        mCONCEPTOS.Item("DIASS").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, the deduction is DIASS days times SueldoDiario, negated.
                    .Cap1 = mCONCEPTOS.Item("DIASS").Total
                    .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays leave-with-salary days as positive concept 02I, with DIASC as the counter.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            ' The captured branch follows 02A, with DIASC as the day count, but pays the days.
            With mCONCEPTOS.Item("02I")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The uncaptured path copies DIASC into Cap1 and pays those days at
                    ' SueldoDiario without negation. Example: 2 days at 300 gives 600.
                    .Cap1 = mCONCEPTOS.Item("DIASC").Total
                    .Total = (mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays paternity leave as concept 02P. A captured Cap1 is an amount, while without a capture
    ''' the DPXP days are valued at SueldoDiario.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    ' Here Cap1 is treated as a money amount, not days. Cap2 and Cap3 are ignored,
                    ' and DPXP is not updated.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' DPXP supplies the days when not captured. Example: 5 days at 300 gives 1500,
                    ' paid as a positive amount.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = (mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deducts rest days taken as vacation as negative concept 02J, with DIASX as the counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' DIASX receives the captured days before they are valued and negated.
                        mCONCEPTOS.Item("DIASX").Total = .Cap1
                        .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (-1)
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture, Cap1 and Total come from DIASX. A zero counter leaves the
                    ' deduction at zero.
                    .Cap1 = mCONCEPTOS.Item("DIASX").Total
                    .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * (-1)
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets commissions (concept 03) from the first non-zero of Cap1, Cap2 and Cap3, without
    ''' checking Capturado, and adds the result to PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' If all three captures are zero, Total keeps whatever value it already had, and
                ' that value is still added to PGR1.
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

    ''' <summary>
    ''' Computes extra quarters (concept 04), either from captured counts times the
    ''' gPARAMS02.CuartosExtras rate or from a database calculation for the period. The result is
    ''' added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim _Dt As New DataTable
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    Dim _Row As DataRow
                    Dim Res As Double = 0
                    Dim cuarto As Integer = 0
                    ' Total is cleared first, so a query that returns Nothing leaves 04 at zero
                    ' rather than at an old value.
                    mCONCEPTOS.Item("04").Total = 0
                    If mCONCEPTOS.Item("04").Capturado Then

                        ' Cap1 is a count of quarters and Cap2 an extra amount. Example: 3
                        ' quarters at a rate of 50 plus a Cap2 of 20 gives 170.
                        mCONCEPTOS.Item("04").Total = mCONCEPTOS.Item("04").Cap1 * gPARAMS02.CuartosExtras
                        mCONCEPTOS.Item("04").Total += mCONCEPTOS.Item("04").Cap2
                    Else

                        ' The calculation receives the trimmed company and worker keys, the
                        ' period's start and end dates, the rate, and the upper-cased form key. It
                        ' returns a table with COSTO_TOTAL and TOTAL_CUARTOS.
                        _Dt = CLS_CALCULO.CalculoCuartosExtras(.ClaveCompania.Trim(),
                                                               .Clave.Trim(),
                                                               mPERIODO.FechaInicial,
                                                               mPERIODO.FechaFinal,
                                                               gPARAMS02.CuartosExtras,
                                                               gPARAMS02.ClaveFormulario.ToUpper.Trim())

                        If _Dt IsNot Nothing Then        '--- hubo excepciones y no se pudo calcular lo demas
                            If _Dt.Rows.Count > 0 Then
                                _Row = _Dt.Rows.Item(0)         '--- Row 0 siempre porque no hay q iterar esto
                                ' IIf evaluates both of its arguments, which works here because
                                ' both are plain reads. A DBNull column becomes 0.
                                Res = CDbl(IIf(Not IsDBNull(_Row("COSTO_TOTAL")), _Row("COSTO_TOTAL"), 0))
                                ' CInt uses banker's rounding, so a quarter count of 2.5 becomes 2
                                ' and 3.5 becomes 4.
                                cuarto = CInt(IIf(Not IsDBNull(_Row("TOTAL_CUARTOS")), _Row("TOTAL_CUARTOS"), 0))
                            End If
                            ' An empty table still reaches this point, and sets Cap1 and Total to
                            ' zero.
                            mCONCEPTOS.Item("04").Cap1 = cuarto
                            mCONCEPTOS.Item("04").Total = Res
                        End If

                    End If
                    ' PGR1 receives the concept 04 amount whichever branch set it, including zero
                    ' when the query gave nothing.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("04").Total
                    mCONCEPTOS.Item("04").Exento = 0
                    mCONCEPTOS.Item("04").Gravado = mCONCEPTOS.Item("04").Total - mCONCEPTOS.Item("04").Exento
                End With
            End With
        Catch ex As Exception
            ' As with most methods here, the error is only shown. Any changes already made,
            ' including the reset of Total, remain.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

#End Region
End Class
