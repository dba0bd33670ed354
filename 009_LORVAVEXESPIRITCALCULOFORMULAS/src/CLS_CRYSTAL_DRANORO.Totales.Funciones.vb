' Payroll formulas that read and overwrite the Total, capture and exemption fields of entries in a
' shared concept collection indexed by string keys. Helpers alongside them fill perception and
' deduction totals from captured values, add taxable amounts to the PGR keys, and find the latest
' work anniversary. Several formulas rely on totals written by others: the CHEQ and TOTA formulas
' subtract the DEDU total that c_DEDU_DEDUCCIONES_ builds, and c_EXEN_DEDUCIBLE_ splits the EXEN
' total from c_EXEN_EXENTOS_NOMINA_, so each sees current values only when run after its source.
' The formulas write their results into the collection and never set their own return value. In
' every method except fnUltimoAniversario an exception is caught, shown in a message box and not
' rethrown, so writes made before the failure stay in place.
Option Strict Off
Imports LORVAVEX.ESPIRIT
Imports System.Windows.Forms
Imports MINETRA_CORE.BD
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO

    'FORMULA DEDU
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCps As CLS_CONCEPTO

        Try

            ' DEDU is zeroed first so repeated runs do not pile onto an earlier sum; it then
            ' collects the Total of every concept typed "D" with Totaliza set, e.g. two such
            ' deductions of 100 and 50 give 150.
            mCONCEPTOS("DEDU").Total = 0

            For Each mCps In mCONCEPTOS
                If mCps.TipoConcepto.Trim() = "D" And mCps.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCps.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    'FORMULA CHEQ
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _TOTAL As Double
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS

        Try

            mConceptos_ = mCONCEPTOS
            ' Net pay is perceptions minus deductions, e.g. PERC 1000 and DEDU 150 give 850; it
            ' may be negative when deductions exceed perceptions.
            _TOTAL = mConceptos_("PERC").Total - mConceptos_("DEDU").Total


            ' All three payment targets are cleared before one is chosen, so only the target
            ' matching the pay type holds the net, and an unrecognised pay type leaves all three
            ' at zero.
            mConceptos_("CHEQ").Total = 0
            mConceptos_("TOTA").Total = 0
            mConceptos_("TARJ").Total = 0

            ' The pay type comparison ignores case and surrounding spaces.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                mConceptos_("TARJ").Total = _TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mConceptos_("CHEQ").Total = _TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mConceptos_("TOTA").Total = _TOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function
    'FORMULA CHEQ
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim _TOTAL As Double
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS

        Try

            mConceptos_ = mCONCEPTOS
            _TOTAL = mConceptos_("PERC").Total - mConceptos_("DEDU").Total

            ' The overdraft step runs only when there are deductions; with DEDU at zero, SGIRO
            ' keeps whatever value it already had.
            If mConceptos_("DEDU").Total <> 0 Then
                ' CreaSobreGiro receives the worker key, the period's current sequence, the signed
                ' net and the period key, and it runs whether the net is positive or negative.
                Call CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim(), mPERIODO.SecuenciaActual, _TOTAL, mPERIODO.Clave.Trim())
                If _TOTAL < 0 Then
                    Dim _REAL As Double
                    ' SGIRO holds the overdraft as a positive amount, e.g. PERC 500 and DEDU 700
                    ' give a net of -200 and SGIRO 200, while the chosen pay target below still
                    ' receives -200.
                    _REAL = (_TOTAL * -1)
                    mConceptos_("SGIRO").Total = _REAL
                Else
                    mConceptos_("SGIRO").Total = 0
                End If
            End If

            mConceptos_("CHEQ").Total = 0
            mConceptos_("TOTA").Total = 0
            mConceptos_("TARJ").Total = 0


            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                mConceptos_("TARJ").Total = _TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mConceptos_("CHEQ").Total = _TOTAL
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mConceptos_("TOTA").Total = _TOTAL
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    'FORMULA CHEQ1
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS

        Try

            ' Only card and cheque pay types get CHEQ1; for any other pay type its previous Total
            ' is left untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" _
               Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then

                mConceptos_ = mCONCEPTOS

                ' CHEQ1 subtracts four specific concepts rather than DEDU, e.g. PERC 1000 less 51
                ' = 100, 59 = 50, 65 = 0 and REDO = 20 gives 830.
                mConceptos_("CHEQ1").Total = mConceptos_("PERC").Total - _
                                             (mConceptos_("51").Total + _
                                              mConceptos_("59").Total + _
                                              mConceptos_("65").Total + _
                                              mConceptos_("REDO").Total)

            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
    'FORMULA TOTA
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS

        Try

            ' Only cash pay types get TOTA here; for any other pay type it keeps its earlier
            ' value.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then

                mConceptos_ = mCONCEPTOS

                mConceptos_("TOTA").Total = mConceptos_("PERC").Total - mConceptos_("DEDU").Total

            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function
    'FORMULA EXEN
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCps As CLS_CONCEPTO
        Dim _TOTAL As Double

        Try

            ' EXEN is recomputed from scratch on each run rather than added onto its previous
            ' value.
            _TOTAL = 0

            For Each mCps In mCONCEPTOS
                ' The exempt part of every perception with a nonzero Total is summed, and concept
                ' 49 is included whatever its type or Total, e.g. exemptions of 200 and 50 plus 30
                ' on concept 49 give 280.
                If (mCps.TipoConcepto.Trim() = "P" And mCps.Total <> 0) Or _
                    mCps.Clave.Trim() = "49" Then
                    _TOTAL += mCps.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = _TOTAL

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
    'FORMULA EXDED
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mFactorSubsidio As Double

        Try

            mConceptos_ = mCONCEPTOS

            ' With a zero factor, EXDED and EXNDE keep their earlier values instead of being
            ' cleared.
            If gPARAMS02.FactorSubcidio <> 0 Then
                ' The parameter is a percentage, e.g. 30 becomes 0.3, so an EXEN of 1000 splits
                ' into EXDED 300 and EXNDE 700, and the two parts always add back to EXEN.
                mFactorSubsidio = gPARAMS02.FactorSubcidio / 100

                Dim mEXDER As Double
                Dim mEXNDE As Double

                mEXDER = ((mConceptos_("EXEN").Total) * mFactorSubsidio)
                mEXNDE = mConceptos_("EXEN").Total - mEXDER

                mConceptos_("EXDED").Total = mEXDER
                mConceptos_("EXNDE").Total = mEXNDE

            End If

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
    'FORMULA PGR1
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All of the work is delegated to GENERA_PERCEPCION_GRAVADA_; this wrapper only adds
            ' the error message.
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    'FORMULA 2%SN Y B2%N
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCps As CLS_CONCEPTO
        Dim _Cadena As String

        Try

            ' The three accumulators are zeroed before the loop because the loop only adds to
            ' them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each mCps In mCONCEPTOS

                ' The trailing comma, with a leading one added at the search, lets a key be
                ' matched only as a whole item of the comma-separated list in Conceptos2pSn.
                _Cadena = mCps.Clave.Trim() & ","

                ' Under Option Strict Off the InStr position is combined with the Boolean tests by
                ' a bitwise And, and True is -1, so the condition holds only when the key is found
                ' and all three tests pass.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & _Cadena) And _
                   mCps.TipoConcepto.Trim() = "P" And _
                   mCps.Total <> 0 And _
                   mCps.Totaliza Then

                    ' The parameter is used directly as a multiplier, e.g. a factor of 0.02 on a
                    ' 1000 perception adds 20, while the 1000 itself goes to the B2%N base.
                    mCONCEPTOS("2%SN").Total += (mCps.Total * gPARAMS02._2PorcientoSobreNomina)

                    mCONCEPTOS("B2%N").Total += mCps.Total

                End If

                ' The IETU list is wrapped in commas at both ends, so a key matches only as a
                ' whole list item; this base takes any listed concept whatever its type, Totaliza
                ' flag or Total.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCps.Clave.Trim() & ",") Then

                    mCONCEPTOS("BIETU").Total += mCps.Total

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    'FORMULA NO_CAL
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The worker's incapacity and absence day counts are copied into concept totals so
            ' later formulas can read them like any other concept.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque clear the CHEQ and TARJ targets. Any other pay type clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TARJ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    'FORMULA 01A
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mPrd As CLS_PERIODO
        Dim mCps As CLS_COLLECTION_CONCEPTOS
        Dim iDias As Integer
        Dim dDias01A As Double
        Dim dDiasLaborados As Double


        Try

            mPrd = mPERIODO
            mCps = mCONCEPTOS

            iDias = DateTime.DaysInMonth(Year(mPrd.FechaInicial), Month(mPrd.FechaInicial))

            dDiasLaborados = mCps("50").Total


            ' The whole block runs only when at least one 01A capture is nonzero; otherwise 01A,
            ' 61 and 50 are left untouched.
            If mCps("01A").Cap1 <> 0 Or mCps("01A").Cap2 <> 0 Or mCps("01A").Cap3 <> 0 Then

                ' Cap1 is converted with the exchange rate, while Cap3 is taken as is; when only
                ' Cap2 is nonzero, 01A's Total is not changed and dDias01A stays 0.
                If mCps("01A").Cap1 <> 0 Then

                    mCps("01A").Total = mCps("01A").Cap1 * gPARAMS02.TipoCambio
                    ' Half of the 01A total feeds concept 61, e.g. Cap1 100 at a rate of 20 gives
                    ' a total of 2000 and a half of 1000.
                    dDias01A = mCps("01A").Total / 2 'porcentaje por 2

                ElseIf mCps("01A").Cap3 <> 0 Then

                    mCps("01A").Total = mCps("01A").Cap3
                    dDias01A = mCps("01A").Total / 2 'porcentaje por 2

                End If


                ' Concept 61 uses its first nonzero capture in the order Cap1, Cap2, Cap3, and is
                ' calculated only when none exist.
                If mCps("61").Cap1 <> 0 Then

                    mCps("61").Total = mCps("61").Cap1

                ElseIf mCps("61").Cap2 <> 0 Then

                    mCps("61").Total = mCps("61").Cap2

                ElseIf mCps("61").Cap3 <> 0 Then

                    mCps("61").Total = mCps("61").Cap3

                Else
                    'CALCULOS 
                    mCps("61").Total = dDias01A - mCps("65A").Total
                    ' The calculated value, e.g. 1000 - 200 on 65A = 800, is stored back as Cap1
                    ' with Capturado set and recorded as an incidence for the worker, so a later
                    ' run takes the captured branch and keeps it.
                    mCps("61").Cap1 = mCps("61").Total
                    mCps("61").Capturado = True
                    mCps("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                'INSERTAMOS 50
                If mCps("50").Cap1 <> 0 Then

                    ' The captured Cap1 is itself reduced by the CHEQ total and written back
                    ' before becoming the total, e.g. 900 - 300 = 600, and the new capture is
                    ' recorded as an incidence.
                    mCps("50").Cap1 = mCps("50").Cap1 - mCps("CHEQ").Total
                    mCps("50").Total = mCps("50").Cap1

                    mCps("50").Capturado = True
                    mCps("50").InsertIncidencia(mTRABAJADOR.Clave)

                ElseIf mCps("50").Cap2 <> 0 Then

                    mCps("50").Total = mCps("50").Cap2

                ElseIf mCps("50").Cap3 <> 0 Then

                    mCps("50").Total = mCps("50").Cap3

                Else

                    'CALCULO 
                    mCps("50").Cap1 = mCps("61").Total - mCps("CHEQ").Total
                    ' Cap1 has just been derived as the 61 total minus CHEQ, e.g. 800 - 300 = 500;
                    ' it becomes the 50 total and is marked and recorded the same way as a
                    ' captured value.
                    mCps("50").Total = mCps("50").Cap1

                    mCps("50").Capturado = True
                    mCps("50").InsertIncidencia(mTRABAJADOR.Clave)

                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    'FORMULA IETU
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCps As CLS_CONCEPTO

        Try

            For Each mCps In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCps.Clave.Trim()) <> 0 Then

                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills each perception still at zero from its first nonzero capture (Cap1, then Cap2, then
    ''' Cap3) when it is marked captured. It then clears Exento and makes the whole Total taxable
    ''' only for the NORMAL class, e.g. a captured 500 gives Gravado 500 when the class is NORMAL
    ''' and 0 otherwise.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

        Dim mCps As CLS_CONCEPTO

        Try

            'monto a percepcion
            For Each mCps In mCONCEPTOS

                ' Only perceptions whose Total is still zero are touched, so amounts already set
                ' by earlier formulas are kept.
                If mCps.TipoConcepto.Trim.ToUpper() = "P" And mCps.Total = 0 Then

                    If mCps.Capturado Then

                        If mCps.Cap1 <> 0 Then
                            mCps.Total = mCps.Cap1
                        ElseIf mCps.Cap2 <> 0 Then
                            mCps.Total = mCps.Cap2
                        ElseIf mCps.Cap3 <> 0 Then
                            mCps.Total = mCps.Cap3
                        Else
                            mCps.Total = 0
                        End If

                    End If

                    ' Exento and Gravado are reset even for uncaptured perceptions, which then
                    ' carry Gravado 0 because their Total is 0.
                    mCps.Exento = 0
                    mCps.Gravado = IIf(mCps.ClaseCon = "NORMAL", mCps.Total, 0)

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept, Total minus Exento, to PGR1, PGR2 or PGR3 according to
    ''' its Reglamento code of 80, 86 or 79; any other code adds nothing. Because it only
    ''' accumulates, the caller must zero those totals first, e.g. Total 1000 with Exento 300 and
    ''' code 86 adds 700 to PGR2.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Select Case mCONCEPTO.Reglamento

                Case 80 'IT
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86 'ISR
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79 'IETU
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Sets each deduction's Total and then zeroes its Exento and Gravado. A captured deduction
    ''' takes its first nonzero capture and overwrites any existing Total. An uncaptured deduction
    ''' is handed to fnCALCULaSALDoCONCEPTo with the balances and operation only when AplicaSaldos
    ''' is set and the concept manages a balance; otherwise its Total is left as it was.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCps As CLS_CONCEPTO

        Try

            For Each mCps In mCONCEPTOS
                'monto/saldo negativo (llamada al pago como sea)
                If mCps.TipoConcepto.Trim.ToUpper() = "D" Then


                    If mCps.Capturado Then

                        If mCps.Cap1 <> 0 Then
                            mCps.Total = mCps.Cap1
                        ElseIf mCps.Cap2 <> 0 Then
                            mCps.Total = mCps.Cap2
                        ElseIf mCps.Cap3 <> 0 Then
                            mCps.Total = mCps.Cap3
                        Else
                            mCps.Total = 0
                        End If

                    Else

                        If AplicaSaldos Then
                            If mCps.IsManejaSaldo Then
                                Call MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCps, mSALDOS, Operacion)
                            End If
                        End If

                    End If

                    mCps.Exento = 0
                    mCps.Gravado = 0

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date strictly before today, moving a 29
    ''' February hire to 28 February in non-leap years. The date is built as day/month/year text and
    ''' parsed with the current culture, which must read the day first. For a hire on 15 March, the
    ''' current year's date is returned on 1 June; on 15 March itself the day difference is 0, so
    ''' last year's date is returned.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

        Dim dDiaIngreso As Integer
        Dim dMesIngreso As Integer
        Dim sCadenaFecha As String
        Dim dFechaAniversario1 As Date
        Dim dFechaAniversario2 As Date

        dMesIngreso = FechaIngreso.Month
        dDiaIngreso = FechaIngreso.Day

        If dMesIngreso = 2 And dDiaIngreso = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                sCadenaFecha = (dDiaIngreso - 1) & "/" & dMesIngreso & "/" & Date.Now.Year.ToString()
            Else
                sCadenaFecha = dDiaIngreso & "/" & dMesIngreso & "/" & Date.Now.Year.ToString()
            End If
        Else
            sCadenaFecha = dDiaIngreso & "/" & dMesIngreso & "/" & Date.Now.Year.ToString()
        End If

        dFechaAniversario1 = Convert.ToDateTime(sCadenaFecha)

        ' DateDiff counts day boundaries, so the anniversary counts as passed only from the day
        ' after it.
        If DateDiff(DateInterval.Day, dFechaAniversario1, Date.Now) > 0 Then
            fnUltimoAniversario = dFechaAniversario1
        Else
            If dMesIngreso = 2 And dDiaIngreso = 29 Then
                ' The previous year's leap status decides the 29 February case here, because that
                ' year's date is being built.
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    ' Arithmetic binds tighter than &, so the year is decremented before it is
                    ' appended to the text.
                    sCadenaFecha = (dDiaIngreso - 1) & "/" & dMesIngreso & "/" & Date.Now.Year - 1
                Else
                    sCadenaFecha = dDiaIngreso & "/" & dMesIngreso & "/" & Date.Now.Year - 1
                End If
            Else
                sCadenaFecha = dDiaIngreso & "/" & dMesIngreso & "/" & Date.Now.Year - 1
            End If

            dFechaAniversario2 = Convert.ToDateTime(sCadenaFecha)
            fnUltimoAniversario = dFechaAniversario2
        End If

    End Function

End Class
