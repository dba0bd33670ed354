' Computes payroll totals for one worker and period by reading and writing the Total, capture and
' exempt fields of concepts looked up by key in a shared concept collection. Each c_ function
' takes worker, period and collection, writes into one or more totals and returns no value, so
' results pass between them only through the collection. Several read totals that others write:
' the pay routines need PERC and DEDU, and the exempt split needs EXEN, so those must run first.
' The protected subs settle perception and deduction totals from captured values and route taxable
' amounts into PGR buckets by regulation code. Every routine shows any exception in a message box
' and swallows it, leaving totals as far as they got.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CapaNegocio

Partial Public Class CLS_RENBERO_031
    Implements I_FORMULARIO

    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' DEDU is reset before summing, so repeated calls do not accumulate; it must run
            ' before any routine that reads DEDU to compute net pay.
            mCONCEPTOS.Item("DEDU").Total = 0
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                ' The type must be exactly "D" after trimming, with no case folding, and Totaliza
                ' must be set; deductions with Totaliza off are left out of DEDU.
                If CONCEPTO.TipoConcepto.Trim = "D" And CONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += CONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'NOMINA EN CHEQUE
            With mCONCEPTOS
                ' Net pay is perceptions minus deductions. For example, PERC 5000 and DEDU 1200
                ' give 3800.
                Dim TOTAL As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three pay concepts are cleared first, so only the one matching the payment
                ' type holds the net; a type other than the three below leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' UCase makes the match case-insensitive, so "tarjeta" and "TARJETA" both route
                ' the net to TARJ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim TOTAL As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' SGIRO is touched only when there are deductions; with DEDU at zero it keeps
                ' whatever value it had.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, TOTAL, mPERIODO.Clave.Trim)
                    ' For example, PERC 1000 and DEDU 1300 give TOTAL -300, so SGIRO becomes 300,
                    ' while the pay concept below still receives -300.
                    If TOTAL < 0 Then 'Si la diferencia es negativo genera el sobre giro
                        Dim SOBRE_GIRO As Double = TOTAL * -1
                        .Item("SGIRO").Total = SOBRE_GIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                ' From here on the routing matches c_CHEQ_NOMINA_ELECTRONICA_: clear all three,
                ' then put the net in the one named by the payment type.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = TOTAL
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = TOTAL
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' For any other payment type CHEQ1 is left unchanged, not cleared.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Only concepts 51, 59, 65 and REDO are subtracted from PERC, not the whole
                    ' DEDU total.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'NOMINA EN EFECTIVO
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'EXENTOS DE LA NOMINA
            Dim CONCEPTO As CLS_CONCEPTO
            Dim EXENTOS As Double = 0
            For Each CONCEPTO In mCONCEPTOS
                ' Concept 49 counts whatever its type or total; perceptions count only with a
                ' nonzero total. EXEN is overwritten, not added to.
                If (CONCEPTO.TipoConcepto.Trim = "P" And CONCEPTO.Total <> 0) Or CONCEPTO.Clave.Trim = "49" Then
                    EXENTOS += CONCEPTO.Exento
                End If
            Next
            mCONCEPTOS.Item("EXEN").Total = EXENTOS
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The numeric factor is tested as a Boolean, so any nonzero value passes; at zero,
                ' EXDED and EXNDE keep their previous values.
                If gPARAMS02.FactorSubcidio Then
                    Dim PorSub As Double = (gPARAMS02.FactorSubcidio / 100)
                    ' EXEN is split by the percentage. For example, EXEN 1000 and a factor of 30
                    ' give EXDED 300 and EXNDE 700.
                    Dim ExDed As Double = .Item("EXEN").Total * PorSub
                    Dim ExNDe As Double = .Item("EXEN").Total - ExDed
                    .Item("EXDED").Total = ExDed
                    .Item("EXNDE").Total = ExNDe
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PGR1 PERCEPCION GRAVADA, PGR2 IMPUESTO SOBRE NOMINA GLOBAL, PGR3 PERCEPCIONES IMPUESTO SOBRE NOMINA
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'CONCEPTOS GRAVABLES PARA EL IMPUESTO SOBRE NOMINA
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            Dim CONCEPTO As CLS_CONCEPTO
            Dim CLAVE As String
            For Each CONCEPTO In mCONCEPTOS
                CLAVE = CONCEPTO.Clave.Trim & ","
                ' Keys are matched whole, spaces aside, so every key in Conceptos2pSn needs a
                ' comma after it, including the last. And works on the InStr position because True
                ' converts to -1, so any nonzero position stays nonzero.
                If (InStr("," & gPARAMS02.Conceptos2pSn.Replace(" ", ""), "," & CLAVE) _
                  And CONCEPTO.TipoConcepto.Trim = "P" _
                  And CONCEPTO.Total <> 0 _
                  And CONCEPTO.Totaliza) Then
                    ' The amount added is the concept total times the configured rate. For
                    ' example, a 1000 total and a rate of 0.02 add 20, while B2%N collects the
                    ' untaxed base of 1000.
                    mCONCEPTOS.Item("2%SN").Total += (CONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += CONCEPTO.Total
                End If
                ' BIETU matches the whole key with no type, total or Totaliza filter.
                If (InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & CLAVE)) Then
                    mCONCEPTOS.Item("BIETU").Total = mCONCEPTOS.Item("BIETU").Total + CONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Incapacity and absence days are copied from the worker as totals.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            'VERIFICA EL TIPO DE PAGO DEL TRABAJADOR PARA ACUMULAR: NOMINA EN EFECTIVO O NOMINA EN CHEQUE
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim DiasCorresp As Double = System.DateTime.DaysInMonth(
                Year(.FechaInicial),
                Month(.FechaInicial)
                )
                With mCONCEPTOS
                    Dim vSUELDO As Double = .Item("50").Total
                    ' Nothing is recalculated unless one of 01A's captures is nonzero.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        'CALCULA SUELDOS NORMAL Y SUELDOS MEDIO TIEMPO, SUELDO TIEMPO EXTRA
                        'OBTIENE SUELDO DIARIO Y LO DIVIDE ENTRE 2 PARA OBTENER EL SUELDO POR PERIODO, ESTO PARA LA LINEA 61
                        Dim SuelPeriodo As Double
                        If .Item("01A").Cap1 <> 0 Then
                            ' Cap1 is multiplied by the exchange rate, while Cap3 below is taken
                            ' as is. For example, Cap1 100 at rate 20 gives 01A 2000 and
                            ' SuelPeriodo 1000.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio 'B444
                            SuelPeriodo = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            SuelPeriodo = .Item("01A").Total / 2
                        End If
                        ' A value captured for 61 wins over the derived one, with Cap1 checked
                        ' first, then Cap2, then Cap3.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' When derived, 61 is half the 01A total minus 65A; for example, 1000
                            ' minus 150 gives 850. It is stored back as Cap1 and marked captured,
                            ' so later calls take the Cap1 branch.
                            .Item("61").Total = SuelPeriodo - (.Item("65A").Total)
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        'SUELDO PAGADO EN DIVISAS EXTRANJERAS
                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 is reduced by CHEQ and written back, so each call subtracts
                            ' CHEQ again from the stored capture.
                            .Item("50").Cap1 = .Item("50").Cap1 - (.Item("CHEQ").Total)
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' When derived, 50 is concept 61 minus CHEQ; for example, 850 minus
                            ' 300 gives 550. It is recorded as a capture the same way as 61.
                            .Item("50").Cap1 = (.Item("61").Total) - (.Item("CHEQ").Total)
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                If Not (InStr(gPARAMS02.ConceptosIETU, CONCEPTO.Clave.Trim) = 0) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                ' Only perceptions (type compared case-insensitively) with a zero total are
                ' touched; those that already have a total keep it along with their exempt and
                ' taxed values.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "P" And CONCEPTO.Total = 0 Then
                    ' A captured concept takes its first nonzero capture in the order Cap1, Cap2,
                    ' Cap3, or zero if none is set.
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    End If
                    ' Exento is always cleared here, and the whole total counts as taxed only for
                    ' concepts of class NORMAL.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = IIf(CONCEPTO.ClaseCon = "NORMAL", CONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only codes 80, 86 and 79 add anything; other codes leave the PGR totals alone. The
            ' buckets only accumulate, so they must be reset before a run.
            Select Case mCONCEPTO.Reglamento
                Case 80
                    ' The taxed part is total minus exempt. For example, total 1000 and exempt 200
                    ' add 800.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim CONCEPTO As CLS_CONCEPTO
            For Each CONCEPTO In mCONCEPTOS
                ' Every deduction is handled, whatever its current total, unlike perceptions,
                ' which are filtered by a zero total.
                If CONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If CONCEPTO.Capturado Then
                        If CONCEPTO.Cap1 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap1
                        ElseIf CONCEPTO.Cap2 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap2
                        ElseIf CONCEPTO.Cap3 <> 0 Then
                            CONCEPTO.Total = CONCEPTO.Cap3
                        Else
                            CONCEPTO.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions change only when saldos are applied and the
                        ' concept manages a balance; otherwise their total is kept.
                        If AplicaSaldos Then
                            If CONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(CONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxed amounts.
                    CONCEPTO.Exento = 0
                    CONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim vAniversario As DateTime
        Dim StrAniversario As String
        ' AnioCompleto holds the month and diaCompleto the day of hire.
        Dim AnioCompleto As Integer = FechaIngreso.Month
        Dim diaCompleto As Integer = FechaIngreso.Day
        ' A 29 February hire uses 28 February in years that are not leap years, so the built date
        ' exists.
        If AnioCompleto = 2 And diaCompleto = 29 Then ' lo cambio a febrero 28 por q el año no es bisiesto
            If DateTime.IsLeapYear(DateTime.Now.Year) = False Then
                ' The string is built as day/month/year and parsed by Convert.ToDateTime, so the
                ' current culture must read the day first.
                StrAniversario = diaCompleto - 1 & "/" & AnioCompleto & "/" & DateTime.Now.Year.ToString
            Else
                StrAniversario = diaCompleto & "/" & AnioCompleto & "/" & DateTime.Now.Year.ToString
            End If
        Else
            StrAniversario = diaCompleto & "/" & AnioCompleto & "/" & DateTime.Now.Year.ToString
        End If

        vAniversario = Convert.ToDateTime(StrAniversario)
        ' An anniversary that falls today gives a difference of 0 and counts as this year's.
        ' For a hire on 15/03, a call on 14/03 gives last year's 15/03, and a call on 15/03 gives
        ' this year's.
        If (CInt(DateDiff(DateInterval.Day, vAniversario, Date.Now)) >= 0) Then 'El aniversario es presente este año
            Return vAniversario
        Else
            ' When this year's anniversary is still ahead, the same build is repeated for the
            ' previous year, with the same 29 February handling.
            If AnioCompleto = 2 And diaCompleto = 29 Then ' lo cambio a febrero 28 por q el año no es bisiesto
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    StrAniversario = diaCompleto - 1 & "/" & AnioCompleto & "/" & DateTime.Now.Year - 1
                Else
                    StrAniversario = diaCompleto & "/" & AnioCompleto & "/" & DateTime.Now.Year - 1
                End If
            Else
                StrAniversario = diaCompleto & "/" & AnioCompleto & "/" & DateTime.Now.Year - 1
            End If
            vAniversario = Convert.ToDateTime(StrAniversario)
            Return vAniversario
        End If
    End Function

End Class
