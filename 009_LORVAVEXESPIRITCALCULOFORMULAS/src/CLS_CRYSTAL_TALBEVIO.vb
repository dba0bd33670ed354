' Works out one worker's payroll concept amounts for one period. Each method reads and writes
' entries in a shared concept collection, looked up by code. A method sets a concept's Total, sets
' Exento to zero, and then sets Gravado to Total minus Exento. Some methods read counters that
' other code must already have filled, such as DVIG, SEPD, DIASF or DPXP. Some add their result
' into the running PGR1 total, so the order and number of calls matter. Errors are shown in a
' message box and not rethrown, and none of the functions assigns a return value, so each returns
' Nothing.
Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_TALBEVIO
    Implements I_FORMULARIO

    Private OPERACION As String

    ''' <summary>
    ''' Computes concept 01. If it is captured, Cap1 is a day count: it sets DNOM and multiplies the
    ''' daily salary, for example 15 days at 300 gives 4500. Otherwise Cap2 is taken as a direct
    ''' amount. If it is not captured, the days come from DVIG, and the salary-validity path may
    ''' supply the amount. The result is added into PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                   ByVal modo As String) As Object


        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Cap1 takes precedence, so Cap2 is used only when Cap1 is zero. If both
                        ' are zero the total is 0.
                        If .Item("01").Capturado Then
                            If Not .Item("01").Cap1 = 0 Then
                                ' DNOM is overwritten, not added to. Any days that p_02_SeptimoDia
                                ' added to DNOM before this call are lost, so that method has to
                                ' run after this one for its addition to stay.
                                .Item("DNOM").Total = .Item("01").Cap1
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            ElseIf Not .Item("01").Cap2 = 0 Then
                                .Item("01").Total = .Item("01").Cap2
                            Else
                                .Item("01").Total = 0
                            End If
                        Else

                            ' Both branches copy the DVIG total into Cap1. They differ only in
                            ' whether the kardex and salary-validity path runs.
                            If .Item("DVIG").Capturado Then
                                .Item("01").Cap1 = .Item("DVIG").Total
                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                            Else
                                .Item("01").Cap1 = .Item("DVIG").Total
                                ' The worker's kardex is loaded here, before the validity check
                                ' and movement calculation that follow.
                                mTRABAJADOR.LoadKardexBasico()

                                ' With And rather than AndAlso, GetValidaSueldosVigenciaMovimiento
                                ' is called even when modo is not "N". Only when both conditions
                                ' hold is the validity-based amount used.
                                If mTRABAJADOR.GetValidaSueldosVigenciaMovimiento(mTRABAJADOR.ClaveCompania.Trim(), mPERIODO.TipoNomina.ToString().Trim()) = True And modo = "N" Then
                                    mTRABAJADOR.MovimientoEnPeriodoActualVigenciasSueldoDiario(mTRABAJADOR, mPERIODO.TipoNomina.ToString().Trim())
                                    ' The value left in vig_sueldo_diario after the previous call
                                    ' becomes the whole total, without multiplying by Cap1.
                                    .Item("01").Total = mTRABAJADOR.vig_sueldo_diario
                                Else 'Si no está en periodo anterior al acutal entonces cálculo normal
                                    .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                End If

                            End If


                        End If

                        ' With Exento fixed at zero, the whole amount is taxable, so Gravado
                        ' always equals Total.
                        .Item("01").Exento = 0
                        .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                        ' PGR1 is accumulated and never reset here, so each call adds this total
                        ' again.
                        .Item("PGR1").Total += .Item("01").Total

                    End With

                End With

            End With


        Catch ex As Exception

            ' The exception is swallowed after the message, so the concepts can be left partly
            ' updated. For example, DNOM may be set while Total is not.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 01A. It uses the captured Cap1 as an amount, or falls back to the worker's
    ''' monthly salary, and adds the result into PGR1.
    ''' </summary>
    Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Inside the nested With mTRABAJADOR, the dotted members refer to the worker.
                    ' That is why the concept collection is named explicitly here.
                    If mCONCEPTOS.Item("01A").Capturado Then
                        mCONCEPTOS.Item("01A").Total = mCONCEPTOS.Item("01A").Cap1
                    Else
                        mCONCEPTOS.Item("01A").Total = .SueldoMensual
                    End If
                End With

                ' PGR1 only reads Total, so adding it before Exento and Gravado are set does not
                ' change the sum.
                .Item("PGR1").Total += .Item("01A").Total

                .Item("01A").Exento = 0
                .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_01A_Honorarios : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 01B. It uses the captured Cap1 amount, or the monthly salary, or else the
    ''' daily salary times the DVIG days. Unlike 01 and 01A, it adds nothing to PGR1.
    ''' </summary>
    Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("01B").Capturado Then
                        mCONCEPTOS.Item("01B").Total = mCONCEPTOS.Item("01B").Cap1
                    Else
                        ' The monthly salary is used as a Boolean here, so any nonzero value takes
                        ' this branch. For example, if SueldoMensual is 0, SueldoDiario is 400 and
                        ' DVIG is 15, the total is 6000.
                        If .SueldoMensual Then
                            mCONCEPTOS.Item("01B").Total = .SueldoMensual
                        Else
                            mCONCEPTOS.Item("01B").Total = .SueldoDiario * mCONCEPTOS.Item("DVIG").Total
                        End If
                    End If
                End With
                .Item("01B").Exento = 0
                .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02. A captured day count is paid at the daily salary and recorded in DNOM
    ''' and SEPD. Otherwise the days are read from SEPD, with the parameter PagoVigencia choosing
    ''' between its Cap1 and its Total. The result is not added to PGR1.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try

            With mCONCEPTOS("02")
                If .Capturado Then
                    ' Cap1 is tested as a Boolean, so any nonzero day count counts as captured
                    ' days. Only when it is zero are Cap2 and then Cap3 taken as direct amounts.
                    If .Cap1 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        ' ESTO DEBE SUMARSE YA QUE EL SEPTIMO SE SUMA AL DIAS ORDINARIOS
                        'Y SE HACE LA RESTA DEL DESCUENTO ASI QUE LO QUE PRESENTE EL RECIBO DEBE ESTAR DETRO DEL CONTEO NORMAL
                        mCONCEPTOS("DNOM").Total += .Cap1
                        'SE PONE TOTAL OBTENIDO EN EL DESGLOSE AL CONCEPTO PARA VER SI QUEDAN DIAS PENDIENTES 
                        mCONCEPTOS("SEPD").Total = .Cap1
                    ' In the amount branches, DNOM and SEPD are left untouched because no day
                    ' count was given.
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else


                    ' When PagoVigencia is exactly "NO", the days come from SEPD.Cap1. Any other
                    ' value uses SEPD.Total, which comes from the validity data. For example, 1
                    ' day at a daily salary of 300 gives 300.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ''CAMBIOS A VIGENCIA
                        .Cap1 = mCONCEPTOS("SEPD").Cap1
                    Else
                        .Cap1 = mCONCEPTOS("SEPD").Total
                    End If


                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If

                mCONCEPTOS("02").Exento = 0
                mCONCEPTOS("02").Gravado = mCONCEPTOS("02").Total - mCONCEPTOS("02").Exento

            End With


        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 02A as a deduction. Days are paid at the daily salary and made negative,
    ''' and DIASF is the day counter shared with other code. When the concept is not captured, the
    ''' days are read back from DIASF into Cap1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02A")
                If .Capturado Then
                    ' A captured day count overwrites DIASF, so later readers of DIASF see the
                    ' captured days instead of any earlier value.
                    If .Cap1 Then
                        mCONCEPTOS("DIASF").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1

                    ' Cap2 and Cap3 are stored as given and not negated, so their sign must
                    ' already be right when they are entered.
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' For example, a DIASF total of 2 days at a daily salary of 250 gives a total
                    ' of -500.
                    .Cap1 = mCONCEPTOS("DIASF").Total
                    If mCONCEPTOS("DIASF").Total >= 15 Then
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                    Else
                        .Total = mCONCEPTOS("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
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
    ''' Computes concept 02B the same way as 02A. It uses DINCAP as its day counter: captured days
    ''' overwrite DINCAP, and otherwise the days are read from it. The amount is days times the
    ''' daily salary, negated.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02B")
                If .Capturado Then
                    If .Cap1 Then
                        ' DINCAP is replaced, not added to, by the captured days.
                        mCONCEPTOS("DINCAP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Cap1 mirrors DINCAP so the day count stays visible on the concept itself.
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
    ''' Computes concept 02C with DIASM as its day counter. Captured days are written to DIASM, and
    ''' otherwise the days are read from it. The amount is negated days times the daily salary.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02C")
                If .Capturado Then
                    If .Cap1 Then
                        mCONCEPTOS("DIASM").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' For example, a DIASM total of 7 at a daily salary of 200 gives -1400, and
                    ' Cap1 becomes 7.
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
    ''' Computes concept 02D with DIAST as its day counter, following the same captured-or-counter
    ''' pattern and the same negated days-times-salary amount.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02D")
                If .Capturado Then
                    If .Cap1 Then
                        ' Captured days replace DIAST, so DIAST then holds the captured days.
                        mCONCEPTOS("DIAST").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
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
    ''' Computes concept 02E with DIASO as its day counter. Captured days are written to DIASO, and
    ''' otherwise the days are read from it. The amount is the days at the daily salary, negated.
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02E")
                If .Capturado Then
                    If .Cap1 Then
                        mCONCEPTOS("DIASO").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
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
    ''' Computes concept 02F with DIASP as its day counter, using the same pattern. A day count
    ''' produces a negative amount, while Cap2 and Cap3 are taken as given.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02F")
                If .Capturado Then
                    If .Cap1 Then
                        mCONCEPTOS("DIASP").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' For example, a DIASP total of 3 at a daily salary of 180 gives -540.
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
    ''' Computes concept 02G with DIASR as its day counter. Each counted unit is charged at one full
    ''' daily salary, negated.
    ''' </summary>
    Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02G")
                If .Capturado Then
                    If .Cap1 Then
                        ' Captured units overwrite DIASR, so later readers of DIASR see the
                        ' captured count.
                        mCONCEPTOS("DIASR").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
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
    ''' Computes concept 02H with DIASS as its day counter. Captured days are written to DIASS, and
    ''' otherwise the days are read from it. The amount is negated days times the daily salary.
    ''' </summary>
    Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("02H")
                If .Capturado Then
                    If .Cap1 Then
                        mCONCEPTOS("DIASS").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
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
    ''' Computes concept 02I with DIASC as its day counter. A captured day count gives a negative
    ''' amount, but days read from DIASC give a positive amount.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02I")
                If .Capturado Then
                    If .Cap1 Then
                        ' The captured days are stored in DIASC, replacing its previous total.
                        mCONCEPTOS("DIASC").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' This branch has no -1 factor. For example, a DIASC total of 2 at a daily
                    ' salary of 300 gives +600, while 2 captured days in Cap1 would give -600.
                    .Cap1 = mCONCEPTOS("DIASC").Total
                    .Total = mCONCEPTOS("DIASC").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 02P. When it is captured, Cap1 is taken directly as the amount, not as
    ''' days, and Cap2 and Cap3 are ignored. Otherwise the days come from DPXP and are paid at the
    ''' daily salary as a positive amount.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS("02P")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' For example, a DPXP total of 5 at a daily salary of 350 gives 1750, and Cap1
                    ' becomes 5.
                    .Cap1 = mCONCEPTOS("DPXP").Total
                    .Total = mCONCEPTOS("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes concept 02J with DIASX as its day counter. Captured days are written to DIASX, and
    ''' otherwise the days are read from it. The amount is negated days times the daily salary.
    ''' </summary>
    Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS("02J")
                If .Capturado Then
                    If .Cap1 Then
                        ' DIASX is overwritten with the captured days rather than added to.
                        mCONCEPTOS("DIASX").Total = .Cap1
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS("DIASX").Total
                    .Total = mCONCEPTOS("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 03 from the first nonzero of Cap1, Cap2 and Cap3, whether or not the
    ''' concept is marked as captured, and adds it into PGR1.
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS

                ' Capturado is not consulted, so any value left in the capture fields is used. For
                ' example, if Cap1 is 0 and Cap2 is 1200, the total is 1200.
                If .Item("03").Cap1 Then
                    .Item("03").Total = .Item("03").Cap1

                ElseIf .Item("03").Cap2 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 Then
                    .Item("03").Total = .Item("03").Cap3
                Else
                    .Item("03").Total = 0
                End If

                ' When Cap1, Cap2 and Cap3 are all zero, Total is 0 and adds nothing to PGR1.
                .Item("PGR1").Total += .Item("03").Total

                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Computes concept 04. Captured quarters are paid at the parameter rate, plus Cap2. Otherwise
    ''' the count and cost come from the first row returned by CLS_CALCULO.CalculoCuartosExtras for
    ''' the worker and the period dates. The result is added into PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The empty table is replaced by the query result in the non-captured branch.
        Dim DT As New DataTable
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim DR As DataRow
                        Dim COSTO As Double = 0
                        Dim CUARTOS As Integer = 0
                        ' Total is reset first, so if the lookup returns Nothing the concept ends
                        ' up as 0 and adds nothing to PGR1.
                        .Item("04").Total = 0


                        If .Item("04").Capturado Then
                            ' Cap1 is a quarter count multiplied by the parameter rate, and Cap2
                            ' is added as an extra amount. For example, 3 quarters at 50 plus a
                            ' Cap2 of 20 gives 170.
                            .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                            .Item("04").Total += .Item("04").Cap2
                        Else
                            ' The query receives the trimmed company and worker keys, the period
                            ' start and end dates, the rate, and the form key in upper case.
                            DT = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, _
                                                      mTRABAJADOR.Clave.Trim, _
                                                      mPERIODO.FechaInicial, _
                                                      mPERIODO.FechaFinal, _
                                                      gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                            If Not DT Is Nothing Then
                                ' With no rows, COSTO and CUARTOS keep their zero starting values,
                                ' so Cap1 and Total are both set to 0.
                                If DT.Rows.Count > 0 Then
                                    DR = DT.Rows(0)
                                    ' IIf evaluates both of its arguments and returns an Object,
                                    ' which is then converted implicitly. DBNull columns fall back
                                    ' to 0.
                                    COSTO = IIf(Not IsDBNull(DR("COSTO_TOTAL")), DR("COSTO_TOTAL"), 0)
                                    CUARTOS = IIf(Not IsDBNull(DR("TOTAL_CUARTOS")), DR("TOTAL_CUARTOS"), 0)
                                End If
                                ' Only the first row is read, and Cap1 records the quarter count
                                ' so it can be shown with the cost.
                                .Item("04").Cap1 = CUARTOS
                                .Item("04").Total = COSTO

                            End If
                        End If

                        ' This adds even when Total is 0, which leaves PGR1 unchanged in that
                        ' case.
                        .Item("PGR1").Total += .Item("04").Total

                        .Item("04").Exento = 0
                        .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

                    End With
                End With
            End With


        Catch ex As Exception
            ' The error is reported and swallowed, so PGR1 may not include this concept if the
            ' failure happened before the addition.
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
End Class
