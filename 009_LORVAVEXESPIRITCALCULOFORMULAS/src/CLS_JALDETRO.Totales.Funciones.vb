' Payroll formula routines that read and write a shared, code-keyed collection of concepts, mostly
' through each concept's Total. The collection is the only state they share, so order matters. For
' example, c_EXEN_DEDUCIBLE_ splits the "EXEN" total that c_EXEN_EXENTOS_NOMINA_ writes, and the
' net-pay routines read the "PERC" and "DEDU" totals. The Protected helpers turn amounts captured
' by the user into totals for perceptions and deductions, and route taxable amounts into the PGR1,
' PGR2 and PGR3 buckets. Every routine catches its own exceptions, including a concept code
' missing from the collection, and shows them in a message box. A failing formula therefore stops
' part way and leaves any totals already written in place. fnUltimoAniversario is a standalone
' date helper for the most recent anniversary of a hire date.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.PERCEPCIONES
Imports LORVAVEX.ESPIRIT.CALCULO.DEDUCCIONES
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_JALDETRO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Net pay is PERC minus DEDU and goes to exactly one payment concept, chosen from the worker's
    ''' TipoPago after trimming and upper-casing. For example, PERC 10000, DEDU 2500 and TipoPago
    ''' "tarjeta " give TARJ 7500, with CHEQ and TOTA at 0. An unrecognised TipoPago leaves all
    ''' three at 0.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Total As Double = mCONCEPTOS1.Item("PERC").Total - mCONCEPTOS1.Item("DEDU").Total

            ' All three payment concepts are cleared first, so a total left over from an earlier
            ' run under a different payment type cannot survive next to the new one.
            mCONCEPTOS1.Item("CHEQ").Total = 0
            mCONCEPTOS1.Item("TOTA").Total = 0
            mCONCEPTOS1.Item("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                mCONCEPTOS1.Item("TARJ").Total = Total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS1.Item("CHEQ").Total = Total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mCONCEPTOS1.Item("TOTA").Total = Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works like c_CHEQ_NOMINA_ELECTRONICA_, but when there are deductions it also records an
    ''' overdraft through CLS_CONCEPTO.CreaSobreGiro. The call receives the worker key, the period's
    ''' current sequence, the net and the period key. When DEDU is 0 neither the overdraft call nor
    ''' SGIRO is touched.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO1 As CLS_PERIODO = mPERIODO
            Dim Total As Double = mCONCEPTOS1.Item("PERC").Total - mCONCEPTOS1.Item("DEDU").Total
            If mCONCEPTOS1.Item("DEDU").Total <> 0 Then
                CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR1.Clave.Trim, mPERIODO1.SecuenciaActual, Total, mPERIODO1.Clave.Trim)
                ' SGIRO holds the shortfall as a positive amount. For example, PERC 3000 and DEDU
                ' 3500 give a net of -500 and SGIRO 500, and the selected payment concept below
                ' still receives -500.
                If Total < 0 Then
                    Dim Uno As Double = Total * -1
                    mCONCEPTOS1.Item("SGIRO").Total = Uno
                Else
                    mCONCEPTOS1.Item("SGIRO").Total = 0
                End If
            End If


            mCONCEPTOS1.Item("CHEQ").Total = 0
            mCONCEPTOS1.Item("TOTA").Total = 0
            mCONCEPTOS1.Item("TARJ").Total = 0

            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Then
                mCONCEPTOS1.Item("TARJ").Total = Total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS1.Item("CHEQ").Total = Total
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                mCONCEPTOS1.Item("TOTA").Total = Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only card and cheque workers get CHEQ1, which is PERC minus the sum of concepts 51, 59, 65
    ''' and REDO. For example, 9000 - (1000 + 200 + 300 + 500) = 7000. For any other payment type
    ''' CHEQ1 keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                Dim mCONCEPTOC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCONCEPTOC.Item("CHEQ1").Total = mCONCEPTOC.Item("PERC").Total - (mCONCEPTOC.Item("51").Total + mCONCEPTOC.Item("59").Total + mCONCEPTOC.Item("65").Total + mCONCEPTOC.Item("REDO").Total)
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Cash-only net pay. Unlike c_CHEQ_NOMINA_ELECTRONICA_, it does not clear CHEQ or TARJ, and it
    ''' leaves TOTA unchanged for non-cash workers.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "EFECTIVO" Then
                Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                mCONCEPTOS1.Item("TOTA").Total = mCONCEPTOS1.Item("PERC").Total - mCONCEPTOS1.Item("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim Suma As Double = 0

            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so the test reads (perception with a nonzero total)
                ' Or key "49". Concept 49 therefore adds its exempt amount whatever its type or
                ' total.
                If mCONCEPTO.TipoConcepto.Trim() = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    Suma = Suma + mCONCEPTO.Exento
                End If
            Next

            ' The sum overwrites EXEN rather than adding to it, so repeated runs give the same
            ' result.
            mCONCEPTOS.Item("EXEN").Total = Suma

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTOS1 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The deductible part is EXEN times FactorSubcidio / 100, and the rest is
            ' non-deductible. For example, EXEN 1000 with a factor of 53 gives EXDED 530 and EXNDE
            ' 470. When the factor is 0 neither concept is written, so both keep their earlier
            ' values.
            If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio <> 0 Then
                Dim cFactorSubcidio As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FactorSubcidio / 100
                Dim mEXDED As Double = mCONCEPTOS1.Item("EXEN").Total * cFactorSubcidio
                Dim mEXNDE As Double = mCONCEPTOS1.Item("EXEN").Total - mEXDED

                mCONCEPTOS1.Item("EXDED").Total = mEXDED
                mCONCEPTOS1.Item("EXNDE").Total = mEXNDE

            End If


        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Delegates the whole calculation to GENERA_PERCEPCION_GRAVADA_; this wrapper only
            ' adds the message-box error handling.
            Call LORVAVEX.ESPIRIT.MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim cadenaConcepto As String

            ' All three accumulators are reset before the loop, because the loop only adds to them
            ' with +=.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            For Each mCONCEPTO In mCONCEPTOS
                cadenaConcepto = mCONCEPTO.Clave.Trim & ","
                ' InStr returns 0 when nothing is found, which is False. The key must be a whole
                ' entry of the list (spaces stripped), so each code in the parameter list must be
                ' followed by a comma. And does not short-circuit, so every condition is evaluated.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & cadenaConcepto) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    ' For a listed perception with a total of 5000 and a rate of 0.02, 100 is
                    ' added to 2%SN and the base of 5000 to B2%N.
                    mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                    mCONCEPTOS.Item("B2%N").Total += mCONCEPTO.Total
                End If

                ' Both the list and the key are wrapped in commas, so only whole entries match.
                ' With a list of "A1, B2", ",A1,B2," contains ",B2," but not ",B,". Unlike the
                ' 2%SN test, there is no filter on type, total or Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim() & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function
    '
    ' NO CALCULADO PARA INCAPACITADOS
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' The day counts are copied from the worker record into their concepts so they appear
            ' even when nothing else is calculated.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo


            ' Card and cheque clear CHEQ. Every other TipoPago, including unrecognised ones,
            ' clears TOTA. TARJ is not touched.
            If UCase(mTRABAJADOR.TipoPago.Trim()) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim()) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function
    '
    ' CHEQUE VARIABLE DOLARES
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim cPERIODO As CLS_PERIODO = mPERIODO
            Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim DiasMes As Integer = Date.DaysInMonth(DateAndTime.Year(cPERIODO.FechaInicial), DateAndTime.Month(cPERIODO.FechaInicial))
            Dim cFACTORDIASPAGO = cCONCEPTOS.Item("50").Total / DiasMes

            Dim ImportePesos As Double
            ' The whole calculation runs only when some captured amount of 01A is nonzero.
            If cCONCEPTOS.Item("01A").Cap1 <> 0 Or cCONCEPTOS.Item("01A").Cap2 <> 0 Or cCONCEPTOS.Item("01A").Cap3 <> 0 Then
                ' Cap1 is a foreign amount converted with TipoCambio, while Cap3 is taken as-is;
                ' half of the result becomes ImportePesos. For example, Cap1 1000 at a rate of 17
                ' gives 17000, so ImportePesos is 8500. With only Cap2 set, neither branch runs,
                ' the Total is kept and ImportePesos stays 0.
                If cCONCEPTOS.Item("01A").Cap1 <> 0 Then
                    cCONCEPTOS.Item("01A").Total = cCONCEPTOS.Item("01A").Cap1 * gPARAMS02.TipoCambio
                    ImportePesos = cCONCEPTOS.Item("01A").Total / 2
                ElseIf cCONCEPTOS.Item("01A").Cap3 <> 0 Then
                    cCONCEPTOS.Item("01A").Total = cCONCEPTOS.Item("01A").Cap3
                    ImportePesos = cCONCEPTOS.Item("01A").Total / 2
                End If

                ' A captured value for 61 (the first nonzero of Cap1, Cap2, Cap3) takes precedence
                ' over the computed one.
                If cCONCEPTOS.Item("61").Cap1 <> 0 Then
                    cCONCEPTOS.Item("61").Total = cCONCEPTOS.Item("61").Cap1
                ElseIf cCONCEPTOS.Item("61").Cap2 <> 0 Then
                    cCONCEPTOS.Item("61").Total = cCONCEPTOS.Item("61").Cap2
                ElseIf cCONCEPTOS.Item("61").Cap3 <> 0 Then
                    cCONCEPTOS.Item("61").Total = cCONCEPTOS.Item("61").Cap3
                Else
                    ' The computed value is ImportePesos minus 65A, for example 8500 - 500 = 8000.
                    ' It is written back to Cap1, flagged as captured and stored as an incidence
                    ' for the worker, so later runs take the first branch.
                    cCONCEPTOS.Item("61").Total = ImportePesos - cCONCEPTOS.Item("65A").Total
                    cCONCEPTOS.Item("61").Cap1 = cCONCEPTOS.Item("61").Total
                    cCONCEPTOS.Item("61").Capturado = True
                    cCONCEPTOS.Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' This depends on CHEQ being calculated before this formula. When Cap1 is set,
                ' CHEQ is subtracted from it, and the result replaces Cap1 and is stored as an
                ' incidence.
                If cCONCEPTOS.Item("50").Cap1 <> 0 Then
                    cCONCEPTOS.Item("50").Cap1 = cCONCEPTOS.Item("50").Cap1 - cCONCEPTOS.Item("CHEQ").Total
                    cCONCEPTOS.Item("50").Total = cCONCEPTOS.Item("50").Cap1
                    cCONCEPTOS.Item("50").Capturado = True
                    cCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf cCONCEPTOS.Item("50").Cap2 <> 0 Then
                    cCONCEPTOS.Item("50").Total = cCONCEPTOS.Item("50").Cap2
                ElseIf cCONCEPTOS.Item("50").Cap3 <> 0 Then
                    cCONCEPTOS.Item("50").Total = cCONCEPTOS.Item("50").Cap3
                Else
                    ' Otherwise 50 becomes 61 minus CHEQ, for example 8000 - 3000 = 5000, and is
                    ' saved as a captured incidence like 61 above.
                    cCONCEPTOS.Item("50").Cap1 = cCONCEPTOS.Item("61").Total - cCONCEPTOS.Item("CHEQ").Total
                    cCONCEPTOS.Item("50").Total = cCONCEPTOS.Item("50").Cap1
                    cCONCEPTOS.Item("50").Capturado = True
                    cCONCEPTOS.Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            Dim cConceptoIETU As String
            For Each mCONCEPTO In mCONCEPTOS
                'codigo unico tal y como se desee
                cConceptoIETU = mCONCEPTO.Clave.Trim
                If InStr(gPARAMS02.ConceptosIETU, cConceptoIETU) Then

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function
    '
    ' APLICA PERCEPCIONES CAPTURADAS POR USUARIO
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                ' Only perceptions whose Total is still 0 are touched, so amounts already produced
                ' by formulas are never overwritten. A captured perception takes the first nonzero
                ' of Cap1, Cap2 and Cap3.
                If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "P" And mCONCEPTO.Total = 0 Then
                    'Verificamos que tenga importes capturados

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

                    ' The whole captured amount counts as taxable only when ClaseCon is exactly
                    ' "NORMAL"; the comparison is case-sensitive and untrimmed. Otherwise Gravado
                    ' is 0, and Exento is always reset.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The taxable part, Total minus Exento, is added to the bucket for the concept's
            ' Reglamento: 80 goes to PGR1, 86 to PGR2 and 79 to PGR3. Any other value is ignored.
            ' For example, a Total of 1200 with 200 exempt adds 1000. The buckets only grow, so
            ' they must be reset before a fresh pass.
            Select Case mCONCEPTO.Reglamento
                Case 80 'A)
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 'V)
                    mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 'O)
                    mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
            End Select
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS
                'Sólo para deducciones
                If mCONCEPTO.TipoConcepto.Trim().ToUpper() = "D" Then
                    'Verificamos que tenga importes capturados
                    If mCONCEPTO.Capturado Then
                        ' Unlike perceptions, a captured deduction replaces whatever Total it
                        ' already has, and if all three captures are 0 the Total becomes 0.
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        'Verificamos que el concepto maneja saldos
                        If mCONCEPTO.IsManejaSaldo Then
                            ' Balances are applied only to deductions with nothing captured, only
                            ' when AplicaSaldos is set, and only to concepts that manage a
                            ' balance.
                            Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If

                    ' Deductions are neither exempt nor taxable, so both fields are zeroed for
                    ' every deduction, captured or not.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next


        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns this year's anniversary of the hire date if it is already past or today, otherwise
    ''' last year's. For example, hired 15/3 and today is 10/3: 15/3 of this year is ahead, so 15/3 of
    ''' the previous year is returned.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim fechaText As String
        Dim fechaConvertida As Date
        Dim FechaIngresoMes As Integer = FechaIngreso.Month
        Dim FechaIngresoDia As Integer = FechaIngreso.Day

        ' A 29 February hire date would fail to parse in a non-leap year, so 28 February stands in
        ' as the anniversary that year.
        If FechaIngresoMes = 2 And FechaIngresoDia = 29 Then '<--Trabajador que ingresó el 29 de Febrero de un Año Bisiesto
            If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year) Then '<--Verificamos que el Año actual no sea bisiesto
                'Si no es Bisiesto, entonces tomamos el 28 de Febrero, que sería el aniversario
                fechaText = (FechaIngresoDia - 1) & "/" & FechaIngresoMes & "/" & System.DateTime.Now.Year.ToString   '<-- La fecha de ingreso cambiaría al día 28 de Febrero del año actual
            Else
                fechaText = (FechaIngresoDia) & "/" & FechaIngresoMes & "/" & System.DateTime.Now.Year.ToString
            End If
        Else                '<-- Todos son Trabajadores que no ingresaron un 29 de Febrero
            fechaText = (FechaIngresoDia) & "/" & FechaIngresoMes & "/" & System.DateTime.Now.Year.ToString
        End If

        ' The string is parsed with an explicit day/month/year format, independent of the
        ' current culture.
        fechaConvertida = Date.ParseExact(fechaText, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        ' The anniversary date has no time part. An anniversary falling on today therefore gives a
        ' difference of 0, and this year's date is returned.
        If CInt(DateDiff(DateInterval.Day, fechaConvertida, Date.Now)) >= 0 Then
            fnUltimoAniversario = fechaConvertida
        Else
            ' The same leap-year rule is applied to the previous year. For example, a hire on
            ' 29/2/2020 with today as 10/2/2025: 28/2/2025 is still ahead, and because 2024 is a
            ' leap year, 29/2/2024 is returned.
            If FechaIngresoMes = 2 And FechaIngresoDia = 29 Then '<--Trabajador que ingresó el 29 de Febrero de un Año Bisiesto
                If Not System.DateTime.IsLeapYear(System.DateTime.Now.Year - 1) Then '<--Verificamos que el Año actual menos Uno, no sea bisiesto
                    'Si no es Bisiesto, entonces tomamos el 28 de Febrero, que sería el aniversario
                    fechaText = (FechaIngresoDia - 1) & "/" & FechaIngresoMes & "/" & (System.DateTime.Now.Year - 1).ToString  '<-- La fecha de ingreso cambiaría al día 28 de Febrero del año anterior
                Else
                    fechaText = (FechaIngresoDia) & "/" & FechaIngresoMes & "/" & (System.DateTime.Now.Year - 1).ToString
                End If
            Else                '<-- Todos son Trabajadores que no ingresaron un 29 de Febrero
                fechaText = (FechaIngresoDia) & "/" & FechaIngresoMes & "/" & (System.DateTime.Now.Year - 1).ToString
            End If
            fnUltimoAniversario = Date.ParseExact(fechaText, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        End If
        '
    End Function
End Class
