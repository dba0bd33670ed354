' Calculates payroll perception concepts 19 to 29 for one worker in one period: Sunday premium,
' vacations, unused vacations, vacation premium, and a set of captured amounts. Each routine reads
' the Cap1 to Cap3 inputs and the Capturado flag of its concept, looked up by code in mCONCEPTOS,
' and writes that concept's Total, Exento and Gravado. Shared items link the routines: PGR1
' accumulates the taxed amounts they add, EXEN accumulates the exempt vacation premium, EX19 and
' EX21 hold exempt parts, and DVAC carries vacation days between the vacation routines. The
' vacation premium routines read the Total of 20 and 20A, so those must be calculated first in the
' same period. Every routine catches any exception and shows it in a message box with its own
' name, so values already written before the failure stay in the collection.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraLogic.v5.Procnasa
Imports Espirit_INVERT


Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays a premium of SueldoDiario times gPARAMS02.PrimaDominical per Sunday and caps the exempt
    ''' part at one SM per Sunday. Cap2 takes priority over Cap1 when both are set. The taxed
    ''' remainder is stored only in the Gravado of 19; this routine adds nothing to PGR1 or EXEN.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '********************************************
        'PRIMA DOMINICAL
        'SI SE CAPTURO CAPITULO 2 (DOMINGOS) 
        'SI SE CAPTURO CAPITULO 1 (DIAS  DE TRABAJ
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' A concept flagged Capturado but with Cap1 and Cap2 both zero passes this
                    ' test and then matches neither branch below, so its values are left as they
                    ' were.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then

                        Dim SM As Double
                        '-----------
                        'PRIMA DOMINICAL capturado en DOMINGOS Trabados - Monto en PESOS
                        If .Item("19").Cap2 <> 0 Then
                            ' Example: 2 Sundays, SueldoDiario 400 and a PrimaDominical factor of
                            ' 0.25 give a Total of 200.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            ' Exento_UMA on the concept chooses whether the daily exemption unit
                            ' is the UMA value or the minimum wage from the global parameters.
                            SM = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' With SM 80 and 2 Sundays the cap is 160, so a Total of 200 splits
                            ' into 160 exempt and 40 taxed. A Total at or below the cap is fully
                            ' exempt and Gravado becomes 0.
                            If .Item("19").Total > (SM * .Item("19").Cap2) Then
                                .Item("EX19").Total = (SM * .Item("19").Cap2)
                                .Item("19").Exento = (SM * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                            '-----------
                            'PRIMA DOMINICAL capturado en DIAS TRABAJADOS - Monto es EN DIAS
                        ElseIf .Item("19").Cap1 <> 0 Then
                            'VALIDAR QUE EL TRABAJADOR NO SEA TORTILLERO Y NO TENGA PRIMA DOMINICAL
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            '********************************************************
                            'VALIDAR RELEE - DESCANSOS
                            '********************************************************
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' Same formula and same per-Sunday cap as the Cap2 path, with Cap1 as
                            ' the number of Sundays.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                            SM = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > (SM * .Item("19").Cap1) Then
                                .Item("EX19").Total = (SM * .Item("19").Cap1)
                                .Item("19").Exento = (SM * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Chooses one source for the day count in a fixed priority: Cap1, then Cap2, then Cap3, then
    ''' the days held in DVAC.Total. The first non-zero capture wins and jumps to Gravado. The whole
    ''' amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    '***************************************************************************
                    'VACACIONES disfrutadas
                    'Si se capturo DIAS (Cap1)
                    '***************************************************************************
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only a Cap1 capture copies its days into DVAC.Cap1; captures in Cap2 or
                        ' Cap3 leave DVAC unchanged.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                        GoTo Gravado
                    End If

                    '***************************************************************************
                    'VACACIONES DISFRUTADAS LIMPIA ANUAL
                    'Si se capturo MONTO (Cap2)
                    '***************************************************************************
                    If .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                        GoTo Gravado
                    End If

                    '***************************************************************************
                    'VACACIONES DISFRUTADAS LIMPIA MENSUAL
                    'Si se capturo MONTO (Cap3)
                    '***************************************************************************
                    If .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                        GoTo Gravado
                    End If

                    '***************************************************************************
                    'VACACIONES DISFRUTADAS LIMPIA LISTA DE RAYA
                    '***************************************************************************
                    If .Item("DVAC").Total > 0 Then
                        ' Example: 6 days in DVAC.Total and SueldoDiario 400 give 2400, and the 6
                        ' days are written back to Cap1 of 20 so later routines can read them.
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If

' When no capture is set and DVAC.Total is not positive, Total of 20 keeps whatever value it held
' before the call, and that value is still added to PGR1 below.
Gravado:
                    ' Adds to PGR1 rather than overwriting it, so each routine must run once per
                    ' calculation or the amount is counted again.
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays unused vacation days at SueldoDiario, taking the days from Cap1 when the concept was
    ''' captured and from DVAC.Total when it was not. The whole amount is taxed and added to PGR1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PAGO DE VACACIONES NO DISFTUDAS valista de raya ANUAL
            'TIPOS DE CALCULO: NO VACAS ACUMULADA AL AÑO ANTERIOR
            With mCONCEPTOS
                ' A captured concept with Cap1 of zero pays nothing and sets DVAC.Cap1 to zero.
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        'CAPTURADOR MANUAL NO SE DEBEN PAGAR VACACIONES NO DISFRUTADAS
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Uses the same DVAC.Total day count that p_20_VACACIONES_ falls back on when
                    ' 20 has no capture.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dispatches on gPARAMS02.TipoPrimaVacacional. Types other than P, A or C with no capture on
    ''' 21 match no branch and leave the concept untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'PAGO DE PRIMA VACACIONAL
            'TIPOS DE CALCULO
            'PROPORCIONAL, ANIVERSARIO, MANUAL
            'VERIFICAR SI SE LE PAGA VACACIONES O VACACIONES NO DISFRUTADAS
            'Si se paga vacaciones no disfrutadas, generalmente NO se le paga la prima
            'VERIFICAR SI SE LE PAGA PRIMA VACACIONAL
            With mCONCEPTOS
                ' The P and C type routines handle a captured 21 themselves. With any other
                ' type a captured 21 is settled here: the whole amount goes to EX21, and
                ' nothing is added to PGR1 or EXEN. Example: Cap1 6
                ' days, SueldoDiario 400 and f_pvaca 25 give 600.
                If .Item("21").Capturado AndAlso gPARAMS02.TipoPrimaVacacional <> "P" AndAlso gPARAMS02.TipoPrimaVacacional <> "C" Then
                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    .Item("EX21").Total = .Item("21").Total
                ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out the premium from either a capture or a percentage of the vacation pay, then splits
    ''' it into an exempt part, limited to what remains of the annual allowance, and a taxed part.
    ''' The taxed part is added to PGR1 and the exempt part to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Pexent_Anual As CLS_CONCEPTO
                Dim prima_exenta As Double
                ' The annual exemption limit is 15 times the value GetSalarioMinimo_ returns for
                ' this worker and period. For example, a value of 200 gives a limit of 3000.
                Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado Then
                    'CAPTURADA
                    If .Item("21").Cap1 <> 0 Then
                        'EN DIAS
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is read as a percentage of the vacation pay already in 20 and 20A.
                        ' Example: 2400 plus 0 at 25 percent gives 600.
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' With no capture, f_pvaca percent of the vacation pay becomes the premium,
                    ' and the days of 20 and 20A are summed into Cap1. This relies on those two
                    ' concepts having been calculated earlier in the same period.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                'ASIGNAR ACUMULADO ANUAL
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Pexent_Anual = mCONCEPTOSANUALES.Item("EX21")
                    ' At the start of the year the full limit is available. Otherwise the exempt
                    ' amount already accumulated this year in EX21 is taken off. Example: a limit
                    ' of 3000 with 2500 accumulated leaves 500.
                    If mPERIODO.IsAnioInicio Then
                        prima_exenta = SM
                    Else
                        prima_exenta = SM - Pexent_Anual.AcumuladoAnual
                    End If
                    ' Accumulation beyond the limit would give a negative remainder, so it is
                    ' clamped to zero, and the whole premium then becomes taxable.
                    If prima_exenta < 0 Then
                        prima_exenta = 0
                    End If
                    ' Example: 500 remaining against a Total of 1200 gives 500 exempt and 700
                    ' taxed, and the 700 is added to PGR1. When the two are equal the else branch
                    ' also yields a fully exempt premium with 0 added to PGR1.
                    If prima_exenta > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = prima_exenta
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - prima_exenta)
                        .Item("21").Exento = prima_exenta
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                    'SIN ACUMULADO ANUAL
                ElseIf (SM < .Item("21").Total) And (.Item("21").Total > 0) Then
                    ' Without an annual collection there is no accumulated figure, so the full
                    ' limit is compared directly with this period's premium.
                    .Item("EX21").Total = SM
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - SM)
                    .Item("21").Exento = SM
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If
                ' EXEN is increased by EX21 in every path here, including when the premium is
                ' zero.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Pays f_vaca days at f_pvaca percent only in the period that contains the worker's
    ''' anniversary. It uses the same annual exempt limit and the same split as the proportional
    ''' routine.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Pexent_Anual As CLS_CONCEPTO
        Dim prima_exenta As Double
        Dim Dias_vaca As Integer = 0
        Dim dias_Pvaca As Integer = 0
        Dim Fecha_referencia As Date
        Dim Fecha_aniversario As Date
        Try
            With mCONCEPTOS

            'ASIGNAR ACUMULADO ANUAL
                Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' FechaIngreso is the reference unless it is unset (Date.MinValue), in which case
                ' FechaAlta is used.
                Fecha_referencia = IIf(mTRABAJADOR.FechaIngreso = Date.MinValue, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dias_vaca = mTRABAJADOR.f_vaca
                ' The percentage is held as an Integer. Division with / below still yields a
                ' Double, so 25 becomes 0.25 rather than 0.
                dias_Pvaca = mTRABAJADOR.f_pvaca
                ' The anniversary is the first occurrence of the reference day and month on
                ' or after the period start. DateSerial moves a 29 February reference to
                ' 1 March in a non-leap year.
                Fecha_aniversario = DateSerial(mPERIODO.FechaInicial.Year, Fecha_referencia.Month, Fecha_referencia.Day)
                If Fecha_aniversario < mPERIODO.FechaInicial Then
                    Fecha_aniversario = DateSerial(mPERIODO.FechaInicial.Year + 1, Fecha_referencia.Month, Fecha_referencia.Day)
                End If
                ' The anniversary must fall between the period's first and last day. The reference
                ' date must be earlier than the period start, so a worker whose reference date
                ' falls in or after this period gets nothing. Example: a reference on day 10 of
                ' the month and a period running from day 8 to day 14 of that month pays the
                ' premium.
                If ((Fecha_referencia < mPERIODO.FechaInicial) And (mPERIODO.FechaInicial <= Fecha_aniversario) And (mPERIODO.FechaFinal >= Fecha_aniversario)) Then
                    ' Example: 12 vacation days, SueldoDiario 400 and 25 percent give 1200.
                    .Item("21").Total = Dias_vaca * mTRABAJADOR.SueldoDiario * (dias_Pvaca / 100)
                    .Item("21").Cap1 = Dias_vaca

                    If Not mCONCEPTOSANUALES Is Nothing Then
                        Pexent_Anual = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            prima_exenta = SM
                        Else
                            prima_exenta = SM - Pexent_Anual.AcumuladoAnual
                        End If
                        If prima_exenta < 0 Then
                            prima_exenta = 0
                        End If
                        If prima_exenta > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = prima_exenta
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - prima_exenta)
                            .Item("21").Exento = prima_exenta
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    ElseIf (SM < .Item("21").Total) And (.Item("21").Total > 0) Then
                        .Item("EX21").Total = SM
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - SM)
                        .Item("21").Exento = SM
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If

                End If
                ' This runs even when the anniversary is outside the period. In that case
                ' EX21.Total has not been set by this call and still holds its previous value.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the premium from explicit captures only: days with a percentage, or a fixed amount. It
    ''' then applies the same annual exempt limit and split as the other premium routines.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'Calcular Importe de la prima vacacional, y las vacaciones a las que corresponde
                'Verifica si está calculando las vacaciones
                Dim Pexent_Anual As CLS_CONCEPTO
                'ASIGNAR ACUMULADO ANUAL
                Dim SM As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado Then
                    ' Cap1 is read as days and Cap2 as the percentage, and both must be non-zero.
                    ' Example: 10 days, SueldoDiario 300 and Cap2 of 25 give 750. Failing that, a
                    ' non-zero Cap3 is taken as the amount. Otherwise Total keeps its earlier
                    ' value, and that value is still split below.
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                'ASIGNAR ACUMULADO ANUAL
                Dim prima_exenta As Double
                ' Same remaining-allowance logic as the proportional routine: the full limit at
                ' the start of the year, otherwise the limit minus the EX21 annual accumulation,
                ' never below zero.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    Pexent_Anual = mCONCEPTOSANUALES.Item("EX21")
                    If mPERIODO.IsAnioInicio Then
                        prima_exenta = SM
                    Else
                        prima_exenta = SM - Pexent_Anual.AcumuladoAnual
                    End If
                    If prima_exenta < 0 Then
                        prima_exenta = 0
                    End If
                    If prima_exenta > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = prima_exenta
                        .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - prima_exenta)
                        .Item("21").Exento = prima_exenta
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                    'SIN ACUMULADO ANUAL
                ElseIf (SM < .Item("21").Total) And (.Item("21").Total > 0) Then
                    .Item("EX21").Total = SM
                    .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - SM)
                    .Item("21").Exento = SM
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                Else
                    .Item("EX21").Total = .Item("21").Total
                    .Item("21").Exento = .Item("21").Total
                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                End If

                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1 as an amount. The whole of it is taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero of Cap1, Cap2 and Cap3 becomes the amount, which is fully taxed and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'PREMIO POR PRODUCTIVIDAD CAPTURADO
            With mCONCEPTOS
                ' When all three captures are zero, Total is not reset, so whatever it held is
                ' still added to PGR1 below.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a direct amount. Cap2 is a monthly amount prorated to the days in DNOM.Total. The
    ''' result is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'COMPENSACION FONACOT
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    ' Example: a monthly 3000 with DNOM.Total of 15 gives 3000 / 30 * 15 = 1500.
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero capture becomes the amount. If none is set, the earlier Total remains.
    ''' Either way it is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'FONDO FIJO
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the other captured amounts: the first non-zero of Cap1 to Cap3 is fully
    ''' taxed and added to PGR1. All zeros leave Total as it was.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'INCENTIVO
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the captured amount only in a period flagged IsMesFin. In every other period the
    ''' concept is zero.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'AYUDA PARA RENTA
            With mCONCEPTOS
                ' Total is cleared first, so a period that is not flagged IsMesFin, or one with no
                ' capture, adds 0 to PGR1 instead of an earlier value.
                .Item("27").Total = 0
                If mPERIODO.IsMesFin Then
                    If .Item("27").Cap1 <> 0 Then
                        .Item("27").Total = .Item("27").Cap1
                    ElseIf .Item("27").Cap2 <> 0 Then
                        .Item("27").Total = .Item("27").Cap2
                    ElseIf .Item("27").Cap3 <> 0 Then
                        .Item("27").Total = .Item("27").Cap3
                    End If
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero of Cap1 to Cap3 becomes the amount, which is fully taxed and added to
    ''' PGR1. All zeros leave the earlier Total in place.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'INTERESES O RENDIMIENTOS BANCARIOS EN CONTRATOS
            '------------------------------------------------------------------
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture priority as the other amount concepts. The whole amount is taxed and
    ''' accumulated into PGR1, with no exempt part.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'OTRAS PERCEPCIONES
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function

End Class
