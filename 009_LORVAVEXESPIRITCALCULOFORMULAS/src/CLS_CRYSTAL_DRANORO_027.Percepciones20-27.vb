' Computes earnings concepts 20 through 27 for one worker and period by reading and writing
' entries of a concept collection keyed by code. Each method sets an entry's Total and then its
' Exento/Gravado split, and several add the total to the PGR1 entry. For concept 21,
' p_21_PRIMA_VACACIONAL_ either prices a captured prima itself or hands off, by company code and
' gPARAMS02.TipoPrimaVacacional, to a proportional, anniversary or captured variant. Those
' variants cap the exempt part at fifteen days of UMA_Diario or SalarioMinimoDf, net of the year's
' EX21 accumulation when an annual collection is passed, and add EX21 to EXEN. The proportional
' variant reads totals of 20 and 20A, and p_20A_VacacionesProporcionNom marks 21 as captured, so
' call order changes results.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports MinetraLogic

Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 20 from captured days or a captured amount, or from DVAC days when nothing
    ''' was captured, then adds it to PGR1 and marks it fully gravado. Example: Cap1 = 6 and
    ''' SueldoDiario = 400 give Total 2400, and 6 is copied into DVAC.Cap1. When not captured and
    ''' DVAC.Total is 0 or less, Total keeps whatever it already held.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Any exception, such as a code missing from the collection, is shown in a message box and
        ' the remaining steps are skipped, so writes made before it stay in place; every method in
        ' this class handles errors this way.
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else

                            ' With no captured days, Cap2 is taken as the amount itself and is not
                            ' multiplied by the daily wage.
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' DVAC.Total serves as the day count and is written back to 20.Cap1, which
                        ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_ reads when it derives 21.Cap1.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If


                    ' Added to PGR1 on every call, even when Total was not changed above, so
                    ' running this twice on one collection adds it twice.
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
    ''' Computes proportional vacation pay: the table's vacation days per year as a fraction of 365,
    ''' times paid days (DNOM + DPEND plus an optional adjustment day), times SueldoDiario, all
    ''' gravado. It also writes the same fraction into 21.Cap1 and sets 21 as captured, so a later
    ''' p_21_PRIMA_VACACIONAL_ on this collection takes its captured branch and uses this fraction
    ''' as its day count.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '20A) VACACIONES PROPORCIONAL  EN NÓMINA
        'D.Check ON/OFF
        'E.IE [ DNOM + DPEND]  * F.Check ON/OFF * (I.Check ON/OFF/365)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Length of the month holding the period's start date, used only to test
                        ' for a 31-day month.
                        Dim mDias_mes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mAjuste_a_31_para_pago_de_confianza As Integer = 0
                        ' The extra day is paid only when all five hold: a 31-day month, a
                        ' Categoria starting with Q, the month's last period, a TipoTrabajador
                        ' starting with C, and gPARAMS02.PagoConfianza set. VB And does not
                        ' short-circuit, so every part is evaluated.
                        If (mDias_mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                            mAjuste_a_31_para_pago_de_confianza = 1
                        End If
                        ' Completed years of service are counted, and one is added. A worker
                        ' hired in December, with the period ending in January of the next year,
                        ' gets 0 + 1 = 1.
                        Dim mantiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Finds the row for the trimmed worker type and seniority year; antiguedad
                        ' is compared as quoted text, and only the first matching row is used.
                        Dim tipos() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mantiguedad & "'")
                        Dim mpvaca_tabla As Double = 0
                        ' With no matching row the fraction stays 0, so 20A.Total and 21.Cap1 both
                        ' end up 0.
                        If tipos.Length > 0 Then
                            Dim mdias_vacaciones As Integer = tipos(0)("dias_vacaciones")
                            Dim mprima_v_tabla As Double = tipos(0)("porcentaje_prima")
                            ' The / operator divides in floating point, so 12 days give 12 / 365 ≈
                            ' 0.03288 rather than 0.
                            mpvaca_tabla = mdias_vacaciones / 365
                        End If
                        .Item("21").Cap1 = mpvaca_tabla
                        .Item("21").Capturado = True
                        .Item("20A").Cap1 = mpvaca_tabla

                        ' Example: fraction 0.03288, DNOM 15, DPEND 0, adjustment 1 and
                        ' SueldoDiario 500 give 0.03288 × 16 × 500 ≈ 263.01.
                        .Item("20A").Total = mpvaca_tabla * (.Item("DNOM").Total + .Item("DPEND").Total + mAjuste_a_31_para_pago_de_confianza) * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Entry point for concept 21. A captured prima is priced here from days (Cap1, with f_pvaca as
    ''' the percentage) or pesos (Cap2) and split against a fifteen-day cap; an uncaptured one is
    ''' handed to a variant method chosen by company code and gPARAMS02.TipoPrimaVacacional.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        '21) PRIMA VACACIONAL [Se revisa]
        '    A. Basado en la Cantidad Original
        '    B. Obtenemos el 50% del DF
        '    C. Verificamos si la Prima esta capturada en 1, 2 o dias
        '    D. Si esta en 1 
        '    E. El Monto de la Prima = Dias * SueldoDiario * PorPrimaVac
        '    F. Si esta en Pesos
        '    G. El Monto de la Prima = Dias
        '    I. Si el Monto - 50% DF es Negativo = El Monto es EXEN
        '    K. Si el Monto - 50% DF es Positivo = EXEN(50% del DF), GRAV(resta)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            ' The cap is fifteen days of UMA_Diario when the entry's Exento_UMA
                            ' flag is set, otherwise fifteen days of SalarioMinimoDf; UMA_Diario
                            ' 100 gives 1500. IIf evaluates both branches before choosing.
                            Dim mUMA_QUINCENA As Double = IIf(CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then    'Dias
                                    ' Example: 12 days × 500 × 25/100 = 1500.
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then  'pesos
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If

                                ' EX21 is reset first so that a zero total leaves nothing exempt.
                                .Item("EX21").Total = 0
                                If .Item("21").Total <> 0 Then
                                    ' A total under the cap is wholly exempt; otherwise exactly
                                    ' the cap is exempt and the rest gravado, so cap 1500 and
                                    ' total 2000 give Exento 1500 and Gravado 500. A total equal
                                    ' to the cap goes to the second branch with the same result.
                                    If mUMA_QUINCENA > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - mUMA_QUINCENA)
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    Else
                                        .Item("EX21").Total = mUMA_QUINCENA
                                        .Item("21").Exento = mUMA_QUINCENA
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    End If
                                End If
                            Else
                                'no hay prima vacacional capturada
                                'calcularla segun el tipo
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    ' Company 003 with CategoriaFactor C always uses the
                                    ' anniversary variant, whatever TipoPrimaVacacional says.
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                                End If

                                ' Company 003 never reaches the TipoPrimaVacacional switch, so for
                                ' 003 with a category other than C nothing is computed here.
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then

                                    ' Only P, A and C are handled; any other value leaves concept
                                    ' 21 untouched.
                                    If gPARAMS02.TipoPrimaVacacional = "P" Then
                                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                    End If
                                End If

                            End If

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes concept 21 as a percentage of vacation pay already stored in 20 and 20A, so
    ''' p_20_VACACIONES_ and p_20A_VacacionesProporcionNom must run first. The exempt part is
    ''' limited by the fifteen-day cap minus the year's EX21 accumulation when an annual collection
    ''' is passed, or by the cap alone otherwise, and EX21 is then added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        '21) PRIMA VACACIONAL [Se revisa]
        '    A. Basado en la Cantidad Original
        '    B. Obtenemos el 50% del DF
        '    C. Verificamos si la Prima esta capturada en 1, 2, 3 o dias
        '    D. Si esta en 1 
        '    E. El Monto de la Prima = Dias * SueldoDiario * PorPrimaVac
        '    F. Si esta en Pesos
        '    G. El Monto de la Prima = Dias
        '    H. Si esta en porcentaje
        '    I. El Monto de la Prima = Suma de las percepciones Gravadas * porcentaje de prima
        '    J. Si el Monto - 50% DF es Negativo = El Monto es EXEN
        '    K. Si el Month - 50% DF es Positivo = EXEN(50% del DF), GRAV(resta)
        '    H. Verificar el anexo de prima vacacional

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim mUMA_QUINCENA As Double = IIf(CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then    'Dias
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then  'pesos
                                    .Item("21").Total = .Item("21").Cap2
                                ' Cap3 is a percentage of the vacation totals: 20 = 2400, 20A =
                                ' 263.01 and Cap3 = 25 give 665.75.
                                ElseIf .Item("21").Cap3 <> 0 Then  'porcentaje
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If

                            Else  'si no la capturaron, calcularla
                                ' When not captured, f_pvaca is the percentage, and Cap1 records
                                ' the combined day figures of 20 and 20A.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                            End If

                            ' With an annual collection, the exemption still available is whatever
                            ' remains of the cap after EX21.AcumuladoAnual.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim mEX21 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                Dim mUMA_CALCULO As Double

                                ' In the year's first period the full cap is available, whatever
                                ' the accumulated figure.
                                If mPERIODO.IsAnioInicio Then
                                    mUMA_CALCULO = mUMA_QUINCENA
                                Else
                                    ' Matching text forms of the cap and the accumulated amount
                                    ' give zero remaining; otherwise the plain difference is used,
                                    ' which can be negative and is clamped to 0 below.
                                    If mUMA_QUINCENA.ToString = mEX21.AcumuladoAnual.ToString Then
                                        mUMA_CALCULO = 0
                                    Else
                                        mUMA_CALCULO = mUMA_QUINCENA - mEX21.AcumuladoAnual

                                    End If
                                End If

                                If mUMA_CALCULO < 0 Then mUMA_CALCULO = 0

                                ' Remaining above the total makes it all exempt; a positive
                                ' remaining no larger than the total is exempt with the rest
                                ' gravado; zero remaining leaves it all gravado. Example: cap
                                ' 1500, accumulated 1000 and total 800 give Exento 500 and Gravado
                                ' 300.
                                If mUMA_CALCULO > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf mUMA_CALCULO > 0 Then
                                    .Item("EX21").Total = mUMA_CALCULO
                                    .Item("21").Exento = mUMA_CALCULO
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else    'ORIGINAL
                                ' Without an annual collection only the cap for this call applies.
                                If mUMA_QUINCENA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - mUMA_QUINCENA)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                Else
                                    .Item("EX21").Total = mUMA_QUINCENA
                                    .Item("21").Exento = mUMA_QUINCENA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                End If
                            End If

                            ' EX21 is added to EXEN once per call, so a second call on the same
                            ' collection counts it again.
                            .Item("EXEN").Total += .Item("EX21").Total

                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Pays concept 21 only when the hiring anniversary in the period's Ejercicio falls inside a
    ''' window chosen by gPARAMS02.Frecuencia_PrimaVac and the hire date is before that window
    ''' starts. The amount is f_vaca days × SueldoDiario × f_pvaca percent, split into exempt and
    ''' gravado the same way as the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        'ESTE MODO CALCULA PRIMAS PARA CONTRATOS PARA FECHAS
        'DE ANIVERSARIO EN MESES NO QUINCENALES
        '1.-obtener la antiguedad del trabajdor
        '2.-obtener las fechas o losperiodos a calcular
        '  las primas.
        '3.-validar si se puede procesar la prima con la fecha
        '  de generacion del periodo.
        Dim mANTIGUEDAD As Integer = 0
        Dim mANIOS_CALCULO As Integer = 0

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' Company 003 with CategoriaFactor exactly S (not trimmed) goes to the
                        ' proportional variant, and Exit Function skips the EXEN addition at the
                        ' end, which that variant has already made.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Exit Function

                        End If

                        Dim mUMA_QUINCENA As Double = IIf(CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' A FechaIngreso equal to the default Date value falls back to FechaAlta.
                        Dim mFecha As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                        ' In a non-leap period a 29 February hire date becomes 28 February, so the
                        ' anniversary text below forms a valid date.
                        If .IsBisiesto = False Then

                            If mFecha.Day.ToString = "29" And mFecha.Month.ToString = "2" Then
                                mFecha = mFecha.AddDays(-1)

                            End If
                        End If

                        ' The anniversary is built as day/month/year text; the later conversions
                        ' to Date read it through the current culture, so they depend on a
                        ' day-first date format.
                        Dim strFecha_Prima As String = mFecha.Day.ToString & "/" & mFecha.Month.ToString & "/" & .Ejercicio.ToString.Trim
                        Dim mfechaprimainicial As Date
                        Dim mfechaprimafinal As Date
                        Dim mValidacionDeFechas_PrimaVac As Boolean = False
                        ' PA: the window is the period itself and is always eligible.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then

                            mfechaprimainicial = .FechaInicial
                            mfechaprimafinal = .FechaFinal
                            mValidacionDeFechas_PrimaVac = True
                        End If
                        ' IM and FM: the window is the whole MesAcumula month, but only the
                        ' month's first period (IM) or last period (FM) is eligible. Any other
                        ' frequency leaves the flag False, so no prima is computed.
                        If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                            mfechaprimainicial = "1/" & .MesAcumula & "/" & .Ejercicio
                            mfechaprimafinal = .Dias_Mes & "/" & .MesAcumula & "/" & .Ejercicio

                            If .IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                mValidacionDeFechas_PrimaVac = True

                            End If
                            If .IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                mValidacionDeFechas_PrimaVac = True

                            End If

                        End If

                        mANTIGUEDAD = mTRABAJADOR.f_vaca
                        Dim mPiezasPrima As Integer = mTRABAJADOR.f_pvaca
                        ' Example with PA: for a period from the 1st to the 15th and a hire two
                        ' years earlier on the 10th, the anniversary lies in the window and the
                        ' hire date precedes its start, so the prima is paid. A worker hired
                        ' inside this same window fails the mFecha < mfechaprimainicial test.
                        If mValidacionDeFechas_PrimaVac And mFecha < mfechaprimainicial And mfechaprimainicial <= CType(strFecha_Prima, Date) And mfechaprimafinal >= CType(strFecha_Prima, Date) Then
                            'esta regla es para que los trabajadores que cumplen año y que ingresaron
                            'en el mes de calculo con una fecha mayor unicamente pasen si el primer dia
                            '   del provisional que es dd/mm en el contador la prima vacacional cuando inicia calculo la prima
                            'esta regla aplica para negoceros en donde su prima empieza a calcularse
                            'desde primero del mes aunque haya un descanzo anticpado por ejemplo
                            '20/05/2019 ---->> 01/04/2019---->10/05/2019

                            Dim mAniosPrima As Double = Decimal.Truncate(DateDiff(DateInterval.Day, mFecha, mPERIODO.FechaInicial.AddMonths(-2)) / 365)

                            ' mANTIGUEDAD holds f_vaca and acts as the day count: 12 × 500 ×
                            ' 25/100 = 1500.
                            mCONCEPTOS.Item("21").Total = mANTIGUEDAD * mTRABAJADOR.SueldoDiario * (mPiezasPrima / 100)
                            mCONCEPTOS.Item("21").Cap1 = mANTIGUEDAD

                            ' For company 009, Cap3 stores the total divided by 365, and the total
                            ' is then recomputed as that daily amount times dias.
                            If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                mCONCEPTOS.Item("21").Cap3 = mCONCEPTOS.Item("21").Total / 365
                                Dim dias As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFecha.Day.ToString & "/" & mFecha.Month.ToString & "/" & System.DateTime.Now.Year)) And mPERIODO.FechaFinal >= CDate(mFecha.Day.ToString & "/" & mFecha.Month.ToString & "/" & System.DateTime.Now.Year)

                                mCONCEPTOS.Item("21").Total = mCONCEPTOS.Item("21").Cap3 * dias
                            End If

                            Dim mUMA_CALCULO As Double

                            ' Same remaining-cap logic as the proportional variant, with the text
                            ' forms trimmed before comparing.
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim mEX21 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                If mPERIODO.IsAnioInicio Then
                                    mUMA_CALCULO = mUMA_QUINCENA
                                Else
                                    If mUMA_QUINCENA.ToString.Trim = mEX21.AcumuladoAnual.ToString.Trim Then
                                        mUMA_CALCULO = 0
                                    Else
                                        mUMA_CALCULO = mUMA_QUINCENA - mEX21.AcumuladoAnual

                                    End If
                                End If

                                If mUMA_CALCULO < 0 Then mUMA_CALCULO = 0

                                If mUMA_CALCULO > mCONCEPTOS.Item("21").Total Then 'Ya lo exento ≥ a Prima Vacacional total
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                ElseIf mUMA_CALCULO > 0 Then   'Ya lo exento < Prima Vacacional
                                    mCONCEPTOS.Item("EX21").Total = mUMA_CALCULO
                                    mCONCEPTOS.Item("21").Exento = mUMA_CALCULO
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                ElseIf mUMA_CALCULO = 0 Then 'UMA = Ya lo exento
                                    mCONCEPTOS.Item("EX21").Total = 0
                                    mCONCEPTOS.Item("21").Exento = 0
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If
                            Else
                                ' Without an annual collection, a total above the cap has exactly
                                ' the cap exempt and the excess both added to PGR1 and gravado;
                                ' otherwise the whole total is exempt.
                                If mCONCEPTOS.Item("21").Total > mUMA_QUINCENA Then
                                    mCONCEPTOS.Item("EX21").Total = mUMA_QUINCENA
                                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("21").Total - mUMA_QUINCENA)
                                    mCONCEPTOS.Item("21").Exento = mUMA_QUINCENA
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                Else
                                    mCONCEPTOS.Item("EX21").Total = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Exento = mCONCEPTOS.Item("21").Total
                                    mCONCEPTOS.Item("21").Gravado = mCONCEPTOS.Item("21").Total - mCONCEPTOS.Item("21").Exento

                                End If
                            End If


                        End If
                        ' Runs whether or not the window test passed, so when it fails, whatever
                        ' EX21 total is already in the collection is still added to EXEN.
                        mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX21").Total


                    End With


                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Prices a captured concept 21 and splits it the same way as the proportional variant. With
    ''' captured days, Cap2 is overwritten with f_pvaca and used as the percentage; otherwise Cap3
    ''' is the amount. An uncaptured 21 keeps its existing Total and is only split.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS
                            Dim mUMA_QUINCENA As Double = IIf(CType(mCONCEPTOS, CLS_COLLECTION_CONCEPTOS).Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado Then
                                If .Item("21").Cap1 <> 0 Then    'Dias
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca

                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                Else
                                    .Item("21").Total = .Item("21").Cap3
                                End If

                            End If

                            If Not mCONCEPTOSANUALES Is Nothing Then
                                Dim mEX21 As CLS_CONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                                Dim mUMA_CALCULO As Double

                                If mPERIODO.IsAnioInicio Then
                                    mUMA_CALCULO = mUMA_QUINCENA
                                Else
                                    ' No text comparison here: the plain difference is used, and a
                                    ' negative result is clamped to 0 below.
                                    mUMA_CALCULO = mUMA_QUINCENA - mEX21.AcumuladoAnual

                                End If

                                If mUMA_CALCULO < 0 Then mUMA_CALCULO = 0

                                If mUMA_CALCULO > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf mUMA_CALCULO > 0 Then
                                    .Item("EX21").Total = mUMA_CALCULO
                                    .Item("21").Exento = mUMA_CALCULO
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else    'ORIGINAL
                                If mUMA_QUINCENA > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += (.Item("21").Total - mUMA_QUINCENA)
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                Else
                                    .Item("EX21").Total = mUMA_QUINCENA
                                    .Item("21").Exento = mUMA_QUINCENA
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                End If
                            End If

                            ' EX21 is added to EXEN once per call.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 21A takes Cap1 as its amount. The total, whether captured or already present, is
    ''' added to PGR1 and made fully gravado.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'IE) Se suman al PG1
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then 'Quinena pasada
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
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount itself, none of them multiplied
    ''' by anything; Cap1 0 and Cap2 250 give 250. With all three zero, Total stays as it was and is
    ''' still added to PGR1 and made fully gravado.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'H) Obtenemos los 1 de cap1, 2 de cap2, o 3 de cap3
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then    'Total
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then  'Sueldo Diario
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then  'Porcentaje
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
    ''' Only a captured entry sets Total, from Cap1. The total then goes to PGR1 and is fully
    ''' gravado.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        'Pasan monto total capturado a Gravado.  Y el Gravado va al PG
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then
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
    ''' A captured amount is stored negated, so Cap1 300 gives Total and Gravado of -300. PGR1 is
    ''' left untouched here.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        'Pasan monto total capturado a Gravado.  Y el Gravado va al PG

        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then
                    .Item("24").Total = .Item("24").Cap1 * -1
                End If

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same selection as p_22_PREMIOxPRODUCTIVIDAD_, applied to concept 25: the first nonzero
    ''' capture field is the amount, added to PGR1 and fully gravado.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'H) Obtenemos los 1 de cap1, 2 de cap2, o 3 de cap3
        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then    'Total
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then  'Sueldo Diario
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then  'Porcentaje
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
    ''' Prorates a captured rent amount over the days the period counts, after taking out absences,
    ''' then adds it to PGR1, fully gravado.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'It Dias_Mes 
        '(DVIG  + DVAC + SEPD) - (IT) DIASF - (IQ) DIASP

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Month length of the period's start date, used as the divisor only in the
                        ' general case.
                        Dim mDias_mes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim I As Double

                        'Días del period
                        '    A. DVIG = Dias Vigentes 
                        '    D. (Dias de Vacaciones + Separación de Días)
                        I = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                        'Descontar faltas, permisos e incapacidades
                        '   - (DIAS de FALTA + DIAS de PERMISO + DIAS de INCAPACIDADES)
                        I = I - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)




                        ' Example: DVIG 15 and DIASF 2 give 13 days. Cap1 3000 then gives 3000/30
                        ' × 13 = 1300 for company 008, 3000/15 × 13 = 2600 for category C, and
                        ' 3000/31 × 13 ≈ 1258.06 in a 31-day month otherwise.
                        If .Item("27").Capturado Then
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then

                                'monto / 30 * dias
                                .Item("27").Total = (.Item("27").Cap1 / 30) * I
                            Else

                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                                    'monto / 15 * dias
                                    .Item("27").Total = (.Item("27").Cap1 / 15) * I
                                Else

                                    .Item("27").Total = (.Item("27").Cap1 / mDias_mes) * I

                                End If

                            End If

                        End If
                        ' An uncaptured 27 keeps its existing Total, which is still added to PGR1.
                        .Item("PGR1").Total += .Item("27").Total
                        .Item("27").Exento = 0
                        .Item("27").Gravado = .Item("27").Total - .Item("27").Exento

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function
End Class
