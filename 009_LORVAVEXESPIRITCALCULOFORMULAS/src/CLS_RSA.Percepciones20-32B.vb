' Computes a set of payroll earning concepts for one worker and period by reading and writing
' entries of a concept collection keyed by code strings such as "20", "21" or "30". Each method
' picks a total from captured values (Cap1, Cap2, Cap3) or from derived inputs like the daily
' wage, splits it into Exento and Gravado, and adds the taxable share into running accumulators
' such as PGR1, PGR2 or PGR3 and exempt shares into EXEN. Order matters: the vacation premium
' reads the totals and Cap1 of concepts 20 and 20A, so those must be computed first in the same
' collection. Every method traps exceptions and shows the message in a dialog instead of
' rethrowing, so a failure keeps any writes made before it.
Imports System.Windows.Forms

Partial Public Class CLS_RSA
	Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO


    '*****************************************************************************************************************************************
    'VACACIONES
    Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Takes the first nonzero of Cap1, Cap2, Cap3 as days and multiplies by SueldoDiario; e.g.
        ' Cap1 = 6 and a daily wage of 300 give Total 1800. With no captured days it falls back to
        ' DVAC.Total as the day count.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only the Cap1 path copies the days into DVAC.Cap1; days taken from Cap2
                        ' or Cap3 leave DVAC untouched.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    Else
                        ' When DVAC.Total is zero or negative nothing is written, so Total keeps
                        ' whatever value it already held and that value is still added to PGR1
                        ' below.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' Writes the days back into Cap1 so the proportional premium can later
                            ' sum 20.Cap1 and 20A.Cap1 as its day count.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If

                    ' PGR1 is a running sum shared by many methods in this class and is only
                    ' incremented here, so running this twice on the same collection counts the
                    ' amount twice.
                    .Item("PGR1").Total += .Item("20").Total

                    ' The whole amount is treated as taxable.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    '*****************************************************************************************************************************************
    Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Captured entries use Cap1 days times the daily wage; uncaptured ones take the day count
        ' from DVAC.Total, e.g. DVAC.Total 4 and a wage of 300 give 1200 with Cap1 set to 4.
        Try
            With mCONCEPTOS
                If .Item("20A").Capturado = True Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        ' A captured entry with Cap1 = 0 forces Total to 0 and also copies that
                        ' zero into DVAC.Cap1, overwriting any day count left there by concept 20.
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If

                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If

                ' Adds to the same PGR1 accumulator as concept 20; the full amount is taxable.
                .Item("PGR1").Total += .Item("20A").Total

				.Item("20A").Exento = 0
				.Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Dispatcher for the vacation premium. A captured entry is priced directly at Cap1 days ×
        ' daily wage × 25% with no exempt split and no PGR1 update; otherwise
        ' gPARAMS02.TipoPrimaVacacional selects the pricing method.
        Try
            With mCONCEPTOS
                If .Item("21").Capturado = True Then
                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                Else
                    ' Only "P", "A" and "C" are handled; any other value leaves concept 21
                    ' unchanged.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                        ' From this dispatcher the proportional method is reached only when 21 is
                        ' not captured, so it runs its 25%-of-vacation branch.
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the premium, then caps the exempt part at 15 times the value returned by
        ' GetSalarioMinimo_, less what the yearly collection already reports as exempt for EX21.
        Try
            With mCONCEPTOS
                Dim EX As CLS_CONCEPTO
                Dim AcumuladoExentoAnual As Double

                ' Example: a minimum of 200 gives an annual exempt ceiling of 3000.
                Dim ExentoAnual As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("21").Capturado = True Then
                    ' Captured inputs are read in priority order: Cap1 as days at 25% of the daily
                    ' wage, Cap2 as a fixed amount, Cap3 as a percentage of the vacation totals 20
                    ' plus 20A.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0

                    End If
                Else
                    ' Uncaptured: 25% of the vacation pay already computed, e.g. 20.Total 1800 and
                    ' 20A.Total 0 give 450 with Cap1 = 6 + 0 days; this relies on p_20 and p_20A
                    ' having run first.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * 0.25
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                '************************** VALIDA TOPE DE EXENTO ANUAL
                If Not (mCONCEPTOSANUALES Is Nothing) Then
                    EX = mCONCEPTOSANUALES.Item("EX21")
                    ' In the first period of the year the full ceiling is available; otherwise the
                    ' amount already exempted during the year is subtracted, e.g. 3000 − 2800
                    ' leaves 200.
                    If mPERIODO.IsAnioInicio Then
                        AcumuladoExentoAnual = ExentoAnual
                    Else
                        AcumuladoExentoAnual = CDbl(ExentoAnual - EX.AcumuladoAnual)
                    End If

                    ' Clamps so an exhausted ceiling never yields a negative exempt amount.
                    If AcumuladoExentoAnual < 0 Then AcumuladoExentoAnual = 0
                    ' If the remaining ceiling exceeds the premium, the whole premium is exempt
                    ' and nothing is added to PGR1.
                    If AcumuladoExentoAnual > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' Otherwise the remaining ceiling is exempt and the excess is taxable:
                        ' with 200 remaining and a premium of 450, EX21 = 200, PGR1 grows by 250
                        ' and Gravado = 250.
                        .Item("EX21").Total = AcumuladoExentoAnual
                        '***************SI AUN QUEDA AL DESCUBIERTO DETERMINA GRAVADO ANUAL
                        .Item("PGR1").Total += (.Item("21").Total - AcumuladoExentoAnual)
                        .Item("21").Exento = AcumuladoExentoAnual
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else

                    ' Without a yearly collection there is no prior accumulation to subtract; a
                    ' zero or negative premium falls to the else branch, which makes the whole
                    ' amount exempt.
                    If ExentoAnual > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = ExentoAnual
                        '***************SI AUN QUEDA AL DESCUBIERTO DETERMINA GRAVADO ANUAL
                        .Item("PGR1").Total += (.Item("21").Total - ExentoAnual)
                        .Item("21").Exento = ExentoAnual
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN is a shared running sum of exempt amounts, incremented by whatever EX21
                ' holds after the split.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Pays the premium only in the period that contains the worker's anniversary, looking up
        ' days and percentage for the worker's type and seniority in dbTIPOSINTEGRACION.
        Dim mDiasVac As Integer = 0
        Dim mPorcentajePrima As Integer = 0
        Try
            With mCONCEPTOS
                Dim EX As CLS_CONCEPTO
                Dim AcumuladoExentoAnual As Double

                Dim ExentoAnual As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' A FechaIngreso equal to the default Date value counts as missing, so FechaAlta
                ' is used as the anniversary base.
                Dim FechaAniv As DateTime = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                Dim AntigTIT As Double
                Dim mVACFILTER() As System.Data.DataRow

                ' The base date must be before the period start, and its day/month in the current
                ' clock year (DateTime.Now.Year, not the period's year) must fall between
                ' FechaInicial and FechaFinal; the text is built in day/month/year order and
                ' converted for the comparison, so it depends on the current culture's date
                ' parsing.
                If FechaAniv < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= FechaAniv.Day.ToString & "/" & FechaAniv.Month.ToString & "/" & DateTime.Now.Year And mPERIODO.FechaFinal >= FechaAniv.Day.ToString & "/" & FechaAniv.Month.ToString & "/" & DateTime.Now.Year Then
                    ' Seniority in whole years, counted up to two months before the period start
                    ' and then raised by one; e.g. 1763 days / 365 = 4.83, truncated to 4, giving
                    ' seniority 5.
                    AntigTIT = DateDiff(DateInterval.Day, FechaAniv, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                    AntigTIT = Decimal.Truncate(AntigTIT)
                    AntigTIT = AntigTIT + 1

                    ' Single quotes in TipoTrabajador are doubled so the value fits inside the
                    ' DataTable filter expression; seniority is compared as text.
                    mVACFILTER = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & AntigTIT & "'")
                    ' If no row matches, days and percentage stay 0 and the premium becomes 0.
                    If mVACFILTER.Length > 0 Then
                        mDiasVac = mVACFILTER(0)("dias_vacaciones")
                        mPorcentajePrima = mVACFILTER(0)("porcentaje_prima")
                    End If

                    ' The integer percentage divided with / gives a fractional factor; e.g. 12
                    ' days, a wage of 300 and 25 give 900.
                    .Item("21").Total = mDiasVac * mTRABAJADOR.SueldoDiario * (mPorcentajePrima / 100)
                    .Item("21").Cap1 = mDiasVac

                    '************************** VALIDA TOPE DE EXENTO ANUAL
                    If Not (mCONCEPTOSANUALES Is Nothing) Then
                        ' The exempt ceiling logic below mirrors the proportional method:
                        ' remaining yearly ceiling, clamped at zero, compared with this premium.
                        EX = mCONCEPTOSANUALES.Item("EX21")
                        If mPERIODO.IsAnioInicio Then
                            AcumuladoExentoAnual = ExentoAnual
                        Else
                            AcumuladoExentoAnual = CDbl(ExentoAnual - EX.AcumuladoAnual)
                        End If

                        If AcumuladoExentoAnual < 0 Then AcumuladoExentoAnual = 0
                        If AcumuladoExentoAnual > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = AcumuladoExentoAnual
                            '***************SI AUN QUEDA AL DESCUBIERTO DETERMINA GRAVADO ANUAL
                            .Item("PGR1").Total += (.Item("21").Total - AcumuladoExentoAnual)
                            .Item("21").Exento = AcumuladoExentoAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else

                        If ExentoAnual > .Item("21").Total And .Item("21").Total > 0 Then
                            .Item("EX21").Total = ExentoAnual
                            '***************SI AUN QUEDA AL DESCUBIERTO DETERMINA GRAVADO ANUAL
                            .Item("PGR1").Total += (.Item("21").Total - ExentoAnual)
                            .Item("21").Exento = ExentoAnual
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when the period holds no anniversary, so EXEN then receives whatever
                ' EX21 already held.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function
    Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 days × daily wage × Cap2 percent, used only when both are nonzero; otherwise Cap3
        ' as a fixed amount. If neither applies, or the entry isn't captured, Total keeps its
        ' existing value.
        Try
            With mCONCEPTOS
                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                ' No exempt ceiling here: the full amount goes to PGR1 and is taxable.
                .Item("PGR1").Total += .Item("21").Total

                .Item("21").Exento = 0
                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured entry takes Cap1 as a fixed amount; otherwise Total keeps its prior value.
        ' Either way the whole Total is taxable and added to PGR1.
        Try
            With mCONCEPTOS

                If .Item("21A").Capturado = True Then
                    .Item("21A").Total = .Item("21A").Cap1
                End If

                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Uses the first nonzero of Cap1, Cap2, Cap3 as a fixed amount; when all are zero Total is
        ' left as it was but is still added to PGR1.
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
    Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 is a fixed amount; Cap2 is a 30-day amount prorated by DNOM.Total, e.g. 3000 / 30 ×
        ' 15 = 1500. Cap3 is not read.
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = (.Item("23").Cap2 / 30) * .Item("DNOM").Total
                End If

                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try
    End Function
    Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-nonzero rule as concept 22, fully taxable into PGR1.
        Try
            With mCONCEPTOS

                ''Fondo:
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
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-nonzero rule and fully taxable PGR1 accumulation as concept 22.
        Try
            With mCONCEPTOS

                ''Ayuda Renta:
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-nonzero rule; the full amount is taxable and added to PGR1.
        Try
            With mCONCEPTOS

                ' Intereses :
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-nonzero rule; the full amount is taxable and added to PGR1.
        Try
            With mCONCEPTOS

                'Otras Percepciones:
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Overridable so a derived class can replace this rule. Prices the amount, then exempts up
        ' to 30 times the minimum less the yearly EX30 accumulated so far; the taxable excess goes
        ' to PGR2 rather than PGR1.
        Dim SalarioMinimoMensual As Double
        Dim DiferenciaEsxento30 As Double
        Try
            With mCONCEPTOS
                ''Si no Fue Capturado Se Pagaran Los Dias Normales De AGUINALDO:
                If .Item("30").Capturado = True Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' Uncaptured entries use the same days × daily wage formula as the captured
                    ' Cap1 path, but with no Cap2 fallback.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
				SalarioMinimoMensual = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
				' mANUALES must not be Nothing here; if it is, the exception ends in the message
				' box and the exempt split is skipped.
				DiferenciaEsxento30 = SalarioMinimoMensual - mANUALES.Item("EX30").AcumuladoAnual
				' Clamps to zero once the yearly ceiling is used up; e.g. a minimum of 200 gives
				' 6000, and with 6500 already exempt the remainder is 0, so the whole amount is
				' taxable.
				DiferenciaEsxento30 = CDbl(IIf(DiferenciaEsxento30 < 0, 0, DiferenciaEsxento30))

				'************REVISA SI EXENTA Y GRAVA
				If .Item("30").Total > DiferenciaEsxento30 Then
					' Example: a remaining ceiling of 6000 and an amount of 9000 give EX30 6000,
					' PGR2 +3000 and Gravado 3000.
					.Item("EX30").Total = DiferenciaEsxento30
					.Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
					.Item("30").Exento = DiferenciaEsxento30
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				Else
					.Item("EX30").Total = .Item("30").Total
					' The subtraction is zero here, so PGR2 is unchanged.
					.Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
					.Item("30").Exento = .Item("30").Total
					.Item("30").Gravado = .Item("30").Total - .Item("30").Exento
				End If
			End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total is the sum of Cap1 and Cap2; up to 15 times the minimum is exempt with no yearly
        ' accumulation considered, and the taxable excess accumulates in PGR3.
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        .Item("31").Total = .Item("31").Cap1 + .Item("31").Cap2

                        Dim SalarioMinimoMensual As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                        ' Example: a minimum of 200 gives a cap of 3000; a total of 5000 yields
                        ' EX31 3000, PGR3 +2000 and Gravado 2000.
                        If .Item("31").Total > SalarioMinimoMensual Then
                            .Item("EX31").Total = SalarioMinimoMensual
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = SalarioMinimoMensual
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured Cap3 wins as a fixed amount; otherwise Cap1 × Cap2. Uncaptured entries keep
        ' their prior Total. The full amount is taxable and goes to PGR2.
        Try
            With mCONCEPTOS

                If .Item("31A").Capturado = True Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = (.Item("31A").Cap1 * .Item("31A").Cap2)
                    End If
                End If

                .Item("PGR2").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only sets Total from Cap1 for a captured entry; it adds nothing to the PGR accumulators
        ' and leaves Exento and Gravado untouched.
        Try
            With mCONCEPTOS
                ''Para esta prestacion dependendera mucho de cada empresa...
                ''Reglas para esta, deberan ser menejados mediante parametros... desde ....
                ''la construccion de los Tipos_de_Nominas


                ' Retiro:
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


End Class
