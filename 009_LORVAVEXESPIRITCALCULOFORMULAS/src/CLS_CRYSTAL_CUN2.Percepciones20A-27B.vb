' Computes vacation, premium and several flat payroll concepts for one worker and one period,
' writing each result into the shared concept collection as Total, Exento and Gravado.
' p_20A_VacacionesProporcionNom derives a per-day vacation factor from the dbTIPOSINTEGRACION
' table and marks concept 21 as captured. p_21_PRIMA_VACACIONAL_ then either prices concept 21
' from its captured values or hands off to the proportional, anniversary or captured variant
' chosen by company key and gPARAMS02.TipoPrimaVacacional. Those variants cap the exempt share at
' 15 daily UMA or minimum wages, minus what the annual EX21 concept already accumulated, and add
' it to EXEN. Concepts 21A, 22, 23, 25, 27 and 27B add their totals to PGR1, while 24 does not.
' Every method shows its exception in a message box and does not rethrow, so values written before
' a failure remain.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

    ''' <summary>
    ''' Sets the proportional vacation concept 20A and seeds concept 21 with the same per-day
    ''' factor. Because it sets concept 21 as Capturado, a later call to p_21_PRIMA_VACACIONAL_
    ''' takes its captured branch and multiplies this factor by the daily wage and f_pvaca. The
    ''' function returns no value; all output goes into mCONCEPTOS.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Days in the month of the period's start date; 31 is one of the
                        ' conditions for the extra paid day below.
                        Dim Dias_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim DiasVacaciones() As DataRow
                        Dim Ante_Antiguedad As Integer
                        Dim Dias_Vacaciones As Double

                        Dim Q_PagoConfianza As Integer = 0
                        ' Adds one extra day to the paid days only when five conditions all hold.
                        ' The month must have 31 days, the period category must begin with "Q",
                        ' the period must close the month, the worker type must begin with "C",
                        ' and gPARAMS02.PagoConfianza must be set.
                        If Dias_mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And (Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C") And gPARAMS02.PagoConfianza Then Q_PagoConfianza = 1

                        ' Completed years of service, and one is added. For example, joining
                        ' 31/12/2020 with a period ending 15/01/2021 gives 0 + 1 = 1.
                        Ante_Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                        ' Filters the integration table by worker type and the seniority year
                        ' computed above, building the filter text by concatenation. Only the
                        ' first matching row is used. With no match, the factor stays 0, so 20A
                        ' and the seeded concept 21 both come out 0.
                        DiasVacaciones = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Ante_Antiguedad & "'")

                        Dias_Vacaciones = 0
                        ' The factor is the entitled vacation days spread over a year: 12 days
                        ' gives 12 / 365 ≈ 0.0329 per day worked.
                        If DiasVacaciones.Length > 0 Then
                            ' Implicit conversion of the column value; a DBNull here raises an
                            ' exception that the Catch below reports.
                            Dim Dias_Vac As Integer = DiasVacaciones(0)("dias_vacaciones")
                            Dim Porcentaje_Prima As Double = DiasVacaciones(0)("porcentaje_prima")


                            'PRIMA VACACIONAL  POR DIAS LIBRES----------------------------------------------------

                            Dias_Vacaciones = Dias_Vac / 365

                        End If


                        ' Cap1 of concept 21 receives the per-day factor rather than a whole day
                        ' count, and Capturado makes p_21 use it directly.
                        .Item("21").Cap1 = Dias_Vacaciones 'DIAS
                        .Item("21").Capturado = True


                        .Item("20A").Cap1 = Dias_Vacaciones 'FACTOR
                        ' Factor × (paid days DNOM + pending days DPEND + extra day) × daily wage.
                        ' For example, 12/365 × (15 + 0 + 1) × 500 gives about 263.01.
                        .Item("20A").Total = Dias_Vacaciones * (.Item("DNOM").Total + .Item("DPEND").Total + Q_PagoConfianza) * mTRABAJADOR.SueldoDiario
                        .Item("20A").Exento = 0
                        ' No exemption is applied here, so the whole amount is taxable.
                        .Item("20A").Gravado = .Item("20A").Total

                    End With
                End With
            End With
        Catch ex As Exception
            ' Errors are only displayed; concept values already written stay in place.
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Entry point for the vacation premium, concept 21. When the concept is captured, it prices
    ''' the concept here and splits it against the exemption limit. Otherwise it routes to one of
    ''' the three variants. No exemption is added to EXEN in the captured branch of this method
    ''' itself.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim LimiteExento_21 As Double
                            ' The exemption limit is 15 daily UMA when the concept is flagged
                            ' Exento_UMA, otherwise 15 daily minimum wages. For example, a UMA of
                            ' 100 gives 1500.
                            LimiteExento_21 = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            ' Captured values are tried in order: Cap1 as days, priced at daily
                            ' wage × f_pvaca percent, then Cap2 as a fixed amount, then 0. For
                            ' example, 6 days × 500 × 25% = 750.
                            If .Item("21").Capturado = True Then
                                'Captura de conceptos
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If

                                ' Reset first, so a zero total leaves nothing exempt from an
                                ' earlier run.
                                .Item("EX21").Total = 0
                                If .Item("21").Total <> 0 Then 'si es diferente de cero
                                    ' When the limit exceeds the total, the whole premium is
                                    ' exempt and Gravado ends at 0.
                                    If LimiteExento_21 > .Item("21").Total Then
                                        'Exento
                                        .Item("EX21").Total = .Item("21").Total  'Se va todo a exento
                                        .Item("PGR1").Total += .Item("21").Total - LimiteExento_21 'PGR1
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        ' At or above the limit, the exempt part is capped. For
                                        ' example, a total of 2000 with a limit of 1500 gives
                                        ' Exento 1500 and Gravado 500; a total equal to the limit
                                        ' also lands here, with Gravado 0.
                                        .Item("EX21").Total = LimiteExento_21
                                        .Item("21").Exento = LimiteExento_21
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If
                                End If

                            Else
                                ' Company key "003" only gets the anniversary variant when
                                ' CategoriaFactor is "C"; for "003" with any other category, this
                                ' method writes nothing.
                                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                                End If
                                If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                    ' Any TipoPrimaVacacional other than "P", "A" or "C" leaves
                                    ' concept 21 untouched.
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
    ''' Prices the vacation premium as a percentage of the vacation concepts 20 and 20A, so both
    ''' must already be computed for the current period. It then splits the result into exempt and
    ''' taxable parts against the yearly limit and adds the exempt part to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim EXENTO_21 As CLS_CONCEPTO
                            Dim EX21 As Double

                            Dim LimiteExento_21 As Double

                            ' Same 15-day limit as in p_21_PRIMA_VACACIONAL_, chosen by the
                            ' concept's Exento_UMA flag.
                            LimiteExento_21 = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                            'PRIMA VACACIONAL TOTAL--------------------------------------------------------
                            If .Item("21").Capturado = True Then
                                'Captura de conceptos
                                If .Item("21").Cap1 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                                ElseIf .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                ElseIf .Item("21").Cap3 <> 0 Then
                                    ' Third captured option: Cap3 is read as a percentage of the
                                    ' vacation amounts already computed in 20 and 20A.
                                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                Else
                                    .Item("21").Total = 0
                                End If
                            Else
                                ' Uncaptured premium = (20 + 20A) × f_pvaca / 100. For example,
                                ' (3000 + 263.01) × 25% ≈ 815.75.
                                .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                                ' Cap1 records the combined days or factor of 20 and 20A that the
                                ' premium was based on.
                                .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1

                            End If
                            'PRIMA VACACIONAL EXENTA---------------------------------------------------------
                            If Not mCONCEPTOSANUALES Is Nothing Then
                                ' EX21 in the annual collection holds the exemption already used
                                ' this year. Whichever branch runs, the resulting EX21 total is
                                ' then added to EXEN.
                                EXENTO_21 = mCONCEPTOSANUALES.Item("EX21")

                                ' In the year's first period, the full limit is available
                                ' regardless of the accumulated amount.
                                If mPERIODO.IsAnioInicio Then 'Si es el inicio del año es el limite total del exento.
                                    EX21 = LimiteExento_21
                                Else
                                    ' The limit and the accumulated amount are compared as text;
                                    ' when the strings match, nothing is left to exempt.
                                    If LimiteExento_21.ToString = EXENTO_21.AcumuladoAnual.ToString Then  'Si los montos acumulados son iguales ya no tiene un exento proporcional el exento ya fue pagado al 100% asi que el exento es
                                        EX21 = 0
                                    Else
                                        ' Remaining exemption = limit − accumulated. For example,
                                        ' 1500 − 900 leaves 600, so a premium of 815.75 splits
                                        ' into 600 exempt and 215.75 taxable.
                                        EX21 = LimiteExento_21 - EXENTO_21.AcumuladoAnual
                                    End If

                                End If
                                ' Clamps to 0 when earlier periods already used more than the
                                ' limit, so the whole premium becomes taxable.
                                If EX21 < 0 Then EX21 = 0
                                If EX21 > .Item("21").Total Then ' Si el Limite de exento es mayor a la prima vacacional TOTAL
                                    .Item("EX21").Total = .Item("21").Total 'Se va todo a exento; Porque la prima Total es la que se calculo proporcional
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf EX21 > 0 Then
                                    .Item("EX21").Total = EX21  'Se va lo proporcional a exento.
                                    .Item("21").Exento = EX21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                'Si no hay calculos anuales la prima vacacional exenta se tiene que calcular aqui mismo.
                                If LimiteExento_21 > .Item("21").Total And .Item("21").Total >= 0 Then
                                    .Item("EX21").Total = .Item("21").Total 'Se va todo a exento; Porque la prima Total es la que se calculo proporcional
                                    .Item("PGR1").Total += .Item("21").Total - LimiteExento_21 'PGR1
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = LimiteExento_21
                                    .Item("21").Exento = LimiteExento_21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                            '-----------------------------------------------------------------------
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
    ''' Pays the full annual vacation premium once, in the period whose application window contains
    ''' the worker's anniversary, and then splits it against the yearly exemption. For company key
    ''' "003" with category "S", it only delegates to the proportional variant.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Days of premium taken from the worker's f_vaca.
        Dim ApplyPVDays As Integer = 0
        ' Declared as Integer, so the percentage copied from f_pvaca holds whole numbers only.
        Dim APlyPVPorcent As Integer = 0
        Dim DiasTrabajados As Double

        Dim EXENTO_21 As CLS_CONCEPTO

        Dim EX21 As Double

        ' Anniversary in the current fiscal year, as day/month/year text.
        Dim AutomaticoApplyDate As String


        ' Start and end of the window in which the anniversary must fall for the premium to be
        ' paid.
        Dim LimiteInf_Applicacion As Date
        Dim LimiteSup_Applicacion As Date
        ' True only in the period allowed to pay, as set by gPARAMS02.Frecuencia_PrimaVac.
        Dim EsPrimerPeriodo As Boolean = False

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            ' The delegated call also adds to EXEN, so the Else branch below,
                            ' including its own EXEN update, must stay exclusive of it.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else
                                Dim LimiteExento_21 As Double
                                ' Same 15-day limit as the other variants.
                                LimiteExento_21 = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                                ' A FechaIngreso equal to the default date counts as unset, and
                                ' FechaAlta is used instead.
                                Dim FechaIngreso As Date = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                                If Not mPERIODO.IsBisiesto Then 'Si no es bisisesto
                                    ' In a non-leap year, a 29 February hire date is moved to 28
                                    ' February so the anniversary text below names a real date.
                                    If FechaIngreso.Day.ToString = "29" And FechaIngreso.Month.ToString = "2" Then ' y la fecha de ingreso es 29 de febrero 
                                        FechaIngreso = FechaIngreso.AddDays(-1)
                                    End If
                                End If

                                ' Built day-first and later compared against Date values through
                                ' implicit conversion, so these comparisons rely on a
                                ' day/month/year date format.
                                AutomaticoApplyDate = FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim 'Checar si esta en el rango de fechas y pagar automaticamente.

                                'Definiendo los limites inf y sup de los periodos de applicacion.
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then ' Si la fecha de pago de prima vacacional es el periodo actual.
                                    ' With "PA", the window is the current period itself, and
                                    ' every period may pay.
                                    LimiteInf_Applicacion = mPERIODO.FechaInicial
                                    LimiteSup_Applicacion = mPERIODO.FechaFinal
                                    EsPrimerPeriodo = True
                                End If
                                If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then 'Si paga la prima vacacional al inicio o al final del mes.
                                    ' With "IM" or "FM", the window is the whole accumulation
                                    ' month, from day 1 to Dias_Mes. Only the month's first period
                                    ' (IM) or last period (FM) may pay. With any other setting,
                                    ' the window keeps default dates, EsPrimerPeriodo stays False
                                    ' and nothing is paid.
                                    LimiteInf_Applicacion = "1" & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                    LimiteSup_Applicacion = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                    If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                                        EsPrimerPeriodo = True
                                    End If
                                    If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                        EsPrimerPeriodo = True
                                    End If
                                End If


                                'DE LA PV SALE EL CONCEPTO DE PVA, DEL PVA SALE EL PROPORCIONAL Y OJO PVA PARA TRABAJADORES CON FECHA DE INGRESO EN EL TRANSCURSO DEL AÑO
                                'SOLO PARA EL RESTO DE LOS AÑOS SERA IGUAL AL PAGO DE PVA-----------------------------------------------------------------------                       

                                ApplyPVDays = mTRABAJADOR.f_vaca
                                ' Any fraction in f_pvaca is rounded away by the Integer
                                ' assignment.
                                APlyPVPorcent = mTRABAJADOR.f_pvaca


                                ' All four conditions must hold. The period must be allowed to
                                ' pay. The hire date must be strictly before the window, so a
                                ' worker hired inside the window is not paid. The anniversary must
                                ' fall on or between the window limits. For example, with "IM" and
                                ' a window of days 1 to 31 of the month, an anniversary on day 10
                                ' pays in that month's first period.
                                If EsPrimerPeriodo And FechaIngreso < LimiteInf_Applicacion And LimiteInf_Applicacion <= AutomaticoApplyDate And LimiteSup_Applicacion >= AutomaticoApplyDate Then 'Calcula Prima Vacacional Aniversario solo en la fecha de aplicacion ya que de estos calculos anuales se genera el proporcional ."Si es el primer periodo, y la fecha de ingreso es estrictamente menor que la fecha de limite inf, y el limite inf es estrictamente menor o igual que la fecha automatica de inicio PA de vacaciones, y el limite sup debe de ser mayor o igual que la fecha automatica de aplicacion, estos es si caemos en el rango es isual ala auto apply date, este tambi"


                                    DiasTrabajados = Fix(DateDiff(DateInterval.Day, FechaIngreso, mPERIODO.FechaInicial.AddMonths(-2)) / 365)
                                    ' Annual premium = days × daily wage × percent. For example,
                                    ' 12 × 500 × 25% = 1500.
                                    .Item("21").Total = ApplyPVDays * mTRABAJADOR.SueldoDiario * (APlyPVPorcent / 100) 'PVA
                                    .Item("21").Cap1 = ApplyPVDays
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then 'Si es Fac.Japones la prima vac Aniversario se paga por dias trabajados
                                        ' Cap3 keeps the annual premium per calendar day, for
                                        ' example 1500 / 365 ≈ 4.11.
                                        .Item("21").Cap3 = .Item("21").Total / 365
                                        Dim FechaInicio As Date = CDate("16/01/2014")
                                        Dim FechaInicioC As Date
                                        FechaInicioC = CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio)
                                        Dim AsignedDaysEnero2014 As Integer
                                        ' The Boolean on the right converts to −1 when True, which
                                        ' keeps every bit of the day count in the bitwise And, or
                                        ' to 0 when False. So the count survives only when the
                                        ' period ends on or after this year's anniversary.
                                        AsignedDaysEnero2014 = DateDiff(DateInterval.Day, FechaInicio, FechaInicioC) And mPERIODO.FechaFinal >= CDate(FechaIngreso.Day.ToString & "/" & FechaIngreso.Month.ToString & "/" & mPERIODO.Ejercicio)
                                        ' The premium becomes the per-day amount times that count,
                                        ' or 0 when the count was cleared.
                                        .Item("21").Total = .Item("21").Cap3 * AsignedDaysEnero2014
                                    End If

                                    If Not IsNothing(mCONCEPTOSANUALES) Then
                                        ' Same remaining-exemption logic as the proportional
                                        ' variant, with the text comparison made on trimmed
                                        ' strings. After the clamp, the three branches below cover
                                        ' every value of EX21.
                                        EXENTO_21 = mCONCEPTOSANUALES.Item("EX21")

                                        If mPERIODO.IsAnioInicio Then 'Si es el inicio del año es el limite total del exento.
                                            EX21 = LimiteExento_21
                                        ElseIf LimiteExento_21.ToString.Trim = EXENTO_21.AcumuladoAnual.ToString.Trim Then
                                            EX21 = 0
                                        Else
                                            EX21 = LimiteExento_21 - EXENTO_21.AcumuladoAnual
                                        End If

                                        If EX21 < 0 Then EX21 = 0

                                        If EX21 > .Item("21").Total Then ' Si el Limite de exento es mayor a la prima vacacional TOTAL
                                            .Item("EX21").Total = .Item("21").Total 'Se va todo a exento; Porque la prima Total es la que se calculo proporcional
                                            .Item("21").Exento = .Item("21").Total
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        ElseIf EX21 > 0 Then
                                            .Item("EX21").Total = EX21  'Se va lo proporcional a exento.
                                            .Item("21").Exento = EX21
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        ElseIf EX21 = 0 Then
                                            .Item("EX21").Total = 0
                                            .Item("21").Exento = 0
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        End If

                                    Else
                                        'Si no hay calculos anuales la prima vacacional exenta se tiene que calcular aqui mismo.
                                        If LimiteExento_21 > .Item("21").Total And .Item("21").Total >= 0 Then
                                            ' Without annual data, the whole total is exempt when
                                            ' it is under the limit; otherwise the exemption is
                                            ' capped at the limit.
                                            .Item("EX21").Total = .Item("21").Total
                                            .Item("PGR1").Total += .Item("21").Total - LimiteExento_21 'PGR1
                                            .Item("21").Exento = .Item("21").Total
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        Else
                                            .Item("EX21").Total = LimiteExento_21
                                            .Item("21").Exento = LimiteExento_21
                                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                        End If
                                    End If

                                End If


                                '-----------------------------------------------------------------------

                                .Item("EXEN").Total += .Item("EX21").Total

                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the captured premium values and splits them against the yearly exemption. When
    ''' concept 21 is not captured, its existing Total is split as it stands.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSANUALES
                        With mCONCEPTOS

                            Dim EXENTO_21 As CLS_CONCEPTO
                            Dim EX21 As Double

                            Dim LimiteExento_21 As Double
                            LimiteExento_21 = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            If .Item("21").Capturado = True Then
                                'Captura de conceptos
                                If .Item("21").Cap1 <> 0 Then
                                    ' Cap2 is overwritten with the worker's percentage, so any
                                    ' value captured there is replaced before pricing Cap1 days.
                                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca 'Porcentaje de Prima Vacacional
                                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                                Else
                                    ' Without captured days, Cap3 is taken as the amount, and 0
                                    ' gives a zero premium.
                                    .Item("21").Total = .Item("21").Cap3
                                End If
                            End If


                            'PRIMA VACACIONAL EXENTA---------------------------------------------------------   

                            If Not mCONCEPTOSANUALES Is Nothing Then
                                EXENTO_21 = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then 'Si es el inicio del año es el limite total del exento.
                                    EX21 = LimiteExento_21
                                Else
                                    ' There is no text-equality shortcut here; a fully used limit
                                    ' gives 0 or less, and the clamp below sets it to 0.
                                    EX21 = LimiteExento_21 - EXENTO_21.AcumuladoAnual
                                End If

                                If EX21 < 0 Then EX21 = 0
                                If EX21 > .Item("21").Total Then ' Si el Limite de exento es mayor a la prima vacacional TOTAL
                                    .Item("EX21").Total = .Item("21").Total 'Se va todo a exento; Porque la prima Total es la que se calculo proporcional
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf EX21 > 0 Then
                                    .Item("EX21").Total = EX21  'Se va lo proporcional a exento.
                                    .Item("21").Exento = EX21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            Else
                                'Si no hay calculos anuales la prima vacacional exenta se tiene que calcular aqui mismo.
                                If LimiteExento_21 > .Item("21").Total And .Item("21").Total >= 0 Then
                                    ' Without annual data, the full per-period limit applies, as
                                    ' in the other variants.
                                    .Item("EX21").Total = .Item("21").Total 'Se va todo a exento; Porque la prima Total es la que se calculo proporcional
                                    .Item("PGR1").Total += .Item("21").Total - LimiteExento_21 'PGR1
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else

                                    .Item("EX21").Total = LimiteExento_21
                                    .Item("21").Exento = LimiteExento_21
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If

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
    ''' Vacation premium from a prior fiscal year: the captured Cap1 becomes the Total, the whole
    ''' amount is taxable and it is added to PGR1. When the concept is not captured, its existing
    ''' Total is still added.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("21A").Capturado Then .Item("21A").Total = .Item("21A").Cap1
                .Item("PGR1").Total += .Item("21A").Total
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the Total; when all three are 0, the
    ''' previous Total is kept. The whole amount is taxable and added to PGR1.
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

                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 21A: the captured Cap1 becomes the Total, which is fully taxable and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Capturado Then .Item("23").Total = .Item("23").Cap1
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "DEDUCCIONES"
    ''' <summary>
    ''' Deduction concept: the captured Cap1 becomes the Total. Unlike the perceptions above, it is
    ''' not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Capturado Then .Item("24").Total = .Item("24").Cap1
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "OTRAS PRESTACIONES"
    ''' <summary>
    ''' Same selection as concept 22: the first nonzero capture wins, otherwise the previous Total
    ''' stays. The amount is fully taxable and added to PGR1.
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

#End Region

#Region "VALES ESTIMULOS"

    ''' <summary>
    ''' Prorates a captured amount for concept 27 by the days actually paid in the period. When the
    ''' concept is not captured, the existing Total is still added to PGR1 as taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        Dim Dias_mes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        Dim mDIAS_Trabajados As Double
                        ' Paid days = valid, vacation, SEPD and pending days, minus the days in
                        ' DIASF, DIASP and DIASS. For example, 15 + 0 + 0 + 0 − 1 gives 14.
                        mDIAS_Trabajados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total 'Dias Trabajados + Dias Ausetismo Justificado Pagado
                        mDIAS_Trabajados -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                        If .Item("27").Capturado Then
                            ' The divisor depends on the case. Company key "008" uses 30 and
                            ' category "C" uses 15. Any other case uses the number of days in the
                            ' period's starting month. For example, 3000 / 30 × 14 = 1400, while
                            ' for category "C", 3000 / 15 × 15 = 3000.
                            If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                                .Item("27").Total = (.Item("27").Cap1 / 30) * mDIAS_Trabajados
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("27").Total = (.Item("27").Cap1 / 15) * mDIAS_Trabajados
                            Else
                                .Item("27").Total = (.Item("27").Cap1 / Dias_mes) * mDIAS_Trabajados
                            End If

                        End If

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

    ''' <summary>
    ''' Same pattern as 21A: the captured Cap1 becomes the Total, which is fully taxable and added
    ''' to PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = .Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

#End Region

End Class
