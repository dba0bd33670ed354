' Calculates one worker's payroll for a period by running a fixed chain of concept steps over a
' shared concept collection keyed by concept code, where each step reads and writes Total, Exento,
' Gravado and the Cap1–Cap3 capture fields that later steps depend on. ProcesarCalculoNomina and
' ProcesarCalculoAguinaldo are the interface entry points: when the worker's CalcularNomina is set
' they run the chain, and otherwise they only record day counts and clear the payment totals. The
' chain ends with summary steps that tally exempt and taxable amounts, perceptions and deductions,
' then split the net pay by payment type. Rates and concept lists come from gPARAMS02. Each method
' shown here catches its own errors and reports them in a message box, so a failure in one of them
' does not stop the chain that called it.
Partial Public Class CLS_FENDAZO
	Implements I_FORMULARIO

#Region "DESPUES DE CALCULOS"

	''' <summary>
	''' Net pay is PERC minus DEDU, placed in exactly one of TARJ, CHEQ or TOTA according to the
	''' trimmed, uppercased TipoPago. For example, PERC 5000, DEDU 1200 and TipoPago "cheque " give
	''' CHEQ 3800 with TARJ and TOTA at 0. A payment type outside the three leaves all of them at 0.
	''' It must run after c_PERC_PERCEPCIONES_ and c_DEDU_DEDUCCIONES_ so that it reads their final
	''' totals.
	''' </summary>
	Public Function c_CHEQ_NOMINA_ELECTRONICA2_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				Dim mVTotal As Double = .Item("PERC").Total - .Item("DEDU").Total

				' All three buckets are reset first, so a value from an earlier call or an earlier
				' payment type cannot remain beside the new one.
				.Item("CHEQ").Total = 0
				.Item("TOTA").Total = 0
				.Item("TARJ").Total = 0

				If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Then
					.Item("TARJ").Total = mVTotal
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
					.Item("CHEQ").Total = mVTotal
				ElseIf UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
					.Item("TOTA").Total = mVTotal
				End If

			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA2_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Sums the Exento field of every concept in the collection into EXEN. The perception steps
	''' must already have set Exento, since this only adds the values that are present.
	''' </summary>
	Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCONCEPTO As CLS_CONCEPTO
			Dim mVTotal As Double
			mVTotal = 0
			For Each mCONCEPTO In mCONCEPTOS
				mVTotal = mVTotal + mCONCEPTO.Exento
			Next

			' The total is assigned rather than added, so running the step again gives the same
			' EXEN.
			mCONCEPTOS.Item("EXEN").Total = mVTotal

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Splits EXEN into a deductible part, EXDED = EXEN × FactorSubcidio / 100, and the remainder,
	''' EXNDE. For example, factor 53 and EXEN 1000 give 530 and 470. When the factor is 0, neither
	''' concept is written and both keep their earlier totals. EXEN must already be computed by
	''' c_EXEN_EXENTOS_NOMINA_.
	''' </summary>
	Public Function c_EXEN_DEDUCIBLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			With mCONCEPTOS
				If gPARAMS02.FactorSubcidio <> 0 Then
					Dim Subsidio As Double
					Dim VTotalDeducible As Double
					Dim VTotalNoDeducible As Double

					Subsidio = gPARAMS02.FactorSubcidio / 100
					VTotalDeducible = .Item("EXEN").Total * Subsidio
					VTotalNoDeducible = .Item("EXEN").Total - VTotalDeducible

					.Item("EXDED").Total = VTotalDeducible
					.Item("EXNDE").Total = VTotalNoDeducible
				End If
			End With
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("c_EXEN_DEDUCIBLE_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Groups the Gravado of each concept into three buckets by its Reglamento value: 80 goes to
	''' PGR1, 86 to PGR2 and 79 to PGR3. Concepts with any other value add nothing.
	''' </summary>
	Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCONCEPTO As CLS_CONCEPTO
			Dim mVTotal As Double
			Dim mVTotal2 As Double
			Dim mVTotal3 As Double

			mVTotal = 0
			mVTotal2 = 0
			mVTotal3 = 0

			For Each mCONCEPTO In mCONCEPTOS
				Select Case mCONCEPTO.Reglamento

					Case 80
						mVTotal = mVTotal + mCONCEPTO.Gravado

					Case 86
						mVTotal2 = mVTotal2 + mCONCEPTO.Gravado

					Case 79
						mVTotal3 = mVTotal3 + mCONCEPTO.Gravado

				End Select
			Next

			' The buckets are assigned, not accumulated, so repeated runs do not double them.
			' fnREGLAMENTO_IMPUESTOS instead adds to these same concepts.
			mCONCEPTOS.Item("PGR1").Total = mVTotal
			mCONCEPTOS.Item("PGR2").Total = mVTotal2
			mCONCEPTOS.Item("PGR3").Total = mVTotal3

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Rebuilds 2%SN from zero. It adds Total × _2PorcientoSobreNomina for each perception ("P")
	''' whose key appears in the Conceptos2pSn list, whose total is nonzero and which has Totaliza
	''' set. The parameter is applied directly with no division by 100, unlike FactorSubcidio.
	''' </summary>
	Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim mCONCEPTO As CLS_CONCEPTO
			Dim mCADENA As String

			mCONCEPTOS.Item("2%SN").Total = 0

			For Each mCONCEPTO In mCONCEPTOS
				' The key is matched with a trailing comma, so the list holds comma-terminated
				' keys, and a key such as 1 does not match inside the entry 10,.
				mCADENA = mCONCEPTO.Clave.Trim & ","
				If InStr(gPARAMS02.Conceptos2pSn, mCADENA) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
					mCONCEPTOS.Item("2%SN").Total += mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina
				End If

			Next

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Runs in place of the whole chain when CalcularNomina is off. It still copies the worker's
	''' incapacity, vacation and absence days into DINCAP, DVAC and DAUS, so those counts are kept
	''' even though no pay is calculated.
	''' </summary>
	Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			mCONCEPTOS.Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
			mCONCEPTOS.Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
			mCONCEPTOS.Item("DAUS").Total = mTRABAJADOR.DiasAusentismo
			' For employees not calculated, card and cheque both clear CHEQ and TARJ, and any
			' other type clears TOTA.
			If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
				mCONCEPTOS.Item("CHEQ").Total = 0
				mCONCEPTOS.Item("TARJ").Total = 0
			Else
				mCONCEPTOS.Item("TOTA").Total = 0
			End If
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
		End Try
	End Function

	''' <summary>
	''' Acts only when concept 01A has a captured value in Cap1, Cap2 or Cap3. In that case it
	''' derives 01A, then 61 and then 50 from each other. PeriodoP and ConceptosP refer to the same
	''' objects that were passed in, so every write lands in the caller's collection.
	''' </summary>
	Public Function c_01A_DIVISAS_EXTRANJERAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			Dim PeriodoP As CLS_PERIODO
			Dim ConceptosP As CLS_COLLECTION_CONCEPTOS
			Dim VIALPORCENTAJE As Double
			Dim DiasDeElMes As Integer
			Dim VDIAS As Double

			PeriodoP = mPERIODO
			ConceptosP = mCONCEPTOS

			DiasDeElMes = System.DateTime.DaysInMonth(Year(PeriodoP.FechaInicial), Month(PeriodoP.FechaInicial))

			VDIAS = ConceptosP.Item("50").Total


			If (ConceptosP.Item("01A").Cap1 <> 0 Or ConceptosP.Item("01A").Cap2 <> 0) Or ConceptosP.Item("01A").Cap3 <> 0 Then


				' If Cap1 is set, it is treated as an amount to convert with TipoCambio; otherwise
				' Cap3 is taken as is. If only Cap2 is set, 01A is not written and VIALPORCENTAJE
				' stays 0. Example: Cap1 100 and TipoCambio 20 give 01A 2000 and VIALPORCENTAJE
				' 1000.
				If ConceptosP.Item("01A").Cap1 <> 0 Then
					ConceptosP.Item("01A").Total = ConceptosP.Item("01A").Cap1 * gPARAMS02.TipoCambio
					VIALPORCENTAJE = ConceptosP.Item("01A").Total / 2
				ElseIf ConceptosP.Item("01A").Cap3 <> 0 Then
					ConceptosP.Item("01A").Total = ConceptosP.Item("01A").Cap3
					VIALPORCENTAJE = ConceptosP.Item("01A").Total / 2
				End If


				' Concept 61 takes its first nonzero capture. Only when none exists is it computed
				' as half of 01A minus 65A, for example 1000 − 300 = 700.
				If ConceptosP.Item("61").Cap1 <> 0 Then
					ConceptosP.Item("61").Total = ConceptosP.Item("61").Cap1
				ElseIf ConceptosP.Item("61").Cap2 <> 0 Then
					ConceptosP.Item("61").Total = ConceptosP.Item("61").Cap2
				ElseIf ConceptosP.Item("61").Cap3 <> 0 Then
					ConceptosP.Item("61").Total = ConceptosP.Item("61").Cap3
				Else
					' The computed amount is written back as Cap1 and flagged Capturado with an
					' incidence for the worker. As a result, later steps that check Capturado
					' treat it as captured, and fnAplicaSaldoSyDeducciones would then take Cap1 as
					' the total of a deduction.
					ConceptosP.Item("61").Total = VIALPORCENTAJE - ConceptosP.Item("65A").Total
					ConceptosP.Item("61").Cap1 = ConceptosP.Item("61").Total
					ConceptosP.Item("61").Capturado = True
					ConceptosP.Item("61").InsertIncidencia((mTRABAJADOR.Clave))
				End If


				' Concept 50 ends as the net after CHEQ. Either its own Cap1 is reduced by CHEQ,
				' or, with no capture, it is 61 minus CHEQ. Continuing the example, 61 at 700 and
				' CHEQ at 500 give 50 = 200.
				If ConceptosP.Item("50").Cap1 <> 0 Then
					' The captured amount is replaced in place by itself minus the current CHEQ
					' total.
					ConceptosP.Item("50").Cap1 = ConceptosP.Item("50").Cap1 - ConceptosP.Item("CHEQ").Total
					ConceptosP.Item("50").Total = ConceptosP.Item("50").Cap1
					ConceptosP.Item("50").Capturado = True
					ConceptosP.Item("50").InsertIncidencia((mTRABAJADOR.Clave))
				ElseIf ConceptosP.Item("50").Cap2 <> 0 Then
					ConceptosP.Item("50").Total = ConceptosP.Item("50").Cap2
				ElseIf ConceptosP.Item("50").Cap3 <> 0 Then
					ConceptosP.Item("50").Total = ConceptosP.Item("50").Cap3
				Else
					ConceptosP.Item("50").Cap1 = ConceptosP.Item("61").Total - ConceptosP.Item("CHEQ").Total
					ConceptosP.Item("50").Total = ConceptosP.Item("50").Cap1
					ConceptosP.Item("50").Capturado = True
					ConceptosP.Item("50").InsertIncidencia((mTRABAJADOR.Clave))
				End If

			End If


		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("c_01A_DIVISAS_EXTRANJERAS_() : " + ex.Message)
		End Try
	End Function

	Public Function c_IETU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			Dim mCONCEPTO As CLS_CONCEPTO
			For Each mCONCEPTO In mCONCEPTOS
				If InStr(gPARAMS02.ConceptosIETU, mCONCEPTO.Clave.Trim) Then
				End If
			Next
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("c_IETU() : " + ex.Message)
		End Try
	End Function

