' Payroll formulas that fill in totals for one worker, each public function reading and writing
' the Total of concepts looked up by key in the given collection and returning no value. Several
' formulas depend on others run earlier: the deductible split reads EXEN, which the exempt-sum
' formula writes, and the foreign-currency formula reads CHEQ. Settings such as factors, concept
' lists and exchange rate come from the shared gPARAMS02 object. The protected helpers apply
' captured amounts to perceptions and deductions, always preferring Cap1, then Cap2, then Cap3,
' and route taxable amounts into PGR1 to PGR3 by regulation number. Each routine catches its own
' exceptions, shows them in a message box and carries on, so a failed formula leaves earlier
' writes in place.
Imports LORVAVEX.ESPIRIT.DATOS

Partial Public Class CLS_CRYSTAL_B2B_513 : Implements I_FORMULARIO


#Region "FORMULAS.nom"
    'Formula.Nombre c_CHEQ1_MONEDA_EXTRANJERA_
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            ' TipoPago is trimmed and upper-cased, so " cheque" also matches; for any other
            ' payment type CHEQ1 keeps its previous value. Example: PERC 1000, 51 = 100, 59 = 50,
            ' 65 = 30, REDO = 20 gives CHEQ1 = 1000 - 200 = 800.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception : MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS.nom"
    'Formula.Nombre c_TOTA_NOMINA_EN_EFECTIVO_
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            ' Only cash-paid workers get TOTA recomputed, e.g. PERC 1000 and DEDU 250 give 750;
            ' other payment types leave TOTA untouched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception : MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS.nom"
    'Formula.Nombre c_EXEN_EXENTOS_NOMINA_
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mCONCEPTOS_VALIDOS As Double = 0
            '
            For Each mCONCEPTO In mCONCEPTOS
                ' Adds the Exento of every perception with a nonzero total, plus concept 49
                ' whatever its type or total. The type test trims but is case-sensitive, so a
                ' lower-case "p" is skipped. VB's And/Or evaluate both sides.
                If (mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0) Or (mCONCEPTO.Clave.Trim = "49") Then
                    mCONCEPTOS_VALIDOS = mCONCEPTOS_VALIDOS + mCONCEPTO.Exento
                End If
            Next
            '

            mCONCEPTOS("EXEN").Total = mCONCEPTOS_VALIDOS

        Catch ex As Exception : MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS.nom"
    'Formula.Nombre c_EXEN_DEDUCIBLE_
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            ' When FactorSubcidio is zero, EXDED and EXNDE keep whatever values they had. EXEN
            ' must already be filled by c_EXEN_EXENTOS_NOMINA_ for the split to mean anything.
            With mCONCEPTOS
                '  VALOR nacional 95 % o extranjero 105 % no considerar este calculo 
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' The parameter is a percentage: 95 gives 0.95, so an EXEN of 2000 splits into
                    ' EXDED 1900 and EXNDE 100. The two parts always sum back to EXEN.
                    Dim mFACTOR As Double = gPARAMS02.FactorSubcidio / 100     '=== 95 % ==== 
                    Dim mEXEN_DEDUCIBLE As Double = .Item("EXEN").Total * mFACTOR  ' <== VALOR 95% 
                    Dim mEXEN_NO_DEDUCIBLE As Double = .Item("EXEN").Total - mEXEN_DEDUCIBLE
                    .Item("EXDED").Total = mEXEN_DEDUCIBLE
                    .Item("EXNDE").Total = mEXEN_NO_DEDUCIBLE
                End If
            End With
        Catch ex As Exception : MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "FORMULAS.nom"
    'Formula.Nombre c_PGR1_PERCEPCION_GRAVADA_
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' The whole PGR1 calculation is delegated; this wrapper only adds the error message.
            Call MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception : MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

