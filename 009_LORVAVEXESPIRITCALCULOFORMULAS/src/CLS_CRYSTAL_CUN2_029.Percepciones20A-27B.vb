' Computes vacation, vacation-premium and several flat perception concepts for one worker and
' period by reading and writing entries of a concept collection keyed by concept code. Each method
' sets a concept's Total and splits it into Exento and Gravado, and most add the result to running
' totals such as PGR1 or EXEN, so they must run after the concepts they read (DNOM, DPEND, 20, 20A
' and the day counters) are filled. p_20A_VacacionesProporcionNom also marks concept 21 as
' captured, which steers a later p_21_PRIMA_VACACIONAL_ call into its captured branch; otherwise
' that method picks the proportional, anniversary or captured variant from the company key and
' gPARAMS02. Exemptions for concept 21 are capped at 15 days of UMA or minimum wage and, when an
' annual collection is passed, reduced by the EX21 already accumulated in the year. Errors are
' shown in a message box and the method returns no value, leaving any concept fields already
' written.
Partial Public Class CLS_CRYSTAL_CUN2_029
    Implements I_FORMULARIO

    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lcTrabajador As CLS_TRABAJADORc
                lcTrabajador = mTRABAJADOR
                Dim lcPeriodo As CLS_PERIODO
                lcPeriodo = mPERIODO
                Dim lnDias As Integer
                ' Number of days in the calendar month that holds the period's start date, used
                ' only to detect a 31-day month below.
                lnDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim dr() As DataRow
                Dim lnPagoConfianzaMes As Integer
                lnPagoConfianzaMes = 0
                ' Adds one extra paid day only when every condition holds: a 31-day month, a
                ' period category starting with "Q", the month-end period, a worker type starting
                ' with "C" and the PagoConfianza parameter on; otherwise the extra day stays 0.
                If (lnDias = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And
                    Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza = True Then
                    lnPagoConfianzaMes = 1
                End If
                Dim lnAntiguedad As Integer
                ' Completed years, and +1 makes the first year 1. For example, joining in December
                ' and a period ending the next January gives 0 + 1 = 1.
                lnAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Looks up the vacation row for the worker type and seniority year; quotes in the
                ' type are doubled so the DataTable filter string stays valid, and seniority is
                ' compared as quoted text.
                dr = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & lnAntiguedad & "'")
                Dim lnPrimaPorcentaje As Double
                Dim lnvacaciones As Integer
                lnPrimaPorcentaje = 0
                ' With no matching row the ratio stays 0, so concepts 21 and 20A both end up with
                ' 0 below.
                If dr.Length > 0 Then
                    lnvacaciones = dr(0).Item("dias_vacaciones")
                    lnPrimaPorcentaje = dr(0).Item("porcentaje_prima")

                    ' The daily accrual ratio is vacation days over 365, replacing the percentage
                    ' read just above; for example 12 days gives 12 / 365 = 0.032877.
                    lnPrimaPorcentaje = lnvacaciones / 365
                End If


                ' Storing the ratio in concept 21 and flagging it as captured makes a later
                ' p_21_PRIMA_VACACIONAL_ call take its captured branch and multiply this Cap1 by
                ' SueldoDiario and f_pvaca / 100.
                .Item("21").Cap1 = lnPrimaPorcentaje
                .Item("21").Capturado = True

                .Item("20A").Cap1 = lnPrimaPorcentaje
                ' Ratio times paid days times daily salary; for example 0.032877 × (15 DNOM + 0
                ' DPEND + 1 extra day) × 500 = 263.01.
                .Item("20A").Total = lnPrimaPorcentaje * (.Item("DNOM").Total + .Item("DPEND").Total + lnPagoConfianzaMes) * lcTrabajador.SueldoDiario
                ' The whole proportional vacation amount is treated as taxable.
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total

            End With
        Catch ex As Exception
            ' On any error the message is shown and the function returns without a value; concept
            ' fields set before the failure keep their new values.
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Entry point for the vacation premium, concept 21: it either prices a captured value directly
    ''' or hands off to one of the three variant methods below, which share the same concept and
    ''' annual collections.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lcTrabajador As CLS_TRABAJADORc
                Dim lcPeriodo As CLS_PERIODO
                lcTrabajador = mTRABAJADOR
                lcPeriodo = mPERIODO
                Dim lcConceptosAnuales As CLS_COLLECTION_CONCEPTOS
                lcConceptosAnuales = mCONCEPTOSANUALES

                Dim lnExento90 As Double
                ' Exemption cap of 15 daily units, UMA when the concept's Exento_UMA flag is set
                ' and minimum wage otherwise; for example a daily UMA of 100 gives 1500.
                lnExento90 = CType(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15), Double)

                If .Item("21").Capturado = True Then

                    ' Cap1 holds days, priced as days × daily salary × f_pvaca percent (for
                    ' example 12 × 500 × 25 / 100 = 1500); Cap2 is taken as a ready amount; with
                    ' neither set the total is 0.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * lcTrabajador.SueldoDiario * (lcTrabajador.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If

                    ' EX21 is reset first so a zero premium leaves no exemption from an earlier
                    ' calculation.
                    .Item("EX21").Total = 0
                    If .Item("21").Total <> 0 Then
                        ' When the cap exceeds the premium the whole premium is exempt and nothing
                        ' is taxable; otherwise the cap is exempt and the rest is taxable, for
                        ' example a premium of 2000 with a cap of 1500 gives 500 taxable. Unlike
                        ' the variant methods, this branch does not add EX21 to EXEN.
                        If lnExento90 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += (.Item("21").Total - lnExento90)
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = lnExento90
                            .Item("21").Exento = lnExento90
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else

                    ' For company key "003" only category "C" is handled here, through the
                    ' anniversary variant; other "003" categories get no calculation from this
                    ' method.
                    If lcTrabajador.ClaveCompania.Trim = "003" And lcTrabajador.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lcTrabajador, lcPeriodo, mCONCEPTOS, lcConceptosAnuales)
                    End If
                    If lcTrabajador.ClaveCompania.Trim <> "003" Then
                        ' TipoPrimaVacacional chooses the variant: "P" proportional, "A"
                        ' anniversary, "C" captured; any other value leaves concept 21 untouched.
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lcTrabajador, lcPeriodo, mCONCEPTOS, lcConceptosAnuales)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(lcTrabajador, lcPeriodo, mCONCEPTOS, lcConceptosAnuales)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(lcTrabajador, lcPeriodo, mCONCEPTOS, lcConceptosAnuales)
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium paid each period as a percentage of vacation concepts 20 and 20A, with the exemption
    ''' reduced by what the year has already used when an annual collection is given.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lcTrabajador As CLS_TRABAJADORc
                Dim lcPeriodo As CLS_PERIODO
                lcTrabajador = mTRABAJADOR
                lcPeriodo = mPERIODO
                Dim lcConceptosAnuales As CLS_COLLECTION_CONCEPTOS
                lcConceptosAnuales = mCONCEPTOSANUALES

                Dim lnExento90 As Double
                lnExento90 = CType(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15), Double)

                If .Item("21").Capturado = True Then

                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * lcTrabajador.SueldoDiario * (lcTrabajador.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ' Cap3 is read as a percentage of the combined 20 and 20A totals; for example
                    ' (1000 + 263) × 25 / 100 = 315.75.
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Without a captured value the worker's f_pvaca percent is applied to the same
                    ' base, and Cap1 records the summed Cap1 of 20 and 20A for display.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (lcTrabajador.f_pvaca / 100)
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If

                ' The annual collection carries the year's accumulated EX21, so the exemption cap
                ' is shared across all periods of the year rather than granted each period.
                If lcConceptosAnuales IsNot Nothing Then

                    Dim lcConcepto As CLS_CONCEPTO
                    lcConcepto = lcConceptosAnuales.Item("EX21")

                    Dim lnExento3DF As Double

                    ' The first period of the year gets the full cap; later periods get the cap
                    ' minus what EX21 has accumulated, for example 1500 − 1200 = 300. Equal text
                    ' forms of the two numbers give exactly 0.
                    If lcPeriodo.IsAnioInicio Then
                        lnExento3DF = lnExento90
                    Else
                        If lnExento90.ToString = lcConcepto.AcumuladoAnual.ToString Then
                            lnExento3DF = 0
                        Else
                            lnExento3DF = lnExento90 - lcConcepto.AcumuladoAnual
                        End If
                    End If
                    ' A negative remainder, when the accumulated exemption already exceeds the
                    ' cap, is treated as no exemption left.
                    If lnExento3DF < 0 Then lnExento3DF = 0
                    ' Exempt is the smaller of the remaining cap and the premium; for example 300
                    ' remaining against a premium of 1000 gives 300 exempt and 700 taxable.
                    If lnExento3DF > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf lnExento3DF > 0 Then
                        .Item("EX21").Total = lnExento3DF
                        .Item("21").Exento = lnExento3DF
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data the per-period cap is used; the full-exemption case
                    ' needs a positive premium, so a zero premium falls to the else branch, which
                    ' records the whole cap as exempt.
                    If (lnExento90 > .Item("21").Total) And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - lnExento90)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = lnExento90
                        .Item("21").Exento = lnExento90
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' EXEN is a running total, so calling this method twice for the same period adds
                ' the exemption twice.
                .Item("EXEN").Total += .Item("EX21").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Premium paid once a year, in the period whose window contains the worker's hire anniversary;
    ''' company "003" category "S" is sent to the proportional variant instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim lcConceptos As CLS_COLLECTION_CONCEPTOS
        Dim lcTraabajador As CLS_TRABAJADORc
        Dim lcPeriodo As CLS_PERIODO
        Dim lcConcep As CLS_COLLECTION_CONCEPTOS
        Dim lcConcepto As CLS_CONCEPTO
        Dim lcfecha_antiguedad As Date

        Dim lnanosantiguedad As Integer = 0
        Dim lnvacaciones As Integer = 0
        Dim lnexentop21 As Double

        Try
            lcConceptos = mCONCEPTOS
            lcTraabajador = mTRABAJADOR
            lcPeriodo = mPERIODO
            lcConcep = mCONCEPTOSANUALES

            ' The delegated call already adds EX21 to EXEN, and the EXEN line further down sits
            ' inside the Else, so the exemption is not counted twice.
            If lcTraabajador.ClaveCompania.Trim = "003" And lcTraabajador.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(lcTraabajador, lcPeriodo, lcConceptos, lcConcep)
            Else

                Dim lnExento90 As Double
                lnExento90 = CType(IIf(lcConceptos.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15), Double)

                ' A FechaIngreso equal to the Date default value is taken as unset, and FechaAlta
                ' is used instead.
                lcfecha_antiguedad = IIf(lcTraabajador.FechaIngreso = #12:00:00 AM#, lcTraabajador.FechaAlta, lcTraabajador.FechaIngreso)
                ' In a non-leap year a 29 February hire date moves back to 28 February, because
                ' the anniversary string built next would not convert to a valid date.
                If lcPeriodo.IsBisiesto = False And lcfecha_antiguedad.Day.ToString() = "29" And lcfecha_antiguedad.Month.ToString = "2" Then lcfecha_antiguedad = lcfecha_antiguedad.AddDays(-1)

                Dim lcantiguedad As String
                ' Anniversary in the period's fiscal year as text in day/month/year order; CDate
                ' later parses it with the current culture, so it reads correctly only where that
                ' culture puts the day first.
                lcantiguedad = lcfecha_antiguedad.Day.ToString & "/" & lcfecha_antiguedad.Month.ToString & "/" & lcPeriodo.Ejercicio.ToString.Trim
                Dim lcFechaIni As Date
                Dim lcFechaFin As Date
                Dim lnpagodiapvaca As Boolean = False

                ' "PA" uses the period's own dates as the window and pays in any period; "IM" and
                ' "FM" use the whole accumulation month but pay only in its first or last period
                ' respectively. Any other value leaves payment off.
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    lcFechaIni = lcPeriodo.FechaInicial
                    lcFechaFin = lcPeriodo.FechaFinal
                    lnpagodiapvaca = True
                End If
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    lcFechaIni = CType("1/" & lcPeriodo.MesAcumula & "/" & lcPeriodo.Ejercicio, Date)
                    lcFechaFin = CType(lcPeriodo.Dias_Mes & "/" & lcPeriodo.MesAcumula & "/" & lcPeriodo.Ejercicio, Date)

                    If lcPeriodo.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                        lnpagodiapvaca = True
                    End If
                    If lcPeriodo.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        lnpagodiapvaca = True
                    End If
                End If

                lnvacaciones = lcTraabajador.f_vaca
                lnanosantiguedad = lcTraabajador.f_pvaca


                ' Pays only when payment is allowed this period, the seniority date lies before
                ' the window start (so a hire inside the window is not paid) and the anniversary
                ' falls within the window; for example a hire on 10 March of an earlier year with
                ' a 1–15 March window pays in that period.
                If lnpagodiapvaca = True And lcfecha_antiguedad < lcFechaIni And lcFechaIni <= CDate(lcantiguedad) And lcFechaFin >= CDate(lcantiguedad) Then
                    Dim lnanio As Double = Decimal.Truncate(DateDiff(DateInterval.Day, lcfecha_antiguedad, lcPeriodo.FechaInicial.AddMonths(-2)) / 365)
                    ' Vacation days times daily salary times the f_pvaca percent; for example 12 ×
                    ' 400 × 25 / 100 = 1200. Cap1 then records the days used.
                    lcConceptos.Item("21").Total = (lnvacaciones * lcTraabajador.SueldoDiario) * (lnanosantiguedad / 100)
                    lcConceptos.Item("21").Cap1 = lnvacaciones
                    ' For company "009" the annual premium is turned into a per-day amount (Total
                    ' / 365) and the total is rebuilt as that amount times a day count.
                    If lcTraabajador.ClaveCompania.Trim = "009" Then
                        lcConceptos.Item("21").Cap3 = (lcConceptos.Item("21").Total) / 365
                        Dim lndias As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(lcfecha_antiguedad.Day.ToString() & "/" & lcfecha_antiguedad.Month.ToString & "/" & System.DateTime.Now.Year)) _
                                                        And CInt((lcPeriodo.FechaFinal >= CDate(lcfecha_antiguedad.Day.ToString() & "/" & lcfecha_antiguedad.Month.ToString & "/" & System.DateTime.Now.Year)) = True)
                        lcConceptos.Item("21").Total = lcConceptos.Item("21").Cap3 * lndias
                    End If
                    ' Same yearly exemption sharing as the proportional variant: full cap in the
                    ' year's first period, otherwise cap minus accumulated EX21, never below 0,
                    ' with equal text forms giving 0.
                    If lcConcep IsNot Nothing Then
                        lcConcepto = lcConcep.Item("EX21")
                        If lcPeriodo.IsAnioInicio Then
                            lnexentop21 = lnExento90
                        Else
                            If lnExento90.ToString.Trim = lcConcepto.AcumuladoAnual.ToString.Trim Then
                                lnexentop21 = 0
                            Else
                                lnexentop21 = lnExento90 - lcConcepto.AcumuladoAnual
                            End If
                        End If
                        If lnexentop21 < 0 Then lnexentop21 = 0
                        ' Exempt is the smaller of the remaining cap and the premium, and the rest
                        ' is taxable; a zero remainder leaves the whole premium taxable.
                        If lnexentop21 > lcConceptos.Item("21").Total Then
                            lcConceptos.Item("EX21").Total = lcConceptos.Item("21").Total
                            lcConceptos.Item("21").Exento = lcConceptos.Item("21").Total
                            lcConceptos.Item("21").Gravado = lcConceptos.Item("21").Total - lcConceptos.Item("21").Exento
                        ElseIf lnexentop21 > 0 Then
                            lcConceptos.Item("EX21").Total = lnexentop21
                            lcConceptos.Item("21").Exento = lnexentop21
                            lcConceptos.Item("21").Gravado = lcConceptos.Item("21").Total - lcConceptos.Item("21").Exento
                        ElseIf lnexentop21 = 0 Then
                            lcConceptos.Item("EX21").Total = 0
                            lcConceptos.Item("21").Exento = 0
                            lcConceptos.Item("21").Gravado = lcConceptos.Item("21").Total - lcConceptos.Item("21").Exento
                        End If
                    Else
                        ' Without annual data the per-period cap applies; a zero premium falls to
                        ' the else branch, which records the full cap as exempt.
                        If (lnExento90 > lcConceptos.Item("21").Total) And lcConceptos.Item("21").Total > 0 Then
                            lcConceptos.Item("EX21").Total = lcConceptos.Item("21").Total
                            lcConceptos.Item("PGR1").Total += (lcConceptos.Item("21").Total - lnExento90)
                            lcConceptos.Item("21").Exento = lcConceptos.Item("21").Total
                            lcConceptos.Item("21").Gravado = lcConceptos.Item("21").Total - lcConceptos.Item("21").Exento
                        Else
                            lcConceptos.Item("EX21").Total = lnExento90
                            lcConceptos.Item("21").Exento = lnExento90
                            lcConceptos.Item("21").Gravado = lcConceptos.Item("21").Total - lcConceptos.Item("21").Exento
                        End If
                    End If

                End If
                ' Runs for every non-delegated call, including periods with no anniversary, and
                ' adds whatever EX21 currently holds to the EXEN running total.
                lcConceptos.Item("EXEN").Total += lcConceptos.Item("EX21").Total
            End If


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Premium taken from captured values only: when concept 21 is not captured its Total keeps
    ''' whatever it already held, and only the exemption split is recalculated.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lcTrabajador As CLS_TRABAJADORc
                Dim lcPeriodo As CLS_PERIODO
                lcTrabajador = mTRABAJADOR
                lcPeriodo = mPERIODO
                Dim lcConceptosAnuales As CLS_COLLECTION_CONCEPTOS
                lcConceptosAnuales = mCONCEPTOSANUALES

                Dim lnExento90 As Double
                lnExento90 = CType(IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15), Double)

                If .Item("21").Capturado = True Then

                    ' With days in Cap1, Cap2 is overwritten with the worker's f_pvaca percent and
                    ' the premium is days × daily salary × that percent; otherwise Cap3 is used as
                    ' a ready amount.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = lcTrabajador.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * lcTrabajador.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If

                If lcConceptosAnuales IsNot Nothing Then
                    Dim lcConcepto As CLS_CONCEPTO
                    lcConcepto = lcConceptosAnuales.Item("EX21")

                    Dim lnExento3DF As Double

                    ' Remaining yearly exemption is the cap in the first period of the year and
                    ' cap minus accumulated EX21 afterwards, floored at 0 on the next line.
                    If lcPeriodo.IsAnioInicio Then
                        lnExento3DF = lnExento90
                    Else
                        lnExento3DF = lnExento90 - lcConcepto.AcumuladoAnual
                    End If
                    If lnExento3DF < 0 Then lnExento3DF = 0
                    ' Exempt is the smaller of the remaining cap and the premium; for example a
                    ' remaining 500 against 1200 gives 500 exempt and 700 taxable.
                    If lnExento3DF > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf lnExento3DF > 0 Then
                        .Item("EX21").Total = lnExento3DF
                        .Item("21").Exento = lnExento3DF
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual data the per-period cap is used, and a zero premium is
                    ' recorded with the full cap as exempt.
                    If lnExento90 > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += (.Item("21").Total - lnExento90)
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = lnExento90
                        .Item("21").Exento = lnExento90
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' Adds this period's EX21 to the EXEN running total.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prior-year vacation premium: the captured Cap1 amount is fully taxable and is added to PGR1;
    ''' if not captured, the existing Total is reused.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured concept sets a new total, so an uncaptured one carries whatever
                ' Total it already had into PGR1.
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

    ''' <summary>
    ''' Productivity bonus: the first non-zero of Cap1, Cap2 and Cap3 becomes the total; if all
    ''' three are zero the previous Total is kept.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If

                ' PGR1 accumulates, so the bonus is added on top of the other perceptions already
                ' summed there.
                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured Cap1 amount becomes the gratification total, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado = True Then
                    .Item("23").Total = .Item("23").Cap1
                End If

                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured discount amount, fully taxable; unlike the neighbouring concepts it is not added to
    ''' PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado = True Then
                    .Item("24").Total = .Item("24").Cap1
                End If

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incentive: same selection as the productivity bonus, the first non-zero of Cap1, Cap2 and
    ''' Cap3, added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Rent aid: the captured monthly amount in Cap1 is prorated by the days the worker is payable
    ''' in the period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim lcPeriodo As CLS_PERIODO
                lcPeriodo = mPERIODO
                Dim lcTrabajador As CLS_TRABAJADORc
                lcTrabajador = mTRABAJADOR

                Dim lnDias As Integer
                lnDias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim lnDiasRenta As Double
                ' Payable days are the worked, vacation, SEPD and pending counters minus the
                ' DIASF, DIASP and DIASS deductions; for example 15 + 0 + 0 + 0 − 1 = 14.
                lnDiasRenta = (.Item("DVIG").Total + .Item("DVAC").Total +
                                 .Item("SEPD").Total + .Item("DPEND").Total)
                lnDiasRenta = lnDiasRenta - (.Item("DIASF").Total +
                                               .Item("DIASP").Total + .Item("DIASS").Total)

                If .Item("27").Capturado = True Then
                    ' The divisor sets the daily rate: 30 for company "008", 15 for category "C",
                    ' otherwise the days in the month of the period start. For example Cap1 3000
                    ' with 15 days gives 1500, 3000 and 1451.61 (3000 / 31 × 15) respectively.
                    If lcTrabajador.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * lnDiasRenta
                    Else
                        If lcTrabajador.CategoriaFactor.Trim = "C" Then
                            .Item("27").Total = (.Item("27").Cap1 / 15) * lnDiasRenta
                        Else
                            .Item("27").Total = (.Item("27").Cap1 / lnDias) * lnDiasRenta
                        End If
                    End If
                End If

                ' An uncaptured rent aid keeps its previous Total, which is still added to PGR1
                ' and treated as fully taxable.
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fuel aid: the captured Cap1 amount becomes the total, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If

                .Item("PGR1").Total += .Item("27B").Total

                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
End Class
