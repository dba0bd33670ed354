' Payroll total formulas for one worker and period, all working on one shared concept collection
' looked up by text key, where each method reads totals that earlier steps wrote and overwrites or
' adds to other keys. Deduction and perception totals ("DEDU", "PERC") must be in place before the
' net-pay methods split the net into card, cheque or cash keys by the worker's payment type. The
' protected helpers load captured values into perception and deduction concepts and add each
' concept's taxable part to a regulation bucket. Each formula catches its own exceptions, shows
' the message box and returns without a value, so a failed step leaves the collection partly
' updated.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA_CV
    Implements I_FORMULARIO

    Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim coleccion_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The sum restarts from zero on each call, so rerunning the formula does not double
            ' the deduction total.
            mCONCEPTOS("DEDU").Total = 0
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                ' Only deduction-type concepts flagged to add into totals count; other deductions
                ' stay out of "DEDU".
                If concepto.TipoConcepto.Trim = "D" And concepto.Totaliza = True Then
                    coleccion_("DEDU").Total += concepto.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim coleccion_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Net pay reads "PERC" and "DEDU" as they stand, so both must be computed before this
            ' formula; for example PERC 5000 and DEDU 1200 give 3800.
            Dim nomina_neta_ As Double = ((coleccion_("PERC").Total) - (coleccion_("DEDU").Total))
            ' All three payment keys are cleared first so only the one matching the payment type
            ' holds the net; an unrecognised payment type leaves all three at zero.
            coleccion_("CHEQ").Total = 0
            coleccion_("TOTA").Total = 0
            coleccion_("TARJ").Total = 0
            'GENERA EL PAGO DEL CHEQUE *************************
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                coleccion_("TARJ").Total = nomina_neta_
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                coleccion_("CHEQ").Total = nomina_neta_
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                coleccion_("TOTA").Total = nomina_neta_
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim coleccion_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mtrabajador_ As CLS_TRABAJADORc = mTRABAJADOR
            Dim mperiodo_ As CLS_PERIODO = mPERIODO
            ' Same net-pay rule as the simpler version, with an overdraft record added before the
            ' payment split.
            Dim nomina_neta_ As Double = ((coleccion_("PERC").Total) - (coleccion_("DEDU").Total))
            'REGISTRA EL SOBREGIRO DETALLADO ********************************
            If coleccion_("DEDU").Total <> 0 Then
                ' The net is passed as is, so a positive net is recorded too, not only a negative
                ' one.
                CLS_CONCEPTO.CreaSobreGiro(mtrabajador_.Clave.Trim, mperiodo_.SecuenciaActual, nomina_neta_, mperiodo_.Clave.Trim)
                If nomina_neta_ < 0 Then
                    ' A negative net becomes a positive overdraft amount, e.g. a net of -300 sets
                    ' "SGIRO" to 300.
                    Dim sobregiro As Double = (nomina_neta_ * (-1))
                    coleccion_("SGIRO").Total = sobregiro

                Else
                    coleccion_("SGIRO").Total = 0
                End If
            End If
            coleccion_("CHEQ").Total = 0
            coleccion_("TOTA").Total = 0
            coleccion_("TARJ").Total = 0
            'GENERA EL PAGO DEL CHEQUE *************************
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                coleccion_("TARJ").Total = nomina_neta_
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                coleccion_("CHEQ").Total = nomina_neta_
            ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                coleccion_("TOTA").Total = nomina_neta_
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
        End Try
    End Function

    Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Cash-paid workers get no "CHEQ1" value; for card or cheque it is perceptions minus
            ' the four listed concepts.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim coleccion_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                ' For example PERC 8000 with concepts 51, 59, 65 and REDO totalling 1500 gives
                ' CHEQ1 6500.
                coleccion_("CHEQ1").Total = coleccion_("PERC").Total - (coleccion_("51").Total + coleccion_("59").Total + coleccion_("65").Total + coleccion_("REDO").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ1_ : " & ex.Message)
        End Try
    End Function

    Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*********************************************************************
            ' Descripcion : Calculo de la nómina en efectivo
            '*********************************************************************
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim coleccion_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                coleccion_("TOTA").Total = coleccion_("PERC").Total - coleccion_("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' The exempt total is rebuilt from zero each run and then assigned, not added, to
            ' "EXEN".
            Dim nomina_exentos As Double = 0
            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                ' VB binds And tighter than Or, so this reads as (perception with a nonzero total)
                ' or (key "49" of any type and total).
                If (concepto.TipoConcepto.Trim = "P") And (concepto.Total <> 0) Or concepto.Clave.Trim = "49" Then
                    nomina_exentos += concepto.Exento
                End If
            Next
            mCONCEPTOS("EXEN").Total = nomina_exentos
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*********************************************************************
            ' Descripcion : Calculo del total de los exentos deducible
            '*********************************************************************
            Dim coleccion_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' With a zero factor both "EXDED" and "EXNDE" are left as they were instead of being
            ' cleared.
            If gPARAMS02.FactorSubcidio <> 0 Then
                ' The factor is a percentage; a factor of 40 with EXEN 1000 gives EXDED 400 and
                ' EXNDE 600, so the two always sum to EXEN.
                Dim subsidio_ As Double = (gPARAMS02.FactorSubcidio / 100)
                Dim exento_deducible_ As Double = coleccion_("EXEN").Total * subsidio_
                Dim exento_no_deducible As Double = coleccion_("EXEN").Total - exento_deducible_
                coleccion_("EXDED").Total = exento_deducible_
                coleccion_("EXNDE").Total = exento_no_deducible
            End If
        Catch ex As Exception
            MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
        End Try
    End Function

    Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*********************************************************************
            ' Descripcion : Calculo de las percepciones gravadas
            '*********************************************************************
            MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*********************************************************************
            ' Descripcion : Calculo el 2% sobre nomina
            '*********************************************************************
            mCONCEPTOS("2%SN").Total = 0
            mCONCEPTOS("B2%N").Total = 0
            mCONCEPTOS("BIETU").Total = 0

            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                ' The key is matched between commas against Conceptos2pSn (spaces stripped), so
                ' every entry in that list, including the last, needs a comma after it.
                Dim clave_ As String = concepto.Clave.Trim & ","
                ' InStr returns the match position or 0, and since True is -1 the bitwise And
                ' keeps a nonzero result only when the key is listed and the concept is a
                ' perception with a nonzero total that adds into totals.
                If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & clave_) And concepto.TipoConcepto.Trim = "P") And (concepto.Total <> 0) And (concepto.Totaliza) Then
                    ' The tax accumulates each qualifying total times the parameter rate, while
                    ' "B2%N" keeps the untaxed base; with a rate of 0.02 and a total of 1000, 20
                    ' is added to the tax.
                    mCONCEPTOS("2%SN").Total += (concepto.Total * gPARAMS02._2PorcientoSobreNomina)
                    mCONCEPTOS("B2%N").Total += concepto.Total
                End If
                ' Here the list is wrapped in commas on both sides, so its last entry needs no
                ' trailing comma, and any concept type counts toward "BIETU".
                If (InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & concepto.Clave.Trim & ",")) Then
                    mCONCEPTOS("BIETU").Total += concepto.Total
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            '*********************************************************************
            ' Descripción : No es nada más dar reportes y afectar las percepciones en ceros si se cumple la condicion
            '*********************************************************************

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            ' Card and cheque workers get "CHEQ" zeroed; every other payment type, not only cash,
            ' gets "TOTA" zeroed.
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                'LAS PERCEPCIONES A CERO
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim total_half_ As Double = 0
        Try
            '*********************************************************************
            ' Descripcion : Calculo las divisas extranjeras
            '*********************************************************************
            Dim mperiodo_ As CLS_PERIODO = mPERIODO
            Dim coleccion_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mperiodo_.FechaInicial), Month(mperiodo_.FechaInicial))
            Dim NominaNeta As Double = coleccion_("50").Total

            ' Nothing is computed unless at least one capture of "01A" is nonzero.
            If coleccion_("01A").Cap1 <> 0 Or coleccion_("01A").Cap2 <> 0 Or coleccion_("01A").Cap3 <> 0 Then
                ' Capture 1 is an amount in foreign currency, converted with the exchange-rate
                ' parameter; capture 3 is taken as already converted. With only capture 2 set,
                ' neither branch runs, the "01A" total is unchanged and the half stays 0.
                If coleccion_("01A").Cap1 <> 0 Then
                    coleccion_("01A").Total = coleccion_("01A").Cap1 * gPARAMS02.TipoCambio
                    ' Half of the converted total feeds concept "61"; for example capture 1 of 100
                    ' at a rate of 20 gives 2000, so the half is 1000.
                    total_half_ = coleccion_("01A").Total / 2
                ElseIf coleccion_("01A").Cap3 <> 0 Then
                    coleccion_("01A").Total = coleccion_("01A").Cap3
                    total_half_ = coleccion_("01A").Total / 2
                End If
                ' A captured value for "61" wins in capture order 1, 2, 3; only when none is set
                ' is it derived from the half.
                If coleccion_("61").Cap1 <> 0 Then
                    coleccion_("61").Total = coleccion_("61").Cap1
                ElseIf coleccion_("61").Cap2 <> 0 Then
                    coleccion_("61").Total = coleccion_("61").Cap2
                ElseIf coleccion_("61").Cap3 <> 0 Then
                    coleccion_("61").Total = coleccion_("61").Cap3
                Else
                    ' Continuing the example, with "65A" at 200 concept "61" becomes 800, and this
                    ' derived value is stored as its capture 1 and saved as an incidence for the
                    ' worker.
                    coleccion_("61").Total = total_half_ - coleccion_("65A").Total
                    coleccion_("61").Cap1 = coleccion_("61").Total
                    coleccion_("61").Capturado = True
                    coleccion_("61").InsertIncidencia(mTRABAJADOR.Clave)
                End If
                ' When "50" already has capture 1, it is reduced by the current "CHEQ" total and
                ' stored back, so each run lowers it by that amount again.
                If coleccion_("50").Cap1 <> 0 Then
                    coleccion_("50").Cap1 = coleccion_("50").Cap1 - coleccion_("CHEQ").Total
                    coleccion_("50").Total = coleccion_("50").Cap1
                    coleccion_("50").Capturado = True
                    coleccion_("50").InsertIncidencia(mTRABAJADOR.Clave)
                ElseIf coleccion_("50").Cap2 <> 0 Then
                    coleccion_("50").Total = coleccion_("50").Cap2
                ElseIf coleccion_("50").Cap3 <> 0 Then
                    coleccion_("50").Total = coleccion_("50").Cap3
                Else
                    ' With no capture for "50", it becomes "61" minus "CHEQ"; with "61" at 800 and
                    ' CHEQ 500 it is 300, stored as capture 1 and saved as an incidence.
                    coleccion_("50").Cap1 = coleccion_("61").Total - coleccion_("CHEQ").Total
                    coleccion_("50").Total = coleccion_("50").Cap1
                    coleccion_("50").Capturado = True
                    coleccion_("50").InsertIncidencia(mTRABAJADOR.Clave)
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " & ex.Message)
        End Try
    End Function

    Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            For Each concepto As CLS_CONCEPTO In mCONCEPTOS
                Dim BusquedaConcepto_ As Boolean = InStr(gPARAMS02.ConceptosIETU, concepto.Clave.Trim)

            Next

        Catch ex As Exception
            MessageBox.Show("c_IETU() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs over every concept in the collection but acts only on perceptions that still have a
    ''' zero total; perceptions already computed keep their total.
    ''' </summary>
    Protected Sub fnAplicaPercepciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal Operacion As String)

        Dim concepto_ As CLS_CONCEPTO
        Try
            For Each concepto_ In mCONCEPTOS
                ' The type is trimmed and upper-cased, so "p" also counts as a perception.
                If concepto_.TipoConcepto.Trim.ToUpper = "P" And concepto_.Total = 0 Then
                    ' Captured values are taken in order capture 1, 2, 3, with the first nonzero
                    ' one winning; a captured concept with all three at zero stays at 0.
                    If concepto_.Capturado Then
                        If concepto_.Cap1 <> 0 Then
                            concepto_.Total = concepto_.Cap1
                        ElseIf concepto_.Cap2 <> 0 Then
                            concepto_.Total = concepto_.Cap2
                        ElseIf concepto_.Cap3 <> 0 Then
                            concepto_.Total = concepto_.Cap3
                        Else
                            concepto_.Total = 0
                        End If
                    End If
                    ' Every selected perception is treated as fully taxable or not taxable at all:
                    ' exempt is cleared, and taxable equals the total only when the class is
                    ' exactly "NORMAL", which is compared without trimming or case change.
                    concepto_.Exento = 0
                    concepto_.Gravado = IIf(concepto_.ClaseCon = "NORMAL", concepto_.Total, 0)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
        End Try
    End Sub

    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Regulation codes 80, 86 and 79 route the taxable part, total minus exempt, to
            ' "PGR1", "PGR2" and "PGR3"; any other code adds nothing.
            Select Case mCONCEPTO.Reglamento
                ' The amount is added, not assigned, so passing the same concept twice in one run
                ' counts it twice; for example a total of 1000 with 300 exempt adds 700.
                Case 80 : mCONCEPTOS("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 86 : mCONCEPTOS("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
                Case 79 : mCONCEPTOS("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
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
                                       ByVal AplicaSaldos As Boolean,
                                      ByVal Operacion As String)


        Dim concepto_ As CLS_CONCEPTO
        Try
            For Each concepto_ In mCONCEPTOS
                ' Every deduction is handled, whatever its current total, unlike the perception
                ' pass which skips nonzero totals.
                If concepto_.TipoConcepto.Trim.ToUpper = "D" Then
                    ' Captured deductions take the first nonzero capture in order 1, 2, 3, and
                    ' those with no nonzero capture go to 0.
                    If concepto_.Capturado Then
                        If concepto_.Cap1 <> 0 Then
                            concepto_.Total = concepto_.Cap1
                        ElseIf concepto_.Cap2 <> 0 Then
                            concepto_.Total = concepto_.Cap2
                        ElseIf concepto_.Cap3 <> 0 Then
                            concepto_.Total = concepto_.Cap3
                        Else
                            concepto_.Total = 0
                        End If
                    Else
                        ' Uncaptured deductions get a balance-based amount from the shared module
                        ' only when balances are applied and the concept keeps a balance;
                        ' otherwise their total is left unchanged.
                        If AplicaSaldos Then
                            If concepto_.IsManejaSaldo Then
                                MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(concepto_, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    ' Deductions never carry exempt or taxable amounts, so both are cleared for
                    ' each one.
                    concepto_.Exento = 0
                    concepto_.Gravado = 0
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the most recent anniversary of the entry date that is strictly before today, using
    ''' the current year first and falling back to the previous year.
    ''' </summary>
    Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        ' Declara variables.
        Dim dtAniversario As Date
        Dim strFecha As String

        ' La fecha de ingreso (argumento) se guarda en otras variables.
        Dim intMes As Integer = FechaIngreso.Month
        Dim intDia As Integer = FechaIngreso.Day

        ' Revisar si la fecha de ingreso corresponde al día 29 de febrero
        ' y si el año actual es bisiesto.
        If (intMes = 2) And (intDia = 29) Then
            ' Si el año no es bisiesto, usa el día anterior (28) y el mes
            ' de la fecha de ingreso (2) con el año actual.
            If Date.IsLeapYear(Date.Now.Year) = False Then
                ' The date text is built day first as day/month/year, so Convert.ToDateTime relies
                ' on the current culture reading the day before the month.
                strFecha = (intDia - 1) & "/" & intMes & "/" & Date.Now.Year.ToString
            Else ' de lo contrario, sí es bisiesto, guarda la fecha del año
                ' actual, a partir del día y mes de ingreso.
                strFecha = intDia & "/" & intMes & "/" & Date.Now.Year.ToString
            End If
        Else ' De lo contrario, la fecha de ingreso es otra que no
            ' corresponde al 29 de febrero
            ' guarda la fecha del año actual, a partir del día y mes de ingreso.
            strFecha = intDia & "/" & intMes & "/" & Date.Now.Year.ToString

        End If

        ' Convertir los datos guardados en un string, en fecha de calendario.
        dtAniversario = Convert.ToDateTime(strFecha)

        ' Comparar las fechas.
        ' Si el aniversario del año actual ya pasó, ese es el último aniversario.
        If DateDiff(DateInterval.Day, dtAniversario, DateTime.Now) > 0 Then
            ' DateDiff in days is 0 on the anniversary day itself, so on that day the previous
            ' year's date is returned.
            fnUltimoAniversario = dtAniversario
        Else

            ' Revisar si la fecha de ingreso corresponde al día 29 de febrero
            ' y si el año anterior es bisiesto.
            If (intMes = 2) And (intDia = 29) Then
                ' Si el año no es bisiesto, usa el día anterior (28) y el mes
                ' de la fecha de ingreso (2) con el año anterior.
                If Date.IsLeapYear(Date.Now.Year - 1) = False Then
                    ' In VB arithmetic binds tighter than the & operator, so the year is reduced
                    ' by one before it is joined to the text.
                    strFecha = (intDia - 1) & "/" & intMes & "/" & Date.Now.Year - 1
                Else ' de lo contrario, sí es bisiesto, guarda la fecha del año
                    ' el año anterior, a partir del día y mes de ingreso.
                    strFecha = intDia & "/" & intMes & "/" & Date.Now.Year - 1
                End If
            Else ' De lo contrario, la fecha de ingreso es otra que no
                ' corresponde al 29 de febrero
                ' guarda la fecha del año anterior, a partir del día y mes de ingreso.
                strFecha = intDia & "/" & intMes & "/" & Date.Now.Year - 1

            End If

            ' Convertir los datos guardados en un string, en fecha de calendario.
            dtAniversario = Convert.ToDateTime(strFecha)

            ' Si el aniversario del año actual aún no llega, entonces el
            ' último aniversario corresponde al año anterior.
            fnUltimoAniversario = dtAniversario
        End If
    End Function
End Class
