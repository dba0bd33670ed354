' Computes vacation pay, proportional vacation, vacation premium and several captured earnings
' (productivity bonus, gratification, excess-payment discount, incentive, rent aid) for one worker
' and period. It writes into a collection of concepts indexed by code: each routine fills a
' concept's Total, splits it into Exento and Gravado, and usually adds to the running totals PGR1
' and EXEN. Call order matters, because the premium routines read concepts 20 and 20A, and p_20A
' marks concept 21 as captured with its daily factor. The premium exemption is capped at 15 daily
' UMA or minimum-wage units, less what the annual collection already records. Exceptions are shown
' in a message box and leave partial values.
Imports System.Data.OleDb
Imports ESPIRIT.LABOR
Imports ESPIRIT.ENTITY

Partial Public Class CLS_CRYSTAL_DRANORO
Implements I_FORMULARIO

#Region " Formulas Capitulo de Percepciones "


    '----------------------------------------------------------
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------
        'Purpose:   Calculo de la Vacaciones Vigentes
        'Facing:    Facturar Todo
        'Date:      02/Febrero/2008
        '----------------------------------------------------------
        '----------------------------------------------------------
        Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
        ' Local alias of mCONCEPTOS; the PERIODO parameter is not read anywhere in this routine.
        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

        ' Any exception is caught below and only reported, so later steps such as the PGR1update
        ' are skipped while Total may already be set.
        Try


            'Valida si viene capturado : 
            If CONCEPTOS("20").Capturado Then

                'TIENE DIAS CAPTURADOS, LO MULTIPLICO POR EL SUELDO: 
                If CONCEPTOS("20").Cap1 <> 0 Then

                    ' Captured days times daily salary, e.g. 6 days at 400 give 2,400; the same
                    ' day count is copied into DVAC as compensated vacation days.
                    CONCEPTOS("20").Total = CONCEPTOS("20").Cap1 * TRABAJADOR.SueldoDiario
                    'Para Dias Compensados : 
                    CONCEPTOS("DVAC").Cap1 = CONCEPTOS("20").Cap1

                Else

                    'RECIBI EL MONTO YA CALCULADO PERO OJO, TRAE PERCEPCION REGULAR COMPLETA
                    CONCEPTOS("20").Total = CONCEPTOS("20").Cap2

                End If

            ElseIf CONCEPTOS("DVAC").Total > 0 Then
                ' Not captured: the vacation days already counted in DVAC are paid instead, e.g.
                ' DVAC 3 at a daily salary of 500 gives 1,500, and Cap1 is filled so the receipt
                ' shows the days. With neither a capture nor DVAC days, Total keeps the value it
                ' already had.
                CONCEPTOS("20").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("DVAC").Total
                'Genero el cap1 para imprimir 
                CONCEPTOS("20").Cap1 = CONCEPTOS("DVAC").Total

            End If


            'SUMO A PERCEPCIONES TOTALES
            CONCEPTOS("PGR1").Total += CONCEPTOS("20").Total
            'Registro Gravables Y Exentos : 
            CONCEPTOS("20").Exento = 0
            ' Vacation pay is treated as fully taxable: Exento is forced to 0, so Gravado equals
            ' Total, including when Total is 0.
            CONCEPTOS("20").Gravado = CONCEPTOS("20").Total - CONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional vacation for the payroll days. It takes the yearly vacation days for the
    ''' worker's type and service year and divides them by 365. That factor is multiplied by the
    ''' payroll days (DNOM plus DPEND plus an optional compensated day) and by the daily salary. The
    ''' same factor is stored in concept 21, which is marked captured, so a later
    ''' p_21_PRIMA_VACACIONAL_ takes its captured branch. Nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            'Vacaciones Proporcionales, X Dias De Nomina: 20A

            'Recibo Referencias : 
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            '-------------> dias de un mes : 
            Dim DiasMes As Integer
            Dim DrsTabVaca() As DataRow
            Dim prpVACA As Double

            ' Length of the month that contains the period start, e.g. 31 for a period beginning
            ' in a 31-day month; only the compensated-day test below uses it.
            DiasMes = Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
            Dim numDiasCompensar As Integer = 0

            ' One extra day is compensated only when all five conditions hold: a 31-day month, a
            ' period category starting with Q, a month-end period, a worker type starting with C,
            ' and the PagoConfianza parameter set.
            If DiasMes = 31 And Mid(PERIODO.Categoria, 1, 1) = "Q" And PERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then

                ' This day is added to the payroll days further down, so it raises 20A by one
                ' day's share of the vacation factor.
                numDiasCompensar = 1


            End If

            ' AnioServ counts completed years of service plus one. A hire in December and a
            ' period ending the next January give 1, since the anniversary is not yet reached.
            Dim AnioServ As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            ' Looks up the integration-table rows for the worker's type and service year, with the
            ' year compared as quoted text in the filter.
            DrsTabVaca = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & AnioServ & "'")
            ' The factor starts at 0, so when no table row matches, concept 21's Cap1 and the 20A
            ' total both end up 0.
            prpVACA = 0.0
            ' If several rows match, only the first one is used.
            If DrsTabVaca.Length > 0 Then
                ' The value of dias_vacaciones is stored as an Integer, so a fractional value in
                ' the table would be rounded.
                Dim DiasVaca As Integer = DrsTabVaca(0)("dias_vacaciones")
                Dim PrimaVaca As Double = DrsTabVaca(0)("porcentaje_prima")
                ' Daily accrual factor, e.g. 12 vacation days give 12 / 365 ≈ 0.032877.
                prpVACA = DiasVaca / 365
            End If

            'DEVOLVER EL CALCULO : 
            'Grabar Factor de 2 decimales para imprimir, enviando dias : 
            CONCEPTOS("21").Cap1 = prpVACA
            'Grabo Como True la Captura de Prima Vacacional () : 
            CONCEPTOS("21").Capturado = True
            '--------------------------------------
            Dim prpDNOM As Double = CONCEPTOS("DNOM").Total + CONCEPTOS("DPEND").Total + numDiasCompensar

            CONCEPTOS("20A").Cap1 = prpVACA
            ' Example: a factor of 12/365 with DNOM 14, DPEND 0 and one compensated day gives 15
            ' days; at a daily salary of 500 that is 0.032877 × 15 × 500 ≈ 246.58.
            CONCEPTOS("20A").Total = prpVACA * prpDNOM * mTRABAJADOR.SueldoDiario

            'Registro Gravables Y Exentos : 
            CONCEPTOS("20A").Exento = 0
            ' All of 20A is taxable, and unlike p_20 its total is not added to PGR1.
            CONCEPTOS("20A").Gravado = CONCEPTOS("20A").Total

        Catch ex As Exception

            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)

        End Try

    End Function

    '----------------------------------------------------------
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------
        'Purpose:   Calculo de la Prima Vacacional
        'Facing:    Facturar Todo
        'Date:      02/Febrero/2008
        '----------------------------------------------------------

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            ' The annual collection is only passed on to the pattern routines; this method's own
            ' captured branch applies the full cap without looking at it.
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            'Para cara Ejercicio SAT : 
            Dim lMaximoVacaEX As Double = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


            'Valida si viene capturado : 
            If CONCEPTOS("21").Capturado Then

                'TIENE DIAS CAPTURADOS, LO MULTIPLICO POR EL SUELDO: 
                If CONCEPTOS("21").Cap1 <> 0 Then
                    ' Captured days times daily salary times premium percent, e.g. 12 days × 500 ×
                    ' 25 / 100 = 1,500.
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)

                ElseIf CONCEPTOS("21").Cap2 <> 0 Then

                    'RECIBI EL MONTO YA CALCULADO:
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2

                Else

                    ' Captured, but with neither days nor an amount: the premium is zero and the
                    ' exemption step below is skipped, so Exento and Gravado keep their previous
                    ' values.
                    CONCEPTOS("21").Total = 0

                End If

                'Calcular Exentos : 
                CONCEPTOS("EX21").Total = 0
                ' The cap is 15 daily UMA when the concept's Exento_UMA flag is set, otherwise 15
                ' daily minimum wages; e.g. a daily unit of 100 gives a cap of 1,500.
                If CONCEPTOS("21").Total <> 0 Then

                    ' Below the cap the whole premium is exempt.
                    If lMaximoVacaEX > CONCEPTOS("21").Total Then
                        CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                        CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("21").Total - lMaximoVacaEX)
                        CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    Else
                        ' At or above the cap only the cap is exempt, e.g. a premium of 2,000
                        ' against a cap of 1,500 gives Exento 1,500 and Gravado 500.
                        CONCEPTOS("EX21").Total = lMaximoVacaEX
                        CONCEPTOS("21").Exento = lMaximoVacaEX
                        CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                    End If

                End If

            Else

                ' Not captured: for company key 003 the anniversary routine runs only when
                ' CategoriaFactor is C, so key 003 with any other category computes nothing here.
                If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.CategoriaFactor.Trim = "C" Then
                    Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                End If


                'VERIFICAR SI ESTA EN EL PATRON : 
                If TRABAJADOR.ClaveCompania.Trim <> "003" Then

                    ' Other company keys follow the TipoPrimaVacacional parameter (P, A or C); any
                    ' other value leaves concept 21 untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then

                        ' The proportional routine reads the totals of 20 and 20A, so those
                        ' concepts must already be computed for this period.
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                        p_21_PRIMA_VACACIONAL_CAPTURADA_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

                    End If

                End If


            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional premium. By default it applies the worker's premium percent to the vacation pay
    ''' already held in concepts 20 and 20A. The exempt part is then limited to what remains of the
    ''' yearly cap after the exemption accumulated in the annual collection, and EX21 is added to
    ''' EXEN. The anniversary routine also delegates here for company key 003 with category S.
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

            Dim CONCEPTOEXENTOANUAL As CLS_CONCEPTO
            ' Same cap rule as in p_21_PRIMA_VACACIONAL_: 15 daily UMA or 15 daily minimum wages.
            Dim lMaximoVacaEX As Double = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            Dim lMaximoVacaEXDImporte As Double

            'Valida si viene capturado : 
            If CONCEPTOS("21").Capturado Then

                'TIENE DIAS CAPTURADOS, LO MULTIPLICO POR EL SUELDO: 
                If CONCEPTOS("21").Cap1 <> 0 Then
                    ' Captured options are tried in order: days in Cap1, then a fixed amount in
                    ' Cap2, then a percent in Cap3 applied to concepts 20 plus 20A; e.g. Cap3 25
                    ' on 20 and 20A totalling 4,000 gives 1,000.
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (TRABAJADOR.f_pvaca / 100)

                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    'RECIBI EL MONTO YA CALCULADO:

                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2

                ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                    'Captura el porcentaje de prima vacacional acumulado:
                    CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (CONCEPTOS("21").Cap3 / 100)

                Else

                    ' With nothing captured the premium is zero, but the exemption split below
                    ' still runs on that zero total.
                    CONCEPTOS("21").Total = 0

                End If

            Else

                'CALCULO PRIMA VACACIONAL DE DIAS PROPORCIONALES A CARGO DE EMPRESA: 
                CONCEPTOS("21").Total = (CONCEPTOS("20").Total + CONCEPTOS("20A").Total) * (TRABAJADOR.f_pvaca / 100)
                ' For printing, Cap1 records the sum of the Cap1 values of concepts 20 and 20A.
                CONCEPTOS("21").Cap1 = CONCEPTOS("20").Cap1 + CONCEPTOS("20A").Cap1

            End If

            '-----------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------------

            If CONCEPTOSANUALES IsNot Nothing Then

                ' The annual collection must contain EX21, whose AcumuladoAnual is the exemption
                ' already accumulated for the year.
                CONCEPTOEXENTOANUAL = CONCEPTOSANUALES("EX21")

                ' In the first period of the year the full cap is available. Otherwise the
                ' remainder is the cap minus the accumulated amount, e.g. a cap of 1,500 with
                ' 1,200 accumulated leaves 300.
                If PERIODO.IsAnioInicio Then
                    lMaximoVacaEXDImporte = lMaximoVacaEX
                Else
                    ' When both numbers print identically the remainder is set to 0 directly,
                    ' without subtracting.
                    If lMaximoVacaEX.ToString = CONCEPTOEXENTOANUAL.AcumuladoAnual.ToString Then
                        lMaximoVacaEXDImporte = 0
                    Else
                        lMaximoVacaEXDImporte = lMaximoVacaEX - CONCEPTOEXENTOANUAL.AcumuladoAnual
                    End If
                End If

                ' A negative remainder (accumulated above the cap) is floored to 0, which leads to
                ' the last branch, where nothing is exempt.
                If lMaximoVacaEXDImporte < 0 Then lMaximoVacaEXDImporte = 0
                ' If the remainder exceeds the premium, the whole premium is exempt.
                If lMaximoVacaEXDImporte > CONCEPTOS("21").Total Then

                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                ElseIf lMaximoVacaEXDImporte > 0 Then

                    ' If the remainder is positive but not above the premium, only the remainder
                    ' is exempt, e.g. a remainder of 300 on a premium of 1,000 gives Exento 300
                    ' and Gravado 700.
                    CONCEPTOS("EX21").Total = lMaximoVacaEXDImporte
                    CONCEPTOS("21").Exento = lMaximoVacaEXDImporte
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                Else

                    CONCEPTOS("EX21").Total = 0
                    CONCEPTOS("21").Exento = 0
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                End If
            Else
                ' Without an annual collection, the full cap is applied to this period alone.
                If lMaximoVacaEX > CONCEPTOS("21").Total Then

                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("21").Total - lMaximoVacaEX)
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                Else

                    CONCEPTOS("EX21").Total = lMaximoVacaEX
                    CONCEPTOS("21").Exento = lMaximoVacaEX
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                End If

            End If
            '-----------------------------------------------------------------------------------------
            '-----------------------------------------------------------------------------------------

            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary premium. It pays the whole year's premium (f_vaca days × daily salary × f_pvaca
    ''' percent) in the period whose payment window contains the worker's hire anniversary in the
    ''' current fiscal year. Outside that window concept 21 is left untouched, but EX21 is still
    ''' added to EXEN. Company key 003 with category S goes to the proportional routine instead.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            If TRABAJADOR.ClaveCompania.Trim = "003" And TRABAJADOR.CategoriaFactor = "S" Then

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(TRABAJADOR, PERIODO, CONCEPTOS, CONCEPTOSANUALES)

            Else

                Dim CONCEPTOEXENTOANUAL As CLS_CONCEPTO
                Dim iNuevosVacacionesDias As Integer = 0
                Dim iNuevosVacacionesPrima As Integer = 0

                Dim lMaximoVacaEXDImporte As Double
                Dim lMaximoVacaEX As Double = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                'ANTIGUEDAD EN DIAS, CALCULA EL ANO COMPLETO, VIGENCIA DE LAS VACACIONES, Y LE DA SU MONTO. : 
                Dim vIngreso As Date = IIf(TRABAJADOR.FechaIngreso = Date.MinValue, TRABAJADOR.FechaAlta, TRABAJADOR.FechaIngreso)

                ' The hire date comes from FechaAlta when FechaIngreso is Date.MinValue. A hire on
                ' 29 February moves to the 28th when the period is not in a leap year, so the
                ' anniversary text built next is a valid date.
                If Not PERIODO.IsBisiesto And vIngreso.Day.ToString = "29" And vIngreso.Month.ToString = "2" Then
                    vIngreso = vIngreso.AddDays(-1)
                End If

                'Fecha de Pago de Prima Vacacional : 
                Dim FechaPago As String = vIngreso.Day.ToString & "/" & vIngreso.Month.ToString & "/" & PERIODO.Ejercicio.ToString.Trim

                ' The anniversary text is day/month/fiscal-year, e.g. hire day 5 of month 3 gives
                ' 5/3 followed by Ejercicio; it is converted to a date when compared below.
                Dim frcFECHA_INICIAL As Date
                Dim frcFECHA_FINAl As Date
                ' The flag stays False unless Frecuencia_PrimaVac opens a window for this period;
                ' while it is False, no premium is computed.
                Dim frcCALCULO As Boolean = False
                Dim iANTIGUEDAD As Double
                Dim dIMPORTE_PRIMA_VAC As Double


                'Verificación si es pago anticipado : 
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then

                    ' Frequency PA uses the period itself as the window, so the premium is paid in
                    ' the period that contains the anniversary.
                    frcFECHA_INICIAL = PERIODO.FechaInicial
                    frcFECHA_FINAl = PERIODO.FechaFinal
                    frcCALCULO = True

                End If

                'VERIFICO MES O PAGO INICIAL, PARA CALCULAR EL PAGO COMPLETO DE PRIMA VACACIONAL, Y EVITAR LA SUMA (NUEVA QUE NO CORRESPONDE) : 
                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                    ' Frequencies IM and FM use the whole accumulation month as the window, built
                    ' from day/month/year text.
                    frcFECHA_INICIAL = "1" & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio
                    frcFECHA_FINAl = PERIODO.Dias_Mes & "/" & PERIODO.MesAcumula & "/" & PERIODO.Ejercicio

                    ' The month window is active only in the month's first period (IM) or last
                    ' period (FM), so the full premium is paid once per month instead of being
                    ' added again in each period.
                    If PERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then frcCALCULO = True
                    If PERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then frcCALCULO = True

                End If


                ' The worker record's vacation days and premium percent are used as they stand,
                ' not the service-year table that p_20A reads.
                iNuevosVacacionesDias = TRABAJADOR.f_vaca
                iNuevosVacacionesPrima = TRABAJADOR.f_pvaca

                ' Pays only when a window is active, the hire date precedes the window start, and
                ' the anniversary falls inside the window with both ends included; e.g. a PA
                ' window of days 1–15 of month 3 with the anniversary on day 5 of month 3 pays.
                If frcCALCULO And vIngreso < frcFECHA_INICIAL And frcFECHA_INICIAL <= FechaPago And frcFECHA_FINAl >= FechaPago Then

                    '----------------------------------------------------------------
                    'OBTIENE EL CUMPLIMIENTO DE LAS VACACIONES, PARA DEFINIR EN QUE DIAS Y EN QUE PRIMA : 
                    iANTIGUEDAD = CDbl(Decimal.Truncate(CDec(DateDiff(DateInterval.Day, vIngreso, PERIODO.FechaInicial.AddMonths(-2)) / 365)))
                    '----------------------------------------------------------------

                    CONCEPTOS("21").Total = iNuevosVacacionesDias * TRABAJADOR.SueldoDiario * (iNuevosVacacionesPrima / 100)
                    ' The total just set is days × daily salary × percent, e.g. 12 × 500 × 25 /
                    ' 100 = 1,500, and Cap1 keeps the days for printing.
                    CONCEPTOS("21").Cap1 = iNuevosVacacionesDias


                    If TRABAJADOR.ClaveCompania.Trim = "009" Then

                        ' For company key 009 the yearly premium is turned into a daily share,
                        ' e.g. 1,500 / 365 ≈ 4.11, which the next lines multiply by a day count.
                        CONCEPTOS("21").Cap3 = CONCEPTOS("21").Total / 365
                        Dim dias2pay As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(FechaPago)) And ((PERIODO.FechaFinal >= CDate(FechaPago)))

                        CONCEPTOS("21").Total = CONCEPTOS("21").Cap3 * dias2pay

                    End If

                    ' Same yearly-cap split as in the proportional routine: the remainder after
                    ' EX21's annual accumulation decides the exempt part, and it is floored at 0.
                    If CONCEPTOSANUALES IsNot Nothing Then

                        CONCEPTOEXENTOANUAL = CONCEPTOSANUALES("EX21")

                        If PERIODO.IsAnioInicio Then
                            lMaximoVacaEXDImporte = lMaximoVacaEX
                        Else
                            If lMaximoVacaEX.ToString.Trim = CONCEPTOEXENTOANUAL.AcumuladoAnual.ToString.Trim Then
                                lMaximoVacaEXDImporte = 0
                            Else
                                lMaximoVacaEXDImporte = lMaximoVacaEX - CONCEPTOEXENTOANUAL.AcumuladoAnual
                            End If
                        End If

                        If lMaximoVacaEXDImporte < 0 Then lMaximoVacaEXDImporte = 0
                        If lMaximoVacaEXDImporte > CONCEPTOS("21").Total Then

                            CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                            CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                        ElseIf lMaximoVacaEXDImporte > 0 Then

                            CONCEPTOS("EX21").Total = lMaximoVacaEXDImporte
                            CONCEPTOS("21").Exento = lMaximoVacaEXDImporte
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                        ElseIf lMaximoVacaEXDImporte = 0 Then

                            CONCEPTOS("EX21").Total = 0
                            CONCEPTOS("21").Exento = 0
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                        End If

                    Else
                        ' Without an annual collection: above the cap only the cap is exempt and
                        ' the excess is added to PGR1, e.g. 2,000 against a cap of 1,500 adds 500;
                        ' otherwise the whole premium is exempt.
                        If CONCEPTOS("21").Total > lMaximoVacaEX Then

                            CONCEPTOS("EX21").Total = lMaximoVacaEX
                            CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("21").Total - lMaximoVacaEX)
                            CONCEPTOS("21").Exento = lMaximoVacaEX
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento


                        Else

                            CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                            CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                            CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                        End If
                    End If

                End If

                'Validaciones varias :

                CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total

            End If

        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Captured premium pattern. It takes Cap1 days with the worker's percent, or Cap3 as a ready
    ''' amount, then applies the same yearly exemption split as the other routines and adds EX21 to
    ''' EXEN. When concept 21 is not captured, its existing Total is split as it stands.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, _
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try


            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO

            Dim CONCEPTOEXENTOANUAL As CLS_CONCEPTO

            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            'Para cara Ejercicio SAT : 
            Dim lMaximoVacaEXDImporte As Double
            Dim lMaximoVacaEX As Double = IIf(CONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            'Valida si viene capturado : 
            If CONCEPTOS("21").Capturado Then 'TIENE DIAS CAPTURADOS, LO MULTIPLICO POR EL SUELDO: 

                If CONCEPTOS("21").Cap1 <> 0 Then

                    ' Cap2 is overwritten with the worker's percent so it shows on the receipt;
                    ' e.g. 10 days × 400 × 25 / 100 gives 1,000.
                    CONCEPTOS("21").Cap2 = TRABAJADOR.f_pvaca 'Porcentaje
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * (CONCEPTOS("21").Cap2 / 100)

                Else
                    'RECIBI EL MONTO YA CALCULADO:
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap3

                End If

            End If


            If CONCEPTOSANUALES IsNot Nothing Then

                CONCEPTOEXENTOANUAL = CONCEPTOSANUALES("EX21")

                If PERIODO.IsAnioInicio Then
                    lMaximoVacaEXDImporte = lMaximoVacaEX
                Else
                    ' There is no textual-equality shortcut here; a remainder at or below zero
                    ' still ends with nothing exempt, because of the floor on the next line.
                    lMaximoVacaEXDImporte = lMaximoVacaEX - CONCEPTOEXENTOANUAL.AcumuladoAnual
                End If

                If lMaximoVacaEXDImporte < 0 Then lMaximoVacaEXDImporte = 0
                If lMaximoVacaEXDImporte > CONCEPTOS("21").Total Then

                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                ElseIf lMaximoVacaEXDImporte > 0 Then

                    CONCEPTOS("EX21").Total = lMaximoVacaEXDImporte
                    CONCEPTOS("21").Exento = lMaximoVacaEXDImporte
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                Else

                    CONCEPTOS("EX21").Total = 0
                    CONCEPTOS("21").Exento = 0
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                End If
            Else
                ' Without an annual collection the full cap applies, with all of the premium
                ' exempt when it is below the cap.
                If lMaximoVacaEX > CONCEPTOS("21").Total Then

                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Total + (CONCEPTOS("21").Total - lMaximoVacaEX)
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                Else

                    CONCEPTOS("EX21").Total = lMaximoVacaEX
                    CONCEPTOS("21").Exento = lMaximoVacaEX
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento

                End If
            End If

            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    '----------------------------------------------------------
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------
        'Purpose:   Calculo de la Prima de vacaciones de EJERCICIO ANTERIOR
        'Facing:    Facturar Todo
        'Date:      06/Febrero/2008
        '----------------------------------------------------------
        '----------------------------------------------------------


        Try
            ' Prior-year premium: a captured Cap1 is taken as the amount. It is added to PGR1 and
            ' fully taxable, and when not captured the existing Total is still added.
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'Valida si viene capturado : 
            If CONCEPTOS("21A").Capturado Then
                CONCEPTOS("21A").Total = CONCEPTOS("21A").Cap1
            End If
            'SUMO A PERCEPCIONES TOTALES
            CONCEPTOS("PGR1").Total += CONCEPTOS("21A").Total
            'Registro Gravables Y Exentos : 
            CONCEPTOS("21A").Exento = 0
            CONCEPTOS("21A").Gravado = CONCEPTOS("21A").Total - CONCEPTOS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------
        'Purpose:   Calculo del Premio por productividad
        'Facing:    Facturar Todo
        'Date:      06/Febrero/2008
        '----------------------------------------------------------

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The first non-zero capture wins: Cap1, then Cap2, then Cap3; e.g. Cap1 0 and Cap2
            ' 800 give 800. If all three are zero, Total is unchanged.
            If CONCEPTOS("22").Cap1 <> 0 Then : CONCEPTOS("22").Total = CONCEPTOS("22").Cap1
            ElseIf CONCEPTOS("22").Cap2 <> 0 Then : CONCEPTOS("22").Total = CONCEPTOS("22").Cap2
            ElseIf CONCEPTOS("22").Cap3 <> 0 Then : CONCEPTOS("22").Total = CONCEPTOS("22").Cap3
            End If

            'SUMO A PERCEPCIONES TOTALES
            CONCEPTOS("PGR1").Total += CONCEPTOS("22").Total
            'Registro Gravables Y Exentos : 
            CONCEPTOS("22").Exento = 0
            ' Fully taxable; the amount was already added to PGR1 above.
            CONCEPTOS("22").Gravado = CONCEPTOS("22").Total - CONCEPTOS("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------
        'Purpose:   Calculo del concepto de percepcion previo al 10 de mayo
        'Facing:    Facturar Todo
        'Date:      15/Febrero/2008
        '----------------------------------------------------------

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'Valida si viene capturado : 
            If CONCEPTOS("23").Capturado Then
                ' A captured Cap1 is the gratification amount, added to PGR1 and fully taxable.
                CONCEPTOS("23").Total = CONCEPTOS("23").Cap1
            End If
            'SUMO A PERCEPCIONES TOTALES
            CONCEPTOS("PGR1").Total += CONCEPTOS("23").Total
            'Registro Gravables Y Exentos : 
            CONCEPTOS("23").Exento = 0
            CONCEPTOS("23").Gravado = CONCEPTOS("23").Total - CONCEPTOS("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------
        'Purpose:   Calculo del Descuento por pago en exceso
        'Facing:    Facturar Todo
        'Date:      06/Febrero/2008
        '----------------------------------------------------------

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("24").Capturado Then
                ' The captured amount is negated so that the discount subtracts, e.g. Cap1 250
                ' gives −250, and Gravado becomes negative as well. Unlike the other concepts, it
                ' is not added to PGR1.
                CONCEPTOS("24").Total = CONCEPTOS("24").Cap1 * -1
            End If
            'Registro Gravables Y Exentos : 
            CONCEPTOS("24").Exento = 0
            CONCEPTOS("24").Gravado = CONCEPTOS("24").Total - CONCEPTOS("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------
        'Purpose:   Calculo del Incentivo
        'Facing:    Facturar Todo
        'Date:      02/Marzo/2009
        '----------------------------------------------------------

        Try
            ' Same capture order as concept 22: the first non-zero of Cap1, Cap2 and Cap3 becomes
            ' Total.
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '-----> Captura del 1 al 3<-------'
            If CONCEPTOS("25").Cap1 <> 0 Then : CONCEPTOS("25").Total = CONCEPTOS("25").Cap1
            ElseIf CONCEPTOS("25").Cap2 <> 0 Then : CONCEPTOS("25").Total = CONCEPTOS("25").Cap2
            ElseIf CONCEPTOS("25").Cap3 <> 0 Then : CONCEPTOS("25").Total = CONCEPTOS("25").Cap3
            End If
            '----------------------------------------'

            'SUMO A PERCEPCIONES TOTALES
            CONCEPTOS("PGR1").Total += CONCEPTOS("25").Total

            'Registro Gravables Y Exentos : 
            CONCEPTOS("25").Exento = 0
            ' Fully taxable; the amount was already added to PGR1 above.
            CONCEPTOS("25").Gravado = CONCEPTOS("25").Total - CONCEPTOS("25").Exento
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    '----------------------------------------------------------
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
    ByVal mPERIODO As CLS_PERIODO, _
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '----------------------------------------------------------
        'Purpose:   Calculo de la Ayuda de Renta
        'Facing:    Facturar Todo
        'Date:      06/Febrero/2008
        '----------------------------------------------------------

        Try
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim DiasMes As Integer
            Dim dDias As Double

            'Determinar los dias en el mes
            DiasMes = Date.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)

            ' Days for the rent aid: DVIG + DVAC + SEPD + DPEND, minus DIASF + DIASP + DIASS; e.g.
            ' 15 + 0 + 0 + 0 − 2 = 13.
            dDias = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total + CONCEPTOS("DPEND").Total
            dDias = dDias - (CONCEPTOS("DIASF").Total + CONCEPTOS("DIASP").Total + CONCEPTOS("DIASS").Total)

            If CONCEPTOS("27").Capturado Then

                ' The captured monthly amount is prorated by day: divided by 30 for company key
                ' 008, by 15 when CategoriaFactor is C, and otherwise by the days in the period's
                ' starting month; e.g. 3,000 / 30 × 13 = 1,300.
                If TRABAJADOR.ClaveCompania.Trim = "008" Then
                    CONCEPTOS("27").Total = CONCEPTOS("27").Cap1 / 30 * dDias
                ElseIf TRABAJADOR.CategoriaFactor.Trim = "C" Then
                    CONCEPTOS("27").Total = CONCEPTOS("27").Cap1 / 15 * dDias
                Else
                    ' If the computed day count is negative, the total comes out negative as well.
                    CONCEPTOS("27").Total = CONCEPTOS("27").Cap1 / DiasMes * dDias
                End If


            End If

            'SUMO A PERCEPCIONES TOTALES
            CONCEPTOS("PGR1").Total += CONCEPTOS("27").Total

            'Registro Gravables Y Exentos : 
            CONCEPTOS("27").Exento = 0
            ' Fully taxable; the prorated amount was already added to PGR1.
            CONCEPTOS("27").Gravado = CONCEPTOS("27").Total - CONCEPTOS("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

#End Region

    End Class
