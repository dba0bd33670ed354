' Computes a worker's payroll totals by reading and overwriting the Total, Cap1 to Cap3, Exento
' and Gravado fields of concepts in a shared collection that is keyed by codes such as "PERC",
' "DEDU", "CHEQ" and "EXEN". Several formulas consume totals that other formulas produce: net pay
' needs DEDU and PERC already summed, and the exempt split needs EXEN already summed. Callers must
' therefore run them in that dependency order. Global parameters in gPARAMS02 supply percentages,
' an exchange rate and comma-separated concept lists. Every method except fnUltimoAniversario
' wraps its body in Try/Catch, shows any error in a message box and returns normally, so a failing
' step leaves the totals partly updated and the run continues.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Math
Imports System.Globalization
Imports MinetraCore.v5._2._5._2
Imports MinetraLogic.v5._2._5._2
Imports Procnasa.v5._2._5._2

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    'DEDU NO SE DEJA MANEJAR SALDO! 
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' DEDU is set to zero before the loop, so calling this again recomputes the sum rather
        ' than adding to the old value. Only concepts whose type trims to "D" and whose Totaliza
        ' flag is set are counted: two such deductions of 100 and 50 give DEDU 150.
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTOS.Item("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Net pay is PERC minus DEDU, so both must already hold this period's sums. For
                ' example, PERC 5000 and DEDU 1200 give 3800.
                Dim NOMI_ELEC As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' All three payment slots are cleared first so that only the one matching the
                ' payment type holds the net. A TipoPago other than the three names leaves all
                ' three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' TipoPago is trimmed and uppercased before comparing, so values such as " tarjeta
                ' " still select the card slot.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NOMI_ELEC
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NOMI_ELEC
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NOMI_ELEC
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim NOMI_ELEC As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' When DEDU is nonzero, the signed net is passed to CreaSobreGiro. SGIRO then gets
                ' the magnitude of a negative net, or zero otherwise: PERC 1000 and DEDU 1300 give
                ' a net of -300 and SGIRO 300. When DEDU is zero, SGIRO keeps its previous value.
                If .Item("DEDU").Total <> 0 Then
                    ' SUCEDE CUANDO EL SALARIO DEL PERIODO ES NEGATIVO (* LO CONVIERTO EN POSITIVO Y LO PASO AL SUPERAVIT *) 
                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, NOMI_ELEC, mPERIODO.Clave.Trim)
                    If NOMI_ELEC < 0 Then
                        Dim NOMI_ELEC_SG As Double = NOMI_ELEC * -1
                        .Item("SGIRO").Total = NOMI_ELEC_SG
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If

                ' As in c_CHEQ_NOMINA_ELECTRONICA_, the payment slot receives the signed net, so
                ' in the overdraft case above the slot receives -300.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = NOMI_ELEC
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = NOMI_ELEC
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = NOMI_ELEC
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' For card or cheque payment only, CHEQ1 is PERC minus the sum of concepts 51, 59, 65
            ' and REDO, not minus DEDU. For example, 8000 - (500 + 300 + 200 + 0) gives 7000. For
            ' any other payment type, CHEQ1 is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' TOTA is written only for cash payment. For other payment types it keeps whatever an
            ' earlier formula left there.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    'EXENTOS DIAS_TRABAJADOS
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTotal As Double

            mTotal = 0
            For Each mCONCEPTO In mCONCEPTOS
                ' Exento is summed for perceptions with a nonzero Total, and also for concept "49"
                ' whatever its type or total, because the clave test is outside the parenthesised
                ' perception test.
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or mCONCEPTO.Clave.Trim = "49" Then
                    mTotal += mCONCEPTO.Exento
                End If
            Next
            ' EXEN is overwritten with the fresh sum rather than accumulated.
            mCONCEPTOS.Item("EXEN").Total = mTotal
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    'SUBSIDIO AL EMPLEO 
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' FactorSubcidio is a percentage: 30 becomes 0.30, so EXEN 2000 gives EXDED 600
                ' and EXNDE 1400. When the factor is zero, both EXDED and EXNDE keep their
                ' previous values. EXEN must already be computed.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim PORCIEN_SUPERiOR As Double = gPARAMS02.FactorSubcidio / 100
                    Dim EXDED_ As Double = .Item("EXEN").Total * PORCIEN_SUPERiOR
                    Dim EXNDE_ As Double = .Item("EXEN").Total - EXDED_
                    .Item("EXDED").Total = EXDED_
                    .Item("EXNDE").Total = EXNDE_
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    'la percepcion gravada es igual al total menos el exento
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' All the work is delegated with the same three arguments, and any exception it raises
            ' is reported under this function's name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                Dim CON_CLAVE As String
                ' The three accumulators are zeroed before the loop because the loop only adds to
                ' them.
                .Item("2%SN").Total = 0
                .Item("B2%N").Total = 0
                .Item("BIETU").Total = 0
                For Each mCONCEPTO In mCONCEPTOS
                    ' A comma is appended, and one is put before the key and the list, so that
                    ' a key matches only a whole entry: ",1," is not found in ",01,". This
                    ' relies on every key in Conceptos2pSn being followed by a comma.
                    CON_CLAVE = mCONCEPTO.Clave.Trim & ","
                    'CALCULA 2PORCIENTO
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CON_CLAVE) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And (mCONCEPTO.Totaliza)) Then
                        ' Under Option Strict Off, the InStr position is combined bitwise with the
                        ' Boolean tests, where True is -1. The If therefore holds exactly when the
                        ' key is found and the concept is a perception with a nonzero Total that
                        ' totalises. Unlike FactorSubcidio, the rate is used directly as a
                        ' multiplier: a total of 10000 at 0.02 adds 200 to 2%SN and 10000 to the
                        ' base B2%N.
                        .Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
                        .Item("B2%N").Total += mCONCEPTO.Total
                    End If
                    'CALCULA IETU
                    If (InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") <> 0) Then
                        .Item("BIETU").Total += mCONCEPTO.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Incapacity and absence days are copied from the worker into DINCAP and DAUS.
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' Both CHEQ and TARJ are cleared for card or cheque.
                    .Item("CHEQ").Total = 0
                    .Item("TARJ").Total = 0
                Else
                    ' Any payment type other than card or cheque, including an empty one, clears
                    ' only TOTA.
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasMes As Integer
            With mPERIODO
                DiasMes = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
            End With
            Dim DiasPagadosAguinaldo As Double
            With mCONCEPTOS
                DiasPagadosAguinaldo = .Item("50").Total 'aguinaldo
                ' Nothing below runs unless at least one capture of 01A is nonzero. In that case
                ' 01A, 61 and 50 keep their previous values.
                If (.Item("01A").Cap1 <> 0) Or (.Item("01A").Cap2 <> 0) Or (.Item("01A").Cap3 <> 0) Then
                    'suponemos que debe ser igual a la quincal tomando en cuenta sus dias de pago
                    Dim SueldoQuincenalMM As Double
                    ' Captures are taken in priority order Cap1, Cap2, Cap3, and the first nonzero
                    ' one wins. Each branch sets the half-month salary to half of the resulting
                    ' 01A total.
                    If .Item("01A").Cap1 <> 0 Then
                        ' Cap1 is taken as a foreign amount and converted. For example, Cap1
                        ' 1000 at TipoCambio 20 gives 20000, and the half-month salary is
                        ' 10000. Cap2 and Cap3 are taken as amounts directly.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        SueldoQuincenalMM = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                        SueldoQuincenalMM = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        SueldoQuincenalMM = .Item("01A").Total / 2
                    End If

                    ' The 61 amount comes from the first nonzero capture. Otherwise it is derived
                    ' as the half-month salary minus 65A: for example, 10000 - 1500 gives 8500.
                    ' The derived value is then stored back as Cap1, marked Capturado and recorded
                    ' with InsertIncidencia, so a later call takes the Cap1 branch and keeps 8500
                    ' even if 01A changes.
                    If .Item("61").Cap1 <> 0 Then
                        'Excedente
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf Not .Item("61").Cap2 = 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf Not .Item("61").Cap3 = 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = SueldoQuincenalMM - .Item("65A").Total
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                    ' Cap1 of 50 is reduced by CHEQ's current Total and stored back, so every call
                    ' subtracts CHEQ again. CHEQ must already hold this period's value.
                    If .Item("50").Cap1 <> 0 Then
                        .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        'Dias
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        'Importe
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' With no captures, 50 is 61 minus CHEQ: 8500 - 6000 gives 2500. That
                        ' value is stored as a captured Cap1 in the same way as 61 above.
                        .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    End If

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' CALCULA IETU
                If (InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) <> 0) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function


    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' Only perceptions whose Total is still zero are touched, so totals already set by
                ' a formula are kept. An uncaptured perception keeps Total 0.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
                    If mCONCEPTO.Capturado Then
                        ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3, and a
                        ' captured concept with all three at zero gets Total 0.
                        If mCONCEPTO.Cap1 <> 0 Then
                            'excedente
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
                    ' Exento is reset to zero, and the whole Total is treated as taxable only when
                    ' ClaseCon is exactly "NORMAL". Any other class gets Gravado 0.
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The Reglamento number selects the bucket: 80 goes to PGR1, 86 to PGR2 and 79 to
            ' PGR3, while any other value adds nothing. The amount added is Total minus Exento, so
            ' 3000 with 1000 exempt adds 2000. Because this only adds, the PGR totals accumulate
            ' across calls until something resets them.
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

    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' Unlike perceptions, every deduction is processed whatever its current Total, so
                ' a captured value replaces an earlier computed one.
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            'excedente
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        'AVERIGlRlR SI EXISTEN SALDOS DE PENDIENTES DE LA PERCEPCION
                        If AplicaSaldos AndAlso mCONCEPTO.IsManejaSaldo Then
                            fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                        End If
                    End If
                    ' Deductions always end with zero exempt and zero taxable parts.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The current year's anniversary of the hiring date is built first. It is returned if today
    ''' falls at least one calendar day after it; otherwise the previous year's anniversary is
    ''' returned. For a hire on 15 March, a call on 10 January returns 15 March of last year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim mes As Integer = FechaIngreso.Month
        Dim dia As Integer = FechaIngreso.Day
        Dim strDia As String
        ' A 29 February hiring date is moved to 28 February in a non-leap year, because
        ' parsing would reject the 29th there.
        If mes = 2 And dia = 29 Then
            If Not Date.IsLeapYear(Date.Now.Year) Then
                ' The string is built as day/month/year and is parsed with that exact
                ' pattern, whatever the machine culture.
                strDia = (dia - 1) & "/" & mes & "/" & Date.Now.Year.ToString
            Else
                strDia = dia & "/" & mes & "/" & Date.Now.Year.ToString
            End If
        Else
            strDia = dia & "/" & mes & "/" & Date.Now.Year.ToString
        End If
        Dim dtFechaDelAnoCurso As Date = DateTime.ParseExact(strDia, "d/M/yyyy", CultureInfo.InvariantCulture)
        ' DateDiff in days counts date boundaries, and the parsed date is at midnight. On the
        ' anniversary day itself the difference is therefore 0, so the previous year's date is
        ' returned.
        Dim iDiasDesdeElAniv As Integer = DateDiff(DateInterval.Day, dtFechaDelAnoCurso, Date.Now)
        If iDiasDesdeElAniv > 0 Then
            fnUltimoAniversario = dtFechaDelAnoCurso
        Else
            If mes = 2 And dia = 29 Then
                If Not Date.IsLeapYear(Date.Now.Year - 1) Then
                    ' Arithmetic binds tighter than &, so the year minus one is computed before it
                    ' is joined into the string.
                    strDia = (dia - 1) & "/" & mes & "/" & Date.Now.Year - 1
                Else
                    strDia = dia & "/" & mes & "/" & Date.Now.Year - 1
                End If
            Else
                strDia = dia & "/" & mes & "/" & Date.Now.Year - 1
            End If
            fnUltimoAniversario = DateTime.ParseExact(strDia, "d/M/yyyy", CultureInfo.InvariantCulture)
        End If
        ' The result was assigned to the function name in both branches, and that value is
        ' returned here.
        Return fnUltimoAniversario
    End Function
End Class
