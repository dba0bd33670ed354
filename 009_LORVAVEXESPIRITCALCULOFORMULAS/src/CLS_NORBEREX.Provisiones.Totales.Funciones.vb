' Calculates payroll totals for one worker and period by reading and writing the Total of concepts
' looked up by key in the shared concept collection, so results pass between functions only
' through that collection. The order of calls matters: c_PERC_PERCEPCIONES_ and
' c_DEDU_DEDUCCIONES_ must fill PERC and DEDU before the payment functions split PERC minus DEDU
' by the worker's TipoPago, and EXEN must be filled before c_EXEN_DEDUCIBLE_ splits it. Where a
' concept is Capturado, the first nonzero of Cap1, Cap2 and Cap3 replaces the calculated amount.
' The public functions assign no return value, and each one catches its own exceptions and shows a
' message box, which leaves any totals already written in place.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports MINETRA.PROCNOM.IO.ESPIRIT.IO_TABLAS

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets SAR to 2% of an integrated salary times a day count and adds the same amount to PIPRCV.
    ''' When SAR is captured, the captured amount is used instead and PIPRCV is left alone.
    ''' </summary>
    Public Function c_SAR_ProvisionSAR(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim mvarPeriodo As CLS_PERIODO
            Dim mvarConceptos As CLS_COLLECTION_CONCEPTOS
            Dim mvarTrabajador As CLS_TRABAJADORc
            Dim mCON As CLS_CONCEPTO
            Dim DiasViga As Integer
            Dim DiasVaca As Integer
            Dim DiasPend As Integer
            Dim Faltas As Integer
            Dim DiasIncapacidad As Integer
            Dim DiasMov As Integer
            Dim DiasMovi As Integer
            Dim DiasAusentismos As Integer
            Dim Diass As Integer
            Dim DiasInca As Integer
            Dim DiasMovimientoTrabajador As Double
            Dim SalarioMov As Double
            Dim SalarioMovAnt As Double
            Dim DiasTrabajadosAjustado As Double
            Dim mvarProvision As Double
            Dim curSueldoIntegrado As Double


            mvarPeriodo = mPERIODO
            mvarConceptos = mCONCEPTOS
            mvarTrabajador = mTRABAJADOR

            mCON = mCONCEPTOS("SAR")
            DiasViga = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total
            DiasVaca = mCONCEPTOS("DVAC").Total
            DiasPend = mCONCEPTOS("DPEND").Total
            DiasIncapacidad = mCONCEPTOS("DINCAP").Total
            DiasMov = mCONCEPTOS("DIASM").Total
            DiasMovi = mCONCEPTOS("DIAST").Total
            DiasAusentismos = mCONCEPTOS("DAUS").Total
            ' When DAUS holds a negative count, as c_NO_CALCULADO_INCAPACITADO writes it, adding
            ' Diass below lowers the day count instead of raising it.
            Diass = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total
            DiasInca = mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIAST").Total
            ' The first nonzero capture wins. For example, Cap1 = 0, Cap2 = 150 and Cap3 = 90 give
            ' 150, and all three at zero give 0.
            If mCON.Capturado = True Then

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
                ' When concept 50 is captured, the base days are the worker's DiasTrabajados minus
                ' the DVAC total. Otherwise they are DVIG plus DICG minus the worker's incapacity
                ' and absence days.
                If mvarConceptos("50").Capturado = True Then
                    DiasTrabajadosAjustado = (mvarTrabajador.DiasTrabajados - mvarConceptos("DVAC").Total)
                Else
                    DiasTrabajadosAjustado = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                End If

                ' With a movement in the period, the days before the movement are paid at
                ' SalarioIntegradoAnterior and the movement days at the current SueldoIntegrado.
                ' For example, 15 adjusted days, 5 movement days, a previous salary of 400 and a
                ' current salary of 500 (no vacation, pending or DAUS/DIPE days) give 400*10*0.02
                ' = 80 plus 500*5*0.02 = 50, so 130.
                If mvarTrabajador.MovimientoEnPeriodoActual(mvarTrabajador, mvarPeriodo.FechaInicial, mvarPeriodo.FechaFinal) = True Then
                    ' SalarioMov holds a day count: the adjusted days minus the worker's movement
                    ' days.
                    SalarioMov = DiasTrabajadosAjustado - mvarTrabajador.DiasMovimiento
                    DiasMovimientoTrabajador = mvarTrabajador.DiasMovimiento
                    SalarioMovAnt = mvarTrabajador.SalarioIntegradoAnterior
                    ' Vacation, pending and DAUS/DIPE days are added only to the movement days
                    ' below, at the current salary.
                    mCON.Total = SalarioMovAnt * (SalarioMov) * 0.02
                    curSueldoIntegrado = mvarTrabajador.SueldoIntegrado
                    mCON.Total = mCON.Total + (curSueldoIntegrado * (DiasMovimientoTrabajador + DiasVaca + DiasPend + Diass) * 0.02)
                    ' PIPRCV is not reset here, so every call adds SAR to it again.
                    mvarConceptos("PIPRCV").Total = mvarConceptos("PIPRCV").Total + mCON.Total
                Else
                    ' Without a movement, every day is paid at the current salary. For example,
                    ' 500 * (15 + 0 + 0 + 0) * 0.02 = 150.
                    mCON.Total = mTRABAJADOR.SueldoIntegrado * (DiasViga + DiasVaca + DiasPend + Diass) * 0.02
                    mvarConceptos("PIPRCV").Total = mvarConceptos("PIPRCV").Total + mCON.Total
                End If
                ' A negative SAR was already added to PIPRCV, so subtracting it here cancels that
                ' addition before SAR is floored at zero. For example, SAR = -20 adds -20 and then
                ' subtracts -20, which leaves PIPRCV unchanged and sets SAR to 0.
                mvarConceptos("PIPRCV").Total = mvarConceptos("PIPRCV").Total - IIf(mCON.Total < 0, mCON.Total, 0)
                mCON.Total = IIf(mCON.Total < 0, 0, mCON.Total)


            End If

        Catch ex As Exception
            MessageBox.Show("c_SAR_ProvisionSAR : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Resets PERC and NOGR and rebuilds both from the collection, so running it again gives the
    ''' same totals instead of adding to them.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_CONCEPTO

        Try

            mCONCEPTOS("PERC").Total = 0
            mCONCEPTOS("NOGR").Total = 0

            For Each mCON In mCONCEPTOS
                ' Only perceptions flagged Totaliza count toward PERC. Because And does not
                ' short-circuit, both sides are tested for every concept.
                If mCON.TipoConcepto.Trim = "P" And mCON.Totaliza = True Then
                    mCONCEPTOS("PERC").Total = mCONCEPTOS("PERC").Total + mCON.Total
                End If


                ' This test ignores Totaliza, so an AJUSTE perception goes into NOGR even when it
                ' is kept out of PERC, and goes into both when it totalizes.
                If mCON.TipoConcepto.Trim = "P" And mCON.ClaseCon.Trim = "AJUSTE" Then

                    mCONCEPTOS("NOGR").Total = mCONCEPTOS("NOGR").Total + mCON.Total

                End If

            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds DEDU from zero as the sum of deduction concepts flagged Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mCON As CLS_CONCEPTO
        Try

            mCONCEPTOS("DEDU").Total = 0

            For Each mCON In mCONCEPTOS
                If mCON.TipoConcepto.Trim = "D" And mCON.Totaliza = True Then
                    mCONCEPTOS("DEDU").Total = mCONCEPTOS("DEDU").Total + mCON.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets CHEQ to its captured amount, or to the net PERC minus DEDU for card or cheque payment.
    ''' Any other pay type leaves CHEQ as it was.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("CHEQ").Capturado = True Then

                    If .Item("CHEQ").Cap1 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    ElseIf .Item("CHEQ").Cap2 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap2
                    ElseIf .Item("CHEQ").Cap3 <> 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap3
                    ' This branch is reached only when all three captures are zero, so it stores
                    ' zero.
                    ElseIf .Item("CHEQ").Cap1 = 0 Then
                        .Item("CHEQ").Total = .Item("CHEQ").Cap1
                    End If

                Else
                    ' TipoPago is trimmed and upper-cased, so the comparison ignores case and
                    ' padding.
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                        .Item("CHEQ").Total = .Item("PERC").Total - .Item("DEDU").Total
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For card or cheque payment only, sets CHEQ1 to PERC minus concepts 51, 59, 65 and REDO.
    ''' Captures are not consulted, and other pay types leave CHEQ1 unchanged.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ1").Total = mCONCEPTOS.Item("PERC").Total - (mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("59").Total + mCONCEPTOS.Item("65").Total + mCONCEPTOS.Item("REDO").Total)

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets TOTA the same way CHEQ is set, but computes the net only for EFECTIVO payment. Other
    ''' pay types keep the existing TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("TOTA").Capturado = True Then

                    If .Item("TOTA").Cap1 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    ElseIf .Item("TOTA").Cap2 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap2
                    ElseIf .Item("TOTA").Cap3 <> 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap3
                    ElseIf .Item("TOTA").Cap1 = 0 Then
                        .Item("TOTA").Total = .Item("TOTA").Cap1
                    End If

                Else
                    If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                        .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total

                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Clears CHEQ, TOTA and TARJ and puts the whole net into the one that matches the pay type,
    ''' ignoring any captures. For example, PERC 1000 and DEDU 250 with TARJETA give TARJ 750 and
    ''' the other two 0. An unrecognised pay type leaves all three at zero.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mvarImpPagar As Double
                mvarImpPagar = .Item("PERC").Total - .Item("DEDU").Total

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = mvarImpPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = mvarImpPagar
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = mvarImpPagar
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sums Exento over perceptions with a nonzero Total, plus concept 49 whatever its type or
    ''' total. Because both tests sit in one condition, concept 49 is counted only once.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCON As CLS_CONCEPTO
            Dim SumatoriaExento As Double

            SumatoriaExento = 0
            For Each mCON In mCONCEPTOS
                If (mCON.TipoConcepto.Trim = "P" And mCON.Total <> 0) Or (mCON.Clave.Trim = "49") Then
                    SumatoriaExento = SumatoriaExento + mCON.Exento
                End If
            Next

            mCONCEPTOS("EXEN").Total = SumatoriaExento


        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Splits EXEN by the percentage FactorSubcidio. For example, EXEN 1000 and a factor of 30 give
    ''' EXDED 300 and EXNDE 700. With a factor of zero, both keep their previous values.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim PorcentajeExento As Double
                Dim ExentoDeducible As Double
                Dim ExentoNoDeducible As Double
                If gPARAMS02.FactorSubcidio <> 0 Then
                    PorcentajeExento = gPARAMS02.FactorSubcidio / 100

                    ExentoDeducible = .Item("EXEN").Total * PorcentajeExento
                    ExentoNoDeducible = .Item("EXEN").Total - ExentoDeducible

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
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds 2%SN from zero over the perceptions named in Conceptos2pSn.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCon As CLS_CONCEPTO
            Dim Clave As String

            mCONCEPTOS("2%SN").Total = 0

            For Each mCon In mCONCEPTOS
                ' The surrounding commas match a whole key in the comma-separated list
                ' Conceptos2pSn, so every key in that list must be followed by a comma.
                Clave = "," & mCon.Clave.Trim & ","
                ' Spaces are removed and a leading comma is added, so a list of "10, 12," becomes
                ' ",10,12," and matches ",12," but not ",1,". InStr returns a position, and And
                ' with True (-1) keeps that position nonzero, so the test passes only when the key
                ' is found and the other three checks hold.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), Clave) And _
                            mCon.TipoConcepto.Trim = "P" And _
                            mCon.Total <> 0 And _
                            mCon.Totaliza = True Then

                    ' The rate is multiplied in directly, so a rate of 0.02 on a total of 1000
                    ' adds 20.
                    mCONCEPTOS("2%SN").Total = mCONCEPTOS("2%SN").Total + (mCon.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Stores the worker's incapacity and absence days as negative totals and vacation days as
    ''' positive. For example, 3 incapacity days give DINCAP = -3. It then zeroes CHEQ for card or
    ''' cheque payment and TOTA for any other pay type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad * -1

                .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo * -1


                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCon As CLS_CONCEPTO

            For Each mCon In mCONCEPTOS

                If InStr(gPARAMS02.ConceptosIETU, mCon.Clave.Trim) <> 0 Then
                    'Concepto del IETU
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only perceptions still at zero are touched, so totals already calculated keep their Exento
    ''' and Gravado. A captured concept takes its first nonzero capture.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCON As CLS_CONCEPTO

        Try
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
                    ' Every zero-total perception gets Exento reset, whether captured or not.
                    mCON.Exento = 0
                    ' ClaseCon must equal "NORMAL" exactly, without trimming, for Gravado to take
                    ' the whole total. Any other value gives 0.
                    mCON.Gravado = IIf(mCON.ClaseCon = "NORMAL", mCON.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the taxable part of one concept (Total minus Exento) to PGR1, PGR2 or PGR3, chosen by
    ''' its Reglamento code. Other codes add nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            '+++ UTILIZA EL PARAMETRO: REGLAMENTO
            '
            '    (1) SUELDO (quincena) PGR1
            '    (2) HORAS_EXTRAS PGR2
            '    (3) 6% AGUINALDO PGR3

            '80, 79, 86

            Select Case mCONCEPTO.Reglamento

                Case 80 'SUELDO
                    ' For example, Total 1200 and Exento 200 add 1000 to PGR1. Nothing here resets
                    ' the PGR totals, so calling twice for one concept adds its amount twice.
                    mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 86 'SEIS
                    mCONCEPTOS("PGR2").Total = mCONCEPTOS("PGR2").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

                Case 79 'AGUINALDO
                    mCONCEPTOS("PGR3").Total = mCONCEPTOS("PGR3").Total + (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Handles every deduction, not only those still at zero, so captured amounts overwrite
    ''' existing totals on each run. An uncaptured deduction changes only when AplicaSaldos is set
    ''' and the concept keeps a balance.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCON As CLS_CONCEPTO

        Try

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
                    ElseIf AplicaSaldos Then
                        If mCON.IsManejaSaldo Then
                            ' fnCALCULaSALDoCONCEPTo works out the total from mSALDOS and
                            ' Operacion.
                            MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(mCON, mSALDOS, Operacion)
                        End If
                    End If
                    mCON.Exento = 0
                    mCON.Gravado = 0
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent past anniversary of FechaIngreso, measured from the current system
    ''' date. It has no Try block, so a parse failure goes to the caller.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim CadenaFecha As String
        Dim FechaIngresoTemp As Date
        Dim Dia As Integer
        Dim Mes As Integer
        Dim Year As Integer



        Mes = FechaIngreso.Month
        Dia = FechaIngreso.Day


        ' An anniversary on 29 February falls on the 28th in a non-leap year.
        If (Mes = 2 And Dia = 29) Then
            If DateTime.IsLeapYear(System.DateTime.Now.Year) = False Then
                CadenaFecha = Dia - 1 & "/" & Mes & "/" & System.DateTime.Now.Year.ToString
            Else
                CadenaFecha = Dia & "/" & Mes & "/" & System.DateTime.Now.Year.ToString
            End If

        Else
            CadenaFecha = Dia & "/" & Mes & "/" & System.DateTime.Now.Year.ToString
        End If

        ' The string is in day/month/year order, and Convert.ToDateTime parses it with the current
        ' culture, so this relies on a culture that reads the day first.
        FechaIngresoTemp = Convert.ToDateTime(CadenaFecha)
        ' The date is used only if it is strictly before today. On the anniversary itself the
        ' difference is zero, so the previous year's date is returned.
        If CInt(DateDiff(DateInterval.Day, FechaIngresoTemp, System.DateTime.Now)) > 0 Then
            fnUltimoAniversario = FechaIngresoTemp
        Else
            If (Mes = 2 And Dia = 29) Then
                If DateTime.IsLeapYear(System.DateTime.Now.Year - 1) = False Then
                    ' The & operator binds more loosely than -, so the year is reduced by one
                    ' before the string is built.
                    CadenaFecha = Dia - 1 & "/" & Mes & "/" & System.DateTime.Now.Year - 1
                Else
                    CadenaFecha = Dia & "/" & Mes & "/" & System.DateTime.Now.Year - 1
                End If

            Else
                CadenaFecha = Dia & "/" & Mes & "/" & System.DateTime.Now.Year - 1
            End If
            fnUltimoAniversario = Convert.ToDateTime(CadenaFecha)
        End If


    End Function
End Class
