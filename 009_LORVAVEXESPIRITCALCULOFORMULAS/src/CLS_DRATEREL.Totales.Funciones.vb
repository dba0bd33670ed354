' Payroll formulas for one worker that read and write totals in a concept collection keyed by
' strings such as "PERC", "EXEN" or "50", with the worker's payment type, the period and the
' shared settings object gPARAMS02 as inputs. Most methods take the same worker, period and
' collection and write their result back into a named concept rather than returning it, so later
' formulas read totals that earlier ones left behind. c_EXEN_DEDUCIBLE_ reads the EXEN total that
' c_EXEN_EXENTOS_NOMINA_ writes, and within the foreign currency formula concept 61 is settled
' before 50, which is built from it. Every method catches its own exceptions and shows them in a
' message box, so a missing key stops only that formula, keeping whatever it had already written.
#Region "Option"
Option Strict Off
Option Explicit On
#End Region

#Region "Imports"
Imports System
Imports System.Windows.Forms
#End Region

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

#Region "CHEQUES"
    ''' <summary>
    ''' The result is written to CHEQ1 only for card or cheque pay. Other payment types leave CHEQ1
    ''' as it was. The function has no return type and never assigns one, so it returns Nothing.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Net for card or cheque is perceptions less concepts 51, 59, 65 and REDO:
                    ' PERC 5000 with 51 = 400, 59 = 100, 65 = 250 and REDO = 50 gives 4200.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "TOTA"
    ''' <summary>
    ''' Cash counterpart of the cheque formula, written to TOTA only when the trimmed, upper-cased
    ''' payment type is EFECTIVO.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Exento"
    ''' <summary>
    ''' Exempt total for the payroll, written to EXEN, which c_EXEN_DEDUCIBLE_ later splits.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objConcepto As CLS_CONCEPTO
            Dim dblExento As Double = 0
            For Each objConcepto In mCONCEPTOS
                With objConcepto
                    ' Perceptions count only with a nonzero total, but concept 49 is added
                    ' whatever its type or total. Within the condition, And binds tighter than Or.
                    If (.TipoConcepto.Trim = "P" And .Total <> 0) Or .Clave.Trim = "49" Then
                        dblExento += .Exento
                    End If
                End With
            Next
            ' Assigned rather than added, so running the formula again gives the same EXEN.
            mCONCEPTOS.Item("EXEN").Total = dblExento
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim collC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' With Option Strict Off the numeric factor is read as a Boolean: any nonzero value
            ' enters, and zero leaves EXDED and EXNDE untouched.
            If gPARAMS02.FactorSubcidio Then
                Dim dblFactorSubsidio As Double
                ''FACTOR DE DEDUCIBLE MENSUAL
                dblFactorSubsidio = gPARAMS02.FactorSubcidio / 100.0#
                Dim dblDeducible As Double = collC.Item("EXEN").Total * dblFactorSubsidio
                Dim dblNoDeducible As Double = collC.Item("EXEN").Total - dblDeducible
                collC.Item("EXDED").Total = dblDeducible
                collC.Item("EXNDE").Total = dblNoDeducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "GRAVADO"
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only a wrapper: the work is done by GENERA_PERCEPCION_GRAVADA_, with any exception
            ' shown under this formula's name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "2%SN"
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All three accumulators are zeroed first because the loop adds to them with +=, and a
            ' rerun would otherwise double them.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            Dim objConcepto As CLS_CONCEPTO
            Dim strClaveCon As String
            For Each objConcepto In mCONCEPTOS
                ' The commas around the key mean it matches only a whole entry of the list, spaces
                ' left out. So "5" matches neither "50," nor "15,".
                strClaveCon = "," & objConcepto.Clave.Trim & ","
                ' A concept counts toward the payroll tax only if it is a perception, has a
                ' nonzero total and is marked Totaliza. B2%N keeps the base, and 2%SN keeps the
                ' base times the rate: a total of 1000 at a rate of 0.02 adds 20.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), strClaveCon) And objConcepto.TipoConcepto.Trim = "P" And objConcepto.Total <> 0 And objConcepto.Totaliza Then
                    mCONCEPTOS.Item("2%SN").Total += (objConcepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += objConcepto.Total
                End If
                ' BIETU has no type filter. Any concept whose key is a whole entry of the list
                ' is added, deductions included.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & objConcepto.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += objConcepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "INCAPACIDAD"
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Disability and absence days are copied as plain counts into concept totals, not
            ' money.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Only one pay result is cleared, by the same payment-type test the other formulas
            ' use: CHEQ for card or cheque, TOTA for anything else.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
#End Region

#Region "DIVISAS EXTRANJERAS"
    ''' <summary>
    ''' Foreign currency pay that writes 01A, 61 and 50 only when 01A has at least one captured
    ''' amount; otherwise the concepts are left as they are.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim intNumeroDias As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim dblBaseGrav As Double = .Item("50").Total
                    Dim dblAcum01 As Double
                    Dim dblFactorIns As Double
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        ' Cap1 is taken as a foreign amount and converted: 100 at a rate of 20
                        ' gives 2000, and dblAcum01 gets 1000. Cap2 and Cap3 are used as is.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            dblAcum01 = (.Item("01A").Total / 2)
                        ElseIf .Item("01A").Cap2 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap2
                            dblAcum01 = (.Item("01A").Total / 2)
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            dblAcum01 = (.Item("01A").Total / 2)
                        End If

                        ' A captured amount for 61 takes priority. Only when none exists is 61
                        ' derived as half of 01A less 65A, so 2000 in 01A with 65A = 150 gives
                        ' 850.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            .Item("61").Total = dblAcum01 - .Item("65A").Total
                            ' The derived value is stored back as a capture with an incidence for
                            ' the worker, so it is kept as if entered by hand.
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' Concept 50 depends on 61, so it must come after it: with 61 = 850 and
                        ' CHEQ = 300, the derived Cap1 and total of 50 are 550.
                        If .Item("50").Cap1 <> 0 Then
                            ' When Cap1 already holds a value, CHEQ is taken from it, and the
                            ' result is saved as the new Cap1 and recorded as an incidence. Cap2
                            ' and Cap3 are used as they stand.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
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
#End Region

#Region "IETU"
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim objConcepto As CLS_CONCEPTO
            For Each objConcepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, objConcepto.Clave.Trim) <> 0 Then
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "fnAplicaPercepciones"
    ''' <summary>
    ''' Settles each perception whose total is still zero. The first nonzero of Cap1, Cap2 and Cap3
    ''' is used when the concept is captured. Perceptions that already have a total are skipped.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal Operacion As String)
        Try
            Dim objCon As CLS_CONCEPTO
            For Each objCon In mCONCEPTOS
                With objCon
                    If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0 Then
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
                        ' Every perception that enters here, captured or not, has Exento reset and
                        ' gets Gravado equal to its whole total when its class is NORMAL, and 0
                        ' for any other class.
                        .Exento = 0
                        .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "fnREGLAMENTO_IMPUESTOS"
    ''' <summary>
    ''' Adds the taxable part, total less exempt, of one concept to PGR1, PGR2 or PGR3 for rule 80,
    ''' 86 or 79. Any other rule adds nothing. As it adds, a concept passed twice is counted twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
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
#End Region

#Region "fnAplicaSaldos y Deducciones"
    ''' <summary>
    ''' Deductions are handled like perceptions, but every deduction is settled, whatever its
    ''' current total.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim objCon As CLS_CONCEPTO
            For Each objCon In mCONCEPTOS
                With objCon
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
                            ' Uncaptured deductions reach fnCALCULaSALDoCONCEPTo only when
                            ' balances are to be applied and the concept keeps a balance.
                            ' Otherwise their total is left unchanged.
                            If AplicaSaldos Then
                                If .IsManejaSaldo = True Then
                                    fnCALCULaSALDoCONCEPTo(objCon, mSALDOS, Operacion)
                                End If
                            End If
                        End If
                        ' Deductions never carry exempt or taxable amounts, so both are zeroed for
                        ' each one.
                        .Exento = 0
                        .Gravado = 0
                    End If
                End With
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region

