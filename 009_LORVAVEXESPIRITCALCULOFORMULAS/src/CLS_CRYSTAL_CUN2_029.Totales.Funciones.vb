' Computes payroll totals for one worker inside a shared collection of concepts, which are looked
' up by short keys such as PERC, DEDU, EXEN and CHEQ. Every routine reads totals that other
' routines wrote earlier and writes its own results back into the same collection, so call order
' matters. For example, DEDU must be summed before the net-pay routines subtract it, and EXEN must
' exist before it is split into deductible and non-deductible parts. Rates and concept lists come
' from the global gPARAMS02. Each routine catches its own exceptions and shows a message box, so a
' failure leaves whatever totals had already been written.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.BD_LORVAVEX.BASE_DE_DATOS
Imports LORVAVEX.ESPIRIT.MODULOS_COMUNES
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_NOMINA

Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sums the totals of every deduction concept (type "D") flagged Totaliza into the DEDU total.
    ''' The result is written into the collection rather than returned.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            ' Clearing DEDU first keeps a repeated call from piling new sums on top of the
            ' previous run.
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' VB's And evaluates both sides, so TipoConcepto and Totaliza are read for every
                ' concept in the loop.
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza = True Then

                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes net pay (perceptions minus deductions) to exactly one of TARJ, CHEQ or TOTA according
    ''' to the worker's pay type.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim TotalxPagar As Double

                ' Relies on PERC and DEDU having been computed earlier in the run. A negative
                ' result is stored unchanged in the chosen payment concept.
                TotalxPagar = (.Item("PERC").Total - .Item("DEDU").Total)

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                ' The pay type is trimmed and upper-cased before comparing, so " cheque " matches
                ' CHEQUE. With PERC 10000 and DEDU 2500, CHEQ becomes 7500 and the other two stay
                ' 0. Any unlisted pay type leaves all three at 0.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then

                    .Item("TARJ").Total = TotalxPagar

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                    .Item("CHEQ").Total = TotalxPagar

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    .Item("TOTA").Total = TotalxPagar

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same routing as the previous routine, plus overdraft handling whenever the worker has
    ''' deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                Dim TotalxPagar As Double
                TotalxPagar = (.Item("PERC").Total - .Item("DEDU").Total)

                ' A Double used as a condition is True when it is nonzero. When DEDU is 0, neither
                ' CreaSobreGiro nor SGIRO is touched, so SGIRO keeps its earlier value.
                If .Item("DEDU").Total Then

                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, _
                                                mPERIODO.SecuenciaActual, _
                                                TotalxPagar, _
                                                mPERIODO.Clave.Trim)

                    ' SGIRO holds the overdraft as a positive amount. With PERC 3000 and DEDU 3500
                    ' the net is -500 and SGIRO becomes 500, while the payment concept still
                    ' receives -500.
                    If TotalxPagar < 0 Then
                        Dim meSOBREGIRO As Double
                        meSOBREGIRO = TotalxPagar * -1
                        .Item("SGIRO").Total = meSOBREGIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then

                    .Item("TARJ").Total = TotalxPagar

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                    .Item("CHEQ").Total = TotalxPagar

                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                    .Item("TOTA").Total = TotalxPagar

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only for card or cheque pay: CHEQ1 is perceptions minus concepts 51, 59, 65 and REDO. For
    ''' any other pay type, CHEQ1 is left as it was, not zeroed.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
                UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                With mCONCEPTOS

                    ' With PERC 8000, 51 = 500, 59 = 200, 65 = 300 and REDO = 0, CHEQ1 = 8000 -
                    ' 1000 = 7000.
                    .Item("CHEQ1").Total = .Item("PERC").Total _
                                           - (.Item("51").Total + _
                                              .Item("59").Total + _
                                              .Item("65").Total + _
                                              .Item("REDO").Total)

                End With

            Else

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For cash pay only, TOTA is set to PERC minus DEDU. Other pay types leave TOTA untouched.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, _
               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

                With mCONCEPTOS

                    .Item("TOTA").Total = .Item("PERC").Total - _
                                         .Item("DEDU").Total

                End With

            Else

            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds up the exempt portions into EXEN. The sum is built in a local variable and then
    ''' assigned, so no reset of EXEN is needed.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mEXEN_CALCULA As Double = 0
            For Each mCONCEPTO In mCONCEPTOS

                ' And binds tighter than Or, so this reads as (perception with nonzero total) Or
                ' key "49". Concept 49 therefore contributes its Exento whatever its type or
                ' total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And _
                    mCONCEPTO.Total <> 0 Or
                    mCONCEPTO.Clave.Trim = "49" Then
                    mEXEN_CALCULA += mCONCEPTO.Exento
                End If

            Next
            mCONCEPTOS.Item("EXEN").Total = mEXEN_CALCULA


        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Splits EXEN into a deductible part (EXDED) and a non-deductible part (EXNDE) using the
    ''' subsidy percentage.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When FactorSubcidio is 0, EXDED and EXNDE keep their previous values instead of
                ' being cleared.
                If gPARAMS02.FactorSubcidio <> 0 Then

                    ' The parameter is a percentage. With FactorSubcidio 40 and EXEN 1000, EXDED =
                    ' 400 and EXNDE = 600.
                    Dim Factor As Double = gPARAMS02.FactorSubcidio / 100

                    Dim ExentoDeduc As Double = .Item("EXEN").Total * Factor
                    Dim ExentoNoDeduc As Double = .Item("EXEN").Total - ExentoDeduc

                    .Item("EXDED").Total = ExentoDeduc
                    .Item("EXNDE").Total = ExentoNoDeduc

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the taxable-perception calculation to GENERA_PERCEPCION_GRAVADA_ and reports any
    ''' exception under this routine's name.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, _
                                       mPERIODO, _
                                       mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Builds the payroll-tax amount (2%SN), its base (B2%N) and the IETU base (BIETU) from the
    ''' concept lists held in gPARAMS02.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCLAVE As String

            ' All three targets are zeroed before the loop so that the += accumulations start
            ' fresh on each call.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0


            For Each mCONCEPTO In mCONCEPTOS
                ' Wrapping the key in commas keeps a key such as "5" from matching inside "51".
                ' With list "51,59", the search text is ",51,59" and ",5," is not found.
                mCLAVE = mCONCEPTO.Clave.Trim + ","
                ' InStr returns a position, and it is combined bitwise with the Boolean tests,
                ' where True is -1. A found key together with all three tests true gives a nonzero
                ' value; any false test gives 0.
                If InStr("," + Replace(gPARAMS02.Conceptos2pSn, " ", ""), _
                                "," + mCLAVE) _
                                And (mCONCEPTO.TipoConcepto.Trim = "P") _
                                And (mCONCEPTO.Total <> 0) _
                                And mCONCEPTO.Totaliza Then

                    ' Each qualifying perception adds its total times the rate to 2%SN and its
                    ' plain total to the base. A total of 5000 with a rate of 0.02 adds 100 and
                    ' 5000.
                    mCONCEPTOS.Item("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS.Item("B2%N").Total += (mCONCEPTO.Total)

                End If

                ' The IETU base matches the whole key in the comma-separated list and ignores
                ' type and Totaliza, so any listed concept adds to BIETU, including deductions.
                If InStr("," + Replace(gPARAMS02.ConceptosIETU, " ", "") + ",", "," + mCONCEPTO.Clave.Trim + ",") <> 0 Then

                    mCONCEPTOS.Item("BIETU").Total += (mCONCEPTO.Total)

                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, then clears the
    ''' net-pay concept.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque pay both clear CHEQ. Every other pay type, including an empty one,
            ' clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or
               UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                mCONCEPTOS.Item("CHEQ").Total = 0

            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Derives the foreign-currency amount 01A and then fills concepts 61 and 50 from it. Inside
    ''' the inner With, .Item refers to mCONCEPTOS.
    ''' </summary>
    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
                With mCONCEPTOS
                    Dim DiasMes As Double
                    Dim DiasPeriodoAguinaldo As Double
                    Dim DiasPorPagarAguinaldo As Double
                    Dim Concepto_50_Excedente As Double

                    DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    Concepto_50_Excedente = mCONCEPTOS("50").Total

                    ' Nothing runs unless at least one capture field of 01A is nonzero.
                    If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then

                        ' Cap1 is converted with the exchange rate, while Cap3 is taken as is. If
                        ' only Cap2 is set, 01A is not recalculated and DiasPorPagarAguinaldo
                        ' stays 0. With Cap1 200 and TipoCambio 20, 01A = 4000 and half of it is
                        ' 2000.
                        If .Item("01A").Cap1 Then

                            .Item("01A").Total = (.Item("01A").Cap1 * gPARAMS02.TipoCambio)
                            DiasPorPagarAguinaldo = (.Item("01A").Total / 2)

                        ElseIf .Item("01A").Cap3 Then

                            .Item("01A").Total = (.Item("01A").Cap3)
                            DiasPorPagarAguinaldo = (.Item("01A").Total / 2)

                        End If

                        ' A captured value for 61 wins, checked in the order Cap1, Cap2, Cap3.
                        If .Item("61").Cap1 Then

                            .Item("61").Total = .Item("61").Cap1

                        ElseIf .Item("61").Cap2 Then

                            .Item("61").Total = .Item("61").Cap2

                        ElseIf .Item("61").Cap3 Then

                            .Item("61").Total = .Item("61").Cap3

                        Else

                            ' Continuing the example, with 65A = 300, 61 = 2000 - 300 = 1700.
                            ' Storing the result in Cap1 with Capturado set means a later call
                            ' takes the first branch and reuses it.
                            .Item("61").Total = DiasPorPagarAguinaldo - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)

                        End If


                        ' A captured Cap1 is reduced by the CHEQ total and written back to Cap1.
                        ' The subtraction therefore applies to whatever Cap1 holds at the time of
                        ' each call.
                        If .Item("50").Cap1 Then

                            .Item("50").Cap1 = .Item("50").Cap1 - mCONCEPTOS("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)

                        ElseIf .Item("50").Cap2 Then

                            .Item("50").Total = .Item("50").Cap2

                        ElseIf .Item("50").Cap3 Then

                            .Item("50").Total = .Item("50").Cap3

                        Else

                            ' With no capture, 50 is 61 minus CHEQ. With 61 = 1700 and CHEQ =
                            ' 1200, 50 = 500, and it is recorded as a captured incidence.
                            .Item("50").Cap1 = .Item("61").Total - mCONCEPTOS("CHEQ").Total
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
    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCLAVE As String
        Try
            For Each mCONCEPTO As CLS_CONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0 Then

                End If
            Next


        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills in perceptions that still have a zero total from their captured values and resets
    ''' their tax split. Perceptions that already have a nonzero total are skipped entirely, keeping
    ''' their Exento and Gravado.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                               ByVal Operacion As String)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS

                ' The type test is case-insensitive here, unlike the exact "P" comparisons in the
                ' total routines above.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper() = "P" And _
                    mCONCEPTO.Total = 0 Then

                    ' Capture fields are tried in the order Cap1, Cap2, Cap3, and the first
                    ' nonzero one becomes the total.
                    If mCONCEPTO.Capturado = True Then
                        If mCONCEPTO.Cap1 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                    ' Every zero-total perception, captured or not, gets Exento 0. It is fully
                    ' taxable only when ClaseCon is exactly "NORMAL"; otherwise Gravado is 0.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Adds a concept's taxable amount (Total minus Exento) to PGR1, PGR2 or PGR3 according to its
    ''' Reglamento code. Nothing here resets those targets, so calling it twice for the same concept
    ''' adds the amount twice.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Total 1000 with Exento 300 and Reglamento 86 adds 700 to PGR2. Codes other than
                ' 80, 86 and 79 add nothing.
                Select Case mCONCEPTO.Reglamento

                    Case 80
                        .Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                    Case 86
                        .Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                    Case 79
                        .Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

                End Select


            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the total of every deduction concept, from captures or from balances, and clears its
    ''' tax split.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                           ByVal AplicaSaldos As Boolean, _
                           ByVal Operacion As String)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            For Each mCONCEPTO In mCONCEPTOS

                If mCONCEPTO.TipoConcepto.Trim.ToUpper() = "D" Then

                    ' Unlike perceptions, deductions are processed whatever their current total,
                    ' so a captured value overwrites an existing total.
                    If mCONCEPTO.Capturado = True Then

                        If mCONCEPTO.Cap1 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If

                    Else
                        ' Balance handling applies only to uncaptured deductions, and only when
                        ' the caller passes AplicaSaldos and the concept manages a balance.
                        If AplicaSaldos = True Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If

            Next

        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the most recent past anniversary of FechaIngreso: this year's date if it has passed,
    ''' otherwise last year's.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        Dim Aniversario As String
        ' A 29 February hire date becomes 28 February in a non-leap year, so the date string is
        ' always valid.
        If Month(FechaIngreso) = 2 And DateAndTime.Day(FechaIngreso) = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                Aniversario = CStr(DateAndTime.Day(FechaIngreso) - 1) + "/" + Month(FechaIngreso).ToString + "/" + Date.Now.Year.ToString
            Else
                Aniversario = DateAndTime.Day(FechaIngreso).ToString + "/" + Month(FechaIngreso).ToString + "/" + Date.Now.Year.ToString
            End If
        Else
            Aniversario = DateAndTime.Day(FechaIngreso).ToString + "/" + Month(FechaIngreso).ToString + "/" + Date.Now.Year.ToString
        End If


        Dim AniversarioDate As DateTime
        ' Convert.ToDateTime parses using the current culture. The string is built day/month/year,
        ' so the result depends on the culture reading the day first.
        AniversarioDate = Convert.ToDateTime(Aniversario)

        ' Hired 15/3/2010: in June this returns 15 March of the current year. In January, DateDiff
        ' is not positive, and the routine falls back to the previous year.
        If DateDiff(DateInterval.Day, AniversarioDate, Date.Now) > 0 Then
            Return AniversarioDate
        Else
            ' Repeats the 29 February rule for the previous year, whose leap status can differ
            ' from the current year's.
            If Month(FechaIngreso) = 2 And DateAndTime.Day(FechaIngreso) = 29 Then
                If Not Date.IsLeapYear((Date.Now.Year - 1)) Then
                    Aniversario = CStr(DateAndTime.Day(FechaIngreso) - 1) + "/" + Month(FechaIngreso).ToString + "/" + CStr(Date.Now.Year - 1)
                Else
                    Aniversario = DateAndTime.Day(FechaIngreso).ToString + "/" + Month(FechaIngreso).ToString + "/" + CStr(Date.Now.Year - 1)
                End If
            Else
                Aniversario = DateAndTime.Day(FechaIngreso).ToString + "/" + Month(FechaIngreso).ToString + "/" + CStr(Date.Now.Year - 1)
            End If
            Return Convert.ToDateTime(Aniversario)
        End If

    End Function
End Class
