' Payroll formula routines on CLS_FLAMENCO that read and write the string-keyed totals of one
' worker's concept collection, using the worker's payment type and the global gPARAMS02
' parameters. Captured values are applied first: perceptions and deductions take their first
' nonzero Cap1–Cap3 value. Then the routines derive exempt and taxable totals and route the net,
' perceptions minus deductions, to the card, cheque or cash concept. Some steps read totals that
' others write, so EXEN must exist before it is split, and CHEQ before the foreign-currency
' routine. Every routine catches its own exceptions, shows them in a message box and returns
' nothing, so a failed step leaves earlier writes in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES.FORMULAS
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.PROCESOS

Partial Public Class CLS_FLAMENCO
    Implements I_FORMULARIO

#Region "INGENIERIA"

    ''' <summary>
    ''' Only card or cheque pay is handled: CHEQ1 gets PERC minus the sum of 51, 59, 65 and REDO.
    ''' For example, PERC 8000 with those four totalling 2500 gives 5500. Other payment types leave
    ''' CHEQ1 as it was.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            ' The failure is only displayed. The caller goes on with whatever totals were written
            ' before the exception.
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            ' Only cash pay sets TOTA, to PERC minus DEDU; any other payment type leaves TOTA
            ' unchanged.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                Dim Neto As Double
                Neto = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payment concepts are cleared first, so exactly one holds the net
                ' afterwards. If the payment type matches none of the three, all stay zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' The payment type is trimmed and upper-cased before comparing, so " tarjeta"
                ' still matches. For example, PERC 5000 and DEDU 1200 put 3800 in TARJ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Neto
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim concepto As CLS_CONCEPTO
            Dim exento As Double = 0
            ' Only perception concepts ("P", compared case-sensitively after trimming) with a
            ' nonzero total add their Exento. EXEN is overwritten with the sum, not added to.
            For Each concepto In mCONCEPTOS
                If concepto.TipoConcepto.Trim = "P" And concepto.Total <> 0 Then
                    exento = exento + concepto.Exento
                End If

            Next
            mCONCEPTOS.Item("EXEN").Total = exento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage: 40 becomes 0.4, so EXEN 1000 splits into EXDED
                ' 400 and EXNDE 600. With a factor of zero, both keep their previous totals.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim factorSubsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim exendeducible As Double = .Item("EXEN").Total * factorSubsidio
                    Dim exennededucible As Double = .Item("EXEN").Total - exendeducible

                    .Item("EXDED").Total = exendeducible
                    .Item("EXNDE").Total = exennededucible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim concepto As CLS_CONCEPTO
            Dim Conc As String
            ' The total is reset before accumulating, so calling this twice does not double it.
            mCONCEPTOS.Item("2%SN").Total = 0
            For Each concepto In mCONCEPTOS
                Conc = concepto.Clave.Trim & ","

                ' InStr returns a position, and And with the Booleans treats any nonzero position
                ' as a match. The key must be a whole entry of the list (spaces stripped), and
                ' every key in Conceptos2pSn needs a trailing comma. The rate
                ' multiplies the total: a rate of 0.02 on 1000 adds 20.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Conc) And concepto.TipoConcepto.Trim = "P") _
                    And concepto.Total <> 0 _
                    And concepto.Totaliza _
                    Then mCONCEPTOS.Item("2%SN").Total += concepto.Total * gPARAMS02._2PorcientoSobreNomina
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The worker's incapacity, vacation and absence days are copied into day concepts. The net-pay
    ''' concept for the payment type is zeroed: CHEQ for card or cheque, TOTA for cash or any other
    ''' type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DIAS").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0

            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mPERIODO
                Dim Dias_Del_Mes_Fin As Double = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                Dim IMPHSTO As Double
                With mCONCEPTOS
                    IMPHSTO = .Item("50").Total

                    Dim TOTCOTCTE As Double


                    ' Nothing happens unless 01A has at least one captured value.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 Then

                            ' Cap1 is a foreign-currency amount converted at gPARAMS02.TipoCambio,
                            ' and half the converted total feeds concept 61. For example, Cap1 500
                            ' at rate 20 gives 01A 10000 and TOTCOTCTE 5000.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            TOTCOTCTE = .Item("01A").Total / 2

                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            TOTCOTCTE = .Item("01A").Total / 2
                        End If

                        ' A captured value for 61 wins, in order Cap1, Cap2, Cap3.
                        If .Item("61").Cap1 <> 0 Then ' 05/Agosto/2020
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then ' 09/Feb/2018
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else ' 23/Agosto/2021
                            ' With nothing captured, 61 is half of 01A minus 65A, e.g. 5000 − 300
                            ' = 4700. The result is stored back as Cap1 and marked captured, and
                            ' an incidence is inserted for the worker. On a later run, the Cap1
                            ' branch then picks it up.
                            .Item("61").Total = TOTCOTCTE - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' Concept 61 is settled above because the fallback for 50 below reads its
                        ' total.
                        If .Item("50").Cap1 <> 0 Then ' 05/Agosto/2020
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then ' 09/Feb/2018
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else ' 23/Agosto/2021
                            ' With nothing captured, 50 becomes the total of 61 minus CHEQ, e.g.
                            ' 4700 − 1000 = 3700. Like 61, it is saved as a captured Cap1 with an
                            ' incidence, so CHEQ must already be computed when this runs.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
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


    Public Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim concepto As CLS_CONCEPTO

            For Each concepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, concepto.Clave.Trim) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds this concept's taxable part (Total − Exento) to the taxable-income concept for
            ' its regulation. For example, Total 1200 with Exento 200 adds 1000 to PGR1 for wages.
            ' Other regulation values add nothing. The PGR totals are not reset here, so they grow
            ' with each call.
            Select Case mCONCEPTO.Reglamento
                Case ENUM_REGLAMENTO.SUELDOS
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case ENUM_REGLAMENTO.REGALIAS
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case ENUM_REGLAMENTO.PROMOCION
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                ' Only perceptions (case-insensitive "P") whose total is still zero are touched. A
                ' perception that already has a total keeps its Total, Exento and Gravado.
                If concepto.TipoConcepto.Trim.ToUpper = "P" And concepto.Total = 0 Then
                    ' A captured perception takes its first nonzero capture, Cap1 before Cap2
                    ' before Cap3. If all are zero, the total stays zero.
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    End If
                    ' Exento is cleared for every perception reaching this point, captured or not.
                    ' Gravado equals the total only for NORMAL class concepts and is zero
                    ' otherwise.
                    concepto.Exento = 0
                    concepto.Gravado = IIf(concepto.ClaseCon = "NORMAL", concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim concepto As CLS_CONCEPTO
            For Each concepto In mCONCEPTOS
                ' Every deduction (case-insensitive "D") is processed, whatever its current total.
                ' A captured deduction's total is replaced by its first nonzero capture, or zero.
                If concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If concepto.Capturado Then
                        If concepto.Cap1 <> 0 Then
                            concepto.Total = concepto.Cap1
                        ElseIf concepto.Cap2 <> 0 Then
                            concepto.Total = concepto.Cap2
                        ElseIf concepto.Cap3 <> 0 Then
                            concepto.Total = concepto.Cap3
                        Else
                            concepto.Total = 0
                        End If
                    ElseIf AplicaSaldos AndAlso concepto.IsManejaSaldo Then
                        MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(concepto, mSALDOS, Operacion)
                    End If
                    ' Deductions carry no exempt or taxable amounts, so both are always zeroed.
                    concepto.Exento = 0
                    concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

End Class
