' Computes one worker's payroll concept amounts for one period, with one Public Function per
' concept code in the shared mCONCEPTOS collection. Each function checks the concept's Capturado
' flag. When it is set, the captured fields Cap1, Cap2 and Cap3 are tried in that order. When it
' is not set, the amount comes from a day-counter concept (DVIG, SEPD, DIASF and others) times the
' worker's SueldoDiario. Each function that completes sets Exento to 0 and Gravado to Total, and
' several add their Total into PGR1 with +=, so calling one twice in a run counts it twice. Call
' order also matters: p_01_Sueldo assigns DNOM with = and p_02_SeptimoDia adds to it with +=.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CALCULO.INTERFASES


Partial Public Class CLS_CRYSTAL
      Implements I_FORMULARIO

      Private OPERACION As String

      Public Sub New()
      End Sub
      ''' <summary>
      ''' Computes concept "01". A captured Cap1 is read as a day count, a captured Cap2 as a fixed
      ''' amount, and otherwise Total is 0. Without capture, the DVIG total gives the days, and a
      ''' movement in the period splits those days between the current and previous salary. The
      ''' result is added to PGR1.
      ''' </summary>
      Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                  ' Only the innermost With (mCONCEPTOS) gives the target of the bare .Item calls,
                  ' which is why the worker and period members are written with their full names.
                  With mTRABAJADOR
                        With mPERIODO
                              With mCONCEPTOS
                                    Dim MontoEx As Double
                                    Dim MontoGr As Double
                                    Dim Flt As Integer
                                    ' Cap1 takes precedence over Cap2, so a captured amount in
                                    ' Cap2 is ignored whenever Cap1 holds a non-zero day count.
                                    If .Item("01").Capturado Then
                                          If .Item("01").Cap1 <> 0 Then
                                                ' DNOM is assigned here, not accumulated, so any
                                                ' earlier DNOM value is replaced; p_02_SeptimoDia
                                                ' later adds its days on top, so this function has
                                                ' to run before it.
                                                .Item("DNOM").Total = .Item("01").Cap1
                                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                          ElseIf .Item("01").Cap2 <> 0 Then
                                                .Item("01").Total = .Item("01").Cap2
                                          Else
                                                .Item("01").Total = 0
                                          End If
                                    Else
                                          ' Under either PagoVigencia setting, Cap1 receives the
                                          ' DVIG total, and that stored value is the day count
                                          ' multiplied in the no-movement branch below.
                                          If gPARAMS02.PagoVigencia = "NO" Then
                                                .Item("01").Cap1 = .Item("DVIG").Total
                                          Else
                                                .Item("01").Cap1 = .Item("DVIG").Total
                                          End If

                                          ' The worker object is passed to its own method together
                                          ' with the period bounds; when the method returns True,
                                          ' DiasMovimiento decides how many days are paid at the
                                          ' current salary.
                                          If mTRABAJADOR.MovimientoEnPeriodoActual(mTRABAJADOR, mPERIODO.FechaInicial, mPERIODO.FechaFinal) Then
                                                Flt = 0
                                                ' Flt becomes 1 only when all five tests hold: a
                                                ' period category starting with "Q", exactly 16
                                                ' days, CategoriaFactor "C", PagoConfianza on, and
                                                ' IsMesFin. Because And does not short-circuit,
                                                ' every operand is evaluated each time.
                                                If Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.Dias = 16 And mTRABAJADOR.CategoriaFactor = "C" And gPARAMS02.PagoConfianza And mPERIODO.IsMesFin Then
                                                      Flt = 1
                                                End If
                                                ' The days at the new salary are DiasMovimiento
                                                ' minus Flt, and the remaining DVIG days go to
                                                ' SalarioAnterior. Example: SueldoDiario 500,
                                                ' SalarioAnterior 400, DVIG 15, DiasMovimiento 6,
                                                ' Flt 0 gives 500*6 + 400*9 = 6600. With Flt 1 the
                                                ' day moves to the old rate: 500*5 + 400*10 = 6500.
                                                MontoEx = mTRABAJADOR.SueldoDiario * (mTRABAJADOR.DiasMovimiento - Flt)
                                                MontoGr = mTRABAJADOR.SalarioAnterior * (.Item("DVIG").Total - (mTRABAJADOR.DiasMovimiento - Flt))
                                                .Item("01").Total = MontoEx + MontoGr
                                          Else
                                                ' Without a movement, every DVIG day is paid at the
                                                ' current rate; for example, 15 days at 500 gives
                                                ' 7500.
                                                .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                                          End If
                                    End If
                                    ' With Exento forced to 0, the whole Total is reported as
                                    ' Gravado.
                                    .Item("01").Exento = 0
                                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                                    ' PGR1 is accumulated, not assigned, so it gathers the totals
                                    ' of every concept function that adds into it during the run.
                                    .Item("PGR1").Total += .Item("01").Total
                              End With
                        End With
                  End With
            Catch ex As Exception
                  ' Any exception is only shown to the user; fields already written before the
                  ' failure keep their new values and the run continues with the caller.
                  MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "01A" as a monthly amount: a captured Cap1 amount is used as is, and
      ''' otherwise Total is the full SueldoMonthly value with no day proration. Adding to PGR1
      ''' before setting Exento has no effect on the result, because Total does not change
      ''' afterwards.
      ''' </summary>
      Public Function p_01A_Honorarios(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                  With mTRABAJADOR
                        With mCONCEPTOS
                              If .Item("01A").Capturado Then
                                    .Item("01A").Total = .Item("01A").Cap1
                              Else
                                    ' No period or day count is applied here, so the same monthly
                                    ' amount is produced for any period length.
                                    .Item("01A").Total = mTRABAJADOR.SueldoMensual
                              End If
                              .Item("PGR1").Total += .Item("01A").Total
                              .Item("01A").Exento = 0
                              .Item("01A").Gravado = .Item("01A").Total - .Item("01A").Exento
                        End With
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_01A_Honorarios : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "01B". Only a captured Cap1 replaces Total; when the concept is not
      ''' captured, Total keeps whatever value it held on entry, and that value is still added to
      ''' PGR1 below.
      ''' </summary>
      Public Function p_01B_HonorariosAsimilables(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS
                        If .Item("01B").Capturado Then
                              .Item("01B").Total = .Item("01B").Cap1
                        End If
                        .Item("PGR1").Total += .Item("01B").Total
                        .Item("01B").Exento = 0
                        .Item("01B").Gravado = .Item("01B").Total - .Item("01B").Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_01B_HonorariosAsimilables : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02" using With on the item itself. A captured Cap1 is a day count that
      ''' is paid at SueldoDiario, added into DNOM and copied into SEPD; Cap2 and Cap3 are fixed
      ''' amounts tried in that order. Without capture, the days come from SEPD. Unlike "01", this
      ''' total is not added to PGR1.
      ''' </summary>
      Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                  With mCONCEPTOS.Item("02")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                                    ' DNOM is accumulated here, so it ends up holding the "01"
                                    ' captured days plus these days, provided p_01_Sueldo ran
                                    ' first.
                                    mCONCEPTOS.Item("DNOM").Total += .Cap1
                                    ' SEPD.Total is overwritten with the captured days, so later
                                    ' readers of SEPD.Total see this value instead of any derived
                                    ' one.
                                    mCONCEPTOS.Item("SEPD").Total = .Cap1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              ' PagoVigencia "NO" takes the days from SEPD.Cap1, and any other
                              ' value takes them from SEPD.Total. Example: SEPD.Cap1 1, SEPD.Total
                              ' 2, SueldoDiario 500 gives 500 under "NO" and 1000 otherwise.
                              If gPARAMS02.PagoVigencia = "NO" Then
                                    .Cap1 = mCONCEPTOS.Item("SEPD").Cap1
                              Else
                                    .Cap1 = mCONCEPTOS.Item("SEPD").Total
                              End If
                              .Total = (.Cap1 * mTRABAJADOR.SueldoDiario)
                        End If
                        ' mCONCEPTOS.Item("02") here is the same object as the With target, so
                        ' these lines update the item being calculated.
                        mCONCEPTOS.Item("02").Exento = 0
                        mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02A" as a deduction. A captured Cap1 is a day count that is stored into
      ''' DIASF and charged as a negative amount; Cap2 and Cap3 are tried next. Without capture,
      ''' DIASF supplies the days. Example: 2 days at 500 gives -1000.
      ''' </summary>
      Public Function p_02A_FaltaInjust(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02A")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DIASF").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    ' Cap2 and Cap3 are copied as entered, without the *-1 used in
                                    ' the day-based branch, so their sign is whatever was
                                    ' captured.
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              ' Cap1 receives the DIASF count, so after the calculation the item
                              ' shows the days it was charged for.
                              .Cap1 = mCONCEPTOS.Item("DIASF").Total
                              If mCONCEPTOS.Item("DIASF").Total >= 15 Then
                                    .Total = ((mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1)
                              Else
                                    .Total = ((mCONCEPTOS.Item("DIASF").Total * mTRABAJADOR.SueldoDiario) * -1)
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
      ''' Computes concept "02B" with the same capture-or-derive pattern as p_02A_FaltaInjust, using
      ''' DINCAP as the day counter and charging the days negatively at SueldoDiario.
      ''' </summary>
      Public Function p_02B_IncapEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02B")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    ' The captured days are written into DINCAP, so a later run
                                    ' without capture would derive the same count from it.
                                    mCONCEPTOS.Item("DINCAP").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              .Cap1 = mCONCEPTOS.Item("DINCAP").Total
                              .Total = (mCONCEPTOS.Item("DINCAP").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02B_IncapEG : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02C" with the same pattern, using DIASM as the day counter; day-based
      ''' results are negative and Cap2/Cap3 keep their captured sign.
      ''' </summary>
      Public Function p_02C_IncapMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02C")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DIASM").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              .Cap1 = mCONCEPTOS.Item("DIASM").Total
                              .Total = (mCONCEPTOS.Item("DIASM").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02C_IncapMaternidad : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02D" with the same pattern, using DIAST as the day counter; for example,
      ''' 4 days at 500 gives -2000.
      ''' </summary>
      Public Function p_02D_IncapRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02D")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DIAST").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              .Cap1 = mCONCEPTOS.Item("DIAST").Total
                              .Total = (mCONCEPTOS.Item("DIAST").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02D_IncapRT : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02E" with the same pattern, using DIASO as the day counter and a
      ''' negative amount for day-based results.
      ''' </summary>
      Public Function p_02E_PermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02E")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DIASO").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              .Cap1 = mCONCEPTOS.Item("DIASO").Total
                              .Total = (mCONCEPTOS.Item("DIASO").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02E_PermisoSolidario : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02F" with the same pattern, using DIASP as the day counter; the derived
      ''' branch also copies DIASP into Cap1.
      ''' </summary>
      Public Function p_02F_PermisoSSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02F")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DIASP").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              .Cap1 = mCONCEPTOS.Item("DIASP").Total
                              .Total = (mCONCEPTOS.Item("DIASP").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02F_PermisoSSueldo : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02G" with the same pattern, using DIASR as the counter. Each counted
      ''' unit is charged as a whole SueldoDiario, so 3 units at 500 gives -1500.
      ''' </summary>
      Public Function p_02G_Retardos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02G")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DIASR").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              .Cap1 = mCONCEPTOS.Item("DIASR").Total
                              .Total = (mCONCEPTOS.Item("DIASR").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02G_Retardos : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02H" with the same pattern, using DIASS as the day counter and a
      ''' negative day-based amount.
      ''' </summary>
      Public Function p_02H_Suspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02H")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DIASS").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              .Cap1 = mCONCEPTOS.Item("DIASS").Total
                              .Total = (mCONCEPTOS.Item("DIASS").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02H_Suspendido : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "02I" with the same pattern and DIASC as the counter, but without the
      ''' *-1, so the result is a positive amount; for example, 3 days at 500 gives 1500.
      ''' </summary>
      Public Function p_02I_PermisoCSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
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
      ''' Computes concept "02P". A captured Cap1 is taken as an amount, not as days, and there is
      ''' no Cap2/Cap3 fallback. Without capture, DPXP days are paid positively at SueldoDiario, and
      ''' DPXP is never written here.
      ''' </summary>
      Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02P")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    ' Because this Cap1 is not multiplied by SueldoDiario,
                                    ' entering a day count here would be stored as a currency
                                    ' amount.
                                    .Total = .Cap1
                              Else
                                    .Total = 0
                              End If
                        Else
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
      ''' Computes concept "02J" with the same deduction pattern as p_02A_FaltaInjust, using DIASX
      ''' as the day counter.
      ''' </summary>
      Public Function p_02J_DescansoXVac(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
                  With mCONCEPTOS.Item("02J")
                        If .Capturado Then
                              If .Cap1 <> 0 Then
                                    mCONCEPTOS.Item("DIASX").Total = .Cap1
                                    .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * -1
                              ElseIf .Cap2 <> 0 Then
                                    .Total = .Cap2
                              ElseIf .Cap3 <> 0 Then
                                    .Total = .Cap3
                              Else
                                    .Total = 0
                              End If
                        Else
                              .Cap1 = mCONCEPTOS.Item("DIASX").Total
                              .Total = (mCONCEPTOS.Item("DIASX").Total * mTRABAJADOR.SueldoDiario) * -1
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                  End With
            Catch ex As Exception
                  MessageBox.Show("p_02J_DescansoXVac : " & ex.Message)
            End Try
      End Function
      ''' <summary>
      ''' Computes concept "03" without checking Capturado: the first non-zero value among Cap1,
      ''' Cap2 and Cap3 becomes Total. Example: Cap1 0 and Cap2 1200 give 1200. If all three are 0,
      ''' Total keeps its value from entry, and that value is still added to PGR1.
      ''' </summary>
      Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try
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
      ''' <summary>
      ''' Computes concept "04". A captured entry is Cap1 units priced at gPARAMS02.CuartosExtras
      ''' plus Cap2 as an extra amount; otherwise the figures come from the first row returned by
      ''' CLS_CALCULO.CalculoCuartosExtras. The result is added to PGR1.
      ''' </summary>
      Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            ' This empty table is replaced by the result of the calculation call in the
            ' non-captured branch.
            Dim DT As New DataTable
            Try

                  With mTRABAJADOR
                        With mPERIODO
                              With mCONCEPTOS
                                    Dim Dr As DataRow
                                    Dim Monto As Double = 0
                                    Dim Cts As Integer = 0
                                    ' Total is reset first, so a Nothing result from the lookup
                                    ' leaves the concept at 0 instead of a value left over from a
                                    ' previous calculation.
                                    .Item("04").Total = 0
                                    If .Item("04").Capturado Then

                                          ' Example: Cap1 4 with CuartosExtras 150 and Cap2 100
                                          ' gives 4*150 + 100 = 700.
                                          .Item("04").Total = (.Item("04").Cap1 * gPARAMS02.CuartosExtras)
                                          .Item("04").Total += .Item("04").Cap2
                                    Else
                                          ' The company and worker keys are trimmed and the form
                                          ' key is trimmed and upper-cased before being passed,
                                          ' along with the period dates and the unit rate.
                                          DT = CLS_CALCULO.CalculoCuartosExtras(mTRABAJADOR.ClaveCompania.Trim, mTRABAJADOR.Clave.Trim, mPERIODO.FechaInicial, mPERIODO.FechaFinal,
                                                                                gPARAMS02.CuartosExtras, gPARAMS02.ClaveFormulario.ToUpper.Trim)

                                          If DT IsNot Nothing Then
                                                ' Only the first row is read. With zero rows, Monto
                                                ' and Cts keep their initial 0, so Cap1 and Total
                                                ' are both set to 0.
                                                If DT.Rows.Count > 0 Then
                                                      Dr = DT.Rows(0)
                                                      ' DBNull columns fall back to 0. IIf returns Object,
                                                      ' which is converted implicitly to Double here and
                                                      ' to Integer for Cts on the next line.
                                                      Monto = IIf(Not IsDBNull(Dr!COSTO_TOTAL), Dr!COSTO_TOTAL, 0)
                                                      Cts = IIf(Not IsDBNull(Dr!TOTAL_CUARTOS), Dr!TOTAL_CUARTOS, 0)
                                                End If
                                                ' Cap1 is overwritten with the returned count, so
                                                ' the item shows the number of units behind the
                                                ' amount.
                                                .Item("04").Cap1 = Cts
                                                .Item("04").Total = Monto
                                          End If
                                    End If
                                    ' The total is added even when it is 0, which leaves PGR1
                                    ' unchanged in that case.
                                    .Item("PGR1").Total += .Item("04").Total
                                    .Item("04").Exento = 0
                                    .Item("04").Gravado = .Item("04").Total - .Item("04").Exento

                              End With
                        End With
                  End With
            Catch ex As Exception
                  ' Errors, including any raised by the calculation call, are only displayed;
                  ' Total may already be 0 from the reset at that point.
                  MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
            End Try
      End Function
End Class
