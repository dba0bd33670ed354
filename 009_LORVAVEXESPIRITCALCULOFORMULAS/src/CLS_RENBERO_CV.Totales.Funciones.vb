' Payroll totals and net-pay routines that fill the Total fields of a worker's concept collection,
' each keyed by a concept code such as "PERC", "DEDU" or "CHEQ". The routines share no fields of
' their own; they communicate only through the totals in that collection and through the global
' gPARAMS02 settings. Callers must order them, because later routines read totals produced
' earlier: DEDU must be summed before either net-pay routine, and EXEN before the deductible
' split. Each routine catches its own exceptions, shows the message and stops there, so a failing
' step leaves the remaining totals of that step unchanged and the run continues.
Imports LORVAVEX.ESPIRIT.CONFIG
Imports LORVAVEX.ESPIRIT.FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_FORMULAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Data.SqlClient
Imports System.Math
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES
Imports CAPAINTERFAZUSUARIO
Partial Public Class CLS_RENBERO_CV
    Implements I_FORMULARIO


#Region "DEDU Deducciones"
    ''' <summary>
    ''' Declared with no return type and no Return, so callers get Nothing; the result is the DEDU
    ''' total, rebuilt from zero on each call by adding every concept whose trimmed type is exactly
    ''' "D" (case sensitive here) and whose Totaliza flag is set.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CHEQ_NOMINA_ELECTRONICA_"
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is perceptions minus deductions, taken as they stand, so
                ' c_DEDU_DEDUCCIONES_ must already have run. For example, PERC 1000 and DEDU 1200
                ' give Neto -200, which is stored as is with no floor at zero.
                Dim Neto As Double = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TOTA").Total = 0
                mCONCEPTOS("TARJ").Total = 0

                ' The payment type is trimmed and upper-cased before matching, so " tarjeta"
                ' counts. Any other value leaves TARJ, CHEQ and TOTA all at the zero set just
                ' above. Exactly one of them receives the net amount.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    mCONCEPTOS("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mCONCEPTOS("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mCONCEPTOS("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CHEQ_NOMINA_ELECTRONICA_"
    ''' <summary>
    ''' Same routing of net pay as c_CHEQ_NOMINA_ELECTRONICA_, plus overdraft handling whenever
    ''' deductions exist.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Neto As Double = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                ' The overdraft step runs only when DEDU is nonzero. Otherwise CreaSobreGiro is
                ' not called and SGIRO keeps whatever value it already had.
                If mCONCEPTOS("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, _
                                               mPERIODO.SecuenciaActual, _
                                               Neto, _
                                               mPERIODO.Clave.Trim)
                    ' SGIRO holds the shortfall as a positive amount. Neto -200 stores 200, and
                    ' any Neto of zero or more stores 0.
                    If Neto < 0 Then
                        Dim MsobreGiro As Double
                        MsobreGiro = Neto * -1
                        mCONCEPTOS("SGIRO").Total = MsobreGiro
                    Else
                        mCONCEPTOS("SGIRO").Total = 0
                    End If
                End If


                ' The three payment totals are cleared before routing, so a worker whose payment
                ' type matches none of the three ends with all of them at zero.
                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TOTA").Total = 0
                mCONCEPTOS("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    mCONCEPTOS("TARJ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mCONCEPTOS("CHEQ").Total = Neto
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mCONCEPTOS("TOTA").Total = Neto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "CHEQ1 Si es Moneda Extranjera"
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Only for card or cheque payment. CHEQ1 is perceptions minus the fixed codes
                    ' 51, 59, 65 and REDO, not the full DEDU total. For cash or any other payment
                    ' type, CHEQ1 is left untouched.
                    mCONCEPTOS("CHEQ1").Total = mCONCEPTOS("PERC").Total - (mCONCEPTOS("51").Total + mCONCEPTOS("59").Total + mCONCEPTOS("65").Total + mCONCEPTOS("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "TOTA Si Se Paga El Efectivo"
    ''' <summary>
    ''' TOTA is written only for cash payment. Other payment types keep their previous TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "EXEN Percepciones Exentas"
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTotal As Double = 0

            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so a concept counts when it is a nonzero "P" concept,
                ' or whatever its type or total when its key is "49". Only the Exento part is
                ' added, not the Total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or
                    mCONCEPTO.Clave.Trim = "49" Then
                    mTotal += mCONCEPTO.Exento

                End If
            Next

            ' EXEN is replaced, not accumulated, so repeating the call gives the same result.
            mCONCEPTOS("EXEN").Total = mTotal
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Exenciones Deducibles"
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' With a zero factor nothing is written, and EXDED and EXNDE keep their earlier
                ' values. Otherwise the factor is a percentage: a factor of 30 with EXEN 500 gives
                ' EXDED 150 and EXNDE 350, which always add back to EXEN.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim Porcentaje As Double = gPARAMS02.FactorSubcidio / 100
                    Dim ExeDed As Double = .Item("EXEN").Total * Porcentaje
                    Dim ExeNDed As Double = .Item("EXEN").Total - ExeDed
                    .Item("EXDED").Total = ExeDed
                    .Item("EXNDE").Total = ExeNDed
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "PGR1 Percepcion Gravada"
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' All the taxable-perception work is delegated. This wrapper only reports an exception
            ' under its own name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "IMSS 2%  sobre nomimna y suma de percepciones para IETU"

    ''' <summary>
    ''' Cálculo del 2% sobre nómina y suma de percepciones para IETU
    ''' </summary>
    ''' <param name="mTRABAJADOR">Trabajador</param>
    ''' <param name="mPERIODO">Periodo</param>
    ''' <param name="mCONCEPTOS">Conceptos Fiscales</param>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All three accumulators are reset first because the loop only adds to them, and a
            ' repeated call would otherwise double them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                ' The key is searched between commas, so entries in Conceptos2pSn are
                ' expected to be comma terminated. A nonzero InStr position counts as found.
                Dim Buscar As String = "," & mCONCEPTO.Clave.Trim & ","
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), Buscar) _
                And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 _
                And mCONCEPTO.Totaliza = True Then
                    ' The payroll-tax amount is the concept total times the global rate. For
                    ' example, a total of 1000 with a rate of 0.02 adds 20 to 2%SN and 1000 to the
                    ' base B2%N.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' The IETU base matches the whole key between commas, with no type, total
                ' or Totaliza filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") > 0 Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "NO_SE_PAGA_SI_ESTA_INCAPACITADO"
    ''' <summary>
    ''' Despite its name, it does not test any incapacity condition. It copies the worker's
    ''' incapacity and absence days into DINCAP and DAUS and zeroes one payment total.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Incapacidad
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            'Ausentismo
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo


            ' Card and cheque both zero CHEQ, and every other payment type, including cash and
            ' unknown values, zeroes TOTA. TARJ is not touched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
