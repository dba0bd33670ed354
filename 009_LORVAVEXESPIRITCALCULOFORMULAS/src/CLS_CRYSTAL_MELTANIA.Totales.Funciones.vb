' Payroll formula routines for one worker and one period, working on a collection of concepts
' looked up by key code such as "PERC", "DEDU" or "CHEQ". Most routines read the Total of some
' keyed concepts and write a result into other concepts' Total, Cap1, Exento or Gravado, using
' global parameters from gPARAMS02, and give back no meaningful return value. The routines depend
' on one another's results, so their call order matters: captured amounts must be applied to
' perceptions and deductions before DEDU is summed, EXEN must exist before it is split into
' deductible parts, and PERC, DEDU and CHEQ must be final before the net pay and foreign-currency
' amounts are derived. Errors are caught per routine and shown in a message box, so a failing step
' leaves its concepts partly updated and the calculation carries on.
Imports System.Data.Sql
Imports System.Data.OleDb
Imports System.Environment
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports Procnasa.CORE_HELPER
Imports LORVAVEX.ESPIRIT.VENTANAS

Partial Public Class CLS_CRYSTAL_MELTANIA
    Implements I_FORMULARIO

#Region "PERCEPCIONES"


#Region "METODOS PRIVADOS"


    Public Function c_DEDU_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' DEDU is reset first so that a repeat run does not add onto the previous sum.
            mCONCEPTOS("DEDU").Total = 0

            'FUNCION PARA OBTENER LA NOMINA
            Dim mCONCEPTO As CLS_CONCEPTO
            ' Only deductions flagged Totaliza count, and the TipoConcepto match is case-sensitive
            ' after Trim. For example, deductions of 800 and 1200 give DEDU = 2000.
            For Each mCONCEPTO In mCONCEPTOS
                'CONCEPTOS DE DEDUCCIONES
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If

            Next

        Catch ex As Exception
            ' Any exception is swallowed after the message, so DEDU may hold a partial sum.
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits net pay into exactly one payment concept by the worker's TipoPago. It needs PERC and
    ''' DEDU to be final, so it must run after c_DEDU_DEDUCCIONES_.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                Dim mNETO As Double
                ' For example, PERC 10000 and DEDU 2500 give a net of 7500.
                mNETO = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total

                ' All three payment targets are cleared first, so a TipoPago that matches none of
                ' the three cases leaves every one of them at 0.
                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TOTA").Total = 0
                mCONCEPTOS("TARJ").Total = 0
                ' TipoPago is compared after Trim and UCase, so "tarjeta " also matches. With the
                ' example above, TARJETA puts 7500 into TARJ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    mCONCEPTOS("TARJ").Total = mNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mCONCEPTOS("CHEQ").Total = mNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mCONCEPTOS("TOTA").Total = mNETO
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same distribution as c_CHEQ_NOMINA_ELECTRONICA_, plus recording an overdraft (SGIRO) when
    ''' deductions exceed perceptions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim otrac As CLS_TRABAJADORc = mTRABAJADOR
                Dim operi As CLS_PERIODO = mPERIODO

                Dim mNETO As Double
                Dim fnetos As Double
                Dim sobregiro As Double
                Dim factor As Double

                mNETO = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total

                ' The overdraft step only runs when there are deductions. With DEDU at 0, SGIRO
                ' keeps whatever value it already had.
                If mCONCEPTOS("DEDU").Total <> 0 Then
                    ' The shared CreaSobreGiro call receives the worker key, the period's current
                    ' sequence, the signed net and the period key, before SGIRO is set.
                    CLS_CONCEPTO.CreaSobreGiro(otrac.Clave.Trim, operi.SecuenciaActual, mNETO, operi.Clave.Trim)

                    'Validar obtener el sueldo neto del trabajador
                    fnetos = mNETO

                    ' SGIRO holds the overdraft as a positive amount. For example, PERC 3000 and
                    ' DEDU 3400 give a net of -400 and SGIRO 400, while the payment concept still
                    ' receives -400.
                    If fnetos < 0 Then
                        factor = fnetos * -1
                        mCONCEPTOS("SGIRO").Total = factor
                    Else
                        mCONCEPTOS("SGIRO").Total = 0
                    End If

                End If

                mCONCEPTOS("CHEQ").Total = 0
                mCONCEPTOS("TOTA").Total = 0
                mCONCEPTOS("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    mCONCEPTOS("TARJ").Total = mNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    mCONCEPTOS("CHEQ").Total = mNETO
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    mCONCEPTOS("TOTA").Total = mNETO
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only TARJETA and CHEQUE payers get CHEQ1; for any other TipoPago, CHEQ1 keeps its previous
    ''' value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' CHEQ1 is PERC minus the combined Totals of concepts 51, 59, 65 and REDO, not
                    ' minus DEDU. For example, PERC 9000 with those four summing to 1000 gives
                    ' 8000.
                    mCONCEPTOS("CHEQ1").Total = mCONCEPTOS("PERC").Total - (mCONCEPTOS("51").Total + mCONCEPTOS("59").Total + mCONCEPTOS("65").Total + mCONCEPTOS("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' Only EFECTIVO payers are handled; otherwise TOTA is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds EXEN from scratch as the sum of Exento over every perception with a nonzero Total,
    ''' plus concept "49" whatever its type or Total.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mEXENTO_NOMINA As Double
            mEXENTO_NOMINA = 0
            For Each mCONCEPTO In mCONCEPTOS
                'CONCEPTOS DE PERCEPCIONES
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mEXENTO_NOMINA = mEXENTO_NOMINA + mCONCEPTO.Exento
                End If

            Next

            ' The final assignment overwrites EXEN, so run this after every perception's Exento is
            ' set.
            mCONCEPTOS("EXEN").Total = mEXENTO_NOMINA

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible share (EXDED) and the remainder (EXNDE) using FactorSubcidio
    ''' as a percentage. When the factor is 0, both concepts are left untouched.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mPORCIENTO_EXDEUCIBLE As Double
                    Dim mMONTO_EXDEUCIBLE As Double
                    Dim mNO_EXDEUCIBLE As Double

                    mPORCIENTO_EXDEUCIBLE = gPARAMS02.FactorSubcidio / 100

                    ' For example, EXEN 1200 with FactorSubcidio 53 gives EXDED 636 and EXNDE 564.
                    ' The two always add back to EXEN.
                    mMONTO_EXDEUCIBLE = mCONCEPTOS("EXEN").Total * mPORCIENTO_EXDEUCIBLE

                    mNO_EXDEUCIBLE = mCONCEPTOS("EXEN").Total - mMONTO_EXDEUCIBLE

                    mCONCEPTOS("EXDED").Total = mMONTO_EXDEUCIBLE
                    mCONCEPTOS("EXNDE").Total = mNO_EXDEUCIBLE

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            ' The work is done by GENERA_PERCEPCION_GRAVADA_; this wrapper only adds its own error
            ' message for exceptions that reach it.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DOS_POR_CIENTO_SN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            '=====================================================================================
            'CONCEPTO DE CALCULO 2%SN ( 2 POR CIENTO SOBRE NOMINA)
            '=====================================================================================

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCLAVE As String
            Dim mCLAVE_CONCEPTO As String
            Dim mIETU As String

            ' The three accumulators are cleared because the loop below only adds to them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            '------------------------------------------------------------
            'se preparan los conceptos para el IETU
            '------------------------------------------------------------

            For Each mCONCEPTO In mCONCEPTOS

                ' The commas around the key stop "1" from matching inside "10," or "11,". Each key
                ' in Conceptos2pSn must be followed by a comma, including the last one.
                mCLAVE_CONCEPTO = mCONCEPTO.Clave.Trim & ","
                ' InStr gives a position, or 0 when the key is absent, and a nonzero result makes
                ' the whole condition true. Only perceptions with a nonzero Total and Totaliza set
                ' count.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & mCLAVE_CONCEPTO) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza = True) Then
                    ' The parameter _2PorcientoSobreNomina is applied as a plain multiplier,
                    ' unlike FactorSubcidio, which is divided by 100. For example, bases of 6000
                    ' and 4000 with a rate of 0.02 give B2%N 10000 and 2%SN 200.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total = mCONCEPTOS("B2%N").Total + mCONCEPTO.Total
                End If

                ' The key is matched as a whole entry of ConceptosIETU. Any concept type is added.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total = mCONCEPTOS("BIETU").Total + mCONCEPTO.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' DINCAP and DAUS receive day counts from the worker record, not money amounts.
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' CHEQ is zeroed for TARJETA and CHEQUE payers and TOTA for every other TipoPago,
            ' including an empty one; TARJ is not touched here.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Derives concepts 01A, 61 and 50 only when 01A has at least one nonzero capture. Concept 50
    ''' is based on CHEQ, so CHEQ must already be computed.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim operi As CLS_PERIODO
            Dim otmp As CLS_COLLECTION_CONCEPTOS
            operi = mPERIODO
            otmp = mCONCEPTOS

            Dim mTotalDias As Int32
            Dim mTotalSept As Double
            Dim mTotalTOTA As Double

            mTotalDias = DateTime.DaysInMonth(operi.FechaInicial.Year, operi.FechaInicial.Month)
            mTotalSept = 0
            mTotalTOTA = otmp("50").Total

            If (otmp("01A").Cap1 <> 0 Or otmp("01A").Cap2 <> 0 Or otmp("01A").Cap3 <> 0) Then

                If otmp("01A").Cap1 <> 0 Then
                    ' Cap1 holds the foreign-currency amount and is converted with the
                    ' exchange rate. Cap2 and Cap3 are taken as already converted. For example, Cap1
                    ' 1000 at rate 20 gives a Total of 20000 and a half of 10000.
                    otmp("01A").Total = otmp("01A").Cap1 * gPARAMS02.TipoCambio
                    mTotalSept = otmp("01A").Total / 2
                ElseIf otmp("01A").Cap2 <> 0 Then
                    otmp("01A").Total = otmp("01A").Cap2
                    mTotalSept = otmp("01A").Total / 2
                ElseIf otmp("01A").Cap3 <> 0 Then
                    otmp("01A").Total = otmp("01A").Cap3
                    mTotalSept = otmp("01A").Total / 2
                End If

                ' A captured 61 wins in Cap1, Cap2, Cap3 order. Otherwise 61 becomes half of 01A
                ' minus 65A. Continuing the 20000 example with 65A at 1500, 61 = 8500.
                If otmp("61").Cap1 <> 0 Then
                    otmp("61").Total = otmp("61").Cap1
                ElseIf otmp("61").Cap2 <> 0 Then
                    otmp("61").Total = otmp("61").Cap2
                ElseIf otmp("61").Cap3 <> 0 Then
                    otmp("61").Total = otmp("61").Cap3
                Else
                    otmp("61").Total = mTotalSept - otmp("65A").Total
                    ' The computed 61 is written back into Cap1, flagged Capturado and registered
                    ' as an incidence for the worker, so it is stored like a hand-entered value.
                    otmp("61").Cap1 = otmp("61").Total
                    otmp("61").Capturado = True
                    otmp("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                ' Only the Cap1 path and the computed path mark 50 as captured and insert an
                ' incidence; values taken from Cap2 or Cap3 are used without that.
                If otmp("50").Cap1 <> 0 Then
                    ' Cap1 already holds the amount net of CHEQ, so it is used as it is.
                    otmp("50").Total = otmp("50").Cap1
                    otmp("50").Capturado = True
                    otmp("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf otmp("50").Cap2 <> 0 Then
                    otmp("50").Total = otmp("50").Cap2
                ElseIf otmp("50").Cap3 <> 0 Then
                    otmp("50").Total = otmp("50").Cap3
                Else
                    ' With 61 at 8500 and CHEQ at 3000, 50 becomes 5500.
                    otmp("50").Cap1 = otmp("61").Total - otmp("CHEQ").Total
                    otmp("50").Total = otmp("50").Cap1
                    otmp("50").Capturado = True
                    otmp("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try

    End Function

    Public Function c_IETU(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCLAVE_CONCEPTO As String

            For Each mCONCEPTO In mCONCEPTOS
                mCLAVE_CONCEPTO = mCONCEPTO.Clave.Trim
                If (InStr(gPARAMS02.ConceptosIETU, mCLAVE_CONCEPTO) <> 0) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

#End Region


#End Region


#Region "DEDUCCIONES"

    ''' <summary>
    ''' Fills in perceptions whose Total is still 0, so a perception with a nonzero Total keeps both
    ''' its amount and its Exento and Gravado. Only TipoConcepto is compared case-insensitively
    ''' here.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, Operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            'FUNCION PARA OBTENER LA NOMINA
            For Each mCONCEPTO In mCONCEPTOS
                'CONCEPTOS DE PERCEPCIONES
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    ' A captured concept takes its first nonzero capture in Cap1, Cap2, Cap3
                    ' order, or 0 if all are 0. A concept that is not captured keeps a Total of 0.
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
                    'LOS CONCEPTOS DE PERCEPCIONES NO EXENTOS NI GRAVAN AL MISMO TIEMPO  

                    mCONCEPTO.Exento = 0

                    ' The whole Total counts as taxable only when ClaseCon equals "NORMAL"
                    ' exactly; any other class gets Gravado 0, and Exento was just set to 0 either
                    ' way.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds one concept's taxable part (Total minus Exento) to PGR1, PGR2 or PGR3 by its Reglamento
    ''' value 80, 86 or 79; any other value adds nothing. For example, Total 5000 with Exento 1200
    ''' under 86 adds 3800 to PGR2. The sums only grow, so calling this twice for one concept counts
    ''' it twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(mCONCEPTO As CLS_CONCEPTO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mGRAVADO As Double

            Select Case mCONCEPTO.Reglamento
                Case 80
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current Total, so a capture
    ''' always overrides an earlier amount.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, AplicaSaldos As Boolean, Operacion As String)

        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            'FUNCION PARA OBTENER LA NOMINA
            For Each mCONCEPTO In mCONCEPTOS
                'CONCEPTOS DE DEDUCCIONES
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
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
                        'Obtener Saldos
                    ElseIf AplicaSaldos Then
                        If mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If

                    ' Deductions are never exempt or taxable, so both parts are zeroed for each
                    ' one.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of FechaIngreso strictly before today: this year's date
    ''' if it has passed, otherwise last year's.
    ''' </summary>
    Function fnUltimoAniversario(FechaIngreso As Date) As DateTime
        Dim FechaAniversario As DateTime

        Dim ldtMonth As Integer = FechaIngreso.Month
        Dim ldtDay As Integer = FechaIngreso.Day
        Dim lstrFecha As String
        Dim ldteFechaDUIngreso As Date

        ' A 29 February hire date becomes 28 February in a year that is not a leap year, so the
        ' built date always exists.
        If ldtMonth = 2 And ldtDay = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                lstrFecha = ldtDay - 1 & "/" & ldtMonth & "/" & Date.Now.Year.ToString
            Else
                lstrFecha = ldtDay & "/" & ldtMonth & "/" & Date.Now.Year.ToString
            End If
        Else
            lstrFecha = ldtDay & "/" & ldtMonth & "/" & Date.Now.Year.ToString
        End If

        ' The date is built as a day/month/year string and parsed with Convert.ToDateTime.
        ldteFechaDUIngreso = Convert.ToDateTime(lstrFecha)

        ' DateDiff by day is 0 when the anniversary is today, so today's anniversary falls back to
        ' the previous year. For example, a 15 March hire date gives 15 March of this year in
        ' June, but 15 March of last year in February.
        If DateDiff(DateInterval.Day, ldteFechaDUIngreso, Date.Now) > 0 Then
            FechaAniversario = ldteFechaDUIngreso
        Else
            If ldtMonth = 2 And ldtDay = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    lstrFecha = ldtDay - 1 & "/" & ldtMonth & "/" & Date.Now.Year - 1
                Else
                    lstrFecha = ldtDay & "/" & ldtMonth & "/" & Date.Now.Year - 1
                End If
            Else
                lstrFecha = ldtDay & "/" & ldtMonth & "/" & Date.Now.Year - 1
            End If
            FechaAniversario = Convert.ToDateTime(lstrFecha)
        End If

        Return FechaAniversario
    End Function

#End Region

End Class