#Region "FORMULAS.nom"
    'Formula.Nombre c_DOS_POR_CIENTO_SN_
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTEXTO As String

            ' The three accumulators are cleared first because the loop adds to them with +=;
            ' without this, a second run would double them.
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            '
            mCONCEPTOS("BIETU").Total = 0
            '
            For Each mCONCEPTO In mCONCEPTOS
                ' Each key, between commas, is tested against a whole entry of the comma-separated
                ' list in Conceptos2pSn.
                mTEXTO = mCONCEPTO.Clave.Trim & ","
                ' InStr returns a nonzero position only on a match, and And-ing it with the
                ' Boolean tests leaves the condition true only when every test holds. The
                ' parameter is used directly as a multiplier: if it holds 0.02, a qualifying
                ' concept of 1000 adds 20 to 2%SN and 1000 to the base B2%N.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & mTEXTO) And (mCONCEPTO.TipoConcepto.Trim = "P") And (mCONCEPTO.Total <> 0) And (mCONCEPTO.Totaliza)) Then
                    mCONCEPTOS("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += mCONCEPTO.Total
                End If
                ' BIETU takes any concept whose key is a whole entry of ConceptosIETU, with no
                ' check on type, zero total or Totaliza.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    mCONCEPTOS("BIETU").Total += mCONCEPTO.Total
                End If
            Next
            '

        Catch ex As Exception : MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Records the worker's incapacity and absence days as concept totals and zeroes the net-pay
    ''' concept that matches the payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Every type other than TARJETA or CHEQUE, including EFECTIVO and an empty value,
            ' falls to the Else and zeroes TOTA. This branch zeroes CHEQ, not CHEQ1.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception : MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

#End Region

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            Dim vDiasPeriodo As Integer
            Dim vPercepcionAcumulada As Double
            Dim mSUELDO_INTEGRADO_DIARIO As Double

            With mPERIODO

                vDiasPeriodo = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

            End With


            With mCONCEPTOS
                vPercepcionAcumulada = .Item("50").Total
                ' Nothing is written unless 01A has at least one captured value. Cap1 is converted
                ' with TipoCambio, while Cap2 and Cap3 are taken as they are. Example: Cap1 100
                ' and TipoCambio 20 give 01A = 2000 and a daily base of 1000.
                If mCONCEPTOS("01A").Cap1 <> 0 Or mCONCEPTOS("01A").Cap2 <> 0 Or mCONCEPTOS("01A").Cap3 <> 0 Then
                    If mCONCEPTOS("01A").Cap1 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap1 * gPARAMS02.TipoCambio
                        mSUELDO_INTEGRADO_DIARIO = mCONCEPTOS("01A").Total / 2
                    ElseIf mCONCEPTOS("01A").Cap2 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap2
                        mSUELDO_INTEGRADO_DIARIO = mCONCEPTOS("01A").Total / 2
                    ElseIf mCONCEPTOS("01A").Cap3 <> 0 Then
                        mCONCEPTOS("01A").Total = mCONCEPTOS("01A").Cap3
                        mSUELDO_INTEGRADO_DIARIO = mCONCEPTOS("01A").Total / 2
                    End If
                    ' Concept 61 takes its first nonzero capture; with none, it becomes half of
                    ' 01A minus 65A.
                    If mCONCEPTOS("61").Cap1 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap1
                    ElseIf mCONCEPTOS("61").Cap2 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap2
                    ElseIf mCONCEPTOS("61").Cap3 <> 0 Then
                        mCONCEPTOS("61").Total = mCONCEPTOS("61").Cap3
                    Else

                        ' Example: a base of 1000 and 65A of 150 give 850. Storing it in Cap1 and
                        ' marking it captured means the next run takes the Cap1 branch and keeps
                        ' this value.
                        mCONCEPTOS("61").Total = mSUELDO_INTEGRADO_DIARIO - mCONCEPTOS("65A").Total
                        mCONCEPTOS("61").Cap1 = mCONCEPTOS("61").Total
                        mCONCEPTOS("61").Capturado = True
                        mCONCEPTOS("61").InsertIncidencia(mTRABAJADOR.Clave)

                    End If
                    ' Only the Cap1 branch and the computed default mark 50 as captured and record
                    ' an incidence; Cap2 and Cap3 just set the total.
                    If mCONCEPTOS("50").Cap1 <> 0 Then
                        ' Cap1 already holds the amount net of CHEQ and is taken as is.
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf mCONCEPTOS("50").Cap2 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap2
                    ElseIf mCONCEPTOS("50").Cap3 <> 0 Then
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap3
                    Else

                        ' Concept 50 defaults to 61 minus CHEQ, e.g. 850 - 300 = 550. CHEQ has to
                        ' be computed before this formula for the value to hold.
                        mCONCEPTOS("50").Cap1 = mCONCEPTOS("61").Total - mCONCEPTOS("CHEQ").Total
                        mCONCEPTOS("50").Total = mCONCEPTOS("50").Cap1
                        mCONCEPTOS("50").Capturado = True
                        mCONCEPTOS("50").InsertIncidencia(mTRABAJADOR.Clave)

                    End If
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mConcepto As CLS_CONCEPTO

            For Each mConcepto In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mConcepto.Clave.Trim) Then
                End If


            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)

        End Try
    End Function


    'REGLAMENTO_IMPUESTOS -->74 -   73,  80,    86,      79
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Each regulation number feeds one taxable bucket with Total minus Exento, e.g. 80
            ' with Total 1000 and Exento 200 adds 800 to PGR1. Any other number adds nothing, and
            ' the buckets are added onto without being cleared here.
            Select Case mCONCEPTO.Reglamento
                Case 80 ' SUELDOS, PAGADOS, OTROS CONCEPTOS 
                    mCONCEPTOS("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 ' INCOMPLETOS
                    mCONCEPTOS("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 ' PAGO POR HORA EXTRA
                    mCONCEPTOS("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)

            End Select
        Catch ex As Exception : MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Touches only perceptions whose Total is still zero, so totals set by earlier formulas stay.
    ''' A captured one takes its first nonzero Cap; an uncaptured one stays at zero. Either way
    ''' Exento is cleared, and Gravado equals Total only when ClaseCon is exactly "NORMAL".
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And mCONCEPTO.Total = 0 Then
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
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If

            Next

        Catch ex As Exception : MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike perceptions, every deduction is processed whatever its current total. A captured one
    ''' is overwritten by its first nonzero Cap, or 0 when all three are zero. An uncaptured one is
    ''' recalculated only when AplicaSaldos is set and the concept keeps a balance. Deductions never
    ''' carry Exento or Gravado.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                             ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try

            For Each mCONCEPTO In mCONCEPTOS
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
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                'CALCULAR SALDO DEL CONCEPTO
                                Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If

            Next

        Catch ex As Exception : MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date strictly before today. Example: a hire
    ''' on day 15 of month 3 gives 15/3 of this year when today is in month 6, and 15/3 of last year
    ''' when today is in month 2.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim StrFinal As String
        Dim FechaIngresoB As Date
        Dim EMes, EDia As Integer

        EMes = FechaIngreso.Month
        EDia = FechaIngreso.Day
        ' A 29 February hire keeps day 29 in a leap year (the empty Then falls through) and moves
        ' to day 28 otherwise.
        If EMes = 2 And EDia = 29 Then
            If Date.IsLeapYear(Date.Now.Year) = True Then
            Else
                StrFinal = (EDia - 1) & "/" & EMes & "/" & Date.Now.Year.ToString
                GoTo 20
            End If
        End If
        ' The date is built as a day/month/year string and parsed by Convert.ToDateTime with the
        ' current culture, so it is read correctly only where that culture puts the day first.
        StrFinal = EDia & "/" & EMes & "/" & Date.Now.Year.ToString
        '
20:     FechaIngresoB = Convert.ToDateTime(StrFinal)

        '
        If CInt(DateDiff(DateInterval.Day, FechaIngresoB, Date.Now)) > 0 Then
            ' DateDiff in days counts date boundaries, so on the anniversary itself it returns 0
            ' and the previous year's date is used instead.
            fnUltimoAniversario = FechaIngresoB
        Else
            '====== LA FECHA INICIAL POSTERIOR A LA FECHA FINAL =====
            If EMes = 2 And EDia = 29 Then
                If Date.IsLeapYear((Date.Now.Year) - 1) = True Then
                Else
                    ' The same leap-year rule is applied to the previous year; arithmetic binds
                    ' tighter than &, so the year is decremented before joining the string.
                    StrFinal = (EDia - 1) & "/" & EMes & "/" & (Date.Now.Year) - 1
                    GoTo 10
                End If
            End If
            StrFinal = EDia & "/" & EMes & "/" & (Date.Now.Year) - 1

10:         fnUltimoAniversario = Convert.ToDateTime(StrFinal)
        End If

    End Function


End Class
