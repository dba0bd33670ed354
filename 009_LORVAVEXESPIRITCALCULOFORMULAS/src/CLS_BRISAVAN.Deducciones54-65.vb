' Computes payroll deductions for concepts 54 through 65 as part of the CLS_BRISAVAN formula
' class. Each method takes the worker, the period and the concept collection (some also take
' balance records) and writes its result into that concept's Total, and for loans also its Saldo.
' A captured value (Capturado, Cap1–Cap3) generally takes priority over the computed one.
' Otherwise the result comes from the gPARAMS02 parameters, worker fields, balance records or
' other concepts such as 40, 41, DVIG, DPEND and DIAS, so those totals must be filled before these
' methods run. Errors are caught and shown in a message box, leaving Total as it was when the
' failure occurred.
Imports ConsoftLogic.v5._2._5._2
Imports Procnasa.v5._2._5._2
Imports Globals.ConsoftGlobal.v5._2._5._2

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 54: a captured concept uses Cap1, or 0 when Cap1 is zero. Otherwise the deduction
    ''' applies only to workers whose daily salary exceeds the threshold below and only when
    ''' gPARAMS02.DescuentoComedor is on. If neither condition holds, Total is left unchanged.
    ''' </summary>
    Public Function d_54_COMEDOR_( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    ' The threshold is 2.4 times the minimum wage. For example, a minimum wage of
                    ' 100 gives 100 * 2.0 * 1.2 = 240, so a SueldoDiario of 250 qualifies and one
                    ' of 240 does not.
                    Dim tDS As Double = gPARAMS02.SalarioMinimoDf * 2.0R * 1.2

                    If mCONCEPTOS.Item("54").Capturado Then
                        If mCONCEPTOS.Item("54").Cap1() <> 0 Then
                            mCONCEPTOS.Item("54").Total() = mCONCEPTOS.Item("54").Cap1
                        Else
                            mCONCEPTOS.Item("54").Total() = 0
                        End If
                    Else
                        If .SueldoDiario > tDS Then
                            If (gPARAMS02.DescuentoComedor) Then
                                Dim tDIAS As Integer = mCONCEPTOS.Item("DVIG").Total() + mCONCEPTOS.Item("DPEND").Total()

                                ' The deduction equals the sum of the totals of concepts 40 and
                                ' 41, so both must already be computed for this worker.
                                mCONCEPTOS.Item("54").Total() = mCONCEPTOS.Item("40").Total() + mCONCEPTOS.Item("41").Total()
                            End If

                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            ' The exception is swallowed after the message, so payroll processing continues with
            ' whatever Total concept 54 held.
            MessageBox.Show("d_54_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 55 takes the first non-zero capture in the order Cap1, Cap2, Cap3. When all three
    ''' are zero, Total is left untouched rather than reset to 0.
    ''' </summary>
    Public Function d_55_ANTICIPO_SUELDO_( _
                     ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Cap1 <> 0 Then
                    .Item("55").Total() = .Item("55").Cap1
                ElseIf .Item("55").Cap2 <> 0 Then
                    .Item("55").Total() = .Item("55").Cap2
                ElseIf .Item("55").Cap3 <> 0 Then
                    .Item("55").Total() = .Item("55").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56 takes the first non-zero capture from Cap1, Cap2, Cap3. If all are zero and the
    ''' worker type begins with "S", it falls back to a fixed 2. Any other type leaves Total
    ''' untouched. An empty type yields an empty first character, so it simply fails the test.
    ''' </summary>
    Public Function d_56_CUOTA_EXTRAORDINARIA_( _
                            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56").Cap1 <> 0 Then
                    .Item("56").Total() = .Item("56").Cap1
                ElseIf .Item("56").Cap2 <> 0 Then
                    .Item("56").Total() = .Item("56").Cap2
                ElseIf .Item("56").Cap3 <> 0 Then
                    .Item("56").Total() = .Item("56").Cap3
                ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    .Item("56").Total() = 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CUOTA_EXTRAORDINARIA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56A takes the first non-zero value of Cap1, Cap2, Cap3. If none is set, Total keeps
    ''' its prior value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_( _
                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total() = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total() = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total() = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 58A: a captured concept uses Cap1, or 0 when Cap1 is zero. Otherwise the union
    ''' registration fee from gPARAMS02.InscripcionSindical is charged only when all three
    ''' conditions below hold. If they do not, Total is left as it was.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_( _
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total() = .Item("58A").Cap1
                    Else
                        .Item("58A").Total() = 0
                    End If
                Else
                    ' The conditions are: the last movement is "A" or "R" (case-insensitive, and a
                    ' null movement is rejected first), the type is exactly "SA" or "SB", and
                    ' either the movement date falls inside the period or DPEND is positive.
                    ' Because And binds tighter than Or, the two date tests form one group that is
                    ' then ORed with DPEND.
                    If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso (mTRABAJADOR.UltimoMovimiento.ToUpper = "A" Or mTRABAJADOR.UltimoMovimiento.ToUpper = "R")) And _
                        (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                        (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0) Then
                        .Item("58A").Total() = gPARAMS02.InscripcionSindical
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60: a captured concept uses Cap1 or 0. Otherwise Total is rebuilt from the balance
    ''' records with key "60". A null balance collection leaves it at 0.
    ''' </summary>
    Public Function d_60_PRESTAMO_CAJA_CHICA_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("60").Capturado Then
                If mCONCEPTOS.Item("60").Cap1 <> 0 Then
                    mCONCEPTOS.Item("60").Total() = mCONCEPTOS.Item("60").Cap1
                Else
                    mCONCEPTOS.Item("60").Total() = 0
                End If

            Else
                ' Total is reset first because the loop below adds to it with +=.
                mCONCEPTOS.Item("60").Total() = 0
                Dim tSALDOS As CLS_SALDOS
                If mSALDOS IsNot Nothing Then
                    For Each tSALDOS In mSALDOS
                        If tSALDOS.ClaveConcepto = "60" Then
                            ' The result is the balance remaining after this period's installment.
                            ' It decides whether the full installment fits or only the remaining
                            ' balance is charged.
                            Dim tRESULTADO As Double = tSALDOS.Saldo - tSALDOS.Descuento
                            ' Example: Saldo 500 and Descuento 200 give 300, so 200 is charged and
                            ' the new Saldo is 300. Saldo 150 and Descuento 200 give -50, so 150
                            ' is charged and Saldo becomes 0. Total sums over every matching
                            ' record, while Saldo keeps the value from the last matching one.
                            mCONCEPTOS.Item("60").Total += IIf(tRESULTADO > 0, tSALDOS.Descuento, tSALDOS.Saldo)
                            mCONCEPTOS.Item("60").Saldo = IIf(tRESULTADO > 0, tRESULTADO, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 60B takes the first non-zero capture among Cap1, Cap2, Cap3, and otherwise leaves
    ''' Total unchanged.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_( _
                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total() = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total() = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total() = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 61 applies only to the ten union worker types listed, compared after trimming. Every
    ''' other type gets 0. Eligible workers take the first non-zero capture.
    ''' </summary>
    Public Function d_61_SEG_VIDA_CONFI_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .TipoTrabajador.Trim = "SA" Or .TipoTrabajador.Trim = "SAA" Or .TipoTrabajador.Trim = "SAB" Or
                        .TipoTrabajador.Trim = "SB" Or .TipoTrabajador.Trim = "SBA" Or .TipoTrabajador.Trim = "SBB" Or
                        .TipoTrabajador.Trim = "SBD" Or .TipoTrabajador.Trim = "SBE" Or .TipoTrabajador.Trim = "SBF" Or
                        .TipoTrabajador.Trim = "SBG" Then

                        If mCONCEPTOS.Item("61").Cap1 <> 0 Then
                            mCONCEPTOS.Item("61").Total() = mCONCEPTOS.Item("61").Cap1
                        ElseIf mCONCEPTOS.Item("61").Cap2 <> 0 Then
                            mCONCEPTOS.Item("61").Total() = mCONCEPTOS.Item("61").Cap2
                        ElseIf mCONCEPTOS.Item("61").Cap3 <> 0 Then
                            mCONCEPTOS.Item("61").Total() = mCONCEPTOS.Item("61").Cap3
                        Else
                            ' With no capture, the default life insurance amount from
                            ' gPARAMS02.SeguroVidaSindicato is charged.
                            mCONCEPTOS.Item("61").Total() = gPARAMS02.SeguroVidaSindicato
                        End If
                    Else
                        mCONCEPTOS.Item("61").Total() = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' This works like d_61_SEG_VIDA_CONFI_ and also writes concept 61, except that an eligible
    ''' worker with no capture gets 0 instead of the parameter amount. Only a captured value is ever
    ''' charged.
    ''' </summary>
    Public Function d_61_SEG_VIDA_CONFI_F_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If .TipoTrabajador.Trim = "SA" Or .TipoTrabajador.Trim = "SAA" Or .TipoTrabajador.Trim = "SAB" Or
                        .TipoTrabajador.Trim = "SB" Or .TipoTrabajador.Trim = "SBA" Or .TipoTrabajador.Trim = "SBB" Or
                        .TipoTrabajador.Trim = "SBD" Or .TipoTrabajador.Trim = "SBE" Or .TipoTrabajador.Trim = "SBF" Or
                        .TipoTrabajador.Trim = "SBG" Then

                        If mCONCEPTOS.Item("61").Cap1 <> 0 Then
                            mCONCEPTOS.Item("61").Total() = mCONCEPTOS.Item("61").Cap1
                        ElseIf mCONCEPTOS.Item("61").Cap2 <> 0 Then
                            mCONCEPTOS.Item("61").Total() = mCONCEPTOS.Item("61").Cap2
                        ElseIf mCONCEPTOS.Item("61").Cap3 <> 0 Then
                            mCONCEPTOS.Item("61").Total() = mCONCEPTOS.Item("61").Cap3
                        Else
                            mCONCEPTOS.Item("61").Total() = 0
                        End If
                    Else
                        mCONCEPTOS.Item("61").Total() = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_SEG_VIDA_CONFI_F_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Another formula for concept 61. Captures take priority as above, but eligibility is any type
    ''' whose first character is "S" rather than the fixed list. A non-eligible worker with no
    ''' capture keeps the prior Total instead of being zeroed.
    ''' </summary>
    Public Function d_61_SEGURO_DE_VIDA_( _
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total() = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total() = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total() = .Item("61").Cap3

                ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    .Item("61").Total() = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_SEGURO_DE_VIDA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 62 comes only from Cap1, ignoring Capturado and the balances passed in. Zero in Cap1
    ''' always gives 0.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_( _
                          ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                mCONCEPTOS.Item("62").Total() = mCONCEPTOS.Item("62").Cap1
            Else
                mCONCEPTOS.Item("62").Total() = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 62 is set only when captured, to Cap1 or 0. An uncaptured concept keeps the Total it
    ''' already had.
    ''' </summary>
    Public Function d_62_CAJA_DE_AHORRO_( _
                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("62").Capturado Then
                If mCONCEPTOS.Item("62").Cap1 <> 0 Then
                    mCONCEPTOS.Item("62").Total() = mCONCEPTOS.Item("62").Cap1
                Else
                    mCONCEPTOS.Item("62").Total() = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_62_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 63 follows the same rule as concept 60: a capture wins, otherwise the balance
    ''' records keyed "63" are accumulated. Each record charges min(Descuento, Saldo) and stores the
    ''' remaining balance, floored at 0.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("63").Capturado Then
                If mCONCEPTOS.Item("63").Cap1 <> 0 Then
                    mCONCEPTOS.Item("63").Total() = mCONCEPTOS.Item("63").Cap1
                Else
                    mCONCEPTOS.Item("63").Total() = 0
                End If

            Else
                mCONCEPTOS.Item("63").Total() = 0
                Dim tSALDOS As CLS_SALDOS
                If mSALDOS IsNot Nothing Then
                    For Each tSALDOS In mSALDOS
                        If tSALDOS.ClaveConcepto = "63" Then
                            Dim tRESULTADO As Double = tSALDOS.Saldo - tSALDOS.Descuento
                            mCONCEPTOS.Item("63").Total += IIf(tRESULTADO > 0, tSALDOS.Descuento, tSALDOS.Saldo)
                            mCONCEPTOS.Item("63").Saldo = IIf(tRESULTADO > 0, tRESULTADO, 0)

                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 64: a captured concept is taken from the captures. Otherwise it accumulates from
    ''' balance records keyed "64" in the same way as concepts 60 and 63.
    ''' </summary>
    Public Function d_64_FONACOT_( _
                    ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try


            With mCONCEPTOS
                If .Item("64").Capturado Then
                    ' Because Capturado is already true in this branch, this test always passes
                    ' and Total takes Cap1, even when Cap1 is zero.
                    If .Item("64").Cap1 <> 0 Or .Item("64").Capturado Then
                        .Item("64").Total() = .Item("64").Cap1
                    ElseIf .Item("64").Cap2 <> 0 Then
                        .Item("64").Total() = .Item("64").Cap2
                    ElseIf .Item("64").Cap3 <> 0 Then
                        .Item("64").Total() = .Item("64").Cap3
                    End If
                Else
                    ' The total starts at 0 so that the += in the loop adds only this period's
                    ' installments. Example: Saldo 80 and Descuento 100 charge 80 and leave Saldo
                    ' 0.
                    .Item("64").Total() = 0
                    Dim tSALDOS As CLS_SALDOS
                    If mSALDOS IsNot Nothing Then
                        For Each tSALDOS In mSALDOS
                            If tSALDOS.ClaveConcepto = "64" Then
                                Dim tRESULTADO As Double = tSALDOS.Saldo - tSALDOS.Descuento
                                .Item("64").Total += IIf(tRESULTADO > 0, tSALDOS.Descuento, tSALDOS.Saldo)
                                .Item("64").Saldo = IIf(tRESULTADO > 0, tRESULTADO, 0)

                            End If
                        Next
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_64_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65 as a housing deduction: a capture wins. Otherwise the amount is charged only when
    ''' the worker has a non-blank Referencia, and a blank Referencia leaves Total untouched.
    ''' </summary>
    Public Function d_65_HABITACION_( _
                  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65").Capturado Then
                        If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                            mCONCEPTOS.Item("65").Total() = mCONCEPTOS.Item("65").Cap1
                        Else
                            mCONCEPTOS.Item("65").Total() = 0
                        End If
                    Else
                        With mPERIODO
                            Dim tSalarioMinimoDF As Double = gPARAMS02.SalarioMinimoDf
                            If mTRABAJADOR.Referencia.Trim <> "" Then
                                ' The daily charge is 20% of the minimum wage multiplied by the
                                ' period's days. For example, 100 * 0.2 * 15 = 300.
                                mCONCEPTOS.Item("65").Total() = tSalarioMinimoDF * 0.2 * .Dias
                            End If
                        End With
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65 as a mortgage credit discount. A capture wins. Otherwise the formula depends on
    ''' TipoCredito: 1 or 4 is a percentage of the integrated salary, 2 is a fixed amount per 30
    ''' days, and 3 is a minimum-wage multiple spread over the bimester. Any other credit type
    ''' leaves Total unchanged.
    ''' </summary>
    Public Function d_65_CREDITO_INFONAVIT_( _
                       ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                       ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'CREDITO INFONAVIT PARA 2021 CAMBIA A PERIODO BIMESTRAL
        'AGREGAR FALTAS DE ACUERDO AL % INFONAVIT


        'ACCIONES CON EL TIPO 3 BIMESTRAL
        '1 sobre salario base 20, 25, 30 %
        '2 sobre salario base x30
        Dim tSUELDO_IMSS As Double = 0.0R
        Dim tDIFERENCIA_SBC As Double = 0.0R
        Dim tVALOR As Double = 0.0R
        Dim tSALARIO_MINIMO As Double = 0.0R
        Dim tDIAS As Integer
        Dim tDIASINFONAVIT As Double
        Dim tFALTA As Integer = 0
        Dim tINCAPACIDADES As Integer = 0
        Dim tCADENA As String
        Dim tBAJA As Boolean = False
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        tDIAS = .Dias
                        ' The period's Dias is overwritten, so the type 2 formula always uses 15
                        ' days.
                        tDIAS = 15
                        ' The days worked are reduced by the DIAS total, but the formulas below
                        ' add DIAS back. The effective day count is therefore DiasTrabajados +
                        ' DPEND. For example, 15 worked days and 0 pending days give 15.
                        tDIASINFONAVIT = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DIAS").Total()



                        If mCONCEPTOS("65").Capturado Then
                            If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                                mCONCEPTOS.Item("65").Total() = mCONCEPTOS.Item("65").Cap1
                            Else
                                mCONCEPTOS.Item("65").Total() = 0
                            End If
                        Else
                            ' This counts absence rows of types F, S, P or X within the cut-off
                            ' dates. Single quotes in the worker key are doubled so the
                            ' DataTable.Select filter stays syntactically valid.
                            tCADENA = "(cve146='" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            tFALTA = MOD_TABLAS.gdtFALTAS.Select(tCADENA).Length
                            tCADENA = "(CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave, "'", "''") & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            ' Disability records in the same cut-off range are counted. Together
                            ' with absences and tBAJA, they decide whether type 2 charges the flat
                            ' half-month amount.
                            tINCAPACIDADES = MOD_TABLAS.gdtINCAPACIDADES.Select(tCADENA).Length
                            ' tBAJA is set when the last movement is "A" or "R" dated inside the
                            ' period, not the cut-off range. It forces the proportional type 2
                            ' formula.
                            If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                                tBAJA = True
                            End If

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                                ' Credits granted on or before this date take their percentage
                                ' from the discount table. Later credits use ValorCredito directly
                                ' as the percentage.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    tSALARIO_MINIMO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                    ' The salary in minimum wages selects the table row. For
                                    ' example, SueldoIntegrado 300 with a minimum wage of 100
                                    ' gives 3, which matches a row whose Rango_inferior is below 3
                                    ' and whose Rango_superior is at least 3.
                                    tDIFERENCIA_SBC = mTRABAJADOR.SueldoIntegrado / tSALARIO_MINIMO

                                    Dim tDATAROW() As DataRow
                                    ' A ValorCredito of 20, 25 or 30 picks that column of the
                                    ' matched row. Any other value is used as the percentage
                                    ' itself. If no row matches, tVALOR stays 0 and the deduction
                                    ' is 0.
                                    tDATAROW = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & tDIFERENCIA_SBC & " AND Rango_superior >= " & tDIFERENCIA_SBC)
                                    If tDATAROW.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            tVALOR = tDATAROW(0).Item("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            tVALOR = tDATAROW(0).Item("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            tVALOR = tDATAROW(0).Item("30%")
                                        Else
                                            tVALOR = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                    ' The result is the percentage of integrated salary times
                                    ' effective days, divided by 100. For example, 20 * 300 * 15 /
                                    ' 100 = 900.
                                    mCONCEPTOS.Item("65").Total() = tVALOR * (mTRABAJADOR.SueldoIntegrado * (tDIASINFONAVIT + mCONCEPTOS.Item("DPEND").Total() + mCONCEPTOS.Item("DIAS").Total())) / 100

                                Else
                                    mCONCEPTOS.Item("65").Total() = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (tDIASINFONAVIT + mCONCEPTOS.Item("DPEND").Total() + mCONCEPTOS.Item("DIAS").Total())) / 100
                                End If
                                'CREDITO CONTABILIZADOS QUINCENALMENTE 2 SMDM
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                If tFALTA = 0 And tINCAPACIDADES = 0 And Not tBAJA Then
                                    ' With no absences, disabilities or tBAJA, the flat half-month
                                    ' share is charged. With tDIAS fixed at 15, this is
                                    ' ValorCredito / 2, so 1000 gives 500.
                                    mCONCEPTOS.Item("65").Total() = mTRABAJADOR.ValorCredito / (30 / tDIAS)
                                Else
                                    ' Otherwise the charge is prorated by effective days. For
                                    ' example, 1000 / 30 * 12 = 400.
                                    mCONCEPTOS.Item("65").Total() = (mTRABAJADOR.ValorCredito / 30 * (tDIASINFONAVIT + mCONCEPTOS.Item("DPEND").Total() + mCONCEPTOS.Item("DIAS").Total()))
                                End If

                                'CREDITO CONTABILIZADOS BIMESTRALMENTE 3VSM
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                tSUELDO_IMSS = gPARAMS02.SalarioMinimoDf
                                ' DiasBimestre_ returns the length of the bimester containing the
                                ' period start date and sets the daily rate.
                                Dim tDIASBIMESTRE As Integer = DiasBimestre_(mPERIODO.FechaInicial)
                                ' Twice the monthly minimum-wage multiple is spread over the
                                ' bimester and charged per effective day. For example, 100 * 10 *
                                ' 2 = 2000, and 2000 / 61 * 15 ≈ 491.80.
                                mCONCEPTOS.Item("65").Total() = (((tSUELDO_IMSS * mTRABAJADOR.ValorCredito) * 2)) / tDIASBIMESTRE * (tDIASINFONAVIT + mCONCEPTOS.Item("DPEND").Total() + mCONCEPTOS.Item("DIAS").Total())
                            End If
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

End Class
