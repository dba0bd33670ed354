' Calculates one group of payroll earnings for one worker in one period: Sunday premium, vacation
' pay, vacation premium, productivity award, interest and other earnings. Each result goes into
' the shared concept collection, keyed by concept code. Each method reads its concept's captured
' inputs (Capturado, Cap1, Cap2, Cap3), computes Total, and splits it into Exento and Gravado;
' exempt amounts are mirrored into the EX19 or EX21 entries, and some vacation-premium paths add
' EX21 to EXEN. Limits, factors and switches come from the global gPARAMS02 parameters. The
' methods return no value, so results live only in the collection, and a failure is shown in a
' message box while the calculation carries on.
Imports ESPIRIT2008.MODELO_DATOS

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sunday premium is days (Cap2, else Cap1) times the daily wage times the
    ''' gPARAMS02.PrimaDominical factor, with the exempt part capped at one tope per day counted.
    ''' Cap2 wins over Cap1, and only the Cap1 path applies the exclusion lists and the Sunday-rest
    ''' check. Example: Cap2 2, wage 1000, factor 0.25 gives 500; with a tope of 100 the cap is 200,
    ''' so Exento is 200 and Gravado is 300.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Capturado alone, with both counts zero, passes this test, but neither inner branch
            ' runs, so Total keeps whatever it held.
            If CONCEPTOS("19").Cap1 <> 0 _
                Or CONCEPTOS("19").Cap2 <> 0 _
                Or CONCEPTOS("19").Capturado = True Then

                If CONCEPTOS("19").Cap2 <> 0 Then
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ' Exento_UMA chooses the daily cap source. IIf evaluates both arguments and
                    ' returns Object, which is converted to Double here.
                    Dim mTOPE As Double = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap scales with the day count, so in effect the premium is compared
                    ' against one tope per day paid.
                    If CONCEPTOS("19").Total > mTOPE * CONCEPTOS("19").Cap2 Then
                        CONCEPTOS("EX19").Total = mTOPE * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Exento = mTOPE * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        ' Below the cap the whole premium is exempt and Gravado becomes zero.
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                ElseIf CONCEPTOS("19").Cap1 <> 0 Then
                    ' Each exclusion list is searched for ",key,", so the parameter text needs a
                    ' comma before its first entry and after its last entry for every key to
                    ' match. A match clears Capturado and returns without touching Total.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                        CONCEPTOS("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                        CONCEPTOS("19").Capturado = False
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                        CONCEPTOS("19").Capturado = False
                        Exit Function
                    End If

                    ' A worker whose first or second rest day is DOMINGO gets no premium on this
                    ' path. The text must match exactly after trimming.
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        CONCEPTOS("19").Capturado = False
                        Exit Function
                    End If
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim mTOPE As Double = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS("19").Total > mTOPE * CONCEPTOS("19").Cap1 Then
                        CONCEPTOS("EX19").Total = mTOPE * CONCEPTOS("19").Cap1
                        CONCEPTOS("19").Exento = mTOPE * CONCEPTOS("19").Cap1
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            ' The error is only displayed: entries already written keep their partial values and
            ' the caller is not told.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation pay is always fully taxable. Captured input is either days in Cap1, multiplied by
    ''' the daily wage, or an amount in Cap2; without a capture the day count comes from DVAC.Total.
    ''' Example: Cap1 6 at a wage of 300 gives 1800, and DVAC.Cap1 becomes 6.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            If CONCEPTOS("20").Capturado = True Then
                If CONCEPTOS("20").Cap1 <> 0 Then
                    CONCEPTOS("20").Total = (CONCEPTOS("20").Cap1) * TRABAJADOR.SueldoDiario
                    ' Copies the captured days into DVAC so its day count matches the amount paid.
                    CONCEPTOS("DVAC").Cap1 = CONCEPTOS("20").Cap1
                Else
                    CONCEPTOS("20").Total = CONCEPTOS("20").Cap2
                End If

            Else
                ' With no capture and DVAC.Total not positive, Total is not reset and keeps its
                ' earlier value.
                If CONCEPTOS("DVAC").Total > 0 Then
                    CONCEPTOS("20").Total = (TRABAJADOR.SueldoDiario * CONCEPTOS("DVAC").Total)
                    ' Cap1 records the days used; the proportional vacation premium adds this to
                    ' 20A.Cap1 later.
                    CONCEPTOS("20").Cap1 = CONCEPTOS("DVAC").Total
                End If
            End If

            CONCEPTOS("20").Exento = 0
            CONCEPTOS("20").Gravado = CONCEPTOS("20").Total - CONCEPTOS("20").Exento
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium, using an annual exempt cap of 15 UMA or 15 minimum
    ''' wages. When the concept is captured, Total and its exempt split are computed here. Otherwise
    ''' work is handed to the proportional (P), anniversary (A) or captured (C) variant according to
    ''' gPARAMS02.TipoPrimaVacacional; any other code computes nothing. This captured path does not
    ''' add EX21 to EXEN, while all three variants do.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim conc As CLS_CONCEPTO
            ' Annual exempt cap. Example: a daily UMA of 100 gives 1500.
            Dim mTOPE As Double = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 <> 0 Then
                    ' f_pvaca is a percentage. Example: Cap1 6, wage 400 and f_pvaca 25 give 600.
                    CONCEPTOS("21").Total = (CONCEPTOS("21").Cap1) * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                Else
                    CONCEPTOS("21").Total = 0
                End If

                ' EX21 is zeroed first, so a zero or negative Total, which skips the split below,
                ' leaves no exempt amount from an earlier run.
                CONCEPTOS("EX21").Total = 0
                Dim mTopeAcumulado As Double
                If CONCEPTOS("21").Total > 0 Then
                    ' With annual data, the cap left for this period is the full cap in the first
                    ' period of the year, and otherwise the cap minus the EX21 amount already
                    ' accumulated this year.
                    If Not CONCEPTOSANUALES Is Nothing Then
                        conc = CONCEPTOSANUALES("EX21")
                        If PERIODO.IsAnioInicio Then
                            mTopeAcumulado = mTOPE
                        Else
                            ' Comparing the text forms treats values that print the same as equal,
                            ' so a tiny floating-point remainder does not leave a sliver of cap.
                            If mTOPE.ToString = conc.AcumuladoAnual.ToString Then
                                mTopeAcumulado = 0
                            Else
                                mTopeAcumulado = mTOPE - conc.AcumuladoAnual
                            End If
                        End If
                        ' Accumulated exemptions beyond the cap are clamped, so the remaining cap
                        ' never goes negative.
                        If mTopeAcumulado < 0 Then mTopeAcumulado = 0
                        If mTopeAcumulado > CONCEPTOS("21").Total Then
                            CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                            CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        ElseIf mTopeAcumulado > 0 Then
                            CONCEPTOS("EX21").Total = mTopeAcumulado
                            CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - mTopeAcumulado
                            CONCEPTOS("21").Exento = mTopeAcumulado
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        Else
                            CONCEPTOS("EX21").Total = 0
                            CONCEPTOS("21").Exento = 0
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        End If
                    Else
                        ' Without annual data, the full cap is applied to this period alone.
                        If mTOPE > CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 Then

                            CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                            CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - mTOPE
                            CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        Else
                            CONCEPTOS("EX21").Total = mTOPE
                            CONCEPTOS("21").Exento = mTOPE
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                        End If
                    End If

                End If

            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)
            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The proportional premium is, by default, a percentage of the vacation pay already in
    ''' concepts 20 and 20A, so those must be filled before this runs. When reached from the entry
    ''' point, Capturado is false, so the captured branch (days in Cap1, amount in Cap2, or its own
    ''' percentage in Cap3, checked in that order) runs only on a direct call. The exempt split
    ''' follows the entry point's annual-cap rules, and the exempt amount is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' mCONCEPTOS and CONCEPTOS refer to the same collection, so reading either gives the
            ' same Exento_UMA flag.
            Dim mTOPE As Double = IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            Dim conc As CLS_CONCEPTO

            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 <> 0 Then
                    CONCEPTOS("21").Total = (CONCEPTOS("21").Cap1) * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                    ' Cap3 is a percentage applied to the combined vacation pay of 20 and 20A.
                    CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap3 / 100)
                Else
                    CONCEPTOS("21").Total = 0
                End If
            Else
                ' Example: vacation pay of 1800 plus 0 in 20A, with f_pvaca 25, gives 450; Cap1
                ' becomes the combined day count.
                CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (TRABAJADOR.f_pvaca / 100)
                CONCEPTOS("21").Cap1 = CONCEPTOS("20").Cap1 + CONCEPTOS("20A").Cap1
            End If

            Dim mTopeAcumulado As Double
            ' The remaining annual cap is worked out as in the entry point: full cap in the first
            ' period of the year, otherwise the cap less the accumulated EX21, clamped at zero.
            If Not CONCEPTOSANUALES Is Nothing Then
                conc = CONCEPTOSANUALES("EX21")
                If PERIODO.IsAnioInicio Then
                    mTopeAcumulado = mTOPE
                Else
                    If mTOPE.ToString = conc.AcumuladoAnual.ToString Then
                        mTopeAcumulado = 0
                    Else
                        mTopeAcumulado = mTOPE - conc.AcumuladoAnual
                    End If
                End If
                If mTopeAcumulado < 0 Then mTopeAcumulado = 0
                ' A remaining cap larger than Total makes the whole premium exempt.
                If mTopeAcumulado > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                ElseIf mTopeAcumulado > 0 Then
                    CONCEPTOS("EX21").Total = mTopeAcumulado
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - mTopeAcumulado
                    CONCEPTOS("21").Exento = mTopeAcumulado
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = 0
                    CONCEPTOS("21").Exento = 0
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            Else
                ' This test uses >= 0, so a zero Total takes the first branch and leaves EX21 at
                ' zero.
                If mTOPE > CONCEPTOS("21").Total And CONCEPTOS("21").Total >= 0 Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - mTOPE
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = mTOPE
                    CONCEPTOS("21").Exento = mTOPE
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            End If


            ' EXEN is accumulated across concepts, so each run of this method adds EX21 again.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The anniversary premium is paid only when the worker's hire anniversary in the exercise year
    ''' falls inside the paying window. Seniority chooses vacation days and a premium percentage
    ''' from the integration-type table for the worker type, and the premium is days times daily
    ''' wage times percentage. It is then split against the annual cap, and EX21 is added to EXEN
    ''' whether or not anything was paid.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADORc
        Dim PERIODO As CLS_PERIODO
        Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
        Dim conc As CLS_CONCEPTO
        Dim drTIPINT() As DataRow
        Dim mFAlta As Date
        Dim mANT As Double
        Dim mDIAS As Integer = 0
        Dim mPORCENTAJE As Integer = 0
        Dim mTopeAcumulado As Double
        Dim mTopeExento As Double

        Dim ini As Date, fin As Date
        Dim mFechapaniv As String
        Dim pagar As Boolean = False
        Dim dias_mes_pago As Integer
        Try

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            PERIODO = mPERIODO
            CONCEPTOSANUALES = mCONCEPTOSANUALES

            mTopeExento = IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'buscar antiguedad de trabajador
            mFAlta = IIf(TRABAJADOR.FechaIngreso = #12:00:00 AM#, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)

            ' A 29 February hire date moves to the 28th in a non-leap exercise year, so the
            ' anniversary text below parses as a valid date.
            If PERIODO.IsBisiesto = False And mFAlta.Day.ToString = "29" And mFAlta.Month.ToString = "2" Then
                mFAlta = mFAlta.AddDays(-1)
            End If

            ' The anniversary is built as day/month/year text and parsed later with CDate, so it
            ' relies on a day-first date culture. The month bounds below rely on it too.
            mFechapaniv = mFAlta.Day.ToString & "/" & mFAlta.Month.ToString & "/" & PERIODO.Ejercicio.ToString.Trim

            'Verificar que el tipo de calculo sea anual, mensual o planificado
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then ' Periodo Anual
                ' PA uses the period's own dates and always allows payment.
                ini = PERIODO.FechaInicial
                fin = PERIODO.FechaFinal
                pagar = True
            End If


            ' IM and FM use the whole calendar month of MesAcumula. They allow payment only in the
            ' month's first period (IM) or last period (FM); any other frequency leaves pagar
            ' False, so no premium is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then ' Periodo Mensual
                ini = CDate("1" & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio)
                fin = CDate(PERIODO.Dias_Mes & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio)

                If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    pagar = True
                End If
                If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    pagar = True
                End If
            End If

            'validar si calcula en el mes
            If pagar = True And mFAlta < ini And ini <= CDate(mFechapaniv) And fin >= CDate(mFechapaniv) Then
                ' Seniority is whole years plus one, counted up to two months before the period
                ' start. Example: 2123 days divided by 365 is 5.8, truncated to 5, giving 6, so
                ' the table row with antiguedad 6 is read.
                mANT = DateDiff(DateInterval.Day, mFAlta, PERIODO.FechaInicial.AddMonths(-2)) / 365.0
                mANT = Decimal.Truncate(mANT)
                mANT = mANT + 1

                ' Apostrophes in the worker type are doubled for the DataTable filter. If no row
                ' matches, days and percentage stay 0 and Total becomes 0.
                drTIPINT = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANT & "'")
                If drTIPINT.Length > 0 Then
                    mDIAS = CInt(drTIPINT(0)("dias_vacaciones"))
                    ' The percentage is stored in an Integer, so CInt rounds any fractional value
                    ' from the table.
                    mPORCENTAJE = CInt(drTIPINT(0)("porcentaje_prima"))
                End If

                ' Example: 12 days at a wage of 300 with 25 percent gives 900; Cap1 records the 12
                ' days.
                CONCEPTOS("21").Total = (mDIAS) * (TRABAJADOR.SueldoDiario) * (mPORCENTAJE / 100)
                CONCEPTOS("21").Cap1 = mDIAS

                If TRABAJADOR.ClaveCompania.Trim = "009" Then
                    ' For this company key, Cap3 keeps one 365th of the premium, and Total is
                    ' rebuilt from that share times a day count.
                    CONCEPTOS("21").Cap3 = CONCEPTOS("21").Total / 365
                    dias_mes_pago = CInt(DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFAlta.Day.ToString & "/" & mFAlta.Month.ToString & "/" & Date.Now.Year)) And PERIODO.FechaFinal >= (CDate(mFAlta.Day.ToString & "/" & mFAlta.Month.ToString & "/" & Date.Now.Year)))
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap3 * dias_mes_pago
                End If

                ' The remaining cap is computed as in the other variants. In the partial-cap
                ' branch only Exento and Gravado are set.
                If Not CONCEPTOSANUALES Is Nothing Then
                    conc = CONCEPTOSANUALES("EX21")
                    If PERIODO.IsAnioInicio Then
                        mTopeAcumulado = mTopeExento
                    Else
                        If mTopeExento.ToString.Trim = conc.AcumuladoAnual.ToString.Trim Then
                            mTopeAcumulado = 0
                        Else
                            mTopeAcumulado = mTopeExento - conc.AcumuladoAnual
                        End If
                    End If
                    If mTopeAcumulado < 0 Then mTopeAcumulado = 0

                    If mTopeAcumulado > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf mTopeAcumulado > 0 Then
                        CONCEPTOS("EX21").Total = mTopeAcumulado
                        CONCEPTOS("21").Exento = mTopeAcumulado
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    ElseIf mTopeAcumulado = 0 Then
                        CONCEPTOS("EX21").Total = 0
                        CONCEPTOS("21").Exento = 0
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                Else
                    ' Without annual data, any premium above the cap is taxable, and that excess
                    ' is added to PGR1.
                    If mTopeExento > CONCEPTOS("21").Total And CONCEPTOS("21").Total >= 0 Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        CONCEPTOS("EX21").Total = mTopeExento
                        CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - mTopeExento
                        CONCEPTOS("21").Exento = mTopeExento
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If
                End If
            End If

            ' This runs even when pagar was False, so EXEN then gains whatever EX21 already held.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured variant computes days in Cap1 times the Cap2 percentage, or else takes the
    ''' amount in Cap3. The annual-cap split has no text-equality check, and its else branch covers
    ''' both a partial cap and a remaining cap of zero; zero makes all of Total taxable. The exempt
    ''' amount is added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                               ByVal mPERIODO As CLS_PERIODO, _
                                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                               ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim conc As CLS_CONCEPTO
            Dim mTopeAcumulado As Double
            Dim mTOPE As Double = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' When neither Capturado nor Cap3 is set, Total keeps its earlier value and only the
            ' exempt split is redone.
            If CONCEPTOS("21").Capturado = True Or CONCEPTOS("21").Cap3 <> 0 Then ' Verificar Prima Vacacional Capturada
                ' Days and percentage are both required. If either is zero, the Cap3 amount is
                ' used, even when Cap3 itself is zero.
                If CONCEPTOS("21").Cap1 <> 0 AndAlso CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = (CONCEPTOS("21").Cap1) * TRABAJADOR.SueldoDiario * (CONCEPTOS("21").Cap2 / 100)
                Else
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap3
                End If
            End If

            If Not CONCEPTOSANUALES Is Nothing Then
                conc = CONCEPTOSANUALES("EX21")
                If PERIODO.IsAnioInicio Then
                    mTopeAcumulado = mTOPE
                Else
                    ' Example: a cap of 1500 with 1600 accumulated gives -100, which is clamped to
                    ' 0 on the next line.
                    mTopeAcumulado = mTOPE - conc.AcumuladoAnual
                End If
                If mTopeAcumulado < 0 Then mTopeAcumulado = 0
                If mTopeAcumulado > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = mTopeAcumulado
                    CONCEPTOS("21").Exento = mTopeAcumulado
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            Else
                ' Without annual data, the full cap applies to this period alone, and a zero Total
                ' ends with EX21 at zero.
                If mTOPE > CONCEPTOS("21").Total And CONCEPTOS("21").Total >= 0 Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = mTOPE
                    CONCEPTOS("21").Exento = mTOPE
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            End If

            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The productivity award takes its amount from Cap1 when captured and is never exempt. Without
    ''' a capture, Total keeps its previous value and is still recorded as fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("22").Capturado = True Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap1
            End If

            CONCEPTOS("22").Exento = 0
            CONCEPTOS("22").Gravado = CONCEPTOS("22").Total - CONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Interest takes its amount from Cap1 when captured. The whole amount is copied into NOGR,
    ''' replacing any earlier NOGR total, and is recorded as neither exempt nor taxable.
    ''' </summary>
    Public Function p_28I_INTERESES_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("28I").Capturado = True Then
                CONCEPTOS("28I").Total = CONCEPTOS("28I").Cap1
            End If

            CONCEPTOS("NOGR").Total = CONCEPTOS("28I").Total
            CONCEPTOS("28I").Exento = 0
            CONCEPTOS("28I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_28I_INTERESES_FA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other earnings work like the productivity award: the captured Cap1 amount, fully taxable,
    ''' and without a capture Total keeps its previous value.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("29").Capturado = True Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap1
            End If

            CONCEPTOS("29").Exento = 0
            CONCEPTOS("29").Gravado = CONCEPTOS("29").Total - CONCEPTOS("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

End Class
