' Computes payroll perceptions for concept keys 21 through 32B. Each method reads the worker, the
' period and a shared concept collection, and writes its results back into that collection instead
' of returning them. Most concepts take their total from the captured values Cap1, Cap2 or Cap3
' and split it into Exento and Gravado, with Gravado kept equal to Total minus Exento. The taxable
' part is added to the running aggregates PGR1, PGR2 or PGR3, and the exempt part goes to
' EX-prefixed concepts and, for concept 21, to EXEN. Exemption caps come from the global gPARAMS02
' as 15 or 30 times the daily UMA or minimum wage, reduced where an annual collection shows what
' was already exempted this year. The aggregates are only ever incremented here, so running a
' method twice for the same worker and period counts its amount twice.
Imports System.Windows.Forms
Partial Public Class CLS_SELTERA
    Implements I_FORMULARIO


#Region "PRESTACIONES"
    ''' <summary>
    ''' Vacation premium paid on the work anniversary. The anniversary is the day and month of the
    ''' seniority date placed in the period's fiscal year. The premium is paid only when that date
    ''' falls inside the payment window chosen by gPARAMS02.Frecuencia_PrimaVac. Vacation days and
    ''' premium percentage come from dbTIPOSINTEGRACION, matched by worker type and years of
    ''' service. The exempt part is capped at 15 daily UMA or minimum wages, less any amount already
    ''' exempted this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                       , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nTRABAJADOR As CLS_TRABAJADORc
        Dim nPERIODO As CLS_PERIODO
        Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim concepto01 As CLS_CONCEPTO
        Dim rTipoIntegracion() As DataRow
        Dim FechaAntiguedad As Date
        Dim CalcAntiguedad As Double
        Dim nDias As Integer = 0
        Dim nPorcentaje As Integer = 0
        Dim ocal As Double
        Dim UMA2 As Double
        Dim anioieni As String
        Dim FechaInicioPeriodo As Date, FechaFinPeriodo As Date
        Dim bDatosCapturados As Boolean = False
        Try
            TrabCONCEPTOS = mCONCEPTOS
            nTRABAJADOR = mTRABAJADOR
            nPERIODO = mPERIODO
            aCONCEPTOS = mCONCEPTOSANUALES

            ' Exento_UMA on concept 21 picks which base the 15-day cap uses; for example, a daily
            ' base of 100 gives a cap of 1500.
            UMA2 = IIf(TrabCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' A FechaIngreso equal to midnight of the default date counts as not captured, so the
            ' registration date FechaAlta is used as the seniority start instead.
            FechaAntiguedad = CDate(IIf(nTRABAJADOR.FechaIngreso = #12:00:00 AM#, nTRABAJADOR.FechaAlta, nTRABAJADOR.FechaIngreso))

            ' In a non-leap fiscal year a 29 February seniority date is moved to 28 February, so
            ' the anniversary string built next names a real date and CDate can parse it.
            If nPERIODO.IsBisiesto = False And _
                FechaAntiguedad.Day.ToString = "29" And FechaAntiguedad.Month.ToString = "2" Then
                FechaAntiguedad = FechaAntiguedad.AddDays(-1)
            End If


            ' The anniversary is built as day/month/year text; CDate below parses it with the
            ' current culture, so it is read as intended only where dates are written day first.
            anioieni = FechaAntiguedad.Day.ToString & "/" & FechaAntiguedad.Month.ToString & "/" & nPERIODO.Ejercicio.ToString.Trim

            ' "PA" makes the window the payroll period itself, and the premium is eligible in
            ' every period.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaInicioPeriodo = nPERIODO.FechaInicial
                FechaFinPeriodo = nPERIODO.FechaFinal
                bDatosCapturados = True
            End If
            ' "IM" and "FM" make the window the whole accumulation month, from day 1 to Dias_Mes.
            ' The premium is then paid only in the month's first period (IM) or last period (FM).
            ' Any other frequency leaves bDatosCapturados False, so nothing is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                FechaInicioPeriodo = CDate("1/" & nPERIODO.MesAcumula & "/" & nPERIODO.Ejercicio)
                FechaFinPeriodo = CDate(nPERIODO.Dias_Mes & "/" & nPERIODO.MesAcumula & "/" & nPERIODO.Ejercicio)
                If nPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    bDatosCapturados = True
                End If
                If nPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    bDatosCapturados = True
                End If
            End If

            'PRIMA VACACIONAL
            If bDatosCapturados = True And
                FechaAntiguedad < FechaInicioPeriodo And
                FechaInicioPeriodo <= CDate(anioieni) And FechaFinPeriodo >= CDate(anioieni) Then

                ' Reached only when the window is active, the seniority date is before the window
                ' start, and the anniversary lies inside the window. Years of service are measured
                ' up to two months before the period start, truncated, plus one. Example:
                ' seniority 15/3/2018 with a period starting 1/3/2024 gives 2118 days to 1/1/2024,
                ' and 2118/365 = 5.80, which truncates to 5 and becomes 6, the years completed on
                ' the 2024 anniversary.
                CalcAntiguedad = DateDiff(DateInterval.Day, FechaAntiguedad, nPERIODO.FechaInicial.AddMonths(-2)) / 365
                CalcAntiguedad = Decimal.Truncate(CalcAntiguedad)
                CalcAntiguedad = CalcAntiguedad + 1

                ' The year count is concatenated into the filter as text, for example '6', so it
                ' must match the antiguedad column's stored form. With no matching row, nDias and
                ' nPorcentaje stay 0 and the premium total becomes 0.
                rTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CalcAntiguedad & "'")
                If rTipoIntegracion.Length > 0 Then
                    nDias = rTipoIntegracion(0).Item("dias_vacaciones")
                    nPorcentaje = rTipoIntegracion(0).Item("porcentaje_prima")
                End If

                ' Premium equals days × daily salary × percentage; for example 12 days × 500 × 25%
                ' = 1500. Cap1 keeps the day count that was used.
                TrabCONCEPTOS.Item("21").Total = nDias * nTRABAJADOR.SueldoDiario * (nPorcentaje / 100)
                TrabCONCEPTOS.Item("21").Cap1 = nDias

                ' With an annual collection, the remaining exemption is the cap minus what EX21
                ' has already accumulated this year. In the first period of the year the full cap
                ' is available.
                If Not aCONCEPTOS Is Nothing Then
                    concepto01 = aCONCEPTOS.Item("EX21")
                    If nPERIODO.IsAnioInicio Then
                        ocal = UMA2
                    Else
                        ' Identical text forms of the cap and the accumulated amount are treated
                        ' as no exemption left.
                        If UMA2.ToString.Trim = concepto01.AcumuladoAnual.ToString.Trim Then
                            ocal = 0
                        Else
                            ocal = UMA2 - concepto01.AcumuladoAnual
                        End If
                    End If
                    ' Once accumulated exemptions pass the cap, the remaining exemption is clamped
                    ' to zero instead of going negative.
                    If ocal < 0 Then ocal = 0
                    ' When the remaining exemption exceeds the premium, the whole premium is
                    ' exempt and Gravado becomes 0.
                    If ocal > TrabCONCEPTOS.Item("21").Total Then
                        TrabCONCEPTOS.Item("EX21").Total = TrabCONCEPTOS.Item("21").Total
                        TrabCONCEPTOS.Item("21").Exento = TrabCONCEPTOS.Item("21").Total
                        TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                    Else
                        ' Partial exemption: for example, a cap of 1500 with 1000 already exempted
                        ' leaves 500, so a premium of 1500 splits into 500 exempt and 1000
                        ' taxable.
                        If ocal > 0 Then
                            TrabCONCEPTOS.Item("EX21").Total = ocal
                            TrabCONCEPTOS.Item("21").Exento = ocal
                            TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                        Else
                            'Exento 0
                            If ocal = 0 Then
                                ' With no exemption left, EX21 is zeroed and the whole premium is
                                ' taxable.
                                TrabCONCEPTOS.Item("EX21").Total = 0
                                TrabCONCEPTOS.Item("21").Exento = 0
                                TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                            End If
                        End If
                    End If
                Else
                    'mientras hay saldos
                    If UMA2 < TrabCONCEPTOS.Item("21").Total And TrabCONCEPTOS.Item("21").Total > 0 Then
                        ' Without annual data the cap applies to this payment alone. For example,
                        ' a cap of 1500 and a premium of 2000 give EX21 1500, Gravado 500, and add
                        ' 500 to PGR1.
                        TrabCONCEPTOS.Item("EX21").Total = UMA2
                        TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + (TrabCONCEPTOS.Item("21").Total - UMA2)
                        TrabCONCEPTOS.Item("21").Exento = UMA2
                        TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                    Else
                        ' A premium at or below the cap, zero included, is entirely exempt.
                        TrabCONCEPTOS.Item("EX21").Total = TrabCONCEPTOS.Item("21").Total
                        TrabCONCEPTOS.Item("21").Exento = TrabCONCEPTOS.Item("21").Total
                        TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                    End If
                    'mientras hay saldos

                End If

            End If


            ' EXEN receives whatever EX21 holds. This runs even when no premium was computed in
            ' this period.
            TrabCONCEPTOS.Item("EXEN").Total = TrabCONCEPTOS.Item("EXEN").Total + TrabCONCEPTOS.Item("EX21").Total

        Catch ex As Exception
            ' Exceptions are reported in a message box and swallowed; fields already updated
            ' before the failure keep their new values.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation premium from captured values, independent of the anniversary. The exempt and
    ''' taxable split follows the same cap rules as the anniversary version. In the annual branch,
    ''' however, the taxable remainder is always added to PGR1.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nTRABAJADOR As CLS_TRABAJADORc
        Dim nPERIODO As CLS_PERIODO
        Dim aCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim concepto01 As CLS_CONCEPTO
        Dim ocal As Double
        Dim UMA2 As Double

        Try
            TrabCONCEPTOS = mCONCEPTOS
            nTRABAJADOR = mTRABAJADOR
            nPERIODO = mPERIODO
            aCONCEPTOS = mCONCEPTOSANUALES

            ' Same 15-day cap base as the anniversary version, chosen by Exento_UMA.
            UMA2 = IIf(TrabCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' When concept 21 is not marked as captured, its existing Total is kept and only the
            ' split below is recalculated.
            If TrabCONCEPTOS.Item("21").Capturado Then
                If TrabCONCEPTOS.Item("21").Cap1 <> 0 AndAlso TrabCONCEPTOS.Item("21").Cap2 <> 0 Then
                    ' Captured days (Cap1) × daily salary × captured percentage (Cap2). Cap2 is
                    ' then overwritten with its fraction, for example 25 becomes 0.25, so a later
                    ' call on the same concept starts from the reduced value.
                    TrabCONCEPTOS.Item("21").Total = (TrabCONCEPTOS.Item("21").Cap1 * nTRABAJADOR.SueldoDiario) * (TrabCONCEPTOS.Item("21").Cap2 / 100)
                    TrabCONCEPTOS.Item("21").Cap2 = TrabCONCEPTOS.Item("21").Cap2 / 100
                ElseIf Not TrabCONCEPTOS.Item("21").Cap3 = 0 Or TrabCONCEPTOS.Item("21").Cap3 = 0 Then
                    TrabCONCEPTOS.Item("21").Total = TrabCONCEPTOS.Item("21").Cap3
                End If
            End If

            If Not aCONCEPTOS Is Nothing Then
                concepto01 = aCONCEPTOS.Item("EX21")
                If nPERIODO.IsAnioInicio Then
                    ocal = UMA2
                Else
                    ' The remaining annual exemption is computed by plain subtraction here, with
                    ' no text comparison first.
                    ocal = UMA2 - concepto01.AcumuladoAnual
                End If
                If ocal < 0 Then ocal = 0
                ' When the remaining exemption covers the whole premium, all of it is exempt and
                ' nothing is added to PGR1.
                If ocal > TrabCONCEPTOS.Item("21").Total Then
                    TrabCONCEPTOS.Item("EX21").Total = TrabCONCEPTOS.Item("21").Total
                    TrabCONCEPTOS.Item("21").Exento = TrabCONCEPTOS.Item("21").Total
                    TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                Else
                    'gravado
                    TrabCONCEPTOS.Item("EX21").Total = ocal
                    ' Otherwise the excess over the remaining exemption goes to PGR1. For example,
                    ' with 0 left, a premium of 800 adds all 800 to PGR1.
                    TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + (TrabCONCEPTOS.Item("21").Total - ocal)
                    TrabCONCEPTOS.Item("21").Exento = ocal
                    TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                    'gravado
                End If
            Else
                'mientras hay saldos
                If UMA2 < TrabCONCEPTOS.Item("21").Total And TrabCONCEPTOS.Item("21").Total > 0 Then
                    ' Same per-payment cap as in the anniversary version when no annual data is
                    ' given.
                    TrabCONCEPTOS.Item("EX21").Total = UMA2
                    TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + (TrabCONCEPTOS.Item("21").Total - UMA2)
                    TrabCONCEPTOS.Item("21").Exento = UMA2
                    TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                Else
                    TrabCONCEPTOS.Item("EX21").Total = TrabCONCEPTOS.Item("21").Total
                    TrabCONCEPTOS.Item("21").Exento = TrabCONCEPTOS.Item("21").Total
                    TrabCONCEPTOS.Item("21").Gravado = TrabCONCEPTOS.Item("21").Total - TrabCONCEPTOS.Item("21").Exento
                End If
                'mientras hay saldos

            End If


            ' The exempt part of concept 21 is added to the EXEN aggregate.
            TrabCONCEPTOS.Item("EXEN").Total = TrabCONCEPTOS.Item("EXEN").Total + TrabCONCEPTOS.Item("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Additional vacation premium that is fully taxable. The total is either days × salary ×
    ''' percentage, or a fixed Cap3 amount. When neither path applies, the previous Total is kept
    ''' and still added to PGR1.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim nTRABAJADOR As CLS_TRABAJADORc

        Try
            TrabCONCEPTOS = mCONCEPTOS
            nTRABAJADOR = mTRABAJADOR

            If TrabCONCEPTOS.Item("21A").Capturado Then
                If TrabCONCEPTOS.Item("21A").Cap1 <> 0 AndAlso TrabCONCEPTOS.Item("21A").Cap2 <> 0 Then
                    TrabCONCEPTOS.Item("21A").Total = (TrabCONCEPTOS.Item("21A").Cap1 * nTRABAJADOR.SueldoDiario) * (TrabCONCEPTOS.Item("21A").Cap2 / 100)
                ElseIf Not TrabCONCEPTOS.Item("21A").Cap3 = 0 Then
                    TrabCONCEPTOS.Item("21A").Total = TrabCONCEPTOS.Item("21A").Cap3
                End If
            End If
            ' The whole amount goes to PGR1, because Exento is fixed at 0 just below.
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("21A").Total
            TrabCONCEPTOS.Item("21A").Exento = 0
            TrabCONCEPTOS.Item("21A").Gravado = TrabCONCEPTOS.Item("21A").Total - TrabCONCEPTOS.Item("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Productivity award. The first nonzero value of Cap1, Cap2 and Cap3, checked in that order,
    ''' becomes the total. If all three are zero, the prior Total stays. The full amount is taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                               , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("22").Cap1 <> 0 Then
                TrabCONCEPTOS.Item("22").Total = TrabCONCEPTOS.Item("22").Cap1
            ElseIf TrabCONCEPTOS.Item("22").Cap2 <> 0 Then
                TrabCONCEPTOS.Item("22").Total = TrabCONCEPTOS.Item("22").Cap2
            ElseIf TrabCONCEPTOS.Item("22").Cap3 <> 0 Then
                TrabCONCEPTOS.Item("22").Total = TrabCONCEPTOS.Item("22").Cap3
            End If
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("22").Total
            TrabCONCEPTOS.Item("22").Exento = 0
            TrabCONCEPTOS.Item("22").Gravado = TrabCONCEPTOS.Item("22").Total - TrabCONCEPTOS.Item("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Compensation as either a fixed Cap1 amount or a monthly Cap2 amount prorated by days. DVIG
    ''' and DVAC must already hold this period's totals before this runs.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("23").Cap1 <> 0 Then
                TrabCONCEPTOS.Item("23").Total = TrabCONCEPTOS.Item("23").Cap1
            ElseIf TrabCONCEPTOS.Item("23").Cap2 <> 0 Then
                ' Monthly amount over a 30-day month, times the DVIG and DVAC days. For example,
                ' 3000/30 × (14 + 1) = 1500.
                TrabCONCEPTOS.Item("23").Total = (TrabCONCEPTOS.Item("23").Cap2 / 30) * (TrabCONCEPTOS.Item("DVIG").Total + TrabCONCEPTOS.Item("DVAC").Total)
            End If
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("23").Total
            TrabCONCEPTOS.Item("23").Exento = 0
            TrabCONCEPTOS.Item("23").Gravado = TrabCONCEPTOS.Item("23").Total - TrabCONCEPTOS.Item("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Annual compensation. The total is Cap1, taken only when captured. It is fully taxable, but
    ''' nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_24_COMPENSACION_ANUAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("24").Capturado Then
                TrabCONCEPTOS.Item("24").Total = TrabCONCEPTOS.Item("24").Cap1
            End If
            TrabCONCEPTOS.Item("24").Exento = 0
            TrabCONCEPTOS.Item("24").Gravado = TrabCONCEPTOS.Item("24").Total - TrabCONCEPTOS.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_COMPENSACION_ANUAL : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Writes the same concept key "24" as p_24_COMPENSACION_ANUAL, so when both run, the values
    ''' from the later call remain. The first nonzero Cap value becomes the total, and the full
    ''' amount is added to PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("24").Cap1 <> 0 Then
                TrabCONCEPTOS.Item("24").Total = TrabCONCEPTOS.Item("24").Cap1
            ElseIf TrabCONCEPTOS.Item("24").Cap2 <> 0 Then
                TrabCONCEPTOS.Item("24").Total = TrabCONCEPTOS.Item("24").Cap2
            ElseIf TrabCONCEPTOS.Item("24").Cap3 <> 0 Then
                TrabCONCEPTOS.Item("24").Total = TrabCONCEPTOS.Item("24").Cap3
            End If
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("24").Total
            TrabCONCEPTOS.Item("24").Exento = 0
            TrabCONCEPTOS.Item("24").Gravado = TrabCONCEPTOS.Item("24").Total - TrabCONCEPTOS.Item("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero Cap rule on concept "24A", fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("24A").Cap1 <> 0 Then
                TrabCONCEPTOS.Item("24A").Total = TrabCONCEPTOS.Item("24A").Cap1
            ElseIf TrabCONCEPTOS.Item("24A").Cap2 <> 0 Then
                TrabCONCEPTOS.Item("24A").Total = TrabCONCEPTOS.Item("24A").Cap2
            ElseIf TrabCONCEPTOS.Item("24A").Cap3 <> 0 Then
                TrabCONCEPTOS.Item("24A").Total = TrabCONCEPTOS.Item("24A").Cap3
            End If
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("24A").Total
            TrabCONCEPTOS.Item("24A").Exento = 0
            TrabCONCEPTOS.Item("24A").Gravado = TrabCONCEPTOS.Item("24A").Total - TrabCONCEPTOS.Item("24A").Exento
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rent assistance: the first nonzero Cap value becomes the total, fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                      , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("27").Cap1 <> 0 Then
                TrabCONCEPTOS.Item("27").Total = TrabCONCEPTOS.Item("27").Cap1
            ElseIf TrabCONCEPTOS.Item("27").Cap2 <> 0 Then
                TrabCONCEPTOS.Item("27").Total = TrabCONCEPTOS.Item("27").Cap2
            ElseIf TrabCONCEPTOS.Item("27").Cap3 <> 0 Then
                TrabCONCEPTOS.Item("27").Total = TrabCONCEPTOS.Item("27").Cap3
            End If
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("27").Total
            TrabCONCEPTOS.Item("27").Exento = 0
            TrabCONCEPTOS.Item("27").Gravado = TrabCONCEPTOS.Item("27").Total - TrabCONCEPTOS.Item("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund interest, treated as fully exempt. When the concept is captured, the first
    ''' nonzero Cap value becomes the total, or 0 if all are zero. When it is not captured, the
    ''' existing Total is kept.
    ''' </summary>
    Public Function p_28_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                              , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                              , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto01 As CLS_CONCEPTO

            concepto01 = mCONCEPTOS("28")
            If concepto01.Capturado Then
                If concepto01.Cap1 <> 0 Then
                    concepto01.Total = concepto01.Cap1
                ElseIf concepto01.Cap2 <> 0 Then
                    concepto01.Total = concepto01.Cap2
                ElseIf concepto01.Cap3 <> 0 Then
                    concepto01.Total = concepto01.Cap3
                Else
                    concepto01.Total = 0
                End If
            End If
            ' Exento equals the whole total, so Gravado is always 0.
            concepto01.Exento = concepto01.Total
            concepto01.Gravado = concepto01.Total - concepto01.Exento
            ' The exempt amount accumulates into EX44.
            mCONCEPTOS("EX44").Total = mCONCEPTOS("EX44").Total + concepto01.Exento

        Catch ex As Exception
            MessageBox.Show("p_28_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Other perceptions: the first nonzero Cap value becomes the total, fully taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("29").Cap1 <> 0 Then
                TrabCONCEPTOS.Item("29").Total = TrabCONCEPTOS.Item("29").Cap1
            ElseIf TrabCONCEPTOS.Item("29").Cap2 <> 0 Then
                TrabCONCEPTOS.Item("29").Total = TrabCONCEPTOS.Item("29").Cap2
            ElseIf TrabCONCEPTOS.Item("29").Cap3 <> 0 Then
                TrabCONCEPTOS.Item("29").Total = TrabCONCEPTOS.Item("29").Cap3
            End If
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("29").Total
            TrabCONCEPTOS.Item("29").Exento = 0
            TrabCONCEPTOS.Item("29").Gravado = TrabCONCEPTOS.Item("29").Total - TrabCONCEPTOS.Item("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Christmas bonus, which a derived class may override. Captured Cap1 is a number of days paid
    ''' at the daily salary, and captured Cap2 is a direct amount. When the concept is not captured,
    ''' Cap1 days are still used. The exempt part is capped at 30 daily UMA or minimum wages, less
    ''' what EX30 has accumulated this year. mANUALES is read without a Nothing check, so it must be
    ''' supplied.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            If mCONCEPTOS.Item("30").Capturado Then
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
            Dim UMA2 As Double
            UMA2 = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            Dim ocal As Double
            ' Identical text forms of the cap and the annual accumulation are treated as no
            ' exemption left.
            If UMA2.ToString = mANUALES.Item("EX30").AcumuladoAnual.ToString Then
                ocal = 0
            Else
                ocal = UMA2 - mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' Accumulation at or above the cap leaves no exemption instead of a negative one.
            ocal = IIf(ocal <= 0, 0, ocal)

            ' For example, a cap of 3000 with 1000 already exempted leaves 2000. A bonus of 5000
            ' then gives EX30 2000, Gravado 3000, and adds 3000 to PGR2.
            If mCONCEPTOS.Item("30").Total > ocal Then
                mCONCEPTOS.Item("EX30").Total = ocal
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = ocal
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' A bonus within the remaining exemption is fully exempt, and the PGR2 increment
                ' on the next line is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Profit-sharing payment. When the concept is captured, the first nonzero Cap value becomes
    ''' the total, or 0 if all are zero. The 15-day cap applies to this payment alone, with no
    ''' annual accumulation, and the excess goes to PGR3.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("31").Capturado Then
                If TrabCONCEPTOS.Item("31").Cap1 <> 0 Then
                    TrabCONCEPTOS.Item("31").Total = TrabCONCEPTOS.Item("31").Cap1
                ElseIf TrabCONCEPTOS.Item("31").Cap2 <> 0 Then
                    TrabCONCEPTOS.Item("31").Total = TrabCONCEPTOS.Item("31").Cap2
                ElseIf TrabCONCEPTOS.Item("31").Cap3 <> 0 Then
                    TrabCONCEPTOS.Item("31").Total = TrabCONCEPTOS.Item("31").Cap3
                Else
                    TrabCONCEPTOS.Item("31").Total = 0
                End If
            End If

            Dim UMA2 As Double
            UMA2 = IIf(TrabCONCEPTOS.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' For example, with a cap of 1500 a payment of 2000 gives EX31 1500, Gravado 500, and
            ' adds 500 to PGR3.
            If TrabCONCEPTOS.Item("31").Total > UMA2 Then
                TrabCONCEPTOS.Item("EX31").Total = UMA2
                TrabCONCEPTOS.Item("PGR3").Total = TrabCONCEPTOS.Item("PGR3").Total + (TrabCONCEPTOS.Item("31").Total - TrabCONCEPTOS.Item("EX31").Total)
                TrabCONCEPTOS.Item("31").Exento = UMA2
                TrabCONCEPTOS.Item("31").Gravado = TrabCONCEPTOS.Item("31").Total - TrabCONCEPTOS.Item("31").Exento
            Else
                TrabCONCEPTOS.Item("EX31").Total = TrabCONCEPTOS.Item("31").Total
                TrabCONCEPTOS.Item("PGR3").Total = TrabCONCEPTOS.Item("PGR3").Total + (TrabCONCEPTOS.Item("31").Total - TrabCONCEPTOS.Item("EX31").Total)
                TrabCONCEPTOS.Item("31").Exento = TrabCONCEPTOS.Item("31").Total
                TrabCONCEPTOS.Item("31").Gravado = TrabCONCEPTOS.Item("31").Total - TrabCONCEPTOS.Item("31").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-sharing compensation: the first nonzero Cap value becomes the total, fully taxable
    ''' and added to PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                            , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("31A").Cap1 <> 0 Then
                TrabCONCEPTOS.Item("31A").Total = TrabCONCEPTOS.Item("31A").Cap1
            ElseIf TrabCONCEPTOS.Item("31A").Cap2 <> 0 Then
                TrabCONCEPTOS.Item("31A").Total = TrabCONCEPTOS.Item("31A").Cap2
            ElseIf TrabCONCEPTOS.Item("31A").Cap3 <> 0 Then
                TrabCONCEPTOS.Item("31A").Total = TrabCONCEPTOS.Item("31A").Cap3
            End If
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("31A").Total
            TrabCONCEPTOS.Item("31A").Exento = 0
            TrabCONCEPTOS.Item("31A").Gravado = TrabCONCEPTOS.Item("31A").Total - TrabCONCEPTOS.Item("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-sharing guarantee: the first nonzero Cap value becomes the total, fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                        , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("31B").Cap1 <> 0 Then
                TrabCONCEPTOS.Item("31B").Total = TrabCONCEPTOS.Item("31B").Cap1
            ElseIf TrabCONCEPTOS.Item("31B").Cap2 <> 0 Then
                TrabCONCEPTOS.Item("31B").Total = TrabCONCEPTOS.Item("31B").Cap2
            ElseIf TrabCONCEPTOS.Item("31B").Cap3 <> 0 Then
                TrabCONCEPTOS.Item("31B").Total = TrabCONCEPTOS.Item("31B").Cap3
            End If
            TrabCONCEPTOS.Item("PGR1").Total = TrabCONCEPTOS.Item("PGR1").Total + TrabCONCEPTOS.Item("31B").Total
            TrabCONCEPTOS.Item("31B").Exento = 0
            TrabCONCEPTOS.Item("31B").Gravado = TrabCONCEPTOS.Item("31B").Total - TrabCONCEPTOS.Item("31B").Exento
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retirement gratuity. Only the total is set, from Cap1, and only when captured. No Exento or
    ''' Gravado split and no aggregate update happen here.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                             , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TrabCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Try
            TrabCONCEPTOS = mCONCEPTOS
            If TrabCONCEPTOS.Item("32B").Capturado Then
                TrabCONCEPTOS.Item("32B").Total = TrabCONCEPTOS.Item("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
#End Region

End Class