#End Region

#Region "FUNCIONES"
	'Aplica los totales gravados por cada reglamento 
	Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
			' Adds Total − Exento, the taxable part computed here rather than read from Gravado,
			' to the bucket for the concept's Reglamento. For example, Total 1000 and Exento 200
			' under 86 add 800 to PGR2. Because it accumulates, the caller must zero the buckets
			' beforehand.
			Select Case mCONCEPTO.Reglamento
				Case 80
					mCONCEPTOS.Item("PGR1").Total += mCONCEPTO.Total - mCONCEPTO.Exento
				Case 86
					mCONCEPTOS.Item("PGR2").Total += mCONCEPTO.Total - mCONCEPTO.Exento
				Case 79
					mCONCEPTOS.Item("PGR3").Total += mCONCEPTO.Total - mCONCEPTO.Exento
			End Select
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " + ex.Message)
		End Try
	End Sub
#End Region

	''' <summary>
	''' Applies only to concepts of type "D", comparing the trimmed and uppercased type. A captured
	''' deduction takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero; for example,
	''' Cap1 0 and Cap2 150 give Total 150. An uncaptured deduction that manages a balance is handed
	''' to fnCALCULaSALDoCONCEPTo with Operacion, but only when AplicaSaldos is True. The Try wraps
	''' the whole loop, so an error stops the remaining concepts.
	''' </summary>
	Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
	  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
	  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
	  ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
		Dim mCONCEPTO As CLS_CONCEPTO
		Try
			For Each mCONCEPTO In mCONCEPTOS
				If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
					If mCONCEPTO.Capturado Then
						If Not mCONCEPTO.Cap1 = 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap1
						ElseIf Not mCONCEPTO.Cap2 = 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap2
						ElseIf Not mCONCEPTO.Cap3 = 0 Then
							mCONCEPTO.Total = mCONCEPTO.Cap3
						Else
							mCONCEPTO.Total = 0
						End If
					Else
						If AplicaSaldos Then
							'Modificado 03-Oct-2015
							If mCONCEPTO.IsManejaSaldo Then
								Call fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
							End If
						End If
					End If
					' Every deduction leaves with no exempt or taxable share, whichever branch it
					' took, so later sums of Exento or Gravado over the collection count only
					' perceptions.
					mCONCEPTO.Exento = 0
					mCONCEPTO.Gravado = 0
				End If
			Next
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("fnAplicaSaldoSyDeducciones : " + ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Returns the most recent anniversary of FechaIngreso relative to the current date: this
	''' year's if it has already passed, otherwise last year's. For example, an entry in March gives
	''' this year's March date when today is in June, and last year's when today is in January.
	''' DateDiff counts whole days against Date.Now, which carries the time of day, so on the
	''' anniversary itself the difference is 0 and last year's date is returned.
	''' </summary>
	Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
		Dim FechaInc As Date, MesDeIngreso As Integer, DiaDeIngreso As Integer, DiasDelAniversario As Integer, mFechaCadena2 As String
		Dim FechaUltimoAniv As Date, ValorDeReturn As Date
		MesDeIngreso = FechaIngreso.Month
		DiaDeIngreso = FechaIngreso.Day
		' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
		'    SI LA FECHA DE INGRESO ES 02-29 se analiza para los años no bisiestos a partir de la
		'    fecha del aniversario.
		If MesDeIngreso = 2 And DiaDeIngreso = 29 Then
			If Not Date.IsLeapYear(Date.Now.Year) Then
				mFechaCadena2 = (DiaDeIngreso - 1).ToString + "/" + MesDeIngreso.ToString + "/" + Date.Now.Year.ToString
			Else
				mFechaCadena2 = DiaDeIngreso.ToString + "/" + MesDeIngreso.ToString + "/" + Date.Now.Year.ToString
			End If
		Else
			mFechaCadena2 = DiaDeIngreso.ToString + "/" + MesDeIngreso.ToString + "/" + Date.Now.Year.ToString
		End If
		' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
		FechaInc = DateTime.ParseExact(mFechaCadena2, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)

		DiasDelAniversario = DateDiff(DateInterval.Day, FechaInc, Date.Now)

		If DiasDelAniversario > 0 Then
			FechaUltimoAniv = FechaInc
		Else
			' The previous-year fallback applies the same February 29 rule, checked against the
			' previous year.
			If MesDeIngreso = 2 And DiaDeIngreso = 29 Then
				If Not Date.IsLeapYear(Date.Now.Year - 1) Then
					mFechaCadena2 = (DiaDeIngreso - 1).ToString + "/" + MesDeIngreso.ToString + "/" + (Date.Now.Year - 1).ToString
				Else
					mFechaCadena2 = DiaDeIngreso.ToString + "/" + MesDeIngreso.ToString + "/" + (Date.Now.Year - 1).ToString
				End If
			Else
				mFechaCadena2 = DiaDeIngreso.ToString + "/" + MesDeIngreso.ToString + "/" + (Date.Now.Year - 1).ToString
			End If
			FechaUltimoAniv = DateTime.ParseExact(mFechaCadena2, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
		End If
		ValorDeReturn = FechaUltimoAniv
		Return ValorDeReturn
	End Function

#Region "PROCEDIMIENTOS"

	''' <summary>
	''' Main payroll entry point. The order matters because the steps share the collection: day
	''' counts come first, then perceptions, then the exempt and taxable tallies, then deductions,
	''' provisions and the closing totals. When CalcularNomina is off, only
	''' c_NO_CALCULADO_INCAPACITADO runs.
	''' </summary>
	Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
	ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
		Try
			If mTRABAJADOR.CalcularNomina Then
				'Inicio de calculos 
				c_DIASF_DiasFaltaInjustificada((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_DPXP_DiasPermisoPaternidad((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_RETA_Retardos((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_DIAS_DiasVacaciones((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				c_DVIG_DiasTrabajados((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				c_DAUS_DiasAusentismos((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				c_DDESC_DiasDescanso((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				c_DINCAP_DiasIncapacidad((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))

				p_01_Sueldo((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				' The p_02 step runs only for periods whose trimmed category is exactly "SEMANAL".
				If mPERIODO.Categoria.Trim = "SEMANAL" Then
					p_02_SeptimoDia((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				End If
				p_02P_PermisoPaternidad((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				p_03_BonificacionAnual((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				p_04_CuartosExtras((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				p_05_DiasPendientes((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				p_06_Comisiones((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))

				p_10_HORAS_EXTRAS_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mHORAsEXTRAS))
				p_12_ANTICIPO_SUELDO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_13_GRATIFICACIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_14_RETROACTIVO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_15_TURNOS_DOBLES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_16_COMPENSACIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_19_PRIMA_DOMINICAL_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_20_VACACIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_21_PRIMA_VACACIONAL_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES))
				p_22_PREMIOxPRODUCTIVIDAD_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))

				p_23_OTRAS_PERCEPCIONES_F_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_27_AYUDA_RENTA_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_29_OTRAS_PERCEPCIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				p_30_AGUINALDO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES))
				p_31_PTU_PAGO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))

				'Modificado 12-Nov-2015
				p_40_PremioPuntualidad((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				p_41_PremioAsistencia((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				p_42_FondoAhorro((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				p_45_ValesDespensa((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				p_46_SUBSIDIO_POR_INCAP_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				
				'Modificado 08-Abr-2013
				p_50_AJUSTE_SUELDOS_NETOS_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))

				' Perceptions, exempt amounts and taxable buckets are tallied here, before any
				' deduction step, because fnAplicaSaldoSyDeducciones next zeroes Exento and
				' Gravado on deductions.
				c_PERC_PERCEPCIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_EXEN_EXENTOS_NOMINA_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_PGR1_PERCEPCION_GRAVADA_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				' Balances are applied with AplicaSaldos True and operation "N" before the tax
				' steps run.
				fnAplicaSaldoSyDeducciones((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS), (True), ("N"))

				' A period whose tax table is "99" uses d_51_ISPT_ with the annual collection; any
				' other table goes through d_51_ISPT_SegunTabla.
				If mPERIODO.Tabla_Ispt.Trim = "99" Then
					d_51_ISPT_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES))
				Else
					d_51_ISPT_SegunTabla((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				End If

				d_51x_REGLAMENTO_86_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_51xx_REGLAMENTO_79_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))


				d_51C_AJUSTE_CREDITO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mSALDOS))
				d_52_Imss((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				d_53_VALES_DESPENSA_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_54_FONDO_AHORRO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mSALDOS), (mANUALES))
				d_55_PENSION_ALIMENTICIA_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_56_CreditoInfonavit((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				d_56A_AJUSTE_INFONAVIT_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_56B_INFONAVIT_PENDIENTE_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_56C_CREDITO_INFONAVIT((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_58_CUOTA_SINDICAL_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_59_ALIMENTOS_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_61_ANTICIPO_SUELDO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mSALDOS))

				d_65_HABITACION_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))

				d_65A_CxC_EMPLEADOS_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mSALDOS))
				d_65B_GAFETES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_65C_DIAS_PAGADOS_EXE_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_69_OTROS_DESCUENTOS_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_79_HorasNoLaboradas((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				c_PIMSP_PROVISION_IMSS_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_PINFP_PROVISION_INFONAVIT_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_AGUI_PROVISION_AGUINALDO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_PVAC_PROVISION_VACACIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_SAR_PROVISION_SAR_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_PROPV_PROVISION_PRIMA_VACACIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				' Perceptions are summed a second time, after all deduction and provision steps,
				' so that c_DEDU_DEDUCCIONES_ and the net split read final totals.
				c_PERC_PERCEPCIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_DEDU_DEDUCCIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				' The net split follows PERC and DEDU. After it come the rounding step and the
				' 2%SN charge.
				c_CHEQ_NOMINA_ELECTRONICA2_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_REDO_REDONDEO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_DOS_POR_CIENTO_SN_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))

			Else
				c_NO_CALCULADO_INCAPACITADO((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
			End If
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("CLS_FENDAZO.ProcesarCalculo : " + ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Shorter chain for the year-end bonus: it computes the bonus, tallies exempt and taxable
	''' amounts, applies the reglamento 86 step, the annual tax adjustment and the pension, then
	''' recomputes the totals and splits the net. It does not apply balances or rounding, and it
	''' uses the same fallback as ProcesarCalculoNomina when CalcularNomina is off.
	''' </summary>
	Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
	ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
		Try
			If mTRABAJADOR.CalcularNomina Then

				p_30_AGUINALDO_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES))
				c_PERC_PERCEPCIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_EXEN_EXENTOS_NOMINA_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_PGR1_PERCEPCION_GRAVADA_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))


				d_51x_REGLAMENTO_86_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				d_51D_AjusteAnualIspt((mTRABAJADOR), (mPERIODO), (mCONCEPTOS), (mANUALES), (mSALDOS), (mHORAsEXTRAS))
				d_55_PENSION_ALIMENTICIA_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				' Perceptions are summed again after the deductions so the net split reads final
				' values.
				c_PERC_PERCEPCIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_DEDU_DEDUCCIONES_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_CHEQ_NOMINA_ELECTRONICA2_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
				c_DOS_POR_CIENTO_SN_((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))

			Else
				c_NO_CALCULADO_INCAPACITADO((mTRABAJADOR), (mPERIODO), (mCONCEPTOS))
			End If
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("CLS_FENDAZO.ProcesarCalculoAguinaldo : " + ex.Message)
		End Try
	End Sub
#End Region

End Class