#Region "fnUltimoAniversario"
    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that is strictly before today, using
    ''' the hire day and month in the current year and falling back to the previous year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim FechaCalculada As Date
        Dim FechaBase As Date
        Dim strFechaFecha As String
        Dim Mes, Dia, Year As Integer
        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day
        ' In a year that is not a leap year, a February 29 hire date becomes February 28, since
        ' the 29th cannot be parsed.
        If Mes = 2 And Dia = 29 Then
            If Not Date.IsLeapYear(System.DateTime.Now.Year) Then
                strFechaFecha = (Dia - 1).ToString & "/" & Mes.ToString & "/" & System.DateTime.Now.Year.ToString
            Else
                strFechaFecha = (Dia).ToString & "/" & Mes.ToString & "/" & System.DateTime.Now.Year.ToString
            End If
        Else
            strFechaFecha = (Dia).ToString & "/" & Mes.ToString & "/" & System.DateTime.Now.Year.ToString
        End If
        ' The text is built as day/month/year and converted by Convert.ToDateTime, so the result
        ' depends on the current culture reading that order.
        FechaCalculada = Convert.ToDateTime(strFechaFecha)
        ' DateDiff by day counts day boundaries, so an anniversary falling today gives 0 and the
        ' previous year's date is returned instead.
        If CInt(DateDiff(DateInterval.Day, FechaCalculada, Date.Now)) > 0 Then
            fnUltimoAniversario = FechaCalculada
        Else
            If Mes = 2 And Dia = 29 Then
                If Not Date.IsLeapYear(System.DateTime.Now.Year - 1) Then
                    strFechaFecha = (Dia - 1).ToString & "/" & Mes.ToString & "/" & (System.DateTime.Now.Year - 1).ToString
                Else
                    strFechaFecha = (Dia).ToString & "/" & Mes.ToString & "/" & (System.DateTime.Now.Year - 1).ToString
                End If
            Else
                strFechaFecha = (Dia).ToString & "/" & Mes.ToString & "/" & (System.DateTime.Now.Year - 1).ToString
            End If
            fnUltimoAniversario = Convert.ToDateTime(strFechaFecha)
        End If
    End Function
#End Region

End Class
