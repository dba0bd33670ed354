' Computes payroll concepts 19 through 27B for one worker and one period. Each method reads the
' capture fields (Cap1, Cap2, Cap3, Capturado) of items in a CLS_COLLECTION_CONCEPTOS keyed by
' concept code, and it writes Total, Exento and Gravado back into the same items, with rates and
' limits taken from gPARAMS02. No method returns a value, and the methods share state only through
' the collection: they add to running items such as PGR1 and EXEN and set EX19 and EX21, so
' running a method twice in one calculation counts its amount twice. Order matters: concept 21
' reads the totals of 20 and 20A, 20 and 20A both read and write DVAC, and 23 reads DNOM, so those
' items must already be filled. Each method catches any exception, shows it in a MessageBox and
' returns, and keeps whatever it had already written.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_SOLRADOR
    Implements I_FORMULARIO

    '*************************************************************************************
    '**** FORMULAS POR CONCEPTO DE COLECTOR/CAPTURADO
    '    **** DEBERA TENER LOS MISMOS NOMBRES DE PROCEDIMIENTOS DEFINIDOS AQUI EN SU CALSE HEREDADA
    '*************************************************************************************


    'FORMULAS
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Runs only when Cap1 or Cap2 is nonzero or Capturado is set; with Capturado set but both
        ' counts zero nothing is written. Cap2 wins over Cap1 and skips the exclusion lists and
        ' the rest-day check. Total is days times SueldoDiario times PrimaDominical, and the
        ' exempt part is capped at one unit per day. Example: Cap2 = 2, SueldoDiario = 500 and
        ' PrimaDominical = 0.25 give Total 250; with a unit of 100 the cap is 200, so Exento and
        ' EX19 are 200 and Gravado is 50. Nothing is added to PGR1 or EXEN here.
        Try
            With mCONCEPTOS
                If .Item("19").Cap1 <> 0.0# Or .Item("19").Cap2 <> 0.0# Or .Item("19").Capturado = True Then
                    If .Item("19").Cap2 <> 0.0# Then
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        ' IIf evaluates both branches and returns Object, hence the CDbl;
                        ' Exento_UMA selects UMA_Diario, otherwise SalarioMinimoDf is the unit.
                        Dim ValorUnidad = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        ' The ceiling grows with the same day count that built Total, so the
                        ' comparison is effectively per day.
                        If .Item("19").Total > ValorUnidad * .Item("19").Cap2 Then
                            .Item("EX19").Total = ValorUnidad * .Item("19").Cap2
                            .Item("19").Exento = ValorUnidad * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            ' Below the ceiling the whole amount is exempt and Gravado comes out
                            ' as zero.
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' The Cap1 path first checks three exclusion lists in gPARAMS02, by worker
                    ' type, department and position. Each key is wrapped in commas before InStr,
                    ' so a list must be comma-delimited with commas at both ends: ",A,B," matches
                    ' "B" but ",A,B" does not.
                    ElseIf .Item("19").Cap1 <> 0.0# Then
                        '*************************************************
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            ' An excluded worker has Capturado cleared, and the method leaves
                            ' before Total is set, so Total, Exento and EX19 keep whatever they
                            ' held before the call.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        '*************************************************
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        '*************************************************
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        '*************************************************
                        '*************************************************
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            ' A worker whose first or second rest day is "DOMINGO" (trimmed, exact
                            ' case) gets no premium on this path.
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        '*************************************************
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim ValorUnidad = CDbl(IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                        If .Item("19").Total > ValorUnidad * .Item("19").Cap1 Then
                            .Item("EX19").Total = ValorUnidad * .Item("19").Cap1
                            .Item("19").Exento = ValorUnidad * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With 'mCONCEPTOS
        Catch ex As Exception
            ' The error is only shown; the caller gets the same empty result as on success and
            ' cannot tell the calculation stopped partway.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation pay is days times SueldoDiario. The days come from the first nonzero of Cap1, Cap2
    ''' and Cap3, otherwise from DVAC.Total when it is positive. Only a Cap1 capture is copied to
    ''' DVAC.Cap1, while the DVAC path writes its days back into Cap1. When no source applies, Total
    ''' keeps its previous value and is still added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20").Cap1 <> 0.0# Then
                    .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("DVAC").Cap1 = .Item("20").Cap1
                ElseIf .Item("20").Cap2 <> 0.0# Then
                    .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("20").Cap3 <> 0.0# Then
                    .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("DVAC").Total > 0.0# Then
                    ' Example: DVAC.Total = 6 and SueldoDiario = 400 give Total 2400 and Cap1 6.
                    .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20").Cap1 = .Item("DVAC").Total
                End If
                ' Accumulates into PGR1, so PGR1 must hold only this run's earlier concepts when
                ' this executes.
                .Item("PGR1").Total += .Item("20").Total
                .Item("20").Exento = 0.0#
                .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured: Cap1 days times SueldoDiario, or zero when Cap1 is zero; either way DVAC.Cap1
    ''' receives Cap1. Not captured: the days come from DVAC.Total, so when concept 20 also fell
    ''' back to DVAC.Total both concepts are computed from the same day count. DVAC.Cap1 ends with
    ''' the value from whichever of 20 and 20A runs last. The amount is fully taxed and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0.0# Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0.0#
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Example: DVAC.Total = 3 and SueldoDiario = 400 give 1200, and Cap1 becomes
                    ' 3.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0.0#
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With 'mCONCEPTOS
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        'SE DEBERAN INDICAR LAS FORMULAS PARA DETERMINAR METODO PAGO, PROPORCIONAL, ANIVERSAROIO O CAPTURADA
        Try
            ' Dispatches on gPARAMS02.TipoPrimaVacacional: "P" is proportional, "A" is anniversary
            ' and "C" is captured. Any other value with no capture leaves concept 21, EX21 and
            ' EXEN untouched.
            With mCONCEPTOS
                ' A capture takes precedence over TipoPrimaVacacional unless it is "P" or "C",
                ' which handle captures themselves. The whole amount goes to
                ' Exento and EX21, and Gravado and EXEN are not touched on this path.
                If .Item("21").Capturado = True AndAlso gPARAMS02.TipoPrimaVacacional <> "P" AndAlso gPARAMS02.TipoPrimaVacacional <> "C" Then
                    ' Example: Cap1 = 6, SueldoDiario = 400 and f_pvaca = 25 give 600, with no
                    ' exemption ceiling applied on this path.
                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100.0#)
                    .Item("21").Exento = .Item("21").Total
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
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 21 as a percentage of vacation pay and splits it against a yearly exemption
    ''' ceiling. The ceiling is tracked through EX21 in the annual collection when one is passed.
    ''' PGR1 receives only the taxable excess, and only in the branches that add it. EXEN receives
    ''' EX21.Total at the end.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The ceiling is 15 times the value GetSalarioMinimo_ returns for this worker and
                ' period.
                Dim Limite As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' Capture order: Cap1 as days at the f_pvaca percentage, Cap2 as a fixed amount,
                ' Cap3 as a percentage of the 20 and 20A totals, otherwise zero.
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0.0# Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100.0#)
                    ElseIf .Item("21").Cap2 <> 0.0# Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0.0# Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100.0#)
                    Else
                        .Item("21").Total = 0.0#
                    End If
                Else
                    ' Example: 20 Total 2400, 20A Total 0 and f_pvaca 25 give 600, and Cap1
                    ' records the summed days of both concepts.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100.0#)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If
                Dim vlr_exento As Double
                ' The remaining exemption is the full ceiling in the first period of the year,
                ' otherwise the ceiling minus what EX21 accumulated for the year. Example: a
                ' ceiling of 1500 with 1000 accumulated leaves 500.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            vlr_exento = Limite
                        Else
                            ' When both values print identically, the remainder is taken as
                            ' exactly zero instead of being subtracted.
                            If Limite.ToString = .AcumuladoAnual.ToString Then
                                vlr_exento = 0.0#
                            Else
                                vlr_exento = Limite - .AcumuladoAnual
                            End If
                        End If
                    End With
                    ' A ceiling already exceeded is clamped to zero, which leads to the 0.01
                    ' branch below.
                    If vlr_exento < 0.0# Then vlr_exento = 0.0#
                    ' When the remaining exemption covers the whole amount, all of it is exempt,
                    ' Gravado is zero and nothing goes to PGR1.
                    If vlr_exento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf vlr_exento > 0.0# Then
                        .Item("EX21").Total = vlr_exento
                        .Item("PGR1").Total += .Item("21").Total - vlr_exento
                        .Item("21").Exento = vlr_exento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' With no exemption left, EX21 and Exento are still set to 0.01 and
                        ' Gravado takes the rest of Total.
                        .Item("EX21").Total = 0.01
                        .Item("21").Exento = 0.01
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data the ceiling applies to this amount alone. A zero or
                    ' negative Total takes the Else branch and is recorded as exempt unchanged.
                    If Limite < .Item("21").Total And .Item("21").Total > 0.0# Then
                        .Item("EX21").Total = Limite
                        .Item("PGR1").Total += .Item("21").Total - Limite
                        .Item("21").Exento = Limite
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Adds to EXEN on every path, including the 0.01 minimum.
                .Item("EXEN").Total += .Item("EX21").Total
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the vacation premium once a year, in the window that contains the worker's anniversary
    ''' within the exercise year, using f_vaca days and the f_pvaca percentage.
    ''' gPARAMS02.Frecuencia_PrimaVac decides the window and whether it is checked at all. When the
    ''' anniversary falls outside the window, concept 21 is not recomputed, yet EX21.Total, whatever
    ''' it holds, is still added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim dias_vac As Integer = 0
                Dim i_pvaca As Integer = 0
                Dim vlr_exento As Double
                Dim Limite As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' FechaIngreso is the base date unless it equals CDate("00:00:00"), the unset Date
                ' value, in which case FechaAlta is used.
                Dim fecha As Date = IIf(mTRABAJADOR.FechaIngreso = CDate("00:00:00"), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dim fecha_aniv As String
                Dim fecha_ini As Date
                Dim fecha_fin As Date
                Dim ejecuta_aniv As Boolean = False
                ' A 29 February base date in a non-leap exercise moves to 28 February, so the
                ' anniversary text below still parses as a date.
                If mPERIODO.IsBisiesto = False And fecha.Day.ToString = "29" And fecha.Month.ToString = "2" Then
                    fecha = fecha.AddDays(-1)
                End If
                ' The anniversary is built as day/month/year text and later read with CDate, so
                ' parsing assumes a day-first culture; the window dates built from text below rely
                ' on the same assumption.
                fecha_aniv = fecha.Day.ToString & "/" & fecha.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim
                ' "PA": the window is the period itself, checked in every period.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    fecha_ini = mPERIODO.FechaInicial
                    fecha_fin = mPERIODO.FechaFinal
                    ejecuta_aniv = True
                End If
                ' "IM" and "FM": the window is the whole accumulation month from day 1 to
                ' Dias_Mes, checked only in the period flagged as the month's first (IM) or last
                ' (FM). Any other frequency leaves ejecuta_aniv False, and nothing is paid.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    fecha_ini = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    fecha_fin = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        ejecuta_aniv = True
                    End If
                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        ejecuta_aniv = True
                    End If
                End If
                dias_vac = mTRABAJADOR.f_vaca
                i_pvaca = mTRABAJADOR.f_pvaca
                ' The base date must be earlier than the window start, and the anniversary must
                ' lie within the window, both ends inclusive.
                If ejecuta_aniv And fecha < fecha_ini And fecha_ini <= CDate(fecha_aniv) And fecha_fin >= CDate(fecha_aniv) Then
                    Dim años As Double = Decimal.Truncate(DateDiff(DateInterval.Day, fecha, mPERIODO.FechaInicial.AddMonths(-2)) / 365.0#)
                    ' Example: base 15/3/2018, exercise 2024 and window 11/3/2024 to 17/3/2024
                    ' qualify; 12 days, SueldoDiario 500 and 25 percent give 1500.
                    .Item("21").Total = dias_vac * mTRABAJADOR.SueldoDiario * (i_pvaca / 100.0#)
                    .Item("21").Cap1 = dias_vac 'dias_vac
                    ' Uses the same remaining-exemption rule as the proportional method, but here
                    ' the partial branch does not add the taxable excess to PGR1; only the branch
                    ' without annual data does.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        With mCONCEPTOSANUALES.Item("EX21")
                            If mPERIODO.IsAnioInicio Then
                                vlr_exento = Limite
                            Else
                                If Limite.ToString.Trim = .AcumuladoAnual.ToString.Trim Then
                                    vlr_exento = 0.0#
                                Else
                                    vlr_exento = Limite - .AcumuladoAnual
                                End If
                            End If
                        End With
                        If vlr_exento < 0.0# Then vlr_exento = 0.0#
                        If vlr_exento > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf vlr_exento > 0.0# Then
                            .Item("EX21").Total = vlr_exento
                            .Item("21").Exento = vlr_exento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf vlr_exento = 0.0# Then
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        ' Without annual data the ceiling applies to this amount alone, and the
                        ' excess is added to PGR1.
                        If Limite < .Item("21").Total And .Item("21").Total > 0.0# Then
                            .Item("EX21").Total = Limite
                            .Item("PGR1").Total += .Item("21").Total - Limite
                            .Item("21").Exento = Limite
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Builds concept 21 from capture alone: Cap1 days at a Cap2 percentage when both are set,
    ''' otherwise Cap3 as a fixed amount. With no capture or no usable fields, Total keeps its prior
    ''' value and still goes through the exemption split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Limite As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0.0# AndAlso .Item("21").Cap2 <> 0.0# Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100.0#)
                    ElseIf .Item("21").Cap3 <> 0.0# Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                Dim vlr_exento As Double
                ' The remaining exemption here has no textual equality check and no 0.01 minimum:
                ' it is the ceiling minus the accumulated amount, clamped at zero.
                If Not mCONCEPTOSANUALES Is Nothing Then
                    With mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            vlr_exento = Limite
                        Else
                            vlr_exento = Limite - .AcumuladoAnual
                        End If
                    End With
                    If vlr_exento < 0.0# Then vlr_exento = 0.0#
                    ' The Else branch covers both the partial case and zero remaining. Example:
                    ' Total 800 with 300 remaining gives Exento 300 and Gravado 500, and PGR1
                    ' rises by 500; with nothing remaining, EX21 is 0 and all 800 go to PGR1.
                    If vlr_exento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = vlr_exento
                        .Item("PGR1").Total += .Item("21").Total - vlr_exento
                        .Item("21").Exento = vlr_exento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data the ceiling applies to this amount alone, and the excess
                    ' is added to PGR1.
                    If Limite < .Item("21").Total And .Item("21").Total > 0.0# Then
                        .Item("EX21").Total = Limite
                        .Item("PGR1").Total += .Item("21").Total - Limite
                        .Item("21").Exento = Limite
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' Adds to EXEN on every path, including when concept 21 was not recomputed.
                .Item("EXEN").Total += .Item("EX21").Total
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount; when all are zero, Total keeps
    ''' its prior value. The amount is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0.0# Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0.0#
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is a fixed amount, and Cap2 is a 30-day amount prorated by DNOM.Total days: Cap2 = 3000
    ''' with DNOM 15 gives 1500. With both zero, Total keeps its prior value. The amount is fully
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0.0# Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0.0# Then
                    .Item("23").Total = (.Item("23").Cap2 / 30.0#) * .Item("DNOM").Total
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0.0#
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule for concept 24: a fixed amount, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0.0# Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0.0# Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0.0# Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0.0#
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero rule for concept 25: a fixed amount, fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0.0# Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0.0# Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0.0# Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0.0#
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured run adds nothing to PGR1 instead of reusing
    ''' an earlier amount. The captured Cap1 is the amount, fully taxed.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27").Total = 0.0#
                If .Item("27").Capturado Then
                    .Item("27").Total = .Item("27").Cap1
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0.0#
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as concept 27 for 27B: reset to zero, then the captured Cap1 is the amount, fully
    ''' taxed and added to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27B").Total = 0.0#
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0.0#
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With 'conceptos
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
