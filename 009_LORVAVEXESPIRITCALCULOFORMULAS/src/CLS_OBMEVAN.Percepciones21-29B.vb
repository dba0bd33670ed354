' Holds payroll formulas for perceptions 21 through 29, each taking a worker, a pay period and the
' collection of concepts for that calculation, and writing Total, Exento and Gravado on its own
' concept. Most totals come from captured fields: Cap1, Cap2 or Cap3, or Capturado with Cap1. Most
' methods also add their total into PGR1. The two vacation premium methods work out a tax-exempt
' part against a cap of 15 daily UMA or minimum wages, less what the EX21 concept has already
' accumulated this year, and add it to EXEN. Errors are shown in a message box and not rethrown,
' so the caller keeps whatever was set before the failure.
Imports System.Windows.Forms

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Pays the vacation premium only in the pay window that contains the worker's hire
    ''' anniversary. Days and percentage come from dbTIPOSINTEGRACION, looked up by worker type and
    ''' years of service, and the amount is split into exempt and taxable parts.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPeriodo As CLS_PERIODO = mPERIODO
            Dim xConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Company 003 with factor category S is handed to the proportional variant, and this
            ' method returns at once, so the EXEN accumulation at the end is skipped for those
            ' workers.
            If xTrabajador.ClaveCompania.Trim = "003" And xTrabajador.CategoriaFactor = "S" Then
                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(xTrabajador, xPeriodo, xConceptos, xConceptosAnuales)
                Exit Function
            End If

            Dim Dias_Vacaciones As Integer = 0
            Dim Porcentaje_Prima As Integer = 0

            ' The yearly exemption cap is 15 days of either UMA or minimum wage, chosen by the
            ' concept's Exento_UMA flag; with a daily value of 100, Exento is 1500.
            Dim Exento As Double = IIf(xConceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' An unset FechaIngreso falls back to FechaAlta, so the anniversary and seniority
            ' below use whichever hire date is present.
            Dim FechaAlta As Date = IIf(xTrabajador.FechaIngreso = Nothing, xTrabajador.FechaAlta, xTrabajador.FechaIngreso)

            ' A 29 February hire date becomes 28 February in non-leap years, so the anniversary
            ' string below forms a real date that CDate can parse.
            If Not xPeriodo.IsBisiesto And FechaAlta.Day.ToString = "29" And FechaAlta.Month.ToString = "2" Then
                FechaAlta = FechaAlta.AddDays(-1)
            End If
            ' Built as day/month/year with the period's year, so CDate must read it under a
            ' culture that puts the day first.
            Dim FechaAniversario As String = FechaAlta.Day.ToString & "/" & FechaAlta.Month.ToString & "/" & xPeriodo.Ejercicio.ToString.Trim

            ' PRIMAS ANUALES  ESTAS SE PAGAN CUANDO LA NOMINA ES ANUAL
            Dim FechaInicial_TMP As Date
            Dim FechaFinal_TMP As Date
            Dim Pagar As Boolean = False

            ' PA means the window is the period itself and payment is always allowed; any value
            ' other than PA, IM or FM leaves Pagar False and nothing is paid.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then  ' si es anual

                FechaInicial_TMP = xPeriodo.FechaInicial
                FechaFinal_TMP = xPeriodo.FechaFinal
                Pagar = True
            End If


            ' PRIMAS MENSUALES
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                ' For IM and FM the window is the whole accumulation month, from day 1 to
                ' Dias_Mes, no matter how short the pay period is.
                FechaInicial_TMP = CDate("1/" & xPeriodo.MesAcumula & "/" & xPeriodo.Ejercicio)
                FechaFinal_TMP = CDate(xPeriodo.Dias_Mes & "/" & xPeriodo.MesAcumula & "/" & xPeriodo.Ejercicio)

                ' IM pays only in the period that opens the month, and FM only in the one that
                ' closes it, so the premium is paid once per month.
                If xPeriodo.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then Pagar = True
                If xPeriodo.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then Pagar = True

            End If

            ' Payment needs a hire date before the window starts and an anniversary inside the
            ' window, inclusive at both ends; a worker hired inside the window is not paid that
            ' year.
            If Pagar And (FechaAlta < FechaInicial_TMP) And FechaInicial_TMP <= CDate(FechaAniversario) And FechaFinal_TMP >= CDate(FechaAniversario) Then

                ' Years of service are counted up to two months before the period start. Hired
                ' 2015-03-10 with a period starting 2020-03-01 gives 1758 days to 2020-01-01, and
                ' 1758/365 = 4.82, truncated to 4, plus 1, giving 5.
                Dim vigencia As Double = (DateDiff(DateInterval.Day, FechaAlta, xPeriodo.FechaInicial.AddMonths(-2))) / 365
                vigencia = Decimal.Truncate(vigencia)
                vigencia += 1
                ' Single quotes in the worker type are doubled for the DataTable filter;
                ' antiguedad is compared as a quoted text value equal to vigencia.
                Dim row() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & vigencia & "'")
                ' With no matching row, days and percentage stay 0, so the premium total below
                ' becomes 0.
                If row.Length > 0 Then
                    Dias_Vacaciones = row(0)("dias_vacaciones")
                    Porcentaje_Prima = row(0)("porcentaje_prima")
                End If

                ' Premium equals days times daily wage times the percentage; for example 12 days ×
                ' 500 × 25/100 = 1500.
                xConceptos("21").Total = (Dias_Vacaciones * xTrabajador.SueldoDiario) * (Porcentaje_Prima / 100)
                ' Cap1 is overwritten with the looked-up days, so the concept shows how many days
                ' were paid.
                xConceptos("21").Cap1 = Dias_Vacaciones

                ' With the yearly accumulations available, the cap is reduced by what EX21 has
                ' already exempted this year; without them, each payment is checked against the
                ' full cap alone.
                If xConceptosAnuales IsNot Nothing Then

                    Dim xConceptosAnuales_TMP As CLS_CONCEPTO = xConceptosAnuales("EX21")
                    Dim ExentoAcumulado As Double = 0

                    ' In the first period of the year nothing counts as used yet, so the whole cap
                    ' is available.
                    If xPeriodo.IsAnioInicio Then   'Si es anio nuevo
                        ExentoAcumulado = Exento
                    ElseIf Exento.ToString.Trim = xConceptosAnuales_TMP.AcumuladoAnual.ToString.Trim Then
                        ExentoAcumulado = 0 'Si tiene todo el exento acumulado ya
                    Else
                        ' Otherwise the cap less the accumulated amount remains; cap 1500 with 900
                        ' used leaves 600.
                        ExentoAcumulado = Exento - xConceptosAnuales_TMP.AcumuladoAnual
                    End If

                    ' A cap already exceeded would give a negative remainder, so it is held at
                    ' zero.
                    If ExentoAcumulado < 0 Then
                        ExentoAcumulado = 0
                    End If

                    ' Remaining cap above the total makes the whole premium exempt with Gravado 0.
                    ' A positive but smaller remainder exempts just that part: 600 of a 1500
                    ' premium leaves 900 taxable. A zero remainder makes everything taxable.
                    If ExentoAcumulado > xConceptos("21").Total Then
                        xConceptos("EX21").Total = xConceptos("21").Total
                        xConceptos("21").Exento = xConceptos("21").Total
                        xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                    ElseIf ExentoAcumulado > 0 Then
                        xConceptos("EX21").Total = ExentoAcumulado
                        xConceptos("21").Exento = ExentoAcumulado
                        xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                    ElseIf ExentoAcumulado = 0 Then
                        xConceptos("EX21").Total = 0
                        xConceptos("21").Exento = 0
                        xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                    End If

                Else
                    ' Without yearly data the exempt part is the smaller of the cap and the total;
                    ' when they are equal the else branch gives the same result.
                    If Exento > xConceptos("21").Total Then 'TOTAL  SI EL IMPORTE ES MENOR A LA UMA
                        xConceptos("EX21").Total = xConceptos("21").Total
                        xConceptos("21").Exento = xConceptos("21").Total
                        xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                    Else
                        xConceptos("EX21").Total = Exento
                        xConceptos("21").Exento = Exento
                        xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                    End If
                End If

            End If


            ' This runs whether or not the payment branch ran, adding whatever EX21 currently
            ' holds to the EXEN total.
            xConceptos("EXEN").Total += xConceptos("EX21").Total

        Catch Exc As Exception
            ' The exception is shown and swallowed, so totals set before the failure stay as they
            ' are.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium from captured values. Cap1 days use the worker's own premium percentage
    ''' f_pvaca, otherwise Cap3 is taken as the amount. The exemption split matches the anniversary
    ''' method, minus its check for a cap already fully used.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim xPeriodo As CLS_PERIODO = mPERIODO
            Dim xConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' exento
            Dim Exento As Double = IIf(xConceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' PERCEPCIONES:
            If xConceptos("21").Capturado Or xConceptos("21").Cap3 <> 0 Then
                If xConceptos("21").Cap1 <> 0 Then
                    ' For example, 6 days × 400 × 25/100 = 600; Cap2 keeps the percentage used so
                    ' the result can be traced.
                    xConceptos("21").Total = (xConceptos("21").Cap1 * xTrabajador.SueldoDiario) * (xTrabajador.f_pvaca / 100)
                    xConceptos("21").Cap2 = xTrabajador.f_pvaca
                Else
                    ' With no days captured, Cap3 is taken as a ready amount; when neither
                    ' Capturado nor Cap3 applies, Total keeps its prior value.
                    xConceptos("21").Total = xConceptos("21").Cap3
                End If
            End If
            Dim ExentoNoAcumulado As Double
            If xConceptosAnuales IsNot Nothing Then

                Dim xConceptosAnuales_TMP As CLS_CONCEPTO = xConceptosAnuales("EX21")

                ' Start of year makes the full cap available; after that the cap is reduced by
                ' EX21's yearly accumulation.
                If xPeriodo.IsAnioInicio Then   'Si es anio nuevo
                    ExentoNoAcumulado = Exento
                Else
                    ' No equality shortcut here; a cap already used up gives a value of zero or
                    ' below, which the clamp below turns to zero.
                    ExentoNoAcumulado = Exento - xConceptosAnuales_TMP.AcumuladoAnual
                End If

                If ExentoNoAcumulado < 0 Then
                    ExentoNoAcumulado = 0
                End If

                ' The same three-way split: fully exempt when the remainder covers the total,
                ' partly exempt when it is positive, fully taxable when nothing remains.
                If ExentoNoAcumulado > xConceptos("21").Total Then
                    xConceptos("EX21").Total = xConceptos("21").Total
                    xConceptos("21").Exento = xConceptos("21").Total
                    xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                ElseIf ExentoNoAcumulado > 0 Then
                    xConceptos("EX21").Total = ExentoNoAcumulado
                    xConceptos("21").Exento = ExentoNoAcumulado
                    xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                Else
                    xConceptos("EX21").Total = 0
                    xConceptos("21").Exento = 0
                    xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                End If
            Else

                If Exento > xConceptos("21").Total Then  'TOTAL   SI EL IMPORTE ES MENOR A LA UMA
                    xConceptos("EX21").Total = xConceptos("21").Total
                    xConceptos("21").Exento = xConceptos("21").Total
                    xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento

                Else
                    xConceptos("EX21").Total = Exento
                    xConceptos("21").Exento = Exento
                    xConceptos("21").Gravado = xConceptos("21").Total - xConceptos("21").Exento
                End If
            End If

            ' Adds this period's exempt premium into EXEN, which collects exempt amounts across
            ' concepts.
            xConceptos("EXEN").Total += xConceptos("EX21").Total

        Catch Exc As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & Exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium from a prior fiscal year: the captured Cap1 amount, added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' When not captured, Total is not reset and keeps whatever value the concept already
            ' carried.
            If xConceptos("21A").Capturado Then
                xConceptos("21A").Total = xConceptos("21A").Cap1
            End If
            xConceptos("PGR1").Total += xConceptos("21A").Total

            xConceptos("21A").Exento = 0
            xConceptos("21A").Gravado = xConceptos("21A").Total - xConceptos("21A").Exento

        Catch Exc As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & Exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity prize: the first nonzero of Cap1, Cap2 or Cap3 becomes the total, and it is
    ''' fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' PERCEPCIONES
            If xConceptos("22").Cap1 <> 0 Then
                ' The order Cap1, Cap2, Cap3 sets priority: a nonzero Cap1 wins even if the others
                ' are filled; with all three zero, Total is left unchanged.
                xConceptos("22").Total = xConceptos("22").Cap1
            ElseIf xConceptos("22").Cap2 <> 0 Then
                xConceptos("22").Total = xConceptos("22").Cap2
            ElseIf xConceptos("22").Cap3 <> 0 Then
                xConceptos("22").Total = xConceptos("22").Cap3
            End If
            xConceptos("PGR1").Total += xConceptos("22").Total


            xConceptos("22").Exento = 0
            xConceptos("22").Gravado = xConceptos("22").Total - xConceptos("22").Exento

        Catch Exc As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & Exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Gratification for this concept: the captured amount, or for category S periods and three job
    ''' keys, a fixed rate times a base built from other concepts' totals.
    ''' </summary>
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The base is DNOM plus DPEND, and SEPD is added only when that sum is positive; DNOM
            ' 14, DPEND 0 and SEPD 1 give Monto 15.
            Dim Monto As Double = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total
            Monto = IIf(Monto > 0, Monto + mCONCEPTOS("SEPD").Total, Monto)


            ' PERCEPCIONES
            If xConceptos("23").Capturado Then
                xConceptos("23").Total = xConceptos("23").Cap1
            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                Select Case Trim(mTRABAJADOR.ClavePuesto)
                    Case "102020", "124020", "124021"
                        xConceptos("23").Total = 57.142857142857146 * Monto

                End Select
            End If

            ' Negative results, for example from a negative base, are held at zero before feeding
            ' PGR1.
            If xConceptos("23").Total <= 0 Then xConceptos("23").Total = 0
            xConceptos("PGR1").Total += xConceptos("23").Total

            xConceptos("23").Exento = 0
            xConceptos("23").Gravado = xConceptos("23").Total - xConceptos("23").Exento

        Catch Exc As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed fund: the first nonzero captured field becomes the total, added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' PERCEPCIONES
            If xConceptos("24").Cap1 <> 0 Then
                xConceptos("24").Total = xConceptos("24").Cap1
            ElseIf xConceptos("24").Cap2 <> 0 Then
                xConceptos("24").Total = xConceptos("24").Cap2
            ElseIf xConceptos("24").Cap3 <> 0 Then
                xConceptos("24").Total = xConceptos("24").Cap3
            End If
            xConceptos("PGR1").Total += xConceptos("24").Total

            xConceptos("24").Exento = 0
            xConceptos("24").Gravado = xConceptos("24").Total - xConceptos("24").Exento

        Catch Exc As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & Exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incentive: same Cap1, Cap2, Cap3 priority as concepts 22 and 24, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' PERCEPCIONES
            If xConceptos("25").Cap1 <> 0 Then
                xConceptos("25").Total = xConceptos("25").Cap1
            ElseIf xConceptos("25").Cap2 <> 0 Then
                xConceptos("25").Total = xConceptos("25").Cap2
            ElseIf xConceptos("25").Cap3 <> 0 Then
                xConceptos("25").Total = xConceptos("25").Cap3
            End If
            xConceptos("PGR1").Total += xConceptos("25").Total
            xConceptos("25").Exento = 0
            xConceptos("25").Gravado = xConceptos("25").Total - xConceptos("25").Exento
        Catch Exc As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid is paid only when captured with a positive Cap1; otherwise Total is set to 0 so
    ''' earlier values do not reach PGR1.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' PERCEPCIONES
            If xConceptos("27").Capturado And (xConceptos("27").Cap1 > 0) Then
                xConceptos("27").Total = xConceptos("27").Cap1
            Else
                xConceptos("27").Total = 0
            End If
            xConceptos("PGR1").Total += xConceptos("27").Total

            xConceptos("27").Exento = 0
            xConceptos("27").Gravado = xConceptos("27").Total - xConceptos("27").Exento

        Catch Exc As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Gasoline aid: the captured amount, or for category S periods and three job keys, a fixed
    ''' rate times the same day-based base as concept 23.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Monto is a Double here, as for the 10 de mayo gratification, so fractional
            ' days such as 14.5 are kept.
            Dim Monto As Double = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total
            Monto = IIf(Monto > 0, Monto + mCONCEPTOS("SEPD").Total, Monto)

            ' PERCEPCIONES
            If xConceptos("27B").Capturado Then
                xConceptos("27B").Total = xConceptos("27B").Cap1
            ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                Select Case Trim(mTRABAJADOR.ClavePuesto)
                    Case "013021", "101021", "128021"
                        xConceptos("27B").Total = 42.857142857142854 * Monto
                End Select
            End If

            If xConceptos("27B").Total <= 0 Then xConceptos("27B").Total = 0

            xConceptos("PGR1").Total += xConceptos("27B").Total

            xConceptos("27B").Exento = 0
            xConceptos("27B").Gravado = xConceptos("27B").Total - xConceptos("27B").Exento

        Catch Exc As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Transport aid: reset to zero, then taken from Cap1 if captured, added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' The reset means a period without capture contributes 0 instead of a value left from
            ' before.
            xConceptos("27D").Total = 0

            ' PERCEPCIONES
            If xConceptos("27D").Capturado Then
                xConceptos("27D").Total = xConceptos("27D").Cap1
            End If
            xConceptos("PGR1").Total += xConceptos("27D").Total
            xConceptos("27D").Exento = 0
            xConceptos("27D").Gravado = xConceptos("27D").Total - xConceptos("27D").Exento

        Catch Exc As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' School supplies aid: reset, then the captured Cap1 amount, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            xConceptos("27E").Total = 0
            ' PERCEPCIONES
            If xConceptos("27E").Capturado Then
                xConceptos("27E").Total = xConceptos("27E").Cap1
            End If
            xConceptos("PGR1").Total += xConceptos("27E").Total
            xConceptos("27E").Exento = 0
            xConceptos("27E").Gravado = xConceptos("27E").Total - xConceptos("27E").Exento

        Catch Exc As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bereavement aid: reset, then the captured Cap1 amount, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            xConceptos("28").Total = 0
            ' PERCEPCIONES
            If xConceptos("28").Capturado Then
                xConceptos("28").Total = xConceptos("28").Cap1
            End If
            xConceptos("PGR1").Total += xConceptos("28").Total

            xConceptos("28").Exento = 0
            xConceptos("28").Gravado = xConceptos("28").Total - xConceptos("28").Exento

        Catch Exc As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly prize: Cap1 as an amount or, failing that, Cap2 as days times the daily wage, for
    ''' example 3 × 500 = 1500. This method does not add the total to PGR1.
    ''' </summary>
    Public Function p_28A_PREMIO_MENSUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim xTrabajador As CLS_TRABAJADORc = mTRABAJADOR

            xConceptos("28A").Total = 0
            ' PERCEPCIONES
            If xConceptos("28A").Capturado Then
                If xConceptos("28A").Cap1 <> 0 Then
                    xConceptos("28A").Total = xConceptos("28A").Cap1
                ElseIf xConceptos("28A").Cap2 <> 0 Then
                    xConceptos("28A").Total = xConceptos("28A").Cap2 * xTrabajador.SueldoDiario
                End If
            End If

            xConceptos("28A").Exento = 0
            xConceptos("28A").Gravado = xConceptos("28A").Total - xConceptos("28A").Exento

        Catch Exc As Exception
            MessageBox.Show("p_28A_PREMIO_MENSUAL_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Bonus on concept 29: reset, then the captured Cap1. This method does not add it to PGR1, and
    ''' p_29_OTRAS_PERCEPCIONES_ writes the same concept.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            xConceptos("29").Total = 0

            ' PERCEPCIONES
            If xConceptos("29").Capturado Then
                xConceptos("29").Total = xConceptos("29").Cap1
            End If

            xConceptos("29").Exento = 0
            xConceptos("29").Gravado = xConceptos("29").Total - xConceptos("29").Exento

        Catch Exc As Exception
            MessageBox.Show("p_29_BONO_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus: reset, then the captured Cap1 amount, added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            xConceptos("29B").Total = 0

            ' PERCEPCIONES
            If xConceptos("29B").Capturado Then
                xConceptos("29B").Total = xConceptos("29B").Cap1
            End If
            xConceptos("PGR1").Total += xConceptos("29B").Total
            xConceptos("29B").Exento = 0
            xConceptos("29B").Gravado = xConceptos("29B").Total - xConceptos("29B").Exento

        Catch Exc As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & Exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 29 from the first nonzero captured field and adds it to PGR1; when p_29_BONO_
    ''' also runs, the later call sets the final total.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim xConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' PERCEPCIONES
            If xConceptos("29").Cap1 <> 0 Then
                xConceptos("29").Total = xConceptos("29").Cap1
            ElseIf xConceptos("29").Cap2 <> 0 Then
                xConceptos("29").Total = xConceptos("29").Cap2
            ElseIf xConceptos("29").Cap3 <> 0 Then
                xConceptos("29").Total = xConceptos("29").Cap3
            End If
            xConceptos("PGR1").Total += xConceptos("29").Total
            ' As with the other captured perceptions here, nothing is exempt, so Gravado equals
            ' Total.
            xConceptos("29").Exento = 0
            xConceptos("29").Gravado = xConceptos("29").Total - xConceptos("29").Exento

        Catch Exc As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Exc.Message)
        End Try

    End Function


End Class
