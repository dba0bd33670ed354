' Holds the payroll formula routines for the totals stage. Each routine reads and writes Total,
' Cap and Exento values of keyed concepts in the shared concept collection. They also read the
' global parameters in gPARAMS02. Later routines read totals that earlier ones produce: DEDU and
' PERC feed the payment-method totals, and EXEN feeds the deductible split. So the calculation
' must call them in dependency order. Each routine catches its own exceptions and shows them in a
' message box, so a missing concept key stops that routine but not the run.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_CARGA_DAT
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports ConsoftLogic


Partial Public Class CLS_CRYSTAL_NORVALIX_032 : Implements I_FORMULARIO

#Region "INSERTADAS"
    ''' <summary>
    ''' Resets DEDU to zero and then adds the Total of every concept of type "D" whose Totaliza flag
    ''' is set. VB's And does not short-circuit, so both conditions are evaluated for each concept.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes net pay as PERC minus DEDU, so those two totals must already be final. The net goes
    ''' to TARJ, CHEQ or TOTA according to the trimmed, upper-cased payment type. All three are
    ''' zeroed first, so a payment type other than these three leaves them all at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ImporteCheques As Double = .Item("PERC").Total - .Item("DEDU").Total
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = ImporteCheques
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = ImporteCheques
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = ImporteCheques
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works like the routine above, but first records an overdraft when there are deductions. For
    ''' example, PERC 1000 and DEDU 1200 give a net of -200, so SGIRO becomes 200, and the payment
    ''' concept still receives -200.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim ImporteCheques As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' VERIFICA Y/O DESCUENTA SOBREGIRO
                If .Item("DEDU").Total <> 0 Then

                    ' Receives the worker key, the period's current sequence and key, and the
                    ' possibly negative net amount.
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, ImporteCheques, mPERIODO.Clave.Trim)
                    If ImporteCheques < 0 Then
                        Dim SobreGiro As Double = ImporteCheques * -1
                        .Item("SGIRO").Total = SobreGiro
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = ImporteCheques
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = ImporteCheques
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = ImporteCheques
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies only to card or cheque pay; for any other payment type CHEQ1 keeps its previous
    ''' Total. CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and REDO, rather than minus DEDU.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA to PERC minus DEDU only for cash pay; for other payment types TOTA is left
    ''' unchanged.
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

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim ExentoNomina As Double
        Try
            ExentoNomina = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (type "P" with a nonzero Total) or
                ' key "49". Concept 49 therefore always adds its Exento, whatever its type or
                ' Total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    ExentoNomina += mCONCEPTO.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = ExentoNomina
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FactorSubcidio is a percentage of EXEN. For example, EXEN 1000 with a factor of 30 gives
    ''' EXDED 300 and EXNDE 700. When the factor is zero, both concepts keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim ValorSubsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim ExentoDeducible As Double = .Item("EXEN").Total * ValorSubsidio
                    Dim ExentoNoDeducible As Double = .Item("EXEN").Total - ExentoDeducible
                    .Item("EXDED").Total = ExentoDeducible
                    .Item("EXNDE").Total = ExentoNoDeducible
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable-perception calculation is delegated entirely to MOD_FUNCIONES; this
            ' wrapper only adds the error message.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            ' All three accumulators start from zero because the loop only adds to them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0

            mCONCEPTOS("BIETU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' The trailing comma makes the key match a whole entry. For example, key "1"
                ' becomes "1,", which is not found inside ",01,02,".
                Dim ConceptoPe As String = mCONCEPTO.Clave.Trim & ","
                ' Each key in Conceptos2pSn must be followed by a comma, including the last one,
                ' for this search to find it; the leading comma makes it match a whole entry. A
                ' nonzero InStr position counts as true.
                If ((InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & ConceptoPe)) And
                    (mCONCEPTO.TipoConcepto.Trim = "P") And
                    (mCONCEPTO.Total <> 0) And
                    (mCONCEPTO.Totaliza)) Then
                    ' The rate is multiplied exactly as stored, with no division by 100. B2%N
                    ' collects the untaxed base of the same concepts.
                    mCONCEPTOS("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If

                ' Here a comma is added to both ends of the parameter list, so its last entry
                ' needs no trailing comma. For example, "01, 02" becomes ",01,02," and key 02 is
                ' found as ",02,". This check has no type, total or Totaliza filter.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Copies the worker's disability and absence day counts into concepts so that they can
            ' be reported.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' Card or cheque pay zeroes CHEQ; any other payment type, including an empty one,
            ' zeroes TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    Dim DiasDelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Dim Diasxtrabajados As Double = .Item("50").Total
                    Dim CObraTabulador As Double

                    ' Nothing happens unless at least one capture field of 01A is nonzero.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                        ' Cap1 is treated as a foreign amount and converted with TipoCambio; Cap3
                        ' is taken as already converted. If only Cap2 is nonzero, neither branch
                        ' runs, so 01A keeps its Total and CObraTabulador stays 0.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ' For example, Cap1 100 with TipoCambio 20 gives a 01A Total of 2000
                            ' and a CObraTabulador of 1000.
                            CObraTabulador = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            CObraTabulador = .Item("01A").Total / 2
                        End If
                        ' A captured value for 61 wins in the order Cap1, Cap2, Cap3. Only when
                        ' all three are zero is 61 derived.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' Continuing the example, with 65A at 150, concept 61 becomes 1000 -
                            ' 150 = 850. This value is saved as Cap1 and as a captured incidence,
                            ' so on later runs the first branch above picks it up.
                            .Item("61").Total = CObraTabulador - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If
                        ' Cap1 is overwritten with itself minus CHEQ and saved again, so the
                        ' stored capture changes each time this branch runs.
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
                            ' Reads the value of 61 just set above. With 61 at 850 and CHEQ at
                            ' 300, concept 50 becomes 550 and is stored as a captured incidence.
                            ' CHEQ must therefore be calculated before this routine.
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

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Concepto As CLS_CONCEPTO
        Try
            For Each Concepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, Concepto.Clave.Trim) Then

                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                ' Only perception concepts whose Total is still zero are filled in. Concepts that
                ' already have a Total keep their Total, Exento and Gravado unchanged.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' The first nonzero capture field wins, in the order Cap1, Cap2, Cap3. A
                    ' concept that is not captured keeps its zero Total.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    ' IIf evaluates both arguments. Only class "NORMAL" counts its whole Total as
                    ' taxed; any other class gets zero taxed, and Exento is reset to zero either
                    ' way.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds the taxed part (Total minus Exento) to PGR1, PGR2 or PGR3 for rule codes 80, 86
            ' and 79; any other code adds nothing. Because it only adds, the caller must zero the
            ' PGR totals before a pass.
            Select Case (mCONCEPTO.Reglamento)
                Case 80
                    mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - (mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - (mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - (mCONCEPTO.Exento)
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                ' Every deduction concept ends with zero Exento and zero Gravado.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured deductions take the first nonzero capture field. A non-captured
                    ' deduction is recalculated from its balance only when saldos are applied and
                    ' the concept tracks a balance; otherwise its existing Total stays.
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that falls strictly before today. Feb
    ''' 29 is moved to Feb 28 in non-leap years.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim dFechaAniversario As String
        Dim dFIngreso As Date
        Dim MesIngreso As Integer
        Dim DiaIngreso As Integer
        MesIngreso = FechaIngreso.Month
        DiaIngreso = FechaIngreso.Day
        If MesIngreso = 2 And DiaIngreso = 29 Then
            ' Leap status is checked for the current year here and for the previous year in the
            ' fallback below. Each year is checked independently.
            If Not Date.IsLeapYear(Date.Now.Year) Then
                'NO ES BISIESTO
                dFechaAniversario = DiaIngreso - 1 & "/" & MesIngreso & "/" & Date.Now.Year.ToString
            Else
                'ES BISIESTO
                dFechaAniversario = DiaIngreso & "/" & MesIngreso & "/" & Date.Now.Year.ToString
            End If
        Else
            ' The string is built as day/month/year and parsed with the current culture, so it
            ' assumes a culture that reads the day first.
            dFechaAniversario = DiaIngreso & "/" & MesIngreso & "/" & Date.Now.Year.ToString
        End If

        dFIngreso = Convert.ToDateTime(dFechaAniversario)
        ' DateDiff by day counts midnight boundaries from this year's anniversary to now. The
        ' result is positive only after the anniversary day, so on the anniversary itself or
        ' before it the function falls back to last year.
        If CInt(DateDiff(DateInterval.Day, dFIngreso, Date.Now)) > 0 Then
            fnUltimoAniversario = dFIngreso
        Else
            If MesIngreso = 2 And DiaIngreso = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    'NO ES BISIESTO
                    dFechaAniversario = DiaIngreso - 1 & "/" & MesIngreso & "/" & CStr(Date.Now.Year - 1)
                Else
                    'ES BISIESTO
                    dFechaAniversario = CStr(DiaIngreso) & "/" & MesIngreso & "/" & CStr(Date.Now.Year - 1)
                End If
            Else
                ' The same day/month rebuilt for last year; that date always lies before today, so
                ' no further check is needed.
                dFechaAniversario = DiaIngreso & "/" & MesIngreso & "/" & CStr(Date.Now.Year - 1)
            End If
            fnUltimoAniversario = Convert.ToDateTime(dFechaAniversario)
        End If
    End Function
#End Region

End Class
