' Computes one worker's tax withholding concepts for one period by writing Totals into the shared
' CLS_COLLECTION_CONCEPTOS passed in, under keys such as PGR1, IMP1, SUBS, CRED, 51 and 51A. The
' Functions declare no return type and return no value, so all results travel only through those
' concept objects. Calculated amounts come from bracket tables (CLS_TABLAS_IMPUESTOS) or
' CLS_IMPUESTOS, and a captured amount (Cap1, then Cap2, then Cap3) usually replaces the
' calculation. Some methods read Totals that others write (51F reads 51J), so the caller must run
' them in order. Each method catches its own exceptions and shows them in a MessageBox, and any
' Totals already written stay in place.
Imports LORVAVEX.ESPIRIT.LOGICA
Imports LORVAVEX.INTERFAZ.UTILERIAS.Formulario
Imports LORVAVEX.INTERFAZ.UTILERIAS.DA
Imports LORVAVEX.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO.MOD_GLOBAL.CalculoISR_Reglamento


Partial Public Class CLS_CRYSTAL_MELTANIA : Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the month: the current PGR1 is repeated over the sequences left in the month, tax
    ''' and credit are computed on that projected base, and the part not yet withheld (per the
    ''' AcumuladoMensual of the manual collection) is spread evenly over the remaining sequences.
    ''' The net result is then split into 51 (to withhold) or 51A (negative balance).
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim _Trabajador As CLS_TRABAJADORc

        Try

            _Trabajador = mTRABAJADOR

            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            _Conceptos = mCONCEPTOS

            Dim mTablasImpuestos113 As CLS_TABLAS_IMPUESTOS
            Dim mTablasImpuestos114 As CLS_TABLAS_IMPUESTOS
            Dim mTablasImpuestos115 As CLS_TABLAS_IMPUESTOS


            Dim _Periodo As CLS_PERIODO
            _Periodo = mPERIODO

            '*************************************************************************************************
            'INICIA CALCULO
            '*************************************************************************************************
            Dim _Manuales As CLS_COLLECTION_CONCEPTOS
            _Manuales = mANUALES

            Dim mLimiteInferior, mCuotaFija, mExcedente As Double
            Dim mISR As Double
            Dim mCREDITO_PROYECTADO As Double

            Dim mSECUENCIAS_RESTANTE As Integer
            Dim mBaseGravadaPROYECTADO As Double
            ' Counts the current sequence as remaining. Example: SecuenciasMes 4 and
            ' SecuenciaActual 2 give 3 sequences left, this one included.
            mSECUENCIAS_RESTANTE = _Periodo.SecuenciasMes - _Periodo.SecuenciaActual + 1

            If mSECUENCIAS_RESTANTE <= 0 Then mSECUENCIAS_RESTANTE = 1

            If _Conceptos("PGR1").Capturado Then
                ' A captured PGR1 is taken as the full projected base and is not multiplied or
                ' accumulated. It also overwrites PGR1.Total, which feeds the > 0 test below.
                _Conceptos("PGR1").Total = _Conceptos("PGR1").Cap1
                mBaseGravadaPROYECTADO = _Conceptos("PGR1").Total
            Else
                ' Example: PGR1 1000 this period, 3 sequences left, and 2000 already accumulated
                ' in the month give a projected base of 5000.
                mBaseGravadaPROYECTADO = _Conceptos("PGR1").Total * mSECUENCIAS_RESTANTE + _Manuales("PGR1").AcumuladoMensual
            End If


            ' The test is on this period's PGR1 Total, not on the projected base, so a zero or
            ' negative current income skips the projection even when the month has accumulated
            ' income.
            If _Conceptos("PGR1").Total > 0 Then
                '**********************************
                'CALCULO PROYECTADO DEL IMPUESTO
                '**********************************
                mTablasImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravadaPROYECTADO)
                ' All three bracket rows are looked up with the same projected base. Row 113 feeds
                ' the tax and row 115 feeds the credit.
                mTablasImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravadaPROYECTADO)
                mTablasImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravadaPROYECTADO)

                '2019******************************************************************************
                'IMPUESTO PROYECTADO
                '2019******************************************************************************
                If _Conceptos("IMP1").Capturado Then
                    _Conceptos("IMP1").Total = _Conceptos("IMP1").Cap1
                Else
                    mLimiteInferior = mTablasImpuestos113.LimiteInferior
                    mCuotaFija = mTablasImpuestos113.CuotaFija
                    ' Excedente is stored as a percentage and is turned into a fraction here.
                    mExcedente = mTablasImpuestos113.Excedente / 100


                    ' Example: base 5000, LimiteInferior 4000, Excedente 10 and CuotaFija 200 give
                    ' (1000 × 0.1) + 200 = 300. If 100 was already withheld this month, IMP1
                    ' becomes 200 before the division below.
                    mISR = (mBaseGravadaPROYECTADO - mLimiteInferior) * mExcedente + mCuotaFija
                    _Conceptos("IMP1").Total = mISR - _Manuales("IMP1").AcumuladoMensual
                End If


                '2019-> CREDITO AL SALARIO
                If _Conceptos("CRED").Capturado Then
                    _Conceptos("CRED").Total = _Conceptos("CRED").Cap1
                Else
                    ' Only CuotaFija of the 115 row is used, so the credit is a flat amount per
                    ' bracket, less what was already applied this month.
                    mCREDITO_PROYECTADO = mTablasImpuestos115.CuotaFija
                    _Conceptos("CRED").Total = mCREDITO_PROYECTADO - _Manuales("CRED").AcumuladoMensual
                End If


                ' Spreads the remaining monthly amount evenly. Continuing the example, 200 / 3
                ' gives 66.67 this period. A captured value is divided too: a Cap1 of 300 with 3
                ' sequences left becomes 100.
                _Conceptos("IMP1").Total = _Conceptos("IMP1").Total / mSECUENCIAS_RESTANTE
                _Conceptos("CRED").Total = _Conceptos("CRED").Total / mSECUENCIAS_RESTANTE

            Else
                '6-OCT-2011: Cuando la base gravada del empleado es menor a cero,
                'la base reportada debiera ser cero para no recibir impuesto, subsidio y crédito negativo.
                'Esto ocurre cuando se ingresa indemnización en PGR3, en proyección ya se estaría "proyectando" ese importe.
                _Conceptos("IMP1").Total = 0
                ' SUBS is zeroed only in this branch. The projected branch above never writes
                ' SUBS.
                _Conceptos("CRED").Total = 0
                _Conceptos("SUBS").Total = 0
            End If

            Dim mISR_NET As Double

            ' In this projection the net is tax less credit only. SUBS does not enter it.
            mISR_NET = _Conceptos("IMP1").Total - _Conceptos("CRED").Total

            ' A positive net goes to 51 and clears 51A, and a negative net goes to 51A as a
            ' negative amount. A net of exactly 0 matches neither branch, so 51 and 51A keep
            ' whatever Totals they already had.
            If mISR_NET > 0 Then
                'ISPT : 51
                _Conceptos("51").Total = mISR_NET
                'ISPT-Anterior : 51A
                _Conceptos("51A").Total = 0
            ElseIf mISR_NET < 0 Then
                _Conceptos("51").Total = 0
                _Conceptos("51A").Total = mISR_NET
            End If


            ' The first nonzero capture wins. If all three captures are 0, 51 keeps its computed
            ' value, but 51A is still cleared because 51 was captured.
            If _Conceptos("51").Capturado Then
                If _Conceptos("51").Cap1 <> 0 Then
                    _Conceptos("51").Total = _Conceptos("51").Cap1
                ElseIf _Conceptos("51").Cap2 <> 0 Then
                    _Conceptos("51").Total = _Conceptos("51").Cap2
                ElseIf _Conceptos("51").Cap3 <> 0 Then
                    _Conceptos("51").Total = _Conceptos("51").Cap3
                End If

                _Conceptos("51A").Total = 0

            End If

            ' Runs after the 51 block. If both 51 and 51A are captured, 51A is kept and 51 ends at
            ' 0.
            If _Conceptos("51A").Capturado Then
                If _Conceptos("51A").Cap1 <> 0 Then
                    _Conceptos("51A").Total = _Conceptos("51A").Cap1
                ElseIf _Conceptos("51A").Cap2 <> 0 Then
                    _Conceptos("51A").Total = _Conceptos("51A").Cap2
                ElseIf _Conceptos("51A").Cap3 <> 0 Then
                    _Conceptos("51A").Total = _Conceptos("51A").Cap3
                End If

                _Conceptos("51").Total = 0
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_Proyecta (" & _Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Passes all inputs, including Operacion, to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, which
    ''' does the work on the shared collections. This wrapper only reports any exception in a
    ''' MessageBox.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)

        Try
            '*************************************************************************************************
            'INICIA CALCULO
            '*************************************************************************************************
            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Computes the period's tax, subsidy and credit by scaling the period's PGR1 up to a monthly
    ''' base through a daily rate. It applies the monthly table rows to that base and scales the
    ''' results back down to the days paid (DNOM + DPEND). The net is then split into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim _Trabajador As CLS_TRABAJADORc

        Try

            _Trabajador = mTRABAJADOR

            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            _Conceptos = mCONCEPTOS

            Dim mTablasImpuestos113 As CLS_TABLAS_IMPUESTOS
            Dim mTablasImpuestos114 As CLS_TABLAS_IMPUESTOS
            Dim mTablasImpuestos115 As CLS_TABLAS_IMPUESTOS

            ' Every day-based conversion below divides or multiplies by DiasDelPeriodo, which ends
            ' up fixed at 30.4166.
            Dim DiasDelPeriodo As Double
            DiasDelPeriodo = gPARAMS02.DiasProyecta
            DiasDelPeriodo = 30.4166

            Dim mLimiteInferior As Double
            Dim mCuotaFija As Double
            Dim mExcedente As Double
            Dim mISR As Double
            Dim mLimiteInferiorSubsidio As Double
            Dim mCuotaFijaSubsidio As Double
            Dim mExcedenteSubsidio As Double
            Dim mSubsidio As Double
            Dim mCreditoSalario As Double
            Dim mISR_NET As Double


            Dim mBaseGravadaACUMULADA As Double


            '2019*********************************************************************************************
            'INICIA CALCULO
            '2019*********************************************************************************************
            Dim mDNOM_DPEND As Double

            ' Days paid in the period, used both to get the daily income and to prorate the
            ' monthly results back to the period.
            mDNOM_DPEND = _Conceptos("DNOM").Total + _Conceptos("DPEND").Total
            ' Example: PGR1 1500 over 15 days gives 100 per day, and 100 × 30.4166 gives a monthly
            ' base of 3041.66.
            mBaseGravadaACUMULADA = (_Conceptos("PGR1").Total / mDNOM_DPEND) * DiasDelPeriodo

            ' Any nonzero capture replaces PGR1.Total, Cap1 first, and the monthly base is
            ' recomputed from it. This is done without checking Capturado.
            If _Conceptos("PGR1").Cap1 <> 0 Then
                _Conceptos("PGR1").Total = _Conceptos("PGR1").Cap1
                mBaseGravadaACUMULADA = (_Conceptos("PGR1").Total / mDNOM_DPEND) * DiasDelPeriodo
            ElseIf _Conceptos("PGR1").Cap2 <> 0 Then
                _Conceptos("PGR1").Total = _Conceptos("PGR1").Cap2
                mBaseGravadaACUMULADA = (_Conceptos("PGR1").Total / mDNOM_DPEND) * DiasDelPeriodo
            ElseIf _Conceptos("PGR1").Cap3 <> 0 Then
                _Conceptos("PGR1").Total = _Conceptos("PGR1").Cap3
                mBaseGravadaACUMULADA = (_Conceptos("PGR1").Total / mDNOM_DPEND) * DiasDelPeriodo
            End If

            ' With no days paid, the divisions above yield an infinite or NaN Double instead of
            ' raising an error. This line resets the base to 0 so the table lookups get a finite
            ' value.
            If mDNOM_DPEND = 0 Then mBaseGravadaACUMULADA = 0

            mTablasImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravadaACUMULADA)
            mTablasImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravadaACUMULADA)
            mTablasImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravadaACUMULADA)


            '2019-> IMPUESTO PERIODO ***************************************************
            '********************************************************************
            'CALCULO DEL IMPUESTO DEL PERIODO
            '********************************************************************
            mLimiteInferior = mTablasImpuestos113.LimiteInferior
            mCuotaFija = mTablasImpuestos113.CuotaFija
            mExcedente = mTablasImpuestos113.Excedente / 100

            ' This is the monthly tax on the monthly base. The next line turns it into the
            ' period's share. Example: a monthly tax of 300 over 15 days gives 300 / 30.4166 × 15
            ' ≈ 147.95.
            mISR = (mBaseGravadaACUMULADA - mLimiteInferior) * mExcedente + mCuotaFija

            _Conceptos("IMP1").Total = (mISR / DiasDelPeriodo) * mDNOM_DPEND

            ' Only a nonzero capture replaces the computed IMP1. If Capturado is set but all three
            ' captures are 0, the table result stays.
            If _Conceptos("IMP1").Capturado Then
                If _Conceptos("IMP1").Cap1 <> 0 Then
                    _Conceptos("IMP1").Total = _Conceptos("IMP1").Cap1
                ElseIf _Conceptos("IMP1").Cap2 <> 0 Then
                    _Conceptos("IMP1").Total = _Conceptos("IMP1").Cap2
                ElseIf _Conceptos("IMP1").Cap3 <> 0 Then
                    _Conceptos("IMP1").Total = _Conceptos("IMP1").Cap3
                End If
            End If


            '2019-> SUBSIDIO PERIODO ***************************************************
            mLimiteInferiorSubsidio = mTablasImpuestos114.LimiteInferior
            mCuotaFijaSubsidio = mTablasImpuestos114.CuotaFija
            mExcedenteSubsidio = mTablasImpuestos114.Excedente / 100

            ' The subsidy formula includes the tax row's rate (mExcedente) as well as the subsidy
            ' row's rate, and the whole amount is scaled by gPARAMS02.FactorSubcidio.
            mSubsidio = ((mBaseGravadaACUMULADA - mLimiteInferiorSubsidio) * mExcedente * mExcedenteSubsidio + mCuotaFijaSubsidio) * gPARAMS02.FactorSubcidio
            ' SUBS takes the scaled subsidy, and SUBN on the next line takes the unscaled amount
            ' minus it, both prorated by days. Example: an unscaled 100 with FactorSubcidio 0.8
            ' gives 80 to SUBS and 20 to SUBN before proration.
            _Conceptos("SUBS").Total = (mSubsidio / DiasDelPeriodo) * mDNOM_DPEND
            '2019 -> SUBSIDIO NO GRAVADO
            _Conceptos("SUBN").Total = ((mBaseGravadaACUMULADA - mLimiteInferiorSubsidio) * mExcedente * mExcedenteSubsidio + mCuotaFijaSubsidio - mSubsidio) / DiasDelPeriodo * mDNOM_DPEND

            '25FEB2014:
            'CRED
            'CREDITO AL SALARIO 
            mCreditoSalario = mTablasImpuestos115.CuotaFija
            ' The credit is the 115 row's flat CuotaFija, prorated to the days paid.
            _Conceptos("CRED").Total = (mCreditoSalario / DiasDelPeriodo) * mDNOM_DPEND

            ' Captures override CRED without checking Capturado.
            If _Conceptos("CRED").Cap1 <> 0 Then
                _Conceptos("CRED").Total = _Conceptos("CRED").Cap1
            ElseIf _Conceptos("CRED").Cap2 <> 0 Then
                _Conceptos("CRED").Total = _Conceptos("CRED").Cap2
            ElseIf _Conceptos("CRED").Cap3 <> 0 Then
                _Conceptos("CRED").Total = _Conceptos("CRED").Cap3
            End If

            '******************
            'SALDOS FUTUROS
            '******************
            mISR_NET = _Conceptos("IMP1").Total - (_Conceptos("SUBS").Total + _Conceptos("CRED").Total)

            'ISPT : 51
            If mISR_NET > 0 Then
                ' Here the net is IMP1 minus (SUBS + CRED), so the subsidy lowers the amount
                ' withheld.
                _Conceptos("51").Total = mISR_NET
                'ISPT-Anterior : 51A
                _Conceptos("51A").Total = 0
            Else
                ' Unlike the projection method, a net of exactly 0 also lands here, so 51 and 51A
                ' are both set to 0.
                _Conceptos("51").Total = 0
                _Conceptos("51A").Total = mISR_NET
            End If

            ' A capture overrides 51, but 51A is not cleared here.
            If _Conceptos("51").Capturado Then
                If _Conceptos("51").Cap1 <> 0 Then
                    _Conceptos("51").Total = _Conceptos("51").Cap1
                ElseIf _Conceptos("51").Cap2 <> 0 Then
                    _Conceptos("51").Total = _Conceptos("51").Cap2

                ElseIf _Conceptos("51").Cap3 <> 0 Then
                    _Conceptos("51").Total = _Conceptos("51").Cap3
                End If
            End If

            'AGO-2013: Habia que manejar mas de una captura del 51A
            'sin importar si presenta en el registro de liquidaciones, 
            'ya que quedó flotando un importe que no se manejaba en las reactivaciones
            'y no cuadraba contra los saldos manejados ON THE FLY

            If _Conceptos("51A").Cap1 <> 0 Then
                ' Applied whether or not 51A is marked captured. Nothing zeroes 51 in this case,
                ' so a captured 51A and a computed 51 can both end up nonzero.
                _Conceptos("51A").Total = _Conceptos("51A").Cap1
            ElseIf _Conceptos("51A").Cap2 <> 0 Then
                _Conceptos("51A").Total = _Conceptos("51A").Cap2
            ElseIf _Conceptos("51A").Cap3 <> 0 Then
                _Conceptos("51A").Total = _Conceptos("51A").Cap3
            End If


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_SA_ (" & _Trabajador.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

	''' <summary>
	''' Computes 51B as the extra tax caused by vacation, PTU and aguinaldo amounts (concepts 30, 21
	''' and 29) when their Reglamento is 86. Each amount is turned into a monthly slice, the
	''' marginal rate between the base tax and the tax with that slice added is found, and that rate
	''' is applied to the full amount.
	''' </summary>
	Function d_51x_REGLAMENTO_86_( _
		mTRABAJADOR As CLS_TRABAJADORc, _
		mPERIODO As CLS_PERIODO, _
		mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

		' One calculator holds the base tax. The other two hold the tax with an added slice, and
		' the PTU calculator is reused for aguinaldo.
		Dim CalculadorIsr As New CLS_IMPUESTOS
		Dim CalculadorIsrConVacaciones As New CLS_IMPUESTOS
		Dim CalculadorIsrConPtu As New CLS_IMPUESTOS

		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			Dim IngresoGravableAnual As Double
			Dim Vacaciones, AjusteVacaciones, IngresoConVacaciones As Double
			Dim Importe, AjusteImporte, IngresoConAjuste As Double
			Dim DiferenciaIsr, Tasa As Double
			Dim AjusteAnualVacaciones, AjusteAnualPtu, AjusteAnualAguinaldo As Double
			Dim DiasDelMes As Integer

			AjusteAnualAguinaldo = 0
			AjusteAnualVacaciones = 0
			AjusteAnualPtu = 0

			DiasDelMes = 30
			' The base is the daily wage times a fixed 30 days. The calendar month is not used
			' here.
			IngresoGravableAnual = mTRABAJADOR.SueldoDiario * DiasDelMes

			CalculadorIsr.CalculoReglamento113SinSubsEmp_(IngresoGravableAnual)

			If _Conceptos.Item("30").Reglamento = 86 Then
				If _Conceptos.Item("51B").Capturado = True Then
					AjusteAnualVacaciones = _Conceptos.Item("51B").Cap1
				Else
					' Only the non-exempt part of the vacation payment is adjusted (30 minus
					' EX30).
					Vacaciones = _Conceptos.Item("30").Total - _Conceptos.Item("EX30").Total
					' Example: vacations of 3650 give 3650 / 365 × 30 = 300 added to the monthly
					' base.
					AjusteVacaciones = Vacaciones / 365 * DiasDelMes
					IngresoConVacaciones = IngresoGravableAnual + AjusteVacaciones

					CalculadorIsrConVacaciones.CalculoReglamento113SinSubsEmp_(IngresoConVacaciones)

					DiferenciaIsr = CalculadorIsrConVacaciones.ISPT - CalculadorIsr.ISPT

					If AjusteVacaciones <> 0 Then
						' Continuing the example, if the tax rises by 30, the rate is 30 / 300 =
						' 0.1 and the adjustment is 3650 × 0.1 = 365. The result is then set to 0
						' when 890Z or 590Z is captured and either of them has a nonzero Cap1.
						Tasa = DiferenciaIsr / AjusteVacaciones
						AjusteAnualVacaciones = Vacaciones * Tasa
					Else
						AjusteAnualVacaciones = 0
					End If

					'si el empleado ya tiene cap vacaciones
					If (_Conceptos.Item("890Z").Capturado = True Or _Conceptos.Item("590Z").Capturado = True) And (_Conceptos.Item("890Z").Cap1 <> 0 Or _Conceptos.Item("590Z").Cap1 <> 0) Then
						'ajuste anual de isr=0
						AjusteAnualVacaciones = 0
					End If
				End If
			Else
				AjusteAnualVacaciones = 0
			End If

			'PTU
			If _Conceptos.Item("21").Reglamento = 86 Then
				' PTU uses only its non-exempt part (21 minus EX21), with the same 365-day slicing
				' as vacations.
				Importe = _Conceptos.Item("21").Total - _Conceptos.Item("EX21").Total
				AjusteImporte = Importe / 365 * DiasDelMes
				IngresoConAjuste = IngresoGravableAnual + AjusteImporte

				CalculadorIsrConPtu.CalculoReglamento113SinSubsEmp_(IngresoConAjuste)

				DiferenciaIsr = CalculadorIsrConPtu.ISPT - CalculadorIsr.ISPT

				If AjusteImporte <> 0 Then
					Tasa = DiferenciaIsr / AjusteImporte
					AjusteAnualPtu = Importe * Tasa
				Else
					AjusteAnualPtu = 0
				End If
			Else
				AjusteAnualPtu = 0
			End If

			'AGUINALDO
			If _Conceptos.Item("29").Reglamento = 86 Then
				' Aguinaldo uses the full Total of concept 29. No exempt part is subtracted here.
				Importe = _Conceptos.Item("29").Total
				AjusteImporte = Importe / 365 * DiasDelMes
				IngresoConAjuste = IngresoGravableAnual + AjusteImporte

				' Reuses the PTU calculator with the aguinaldo-adjusted income. The rate is again
				' the tax difference over the slice.
				CalculadorIsrConPtu.CalculoReglamento113SinSubsEmp_(IngresoConAjuste)

				DiferenciaIsr = CalculadorIsrConPtu.ISPT - CalculadorIsr.ISPT

				If AjusteImporte <> 0 Then
					Tasa = DiferenciaIsr / AjusteImporte
					AjusteAnualAguinaldo = Importe * Tasa
				Else
					AjusteAnualAguinaldo = 0
				End If
			Else
				AjusteAnualAguinaldo = 0
			End If

			' A captured 51B always wins with Cap1. Otherwise the three adjustments are summed and
			' a negative sum is clamped to 0.
			If _Conceptos.Item("51B").Capturado = True Then
				_Conceptos.Item("51B").Total = _Conceptos.Item("51B").Cap1
			Else
				_Conceptos.Item("51B").Total = AjusteAnualVacaciones + AjusteAnualPtu + AjusteAnualAguinaldo
				If _Conceptos.Item("51B").Total < 0 Then
					_Conceptos.Item("51B").Total = 0
				End If
			End If

			' In periods flagged IsEspecial but not IsEspecial2, the regular withholding concepts
			' are zeroed, leaving 51B as the only tax amount this method sets.
			If (mPERIODO.IsEspecial = True) And (mPERIODO.IsEspecial2 = False) Then
				_Conceptos.Item("51A").Total = 0
				_Conceptos.Item("51").Total = 0
				_Conceptos.Item("IMP1").Total = 0
				_Conceptos.Item("CRED").Total = 0
			End If


		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("CLS_CRYSTAL_MELTANIA.d__REGLAMENTO_86_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' Sets 51C as the tax on the PGR3 indemnity at the worker's average monthly rate, unless 51C
	''' is captured. A negative result is moved to concept 800 as a positive amount.
	''' </summary>
	Function d_51xx_REGLAMENTO_79_(
		mTRABAJADOR As CLS_TRABAJADORc,
		mPERIODO As CLS_PERIODO,
		mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
		mSALDOS As CLS_SALDOS_COLLECTION)

		Dim SueldoDiario, IngresoGravableAnual As Double
		Dim TasaAnual As Double = 0
		Dim Indemnizacion As Double
		Dim DiasDelMes As Integer
		Dim CalculadorIsr As New CLS_IMPUESTOS

		Try
			' _51C is a reference into the collection, so setting its Total updates the collection
			' directly.
			Dim _51C As CLS_CONCEPTO = mCONCEPTOS.Item("51C")

			' When captured, the first nonzero capture wins, and all-zero captures force 51C to 0.
			If _51C.Capturado = True Then

				If _51C.Cap1 <> 0 Then
					_51C.Total = _51C.Cap1
				ElseIf _51C.Cap2 <> 0 Then
					_51C.Total = _51C.Cap2
				ElseIf _51C.Cap3 <> 0 Then
					_51C.Total = _51C.Cap3
				Else
					_51C.Total = 0
				End If

			Else
				' Uses the real length of the month that contains FechaInicial, such as 31 days
				' for a 31-day month, unlike the fixed 30 in the reglamento 86 method.
				DiasDelMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
				SueldoDiario = mTRABAJADOR.SueldoDiario

				IngresoGravableAnual = SueldoDiario * DiasDelMes

				CalculadorIsr.CalculoReglamento113SinSubsEmp_(IngresoGravableAnual)

				' Average rate: the tax on the monthly income divided by that income.
				TasaAnual = CalculadorIsr.ISPT / IngresoGravableAnual

				' Example: PGR3 10000 at an average rate of 0.12 gives 1200.
				Indemnizacion = mCONCEPTOS.Item("PGR3").Total * TasaAnual

				' A negative product is written to 800 with its sign flipped, and 51C is set to 0.
				If Indemnizacion < 0 Then
					mCONCEPTOS("800").Total = Indemnizacion * -1
					_51C.Total = 0
				Else
					_51C.Total = Indemnizacion
				End If

			End If

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
		End Try

	End Function

	'04022015
	' AJUSTE ANUAL ISPT PARA TODOS LOS REGLAMENTOS COMO IMPUESTO A FAVOR DEL EMPLEADO
	'CppMX_51D_AjusteAnualIspt_SUMA
	'CppMX_51D_AjusteAnualIspt_RESTA
	Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
									  ByVal mPERIODO As CLS_PERIODO, _
									  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
									  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
									  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
									  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' Turns a captured 51D into 890Z (when Cap1 is negative, stored as a positive amount) or
		' 590Z (when Cap1 is positive), and then clears every 51D value and its Capturado flag.
		' The capture is used up, so a later run of this method does not add it again.
		Try
			Dim _51D As CLS_CONCEPTO = mCONCEPTOS.Item("51D")

			If _51D.Capturado Then
				If _51D.Cap1 <> 0 Then
					If _51D.Cap1 < 0 Then
						mCONCEPTOS("890Z").Total = _51D.Cap1 * -1
					ElseIf _51D.Cap1 > 0 Then
						mCONCEPTOS("590Z").Total = _51D.Cap1
					End If
				End If

				mCONCEPTOS.Item("51D").Cap1 = 0
				mCONCEPTOS.Item("51D").Cap2 = 0
				mCONCEPTOS.Item("51D").Cap3 = 0

				mCONCEPTOS.Item("51D").Total = 0
				mCONCEPTOS.Item("51D").Exento = 0

				mCONCEPTOS.Item("51D").Capturado = False

			End If

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
		End Try

    End Function



    'Jul-2010: Generalizacion de la funcion para sumar o restar el ajuste anual:
    Function d_51B_AJUSTE_ISPT_( _
        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Applies the first nonzero 51B capture to its Total without checking Capturado. When all
        ' three are 0, the existing Total is left unchanged.
        Try
            Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
            _Conceptos = mCONCEPTOS

            If _Conceptos("51B").Cap1 <> 0 Then
                _Conceptos("51B").Total = _Conceptos("51B").Cap1
            ElseIf _Conceptos("51B").Cap2 <> 0 Then
                _Conceptos("51B").Total = _Conceptos("51B").Cap2
            ElseIf _Conceptos("51B").Cap3 <> 0 Then
                _Conceptos("51B").Total = _Conceptos("51B").Cap3
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

	'OCT-2011:
	Function d_51C_AJUSTE_CREDITO_(
		mTRABAJADOR As CLS_TRABAJADORc,
		mPERIODO As CLS_PERIODO,
		mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
		mSALDOS As CLS_SALDOS_COLLECTION)
		' A captured 51C takes Cap1 or 0. Otherwise each pending 51C balance adds to Total
		' whichever is smaller of its Descuento and its remaining balance. Example: Saldo 500 with
		' Descuento 200 adds 200 and leaves 300, while Saldo 150 with Descuento 200 adds 150 and
		' leaves 0.
		Try
			Dim _Saldo As CLS_SALDOS
			Dim X As Double

			If mCONCEPTOS.Item("51C").Capturado = True Then
				If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
					mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
				Else
					mCONCEPTOS.Item("51C").Total = 0
				End If
			ElseIf Not (mSALDOS Is Nothing) Then
				For Each _Saldo In mSALDOS
					If _Saldo.ClaveConcepto = "51C" Then
						X = _Saldo.Saldo - _Saldo.Descuento
						' Total is accumulated with +=, so several 51C balance rows add together,
						' while Saldo on the next line keeps only the last row's remainder.
						mCONCEPTOS.Item("51C").Total += IIf(X > 0, _Saldo.Descuento, _Saldo.Saldo)
						mCONCEPTOS.Item("51C").Saldo = IIf(X > 0, X, 0)
					End If
				Next
			End If

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
		End Try

	End Function
	'-----------------------------------------------------------------------

	'****************************************************************
	'ETAPA 4.6
	'****************************************************************
	'04022015
	' COMPLEMENTO DE SUBSIDIO AL EMPLEO
	'JUN-2009:VERSION FUSIONADA Y PROGRAMADA EN EL BUCLE PRINCIPAL
	Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
											ByVal mPERIODO As CLS_PERIODO, _
											ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
											ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
											ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
											ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' Applies the first nonzero 51E capture to its Total without checking Capturado. When all
		' three are 0, the Total already present stays.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51E").Cap1 <> 0 Then
				_Conceptos("51E").Total = _Conceptos.Item("51E").Cap1
			ElseIf _Conceptos.Item("51E").Cap2 <> 0 Then
				_Conceptos("51E").Total = _Conceptos.Item("51E").Cap2
			ElseIf _Conceptos.Item("51E").Cap3 <> 0 Then
				_Conceptos("51E").Total = _Conceptos.Item("51E").Cap3
			End If

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
		End Try

	End Function

	'CppMX_ISR_RLISR_ART_148142.SalarioDiario
	Function d_51B_ISR_RLISR_ART_148142_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' A captured 51B takes Cap1 as its Total even when Cap1 is 0. Exento and Gravado are
		' cleared in every case.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51B").Capturado = True Then
				_Conceptos("51B").Total = _Conceptos.Item("51B").Cap1
			End If

			_Conceptos("51B").Exento = 0
			_Conceptos("51B").Gravado = 0
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
		End Try

	End Function
	'CppMX_51C_ISR_INDEM_IngresoGravableAnual
	Function d_51C_ISR_INDEM_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' Same pattern as the 51B method: when 51C is captured its Total becomes Cap1, and its
		' Exento and Gravado are always cleared.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51C").Capturado = True Then
				_Conceptos("51C").Total = _Conceptos.Item("51C").Cap1
			End If

			_Conceptos("51C").Exento = 0
			_Conceptos("51C").Gravado = 0
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
		End Try

	End Function
	'CppMX_51D_ISR_AJUSTE_ANUAL_IngresoGravableAnual
	Function d_51D_ISR_AJUSTE_ANUAL_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' A captured 51D takes Cap1 as its Total. Exento and Gravado are always set to 0.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51D").Capturado = True Then
				_Conceptos("51D").Total = _Conceptos.Item("51D").Cap1
			End If

			_Conceptos("51D").Exento = 0
			_Conceptos("51D").Gravado = 0
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
		End Try

	End Function
	'CppMX_51E_AJUSTE_MES_ANT_SUBS_EMPLEO
	Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' A captured 51E takes Cap1 as its Total. Its Exento and Gravado are always cleared.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51E").Capturado = True Then
				_Conceptos("51E").Total = _Conceptos.Item("51E").Cap1
			End If

			_Conceptos("51E").Exento = 0
			_Conceptos("51E").Gravado = 0
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
		End Try

	End Function
	'CppMX_51G_REND_HONORARIOS_IngresoGravable_IvaRetenido
	Function d_51G_ISR_HONORARIOS_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' 51G is always 10% of 01A's Total. There is no capture override. Example: 01A 1000 gives
		' 100.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			Dim mISR As Double = _Conceptos.Item("01A").Total * 0.1
			_Conceptos("51G").Total = mISR
		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' A captured 51H takes Cap1 as its Total. Exento and Gravado are cleared whether or not 51H is
	''' captured.
	''' </summary>
	Function d_51H_ISR_RET_HON_ASIMILABL_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51H").Capturado = True Then
				_Conceptos("51H").Total = _Conceptos.Item("51H").Cap1
			End If
			_Conceptos("51H").Exento = 0
			_Conceptos("51H").Gravado = 0

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
		End Try

	End Function

	'CppMX_51I_AJUSTE_MENSUAL_SUBSIDIO_E
	Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' A captured 51I takes Cap1 as its Total. Exento and Gravado are always set to 0.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51I").Capturado = True Then
				_Conceptos("51I").Total = _Conceptos.Item("51I").Cap1
			End If
			_Conceptos("51I").Exento = 0
			_Conceptos("51I").Gravado = 0

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
		End Try

	End Function
	'CppMX_51J_IVA_CAUSADO_HONORARIOS
	Function d_51J_IVA_CAUSADO_HONORARIOS_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' Without a capture, 51J is 0.16 times 01A's Total with its sign reversed. Example: 01A
		' 1000 gives -160.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51J").Capturado = True Then
				_Conceptos("51J").Total = _Conceptos.Item("51J").Cap1
			Else
				_Conceptos("51J").Total = _Conceptos("01A").Total * 0.16 * -1
			End If
			_Conceptos("51J").Exento = 0
			_Conceptos("51J").Gravado = 0

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
		End Try

	End Function
	'CppMX_51F_IVA_RETENIDO
	Function d_51F_IVA_RETENIDO_( _
		ByVal mTRABAJADOR As CLS_TRABAJADORc, _
		ByVal mPERIODO As CLS_PERIODO, _
		ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
		ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
		ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
		ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		' Depends on 51J having been computed first. Without a capture, 51F is two thirds of 51J
		' with its sign reversed. Example: 51J of -160 gives 106.67.
		Try
			Dim _Conceptos As CLS_COLLECTION_CONCEPTOS
			_Conceptos = mCONCEPTOS

			If _Conceptos.Item("51F").Capturado = True Then
				_Conceptos("51F").Total = _Conceptos.Item("51F").Cap1
			Else
				_Conceptos("51F").Total = _Conceptos("51J").Total / 3 * 2 * -1
			End If
			_Conceptos("51F").Exento = 0
			_Conceptos("51F").Gravado = 0

		Catch ex As Exception
			System.Windows.Forms.MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
		End Try

	End Function


End Class
