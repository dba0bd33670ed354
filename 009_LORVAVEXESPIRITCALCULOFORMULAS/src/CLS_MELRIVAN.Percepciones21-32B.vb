' Computes a set of payroll concepts for one worker and period by reading captured inputs
' (Capturado, Cap1, Cap2, Cap3) from the concept collection and writing Total, Exento and Gravado
' back onto the same entries. The collection is the shared state: several methods add with += into
' running concepts such as PGR1, PGR2, PGR3 and EXEN, so running a method twice adds its amount
' twice. Exempt parts come from a cap built from GetSalarioMinimo_ or gPARAMS02 wage values, in
' some methods reduced by the amount already exempted this year in the annual collection. None of
' the methods returns a value; a failure shows a message box and leaves whatever was written
' before it.
Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Pays an amount only when the worker's anniversary, placed in the period's Ejercicio year,
    ''' falls inside the window chosen by gPARAMS02.Frecuencia_PrimaVac and that window may pay. The
    ''' amount is table days × SueldoDiario × table percent, and the exempt part is split off
    ''' against a cap of 15 × GetSalarioMinimo_. When the annual collection is given, that cap is
    ''' reduced by what EX21 already accumulated this year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Dias As Integer = 0
        Dim Porcentaje As Integer = 0
        Dim arrRows() As System.Data.DataRow

        Dim Antiguedad As Double

        ' Reference date: FechaIngreso, or FechaAlta when FechaIngreso holds the default Date
        ' value (midnight of 1/1/0001).
        Dim FechaCalculo As Date

        ' Cap for the exempt part, e.g. a GetSalarioMinimo_ result of 200 gives 3000.
        Dim MontoTope15 As Double
        Dim ExentoReal As Double
        ' Anniversary in the period's year as d/m/yyyy text; CDate reads it with the current
        ' culture, so the day-first order has to match that culture for the window comparisons to
        ' hold.
        Dim cPeriodo As String
        'Para realizar el calculo de la prima vac sobre el SD al 15 de dias, toda la 
        'compensacion tiene que estar en el dia actual del trabajador, por lo tanto el 
        'mes inicio y mes fin no determinan que se debe pagar la prima vac
        Dim FechaInicial As Date, FechaFinal As Date
        ' Stays False unless the current period may pay; while False, the amount block is skipped
        ' and only the EXEN addition runs.
        Dim Capturado As Boolean = False

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim Periodo As CLS_PERIODO = mPERIODO
            Dim Anuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            'obteniendo el sueldo minimo
            MontoTope15 = GetSalarioMinimo_(Trabajador, Periodo) * 15

            'FECHA DE REFERENCIA.
            FechaCalculo = IIf(Trabajador.FechaIngreso = #12:00:00 AM#, Trabajador.FechaAlta, Trabajador.FechaIngreso)
            ' Validamos Bisiesto.
            If Not Periodo.IsBisiesto And FechaCalculo.Day.ToString = "29" And FechaCalculo.Month.ToString = "2" Then
                ' A 29 February reference date becomes 28 February in a non-leap period so the
                ' anniversary text parses; this also moves the seniority start back one day.
                FechaCalculo = FechaCalculo.AddDays(-1)
            End If
            'generando el string de la fecha de referencia con el ejercicio
            cPeriodo = FechaCalculo.Day.ToString & "/" & FechaCalculo.Month.ToString & "/" & Periodo.Ejercicio.ToString.Trim

            ' PA: the window is the period's own dates, and every period may pay.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                FechaInicial = Periodo.FechaInicial
                FechaFinal = Periodo.FechaFinal
                Capturado = True
            End If

            ' IM and FM: the window is the whole MesAcumula month, day 1 to Dias_Mes, but only the
            ' month's first period (IM) or last period (FM) may pay. Any other frequency leaves
            ' Capturado False.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ' Built as d/m/yyyy text for CDate, with the same culture dependence as the
                ' anniversary text.
                FechaInicial = CDate("1/" & Periodo.MesAcumula & "/" & Periodo.Ejercicio)
                FechaFinal = CDate(Periodo.Dias_Mes & "/" & Periodo.MesAcumula & "/" & Periodo.Ejercicio)
                If Periodo.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    Capturado = True
                End If
                If Periodo.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    Capturado = True
                End If
            End If

            'si el ingreso del trabajador incluyendo el anio de referencia es menor que la fecha de pago en el año actual
            If Capturado = True And FechaCalculo < FechaInicial And FechaInicial <= CDate(cPeriodo) And FechaFinal >= CDate(cPeriodo) Then
                ' Reached only when the window may pay, the reference date is before the window
                ' start and the anniversary lies within the window. Seniority counts days to two
                ' months before the period start, divides by 365, truncates and adds one:
                ' reference 10/03/2015 and period start 04/03/2024 give an end of 04/01/2024, 3222
                ' days, 8.83, truncated to 8, so 9.
                Antiguedad = DateDiff(DateInterval.Day, FechaCalculo, Periodo.FechaInicial.AddMonths(-2)) / 365
                Antiguedad = Decimal.Truncate(CDec(Antiguedad))
                Antiguedad += 1
                ' Finds the row for the worker's TipoTrabajador and seniority; antiguedad is
                ' compared as text, so the Double has to render as a plain integer such as '9'.
                arrRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                ' With no matching row, Dias and Porcentaje stay 0 and the Total becomes 0.
                If arrRows.Length > 0 Then
                    Dias = arrRows(0)("dias_vacaciones")
                    'antes siempre usabamos el factor STD 40%
                    Porcentaje = arrRows(0)("porcentaje_prima")
                End If

                ' Porcentaje / 100 is floating division in VB, e.g. 12 days × 500 × 25/100 = 1500.
                Conceptos("21").Total = (Dias * Trabajador.SueldoDiario * (Porcentaje / 100))

                If Not Anuales Is Nothing Then
                    ' The EX21 amount already exempted this year limits what this payment can
                    ' exempt.
                    Dim cexento As CLS_CONCEPTO = Anuales("EX21")
                    'cuando esta aniversario en enero en el mes 13 el exento solo es el sd_15x15
                    If Periodo.IsAnioInicio Then
                        ' In the first period of the year the full cap is available, with no
                        ' accumulated amount subtracted.
                        ExentoReal = MontoTope15
                    Else

                        ' Compares the text forms of the two values; when they match, the cap is
                        ' exactly used up and the subtraction would also give 0.
                        If MontoTope15.ToString.Trim = cexento.AcumuladoAnual.ToString.Trim Then
                            ExentoReal = 0.00
                        Else
                            ExentoReal = MontoTope15 - cexento.AcumuladoAnual
                        End If
                    End If

                    ' An accumulated amount above the cap would leave a negative remainder, so it
                    ' is floored to 0.
                    If ExentoReal < 0.00 Then
                        ExentoReal = 0
                    End If

                    'monto_t<monto_e
                    If ExentoReal > Conceptos("21").Total Then
                        ' The remaining cap covers the whole payment: cap 3000 less 1000
                        ' accumulated leaves 2000, which is above 1500, so all 1500 is exempt and
                        ' Gravado is 0.
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    ElseIf ExentoReal > 0 Then

                        'monto_t>monto_e
                        Conceptos("EX21").Total = ExentoReal
                        ' A positive remainder no larger than the payment is the exempt part: a
                        ' remainder of 1000 on 1500 gives Exento 1000 and Gravado 500. In this
                        ' branch the taxed part is not added to PGR1.
                        Conceptos("21").Exento = ExentoReal
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    ElseIf ExentoReal = 0 Then
                        ' With the cap used up, the whole payment is Gravado.
                        Conceptos("EX21").Total = 0
                        Conceptos("21").Exento = 0
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                Else
                    'Si concepto_21>TOPE15 and concepto_21>0, el exento es el topeSD15
                    'y se fuga el monto del concepto en exceso al topeSD15 a gravado en el concepto PGR1
                    If Conceptos("21").Total > MontoTope15 And Conceptos("21").Total > 0 Then
                        ' Without an annual collection, the full cap applies with no year-to-date
                        ' deduction; a Total of 4000 against a cap of 3000 gives EX21 3000,
                        ' Gravado 1000 and adds 1000 to PGR1.
                        Conceptos("EX21").Total = MontoTope15
                        Conceptos("PGR1").Total += Conceptos("21").Total - MontoTope15
                        Conceptos("21").Exento = MontoTope15
                        Conceptos("21").Gravado = (Conceptos("21").Total - Conceptos("21").Exento)
                    Else
                        'el concepto 21 no rebasa el topeSD15, todo es exento
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = (Conceptos("21").Total - Conceptos("21").Exento)
                    End If
                End If
            End If
            ' Runs on every call, paid or not, so EX21's current Total, whatever set it, is added
            ' to the running EXEN sum.
            Conceptos("EXEN").Total += Conceptos("EX21").Total
        Catch ex As Exception
            ' Errors are only shown; values written before the failure remain in the collection.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is computed only when captured: Cap1 days × SueldoDiario × Cap2 percent when both are
    ''' nonzero (10 × 400 × 25/100 = 1000), otherwise Cap3 as a direct amount. When neither applies,
    ''' or the concept is not captured, Total keeps its earlier value and is still added to PGR1.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR

            If Conceptos("21A").Capturado Then
                If Conceptos("21A").Cap1 <> 0 AndAlso Conceptos("21A").Cap2 <> 0 Then
                    Conceptos("21A").Total = Conceptos("21A").Cap1 * Trabajador.SueldoDiario * (Conceptos("21A").Cap2 / 100)
                ElseIf Conceptos("21A").Cap3 <> 0 Then
                    Conceptos("21A").Total = Conceptos("21A").Cap3
                End If
            End If

            Conceptos("PGR1").Total += Conceptos("21A").Total
            ' No exempt part, so the whole amount is Gravado.
            Conceptos("21A").Exento = 0.0
            Conceptos("21A").Gravado = Conceptos("21A").Total - Conceptos("21A").Exento
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3, in that priority, becomes the Total with no wage
    ''' factor; if all three are 0, Total is left as it was. The Total is fully taxed and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("22").Cap1 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap1
            ElseIf Conceptos("22").Cap2 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap2
            ElseIf Conceptos("22").Cap3 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap3
            End If

            Conceptos("PGR1").Total += Conceptos("22").Total
            Conceptos("22").Exento = 0.0
            Conceptos("22").Gravado = Conceptos("22").Total - Conceptos("22").Exento
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is taken as a seven-day amount scaled by the DVIG Total, e.g. Cap1 700 with DVIG 14
    ''' gives 1400, so DVIG has to hold its value for the period before this runs. Cap2 or Cap3 are
    ''' used as direct amounts.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("23").Cap1 <> 0 Then
                Conceptos("23").Total = Conceptos("23").Cap1 / 7 * Conceptos("DVIG").Total
            ElseIf Conceptos("23").Cap2 <> 0 Then
                Conceptos("23").Total = Conceptos("23").Cap2
            ElseIf Conceptos("23").Cap3 <> 0 Then
                Conceptos("23").Total = Conceptos("23").Cap3
            End If

            Conceptos("PGR1").Total += Conceptos("23").Total
            Conceptos("23").Exento = 0.0
            Conceptos("23").Gravado = Conceptos("23").Total - Conceptos("23").Exento
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap1, Cap2, Cap3 priority as the other direct-amount concepts; the Total goes entirely
    ''' to Gravado and is added to PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("24").Cap1 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap1
            ElseIf Conceptos("24").Cap2 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap2
            ElseIf Conceptos("24").Cap3 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap3
            End If

            Conceptos("PGR1").Total += Conceptos("24").Total
            Conceptos("24").Exento = 0.0
            Conceptos("24").Gravado = Conceptos("24").Total - Conceptos("24").Exento
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero capture as the amount; all zero captures leave the previous Total,
    ''' and that Total is still added to PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("24A").Cap1 <> 0 Then
                Conceptos("24A").Total = Conceptos("24A").Cap1
            ElseIf Conceptos("24A").Cap2 <> 0 Then
                Conceptos("24A").Total = Conceptos("24A").Cap2
            ElseIf Conceptos("24A").Cap3 <> 0 Then
                Conceptos("24A").Total = Conceptos("24A").Cap3
            End If

            Conceptos("PGR1").Total += Conceptos("24A").Total
            Conceptos("24A").Exento = 0.0
            Conceptos("24A").Gravado = Conceptos("24A").Total - Conceptos("24A").Exento
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Direct captured amount with no exempt part, accumulated into PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("27").Cap1 <> 0 Then
                Conceptos("27").Total = Conceptos("27").Cap1
            ElseIf Conceptos("27").Cap2 <> 0 Then
                Conceptos("27").Total = Conceptos("27").Cap2
            ElseIf Conceptos("27").Cap3 <> 0 Then
                Conceptos("27").Total = Conceptos("27").Cap3
            End If

            Conceptos("PGR1").Total += Conceptos("27").Total
            Conceptos("27").Exento = 0.0
            Conceptos("27").Gravado = Conceptos("27").Total - Conceptos("27").Exento
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same three-capture priority; the whole Total is Gravado and is added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("29").Cap1 <> 0 Then
                Conceptos("29").Total = Conceptos("29").Cap1
            ElseIf Conceptos("29").Cap2 <> 0 Then
                Conceptos("29").Total = Conceptos("29").Cap2
            ElseIf Conceptos("29").Cap3 <> 0 Then
                Conceptos("29").Total = Conceptos("29").Cap3
            End If

            Conceptos("PGR1").Total += Conceptos("29").Total
            Conceptos("29").Exento = 0.0
            Conceptos("29").Gravado = Conceptos("29").Total - Conceptos("29").Exento
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived formula class can replace it. The Total is Cap1 days ×
    ''' SueldoDiario, or Cap2 as an amount when captured with Cap1 = 0. The exempt cap is 30 days of
    ''' UMA_Diario or SalarioMinimoDf, chosen by the concept's Exento_UMA flag, less the EX30 amount
    ''' already accumulated this year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mMonto_E As Double

        Try
            'FORMULA DEL TOTAL
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            'FORMULA DEL EXENTO
            mMonto_E = CDbl(IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
            ' Requires mANUALES to be set and to contain EX30.
            mMonto_E -= mANUALES("EX30").AcumuladoAnual

            ' Floors the cap at 0 once this year's exemption is used up.
            mMonto_E = IIf(mMonto_E < 0.0, 0, mMonto_E)

            'APLICAR EXENTO
            If mCONCEPTOS("30").Total > mMonto_E Then
                ' UMA_Diario 100 gives 3000, and 1000 accumulated leaves 2000; a Total of 5000
                ' gives EX30 2000, Gravado 3000 and adds 3000 to PGR2.
                mCONCEPTOS("EX30").Total = mMonto_E
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mMonto_E
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' A Total within the cap is fully exempt, and the PGR2 addition here is always 0.
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_30_AGUINALDO_, a captured Cap1 is an amount rather than days. The uncaptured case
    ''' prorates from the start of FechaBaja's year, or from the hire date if later, to FechaBaja,
    ''' minus absences. The exempt cap is GetSalarioMinimo_ × 30 less the accumulated EX30, and
    ''' nothing is added to PGR2.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim Trabajador As CLS_TRABAJADOR = mTRABAJADOR
            Dim mfechanicio As Date
            Dim mDiasAñoTrabajador As Integer
            Dim mFactorAguinaldo As Double
            Dim mdiastrab As Integer
            Dim MontoAguinaldo As Double
            Dim mcontador As DataTable
            Dim dia As Integer
            Dim Filtro As String
            Dim ExentoReal As Double

            'FORMULA DEL TOTAL
            If Conceptos("30").Capturado Then
                If Conceptos("30").Cap1 <> 0 Then
                    Conceptos("30").Total = Conceptos("30").Cap1
                ElseIf Conceptos("30").Cap2 <> 0 Then
                    Conceptos("30").Total = Conceptos("30").Cap2
                Else
                    Conceptos("30").Total = 0
                End If
            Else
                ' Day and month are both 01, so parsing does not depend on the culture. The year
                ' comes from the leave date.
                mfechanicio = "01/01/" & Trabajador.FechaBaja.Year.ToString

                ' A hire date inside the leave year moves the start to that date.
                If Trabajador.FechaIngreso >= mfechanicio Then
                    mfechanicio = Trabajador.FechaIngreso
                End If

                ' Counts absences of types F, P, X and S between the start and FechaBaja;
                ' DataTable.Select reads #...# date literals month first. With no absence table
                ' the count stays 0.
                mcontador = Trabajador.GetAusentismos
                If mcontador IsNot Nothing Then
                    Filtro = "(fecha_ausentismo>=#" & Format(mfechanicio, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(Trabajador.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                    dia = mcontador.Select(Filtro).Length
                End If

                ' Start 01/01/2024 and FechaBaja 31/03/2024 give 90 days; 2 absences leave 88, and
                ' the inclusive +1 makes 89.
                mDiasAñoTrabajador = DateDiff(DateInterval.Day, mfechanicio, Trabajador.FechaBaja)

                mDiasAñoTrabajador = mDiasAñoTrabajador - dia

                ' A FechaBaja before the start yields 0 days instead of a negative count.
                If Trabajador.FechaBaja >= mfechanicio Then
                    mDiasAñoTrabajador = mDiasAñoTrabajador + 1
                Else
                    mDiasAñoTrabajador = 0
                End If

                ' Spreads PrestacionAguinaldo days over 365: 15 gives about 0.0411 per day worked.
                mFactorAguinaldo = Trabajador.PrestacionAguinaldo / 365

                mdiastrab = mDiasAñoTrabajador

                ' Continuing the example, 0.0411 × 89 ≈ 3.66 days, and at SueldoDiario 500 that is
                ' about 1828.77; Cap1 is overwritten with the prorated day count.
                MontoAguinaldo = mFactorAguinaldo * mdiastrab * Trabajador.SueldoDiario
                Conceptos("30").Cap1 = mFactorAguinaldo * mdiastrab
                Conceptos("30").Total = MontoAguinaldo
            End If

            'FORMULA DEL EXENTO
            ExentoReal = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
            ' mANUALES has to be set and contain EX30.
            ExentoReal -= mANUALES("EX30").AcumuladoAnual

            ExentoReal = IIf(ExentoReal < 0.00, 0, ExentoReal)

            'APLICAR EXENTO
            If Conceptos("30").Total > ExentoReal And ExentoReal > 0 Then
                ' A positive remainder below the Total is the exempt part, and the rest of the
                ' Total is Gravado.
                Conceptos("EX30").Total = ExentoReal
                Conceptos("30").Exento = ExentoReal
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            ElseIf Conceptos("30").Total < ExentoReal And ExentoReal > 0 Then
                '05/09/2023 si el total_aguinaldo es menor que el tope exento, el exento es igual al total del aguinaldo
                'ya que no se crea el concepto 30
                Conceptos("EX30").Total = Conceptos("30").Total
                Conceptos("30").Exento = Conceptos("30").Total
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            ElseIf ExentoReal = 0.00 Then
                '12/12/2023 si el exentoReal = 0.00 el concepto no gravado se fuga a gravado
                Conceptos("EX30").Total = 0.00
                Conceptos("30").Exento = 0.00
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero of Cap1, Cap2 and Cap3 is the Total, and all zero give 0;
    ''' when not captured, the Total is left as found. The exempt cap is 15 days of UMA_Diario or
    ''' SalarioMinimoDf, chosen by Exento_UMA, and is not reduced by any accumulated amount.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mMonto_E As Double

        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            'FORMULA DEL TOTAL
            If Conceptos("31").Capturado Then
                If Conceptos("31").Cap1 <> 0 Then
                    Conceptos("31").Total = Conceptos("31").Cap1
                ElseIf Conceptos("31").Cap2 <> 0 Then
                    Conceptos("31").Total = Conceptos("31").Cap2
                ElseIf Conceptos("31").Cap3 <> 0 Then
                    Conceptos("31").Total = Conceptos("31").Cap3
                Else
                    Conceptos("31").Total = 0.0
                End If
            End If

            'FORMULA DEL EXENTO
            mMonto_E = (IIf(Conceptos("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            'APLICAR EXENTO
            If Conceptos("31").Total > mMonto_E Then
                ' UMA_Diario 100 gives a cap of 1500; a Total of 4000 makes EX31 1500 and adds
                ' 2500 to PGR3.
                Conceptos("EX31").Total = mMonto_E
                Conceptos("PGR3").Total += (Conceptos("31").Total - Conceptos("EX31").Total)
                Conceptos("31").Exento = mMonto_E
                Conceptos("31").Gravado = Conceptos("31").Total - Conceptos("31").Exento
            Else
                ' Within the cap everything is exempt, and PGR3 grows by 0.
                Conceptos("EX31").Total = Conceptos("31").Total
                Conceptos("PGR3").Total += (Conceptos("31").Total - Conceptos("EX31").Total)
                Conceptos("31").Exento = Conceptos("31").Total
                Conceptos("31").Gravado = Conceptos("31").Total - Conceptos("31").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same three-capture priority; a zero capture set leaves Total unchanged, and the full Total
    ''' is added to PGR1 as taxed.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("31A").Cap1 <> 0 Then
                Conceptos("31A").Total = Conceptos("31A").Cap1
            ElseIf Conceptos("31A").Cap2 <> 0 Then
                Conceptos("31A").Total = Conceptos("31A").Cap2
            ElseIf Conceptos("31A").Cap3 <> 0 Then
                Conceptos("31A").Total = Conceptos("31A").Cap3
            End If

            Conceptos("PGR1").Total += Conceptos("31A").Total
            Conceptos("31A").Exento = 0.0
            Conceptos("31A").Gravado = Conceptos("31A").Total - Conceptos("31A").Exento
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The direct captured amount has no exempt part and is accumulated into PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("31B").Cap1 <> 0 Then
                Conceptos("31B").Total = Conceptos("31B").Cap1
            ElseIf Conceptos("31B").Cap2 <> 0 Then
                Conceptos("31B").Total = Conceptos("31B").Cap2
            ElseIf Conceptos("31B").Cap3 <> 0 Then
                Conceptos("31B").Total = Conceptos("31B").Cap3
            End If

            Conceptos("PGR1").Total += Conceptos("31B").Total
            Conceptos("31B").Exento = 0.0
            Conceptos("31B").Gravado = Conceptos("31B").Total - Conceptos("31B").Exento
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only copies Cap1 into Total when captured. It sets no Exento or Gravado and adds to no
    ''' running concept, so those keep their previous values.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If Conceptos("32B").Capturado Then
                Conceptos("32B").Total = Conceptos("32B").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
End Class
