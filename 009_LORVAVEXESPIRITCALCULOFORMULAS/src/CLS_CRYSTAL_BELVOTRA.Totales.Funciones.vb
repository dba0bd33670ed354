' Computes a worker's payroll totals by reading and overwriting entries of a concept collection
' that are looked up by key, such as PERC, DEDU, EXEN, CHEQ and 50. Each c_ function receives the
' worker, the period and the collection, and reports its result only by writing totals back into
' that collection. The functions depend on each other's output: the exempt split needs EXEN
' already summed, and the foreign-currency routine reads the CHEQ and 65A totals. Rates and key
' lists come from the shared gPARAMS02 object. Errors are shown in a message box, and any totals
' written before the error stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraCore.v5._2._5._2
Imports MinetraLogic.v5._2._5._2
Imports Procnasa.v5._2._5._2
Imports System.Data.Common
Partial Public Class CLS_CRYSTAL_BELVOTRA : Implements I_FORMULARIO


    ''' <summary>
    ''' Runs only for card or check payment, comparing TipoPago trimmed and upper-cased; for any
    ''' other payment type CHEQ1 keeps whatever it held.
    ''' </summary>
    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then

                With mCONCEPTOS
                    ' Net for CHEQ1 is perceptions minus four deductions, e.g. PERC 10000 with
                    ' 51=500, 59=200, 65=300 and REDO=0 gives 9000.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With

            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " + ex.Message)
        End Try

    End Function


    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            ' Cash workers get TOTA as PERC minus DEDU, e.g. 8000 - 1500 = 6500; for other payment
            ' types TOTA is not touched.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With

            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " + ex.Message)
        End Try

    End Function


    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mTotalExento As Double = 0.0#

            For Each mCONCEPTO In mCONCEPTOS
                ' And binds tighter than Or, so this reads as (perception with nonzero total) or
                ' key 49, and key 49 is counted whatever its type or total.
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
                    mTotalExento = mTotalExento + mCONCEPTO.Exento
                End If
            Next
            ' EXEN is replaced, not added to, so calling this again gives the same sum.
            mCONCEPTOS.Item("EXEN").Total = mTotalExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " + ex.Message)
        End Try

    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' FactorSubcidio is a percentage: 30 becomes 0.30, so an EXEN of 1000 splits into
                ' EXDED 300 and EXNDE 700. When the factor is zero both targets keep their
                ' previous values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    Dim mFactorSubsidio As Double = gPARAMS02.FactorSubcidio / 100
                    Dim mExentoDeducible As Double = .Item("EXEN").Total * mFactorSubsidio
                    Dim mExenNoDeducible As Double = .Item("EXEN").Total - mExentoDeducible
                    .Item("EXDED").Total = mExentoDeducible
                    .Item("EXNDE").Total = mExenNoDeducible
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " + ex.Message)
        End Try

    End Function


    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Any exception raised inside the delegated routine is reported under this function's
            ' name.
            Call GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " + ex.Message)
        End Try
    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            ' The three accumulators are zeroed first so that a second run does not add on top of
            ' the first.
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0
            Dim xCveConcepto As String

            For Each mCONCEPTO In mCONCEPTOS
                xCveConcepto = mCONCEPTO.Clave.Trim + ","

                ' Commas on both sides keep the key matched as a whole list entry, e.g. key 5 is searched as ",5,".
                ' A nonzero InStr position counts as found.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & xCveConcepto) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    With mCONCEPTOS.Item("2%SN")
                        ' The rate is used directly as a multiplier, so a 2% rate must be held as
                        ' 0.02; a listed perception of 5000 then adds 100 to 2%SN and 5000 to the
                        ' B2%N base.
                        .Total = .Total + (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                    End With
                    With mCONCEPTOS.Item("B2%N")
                        .Total = .Total + (mCONCEPTO.Total)
                    End With
                End If

                ' Here the key is searched between commas, so only a whole entry in
                ' ConceptosIETU counts.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then
                    ' Unlike the block above, this one has no type, Total or Totaliza filter, so
                    ' any listed concept, deductions included, feeds BIETU.
                    With mCONCEPTOS.Item("BIETU")
                        .Total = .Total + (mCONCEPTO.Total)
                    End With
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " + ex.Message)
        End Try
    End Function

    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Disability and absence day counts are copied into concepts so they appear alongside
            ' the amounts.
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
            ' The net-pay concept that matches the payment type is zeroed: CHEQ for card or check,
            ' TOTA for every other type.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " + ex.Message)
        End Try
    End Function

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mPERIODO
            End With

            With mCONCEPTOS
                Dim nDiasMesPagar As Double

                Dim NumDiasMes As Double = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim nDiasTrab As Double
                Dim nFonacot50 As Double

                Dim x01A As Double
                nFonacot50 = .Item("50").Total

                ' With no capture on 01A the routine leaves 01A, 61 and 50 exactly as they were.
                If .Item("01A").Cap1 = 0 And .Item("01A").Cap2 = 0 And .Item("01A").Cap3 = 0 Then Exit Function

                ' Cap1 is converted at TipoCambio and Cap3 is taken as is; half of the result
                ' feeds 61. For example, Cap1 100 at rate 20 gives 2000, so x01A is 1000. If only
                ' Cap2 is set, neither branch runs and x01A stays 0.
                If .Item("01A").Cap1 <> 0 Then
                    .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                    x01A = (.Item("01A").Total / 2)
                ElseIf .Item("01A").Cap3 <> 0 Then
                    .Item("01A").Total = .Item("01A").Cap3
                    x01A = (.Item("01A").Total / 2)
                End If


                ' A captured value on 61 wins in the order Cap1, Cap2, Cap3.
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                Else
                    ' Otherwise 61 is half of 01A minus 65A, e.g. 1000 - 200 = 800. It is then
                    ' stored as a Cap1 capture and recorded as an incidence under the worker's
                    ' key.
                    .Item("61").Total = x01A - .Item("65A").Total
                    .Item("61").Cap1 = .Item("61").Total
                    .Item("61").Capturado = True
                    .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If

                If .Item("50").Cap1 <> 0 Then
                    ' Cap1 itself is overwritten with Cap1 minus CHEQ, so each run lowers it by
                    ' CHEQ again.
                    .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                    .Item("50").Total = .Item("50").Cap1
                    .Item("50").Capturado = True
                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                Else
                    ' Without a capture, 50 is 61 minus CHEQ, e.g. 800 - 300 = 500. This is why 61
                    ' must be settled in the block above first.
                    .Item("50").Cap1 = .Item("61").Total - .Item("CHEQ").Total
                    .Item("50").Total = .Item("50").Cap1
                    .Item("50").Capturado = True
                    .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function
    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " + ex.Message)
        End Try

    End Function


    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' Only perceptions whose Total is still zero are handled; perceptions that already
                ' have a total keep their Exento and Gravado.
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
                    ' Every handled perception, captured or not, loses its exempt part. The whole
                    ' Total counts as taxable only when ClaseCon is exactly NORMAL.
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = IIf(mCONCEPTO.ClaseCon = "NORMAL", mCONCEPTO.Total, 0)
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " + ex.Message)
        End Try

    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Adds the taxable part to the bucket chosen by Reglamento, e.g. Total 1000 with
            ' Exento 300 adds 700 to PGR1. Other codes add nothing, and the buckets are not reset
            ' here.
            Select Case mCONCEPTO.Reglamento
                Case 80 '"P"
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 86 '"V"
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
                Case 79 '"O"
                    mCONCEPTOS.Item("PGR3").Total += (mCONCEPTO.Total - mCONCEPTO.Exento)
            End Select

        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
        End Try
    End Sub


    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            For Each mCONCEPTO In mCONCEPTOS
                ' Every deduction is processed, whatever its current Total, so a captured
                ' deduction always has its Total replaced by its first nonzero capture.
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
                    ElseIf AplicaSaldos Then
                        ' A deduction with no capture changes only when balances are applied and
                        ' the concept keeps a balance; otherwise its Total stays as it was.
                        If mCONCEPTO.IsManejaSaldo Then fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                    End If
                    mCONCEPTO.Exento = 0
                    ' Deductions never carry exempt or taxable amounts.
                    mCONCEPTO.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The string is built day/month/year and parsed in that exact format, whatever the current
    ''' culture.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As DateTime) As DateTime
        '-----------------------------------------------------------------------------
        'Devuelve la F/Ingreso + el # de años laborados del trabajador segun F/actual
        '-----------------------------------------------------------------------------
        Dim xMes As Integer = FechaIngreso.Month
        Dim xDia As Integer = FechaIngreso.Day
        Dim LastAnniversary As DateTime
        Dim xFrom As String

        ' A 29 February hire date falls back to the 28th in non-leap years, since 29/2 would not
        ' parse for those years.
        If xMes = 2 And xDia = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                xFrom = CStr(xDia - 1) & "/" & CStr(xMes) & "/" & Date.Now.Year.ToString
            Else
                xFrom = CStr(xDia) & "/" & CStr(xMes) & "/" & Date.Now.Year.ToString
            End If
        Else
            xFrom = CStr(xDia) & "/" & CStr(xMes) & "/" & Date.Now.Year.ToString
        End If

        LastAnniversary = DateTime.ParseExact(xFrom, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' When this year's anniversary is already behind the current date it is the answer, e.g.
        ' hired 15/3 and today 20/6. Otherwise the search falls back to the previous year.
        If CInt(DateDiff(DateInterval.Day, LastAnniversary, Date.Now)) > 0 Then
            Return LastAnniversary
        End If

        ' The same leap-day fallback is applied to the previous year, so an anniversary date that
        ' does not exist is never parsed.
        If xMes = 2 And xDia = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                xFrom = CStr(xDia - 1) & "/" & CStr(xMes) & "/" & CStr(Date.Now.Year - 1)
            Else
                xFrom = CStr(xDia) & "/" & CStr(xMes) & "/" & CStr(Date.Now.Year - 1)
            End If
        Else
            xFrom = CStr(xDia) & "/" & CStr(xMes) & "/" & CStr(Date.Now.Year - 1)
        End If

        LastAnniversary = DateTime.ParseExact(xFrom, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        Return LastAnniversary

    End Function

End Class
