' Computes payroll totals for one worker and one period by writing into a keyed collection of
' concepts. It covers net pay for card, cheque or cash workers, exempt sums and how they split, a
' payroll tax base and foreign-currency balances, and it applies captured values to perceptions
' and deductions. Each c_ method takes the worker, the period and the concept collection and
' writes its results into concept Totals instead of returning a value. Errors are caught and shown
' in a message box labelled with the method name. Several totals read others, so call order
' matters: EXEN must be filled before it is split, and concept 61 is set before concept 50.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets CHEQ1 only for workers paid by TARJETA or CHEQUE, compared trimmed and
    ''' case-insensitive; other payment types leave it unchanged. Like every c_ method here, the
    ''' result goes into the collection and the function's return value is not set.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Example: PERC 10000, with concept 51 at 500, 59 at 200, 65 at 300 and REDO
                    ' at 0, gives CHEQ1 = 10000 − 1000 = 9000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cash counterpart of c_CHEQ1_MONEDA_EXTRANJERA_: runs only when TipoPago is EFECTIVO, and
    ''' then sets TOTA to PERC minus DEDU, e.g. 8000 − 1500 = 6500.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim suma As Double = 0
            ' Adds the exempt part of every perception with a nonzero total; concept 49 is added
            ' whatever its type or total.
            For Each Concepto In mCONCEPTOS
                If (Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0) Or Concepto.Clave.Trim = "49" Then
                    suma += Concepto.Exento
                End If
            Next
            ' Overwrites EXEN rather than adding to it, so repeating the call gives the same sum.
            mCONCEPTOS.Item("EXEN").Total = suma
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads EXEN, so it needs c_EXEN_EXENTOS_NOMINA_ to have run first. When FactorSubcidio is
    ''' zero, EXDED and EXNDE keep whatever they already held.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Factor As Double
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Factor = gPARAMS02.FactorSubcidio / 100
                    ' FactorSubcidio is a percentage: with 40 and EXEN at 1000, EXDED is 400 and
                    ' EXNDE is 600, so the two always add back to EXEN.
                    Dim EXDED As Double = .Item("EXEN").Total * Factor
                    Dim EXNDE As Double = .Item("EXEN").Total - EXDED
                    .Item("EXDED").Total = EXDED
                    .Item("EXNDE").Total = EXNDE
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Wraps GENERA_PERCEPCION_GRAVADA_ so that its errors are reported under this method's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '23Nov2006
            mCONCEPTOS.Item("2%SN").Total = 0
            ' All three totals are zeroed first because the loop below only adds to them.
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            Dim Concepto As CLS_CONCEPTO
            Dim vConceptoAComparar As String
            For Each Concepto In mCONCEPTOS
                ' Wrapping the key in commas makes it match a whole entry of the comma-separated
                ' lists, so key 5 does not match inside 51.
                vConceptoAComparar = "," & Concepto.Clave.Trim & ","
                '--2% S/Nomina-------------------------------------------------------------------------------
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), vConceptoAComparar) And Concepto.TipoConcepto.Trim = "P" And Concepto.Total <> 0 And Concepto.Totaliza Then
                    With mCONCEPTOS.Item("2%SN")
                        .Total += Concepto.Total * gPARAMS02._2PorcientoSobreNomina
                    End With
                    With mCONCEPTOS.Item("B2%N")
                        .Total += Concepto.Total
                    End With
                End If
                '--IETU--------------------------------------------------------------------------------------
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", vConceptoAComparar) <> 0 Then
                    With mCONCEPTOS.Item("BIETU")
                        .Total += Concepto.Total
                    End With
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Copies incapacity and absence days into DINCAP and DAUS, then zeroes the pay total for the
    ''' worker's payment route: CHEQ for TARJETA or CHEQUE, TOTA for anything else.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            '---9-Junio-2010
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim mysaldo As Double = .Item("50").Total 'saldo anterior
                    ' Nothing is computed unless at least one capture of 01A is nonzero; the first
                    ' nonzero value in the order Cap1, Cap2, Cap3 is used.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        Dim tc As Double
                        If .Item("01A").Cap1 <> 0 Then
                            ' Cap1 is in foreign currency. With Cap1 100 and TipoCambio 20, the
                            ' total is 2000 and tc is 1000. Cap2 and Cap3 are taken as already converted.
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            tc = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            tc = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            tc = .Item("01A").Total / 2
                        End If
                        ' A captured 61 is used as given; otherwise it is derived from tc below.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' Example: a 01A total of 2000 gives tc 1000; with 65A at 150, 61
                            ' becomes 850. The value is saved back as Cap1 and marked captured,
                            ' and InsertIncidencia is passed the worker's Clave.
                            .Item("61").Total = tc - .Item("65A").Total 'alcance en moneda nacional
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' Concept 50 is worked out after 61 because its fallback reads 61's total.
                        ' Cap2 and Cap3 are used without marking the concept captured.
                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 already holds the balance net of CHEQ, so it is used as it is.
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' Continuing the example, 61 at 850 and CHEQ at 600 give concept 50 a
                            ' value of 250.
                            .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total 'alcance en moneda nacional
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Concepto As CLS_CONCEPTO
            ' Matches each key against ConceptosIETU as a plain substring, without the comma
            ' wrapping used in c_DOS_POR_CIENTO_SN_.
            For Each Concepto In mCONCEPTOS
                Dim EsDeducibleIETU As Boolean = InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) <> 0
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------------------
    '--Aplica Omision o Manual 2006/11/13
    '----------------------------------------------------------------------
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO
            ' Only perceptions whose total is still zero are touched, so totals already computed
            ' are kept.
            For Each Concepto In mCONCEPTOS
                If Concepto.TipoConcepto.Trim.ToUpper = "P" And Concepto.Total = 0 Then
                    ' A captured perception takes its first nonzero capture in the order Cap1,
                    ' Cap2, Cap3; an uncaptured one stays at zero.
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    End If
                    Concepto.Exento = 0
                    ' The whole total counts as taxable only for ClaseCon NORMAL; other classes
                    ' get zero taxable and zero exempt.
                    Concepto.Gravado = IIf(Concepto.ClaseCon = "NORMAL", Concepto.Total, 0)
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds the taxable part, Total minus Exento, to PGR1, PGR2 or PGR3 according to the
            ' code; any other code adds nothing. Because it accumulates, calling it twice for one
            ' concept counts that concept twice. Example: Total 1200 with Exento 200 adds 1000.
            Select Case mCONCEPTO.Reglamento
                Case 80 '"P"
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 '"V"
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 '"O"
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim Concepto As CLS_CONCEPTO
            For Each Concepto In mCONCEPTOS
                ' Unlike fnAplicaPercepciones, every deduction is processed, whatever its current
                ' total.
                If Concepto.TipoConcepto.Trim.ToUpper = "D" Then
                    If Concepto.Capturado Then
                        If Concepto.Cap1 <> 0 Then
                            Concepto.Total = Concepto.Cap1
                        ElseIf Concepto.Cap2 <> 0 Then
                            Concepto.Total = Concepto.Cap2
                        ElseIf Concepto.Cap3 <> 0 Then
                            Concepto.Total = Concepto.Cap3
                        Else
                            Concepto.Total = 0
                        End If
                    Else
                        'Reemplaza saldos, prestamos y abonos.
                        If AplicaSaldos Then
                            If Concepto.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(Concepto, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions are never exempt or taxable, so both parts are reset on every
                    ' pass.
                    Concepto.Exento = 0
                    Concepto.Gravado = 0
                End If
            Next
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

#Region "FUNCIONES"
    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso that has already passed, measured
    ''' against the system clock.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim Fecha1 As DateTime
        Dim Fecha2 As DateTime
        Dim strFecha As String
        ' DiaIngresoLaboral holds the month and MesIngresoLaboral the day. The string is
        ' day/month/year, read in that order whatever the current culture.
        Dim DiaIngresoLaboral As Integer = FechaIngreso.Month
        Dim MesIngresoLaboral As Integer = FechaIngreso.Day

        'Año Actual
        If DiaIngresoLaboral = 2 And MesIngresoLaboral = 29 Then
            If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year) Then
                strFecha = (MesIngresoLaboral - 1).ToString & "/" & DiaIngresoLaboral & "/" & System.DateTime.Now.Year.ToString
            Else
                strFecha = MesIngresoLaboral.ToString & "/" & DiaIngresoLaboral & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            strFecha = MesIngresoLaboral.ToString & "/" & DiaIngresoLaboral & "/" & System.DateTime.Now.Year.ToString
        End If

        ' Example: hired 1 March 2015 and checked on 10 June 2024, strFecha is 1/3/2024, which is
        ' already past, so 1 March 2024 is returned.
        Fecha1 = System.DateTime.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' When the day count from this year's date to now is not positive, that anniversary has
        ' not yet passed, for instance one later in the year. The one a year earlier is then built
        ' the same way, with the same leap-day rule.
        If DateDiff(DateInterval.Day, Fecha1, Date.Now()) > 0 Then
            'Esta Bien
            fnUltimoAniversario = Fecha1
        Else

            'Restar un Año
            If DiaIngresoLaboral = 2 And MesIngresoLaboral = 29 Then
                If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then
                    strFecha = (MesIngresoLaboral - 1).ToString & "/" & DiaIngresoLaboral & "/" & (System.DateTime.Now.Year - 1).ToString
                Else
                    strFecha = MesIngresoLaboral.ToString & "/" & DiaIngresoLaboral & "/" & (System.DateTime.Now.Year - 1).ToString
                End If
            Else
                strFecha = MesIngresoLaboral.ToString & "/" & DiaIngresoLaboral & "/" & (System.DateTime.Now.Year - 1).ToString
            End If

            Fecha2 = System.DateTime.ParseExact(strFecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

            'Esta Fecha es la q le Corresponde;
            fnUltimoAniversario = Fecha2
        End If
    End Function
#End Region
End Class
