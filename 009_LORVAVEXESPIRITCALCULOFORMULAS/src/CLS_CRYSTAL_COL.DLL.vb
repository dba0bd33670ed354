' Payroll formula routines that read and write concept totals in a worker's concept collection,
' looked up by clave. Most routines take the worker, the period and the collection. Each one
' derives one or more totals from other totals already present, so callers must run them in
' dependency order. For example, EXEN must be summed before it is split into EXDED and EXNDE.
' Rates and clave lists come from the shared gPARAMS02 settings. Every routine catches its own
' exceptions and reports them in a message box, so a failure leaves earlier writes in place and
' lets the calculation continue.
Imports LORVAVEX.ESPIRIT.MOD_LICENCIA
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports CLS_VARIABLES_ISPT_IMSS_200
Imports LORVAVEX.ESPIRIT.CALCULO
Imports System.Globalization
Partial Public Class CLS_CRYSTAL_COL
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO
    ''' <summary>
    ''' Returns no value; its only effect is writing CHEQ1.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only card or cheque payments get CHEQ1; the match ignores case and surrounding
            ' spaces.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and REDO, so all five
                    ' must be computed first. Example: PERC 10000 with those four summing to 2500
                    ' gives 7500.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Cash payments get the net amount in TOTA instead of CHEQ1; any other payment type
            ' leaves TOTA untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums the exempt amounts of every perception into EXEN, which c_EXEN_DEDUCIBLE_ then splits.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            Dim vVALOR As Double = 0
            For Each vCONCEPTO In mCONCEPTOS
                With vCONCEPTO
                    ' Perceptions with a zero total add nothing, even if their Exento field holds
                    ' an old value.
                    If .TipoConcepto.Trim = "P" And .Total <> 0 Then
                        vVALOR = vVALOR + .Exento
                    End If
                End With
            Next
            ' The sum overwrites EXEN rather than adding to it, so repeated calls give the same
            ' result.
            mCONCEPTOS.Item("EXEN").Total = vVALOR
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A zero factor skips the split entirely, leaving EXDED and EXNDE with whatever
                ' they held before.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' FactorSubcidio is a percentage. Example: 30 with EXEN 1000 gives EXDED 300
                    ' and EXNDE 700.
                    Dim vFACTOR As Double = gPARAMS02.FactorSubcidio / 100
                    Dim vDEDUCIBLE As Double = .Item("EXEN").Total * vFACTOR
                    Dim vEXENTO As Double = .Item("EXEN").Total - vDEDUCIBLE
                    .Item("EXDED").Total = vDEDUCIBLE
                    .Item("EXNDE").Total = vEXENTO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All of the work is done by GENERA_PERCEPCION_GRAVADA_; this wrapper only adds the
            ' error message.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The three accumulators are zeroed first so that a recalculation does not add onto
            ' the previous run.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            Dim vCONCEPTO As CLS_CONCEPTO
            For Each vCONCEPTO In mCONCEPTOS
                With vCONCEPTO
                    ' Commas around the clave match whole comma-terminated claves of
                    ' Conceptos2pSn, its spaces left out.
                    Dim vCLAVE As String = .Clave.Trim & ","
                    ' A concept counts only if it is listed, is a perception, has a nonzero total
                    ' and has Totaliza set.
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & vCLAVE) <> 0) And .TipoConcepto.Trim = "P" And .Total <> 0 And .Totaliza Then
                        ' The rate is multiplied in as stored, not divided by 100. Example: a
                        ' total of 5000 with a rate of 0.02 adds 100 to 2%SN and 5000 to B2%N.
                        mCONCEPTOS.Item("2%SN").Total += .Total * gPARAMS02._2PorcientoSobreNomina
                        mCONCEPTOS.Item("B2%N").Total += +.Total
                    End If
                    ' The IETU list is wrapped in commas on both sides, so only exact claves
                    ' match. Any concept type or sign is added to BIETU.
                    If InStr("," & gPARAMS02.ConceptosIETU.Replace(" ", "") & ",", "," & .Clave.Trim & ",") <> 0 Then
                        mCONCEPTOS.Item("BIETU").Total += .Total
                    End If
                End With
            Next


        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The incapacity and absence day counts are copied from the worker into their
                ' concepts so they can be reported even though pay is not calculated.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                ' Only the net-pay concept for the worker's payment type is cleared: CHEQ for card
                ' or cheque, TOTA for every other type.
                If UCase(Trim(mTRABAJADOR.TipoPago)) = "TARJETA" Or UCase(Trim(mTRABAJADOR.TipoPago)) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mDIVISAS As Double
            With mPERIODO
                Dim vDIAS_EN_MES As Double = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With
            With mCONCEPTOS
                Dim vCHEQ As Double = .Item("50").Total
                ' Nothing happens unless at least one capture of 01A is nonzero.
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    ' Cap1 is an amount in foreign currency, converted with TipoCambio. Cap3 is
                    ' taken as already converted. Half of the result becomes mDIVISAS. Example:
                    ' Cap1 100 at a rate of 20 gives a total of 2000 and mDIVISAS 1000. If neither
                    ' Cap1 nor Cap3 is set, mDIVISAS stays 0.
                    If .Item("01A").Cap1 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        mDIVISAS = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        mDIVISAS = .Item("01A").Total / 2
                    End If

                    ' A manual capture on 61 takes priority in the order Cap1, Cap2, Cap3.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        ' Without a capture, 61 is mDIVISAS minus 65A. Example: 1000 minus 150
                        ' gives 850. The value is saved as Cap1 and marked captured, so a later
                        ' run takes the Cap1 branch and keeps it.
                        .Item("61").Total = CDbl(mDIVISAS - .Item("65A").Total)
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' Concept 50 depends on CHEQ and, in the last branch, on 61. This block must
                    ' therefore stay after the one for 61.
                    If .Item("50").Cap1 <> 0 Then
                        ' A captured Cap1 is reduced by CHEQ, and the reduced amount replaces Cap1
                        ' and becomes the total.
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' Without a capture, 50 is 61 minus CHEQ. Example: 850 minus 300 gives
                        ' 550. It is stored as a captured incidence for the worker's clave.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            For Each vCONCEPTO In mCONCEPTOS
                With vCONCEPTO
                    If InStr(gPARAMS02.ConceptosIETU, .Clave.Trim) <> 0 Then
                    End If
                End With
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            For Each vCONCEPTO In mCONCEPTOS
                With vCONCEPTO
                    ' Only perceptions whose total is still zero are filled in, so totals set
                    ' earlier by formulas are kept.
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0 Then
                        ' A captured perception takes its first nonzero capture in the order Cap1,
                        ' Cap2, Cap3, or 0 if none is set. Uncaptured ones keep their zero total.
                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                        .Exento = 0
                        ' Only class NORMAL counts as fully taxable at this stage; every other
                        ' class starts with zero taxable, and exempt is always reset.
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTO
                ' The Reglamento code picks which taxable accumulator receives the concept's
                ' taxable part. Codes 80, 86 and 79 feed PGR1, PGR2 and PGR3; any other code adds
                ' nothing.
                Select Case .Reglamento
                    Case 80
                        With mCONCEPTOS

                            ' The amount is added, not assigned. Example: a total of 1000 with 400
                            ' exempt adds 600. Calling this twice for one concept counts it twice.
                            .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case 86
                        With mCONCEPTOS

                            .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                    Case 79
                        With mCONCEPTOS

                            .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                        End With
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim vCONCEPTO As CLS_CONCEPTO
            For Each vCONCEPTO In mCONCEPTOS
                With vCONCEPTO
                    ' Unlike perceptions, deductions are processed whatever their current total,
                    ' so a captured deduction is overwritten from its captures on every call.
                    If .TipoConcepto.Trim.ToUpper = "D" Then

                        If .Capturado Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            ElseIf .Cap2 <> 0 Then
                                .Total = .Cap2
                            ElseIf .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        Else
                            ' Uncaptured deductions are changed only when balances are applied and
                            ' the concept keeps a balance. Otherwise their total stays as it was.
                            If AplicaSaldos Then
                                If .IsManejaSaldo Then
                                    fnCALCULaSALDoCONCEPTo(vCONCEPTO, mSALDOS, Operacion)
                                End If
                            End If
                        End If
                        ' Deductions carry no exempt or taxable amount.
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that is already past, measured against
    ''' the current clock.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim FechaIngresoString As String
        Dim DiaIngreso As Integer
        Dim FechaAniversarioAnterior As DateTime
        Dim UltimoAniversario As DateTime
        Dim MesIngreso As Integer
        MesIngreso = FechaIngreso.Month
        DiaIngreso = FechaIngreso.Day

        ' A 29 February hire date becomes 28 February in a non-leap year, because that date does
        ' not exist in that year.
        If MesIngreso = 2 And DiaIngreso = 29 Then
            If Not (DateTime.IsLeapYear(DateTime.Now.Year)) Then
                FechaIngresoString = (DiaIngreso - 1) & "/" & MesIngreso & "/" & DateTime.Now.Year.ToString()
            Else
                FechaIngresoString = DiaIngreso & "/" & MesIngreso & "/" & DateTime.Now.Year.ToString()
            End If
        Else
            FechaIngresoString = DiaIngreso & "/" & MesIngreso & "/" & DateTime.Now.Year.ToString()
        End If

        ' The string is built as day/month/year and is parsed with that same pattern.
        FechaAniversarioAnterior = DateTime.ParseExact(FechaIngresoString, "d/M/yyyy", CultureInfo.InvariantCulture)

        ' A positive whole-day difference means this year's anniversary has passed, so it is the
        ' answer. Example: hired 15 August and run in March gives last year's 15 August.
        If CInt(DateDiff(DateInterval.Day, FechaAniversarioAnterior, DateTime.Now)) > 0 Then
            UltimoAniversario = FechaAniversarioAnterior
        Else
            ' The same 29 February adjustment is applied, this time checked against the previous
            ' year.
            If MesIngreso = 2 And DiaIngreso = 29 Then
                If Not (DateTime.IsLeapYear(DateTime.Now.Year - 1)) Then
                    FechaIngresoString = (DiaIngreso - 1) & "/" & MesIngreso & "/" & (DateTime.Now.Year - 1).ToString()
                Else
                    FechaIngresoString = DiaIngreso & "/" & MesIngreso & "/" & (DateTime.Now.Year - 1).ToString()
                End If
            Else
                FechaIngresoString = DiaIngreso & "/" & MesIngreso & "/" & (DateTime.Now.Year - 1).ToString()
            End If

            UltimoAniversario = DateTime.ParseExact(FechaIngresoString, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If
        Return UltimoAniversario
    End Function
End Class
