' Payroll formula routines that read and write a shared collection of concepts keyed by codes such
' as "PERC", "DEDU", "CHEQ", "EXEN" and "50", together with the settings in gPARAMS02. The Sub
' helpers fill each perception and deduction from its captured values. The c_ functions then build
' totals: the deduction sum, the net pay (PERC minus DEDU) routed to card, cheque or cash by the
' worker's TipoPago, the exempt total and its split, and the 2% payroll base. Order matters
' because each step reads totals that earlier steps wrote: DEDU before the net-pay routines, EXEN
' before its split, and CHEQ and 65A before the foreign-currency routine. Each routine catches its
' own exceptions and shows them in a message box instead of passing them to the caller.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CLS_PROCESO
Imports LORVAVEX.ESPIRIT.CLS_NOMINA
Imports System.Data.SqlClient
Imports System.Globalization

Partial Public Class CLS_CRYSTAL_DRANORO_550
    Implements I_FORMULARIO
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Sums into DEDU every deduction concept marked Totaliza. DEDU is reset first, so running
        ' it again recomputes the sum rather than doubling it.
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' The type code is compared trimmed but case-sensitively, so only an upper-case
                ' "D" counts; concepts with Totaliza False are left out of the sum.
                If oCONCEPTO.TipoConcepto.Trim = "D" And oCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += oCONCEPTO.Total
                End If
            Next
        Catch Mex As Exception
            ' Any failure, such as a lookup of a code that is not in the collection, ends the loop
            ' here. Totals added before the failure stay in DEDU.
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay uses the PERC and DEDU totals as they stand, so c_DEDU_DEDUCCIONES_ must
                ' have run first. For example, PERC 8000 and DEDU 1500 give 6500.
                Dim TOT_Liquido As Double = (.Item("PERC").Total) - (.Item("DEDU").Total)
                ' All three payment concepts are cleared before one is set. A worker whose payment
                ' type changed therefore keeps no amount in the old one.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' TipoPago is trimmed and upper-cased, so " tarjeta " matches. Any value other
                ' than the three listed leaves all three totals at zero.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = TOT_Liquido
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = TOT_Liquido
                    Else
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = TOT_Liquido
                        End If
                    End If
                End If
            End With
        Catch Mex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The net is not floored at zero, so a negative net also reaches the payment
                ' concept chosen below.
                Dim mTemp As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' The overdraft record and SGIRO are touched only when there are deductions. With
                ' DEDU at zero, SGIRO keeps whatever value it already had.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, mTemp, mPERIODO.Clave.Trim)
                    ' Example: PERC 1000 and DEDU 1200 give mTemp = -200, so SGIRO = 200, and
                    ' TARJ, CHEQ or TOTA receives -200.
                    If mTemp < 0 Then
                        Dim mSobreGiro As Double = mTemp * -1
                        .Item("SGIRO").Total = mSobreGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mTemp
                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = mTemp
                    Else
                        If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                            .Item("TOTA").Total = mTemp
                        End If
                    End If
                End If
            End With
        Catch Mex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card and cheque payers are handled. For any other payment type, CHEQ1 keeps its
            ' previous total.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' CHEQ1 is the perceptions minus the sum of concepts 51, 59, 65 and REDO. For
                    ' example, PERC 9000 with 51 = 500, 59 = 200, 65 = 300 and REDO = 0 gives
                    ' 8000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch Mex As Exception
            MessageBox.Show("c_CHEQ1_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only cash payers are set here, without first zeroing TOTA, so other payers keep any
            ' TOTA value already present.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch Mex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oCONCEPTO As CLS_CONCEPTO
        Try
            ' The sum is built in a local variable and written to EXEN once at the end. A failure
            ' partway through therefore leaves EXEN unchanged.
            Dim mTotalExentoNomina As Double = 0
            For Each oCONCEPTO In mCONCEPTOS
                ' A perception counts only when its total is nonzero. Concept "49" counts whatever
                ' its type or total.
                If (oCONCEPTO.TipoConcepto.Trim = "P" And oCONCEPTO.Total <> 0) Or oCONCEPTO.Clave.Trim = "49" Then
                    mTotalExentoNomina += oCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = mTotalExentoNomina
        Catch Mex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A zero FactorSubcidio skips the split entirely, so EXDED and EXNDE keep their
                ' previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' FactorSubcidio is a percentage. For example, 30 gives 0.3, so an EXEN of
                    ' 1000 splits into EXDED 300 and EXNDE 700, and the two always add back to
                    ' EXEN.
                    Dim mPorc As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mTotalExenNominaDED As Double = .Item("EXEN").Total * mPorc
                    Dim mTotalExenNominaNDE As Double = .Item("EXEN").Total - mTotalExenNominaDED
                    .Item("EXDED").Total = mTotalExenNominaDED
                    .Item("EXNDE").Total = mTotalExenNominaNDE
                End If
            End With
        Catch Mex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All of the work is delegated; this wrapper only adds the message-box handling under
            ' its own name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch Mex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConcepto As CLS_CONCEPTO
        Try
            ' The three accumulators are reset because the loop below only adds to them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each oConcepto In mCONCEPTOS
                ' The trailing comma stops a key from matching the start of a longer one: "5,"
                ' is not found inside "50,". The leading comma put before the key and the list
                ' (spaces removed) stops it matching the end of one: ",5," is not in ",15,".
                Dim cString As String = oConcepto.Clave.Trim + ","
                ' InStr returns a position, and And with Booleans (True is -1) keeps that position
                ' only when every condition holds; any False makes the result 0. For example, 4
                ' And -1 And -1 And -1 gives 4.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & cString) And oConcepto.TipoConcepto.Trim = "P" And oConcepto.Total <> 0 And oConcepto.Totaliza) <> 0 Then
                    ' _2PorcientoSobreNomina is used as a direct multiplier, not divided by 100.
                    ' For example, a rate of 0.02 on a total of 5000 adds 100 to 2%SN and 5000 to
                    ' the base B2%N.
                    mCONCEPTOS("2%SN").Total += (oConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += oConcepto.Total
                End If
                ' Whole-key test against the comma-separated list, spaces ignored, with no
                ' type or Totaliza filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & oConcepto.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS("BIETU").Total += oConcepto.Total
                End If
            Next
        Catch Mex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The incapacity and absence day counts are copied as concept totals so later formulas
            ' can read them like any other concept.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Only one payment concept is cleared: CHEQ for card or cheque payers, and TOTA for
            ' every other type, including a blank one. TARJ is left as it is.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch Mex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DIAS_MES As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim DIAS_CUCI As Double = .Item("50").Total
                    Dim PAGADOS As Double
                    ' Nothing is computed unless 01A has at least one nonzero capture. The first
                    ' nonzero capture wins, in the order Cap1, Cap2, Cap3.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        If .Item("01A").Cap1 <> 0 Then
                            ' Only Cap1 is converted with gPARAMS02.TipoCambio; Cap2 and Cap3 are
                            ' taken as amounts already in local currency. PAGADOS is always half
                            ' of the resulting 01A total.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            PAGADOS = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            PAGADOS = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            PAGADOS = .Item("01A").Total / 2
                        End If

                        ' A captured value for 61 is kept as is. Otherwise 61 is derived from
                        ' PAGADOS and saved back as a Cap1 capture with an incidence for the
                        ' worker.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' Example: Cap1 100 at TipoCambio 20 gives 01A = 2000 and PAGADOS
                            ' = 1000. With 65A = 300, 61 = 700.
                            .Item("61").Total = PAGADOS - .Item("65A").Total
                            ' Storing the derived value in Cap1 and marking it Capturado makes
                            ' later passes take the first branch and keep this amount instead of
                            ' recomputing it.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        ' Concept 50 depends on CHEQ, so the net-pay routine must run before this
                        ' one. When 50 already has a Cap1, CHEQ is subtracted from that capture
                        ' and the result is recorded again as an incidence.
                        If .Item("50").Cap1 <> 0 Then
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' Example: with 61 = 700 and CHEQ = 250, the derived 50 is 450, saved
                            ' as Cap1 with an incidence.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With
        Catch Mex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Entradas:
    '.........
    'CLS_COLLECTION_CONCEPTOS
    'CLS_PERIODO
    'CLS_TRABAJADOR
    '=========================================================================================================
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oConcepto As CLS_CONCEPTO
        Try
            For Each oConcepto In mCONCEPTOS
                If (InStr(gPARAMS02.ConceptosIETU, oConcepto.Clave.Trim)) <> 0 Then

                End If
            Next
        Catch Mex As Exception
            MessageBox.Show("c_IETU() : " & Mex.Message)
        End Try
    End Function
    '=========================================================================================================
    ' Parametros de Entrada :
    ' CLS_COLLECTION_CONCEPTOS
    '=========================================================================================================
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mConcepto As CLS_CONCEPTO
        Try
            For Each mConcepto In mCONCEPTOS
                ' Only perceptions whose total is still zero are filled here. A total already set
                ' by a formula is left unchanged, along with its Exento and Gravado.
                If mConcepto.TipoConcepto.Trim.ToUpper = "P" And mConcepto.Total = 0 Then
                    ' A captured perception takes its first nonzero capture (Cap1, then Cap2, then
                    ' Cap3), or 0 if all three are zero. A perception that is not captured keeps
                    ' its total of 0.
                    If mConcepto.Capturado = True Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    End If
                    ' Exento is reset to 0, so any exemption must be applied by a later step.
                    mConcepto.Exento = 0
                    ' Only the "NORMAL" class is taxable here, with its whole total as Gravado.
                    ' Any other class gets Gravado 0.
                    mConcepto.Gravado = IIf(mConcepto.ClaseCon = "NORMAL", mConcepto.Total, 0)
                End If
            Next
        Catch Mex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & Mex.Message)
        End Try
    End Sub
    '=========================================================================================================
    ' Parametros de Entrada :
    ' CLS_COLLECTION_CONCEPTOS
    '=========================================================================================================
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part (Total minus Exento) is added to PGR1, PGR2 or PGR3 according to
            ' Reglamento 80, 86 or 79; any other value adds nothing. These totals only accumulate,
            ' so the caller must reset them before a pass. For example, Total 1000 with Exento 400
            ' adds 600.
            Select Case mCONCEPTO.Reglamento
                Case 80 : mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 : mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 : mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch Mex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & Mex.Message)
        End Try
    End Sub
    '=========================================================================================================
    '=========================================================================================================
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mConcepto As CLS_CONCEPTO
        Try
            For Each mConcepto In mCONCEPTOS
                ' Unlike the perception pass, every deduction is processed whatever its current
                ' total, so captures overwrite a total that is already set.
                If mConcepto.TipoConcepto.Trim.ToUpper = "D" Then
                    ' A captured deduction takes its first nonzero capture, or 0 if all three are
                    ' zero. Only deductions that are not captured can reach the balance
                    ' calculation.
                    If mConcepto.Capturado = True Then
                        If mConcepto.Cap1 <> 0 Then
                            mConcepto.Total = mConcepto.Cap1
                        ElseIf mConcepto.Cap2 <> 0 Then
                            mConcepto.Total = mConcepto.Cap2
                        ElseIf mConcepto.Cap3 <> 0 Then
                            mConcepto.Total = mConcepto.Cap3
                        Else
                            mConcepto.Total = 0
                        End If
                    Else
                        ' The balance routine runs only when the caller passes AplicaSaldos and
                        ' the concept handles a balance; otherwise the deduction keeps its current
                        ' total.
                        If AplicaSaldos = True Then
                            If mConcepto.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(mConcepto, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions are never exempt or taxable, so both parts are zeroed.
                    mConcepto.Exento = 0
                    mConcepto.Gravado = 0
                End If
            Next
        Catch Mex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & Mex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today, using the current
    ''' year or the one before. For example, for a start date of 15 March with today in June, it
    ''' returns 15 March of this year; with today in January, it returns 15 March of last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim historia_mes As Integer = FechaIngreso.Month
        Dim historia_dia As Integer = FechaIngreso.Day

        Dim estaFecha As String
        ' A 29 February start date falls on 28 February in years that are not leap years, so the
        ' date string can always be parsed.
        If historia_mes = 2 And historia_dia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) Then
                estaFecha = historia_dia & "/" & historia_mes & "/" & Date.Now.Year.ToString
            Else
                estaFecha = (historia_dia - 1) & "/" & historia_mes & "/" & Date.Now.Year.ToString
            End If
        Else
            estaFecha = historia_dia & "/" & historia_mes & "/" & Date.Now.Year.ToString
        End If

        ' The string is built day first and parsed with that same pattern, whatever the
        ' current culture.
        Dim fecha As Date = DateTime.ParseExact(estaFecha, "d/M/yyyy", CultureInfo.InvariantCulture)

        ' When the anniversary falls on today, the day difference is 0, so the previous year's
        ' anniversary is returned instead.
        If DateDiff(DateInterval.Day, fecha, Date.Now) > 0 Then
            Return fecha
        Else
            ' The previous year repeats the same leap-year rule, because that year may differ from
            ' the current one in having a 29 February.
            If historia_mes = 2 And historia_dia = 29 Then
                If Date.IsLeapYear(Date.Now.Year - 1) Then
                    estaFecha = historia_dia & "/" & historia_mes & "/" & (Date.Now.Year - 1).ToString
                Else
                    estaFecha = (historia_dia - 1) & "/" & historia_mes & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                estaFecha = historia_dia & "/" & historia_mes & "/" & (Date.Now.Year - 1).ToString
            End If
            fecha = DateTime.ParseExact(estaFecha, "d/M/yyyy", CultureInfo.InvariantCulture)
            Return fecha
        End If
    End Function
End Class