#End Region

#Region "01A Aguinaldo Pagado en Dólares"
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS

                    Dim DiasMes As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                    Dim DiasLaborados As Double = mCONCEPTOS("50").Total
                    Dim IniciaTotal As Double


                    ' Nothing happens unless one of the three captures of 01A is nonzero. Note
                    ' that only Cap1 and Cap3 are handled below: with just Cap2 set, 01A keeps its
                    ' Total and IniciaTotal stays 0.
                    If mCONCEPTOS("01A").Cap1 <> 0 _
                        Or mCONCEPTOS("01A").Cap2 <> 0 _
                        Or mCONCEPTOS("01A").Cap3 <> 0 Then
                        ' Cap1 is an amount in foreign currency converted at the global exchange
                        ' rate, while Cap3 is taken as already converted. For example, Cap1 100 at
                        ' a rate of 20 gives Total 2000 and IniciaTotal 1000.
                        If mCONCEPTOS("01A").Cap1 <> 0 Then
                            mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                            IniciaTotal = mCONCEPTOS("01A").Total / 2
                        ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                            mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                            IniciaTotal = mCONCEPTOS("01A").Total / 2
                        End If


                        ' A captured value for 61 wins in the order Cap1, Cap2, Cap3. Only when
                        ' none is captured is it derived and recorded as a new incidence.
                        If mCONCEPTOS("61").Cap1 <> 0 Then
                            mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                        ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                            mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                        ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                            mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                        Else
                            ' Half of the 01A total minus 65A. Continuing the example with 65A at
                            ' 150, 61 becomes 850, is stored as Cap1 and marked captured so later
                            ' passes take the captured path.
                            mCONCEPTOS("61").Total = IniciaTotal - mCONCEPTOS("65A").Total
                            mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                            mCONCEPTOS("61").Capturado = True
                            mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        ' An existing Cap1 is reduced by CHEQ and written back, so each call
                        ' subtracts CHEQ again from the stored capture.
                        If mCONCEPTOS("50").Cap1 <> 0 Then
                            mCONCEPTOS("50").Cap1 = mCONCEPTOS("50").Cap1 - mCONCEPTOS("CHEQ").Total
                            mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                            mCONCEPTOS("50").Capturado = True
                            mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                            mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                        ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                            mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                        Else

                            ' Derived from 61 minus CHEQ. With 61 at 850 and CHEQ at 300, concept
                            ' 50 becomes 550 and is saved as an incidence for the worker.
                            mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total - mCONCEPTOS("CHEQ").Total
                            mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                            mCONCEPTOS("50").Capturado = True
                            mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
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
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) > 0 Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Aplica Percepciones"
    ''' <summary>
    ''' Applies only to perception concepts whose Total is still zero, so totals already computed
    ''' are never overwritten. The mANUALES, mSALDOS, mTIEMPoEXTRA and Operacion arguments are not
    ''' read here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                             ByVal Operacion As String)
        Try

            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                For Each mCONCEPTO In mCONCEPTOS
                    With mCONCEPTO
                        If .TipoConcepto.Trim.ToUpper = "P" And .Total = 0 Then


                            ' A captured concept takes the first nonzero of Cap1, Cap2, Cap3. One
                            ' that is not captured stays at zero.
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
                            ' The exempt part is reset, and the whole total counts as taxable only
                            ' for class "NORMAL". Any other class ends with both Exento and
                            ' Gravado at zero.
                            .Gravado = IIf(.ClaseCon = "NORMAL", .Total, 0)

                        End If
                    End With
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "Aplica Percepciones"
    ''' <summary>
    ''' Adds a concept's taxable part, Total minus Exento, to one of three taxable buckets chosen by
    ''' its Reglamento code. For example, Total 1000 with Exento 300 adds 700. Any other code adds
    ''' nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TpoRegl As Integer = mCONCEPTO.Reglamento
            With mCONCEPTOS
                Select Case TpoRegl
                    Case 80  'P
                        mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                    Case 86  'V
                        mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento

                    Case 79  'O
                        mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
