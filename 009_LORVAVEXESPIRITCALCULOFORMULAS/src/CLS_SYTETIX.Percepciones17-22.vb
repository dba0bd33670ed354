' Computes payroll concepts 17 through 22 for one worker by reading and writing entries of a
' concept collection keyed by code strings. Each method picks a Total either from captured values
' (Cap1, then Cap2, then Cap3) or from worker and period data. It then splits that Total into
' Exento and Gravado, and some methods also add parts into PGR1, EX19, EX21 or EXEN. Several
' methods read Totals that others write, so call order matters: the proportional prima reads the
' Totals of 20 and 20A, and the 20 and 20A methods read DVAC. Limits come from the shared
' gPARAMS02 parameters, and any exception only shows a message box, leaving whatever was already
' written.
Imports System.Data
Imports LORVAVEX.ESPIRIT.Catalogs
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA
Imports LORVAVEX.ESPIRIT.CALCULO.MOVIMIENTOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.BaseDatos
Imports System.Runtime.InteropServices
Imports LORVAVEX.BaseDatos
Imports LORVAVEX.ESPIRIT.CONCEPTOS.NOMINA
Partial Public Class CLS_SYTETIX
	Implements I_FORMULARIO

	''' <summary>
	''' Returns no value; the result is written into concept 17's Total, Cap1, Exento and Gravado.
	''' </summary>
	Public Overridable Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

		Try

			Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("17")
			Dim mTIEMPOEXTRAItem As CLS_TIEMPoEXTRA
            Dim mDiasLaboradosMes As Double

            Dim mHRAUX_Suma As Double
            ' minimo2 is UMA_Diario when concept 17's AplicaUma equals the string SI, else
            ' SalarioMinimoDf. It serves as the threshold for full exemption and, through
            ' Horas3x8, as the base of the exemption cap.
            Dim minimo2 As Double = IIf(mCONCEPTOS("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Horas3x8 As Double
            Dim mExcento As Double

			mDiasLaboradosMes = 1


            ' With mDiasLaboradosMes fixed at 1, Horas3x8 is five times minimo2; for example,
            ' minimo2 100 gives a cap of 500.
            Horas3x8 = minimo2 * 5 * mDiasLaboradosMes

            ' Captured values take priority in the order Cap1, Cap2, Cap3. Only Cap1 is treated as
            ' a count priced at twice SueldoDiario; Cap2 and Cap3 are taken as amounts. Example:
            ' Cap1 3 with SueldoDiario 200 gives Total 1200.
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then

                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If

            Else

                ' Without capture, the FestivoActual values of every extra-time item are summed,
                ' and the sum is stored in Cap1 and priced at twice SueldoDiario. An empty
                ' collection leaves the sum at its default 0, so Total is 0.
                For Each mTIEMPOEXTRAItem In mTIEMPoEXTRA
                    mHRAUX_Suma = mHRAUX_Suma + mTIEMPOEXTRAItem.FestivoActual
                Next
                mCONCEPTO.Cap1 = mHRAUX_Suma
                mCONCEPTO.Total = (mTRABAJADOR.SueldoDiario * 2) * mHRAUX_Suma
            End If


            ' In this branch the whole total is exempt and Gravado is 0.
            ' Otherwise half the total is exempt up to the cap. Example: cap 500, Total 1200 gives
            ' Exento 500 and Gravado 700; Total 800 gives Exento 400 and Gravado 400.
            If mTRABAJADOR.SueldoDiario <= minimo2 Then
                mCONCEPTO.Exento = mCONCEPTO.Total
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            Else
                If mCONCEPTO.Total * 0.5 <= Horas3x8 Then
                    mCONCEPTO.Exento = mCONCEPTO.Total * 0.5
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                Else
                    mCONCEPTO.Exento = Horas3x8
                    mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
                End If
            End If


        Catch ex As Exception
			' Errors only produce a message box; concept 17 keeps whatever fields were set before
			' the failure, and the function returns normally.
			MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
		End Try

	End Function

	''' <summary>
	''' When concept 18 is not captured, Total is left as it arrived, so a value set elsewhere
	''' passes through. In either case the whole Total becomes Gravado.
	''' </summary>
	Public Function p_18_DescansoTrab(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try

			Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS("18")

			' Captured values are taken as amounts in the order Cap1, Cap2, Cap3; if all three are
			' zero, Total is 0.
			If mCONCEPTO.Capturado = True Then
				If mCONCEPTO.Cap1 <> 0 Then
					mCONCEPTO.Total = mCONCEPTO.Cap1
				Else
					If mCONCEPTO.Cap2 <> 0 Then
						mCONCEPTO.Total = mCONCEPTO.Cap2
					Else
						If mCONCEPTO.Cap3 <> 0 Then

							mCONCEPTO.Total = mCONCEPTO.Cap3
						Else
							mCONCEPTO.Total = 0
						End If
					End If
				End If
			End If

			mCONCEPTO.Exento = 0
			mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento


		Catch ex As Exception
			MessageBox.Show("p_18_DescansoTrab : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Operacion N fills Cap1 and Cap2 from Get_No_Primas_ and Get_No_Primas2_ by worker Clave. Any
	''' other Operacion reuses whatever Cap1 and Cap2 already hold. EX19's Total mirrors the exempt
	''' part in each branch that computes one.
	''' </summary>
	Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
	ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			' A captured concept 19 takes Total from Cap1 and Exento directly from Cap3, with no
			' cap applied. Gravado is the remainder, which is negative if Cap3 exceeds Cap1.
			If mConceptos01("19").Capturado = True Then
				mConceptos01("19").Total = mConceptos01("19").Cap1
				mConceptos01("19").Exento = mConceptos01("19").Cap3
				mConceptos01("19").Gravado = mConceptos01("19").Total - mConceptos01("19").Exento

                mConceptos01("EX19").Total = mConceptos01("19").Exento
            Else
                Dim mTOPE As Double
                If Operacion = "N" Then
                    Dim dblpres As Double = Get_No_Primas_(mtrabajador1.Clave)
                    mConceptos01("19").Cap1 = dblpres

                    dblpres = Get_No_Primas2_(mtrabajador1.Clave)
                    mConceptos01("19").Cap2 = dblpres

                End If
                If mConceptos01("19").Cap1 <> 0 Or mConceptos01("19").Cap2 <> 0 Or mConceptos01("19").Capturado = True Then

                    ' A non-zero Cap2 takes priority over Cap1 and skips the exclusion lists and
                    ' the rest-day check. Total is count × SueldoDiario × PrimaDominical, and the
                    ' exemption is capped at one tope per counted unit. Example: Cap2 2,
                    ' SueldoDiario 300 and PrimaDominical 0.25 give 150; a tope of 100 caps the
                    ' exemption at 200, so all 150 is exempt.
                    If mConceptos01("19").Cap2 <> 0 Then
                        mConceptos01("19").Total = mConceptos01("19").Cap2 * mtrabajador1.SueldoDiario * gPARAMS02.PrimaDominical
                        ' The tope is UMA_Diario when concept 19's Exento_UMA is True, else
                        ' SalarioMinimoDf.
                        mTOPE = IIf(mConceptos01("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If mConceptos01("19").Total > mTOPE * mConceptos01("19").Cap2 Then
                            mConceptos01("EX19").Total = mTOPE * mConceptos01("19").Cap2
                            mConceptos01("19").Exento = mTOPE * mConceptos01("19").Cap2
                            mConceptos01("19").Gravado = mConceptos01("19").Total - mConceptos01("19").Exento
                        Else
                            mConceptos01("EX19").Total = mConceptos01("19").Total
                            mConceptos01("19").Exento = mConceptos01("19").Total
                            mConceptos01("19").Gravado = mConceptos01("19").Total - mConceptos01("19").Exento
                        End If

                    ElseIf mConceptos01("19").Cap1 <> 0 Then

                        ' The gPARAMS02 exclusion lists are searched for the trimmed key wrapped
                        ' in commas, so only whole entries match. The first and last entries match
                        ' only if the list also has commas at both ends. A matched worker, or one
                        ' with Descanso1 or Descanso2 equal to DOMINGO, gets Capturado set to
                        ' False, and no Total is computed here.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mtrabajador1.TipoTrabajador.Trim() & ",") Then
                            mConceptos01("19").Capturado = False
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mtrabajador1.ClaveDepartamento.Trim & ",") Then
                            mConceptos01("19").Capturado = False
                        ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mtrabajador1.ClavePuesto.Trim & ",") Then
                            mConceptos01("19").Capturado = False
                        ElseIf mtrabajador1.Descanso1.Trim = "DOMINGO" Or mtrabajador1.Descanso2.Trim = "DOMINGO" Then
                            mConceptos01("19").Capturado = False
                        Else

                            mConceptos01("19").Total = mConceptos01("19").Cap1 * mtrabajador1.SueldoDiario * gPARAMS02.PrimaDominical
                            mTOPE = IIf(mConceptos01("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' Example: Cap1 1, Total 120 and tope 100 give EX19 and Exento of 100
                            ' and Gravado of 20.
                            If mConceptos01("19").Total > mTOPE * mConceptos01("19").Cap1 Then
                                mConceptos01("EX19").Total = mTOPE * mConceptos01("19").Cap1
                                mConceptos01("19").Exento = mTOPE * mConceptos01("19").Cap1
                                mConceptos01("19").Gravado = mConceptos01("19").Total - mConceptos01("19").Exento
                            Else
                                mConceptos01("EX19").Total = mConceptos01("19").Total
                                mConceptos01("19").Exento = mConceptos01("19").Total
                                mConceptos01("19").Gravado = mConceptos01("19").Total - mConceptos01("19").Exento
                            End If

                        End If


                    End If
                End If
            End If
		Catch ex As Exception
			MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
		End Try
		Exit Function
	End Function
	''' <summary>
	''' Concept 20 is not gated by Capturado: any non-zero Cap1, Cap2 or Cap3 is taken as an amount,
	''' in that order. Only when all three are zero and DVAC's Total is positive is Total computed
	''' as SueldoDiario × DVAC's Total. Otherwise Total keeps its incoming value.
	''' </summary>
	Public Function p_20_Vacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
		Try
            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			If mConceptos01("20").Cap1 <> 0 Then
                mConceptos01("20").Total = mConceptos01("20").Cap1
			Else
				If mConceptos01("20").Cap2 <> 0 Then
                    mConceptos01("20").Total = mConceptos01("20").Cap2
				Else
					If mConceptos01("20").Cap3 <> 0 Then
                        mConceptos01("20").Total = mConceptos01("20").Cap3
                    Else
                        If mConceptos01("DVAC").Total > 0 Then
                            mConceptos01("20").Total = mtrabajador1.SueldoDiario * mConceptos01("DVAC").Total
                            ' Because the DVAC multiplier is stored in Cap1, running this method
                            ' again on the same collection sees a non-zero Cap1 and takes it as
                            ' the amount.
                            mConceptos01("20").Cap1 = mConceptos01("DVAC").Total
                        End If
                    End If
				End If
			End If


            ' PGR1 accumulates, so each call adds concept 20's Total to it again.
            mConceptos01("PGR1").Total += mConceptos01("20").Total

            mConceptos01("20").Exento = 0
            mConceptos01("20").Gravado = mConceptos01("20").Total - mConceptos01("20").Exento

		Catch ex As Exception
			MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
		End Try

	End Function
	''' <summary>
	''' When captured, Cap1 is a day count priced at SueldoDiario, else Cap2 is an amount, else
	''' Total is 0; Cap3 is not read. When not captured, the days from the anniversary to FechaBaja
	''' earn PrestacionVacaciones/365 per day.
	''' </summary>
	Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
        Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
Try

			If mConceptos01("20A").Capturado Then
				If mConceptos01("20A").Cap1 <> 0 Then
                    mConceptos01("20A").Total = mConceptos01("20A").Cap1 * mtrabajador1.SueldoDiario
				Else
					If mConceptos01("20A").Cap2 <> 0 Then
                        mConceptos01("20A").Total = mConceptos01("20A").Cap2
                    Else
                        mConceptos01("20A").Total = 0
                    End If
				End If


                mConceptos01("PGR1").Total += mConceptos01("20A").Total
                mConceptos01("20A").Exento = 0
                mConceptos01("20A").Gravado = mConceptos01("20A").Total - mConceptos01("20A").Exento

            Else
                ' The anniversary from fnUltimoAniversario is moved back one year when FechaBaja
                ' falls before it, so the counted span starts at an anniversary before the leave
                ' date.
                Dim fechaAniv As DateTime = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                'Si es fecha de baja antes del aniversario
                If mFINIQUITO.FechaBaja < fechaAniv Then
                    fechaAniv = DateAdd(DateInterval.Year, -1, fechaAniv)
                End If
                ' Both ends of the span are counted. Example: DateDiff of 121 gives 122 days;
                ' PrestacionVacaciones 12 then yields about 4.01 days, and at SueldoDiario 300
                ' about 1203.29.
                Dim dias_trabajados As Integer = DateDiff(DateInterval.Day, fechaAniv, mFINIQUITO.FechaBaja) + 1
                Dim dVacaciones As Double = mtrabajador1.PrestacionVacaciones / 365 * dias_trabajados
                Dim Vacaciones As Double = dVacaciones * mtrabajador1.SueldoDiario
                Dim PrimaVacacional As Double = mConceptos01("20A").Total * (mtrabajador1.PrestacionPrimaVacacional / 100)
                ' Cap1 keeps the fractional day count and Total its amount, and the same amount is
                ' added to PGR1.
                mConceptos01("20A").Cap1 = dVacaciones
                mConceptos01("20A").Total = Vacaciones
                mConceptos01("PGR1").Total += Vacaciones
                mConceptos01("20A").Exento = 0
                mConceptos01("20A").Gravado = mConceptos01("20A").Total - mConceptos01("20A").Exento

            End If


		Catch ex As Exception
			MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
		End Try
	End Function
	''' <summary>
	''' Writes the same concept 20A as p_20A_VacacionesProporcion, so running both adds 20A to PGR1
	''' twice. When captured, a non-zero Cap1 is a day count priced at SueldoDiario; when Cap1 is
	''' zero, Total is 0. In both captured cases Cap1 is copied into DVAC's Cap1. When uncaptured,
	''' Total is SueldoDiario × DVAC's Total.
	''' </summary>
	Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mConceptos01("20A").Capturado Then
                If mConceptos01("20A").Cap1 <> 0 Then
                    mConceptos01("20A").Total = mConceptos01("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mConceptos01("DVAC").Cap1 = mConceptos01("20A").Cap1
				Else
                    mConceptos01("20A").Total = 0
                    mConceptos01("DVAC").Cap1 = mConceptos01("20A").Cap1

                End If

            Else
                mConceptos01("20A").Total = mTRABAJADOR.SueldoDiario * mConceptos01("DVAC").Total
            End If
            mConceptos01("PGR1").Total += mConceptos01("20A").Total
            mConceptos01("20A").Exento = 0
            mConceptos01("20A").Gravado = mConceptos01("20A").Total - mConceptos01("20A").Exento
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
	End Function
	''' <summary>
	''' Only a captured concept 21 is handled: Total comes from Cap1 and Exento directly from Cap3,
	''' and EX21 is set to match. An uncaptured concept is left untouched, and nothing is added to
	''' PGR1.
	''' </summary>
	Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

		Try
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

			If mConceptos01("21").Capturado Then
				mConceptos01("21").Total = mConceptos01("21").Cap1
				mConceptos01("21").Exento = mConceptos01("21").Cap3
				mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento

                mConceptos01("EX21").Total = mConceptos01("21").Exento
            End If
		Catch ex As Exception
			MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
		End Try

	End Function
    ''' <summary>
    ''' Must run after concepts 20 and 20A have their Totals, since the uncaptured prima is 0.25 of
    ''' their sum; for example, 3000 and 1000 give 1000. The exemption is limited per year to 15
    ''' times UMA_Diario or SalarioMinimoDf, less what EX21 has accumulated in the annual
    ''' collection.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPeriodo01 As CLS_PERIODO = mPERIODO
            Dim mConceptosAnuales_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Example: with Exento_UMA True and UMA_Diario 100, the yearly limit is 1500.
            Dim mExentoLimitePV As Double = IIf(mConceptos01("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim mPrimaExentaAcumulada As Double
            Dim mPrimaGravableAcumulada As Double

            'INICIO TRASLADADO DEL CALCULO DE PRIMA VACACIONAL PROPORCIONAL
            If mConceptos01("21").Capturado = True Then
                ' When captured, Cap1 is a day count priced at SueldoDiario × 0.25, else Cap2 is
                ' an amount, else Cap3 is a percentage applied to the sum of the 20 and 20A
                ' Totals.
                If mConceptos01("21").Cap1 <> 0 Then
                    mConceptos01("21").Total = mConceptos01("21").Cap1 * mtrabajador1.SueldoDiario * 0.25
                Else
                    If mConceptos01("21").Cap2 <> 0 Then
                        mConceptos01("21").Total = mConceptos01("21").Cap2
                    Else
                        If mConceptos01("21").Cap3 <> 0 Then
                            mConceptos01("21").Total = (mConceptos01("20").Total + mConceptos01("20A").Total) * (mConceptos01("21").Cap3 / 100)
                        Else
                            mConceptos01("21").Total = 0
                        End If
                    End If
                End If
            Else
                mConceptos01("21").Total = (mConceptos01("20").Total + mConceptos01("20A").Total) * 0.25
            End If

            ' EX21 is reset first, so a Total of zero or less leaves EX21 at 0 and does not touch
            ' concept 21's Exento or Gravado.
            mConceptos01("EX21").Total = 0

            If mConceptos01("21").Total > 0 Then

                If Not mConceptosAnuales_ Is Nothing Then
					Dim mConceptosAnuales01 As CLS_CONCEPTO
                    mConceptosAnuales01 = mConceptosAnuales_("EX21")
                    ' At the start of the year the full limit is available. Otherwise the
                    ' remaining room is the limit minus EX21's AcumuladoAnual; it is 0 when both
                    ' print as the same string and is clamped at 0 below. Example: limit 1500 and
                    ' accumulated 900 leave 600.
                    If mPeriodo01.IsAnioInicio = True Then
                        mPrimaExentaAcumulada = mExentoLimitePV
                    Else
                        If mExentoLimitePV.ToString = mConceptosAnuales01.AcumuladoAnual.ToString Then
                            mPrimaExentaAcumulada = 0
                        Else
                            mPrimaExentaAcumulada = mExentoLimitePV - mConceptosAnuales01.AcumuladoAnual
                        End If
                    End If

                    If mPrimaExentaAcumulada < 0 Then mPrimaExentaAcumulada = 0

                    ' If the room exceeds Total, Total is all exempt. If the room is positive but
                    ' not larger, the room is exempt and the excess goes to Gravado and PGR1; for
                    ' example, room 600 and Total 1000 give Exento 600 and Gravado 400. With no
                    ' room, Total is all Gravado, and only the partial case adds to PGR1.
                    If mPrimaExentaAcumulada > mConceptos01("21").Total Then
                        mConceptos01("EX21").Total = mConceptos01("21").Total
                        mConceptos01("21").Exento = mConceptos01("21").Total
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    ElseIf mPrimaExentaAcumulada > 0 Then
                        mConceptos01("EX21").Total = mPrimaExentaAcumulada
                        mConceptos01("PGR1").Total += (mConceptos01("21").Total - mPrimaExentaAcumulada)
                        mConceptos01("21").Exento = mPrimaExentaAcumulada
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    Else
                        mConceptos01("EX21").Total = 0
                        mConceptos01("21").Exento = 0
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    End If

                Else
                    ' Without an annual collection, the yearly limit is applied to this Total
                    ' alone, and any excess is added to PGR1.
                    If mExentoLimitePV < mConceptos01("21").Total And mConceptos01("21").Total > 0 Then
                        mConceptos01("EX21").Total = mExentoLimitePV
                        mConceptos01("PGR1").Total += (mConceptos01("21").Total - mExentoLimitePV)
                        mConceptos01("21").Exento = mExentoLimitePV
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    Else
                        mConceptos01("EX21").Total = mConceptos01("21").Total
                        mConceptos01("21").Exento = mConceptos01("21").Total
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the prima when the worker's anniversary in the period's Ejercicio falls inside the
    ''' window set by Frecuencia_PrimaVac. PA uses the period itself; IM or FM use the MesAcumula
    ''' month, checked only when IsMesInicio or IsMesFin is true. Whatever EX21 holds is added to
    ''' EXEN on each call, including calls where no anniversary falls in the window.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
       
        Try
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPeriodo01 As CLS_PERIODO = mPERIODO
            Dim mConceptosAnuales_ As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim mAniversario As Double = 0
            Dim mDiasVacaciones As Integer = 0
            Dim mPorcPrimaVacacional As Integer = 0
            Dim mExentoLimitePV As Double = IIf(mConceptos01("21").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim mPrimaExentaAcumulada As Double
            Dim mPrimaGravableAcumulada As Double
            'INICIO TRASLADADO DEL CALCULO DE PRIMA VACACIONAL ANIVERSARIO
            Dim mfechaS As Date
            ' FechaIngreso falls back to FechaAlta when it equals Nothing, which for a Date means
            ' the default value.
            Dim mFechaIngreso As Date = IIf(mtrabajador1.FechaIngreso = Nothing, mtrabajador1.FechaAlta, mtrabajador1.FechaIngreso)
            ' An ingreso on day 29 of month 2 moves to day 28 when the period is not a leap year,
            ' because the New Date below would otherwise throw.
            If mPeriodo01.IsBisiesto = False And mFechaIngreso.Day.ToString() = "29" And mFechaIngreso.Month.ToString() = "2" Then
                mFechaIngreso = mFechaIngreso.AddDays(-1)
            End If
            ' The anniversary is built as a Date in the period's year and compared with dates in
            ' the condition below. The month bounds are built from MesAcumula the same way.
            mfechaS = New Date(CInt(mPeriodo01.Ejercicio.ToString.Trim()), mFechaIngreso.Month, mFechaIngreso.Day)
            ' Any other Frecuencia_PrimaVac value leaves mValida_ False, so no prima is computed.
            Dim fehcainici As Date
            Dim FechaFinal As Date
            Dim mValida_ As Boolean = False
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                fehcainici = mPeriodo01.FechaInicial
                FechaFinal = mPeriodo01.FechaFinal
                mValida_ = True
            End If
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                fehcainici = New Date(CInt(mPeriodo01.Ejercicio.ToString.Trim()), CInt(mPeriodo01.MesAcumula), 1)
                ' Dias_Mes supplies the last day of the month; if it exceeds the month's length,
                ' New Date throws and the catch shows the message.
                FechaFinal = New Date(CInt(mPeriodo01.Ejercicio.ToString.Trim()), CInt(mPeriodo01.MesAcumula), CInt(mPeriodo01.Dias_Mes))
                If mPeriodo01.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    mValida_ = True
                End If
                If mPeriodo01.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    mValida_ = True
                End If
            End If
            Dim dias As Integer
            Dim dr() As DataRow
            mDiasVacaciones = mtrabajador1.f_vaca
            mPorcPrimaVacacional = mtrabajador1.f_pvaca
            ' The ingreso must be before the window start, and the anniversary must fall between
            ' fehcainici and FechaFinal inclusive.
            If mValida_ = True And mFechaIngreso < fehcainici And fehcainici <= mfechaS And FechaFinal >= mfechaS Then
                ' Seniority counts the days from ingreso to two months before FechaInicial,
                ' divides by 365, truncates and adds one. Example: 1800 days give 4.93, truncated
                ' to 4, so mAniversario is 5.
                mAniversario = DateDiff(DateInterval.Day, mFechaIngreso, mPeriodo01.FechaInicial.AddMonths(-2)) / 365
                mAniversario = Decimal.Truncate(mAniversario)
                mAniversario = mAniversario + 1

                ' The filter compares antiguedad with the Double rendered as text, such as '5'.
                ' With no matching row, f_vaca and f_pvaca stay in effect.
                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAniversario & "'")
                If dr.Length > 0 Then
                    mDiasVacaciones = dr(0).Item("dias_vacaciones")
                    mPorcPrimaVacacional = dr(0).Item("porcentaje_prima")
                End If

                ' Example: 12 days, SueldoDiario 300 and 25 percent give 900.
                mConceptos01("21").Total = mDiasVacaciones * mtrabajador1.SueldoDiario * (mPorcPrimaVacacional / 100)
                If Not mConceptosAnuales_ Is Nothing Then
					Dim mConceptosAnuales01 As CLS_CONCEPTO
                    mConceptosAnuales01 = mConceptosAnuales_("EX21")
                    If mPeriodo01.IsAnioInicio = True Then
                        mPrimaExentaAcumulada = mExentoLimitePV
                    Else
                        If mExentoLimitePV.ToString.Trim = mConceptosAnuales01.AcumuladoAnual.ToString.Trim Then
                            mPrimaExentaAcumulada = 0
                        Else
                            mPrimaExentaAcumulada = mExentoLimitePV - mConceptosAnuales01.AcumuladoAnual
                        End If
                    End If

                    If mPrimaExentaAcumulada < 0 Then mPrimaExentaAcumulada = 0

                    ' Same split as the proportional variant, except that the partial-room case
                    ' here adds nothing to PGR1; only the branch without an annual collection
                    ' does.
                    If mPrimaExentaAcumulada > mConceptos01("21").Total Then
                        mConceptos01("EX21").Total = mConceptos01("21").Total
                        mConceptos01("21").Exento = mConceptos01("21").Total
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    ElseIf mPrimaExentaAcumulada > 0 Then
                        mConceptos01("EX21").Total = mPrimaExentaAcumulada
                        mConceptos01("21").Exento = mPrimaExentaAcumulada
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    ElseIf mPrimaExentaAcumulada = 0 Then
                        mConceptos01("EX21").Total = 0
                        mConceptos01("21").Exento = 0
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    End If


                Else
                    If mExentoLimitePV < mConceptos01("21").Total And mConceptos01("21").Total > 0 Then
                        mConceptos01("EX21").Total = mExentoLimitePV
                        mConceptos01("PGR1").Total += (mConceptos01("21").Total - mExentoLimitePV)
                        mConceptos01("21").Exento = mExentoLimitePV
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    Else
                        mConceptos01("EX21").Total = mConceptos01("21").Total
                        mConceptos01("21").Exento = mConceptos01("21").Total
                        mConceptos01("21").Gravado = mConceptos01("21").Total - mConceptos01("21").Exento
                    End If
                End If
            End If
            mConceptos01("EXEN").Total = mConceptos01("EXEN").Total + mConceptos01("EX21").Total
            'FIN TRASLADADO DEL CALCULO DE PRIMA VACACIONAL ANIVERSARIO

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When 21A is captured, Total is Cap1 × SueldoDiario × Cap2 percent if both are non-zero, else
    ''' Cap3 as an amount. Otherwise Total keeps its incoming value. Example: Cap1 10, SueldoDiario
    ''' 300 and Cap2 25 give 750.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mtrabajador1 As CLS_TRABAJADORc = mTRABAJADOR

            'INICIO TRASLADADO DEL CALCULO DE PRIMA VACACIONAL CAPTURADA
            If mConceptos01("21A").Capturado = True Then
                If mConceptos01("21A").Cap1 <> 0 AndAlso mConceptos01("21A").Cap2 <> 0 Then
                    mConceptos01("21A").Total = mConceptos01("21A").Cap1 * mtrabajador1.SueldoDiario * (mConceptos01("21A").Cap2 / 100)
                ElseIf mConceptos01("21A").Cap3 <> 0 Then
                    mConceptos01("21A").Total = mConceptos01("21A").Cap3
                End If
            End If
            ' Whatever Total results is added to PGR1 and is fully Gravado, whether captured or
            ' not.
            mConceptos01("PGR1").Total += mConceptos01("21A").Total
            mConceptos01("21A").Exento = 0
            mConceptos01("21A").Gravado = mConceptos01("21A").Total - mConceptos01("21A").Exento
            'FIN TRASLADADO DEL CALCULO DE PRIMA VACACIONAL CAPTURADA
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is Cap1. Otherwise the premio is paid only if SUNE's Total is positive,
    ''' ClaveTipoNomina is neither 4 nor 5, SueldoDiario exceeds SalarioMinimoDf and CategoriaFactor
    ''' is C. If any of these fails, Total keeps its incoming value.
    ''' </summary>
    Public Overridable Function p_22_PremioProduccion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTO As CLS_CONCEPTO
			Dim mTRABAJADOR1 As CLS_TRABAJADORc = mTRABAJADOR
			Dim mConceptos01 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            mCONCEPTO = mCONCEPTOS("22")
            ' Net days are DVIG + DICG + DVAC + DPEND minus the six absence concepts, and can be
            ' negative. Example: 15 − 2 = 13 days at SueldoDiario 400 gives 400 × 13 × 0.1 = 520.
            Dim mDiasAusentismo As Double = mConceptos01("DAUS").Total + mConceptos01("DIPE").Total + mConceptos01("DIAST").Total + mConceptos01("DINCAP").Total + mConceptos01("DIASM").Total + mConceptos01("DIASS").Total
            Dim mDiasPremioProduccion As Double = mConceptos01("DVIG").Total + mConceptos01("DICG").Total + mConceptos01("DVAC").Total + mConceptos01("DPEND").Total - mDiasAusentismo

            If mCONCEPTO.Capturado Then
                mCONCEPTO.Total = mCONCEPTO.Cap1
			Else
                If mConceptos01("SUNE").Total > 0 AndAlso (mTRABAJADOR1.ClaveTipoNomina.Trim() <> "4" And mTRABAJADOR1.ClaveTipoNomina.Trim() <> "5") _
                    AndAlso mTRABAJADOR1.SueldoDiario > gPARAMS02.SalarioMinimoDf AndAlso mTRABAJADOR1.CategoriaFactor = "C" Then

                    mConceptos01("22").Total = mTRABAJADOR1.SueldoDiario * mDiasPremioProduccion * 0.1

                End If
			End If
			' The whole premio is Gravado.
			mCONCEPTO.Exento = 0
			mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento

		Catch ex As Exception
			MessageBox.Show("p_22_PremioProduccion : " & ex.Message)
		End Try
	End Function

End Class
