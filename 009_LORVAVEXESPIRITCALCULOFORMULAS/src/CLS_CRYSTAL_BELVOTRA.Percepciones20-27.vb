' Computes payroll perception concepts 20 through 27 for one worker and one period by reading and
' writing entries of a concept collection keyed by code. Each function reads the captured inputs
' on its own concept (Capturado, Cap1 to Cap3), derives Total, splits it into Exento and Gravado,
' and usually adds the amount to the running "PGR1" entry; the holiday premium functions also feed
' "EX21" and "EXEN". p_21_PRIMA_VACACIONAL_ chooses the proportional, anniversary or captured
' variant from the company key and gPARAMS02 settings, and the proportional variant reads the
' totals of "20" and "20A", so those must be computed first. Because PGR1 and EXEN are incremented
' rather than assigned, running a function twice adds its amount twice. Errors are caught per
' function and shown in a message box, which can leave the collection partly updated.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms


Partial Public Class CLS_CRYSTAL_BELVOTRA

    Implements I_FORMULARIO


    ''' <summary>
    ''' Vacation pay. When captured, Cap1 is a number of days paid at the daily salary, and Cap2 is
    ''' a fixed amount used only when Cap1 is zero. When not captured, the day count comes from the
    ''' "DVAC" total. Example: Cap1 3 and SueldoDiario 500 give Total 1500, which is wholly taxed.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            ' Copies the captured day count onto DVAC's Cap1, so the vacation days
                            ' are recorded on the day concept as well.
                            mCONCEPTOS("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    ElseIf mCONCEPTOS("DVAC").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("DVAC").Total
                        .Item("20").Cap1 = mCONCEPTOS("DVAC").Total
                    End If
                    .Item("PGR1").Total += .Item("20").Total
                    ' Vacation pay has no exempt part, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Proportional vacation accrual. A daily factor is taken as table days divided by 365, then
    ''' multiplied by payroll days (DNOM plus DPEND plus any extra day) and the daily salary.
    ''' Example: 12 days gives 0.03288; with 15 days and salary 400 the result is about 197.26.
    ''' </summary>
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO
                ' The day count is taken from the month of the period's start date, not its end
                ' date.
                Dim DiasMesNomina As Integer = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial)) '04/04/2023
                Dim DiaExtra As Integer = 0
                ' The extra day is added only when every one of these holds: a 31-day month, a
                ' period category starting with "Q", the last period of the month, a worker type
                ' starting with "C", and the PagoConfianza flag.
                If DiasMesNomina = 31 And Mid(mPer.Categoria, 1, 1) = "Q" And mPer.IsMesFin And Mid(mTrab.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    DiaExtra = 1
                End If
                Dim aniosAntig As Integer

                ' The completed years plus one: a hire in December and a period ending the next
                ' January give aniosAntig 1.
                aniosAntig = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1 'cambio 2023: Cambio fecha 01/01/2023
                ' Looks up the row matching the worker type and seniority. Single quotes in the
                ' type are doubled so the filter expression stays valid, and seniority is compared
                ' as text.
                Dim diasVacaciones() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") + "' AND antiguedad = '" & aniosAntig & "'")

                Dim diasVaca As Double = 0

                ' If no row matches, the factor stays 0, so both 20A and the Cap1 of 21 become
                ' zero.
                If diasVacaciones.Length > 0 Then
                    Dim diasV As Integer = CInt((diasVacaciones(0)("dias_vacaciones")))
                    Dim porcPrima As Double = CDbl(diasVacaciones(0)("porcentaje_prima"))


                    diasVaca = diasV / 365
                End If
                ' Marks 21 as captured with the daily factor in Cap1. Any p_21 variant that runs
                ' after this takes its captured branch and computes Cap1 × SueldoDiario × f_pvaca
                ' / 100.
                .Item("21").Cap1 = diasVaca
                .Item("21").Capturado = True
                .Item("20A").Cap1 = diasVaca
                .Item("20A").Total = diasVaca * (.Item("DNOM").Total + .Item("DPEND").Total + DiaExtra) * mTRABAJADOR.SueldoDiario
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Holiday premium entry point. The exemption cap is 15 times either the daily UMA or the
    ''' minimum wage, chosen by the concept's Exento_UMA flag. A captured premium is computed here
    ''' directly; otherwise the work goes to one of the variant functions.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        'Estado: A Revisión 
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO
                Dim mConAnu As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                Dim UMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Captured case: Cap1 is days priced at the daily salary times the worker's
                ' premium percentage, Cap2 is a fixed amount, and if both are zero Total is 0.
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTrab.SueldoDiario * (mTrab.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    Else
                        .Item("21").Total = 0
                    End If
                    .Item("EX21").Total = 0
                    If .Item("21").Total > 0 AndAlso .Item("21").Total <> 0 Then
                        ' The exempt part is the smaller of Total and the cap. Example: Total 2000
                        ' with cap 1500 gives Exento 1500 and Gravado 500.
                        If UMA > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("PGR1").Total += .Item("21").Total - UMA
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = UMA
                            .Item("21").Exento = UMA
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Company key 003 uses the anniversary variant only for category "C"; other
                    ' 003 categories get no calculation here.
                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTrab, mPer, mCONCEPTOS, mConAnu)
                    End If
                    ' For other companies, TipoPrimaVacacional selects the variant: "P" for
                    ' proportional, "A" for anniversary, "C" for captured. Any other value leaves
                    ' concept 21 untouched.
                    If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                        If gPARAMS02.TipoPrimaVacacional = "P" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTrab, mPer, mCONCEPTOS, mConAnu)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                            p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTrab, mPer, mCONCEPTOS, mConAnu)
                        ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                            p_21_PRIMA_VACACIONAL_CAPTURADA_(mTrab, mPer, mCONCEPTOS, mConAnu)
                        End If
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Proportional premium. A percentage is applied to this period's vacation amounts (concepts 20
    ''' and 20A), then the exemption is limited by what the annual EX21 accumulation has already
    ''' used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        'ESTADO: REVISADA
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO
                Dim mConAnu As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim UMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTrab.SueldoDiario * (mTrab.f_pvaca / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ' Cap3 is a percentage of the combined totals of 20 and 20A. Example: totals
                    ' of 1500 and 0 with Cap3 25 give 375.
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else 'no capturada
                    ' When not captured, the worker's f_pvaca percentage is applied to the same
                    ' base, and Cap1 records the combined day counts of 20 and 20A.
                    .Item("21").Total = ((.Item("20").Total + .Item("20A").Total) * (mTrab.f_pvaca / 100))
                    .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                End If


                Dim ImporteExento As Double
                ' With annual totals present, the remaining exemption is the full cap in the first
                ' period of the year; otherwise it is the cap minus EX21 already accumulated,
                ' floored at zero. Example: cap 1500 and 1000 accumulated leave 500; a Total of
                ' 800 then gives Exento 500 and Gravado 300.
                If Not mConAnu Is Nothing Then
                    Dim conceptoAnual As CLS_CONCEPTO = mConAnu.Item("EX21")
                    If mPer.IsAnioInicio Then
                        ImporteExento = UMA
                    Else
                        ' The cap and the accumulated amount are compared through their text
                        ' forms; when both print the same, no exemption remains.
                        If UMA.ToString() = conceptoAnual.AcumuladoAnual.ToString() Then
                            ImporteExento = 0
                        Else
                            ImporteExento = UMA - conceptoAnual.AcumuladoAnual
                        End If
                    End If
                    If ImporteExento < 0 Then ImporteExento = 0
                    If ImporteExento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If ImporteExento > 0 Then
                            .Item("EX21").Total = ImporteExento
                            .Item("21").Exento = ImporteExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    ' Without annual totals, only this period's cap applies. A positive Total
                    ' below the cap is fully exempt; otherwise the cap is recorded as exempt.
                    If UMA > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - UMA
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = UMA
                        .Item("21").Exento = UMA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' The exempt amount of this period is added to the overall exempt total.
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Anniversary premium. Company key 003 with category "S" is sent to the proportional variant.
    ''' Everyone else is paid the full premium only in the period whose payment window contains the
    ''' worker's anniversary date in the current exercise.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object


        Dim cpto21 As Integer = 0
        Dim cpto21Prima As Integer = 0
        Dim mTrab As CLS_TRABAJADORc
        Dim mPer As CLS_PERIODO
        Try

            With mCONCEPTOS
                mTrab = mTRABAJADOR
                mPer = mPERIODO
                Dim mConAnu As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                Else
                    Dim ImporteExento As Double
                    Dim UMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                    ' The hire date falls back to FechaAlta when FechaIngreso is the default Date
                    ' value.
                    Dim fechaInicio As Date = IIf(mTrab.FechaIngreso = Nothing, mTrab.FechaAlta, mTrab.FechaIngreso)
                    ' A 29 February hire date is moved back one day in non-leap periods, so the
                    ' anniversary text built below still forms a valid date.
                    If Not mPer.IsBisiesto And fechaInicio.Day.ToString() = "29" And fechaInicio.Month.ToString() = "2" Then ' Para los casos de año bisiesto que queden con día 29 de febrero
                        fechaInicio = fechaInicio.AddDays(-1)
                    End If
                    ' The anniversary is built as day/month/exercise text. CDate parses it with
                    ' the current culture, so the code depends on day-first date settings.
                    Dim DiaBaseAnivers As String = fechaInicio.Day.ToString() & "/" & fechaInicio.Month.ToString() & "/" & mPer.Ejercicio.ToString.Trim()
                    Dim FechaInicioPerVac As Date
                    Dim FechaFinPerVac As Date
                    Dim PerVacPagada As Boolean = False
                    ' "PA" uses the payroll period itself as the window, and every period is
                    ' eligible.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                        FechaInicioPerVac = mPer.FechaInicial
                        FechaFinPerVac = mPer.FechaFinal
                        PerVacPagada = True
                    End If
                    ' "IM" and "FM" use the whole accumulation month as the window. Only the
                    ' month's first period (IM) or last period (FM) may pay; any other frequency
                    ' leaves PerVacPagada False and nothing is computed.
                    If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                        FechaInicioPerVac = CDate("1/" & mPer.MesAcumula & "/" & mPer.Ejercicio)
                        FechaFinPerVac = CDate(mPer.Dias_Mes & "/" & mPer.MesAcumula & "/" & mPer.Ejercicio)
                        If mPer.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then PerVacPagada = True 'Pagaría periodo 1 de mes
                        If mPer.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then PerVacPagada = True
                    End If

                    cpto21 = mTRABAJADOR.f_vaca
                    cpto21Prima = mTRABAJADOR.f_pvaca
                    ' Pays only when the hire date is before the window and the anniversary lies
                    ' inside it. Example: a monthly window for month 3 pays a worker hired on day
                    ' 10 of month 3 in an earlier year.
                    If PerVacPagada And fechaInicio < FechaInicioPerVac And FechaInicioPerVac <= CDate(DiaBaseAnivers) And FechaFinPerVac >= CDate(DiaBaseAnivers) Then
                        Dim yearAniversario As Double
                        Dim diasAniversario As Integer
                        yearAniversario = Decimal.Truncate(DateDiff(DateInterval.Day, fechaInicio, mPer.FechaInicial.AddMonths(-2)) / 365)
                        ' The full premium is f_vaca days times the daily salary times the f_pvaca
                        ' percentage. Example: 12 days, salary 500 and 25 percent give 1500.
                        .Item("21").Total = cpto21 * mTrab.SueldoDiario * (cpto21Prima / 100)
                        .Item("21").Cap1 = cpto21
                        ' For company key 009, the premium is converted into a daily amount in
                        ' Cap3 (Total / 365), and Total is then recomputed from that daily amount
                        ' and a day count.
                        If mTrab.ClaveCompania.Trim = "009" Then
                            .Item("21").Cap3 = .Item("21").Total / 365
                            diasAniversario = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(DiaBaseAnivers)) And (mPer.FechaFinal >= CDate(DiaBaseAnivers))
                            .Item("21").Total = .Item("21").Cap3 * diasAniversario
                        End If
                        ' The exemption uses the same annual remaining-cap rule as the
                        ' proportional variant.
                        If Not mConAnu Is Nothing Then
                            Dim conceptoAnual As CLS_CONCEPTO = mConAnu.Item("EX21")
                            If mPer.IsAnioInicio Then
                                ImporteExento = UMA
                            Else
                                If UMA.ToString().Trim() = conceptoAnual.AcumuladoAnual.ToString().Trim() Then
                                    ImporteExento = 0
                                Else
                                    ImporteExento = UMA - conceptoAnual.AcumuladoAnual
                                End If
                            End If
                            If ImporteExento < 0 Then ImporteExento = 0
                            If ImporteExento > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                If ImporteExento > 0 Then
                                    .Item("EX21").Total = ImporteExento
                                    .Item("21").Exento = ImporteExento
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                ElseIf ImporteExento = 0 Then
                                    .Item("EX21").Total = 0
                                    .Item("21").Exento = 0
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        Else
                            ' Without annual totals, the amount above the cap is added to PGR1.
                            ' Example: Total 2000 with cap 1500 gives Exento 1500 and adds 500.
                            If .Item("21").Total > UMA Then
                                .Item("EX21").Total = UMA
                                .Item("PGR1").Total += .Item("21").Total - UMA
                                .Item("21").Exento = UMA
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                    End If

                    ' EXEN receives EX21's current Total whichever branch ran, including periods
                    ' where no premium was computed in this call.
                    .Item("EXEN").Total += .Item("EX21").Total

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

        'Estado: Pendiente 

    End Function


    ''' <summary>
    ''' Captured premium. Only a captured concept is recomputed: Cap1 is days, with Cap2 overwritten
    ''' by the worker's f_pvaca percentage, and otherwise Cap3 is taken as the amount. A concept
    ''' that is not captured keeps its existing Total.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        'Captura Primero
        Try
            With mCONCEPTOS
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPer As CLS_PERIODO = mPERIODO
                Dim mConAnu As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim UMA As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("21").Capturado Then
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Cap2 = mTrab.f_pvaca
                        .Item("21").Total = .Item("21").Cap1 * mTrab.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        .Item("21").Total = .Item("21").Cap3
                    End If
                End If
                Dim ImporteExento As Double
                ' The remaining exemption is the cap in the first period of the year; otherwise it
                ' is the cap minus accumulated EX21, floored at zero.
                If Not mConAnu Is Nothing Then
                    Dim conceptoAnual As CLS_CONCEPTO = mConAnu.Item("EX21")
                    If mPer.IsAnioInicio Then
                        ImporteExento = UMA
                    Else
                        ImporteExento = UMA - conceptoAnual.AcumuladoAnual
                    End If
                    If ImporteExento < 0 Then ImporteExento = 0
                    If ImporteExento > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        If ImporteExento > 0 Then
                            .Item("EX21").Total = ImporteExento
                            .Item("21").Exento = ImporteExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                Else
                    If UMA > .Item("21").Total And .Item("21").Total > 0 Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("PGR1").Total += .Item("21").Total - UMA
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = UMA
                        .Item("21").Exento = UMA
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                .Item("EXEN").Total += .Item("EX21").Total

            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Vacation premium from a previous exercise. When captured, Cap1 is the amount; the result is
    ''' fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Estado: Revisado
        Try
            With mCONCEPTOS

                If .Item("21A").Capturado Then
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


    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Estado: Revisado
        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2 and Cap3 is used, without checking Capturado.
                ' If all three are zero, the prior Total is kept.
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
    ''' Gratification. When captured, Cap1 is the amount; it is fully taxed and added to PGR1.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Estado: Revisado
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
    ''' Deduction for an excess payment. The captured Cap1 is stored as a negative Total, so Cap1
    ''' 300 gives -300. This amount is not added to PGR1.
    ''' </summary>
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Estado: Revisado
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
    ''' Incentive. The first non-zero Cap field becomes the amount, in the same order as concept 22,
    ''' and it is fully taxed.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Estado: Revisado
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
    ''' Rent aid. The captured Cap1 is a monthly amount that is prorated by the days worked in the
    ''' period.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        'Estado: Revisado
        Try
            With mCONCEPTOS
                Dim mPer As CLS_PERIODO = mPERIODO
                Dim mTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim DIASMES As Integer = DateTime.DaysInMonth(Year(mPer.FechaInicial), Month(mPer.FechaInicial))
                Dim DIASGRAVADOS As Double
                ' Days paid are vigent, vacation, SEPD and pending days, minus the DIASF, DIASP
                ' and DIASS totals.
                DIASGRAVADOS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total 'Se movió de lugar para que la variable incluya Vacaciones
                DIASGRAVADOS = DIASGRAVADOS - (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                If .Item("27").Capturado Then
                    ' The divisor is 30 for company key 008, 15 for category "C", and otherwise
                    ' the calendar days of the start month. Example: Cap1 3000 over 15 days gives
                    ' 1500 with 30, or about 1451.61 with a 31-day month.
                    If mTrab.ClaveCompania.Trim = "008" Then
                        .Item("27").Total = (.Item("27").Cap1 / 30) * DIASGRAVADOS
                    ElseIf mTrab.CategoriaFactor.Trim = "C" Then
                        .Item("27").Total = (.Item("27").Cap1 / 15) * DIASGRAVADOS
                    Else
                        .Item("27").Total = (.Item("27").Cap1 / DIASMES) * DIASGRAVADOS
                    End If
                End If
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0

                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try

    End Function

End Class
