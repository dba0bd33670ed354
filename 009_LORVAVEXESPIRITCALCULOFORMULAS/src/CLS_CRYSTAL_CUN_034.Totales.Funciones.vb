' Runs the totals stage of a payroll calculation for one worker and period. Each step reads and
' writes the Total, Cap1–Cap3, Exento and Gravado fields of concepts fetched by key from the
' shared concept collection. Later steps read totals that earlier steps wrote: the DEDU sum feeds
' the net pay split, and EXEN feeds the deductible split, so the caller's order matters. Every
' step catches its own exception, shows a message box and returns, so the calculation goes on with
' whatever totals were already written.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MODELO

Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

#Region "Cálculo de Nómina"
	''' <summary>
	''' Sums the Total of every deduction concept ("D") flagged Totaliza into DEDU. DEDU is zeroed
	''' first so a rerun does not add onto the previous sum.
	''' </summary>
	Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTO As CLS_CONCEPTO
		Try
			mCONCEPTOS.Item("DEDU").Total = 0
			For Each mCONCEPTO In mCONCEPTOS
				' The type test is case-sensitive and trimmed, so a stored "d" is not counted
				' here.
				If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
					mCONCEPTOS.Item("DEDU").Total += mCONCEPTO.Total
				End If
			Next
		Catch ex As Exception
			MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Puts the net pay (PERC minus DEDU) into exactly one of TARJ, CHEQ or TOTA, chosen by the
	''' worker's payment type. It needs DEDU and PERC to be current before it runs.
	''' </summary>
	Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim Pago As Double = .Item("PERC").Total - .Item("DEDU").Total
				' All three outputs are zeroed first, so a payment type other than the three
				' handled leaves every output at 0.
				.Item("CHEQ").Total = 0
				.Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                ' The match ignores case and surrounding spaces, so " cheque " selects CHEQ.
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Pago
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Pago
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Pago
                End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Does the same net pay split as the method above, but first records an overdraft whenever
	''' deductions exist.
	''' </summary>
	Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
            With mCONCEPTOS
                Dim oTRABAJADOR = mTRABAJADOR
                Dim oPERIODO = mPERIODO
				Dim Pago As Double = .Item("PERC").Total - .Item("DEDU").Total
                ' With DEDU at zero no overdraft is created and SGIRO keeps its previous value.
                ' For example, PERC 1000 and DEDU 1200 give Pago -200, so SGIRO becomes 200 and
                ' the payment output gets -200.
                If .Item("DEDU").Total <> 0 Then
                    CLS_CONCEPTO.CreaSobreGiro(oTRABAJADOR.Clave.Trim, oPERIODO.SecuenciaActual, Pago, oPERIODO.Clave.Trim)
                    If Pago < 0 Then
                        Dim Importe As Double = Pago * -1
                        .Item("SGIRO").Total = Importe
                    Else
                        .Item("SGIRO").Total = 0
                    End If
                End If
				.Item("CHEQ").Total = 0
				.Item("TOTA").Total = 0
                .Item("TARJ").Total = 0
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
                    .Item("TARJ").Total = Pago
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    .Item("CHEQ").Total = Pago
                ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    .Item("TOTA").Total = Pago
                End If
            End With
		Catch ex As Exception
			MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' For card or cheque payers only, CHEQ1 is PERC minus the sum of concepts 51, 59, 65 and REDO,
	''' not minus DEDU. Other payers keep their existing CHEQ1.
	''' </summary>
	Function c_CHEQ1_MONEDA_EXTRANJERA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
				With mCONCEPTOS
					.Item("CHEQ1").Total = .Item("PERC").Total - (.Item("51").Total + .Item("59").Total + .Item("65").Total + .Item("REDO").Total)
				End With
			End If
		Catch ex As Exception
			MessageBox.Show("c_CHEQ1_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' For cash payers only, TOTA becomes PERC minus DEDU. Other payers' TOTA is left untouched.
	''' </summary>
	Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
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
	''' Sums Exento into EXEN and overwrites EXEN, not adds to it.
	''' </summary>
	Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTO As CLS_CONCEPTO
		Try
			Dim GENERAL1 As Double = 0
			For Each mCONCEPTO In mCONCEPTOS
				' And binds tighter than Or, so a concept counts when it is a nonzero "P" or when
				' its key is 49, whatever that concept's type or total.
				If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 Or mCONCEPTO.Clave.Trim = "49" Then
					GENERAL1 += mCONCEPTO.Exento
				End If
			Next
			mCONCEPTOS.Item("EXEN").Total = GENERAL1
		Catch ex As Exception
			MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Splits EXEN by a percentage parameter. For example, FactorSubcidio 40 with EXEN 1000 gives
	''' EXDED 400 and EXNDE 600. With the factor at 0, both keep their previous values.
	''' </summary>
	Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If gPARAMS02.FactorSubcidio <> 0 Then
					Dim factorSubcidio As Double = (gPARAMS02.FactorSubcidio / 100)
					Dim exenDE As Double = .Item("EXEN").Total * factorSubcidio
					Dim exenNDE As Double = .Item("EXEN").Total - exenDE
					.Item("EXDED").Total = exenDE
					.Item("EXNDE").Total = exenNDE
				End If
			End With
		Catch ex As Exception
			MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Delegates the taxable income totals to the shared module; this wrapper only adds the error
	''' message.
	''' </summary>
	Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			MOD_FUNCIONES.GENERA_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
		Catch ex As Exception
			MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Rebuilds the payroll tax amount (2%SN), its base (B2%N) and the BIETU base from scratch on
	''' each call by zeroing them and rescanning every concept.
	''' </summary>
	Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTO As CLS_CONCEPTO
		Dim CONCEPTO As String
		Try
			With mCONCEPTOS
				.Item("2%SN").Total = 0
				.Item("B2%N").Total = 0
				.Item("BIETU").Total = 0
				For Each mCONCEPTO In mCONCEPTOS
					CONCEPTO = mCONCEPTO.Clave.Trim & ","
                    ' InStr gives the position of the key, or 0 when it is absent. The key is
                    ' matched as a whole entry, so every key in the list ends with a comma.
                    If (InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & CONCEPTO) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza) Then
                        ' The rate parameter is applied as a plain multiplier. At 0.02, a concept
                        ' total of 1000 adds 20 to 2%SN and 1000 to B2%N.
                        .Item("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                        .Item("B2%N").Total += (mCONCEPTO.Total)
                    End If
                    ' This key is matched as a whole entry of the comma-separated list.
                    If InStr("," & Replace(gPARAMS02.ConceptosIETU, " ", "") & ",", "," & mCONCEPTO.Clave.Trim & ",") Then   '// 2018-03-18 Reglas emitidas por el SAT
                        ' BIETU takes any listed concept's total, with no check on type, Totaliza
                        ' or a zero total.
                        .Item("BIETU").Total += (mCONCEPTO.Total)
                    End If
                Next
            End With
		Catch ex As Exception
			MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
		End Try
	End Function

    ''' <summary>
    ''' Copies the worker's incapacity and absence days into DINCAP and DAUS, and zeroes the pay
    ''' output for the worker's payment type.
    ''' </summary>
    Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
                'TOTAL POR DIAS A DESCONTAR
                If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                    ' Card and cheque payers both clear CHEQ; every other type, including an
                    ' unrecognised one, clears TOTA. TARJ is not changed here.
                    .Item("CHEQ").Total = 0
                Else
                    .Item("TOTA").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when a foreign currency amount was captured in 01A. It derives 61 and 50 from that
    ''' amount and stores them as captured incidences.
    ''' </summary>
    Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                Dim DIAS As Integer = Date.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
            End With
            With mCONCEPTOS
                Dim DIAS_PAGADOS As Double = .Item("50").Total 'TIEMPOS
                Dim SALDO_ING As Double
                'LA REGLA DERIVA EN UNA INCIDENCIA, SOLO EN CASO DE QUE SE HAYA CAPTURADO 
                If .Item("01A").Cap1 <> 0 Or .Item("01A").Cap2 <> 0 Or .Item("01A").Cap3 <> 0 Then
                    If .Item("01A").Cap1 <> 0 Then
                        ' Cap1 holds foreign currency and is converted here; Cap2 and Cap3 are taken as
                        ' already converted. For example, 100 at TipoCambio 20 gives 2000, and
                        ' SALDO_ING is 1000.
                        .Item("01A").Total = .Item("01A").Cap1 * gPARAMS02.TipoCambio
                        SALDO_ING = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap2 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap2
                        SALDO_ING = .Item("01A").Total / 2
                    ElseIf .Item("01A").Cap3 <> 0 Then
                        .Item("01A").Total = .Item("01A").Cap3
                        SALDO_ING = .Item("01A").Total / 2
                    End If
                    ' A captured value for 61 takes precedence. Otherwise 61 is half of 01A minus
                    ' 65A; for example, SALDO_ING 1000 with 65A at 300 gives 700.
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    Else
                        .Item("61").Total = SALDO_ING - .Item("65A").Total
                        ' Storing the derived value in Cap1, marking it captured and saving the
                        ' incidence makes later runs take the Cap1 branch above instead of
                        ' recalculating.
                        .Item("61").Cap1 = .Item("61").Total
                        .Item("61").Capturado = True
                        .Item("61").InsertIncidencia(mTRABAJADOR.Clave)
                    End If
                    If .Item("50").Cap1 <> 0 Then
                        ' Cap1 already holds the amount net of CHEQ, so it is used as it is and
                        ' saved as an incidence. For example, Cap1 400 gives 400 on every run.
                        .Item("50").Total = .Item("50").Cap1
                        .Item("50").Capturado = True
                        .Item("50").InsertIncidencia(mTRABAJADOR.Clave)
                    ElseIf .Item("50").Cap2 <> 0 Then
                        .Item("50").Total = .Item("50").Cap2
                    ElseIf .Item("50").Cap3 <> 0 Then
                        .Item("50").Total = .Item("50").Cap3
                    Else
                        ' Uses 61 as set just above, minus the current CHEQ. For example, 61 at
                        ' 700 and CHEQ at 500 give 200, so CHEQ must already be calculated.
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
	Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Dim mCONCEPTO As CLS_CONCEPTO
		Try

            With mCONCEPTOS
                For Each mCONCEPTO In mCONCEPTOS
                    If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
                    End If
                Next
            End With

		Catch ex As Exception
			MessageBox.Show("c_IETU() : " & ex.Message)
		End Try
	End Function
#End Region

#Region "IMPLEMENTACION DE FUNCIONES ALTERNAS"
	''' <summary>
	''' Sets the totals of income concepts ("P") whose Total is still 0 from their first nonzero
	''' capture column, then resets their exempt and taxable split. Concepts with a nonzero Total
	''' are skipped entirely.
	''' </summary>
	Protected Sub fnAplicaPercepciones(
	 ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
	  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
	   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
		ByVal mSALDOS As CLS_SALDOS_COLLECTION,
		 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String)

		Dim oCONCEPTO As CLS_CONCEPTO

		Try
			For Each oCONCEPTO In mCONCEPTOS
				If oCONCEPTO.TipoConcepto.Trim.ToUpper = "P" And oCONCEPTO.Total = 0 Then
					' A concept that is not captured keeps Total 0, yet still gets its Exento and
					' Gravado reset below.
					If oCONCEPTO.Capturado Then 'Si se capturó 
						If oCONCEPTO.Cap1 <> 0 Then 'En la primer columna de captura
							oCONCEPTO.Total = oCONCEPTO.Cap1
						ElseIf oCONCEPTO.Cap2 <> 0 Then 'En la segunda columna de captura
							oCONCEPTO.Total = oCONCEPTO.Cap2
						ElseIf oCONCEPTO.Cap3 <> 0 Then 'En la tercer columna de captura
							oCONCEPTO.Total = oCONCEPTO.Cap3
						Else
							oCONCEPTO.Total = 0
						End If
					End If

					'SET EXENTO Y GRAVADO
					oCONCEPTO.Exento = 0
					'verifica si es NORMAL
					oCONCEPTO.Gravado = IIf(oCONCEPTO.ClaseCon = "NORMAL", oCONCEPTO.Total, 0)

				End If
			Next
		Catch ex As Exception
			MessageBox.Show("fnAplicaPercepciones : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Adds a concept's taxable part (Total minus Exento) to PGR1, PGR2 or PGR3, chosen by its
	''' Reglamento code (80, 86 or 79). Other codes add nothing.
	''' </summary>
	Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTO
				' The targets are accumulated, so calling this twice for the same concept counts
				' it twice; the caller must zero the PGR totals first.
				Select Case .Reglamento
					Case 80 'PGR1
						mCONCEPTOS.Item("PGR1").Total += (.Total - .Exento)
					Case 86 'PGR2
						mCONCEPTOS.Item("PGR2").Total += (.Total - .Exento)
					Case 79 'PGR3
						mCONCEPTOS.Item("PGR3").Total += (.Total - .Exento)
				End Select
			End With
		Catch ex As Exception
			MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Sets deduction totals either from a capture or, when requested and the concept keeps a
	''' balance, from the balance module. It then marks them as neither exempt nor taxable.
	''' </summary>
	Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
	  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
		 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)

		Dim oCONCEPTO As CLS_CONCEPTO
		Try
			For Each oCONCEPTO In mCONCEPTOS
				If oCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
					' Unlike income concepts, this runs even when Total is already set, so a
					' captured deduction with every column at 0 is reset to 0.
					If oCONCEPTO.Capturado Then 'Si se capturó 
						If oCONCEPTO.Cap1 <> 0 Then 'En la primer columna de captura
							oCONCEPTO.Total = oCONCEPTO.Cap1
						ElseIf oCONCEPTO.Cap2 <> 0 Then 'En la segunda columna de captura
							oCONCEPTO.Total = oCONCEPTO.Cap2
						ElseIf oCONCEPTO.Cap3 <> 0 Then 'En la tercer columna de captura
							oCONCEPTO.Total = oCONCEPTO.Cap3
						Else
							oCONCEPTO.Total = 0
						End If
					ElseIf AplicaSaldos AndAlso oCONCEPTO.IsManejaSaldo Then 'Si maneja saldo
						MOD_FUNCIONES.fnCALCULaSALDoCONCEPTo(oCONCEPTO, mSALDOS, Operacion)
					End If
					oCONCEPTO.Exento = 0
					oCONCEPTO.Gravado = 0
				End If
			Next
		Catch ex As Exception
			MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
		End Try
	End Sub
	''' <summary>
	''' Returns the most recent anniversary of the hire date before today, in this year or the
	''' previous one. For example, a hire date of 15 March gives this year's 15 March when today is
	''' 1 June, and last year's 15 March when today is 1 February.
	''' </summary>
	Public Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date

		Dim dFechaAniv As Date
		Dim sFechaAniv As String
		Dim nMes As Integer
		Dim nDia As Integer
		Dim dDias As Integer

		nMes = FechaIngreso.Month
		nDia = FechaIngreso.Day

		' A 29 February hire date falls back to 28 February in years without that day, so the date
		' can be built.
		If nMes = 2 And nDia = 29 Then
			If Date.IsLeapYear(Date.Now.Year) Then
				sFechaAniv = nDia & "/" & nMes & "/" & Date.Now.Year.ToString
			Else
				sFechaAniv = (nDia - 1) & "/" & nMes & "/" & Date.Now.Year.ToString
			End If
		Else
			sFechaAniv = nDia & "/" & nMes & "/" & Date.Now.Year.ToString
		End If

		' The text is built as day/month/year, so parsing relies on the current culture reading
		' that order.
		dFechaAniv = Convert.ToDateTime(sFechaAniv)

		dDias = CInt(DateDiff(DateInterval.Day, dFechaAniv, Date.Now))

		' A count of 0 or less means this year's date is today or still ahead, so the anniversary
		' is rebuilt with the previous year.
		If dDias > 0 Then
			Return dFechaAniv
		Else

			' The same leap-year fallback is repeated for the previous year.
			If nMes = 2 And nDia = 29 Then
				If Date.IsLeapYear(Date.Now.Year - 1) Then
					sFechaAniv = nDia & "/" & nMes & "/" & (Date.Now.Year - 1).ToString
				Else
					sFechaAniv = (nDia - 1) & "/" & nMes & "/" & (Date.Now.Year - 1).ToString
				End If
			Else
				sFechaAniv = nDia & "/" & nMes & "/" & (Date.Now.Year - 1).ToString
			End If

			dFechaAniv = Convert.ToDateTime(sFechaAniv)
			Return dFechaAniv
		End If

	End Function

#End Region



End Class
