' Payroll total calculations for one worker, run over a collection of concepts looked up by key,
' where each c_ function reads and overwrites the Total of particular keyed concepts and sets no
' return value. Several steps depend on earlier ones: the exempt split reads EXEN, which the
' exempt sum writes, and the check and cash totals read PERC, DEDU and deduction totals that must
' already be filled. The fn procedures walk the whole collection, settling perception and
' deduction totals from captured amounts and accumulating taxable amounts by regulation code. A
' date helper finds the most recent hiring anniversary. Each c_ and fn procedure except the date
' helper catches its own exceptions and reports them in a message box labelled with its name,
' leaving any totals written before the failure in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO
Partial Public Class CLS_DRATEREL_514
    Implements I_FORMULARIO
    ''' <summary>
    ''' For card or check payers, CHEQ1 becomes PERC minus the sum of concepts 51, 59, 65 and REDO;
    ''' e.g. PERC 10000 with those four totalling 2500 gives 7500. The payment type is trimmed and
    ''' upper-cased first, so stray spaces or lower case still match, and any other payment type
    ''' leaves CHEQ1 as it was.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
                   UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                    .Item("CHEQ1").Total = .Item("PERC").Total -
                                            (.Item("51").Total +
                                            .Item("59").Total +
                                            .Item("65").Total +
                                            .Item("REDO").Total)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cash payers get TOTA as PERC minus DEDU, so both must be totalled before this runs; other
    ''' payment types leave TOTA untouched.
    ''' </summary>
    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds EXEN as the sum of Exento over perceptions with a nonzero total, plus concept 49
    ''' whatever its type or total.
    ''' </summary>
    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCON As CLS_CONCEPTO
            Dim mEXEN As Double = 0
            For Each mCON In mCONCEPTOS
                If (mCON.TipoConcepto.Trim = "P" And mCON.Total <> 0) Or mCON.Clave.Trim = "49" Then
                    mEXEN += mCON.Exento
                End If
            Next
            ' EXEN is overwritten, not added to, so repeating the call gives the same sum.
            mCONCEPTOS.Item("EXEN").Total = mEXEN
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Splits EXEN by FactorSubcidio: e.g. a factor of 30 and EXEN 1000 give EXDED 300 and EXNDE
    ''' 700, the two summing back to EXEN. With a zero factor neither output is written and both
    ''' keep earlier values, so EXEN must be filled before this runs.
    ''' </summary>
    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Exenta no Deducible
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0.0 Then
                    ' The factor is divided by 100, so it is read as a percentage rather than a
                    ' fraction.
                    Dim Subsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim SubsidioAplicado As Double = .Item("EXEN").Total * (Subsidio)
                    Dim SinSubsidio As Double = .Item("EXEN").Total - SubsidioAplicado
                    .Item("EXDED").Total = SubsidioAplicado
                    .Item("EXNDE").Total = SinSubsidio
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates all work to GENERA_PERCEPCION_GRAVADA_; this wrapper only labels any error with
    ''' its own name.
    ''' </summary>
    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Grava Conceptos para Calculo de ISN
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Barrido sobre conceptos Reglamento Relaciones Colectivas
        'Grava Conceptos para Calculo de ISN
        Try
            ' The three accumulators are zeroed first so each run sums only the current pass;
            ' without this a second run would add onto the previous totals.
            mCONCEPTOS.Item("2%SN").Total = 0.0
            mCONCEPTOS.Item("B2%N").Total = 0.0
            mCONCEPTOS.Item("BIETU").Total = 0.0

            Dim mCON As CLS_CONCEPTO
            Dim mToken As String
            For Each mCON In mCONCEPTOS
                mToken = "," & mCON.Clave.Trim & ","
                ' The list gets a leading comma and loses its spaces, and the token is wrapped as
                ' comma, key, comma, so key 1 cannot match inside 10. The numeric And combines
                ' InStr's position with Booleans that are -1 when true and 0 when false, so the
                ' result is nonzero only when the key is listed and the concept is a perception
                ' with a nonzero total that totalises; e.g. list "1, 2,3" becomes ",1,2,3" and
                ' ",2," is found at position 3.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), mToken) And (mCON.TipoConcepto.Trim = "P") And (mCON.Total <> 0) And (mCON.Totaliza)) <> 0 Then
                    ' The rate is multiplied in directly, not divided by 100 as FactorSubcidio is;
                    ' e.g. a total of 5000 at a rate of 0.03 adds 150 to 2%SN while the whole 5000
                    ' goes to the base B2%N.
                    mCONCEPTOS.Item("2%SN").Total += (mCON.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += mCON.Total
                End If
                ' Here the list is wrapped in commas on both sides, so a listed key is matched
                ' whole wherever it sits; any concept type counts, including zero totals.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCON.Clave.Trim & ",") <> 0 Then
                    mCONCEPTOS.Item("BIETU").Total += mCON.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Records the incapacity and absence day counts as totals and zeroes the net pay concept that
    ''' matches the payment type: CHEQ for card or check, TOTA for any other type.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0.0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0.0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works only when 01A has a captured amount. The first nonzero capture wins: Cap1 is converted
    ''' with the exchange rate TipoCambio while Cap2 and Cap3 are taken as they are, and half the
    ''' resulting total becomes the base salary; e.g. Cap1 1000 at a rate of 20 gives 01A 20000 and
    ''' a base of 10000.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lDiasMes As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            Dim mProduccion As Double = mCON.Item("50").Total

            Dim SueldoBase As Double

            ' The outer test guarantees one of the three branches below sets SueldoBase before
            ' concept 61 can use it.
            If ((mCON.Item("01A").Cap1 <> 0) Or
               (mCON.Item("01A").Cap2 <> 0) Or
               (mCON.Item("01A").Cap3 <> 0)) Then   ' si no hay captura de sueldo no se hace nada

                If mCON.Item("01A").Cap1 <> 0 Then
                    mCON.Item("01A").Total = mCON.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    SueldoBase = mCON.Item("01A").Total / 2
                ElseIf mCON.Item("01A").Cap2 <> 0 Then
                    mCON.Item("01A").Total = mCON.Item("01A").Cap2
                    SueldoBase = mCON.Item("01A").Total / 2
                ElseIf mCON.Item("01A").Cap3 <> 0 Then
                    mCON.Item("01A").Total = mCON.Item("01A").Cap3
                    SueldoBase = mCON.Item("01A").Total / 2
                End If

                'Averigua si hay captura directa de Sueldo fiscal
                If mCON.Item("61").Cap1 <> 0 Then
                    mCON.Item("61").Total = mCON.Item("61").Cap1
                ElseIf mCON.Item("61").Cap2 <> 0 Then
                    mCON.Item("61").Total = mCON.Item("61").Cap2
                ElseIf mCON.Item("61").Cap3 <> 0 Then
                    mCON.Item("61").Total = mCON.Item("61").Cap3
                Else ' No hay captura y  se calcula el  sueldo 
                    ' Without a capture, 61 is the base less 65A and is written back as a Cap1
                    ' capture with an incidence for the worker, so later passes treat it as
                    ' captured; e.g. base 10000 and 65A 500 give 9500.
                    mCON.Item("61").Total = SueldoBase - mCON.Item("65A").Total
                    mCON.Item("61").Cap1 = mCON.Item("61").Total
                    mCON.Item("61").Capturado = True
                    mCON.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If mCON.Item("50").Cap1 <> 0 Then
                    ' The CHEQ total is subtracted from the stored Cap1 itself, which is then
                    ' marked captured and recorded as an incidence for the worker.
                    mCON.Item("50").Cap1 = mCON.Item("50").Cap1 - mCON.Item("CHEQ").Total
                    mCON.Item("50").Total = mCON.Item("50").Cap1
                    mCON.Item("50").Capturado = True
                    mCON.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf mCON.Item("50").Cap2 <> 0 Then
                    mCON.Item("50").Total = mCON.Item("50").Cap2
                ElseIf mCON.Item("50").Cap3 <> 0 Then
                    mCON.Item("50").Total = mCON.Item("50").Cap3
                Else
                    ' With no capture, 50 is 61 less CHEQ and saved as a capture; e.g. 61 at 9500
                    ' and CHEQ at 3000 give 6500.
                    mCON.Item("50").Cap1 = mCON.Item("61").Total - mCON.Item("CHEQ").Total

                    mCON.Item("50").Total = mCON.Item("50").Cap1
                    mCON.Item("50").Capturado = True
                    mCON.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*************************************ojoooooooooo 
            '6 ieps   7 prima vacacional 20 pension 21 prima de antiguedad 
            '22 dest 23 comisiones 24 comis  25 part indiv 
            '26+40+41 pagos accion 34+36 compesacion lab 
            '27 pension 31 pagos 32 pago acciones
            '$GastosSemana 
            'Aguinaldo 
            '39 subsidio pagado
            'bono pago unico unico (id14)
            '************************
            For Each mCON As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCON.Clave.Trim) <> 0 Then
                    'Total Percepciones
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' For perceptions whose total is still zero, a captured concept takes its first nonzero
    ''' capture among Cap1, Cap2 and Cap3, while concepts with a total already computed keep it.
    ''' Each such perception then has Exento reset to zero and is fully taxed in Gravado when its
    ''' ClaseCon is exactly NORMAL; otherwise Gravado is zero.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal Operacion As String)
        Try
            Dim mCON As CLS_CONCEPTO

            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim.ToUpper = "P" And mCON.Total = 0 Then
                    If mCON.Capturado Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0
                        End If
                    End If
                    mCON.Exento = 0.0
                    mCON.Gravado = IIf(mCON.ClaseCon = "NORMAL", mCON.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part, total minus exempt, of one concept to PGR1, PGR2 or PGR3 when its
    ''' Reglamento is 80, 86 or 79; e.g. total 1000 with 300 exempt adds 700. Any other code adds
    ''' nothing, and since it accumulates, calling it twice for one concept counts it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mREG As Integer = mCONCEPTO.Reglamento

            Select Case mREG
                Case 80
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike perceptions, a captured deduction always takes its capture, overwriting any computed
    ''' total, and falls to zero when all three captures are zero. An uncaptured deduction goes to
    ''' fnCALCULaSALDoCONCEPTo only when AplicaSaldos is true and the concept keeps a balance;
    ''' otherwise its total stays as it was. Every deduction ends with Exento and Gravado at zero.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal AplicaSaldos As Boolean,
                                    ByVal Operacion As String)
        Try
            Dim mCON As CLS_CONCEPTO

            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCON.Capturado Then
                        If mCON.Cap1 <> 0 Then
                            mCON.Total = mCON.Cap1
                        ElseIf mCON.Cap2 <> 0 Then
                            mCON.Total = mCON.Cap2
                        ElseIf mCON.Cap3 <> 0 Then
                            mCON.Total = mCON.Cap3
                        Else
                            mCON.Total = 0
                        End If
                    Else
                        If AplicaSaldos AndAlso mCON.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCON, mSALDOS, Operacion)
                        End If
                    End If
                    mCON.Exento = 0.0
                    mCON.Gravado = 0.0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent hiring anniversary before today, built from the hiring day and month
    ''' in the current year or, failing that, in the previous year.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaCom As Date
        Dim FechaConcepto As String
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        Dim AnualidadDate As Date


        ' A February 29 hire becomes February 28 in a non-leap year, since the 29th would not
        ' parse there.
        If Mes = 2 And Dia = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                FechaConcepto = (Dia - 1) & "/" & Mes & "/" & Date.Now.Year.ToString
            Else
                FechaConcepto = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
            End If
        Else
            FechaConcepto = Dia & "/" & Mes & "/" & Date.Now.Year.ToString
        End If

        ' The d/M/yyyy text is parsed with that exact pattern, whatever the current culture.
        AnualidadDate = DateTime.ParseExact(FechaConcepto, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' This year's anniversary is taken only when it lies at least one whole day back; on the
        ' anniversary day itself the difference is zero, so last year's date is returned.
        If CInt(DateDiff(DateInterval.Day, AnualidadDate, Date.Now)) > 0 Then
            FechaCom = AnualidadDate
        Else
            ' The previous year gets the same leap-year adjustment for a February 29 hire.
            If Mes = 2 And Dia = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    FechaConcepto = (Dia - 1) & "/" & Mes & "/" & (Date.Now.Year - 1).ToString
                Else
                    FechaConcepto = Dia & "/" & Mes & "/" & (Date.Now.Year - 1).ToString
                End If
            Else
                FechaConcepto = Dia & "/" & Mes & "/" & (Date.Now.Year - 1).ToString
            End If
            FechaCom = DateTime.ParseExact(FechaConcepto, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        Return FechaCom
    End Function

End Class
