' Calculates one payroll perception concept per method for a worker and period. Each method reads
' the concept's captured values (Capturado, Cap1 to Cap3) from mCONCEPTOS and writes its Total,
' Exento and Gravado back into the same collection, so results come out by changing shared items
' rather than through a return value. Most methods also add an amount into the running accumulator
' concepts "PGR1" or "PGR2", which are never reset here, so those sums depend on which methods run
' and how many times. The aguinaldo and PTU methods cap the exempt part at a number of days of the
' global gPARAMS02 daily UMA or minimum wage and record the exempt amount in an "EX" concept.
' Every method catches any exception and shows it in a message box, so writes made before the
' failure stay in place.
#Region " Clases "
Imports LORVAVEX.ESPIRIT.DB
Imports LORVAVEX.ESPIRIT.VARIABLES

Imports System.Windows.Forms
#End Region

#Region " Codigo"

Partial Public Class CLS_CRYSTAL_COL : Implements I_FORMULARIO

#Region "Ayudas"
    ''' <summary>
    ''' Total comes from Cap1 only when the concept is captured; otherwise it keeps whatever value
    ''' it already held, because this method does not zero it first as the 27D method does.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                ' PGR1 is a running sum, so calling this twice for the same worker adds the amount
                ' twice.
                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is zeroed first, so an uncaptured concept contributes 0; for example, captured with
    ''' Cap1 = 500 gives Total 500, PGR1 + 500 and Gravado 500, since Exento is always 0.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same zero, copy Cap1, accumulate into PGR1 pattern as 27D, and fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 27D: uncaptured gives 0, and the whole amount goes into PGR1 as taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado = True Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Desempeño"
    ''' <summary>
    ''' Unlike its neighbours, this method does not add concept 29 into any accumulator; it only
    ''' sets Total from Cap1 when captured and makes it fully taxable.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0

                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0

                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3; if all are zero,
    ''' Total keeps its previous value. It writes the same concept "29" as p_29_BONO_ but, unlike
    ''' that method, adds it to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Pagos/Bono"
    ''' <summary>
    ''' When captured, a non-zero Cap1 is treated as days and multiplied by SueldoDiario, otherwise
    ''' Cap2 is taken as an amount, otherwise 0. When not captured, Cap1 × SueldoDiario is used
    ''' directly. The exempt part is limited to 30 daily UMA or minimum wages minus what "EX30"
    ''' already accumulated this year in mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            Dim lExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The limit and the annual accumulation are compared as strings. When their text forms
            ' match, nothing exempt remains; otherwise the accumulated amount is subtracted.
            ' Example: UMA 100 gives a limit of 3000, and with 1000 accumulated, 2000 remains.
            If CStr(lExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                lExento = 0
            Else
                lExento -= mANUALES.Item("EX30").AcumuladoAnual
            End If
#Region "	'Si es cero o menor que cero se indica cero"
            ' If the year's exempt amount already exceeds the limit, the subtraction goes
            ' negative, and clamping it to 0 makes the whole aguinaldo taxable.
            lExento = IIf(lExento <= 0, 0, lExento)
#End Region

			'Compara concepto vs. lExento
			With mCONCEPTOS
				' Both branches set Exento and EX30 to the smaller of Total and the remaining
				' limit, and add the taxable rest to PGR2. Continuing the example, a Total of 5000
				' gives EX30 2000, PGR2 + 3000 and Gravado 3000; in the else branch PGR2 gains 0.
				If .Item("30").Total > lExento Then
					.Item("EX30").Total = lExento
					.Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
					.Item("30").Exento = lExento
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				Else
					.Item("EX30").Total = .Item("30").Total
					.Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
					.Item("30").Exento = .Item("30").Total
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				End If
			End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses a 30-day UMA or minimum wage limit without subtracting any annual accumulation, and
    ''' adds nothing to PGR2. A captured Cap1 is used as the amount; otherwise the amount is
    ''' computed from seniority days in the integration table.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lExento As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' Days in the month of the period's start date, used only to decide the extra day
                ' below.
                Dim lDiasdelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                If .Item("30").Capturado = True Then
                    .Item("30").Total = .Item("30").Cap1
                    If lExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = lExento
                        .Item("30").Gravado = .Item("30").Total - lExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim lAco As Integer
                    Dim lCont As Integer = 0
                    Dim lDiasAguinaldo() As DataRow
                    Dim lFactorAgui As Double
                    ' Adds one extra day only when every condition holds: a 31-day month, a period
                    ' category starting with "Q", a month-end period, a worker type starting with
                    ' "C", and PagoConfianza enabled.
                    If (lDiasdelMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True) And (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                        lCont = 1
                    End If
                    ' Completed years plus one: a hire in the last month of one year with a period
                    ' ending early the next year gives 0 + 1 = 1.
                    lAco = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Finds the row for the worker's type and antiguedad lAco. Single quotes are
                    ' doubled so the type can sit inside the DataTable filter literal.
                    lDiasAguinaldo = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lAco & "'")
                    ' The factor is the aguinaldo days per year divided by 365; if no row matches,
                    ' the factor stays 0 and Total becomes 0.
                    If lDiasAguinaldo.Length > 0 Then lFactorAgui = CInt(lDiasAguinaldo(0)("dias_aguinaldo")) / 365
                    ' Stores the computed factor in Cap1, replacing whatever value was there
                    ' before.
                    .Item("30").Cap1 = lFactorAgui
                    ' Example: 15 aguinaldo days, DNOM 15, DPEND 0, lCont 1 and SueldoDiario 365
                    ' give 15/365 × 16 × 365 = 240.
                    .Item("30").Total = lFactorAgui * (.Item("DNOM").Total + .Item("DPEND").Total + lCont) * mTRABAJADOR.SueldoDiario
                    ' Exento is the smaller of Total and the limit; when they are equal, the else
                    ' branch still leaves Gravado at 0.
                    If lExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = lExento
                        .Item("30").Gravado = .Item("30").Total - lExento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is the first non-zero of Cap1 to Cap3, else 0; when not captured, it
    ''' keeps its prior value. The exempt part is capped at 15 daily UMA or minimum wages, with no
    ''' annual deduction.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
			With mCONCEPTOS
				If .Item("31").Capturado = True Then
					If .Item("31").Cap1 <> 0 Then
						.Item("31").Total = .Item("31").Cap1
					ElseIf .Item("31").Cap2 <> 0 Then
						.Item("31").Total = .Item("31").Cap2
					ElseIf .Item("31").Cap3 <> 0 Then
						.Item("31").Total = .Item("31").Cap3
					Else
						.Item("31").Total = 0
					End If
				End If

				' Example: UMA 100 gives a limit of 1500, so a Total of 2000 yields EX31 1500,
				' PGR2 + 500 and Gravado 500.
				Dim lExento As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
				'Compara concepto vs. lExento
				If .Item("31").Total > lExento Then
					.Item("EX31").Total = lExento
					.Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
					.Item("31").Exento = lExento
					.Item("31").Gravado = .Item("31").Total - .Item("31").Exento
				Else
					.Item("EX31").Total = .Item("31").Total
					.Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
					.Item("31").Exento = .Item("31").Total
					.Item("31").Gravado = .Item("31").Total - .Item("31").Exento
				End If
			End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like 27B, Total is not zeroed when the concept is uncaptured, so the previous value is added
    ''' to PGR1 again.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, Total is Cap1, else Cap2, else 0; when not captured, it keeps its prior
    ''' value. The full amount goes into PGR2 rather than PGR1 and is entirely taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Premio"
    ''' <summary>
    ''' A captured value is taken as-is, with no cap. Otherwise the amount comes from the worker's
    ''' CategoriaFactor "C" or "S" parameters and is capped at the daily UMA or minimum wage (chosen
    ''' by AplicaUma = "SI") times DNOM. This method adds nothing to PGR1.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim c40 As CLS_CONCEPTO
            Dim tPregunta As Double
            Dim tPreguntaSueldoMin As Double
            Dim tPreguntaSueldoUMA As Double
            With mTRABAJADOR
                tPreguntaSueldoMin = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                tPreguntaSueldoUMA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasNomina As Double = mCONCEPTOS.Item("DNOM").Total
                tPregunta = tPreguntaSueldoMin * DiasNomina

                c40 = mCONCEPTOS.Item("40")
                If c40.Capturado = True Then
                    If c40.Cap1 <> 0 Then
                        c40.Total = c40.Cap1
                    ElseIf c40.Cap2 <> 0 Then
                        c40.Total = c40.Cap2
                    ElseIf c40.Cap3 <> 0 Then
                        c40.Total = c40.Cap3
                    Else
                        c40.Total = 0
                    End If
                Else
                    ' For each category, a percentage parameter is used only when the matching
                    ' fixed parameter is 0, giving SueldoDiario × percentage × DVIG days; a fixed
                    ' amount is used only when the percentage is 0. If both or neither are set,
                    ' Total is left unchanged.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                            c40.Total = .SueldoDiario * gPARAMS02.PremioPuntualidadCp * mCONCEPTOS.Item("DVIG").Total
                        End If
                        If gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                            c40.Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    End If
                    If (mTRABAJADOR.CategoriaFactor.Trim = "S") Then
                        If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                            c40.Total = .SueldoDiario * gPARAMS02.PremioPuntualidadSp * mCONCEPTOS.Item("DVIG").Total
                        End If
                        If gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                            c40.Total = gPARAMS02.PremioPuntualidadSc
                        End If
                    End If
                    ' Example: minimum wage 200 and DNOM 15 give a cap of 3000; SueldoDiario 500 ×
                    ' 0.1 × 15 DVIG days = 750, which stays below the cap.
                    If c40.Total >= tPregunta Then
                        c40.Total = tPregunta
                    End If
                End If

                c40.Exento = 0
                c40.Gravado = c40.Total - c40.Exento

            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured Cap1 is used directly. Otherwise fixed amounts are assigned by company, branch
    ''' and position-code prefix, and later rules overwrite earlier ones. When no rule matches,
    ''' Total keeps its previous value.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                          ByVal mPERIODO As CLS_PERIODO,
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim dfaltas As Double

                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else

                    ' Absences are DAUS minus DIAST, clamped at 0; any positive value cancels the
                    ' company "001" bonus below.
                    dfaltas = .Item("DAUS").Total - .Item("DIAST").Total
                    dfaltas = IIf(dfaltas < 0, 0, dfaltas)

                    ' Company "001" positions starting with "188" get 300, and those starting with
                    ' "187" or "32" get 200.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If



                    ' This zeroing must stay after the three assignments above, or the amounts
                    ' would overwrite it. Example: two absence days on a "187" position leave a
                    ' Total of 0.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") AndAlso dfaltas > 0 Then
                        .Item("40B").Total = 0
                    End If
                    ' Company "005", branch "012" and prefix "188" get 100, and the absence rule
                    ' does not apply to them.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If


                End If
                ' Runs for both captured and computed amounts, so PGR1 always receives the final
                ' Total.
                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
#End Region