#End Region


#Region "Aplica Saldos y deducciones Normales"
    ''' <summary>
    ''' Processes every deduction concept, whatever its current total. Captured values take
    ''' precedence over balance handling.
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

            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                For Each mCONCEPTO In mCONCEPTOS
                    With mCONCEPTO
                        If .TipoConcepto.Trim.ToUpper = "D" Then
                            ' First nonzero capture wins. A captured concept with all captures at
                            ' zero is forced to 0, even if it had a total before.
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
                                ' Balance-driven deductions are computed only when the caller asks
                                ' for it and the concept manages a balance. Otherwise a
                                ' non-captured deduction keeps its current Total.
                                If AplicaSaldos Then
                                    If .IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                                End If
                            End If
                            ' Deductions never carry exempt or taxable amounts, so both are
                            ' cleared on every deduction processed.
                            .Exento = 0
                            .Gravado = 0

                        End If
                    End With
                Next

            End With
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today, built from day
    ''' and month text. Convert.ToDateTime reads that text with the current culture, so the
    ''' day-first order depends on it.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime

        Dim MesIng As Integer = FechaIngreso.Month
        Dim DiaIng As Integer = FechaIngreso.Day
        Dim Fecha As String

        ' Verifica que sea un 29 de Febrero y que este año no sea un año bisiesto
        If MesIng = 2 And DiaIng = 29 Then
            ' Someone who joined on 29 February has the anniversary on 28 February in non-leap
            ' years, so the date can always be built.
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                Fecha = DiaIng - 1 & "/" & MesIng & "/" & Date.Now.Year.ToString
            Else
                ' Guarda el último aniversario
                Fecha = DiaIng & "/" & MesIng & "/" & Date.Now.Year.ToString
            End If
        Else
            ' Guarda el último aniversario
            Fecha = DiaIng & "/" & MesIng & "/" & Date.Now.Year.ToString
        End If

        ' The date carries no time part, while Date.Now does.
        Dim FechaAniversario As DateTime = Convert.ToDateTime(Fecha)

        ' Pregunta si el aniversario de este año ya pasó
        If CInt(DateDiff(DateInterval.Day, FechaAniversario, Date.Now)) > 0 Then
            ' DateDiff counts whole days. On the anniversary day itself the difference is 0, so
            ' the previous year's date is returned, not today's.
            Return FechaAniversario
        Else
            If MesIng = 2 And DiaIng = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    ' In string concatenation the subtraction happens first, so Date.Now.Year - 1
                    ' yields the previous year's number. For example, someone who joined on 15
                    ' March, checked on 10 March of a given year, gets 15 March of the year
                    ' before.
                    Fecha = DiaIng - 1 & "/" & MesIng & "/" & Date.Now.Year - 1
                Else
                    ' Guarda el último aniversario
                    Fecha = DiaIng & "/" & MesIng & "/" & Date.Now.Year - 1
                End If
            Else
                ' Guarda el último aniversario
                Fecha = DiaIng & "/" & MesIng & "/" & Date.Now.Year - 1
            End If

            Return Convert.ToDateTime(Fecha)
        End If
    End Function
End Class
