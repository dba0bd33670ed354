' Payroll formulas that compute entries in a concepts collection keyed by short codes, reading one
' another's totals, so they must run in order: net pay needs PERC and DEDU, and EXDED/EXNDE need
' EXEN. Each formula takes the worker, the period and the collection, writes its results into
' entries and sets no return value. Rates, code lists and the exchange rate come from gPARAMS02.
' The helper subs fill perception and deduction totals from captured values and add taxable
' amounts into PGR1 to PGR3. Each method catches its own exceptions and shows them in a message
' box, so a failure stops that method midway.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_BD
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES


Partial Public Class CLS_IXBEFEN
    Implements I_FORMULARIO

#Region "FORMULAS"

    ''' <summary>
    ''' Splits net pay (PERC minus DEDU) into the one output matching the worker's pay type, and
    ''' records any overdraft when there are deductions.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                Dim Diferencia As Double = .Item("PERC").Total - .Item("DEDU").Total

                ' With no deductions the overdraft step is skipped and SGIRO keeps whatever it
                ' held before.
                If .Item("DEDU").Total <> 0 Then

                    CLS_CONCEPTO.CreaSobreGiro(mTRABAJADOR.Clave.Trim, mPERIODO.SecuenciaActual, Diferencia, mPERIODO.Clave.Trim)

                    ' Example: PERC 1000 and DEDU 1200 give a difference of -200, so SGIRO becomes
                    ' 200.
                    If Diferencia < 0 Then
                        Dim SGIRO As Double = Diferencia * -1
                        .Item("SGIRO").Total = SGIRO
                    Else
                        .Item("SGIRO").Total = 0
                    End If

                End If

                ' All three outputs are cleared first, so only the one matching the pay type holds
                ' the net amount. An unrecognised pay type leaves all three at zero.
                .Item("CHEQ").Total = 0
                .Item("TOTA").Total = 0
                .Item("TARJ").Total = 0

                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    ' The signed difference is stored, so an overdrawn card payment yields a
                    ' negative TARJ.
                    .Item("TARJ").Total = Diferencia
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Diferencia
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Diferencia
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only for card or cheque payment. For other pay types CHEQ1 keeps its previous value.
    ''' </summary>
    Public Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                With mCONCEPTOS
                    ' Example: PERC 5000, 51 = 300, 59 = 200, 65 = 0 and REDO = 100 give CHEQ1 =
                    ' 4400.
                    .Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try

    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            ' For other pay types TOTA is left as it was.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                With mCONCEPTOS
                    .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                End With
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sums the exempt parts of concepts into EXEN and overwrites any earlier value.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim Cpto As CLS_CONCEPTO
            Dim TOTAL_EXENTOS As Double = 0
            For Each Cpto In mCONCEPTOS

                ' And binds tighter than Or, so the test means (type P with a nonzero total) or
                ' key 49, and key 49 counts whatever its type or total.
                If Cpto.TipoConcepto.Trim = "P" And Cpto.Total <> 0 Or Cpto.Clave.Trim = "49" Then
                    TOTAL_EXENTOS += Cpto.Exento
                End If

            Next

            mCONCEPTOS.Item("EXEN").Total = TOTAL_EXENTOS
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Needs EXEN to be filled first, for instance by c_EXEN_EXENTOS_NOMINA_.
    ''' </summary>
    Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS
                ' With a zero factor neither EXDED nor EXNDE is written, so both keep their old
                ' values.
                If gPARAMS02.FactorSubcidio <> 0 Then
                    ' The parameter is a percentage. A factor of 40 with EXEN 1000 gives EXDED 400
                    ' and EXNDE 600.
                    Dim Factor As Double = gPARAMS02.FactorSubcidio / 100

                    Dim TOTAL_EXEN_POR_SUBSID As Double = .Item("EXEN").Total * Factor
                    Dim TOTAL_EXEN_SIN_SUBSID As Double = .Item("EXEN").Total - TOTAL_EXEN_POR_SUBSID

                    .Item("EXDED").Total = TOTAL_EXEN_POR_SUBSID
                    .Item("EXNDE").Total = TOTAL_EXEN_SIN_SUBSID
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try

    End Function

    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            ' Exceptions thrown inside the helper are caught here and shown under this method's
            ' name.
            GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try

    End Function

    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        ' The three accumulators are cleared before the loop because the loop only adds to them.
        Try
            mCONCEPTOS.Item("2%SN").Total = 0
            mCONCEPTOS.Item("B2%N").Total = 0
            mCONCEPTOS.Item("BIETU").Total = 0

            Dim cpto As CLS_CONCEPTO
            For Each cpto In mCONCEPTOS

                Dim Cpto_CHAR As String = cpto.Clave.Trim & ","

                ' The needle is the key followed by a comma, searched in the list with spaces
                ' removed and a comma in front. The concept must also be a perception with a
                ' nonzero total and Totaliza set.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Cpto_CHAR) _
                    And cpto.TipoConcepto.Trim = "P" _
                    And cpto.Total <> 0 _
                    And cpto.Totaliza) Then


                    ' If the rate parameter were 0.02, a qualifying total of 1000 would add 20
                    ' here and 1000 to the base.
                    mCONCEPTOS.Item("2%SN").Total += cpto.Total * gPARAMS02._2PorcientoSobreNomina
                    'Base para calcular el 2%
                    mCONCEPTOS.Item("B2%N").Total += cpto.Total
                End If

                ' The key must match a whole entry between commas, spaces ignored. There is no
                ' type, total or Totaliza test.
                If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & cpto.Clave.Trim & ",") Then
                    mCONCEPTOS.Item("BIETU").Total += cpto.Total
                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Copies the worker's incapacity, vacation and absence day counts into their entries and
    ''' clears the pay output for the pay type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Any pay type other than card or cheque, including an unrecognised one, clears TOTA.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS.Item("CHEQ").Total = 0
            Else
                mCONCEPTOS.Item("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Dim MitadDivisa As Double = 0

        Try

            With mPERIODO
                Dim DiasMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                With mCONCEPTOS
                    Dim Cheque As Double = .Item("50").Total

                    ' Runs only when some captured amount exists for 01A.
                    If (.Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0) Then

                        ' Cap1 is converted with the exchange rate and Cap3 is taken as is. If
                        ' only Cap2 is set, the 01A total is not changed and MitadDivisa stays 0.
                        If .Item("01A").Cap1 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                            ' Example: Cap1 100 at a rate of 20 gives 2000, so MitadDivisa is
                            ' 1000.
                            MitadDivisa = .Item("01A").Total / 2
                        ElseIf .Item("01A").Cap3 <> 0 Then
                            .Item("01A").Total = .Item("01A").Cap3
                            MitadDivisa = .Item("01A").Total / 2
                        End If

                        ' A captured amount for 61 wins. Otherwise 61 is derived and saved as a
                        ' capture.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        ElseIf .Item("61").Cap3 <> 0 Then
                            .Item("61").Total = .Item("61").Cap3
                        Else
                            ' With MitadDivisa 1000 and 65A 200, 61 becomes 800. The value is
                            ' stored in Cap1 and marked captured, so a later run takes the Cap1
                            ' branch.
                            .Item("61").Total = MitadDivisa - .Item("65A").Total
                            .Item("61").Cap1 = .Item("61").Total
                            .Item("61").Capturado = True
                            .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                        End If

                        If .Item("50").Cap1 <> 0 Then
                            ' Cap1 itself is overwritten with the reduced amount, not just the
                            ' total.
                            .Item("50").Cap1 = .Item("50").Cap1 - .Item("CHEQ").Total
                            .Item("50").Total = .Item("50").Cap1
                            .Item("50").Capturado = True
                            .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                        ElseIf .Item("50").Cap2 <> 0 Then
                            .Item("50").Total = .Item("50").Cap2
                        ElseIf .Item("50").Cap3 <> 0 Then
                            .Item("50").Total = .Item("50").Cap3
                        Else
                            ' Continuing the example with CHEQ at 300, 50 becomes 800 - 300 = 500,
                            ' recorded as a captured incidence for the worker.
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

    Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim Cpto As CLS_CONCEPTO
            For Each Cpto In mCONCEPTOS

                If (InStr(gPARAMS02.ConceptosIETU, Cpto.Clave.Trim)) Then

                End If

            Next
        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Handles only perceptions whose total is still zero. Perceptions that already have a total
    ''' are skipped completely.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                    ByVal Operacion As String)

        Try
            Dim Cpto As CLS_CONCEPTO
            For Each Cpto In mCONCEPTOS
                If Cpto.TipoConcepto.Trim.ToUpper = "P" And Cpto.Total = 0 Then

                    ' Takes the first nonzero of Cap1, Cap2 and Cap3. A perception that is not
                    ' captured stays at zero.
                    If Cpto.Capturado = True Then
                        If Cpto.Cap1 <> 0 Then
                            Cpto.Total = Cpto.Cap1
                        ElseIf Cpto.Cap2 <> 0 Then
                            Cpto.Total = Cpto.Cap2
                        ElseIf Cpto.Cap3 <> 0 Then
                            Cpto.Total = Cpto.Cap3
                        Else
                            Cpto.Total = 0
                        End If
                    End If

                    Cpto.Exento = 0
                    ' Only an exact "NORMAL" class counts as taxable. Every other class gets
                    ' Gravado 0 and the exempt part is reset.
                    Cpto.Gravado = IIf(Cpto.ClaseCon = "NORMAL", Cpto.Total, 0)

                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the taxable part (total minus exempt) to PGR1, PGR2 or PGR3 by regulation number, and
    ''' ignores other numbers. It only adds, so the targets must be cleared beforehand.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Select Case mCONCEPTO.Reglamento
                Case 80
                    ' Example: a total of 1500 with 500 exempt adds 1000.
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

    ''' <summary>
    ''' Every deduction is handled whatever its current total, unlike perceptions. A captured value
    ''' takes priority over balance handling.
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
            Dim Cpto As CLS_CONCEPTO
            For Each Cpto In mCONCEPTOS
                If Cpto.TipoConcepto.Trim.ToUpper = "D" Then

                    If Cpto.Capturado = True Then
                        If Cpto.Cap1 <> 0 Then
                            Cpto.Total = Cpto.Cap1
                        ElseIf Cpto.Cap2 <> 0 Then
                            Cpto.Total = Cpto.Cap2
                        ElseIf Cpto.Cap3 <> 0 Then
                            Cpto.Total = Cpto.Cap3
                        Else
                            Cpto.Total = 0
                        End If
                    ElseIf AplicaSaldos Then
                        If (Cpto.IsManejaSaldo) Then
                            fnCALCULaSALDoCONCEPTo(Cpto, mSALDOS, Operacion)
                        End If
                    End If

                    ' Deductions are never split into exempt and taxable parts.
                    Cpto.Exento = 0
                    Cpto.Gravado = 0

                End If

            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the hire date that is not after today.
    ''' </summary>
    Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim Mes As Integer = FechaIngreso.Month
        Dim Dia As Integer = FechaIngreso.Day
        Dim Fecha As String

        ' A 29 February hire date falls on 28 February in non-leap years.
        If Mes = 2 And Dia = 29 Then
            If Not DateTime.IsLeapYear(DateTime.Now.Year) Then
                Fecha = (Dia - 1) & "/" & Mes & "/" & DateTime.Now.Year.ToString
            Else
                Fecha = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString
            End If
        Else
            Fecha = Dia & "/" & Mes & "/" & DateTime.Now.Year.ToString
        End If

        ' The string is day/month/year and is parsed in that same order, whatever the culture.
        Dim FechaAniversario As Date = DateTime.ParseExact(Fecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        Dim DiffD As Integer = DateDiff(DateInterval.Day, FechaAniversario, Date.Now)

        ' DateDiff counts whole days from midnight, so an anniversary falling today gives 0 and
        ' returns this year's date. For a hire date of 15/3 checked on 10/1, this year's date is
        ' ahead and last year's 15/3 is returned.
        If DiffD >= 0 Then
            fnUltimoAniversario = FechaAniversario
        Else


            ' Same 29 February rule, applied to the previous year.
            If Mes = 2 And Dia = 29 Then
                If Not DateTime.IsLeapYear(DateTime.Now.Year - 1) Then
                    Fecha = (Dia - 1) & "/" & Mes & "/" & (DateTime.Now.Year - 1).ToString
                Else
                    Fecha = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1).ToString
                End If
            Else
                Fecha = Dia & "/" & Mes & "/" & (DateTime.Now.Year - 1).ToString
            End If

            fnUltimoAniversario = DateTime.ParseExact(Fecha, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        End If

    End Function

#End Region

End Class
