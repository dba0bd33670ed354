' Computes one worker's earnings and day-based deduction concepts for a period, each method
' reading and writing entries of the shared collection mCONCEPTOS by concept code. Most methods
' follow one shape. A concept marked Capturado takes its captured fields, with Cap1 usually a day
' count and Cap2 or Cap3 a direct amount. Otherwise it takes its days from a counter concept such
' as DNOM, DVIG, SEPD or DIASF and multiplies them by the worker's daily wage, then sets Exento to
' zero so Gravado equals Total. Only the 01, 03, 04, 05 and 06 methods add their total into PGR1
' with +=, so running one of them twice adds its total twice. Methods share counter concepts, so
' call order matters: p_01_Sueldo assigns DNOM from captured days while p_02_SeptimoDia adds to
' it.
Imports System.IO.File
Imports System.Math
Imports System.Windows.Forms

Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO
    Private OPERACION As String
#Region "Privados"

    ''' <summary>
    ''' Computes concept 01 (base salary) into mCONCEPTOS and adds it to PGR1. Like every method
    ''' here, it always returns Nothing, so results exist only in the concept collection. An
    ''' exception is shown in a message box and then passed on to the caller.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' There are two paths. A captured concept takes Cap1 as days, also copied into DNOM, or
        ' Cap2 as a ready amount. Otherwise the days come from DNOM or DVIG, depending on
        ' PagoVigencia. When the worker had a salary movement inside the period, pay is split
        ' between the current and the previous daily wage.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim nValorA As Double
                    Dim nValorS As Double
                    ' This count is subtracted from DiasMovimiento in the split calculation below.
                    ' It is 1 only in the 16-day quincenal month-end case and 0 otherwise.
                    Dim nDiasMovimiento As Integer
                    '///Validar Si el concepto  fue capturado
                    If .Item("01").Capturado Then
                        '////Validar si la capturo en dias o en sueldo
                        If .Item("01").Cap1 <> 0 Then
                            ' Captured days overwrite the DNOM counter. p_02_SeptimoDia adds to
                            ' DNOM with +=, so the final DNOM depends on which of the two runs
                            ' first.
                            .Item("DNOM").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            ' Cap1 has priority, so when both Cap1 and Cap2 are non-zero, Cap2 is
                            ' ignored.
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            ' With neither captured field set, a captured concept pays zero rather
                            ' than falling back to the counted days.
                            .Item("01").Total = 0
                        End If
                    Else
                        ' PagoVigencia "NO" pays the DNOM day count, and any other value pays the
                        ' DVIG count. The split pay below uses DVIG as its day base in either
                        ' case.
                        If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                            .Item("01").Cap1 = .Item("DNOM").Total
                        Else
                            .Item("01").Cap1 = .Item("DVIG").Total
                        End If
                        ' The worker is passed to its own method together with the period bounds.
                        ' A true result switches to split pay: DiasMovimiento days earn
                        ' SueldoDiario and the rest of the DVIG days earn SalarioAnterior.
                        If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                            nDiasMovimiento = 0
                            ' One day comes off DiasMovimiento only when all five conditions hold:
                            ' the category starts with Q, the period has 16 days, CategoriaFactor
                            ' is "C", PagoConfianza is on and IsMesFin is true. And evaluates
                            ' every operand, so each property is read even after an earlier one is
                            ' false.
                            If (Mid(mPERIODO.Categoria, 1, 1) = "Q") And (mPERIODO.Dias = 16) And (mTRABAJADOR.CategoriaFactor = "C") And (MOD_GLOBAL.gPARAMS02.PagoConfianza = True) And mPERIODO.IsMesFin Then
                                nDiasMovimiento = 1
                            End If
                            ' Subtracting nDiasMovimiento moves one day from the current wage to
                            ' the previous wage, because the previous-wage days are DVIG minus the
                            ' same reduced count.
                            nValorA = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - nDiasMovimiento)
                            'Calculando cuanto hubiera pagado si el movimiento hubiera sido al principio de periodo
                            nValorS = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - nDiasMovimiento))
                            ' Example: SueldoDiario 200, SalarioAnterior 180, DiasMovimiento 5,
                            ' DVIG 15 and nDiasMovimiento 0 give 200*5 + 180*10 = 2800. With
                            ' nDiasMovimiento 1 the same inputs give 200*4 + 180*11 = 2780. Cap1
                            ' keeps the DNOM or DVIG days set above, not the split.
                            .Item("01").Total = nValorA + nValorS
                        Else
                            'No hay movimiento en el periodo actual
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        End If
                    End If
                    ' Base salary is fully taxed here: Exento fixed at zero makes Gravado equal
                    ' Total.
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    '// Incrementar la Percepciones Gravadas Totales
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With
        Catch ex As Exception
            ' Unlike every other method in this file, which shows the message and returns Nothing,
            ' this one rethrows so the caller sees the failure.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Calcula el Importe del SEPTIMO DIA a pagar. Tomando en cuento los dias trabajados en el periodo
    ''' y los dias subsidiados por el IMSS. Este concepto solo se paga a los semanarios  y se paga
    ''' por cada 6 dias trabajados.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' For the seventh day, a captured Cap1 is a day count priced at the daily wage; it also
        ' adds to DNOM and overwrites SEPD.Total. Cap2 or Cap3 is a direct amount. Uncaptured, the
        ' days come from SEPD. The total is not added to PGR1 in this method.
        Try
            With mCONCEPTOS.Item("02")
                If mCONCEPTOS.Item("02").Capturado Then
                    If mCONCEPTOS.Item("02").Cap1 <> 0 Then
                        mCONCEPTOS.Item("02").Total = mCONCEPTOS.Item("02").Cap1 * mTRABAJADOR.SueldoDiario
                        ' DNOM is incremented, not assigned, so its value depends on what
                        ' p_01_Sueldo already wrote. A later p_01_Sueldo run with captured days
                        ' would replace this increment.
                        mCONCEPTOS.Item("DNOM").Total += mCONCEPTOS.Item("02").Cap1
                        mCONCEPTOS.Item("SEPD").Total = mCONCEPTOS.Item("02").Cap1
                    ElseIf mCONCEPTOS.Item("02").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02").Total = mCONCEPTOS.Item("02").Cap2
                    ElseIf mCONCEPTOS.Item("02").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02").Total = mCONCEPTOS.Item("02").Cap3
                    Else
                        mCONCEPTOS.Item("02").Total = 0
                    End If
                Else
                    If MOD_GLOBAL.gPARAMS02.PagoVigencia = "NO" Then
                        ' The "NO" case reads SEPD.Cap1, while the other case reads SEPD.Total.
                        ' The captured branch above writes only SEPD.Total.
                        mCONCEPTOS.Item("02").Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                    Else
                        mCONCEPTOS.Item("02").Cap1 = mCONCEPTOS.Item("SEPD").Total
                    End If
                    ' Example: 1 day from SEPD at a daily wage of 200 gives a Total of 200.
                    mCONCEPTOS.Item("02").Total = mCONCEPTOS.Item("02").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            ' The exception is shown and swallowed. The function returns Nothing, and the caller
            ' continues with whatever fields were written before the failure.
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction keyed to the DIASF day counter. Captured Cap1 days are written to DIASF and priced
    ''' negatively, Cap2 or Cap3 are taken as entered, and an uncaptured concept mirrors DIASF into
    ''' Cap1.
    ''' </summary>
    Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02A")
                If mCONCEPTOS.Item("02A").Capturado Then
                    If mCONCEPTOS.Item("02A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("02A").Cap1
                        ' The -1 makes the deduction negative. For example, 2 days at a daily wage
                        ' of 200 give -400, and Gravado below is then also -400.
                        mCONCEPTOS.Item("02A").Total = mCONCEPTOS.Item("02A").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02A").Cap2 <> 0 Then
                        ' Cap2 and Cap3 amounts are stored with no sign change, so the total
                        ' carries whatever sign was entered.
                        mCONCEPTOS.Item("02A").Total = mCONCEPTOS.Item("02A").Cap2
                    ElseIf mCONCEPTOS.Item("02A").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02A").Total = mCONCEPTOS.Item("02A").Cap3
                    Else
                        mCONCEPTOS.Item("02A").Total = 0
                    End If
                Else
                    ' Uncaptured, Cap1 is overwritten with DIASF on every run, so the stored days
                    ' always match the priced total.
                    mCONCEPTOS.Item("02A").Cap1 = mCONCEPTOS.Item("DIASF").Total
                    mCONCEPTOS.Item("02A").Total = mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02A").Exento = 0
                mCONCEPTOS.Item("02A").Gravado = mCONCEPTOS.Item("02A").Total - mCONCEPTOS.Item("02A").Exento
            End With
        Catch ex As Exception
            ' As in the other deduction methods, failures are shown and swallowed and the method
            ' returns Nothing.
            MessageBox.Show("p_02A_FaltaInjust : " & ex.Message)
        End Try
    End Function
#Region "Codigos sat"
    ''' <summary>
    ''' Same captured-or-counted negative pattern as p_02A_FaltaInjust, driven by the DINCAP
    ''' counter.
    ''' </summary>
    Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02B")
                If mCONCEPTOS.Item("02B").Capturado Then
                    If mCONCEPTOS.Item("02B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("02B").Cap1
                        ' Example: a Cap1 of 3 days at a daily wage of 150 sets DINCAP to 3 and
                        ' gives -450.
                        mCONCEPTOS.Item("02B").Total = mCONCEPTOS.Item("02B").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02B").Total = mCONCEPTOS.Item("02B").Cap2
                    ElseIf mCONCEPTOS.Item("02B").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02B").Total = mCONCEPTOS.Item("02B").Cap3
                    Else
                        mCONCEPTOS.Item("02B").Total = 0
                    End If
                Else
                    ' Cap1 is replaced from DINCAP on each uncaptured run, so an earlier Cap1
                    ' value does not survive.
                    mCONCEPTOS.Item("02B").Cap1 = mCONCEPTOS.Item("DINCAP").Total
                    mCONCEPTOS.Item("02B").Total = mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02B").Exento = 0
                mCONCEPTOS.Item("02B").Gravado = mCONCEPTOS.Item("02B").Total - mCONCEPTOS.Item("02B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02B_IncapEG : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same negative day-priced pattern, driven by the DIASM counter.
    ''' </summary>
    Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02C")
                If mCONCEPTOS.Item("02C").Capturado Then
                    If mCONCEPTOS.Item("02C").Cap1 <> 0 Then
                        ' The counter receives the captured days, so DIASM agrees with the days
                        ' priced here.
                        mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("02C").Cap1
                        mCONCEPTOS.Item("02C").Total = mCONCEPTOS.Item("02C").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02C").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02C").Total = mCONCEPTOS.Item("02C").Cap2
                    ElseIf mCONCEPTOS.Item("02C").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02C").Total = mCONCEPTOS.Item("02C").Cap3
                    Else
                        mCONCEPTOS.Item("02C").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02C").Cap1 = mCONCEPTOS.Item("DIASM").Total
                    mCONCEPTOS.Item("02C").Total = mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02C").Exento = 0
                mCONCEPTOS.Item("02C").Gravado = mCONCEPTOS.Item("02C").Total - mCONCEPTOS.Item("02C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same negative day-priced pattern, driven by the DIAST counter.
    ''' </summary>
    Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02D")
                If mCONCEPTOS.Item("02D").Capturado Then
                    If mCONCEPTOS.Item("02D").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("02D").Cap1
                        mCONCEPTOS.Item("02D").Total = mCONCEPTOS.Item("02D").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02D").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02D").Total = mCONCEPTOS.Item("02D").Cap2
                    ElseIf mCONCEPTOS.Item("02D").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02D").Total = mCONCEPTOS.Item("02D").Cap3
                    Else
                        ' With all three captured fields at zero, the deduction is zero and the
                        ' DIAST counter is left as it was.
                        mCONCEPTOS.Item("02D").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02D").Cap1 = mCONCEPTOS.Item("DIAST").Total
                    mCONCEPTOS.Item("02D").Total = mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02D").Exento = 0
                mCONCEPTOS.Item("02D").Gravado = mCONCEPTOS.Item("02D").Total - mCONCEPTOS.Item("02D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02D_IncapRT : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Nuevo concepto sat: Permiso Solidario
    ''' </summary>
    Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Same negative pattern, driven by the DIASO counter. Uncaptured, DIASO days times the
        ' daily wage are subtracted.
        Try
            With mCONCEPTOS.Item("02E")
                If mCONCEPTOS.Item("02E").Capturado Then
                    If mCONCEPTOS.Item("02E").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("02E").Cap1
                        mCONCEPTOS.Item("02E").Total = mCONCEPTOS.Item("02E").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02E").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02E").Total = mCONCEPTOS.Item("02E").Cap2
                    ElseIf mCONCEPTOS.Item("02E").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02E").Total = mCONCEPTOS.Item("02E").Cap3
                    Else
                        mCONCEPTOS.Item("02E").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02E").Cap1 = mCONCEPTOS.Item("DIASO").Total
                    mCONCEPTOS.Item("02E").Total = mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02E").Exento = 0
                mCONCEPTOS.Item("02E").Gravado = mCONCEPTOS.Item("02E").Total - mCONCEPTOS.Item("02E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same negative day-priced pattern, driven by the DIASP counter.
    ''' </summary>
    Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02F")
                If mCONCEPTOS.Item("02F").Capturado Then
                    If mCONCEPTOS.Item("02F").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("02F").Cap1
                        mCONCEPTOS.Item("02F").Total = mCONCEPTOS.Item("02F").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02F").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02F").Total = mCONCEPTOS.Item("02F").Cap2
                    ElseIf mCONCEPTOS.Item("02F").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02F").Total = mCONCEPTOS.Item("02F").Cap3
                    Else
                        mCONCEPTOS.Item("02F").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02F").Cap1 = mCONCEPTOS.Item("DIASP").Total
                    mCONCEPTOS.Item("02F").Total = mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02F").Exento = 0
                mCONCEPTOS.Item("02F").Gravado = mCONCEPTOS.Item("02F").Total - mCONCEPTOS.Item("02F").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Same negative day-priced pattern, driven by the DIASR counter. Each counted unit is priced
    ''' at a full daily wage.
    ''' </summary>
    Public Function p_02G_Retardos(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02G")
                If mCONCEPTOS.Item("02G").Capturado Then
                    If mCONCEPTOS.Item("02G").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("02G").Cap1
                        mCONCEPTOS.Item("02G").Total = mCONCEPTOS.Item("02G").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02G").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02G").Total = mCONCEPTOS.Item("02G").Cap2
                    ElseIf mCONCEPTOS.Item("02G").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02G").Total = mCONCEPTOS.Item("02G").Cap3
                    Else
                        mCONCEPTOS.Item("02G").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02G").Cap1 = mCONCEPTOS.Item("DIASR").Total
                    mCONCEPTOS.Item("02G").Total = mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02G").Exento = 0
                mCONCEPTOS.Item("02G").Gravado = mCONCEPTOS.Item("02G").Total - mCONCEPTOS.Item("02G").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02G_Retardos : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same negative day-priced pattern, driven by the DIASS counter.
    ''' </summary>
    Public Function p_02H_Suspendido(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02H")
                If mCONCEPTOS.Item("02H").Capturado Then
                    If mCONCEPTOS.Item("02H").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("02H").Cap1
                        mCONCEPTOS.Item("02H").Total = mCONCEPTOS.Item("02H").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02H").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02H").Total = mCONCEPTOS.Item("02H").Cap2
                    ElseIf mCONCEPTOS.Item("02H").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02H").Total = mCONCEPTOS.Item("02H").Cap3
                    Else
                        mCONCEPTOS.Item("02H").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02H").Cap1 = mCONCEPTOS.Item("DIASS").Total
                    mCONCEPTOS.Item("02H").Total = mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02H").Exento = 0
                mCONCEPTOS.Item("02H").Gravado = mCONCEPTOS.Item("02H").Total - mCONCEPTOS.Item("02H").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02H_Suspendido : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Positive counterpart of the deduction methods above, keyed to the DIASC counter; there is no
    ''' -1 factor.
    ''' </summary>
    Public Function p_02I_PermisoCSueldo(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Captured days are paid at the daily wage, as the counted path pays DIASC, the day counter.
        Try
            With mCONCEPTOS.Item("02I")
                If mCONCEPTOS.Item("02I").Capturado Then
                    If mCONCEPTOS.Item("02I").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASC").Total = mCONCEPTOS.Item("02I").Cap1
                        mCONCEPTOS.Item("02I").Total = mCONCEPTOS.Item("02I").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf mCONCEPTOS.Item("02I").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02I").Total = mCONCEPTOS.Item("02I").Cap2
                    ElseIf mCONCEPTOS.Item("02I").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02I").Total = mCONCEPTOS.Item("02I").Cap3
                    Else
                        mCONCEPTOS.Item("02I").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02I").Cap1 = mCONCEPTOS.Item("DIASC").Total
                    mCONCEPTOS.Item("02I").Total = mCONCEPTOS.Item("DIASC").Total * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02I").Exento = 0
                mCONCEPTOS.Item("02I").Gravado = mCONCEPTOS.Item("02I").Total - mCONCEPTOS.Item("02I").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02I_PermisoCSueldo : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other day-based concepts, a captured Cap1 here is the amount itself and is not
    ''' multiplied by the wage. There is no Cap2 or Cap3 fallback and no counter update. Uncaptured,
    ''' the DPXP day count is priced positively at the daily wage.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If mCONCEPTOS.Item("02P").Capturado Then
                    If mCONCEPTOS.Item("02P").Cap1 <> 0 Then
                        ' Example: a captured Cap1 of 5 yields a Total of 5, while an uncaptured
                        ' DPXP of 5 at a wage of 200 yields 1000.
                        mCONCEPTOS.Item("02P").Total = mCONCEPTOS.Item("02P").Cap1
                    Else
                        ' A captured concept with Cap1 at zero pays zero; Cap2 and Cap3 are not
                        ' consulted.
                        mCONCEPTOS.Item("02P").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02P").Cap1 = mCONCEPTOS.Item("DPXP").Total
                    mCONCEPTOS.Item("02P").Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                mCONCEPTOS.Item("02P").Exento = 0
                mCONCEPTOS.Item("02P").Gravado = mCONCEPTOS.Item("02P").Total - mCONCEPTOS.Item("02P").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same negative day-priced pattern, driven by the DIASX counter.
    ''' </summary>
    Public Function p_02J_DescansoXVac(
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02J")
                If mCONCEPTOS.Item("02J").Capturado Then
                    If mCONCEPTOS.Item("02J").Cap1 <> 0 Then
                        mCONCEPTOS.Item("DIASX").Total = mCONCEPTOS.Item("02J").Cap1
                        mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("02J").Cap1 * mTRABAJADOR.SueldoDiario * -1
                    ElseIf mCONCEPTOS.Item("02J").Cap2 <> 0 Then
                        mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("02J").Cap2
                    ElseIf mCONCEPTOS.Item("02J").Cap3 <> 0 Then
                        mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("02J").Cap3
                    Else
                        mCONCEPTOS.Item("02J").Total = 0
                    End If
                Else
                    mCONCEPTOS.Item("02J").Cap1 = mCONCEPTOS.Item("DIASX").Total
                    ' Example: DIASX of 2 at a daily wage of 300 gives -600.
                    mCONCEPTOS.Item("02J").Total = mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario * -1
                End If
                mCONCEPTOS.Item("02J").Exento = 0
                mCONCEPTOS.Item("02J").Gravado = mCONCEPTOS.Item("02J").Total - mCONCEPTOS.Item("02J").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula y obtiene el total de COMISIONES
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The first non-zero of Cap1, Cap2 and Cap3 becomes the amount, and Capturado is not
        ' consulted. When all three are zero, Total keeps the value it had on entry, and that
        ' value is still added to PGR1.
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                '// Incrementar la Percepciones Gravadas Totales
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula y Obtiene el total a pagar por los cuartos extras
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' The table starts empty and is replaced by the query result on the uncaptured path; the
        ' captured path never reads it.
        Dim tbCUARTOS As New DataTable
        Try
            With mCONCEPTOS
                Dim mValor As Double = 0
                Dim mCantidad As Integer = 0
                Dim oRow As DataRow
                ' Total is reset first, so a Nothing result leaves the concept at zero instead of
                ' a previous value.
                .Item("04").Total = 0
                If .Item("04").Capturado Then
                    ' Captured: Cap1 is a count priced at the configured CuartosExtras rate, plus
                    ' Cap2 as an extra amount. For example, 3 at a rate of 150 plus 50 gives 500.
                    .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    .Item("04").Total += .Item("04").Cap2
                Else
                    ' Uncaptured: the figure comes from CLS_CALCULO, given the trimmed company and
                    ' worker keys, the period bounds, the rate and the upper-cased form key. Only
                    ' the first returned row is read.
                    tbCUARTOS = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, _
                                                                   mTRABAJADOR.Clave.Trim, _
                                                                   mPERIODO.FechaInicial, _
                                                                   mPERIODO.FechaFinal, _
                                                               gPARAMS02.CuartosExtras, _
                                                           gPARAMS02.ClaveFormulario.ToUpper.Trim)
                    ' A Nothing result skips both assignments below, leaving Cap1 as it was and
                    ' Total at the 0 set above.
                    If tbCUARTOS IsNot Nothing Then
                        If tbCUARTOS.Rows.Count > 0 Then
                            oRow = tbCUARTOS.Rows(0)
                            ' DBNull columns become 0. IIf evaluates both branches, and the chosen
                            ' object is then converted implicitly to Double or Integer.
                            mValor = IIf(Not IsDBNull(oRow.Item("COSTO_TOTAL")), oRow.Item("COSTO_TOTAL"), 0)
                            mCantidad = IIf(Not IsDBNull(oRow.Item("TOTAL_CUARTOS")), oRow.Item("TOTAL_CUARTOS"), 0)
                        End If
                        ' With zero rows these assignments still run and set Cap1 and Total to 0.
                        .Item("04").Cap1 = mCantidad
                        .Item("04").Total = mValor
                    End If
                End If
                '// Incrementar la Percepciones Gravadas Totales
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calcula y obtiene el total a pagar por los dias pendientes
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Pending days. Captured DPEND.Cap1 days are priced at the daily wage into concept 05.
        ' Otherwise the days are derived only for a worker with no earnings in the previous period
        ' whose last movement, of type A or R, fell inside that period.
        Try
            With mCONCEPTOS
                ' Only DPEND.Total is zeroed here. Concept 05's Cap1 and Total are not, so on any
                ' path that skips the assignments below, 05 keeps its entry value, and that value
                ' goes into PGR1.
                .Item("DPEND").Total = 0
                If .Item("DPEND").Capturado Then
                    If .Item("DPEND").Cap1 <> 0 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                Else
                    ' And and AndAlso share precedence and group left to right, so all four
                    ' conditions must hold. FechaUltimoMov must lie between the previous period's
                    ' first and last dates, both inclusive.
                    If mTRABAJADOR.PercPeriodoAnt = 0 And _
                       (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") AndAlso _
                       mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                       mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then
                        ' Example: a last movement on the 10th and a period starting on the 16th
                        ' give 6 days, and 05.Total is then 6 times the daily wage.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If
                '// Incrementar la Percepciones Gravadas Totales
                .Item("PGR1").Total += .Item("05").Total
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Calcula y obtiene el total a pagar por los destajos
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Same first-non-zero selection as p_03_Comisiones over Cap1, Cap2 and Cap3, and Capturado
        ' is not consulted. With all three at zero, the previous Total is kept and still added to
        ' PGR1.
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                '// Incrementar la Percepciones Gravadas Totales
                .Item("PGR1").Total += .Item("06").Total
                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
#End Region
End Class
