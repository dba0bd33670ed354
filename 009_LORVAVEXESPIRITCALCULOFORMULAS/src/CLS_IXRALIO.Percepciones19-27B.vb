' Computes a group of payroll earnings for one worker and period: Sunday premium, vacation pay,
' the vacation premium and several captured bonuses. Each method writes Total, Exento and Gravado
' on entries of the shared CLS_COLLECTION_CONCEPTOS, keyed by concept code, and reads rates and
' ceilings from gPARAMS02. Most methods add their total to the running PGR1 entry, and two
' vacation-premium methods add to EXEN, so each should run once per worker and period. The order
' of calls matters: the proportional vacation premium reads the totals of 20 and 20A, and concepts
' 20 and 20A share day counts through the DVAC entry.
Imports Espirit_INVERT
Imports System.Windows.Forms
Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sunday premium: days × daily wage × the PrimaDominical factor, exempt up to one daily UMA or
    ''' minimum wage per day. Example: Cap1 = 2, SueldoDiario = 300, factor 0.25 gives Total 150;
    ''' with a daily figure of 50 the exempt cap is 100, so Exento 100 and Gravado 50.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Leaves early when nothing was entered. A concept flagged Capturado with both
                    ' day fields at zero passes this test but matches no branch below, so its
                    ' totals keep their earlier values.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then Exit Function
                    Dim SMGDF As Double

                    ' Cap2 takes priority over Cap1 and skips the exclusion lists and the rest-day
                    ' check that the Cap1 path applies.
                    If .Item("19").Cap2 <> 0 Then

                        .Item("19").Total = (.Item("19").Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                        ' Exento_UMA picks which daily figure caps the exemption. The matching
                        ' EX19 entry always receives the same exempt amount as 19.Exento.
                        SMGDF = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (SMGDF * .Item("19").Cap2) Then
                            .Item("EX19").Total = SMGDF * .Item("19").Cap2
                            .Item("19").Exento = (SMGDF * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    ElseIf .Item("19").Cap1 <> 0 Then

                        ' Each exclusion list is searched for the code wrapped in commas, so "1"
                        ' cannot match inside ",12,". An entry is found only if the stored list
                        ' also has a comma before and after it. A match clears Capturado and
                        ' leaves before any total is computed.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, ("," & mTRABAJADOR.TipoTrabajador.Trim & ","), CompareMethod.Binary) Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, ("," & mTRABAJADOR.ClaveDepartamento.Trim & ","), CompareMethod.Binary) Then .Item("19").Capturado = False : Exit Function
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, ("," & mTRABAJADOR.ClavePuesto.Trim & ","), CompareMethod.Binary) Then .Item("19").Capturado = False : Exit Function
                        ' Workers whose first or second rest day is Sunday get no premium through
                        ' the Cap1 path.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then .Item("19").Capturado = False : Exit Function

                        .Item("19").Total = (.Item("19").Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                        SMGDF = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (SMGDF * .Item("19").Cap1) Then
                            .Item("EX19").Total = SMGDF * .Item("19").Cap1
                            .Item("19").Exento = (SMGDF * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            ' On any exception the method name and message are shown and the function returns
            ' Nothing. Values already written to the concepts stay in place; the other methods
            ' below handle errors the same way.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay: days × daily wage, with the days taken from the first nonzero of Cap1, Cap2 or
    ''' Cap3, or else from DVAC.Total. It is fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Passes the captured days to DVAC so later concepts see the same day
                        ' count.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                        ' Stores the days taken from DVAC into Cap1. The proportional premium adds
                        ' 20.Cap1 and 20A.Cap1 to get its own day count.
                        .Item("20").Cap1 = .Item("DVAC").Total
                    End If
                    ' Runs even when no branch above matched, in which case the Total left from
                    ' before is added to PGR1 again.
                    .Item("PGR1").Total += .Item("20").Total

                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pay for vacation days not taken. When captured, it uses Cap1 days, and a Cap1 of zero forces
    ''' both Total and DVAC.Cap1 to zero. When not captured, it pays DVAC.Total days. Both this
    ''' method and p_20 write DVAC.Cap1, so whichever runs later sets the final value.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Entry point for concept 21. The captured case is computed here; otherwise
    ''' gPARAMS02.TipoPrimaVacacional is matched exactly, with case and surrounding spaces
    ''' mattering, against P, A or C to choose a method.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A captured premium bypasses the configured mode: days × daily wage × f_pvaca
                    ' percent, exempt up to the 15-day ceiling the other paths use. A
                    ' TipoPrimaVacacional other than P, A or C computes nothing.
                    If .Item("21").Capturado = True Then
                        ' Example: Cap1 = 6, SueldoDiario = 400, f_pvaca = 25 gives 6 × 400 × 0.25
                        ' = 600.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        Dim mTOPE21 As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' Outside the first period of the year, exemption already used this year
                        ' (the annual EX21 accumulation) reduces the remaining ceiling.
                        If Not mCONCEPTOSANUALES Is Nothing AndAlso Not mPERIODO.IsAnioInicio Then mTOPE21 -= mCONCEPTOSANUALES.Item("EX21").AcumuladoAnual
                        If mTOPE21 < 0 Then mTOPE21 = 0
                        If .Item("21").Total > mTOPE21 Then
                            .Item("21").Exento = mTOPE21
                        Else
                            .Item("21").Exento = .Item("21").Total
                        End If
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        .Item("EX21").Total = .Item("21").Exento
                    Else
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                        End If
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Proportional premium. When captured, Cap1 is days at the worker's f_pvaca percent, Cap2 is a
    ''' fixed amount and Cap3 is a percent of vacation pay. When not captured, f_pvaca percent
    ''' applies to the sum of the 20 and 20A totals, so p_20 and p_20A must already have run this
    ''' period. This method adds nothing to PGR1 or EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim EX21 As CLS_CONCEPTO
                    Dim PrimaVacacionalExenta As Double
                    ' Here SMGDF holds the whole ceiling, 15 times the daily UMA or minimum wage,
                    ' and not a daily figure.
                    Dim SMGDF As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ElseIf .Item("21").Cap3 <> 0 Then
                            ' Example: Cap3 = 25 with 20.Total 2400 and 20A.Total 0 gives 600.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                        Else
                            .Item("21").Total = 0
                        End If
                    Else
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                        ' Records the combined vacation days as the premium's day count.
                        .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                    End If

                    ' With the annual collection, the exemption left is the ceiling minus the EX21
                    ' amount accumulated this year, and the first period of the year starts from
                    ' the full ceiling.
                    If Not mCONCEPTOSANUALES Is Nothing Then
                        EX21 = mCONCEPTOSANUALES.Item("EX21")

                        If mPERIODO.IsAnioInicio Then
                            PrimaVacacionalExenta = SMGDF
                        Else
                            ' The two amounts are compared as text, so the ceiling counts as used
                            ' up only when both print the same.
                            If SMGDF.ToString = EX21.AcumuladoAnual.ToString Then
                                PrimaVacacionalExenta = 0
                            Else
                                PrimaVacacionalExenta = SMGDF - EX21.AcumuladoAnual
                            End If
                        End If
                        If PrimaVacacionalExenta < 0 Then PrimaVacacionalExenta = 0

                        ' Example: ceiling 1500 and 1200 already accumulated leave 300; a Total of
                        ' 600 gives Exento 300 and Gravado 300, and a Total of 200 is exempt in
                        ' full.
                        If PrimaVacacionalExenta > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf PrimaVacacionalExenta > 0 Then
                            .Item("EX21").Total = PrimaVacacionalExenta
                            .Item("21").Exento = PrimaVacacionalExenta
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            ' When no exemption is left, 0.01 is still recorded as exempt and the
                            ' rest is taxed.
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If


                    Else
                        ' Without annual data the ceiling is applied to this period's amount
                        ' alone.
                        If .Item("21").Total > SMGDF Then
                            .Item("EX21").Total = SMGDF
                            .Item("21").Exento = SMGDF
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary premium: pays f_vaca days × daily wage × f_pvaca percent only when the worker's
    ''' anniversary this year falls inside the eligible date window. The exempt part is then added
    ''' to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim i As Integer = 0
        Dim m As Integer = 0
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim PrimaVacacionalExenta As Double
                    Dim EX21 As CLS_CONCEPTO
                    Dim SMGDF As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' A FechaIngreso equal to the DateTime default is treated as missing, and
                    ' FechaAlta is used instead.
                    Dim Fecha As DateTime = IIf(mTRABAJADOR.FechaIngreso = #1/1/0001#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    Dim x1 As String
                    Dim FI As DateTime
                    Dim FF As DateTime
                    Dim IsFreM As Boolean = False

                    ' A 29 February start date moves to the 28th when the period's year is not a
                    ' leap year, so the anniversary date built below can be parsed.
                    If (mPERIODO.IsBisiesto = False And Fecha.Day.ToString = "29" And Fecha.Month.ToString = "2") Then
                        Fecha = Fecha.AddDays(-1)

                    End If

                    ' Builds the anniversary in the period's fiscal year as day/month/year text.
                    ' CDate parses it with the current culture, so the culture must read dates
                    ' with the day first.
                    x1 = Fecha.Day.ToString & "/" & Fecha.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                    ' PA makes the period itself the window and is always eligible. IM and FM use
                    ' the whole accumulation month, eligible only in its first (IM) or last (FM)
                    ' period. Any other setting computes no premium.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        FI = mPERIODO.FechaInicial
                        FF = mPERIODO.FechaFinal
                        IsFreM = True
                    End If

                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        FI = CDate("1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)
                        ' Dias_Mes supplies the last day of the accumulation month.
                        FF = CDate(mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio)

                        If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                            IsFreM = True
                        End If
                        If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            IsFreM = True
                        End If
                    End If
                    i = mTRABAJADOR.f_vaca
                    m = mTRABAJADOR.f_pvaca

                    ' Requires the start date to come before the window and the anniversary to
                    ' fall inside it. Example: start 15/3/2018, PA period 11/3/2024 to 17/3/2024
                    ' pays; the period from 18/3 does not.
                    If IsFreM = True And Fecha < FI And FI <= CDate(x1) And FF >= CDate(x1) Then
                        Dim Aniversario As Double = Decimal.Truncate(DateDiff(DateInterval.Day, Fecha, mPERIODO.FechaInicial.AddMonths(-2)) / 365)

                        .Item("21").Total = i * mTRABAJADOR.SueldoDiario * (m / 100)
                        ' Cap1 records the vacation days the premium was based on.
                        .Item("21").Cap1 = i

                        If Not mCONCEPTOSANUALES Is Nothing Then
                            EX21 = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                PrimaVacacionalExenta = SMGDF
                            Else
                                If SMGDF.ToString.Trim = EX21.AcumuladoAnual.ToString.Trim Then
                                    PrimaVacacionalExenta = 0
                                Else
                                    PrimaVacacionalExenta = SMGDF - EX21.AcumuladoAnual
                                End If
                            End If
                            If PrimaVacacionalExenta < 0 Then PrimaVacacionalExenta = 0

                            If PrimaVacacionalExenta > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf PrimaVacacionalExenta > 0 Then
                                .Item("EX21").Total = PrimaVacacionalExenta
                                .Item("21").Exento = PrimaVacacionalExenta
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf PrimaVacacionalExenta = 0 Then
                                .Item("EX21").Total = 0.01
                                .Item("21").Exento = 0.01
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else
                            If .Item("21").Total > SMGDF Then
                                .Item("EX21").Total = SMGDF
                                .Item("21").Exento = SMGDF
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If

                    ' Runs whether or not the anniversary matched; in that case EX21.Total keeps
                    ' whatever value it already had.
                    .Item("EXEN").Total += .Item("EX21").Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured-premium mode. Cap1 days × daily wage × Cap2 percent needs both fields nonzero;
    ''' otherwise Cap3 is a fixed amount. When not captured, or when neither pair applies, the Total
    ''' already on 21 is kept.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim EX21 As CLS_CONCEPTO
                    Dim PrimaVacacionalExenta As Double
                    Dim SMGDF As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    If .Item("21").Capturado = True Then
                        If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = .Item("21").Cap3
                        End If
                    End If

                    If Not mCONCEPTOSANUALES Is Nothing Then
                        EX21 = mCONCEPTOSANUALES.Item("EX21")

                        If mPERIODO.IsAnioInicio Then
                            PrimaVacacionalExenta = SMGDF
                        Else
                            ' Unlike the other modes, the accumulated EX21 is subtracted directly,
                            ' with no text comparison, and then the result is clamped at zero.
                            PrimaVacacionalExenta = SMGDF - EX21.AcumuladoAnual
                        End If
                        If PrimaVacacionalExenta < 0 Then PrimaVacacionalExenta = 0


                        If PrimaVacacionalExenta > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf PrimaVacacionalExenta > 0 Then
                            .Item("EX21").Total = PrimaVacacionalExenta
                            .Item("21").Exento = PrimaVacacionalExenta
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else
                        If .Item("21").Total > SMGDF Then
                            .Item("EX21").Total = SMGDF
                            ' Only this no-annual-data branch adds the amount above the ceiling to
                            ' PGR1; the other branches leave PGR1 unchanged.
                            .Item("PGR1").Total += .Item("21").Total - SMGDF
                            .Item("21").Exento = SMGDF
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If

                    ' The exempt amount always goes into the EXEN running total.
                    .Item("EXEN").Total += .Item("EX21").Total
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity bonus: the first nonzero of Cap1, Cap2 and Cap3 is the amount, fully taxable.
    ''' With all three at zero, the previous Total is kept and added again.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Resets the Total first so that a non-matching case yields zero. A captured Cap1 amount wins;
    ''' otherwise, in the last period of the month, workers with category S receive
    ''' SeguroVidaSindicato.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("23").Total = 0
                If .Item("23").Capturado = True Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf mPERIODO.IsMesFin = True Then
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then .Item("23").Total = gPARAMS02.SeguroVidaSindicato
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as p_22: the first nonzero captured field becomes the fully taxable amount added
    ''' to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero rule as p_22, with no exemption and the Total added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If

                .Item("PGR1").Total += .Item("25").Total
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' The amount is zero unless the concept was captured, in which case Cap1 is paid in full as
    ''' taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("27").Total = 0
                If .Item("27").Capturado = True Then
                    .Item("27").Total = .Item("27").Cap1
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Follows the same captured-only rule as p_27, writing to the separate 27B entry.
    ''' </summary>
    Public Function p_27B_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                .Item("27B").Total = 0
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

End Class
