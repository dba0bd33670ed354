' Computes a group of payroll earning concepts for one worker and one period, identified by codes
' such as "21", "23", "30" and "31", writing Total, Exento and Gravado back onto the shared
' concept collection passed in. Each method fills its concept either from captured values (Cap1,
' Cap2, Cap3, where the first non-zero one wins) or from worker data and lookup tables. It then
' adds its result to running aggregate concepts (EXEN for exempt vacation premium, PGR1 or PGR2
' for other sums), which these methods only add to and never reset. Exempt ceilings come from
' gPARAMS02 as UMA_Diario or SalarioMinimoDf times a day count, chosen by each concept's
' Exento_UMA flag, and the vacation premium and aguinaldo ceilings are reduced by annual amounts
' kept in a second collection. Call order matters: p_23 reads DVIG and DPEND, and p_31A reads
' concept 31, so those must be filled first. Any exception is caught per method and shown in a
' MessageBox, leaving whatever that method had already written.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms
Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO
#Region "TITULO:        CLS_LORVADEX"
#Region "VERSION:   0.0.0"

    ' DESCRIPCION:    Clase de Calculos Lorvavex's
    '           CLS_LORVADEX
#End Region

#Region "DESCRIPCION DE LAS CONSTANTES"
#End Region

#Region "DESCRIPCION DE LAS ESTRUCTURAS & OBJETOS"
#End Region

#Region "PROPIEDADES DE LA CLASE"
#End Region

#Region "DESCRIPCION DE LAS VARIABLES"
#End Region
#Region "PRIMA_VACACIONAL_ANIVERSARIO_"
    ''' <summary>
    ''' Pays the vacation premium (concept 21) only when the worker's hire anniversary falls inside
    ''' the window chosen by gPARAMS02.Frecuencia_PrimaVac, using vacation days and premium
    ''' percentage looked up by seniority. It then splits the amount into exempt and taxed parts
    ''' against a ceiling reduced by the year's accumulated EX21.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Dim Conceptos As CLS_COLLECTION_CONCEPTOS
        Dim Trabajador As CLS_TRABAJADORc
        Dim Periodo As CLS_PERIODO
        Dim Anuales As CLS_COLLECTION_CONCEPTOS
        Dim ConcepQnAX As CLS_CONCEPTO
        Dim dRowsTipoIntegracion() As DataRow
        Dim dFechaAlta As Date
        Dim Antiguedad As Double
        Dim DiasVacaciones As Integer = 0
        Dim iPorcentajePrimaVac As Integer = 0
        Dim vExentoTotal As Double
        Dim vExentoDisponible As Double
        Dim vFechaPago As String
        Dim vFechaIP As DateTime
        Dim vFechaFP As DateTime
        Dim vValido As Boolean = False

        Try
            Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Anuales = mCONCEPTOSANUALES

            ' Ceiling for the whole year: either UMA_Diario or SalarioMinimoDf times 15, depending
            ' on the concept's Exento_UMA flag.
            vExentoTotal = IIf(Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' A Nothing FechaIngreso falls back to FechaAlta, so the later steps always have a
            ' date to measure seniority and the anniversary from.
            dFechaAlta = IIf(Trabajador.FechaIngreso = Nothing, Trabajador.FechaAlta, Trabajador.FechaIngreso)
            ' In a period year that is not leap, a 29 February hire date becomes 28 February so
            ' the date string built next can be parsed.
            If Not Periodo.IsBisiesto And dFechaAlta.Day.ToString = "29" And dFechaAlta.Month.ToString = "2" Then
                dFechaAlta = dFechaAlta.AddDays(-1)
            End If
            ' The anniversary is built as day/month/year text and read with that exact pattern,
            ' whatever the culture.
            vFechaPago = dFechaAlta.Day.ToString & "/" & dFechaAlta.Month.ToString & "/" & Periodo.Ejercicio.ToString.Trim

            ' se agrego la validacion del periodo
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                ' "PA" uses the period's own start and end dates as the window and is always
                ' eligible.
                vFechaIP = Periodo.FechaInicial
                vFechaFP = Periodo.FechaFinal
                vValido = True
            End If

            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                ' For "IM" and "FM" the window is the whole accumulation month: day 1 through
                ' Periodo.Dias_Mes of MesAcumula in the period's year. A Dias_Mes that the month
                ' cannot hold makes ParseExact throw, which lands in the Catch.
                vFechaIP = Date.ParseExact("1/" & Periodo.MesAcumula & "/" & Periodo.Ejercicio, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                vFechaFP = Date.ParseExact(Periodo.Dias_Mes & "/" & Periodo.MesAcumula & "/" & Periodo.Ejercicio, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                ' Both month modes share the same window, but payment is allowed only in the
                ' month's first period for "IM" or its last period for "FM". Any other frequency
                ' value leaves vValido False, so nothing is paid.
                If Periodo.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    vValido = True
                End If
                If Periodo.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    vValido = True
                End If
            End If

            ' Requires hire before the window start and the anniversary within [vFechaIP,
            ' vFechaFP]. Because VB And does not short-circuit, vFechaPago is parsed even when
            ' vValido is False. When this block is skipped, EX21 keeps its previous Total, which
            ' is still added to EXEN after the block.
            If vValido And dFechaAlta < vFechaIP And vFechaIP <= Date.ParseExact(vFechaPago, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture) And vFechaFP >= Date.ParseExact(vFechaPago, "d/M/yyyy", System.Globalization.CultureInfo.InvariantCulture) Then
                ' Seniority in whole years is counted to two months before the period start.
                ' Example: hire 10/03/2015, period start 01/03/2024, giving 01/01/2024 and 3219
                ' days; 3219 / 365 = 8.82, truncated to 8, plus 1 gives 9.
                Antiguedad = DateDiff(DateInterval.Day, dFechaAlta, Periodo.FechaInicial.AddMonths(-2)) / 365
                Antiguedad = Decimal.Truncate(Antiguedad)
                Antiguedad += 1
                ' The table row is matched on worker type and the seniority value written as text,
                ' so Antiguedad must already be a whole number here (for example "9", not "8.82").
                dRowsTipoIntegracion = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")

                ' With no matching row, days and percentage stay 0, so the premium below becomes 0
                ' rather than raising an error.
                If dRowsTipoIntegracion.Length > 0 Then
                    DiasVacaciones = dRowsTipoIntegracion(0).Item("dias_vacaciones")
                    ' The percentage is stored in an Integer, so a fractional percentage in the
                    ' row is rounded when assigned.
                    iPorcentajePrimaVac = dRowsTipoIntegracion(0).Item("porcentaje_prima")
                End If
                ' Example: 12 days × SueldoDiario 500 × 25 / 100 = 1500.
                Conceptos("21").Total = DiasVacaciones * Trabajador.SueldoDiario * (iPorcentajePrimaVac / 100)

                ' With annual data the ceiling is whatever the year's EX21 has not yet used.
                ' Without it, the full ceiling is applied to this payment alone.
                If Not Anuales Is Nothing Then
                    ConcepQnAX = Anuales("EX21")

                    ' In the first period of the year the annual accumulation is ignored and the
                    ' whole ceiling is available.
                    If Periodo.IsAnioInicio Then
                        vExentoDisponible = vExentoTotal
                    Else
                        ' Equality is tested on the numbers' text forms, so a ceiling already
                        ' fully used yields exactly 0. Otherwise the remainder may go negative and
                        ' is clamped below.
                        If vExentoTotal.ToString.Trim = ConcepQnAX.AcumuladoAnual.ToString.Trim Then
                            vExentoDisponible = 0
                        Else
                            vExentoDisponible = vExentoTotal - ConcepQnAX.AcumuladoAnual
                        End If
                    End If

                    If vExentoDisponible < 0 Then vExentoDisponible = 0

                    ' Example: ceiling 1500 with 900 accumulated leaves 600 available. A premium
                    ' of 1500 then gives EX21 = 600, Exento 600 and Gravado 900. A premium of 400
                    ' is fully exempt.
                    If vExentoDisponible > Conceptos("21").Total Then
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    ElseIf vExentoDisponible > 0 Then
                        Conceptos("EX21").Total = vExentoDisponible
                        Conceptos("21").Exento = vExentoDisponible
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    ElseIf vExentoDisponible = 0 Then
                        ' Ceiling already used up, so the whole premium is taxed and EX21
                        ' contributes nothing to EXEN.
                        Conceptos("EX21").Total = 0
                        Conceptos("21").Exento = 0
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                Else

                    ' Same split as above, but against the full ceiling because there are no
                    ' annual amounts to subtract.
                    If Conceptos("21").Total > vExentoTotal Then
                        Conceptos("EX21").Total = vExentoTotal
                        Conceptos("21").Exento = vExentoTotal
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                End If
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("EXEN").Total = Conceptos("EXEN").Total + Conceptos("EX21").Total
            '------Calcula Concepto-----------------------------------
            '------------------------------------------------------------
        Catch ex As Exception
            ' Errors are shown, not rethrown, so the caller continues with whatever concepts were
            ' already updated.
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "PRIMA_VACACIONAL_CAPTURADA_"
    ''' <summary>
    ''' Vacation premium from captured values: Cap1 or Cap3 are days paid at 25% of SueldoDiario,
    ''' and Cap2 is an amount taken as is. Only a captured concept is split and added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc
            Dim Periodo As CLS_PERIODO
            Dim Anuales As CLS_COLLECTION_CONCEPTOS
            Dim ConcepQnAX As CLS_CONCEPTO
            Dim vExentoTotal As Double
            Dim vExentoDisponible As Double

            Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            Periodo = mPERIODO
            Anuales = mCONCEPTOSANUALES

            ' Same ceiling rule as the anniversary premium: 15 times UMA_Diario or
            ' SalarioMinimoDf.
            vExentoTotal = IIf(Conceptos("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If Conceptos("21").Capturado Then
                ' Priority is Cap1, then Cap2, then Cap3. If all three are zero, Total keeps its
                ' earlier value and is still split below. Example: Cap1 = 10 days, SueldoDiario
                ' 400 gives 10 × 400 × 0.25 = 1000.
                If Conceptos("21").Cap1 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap1 * Trabajador.SueldoDiario * (25 / 100)
                ElseIf Conceptos("21").Cap2 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap2
                ElseIf Conceptos("21").Cap3 <> 0 Then
                    Conceptos("21").Total = Conceptos("21").Cap3 * Trabajador.SueldoDiario * (25 / 100)
                End If
                '------------------------------------------------------------------------------
                If Not Anuales Is Nothing Then
                    ' Unlike the anniversary version, the remainder is plain subtraction with no
                    ' text comparison, so an accumulation above the ceiling gives a negative
                    ' value, which the next check clamps to 0.
                    ConcepQnAX = Anuales("EX21")

                    If Periodo.IsAnioInicio Then
                        vExentoDisponible = vExentoTotal
                    Else
                        vExentoDisponible = vExentoTotal - ConcepQnAX.AcumuladoAnual
                    End If

                    If vExentoDisponible < 0 Then vExentoDisponible = 0

                    ' Exempt part is the smaller of Total and the available ceiling, and EX21
                    ' mirrors it so it can be added to EXEN.
                    If vExentoDisponible > Conceptos("21").Total Then
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    ElseIf vExentoDisponible > 0 Then
                        Conceptos("EX21").Total = vExentoDisponible
                        Conceptos("21").Exento = vExentoDisponible
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = 0
                        Conceptos("21").Exento = 0
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                Else

                    ' Without annual data the full ceiling caps the exempt part of this single
                    ' payment.
                    If Conceptos("21").Total > vExentoTotal Then
                        Conceptos("EX21").Total = vExentoTotal
                        Conceptos("21").Exento = vExentoTotal
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    Else
                        Conceptos("EX21").Total = Conceptos("21").Total
                        Conceptos("21").Exento = Conceptos("21").Total
                        Conceptos("21").Gravado = Conceptos("21").Total - Conceptos("21").Exento
                    End If
                End If
                '-------------------------------------------------------------------------------------------------
                '------Calcula Concepto-----------------------------------
                Conceptos("EXEN").Total = Conceptos("EXEN").Total + Conceptos("EX21").Total
                '------Calcula Concepto-----------------------------------
            End If

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "PRIMA_VACACIONAL_CAPTURADA_No_Gravable"
    ''' <summary>
    ''' Captured vacation premium that is fully taxed: Cap1 days at Cap2 percent of SueldoDiario, or
    ''' Cap3 as a fixed amount.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc

            Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            If Conceptos("21A").Capturado Then
                ' Both Cap1 and Cap2 must be non-zero to use the formula. Example: 10 days,
                ' SueldoDiario 400, Cap2 30 gives 10 × 400 × 0.30 = 1200. Otherwise a non-zero
                ' Cap3 is taken as the amount.
                If Conceptos("21A").Cap1 <> 0 AndAlso Conceptos("21A").Cap2 <> 0 Then
                    Conceptos("21A").Total = Conceptos("21A").Cap1 * Trabajador.SueldoDiario * (Conceptos("21A").Cap2 / 100)
                ElseIf Conceptos("21A").Cap3 <> 0 Then
                    Conceptos("21A").Total = Conceptos("21A").Cap3
                End If
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("21A").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("21A").Exento = 0
            ' Exento is forced to 0, so Gravado equals Total. PGR1 receives Total even when the
            ' concept is not captured, in which case its existing Total is what gets added.
            Conceptos("21A").Gravado = Conceptos("21A").Total - Conceptos("21A").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "COMPENSACION_EXTRAORDINARIA_1"
    ''' <summary>
    ''' Concept 22 takes the first non-zero of Cap1, Cap2, Cap3 as its amount, with no Capturado
    ''' check. When all are zero, Total is left as it was and still added to PGR1.
    ''' </summary>
    Public Function p_22_COMPENSACION_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            If Conceptos("22").Cap1 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap1
            ElseIf Conceptos("22").Cap2 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap2
            ElseIf Conceptos("22").Cap3 <> 0 Then
                Conceptos("22").Total = Conceptos("22").Cap3
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("22").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("22").Exento = 0
            ' Fully taxed: Exento 0, so Gravado equals Total.
            Conceptos("22").Gravado = Conceptos("22").Total - Conceptos("22").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_22_COMPENSACION_EXTRAORDINARIA_() : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "COMPENSACION_EXTRAORDINARIA_2"
    ''' <summary>
    ''' Concept 23 is filled only when captured. Cap1 is a multiplier on the current DVIG plus DPEND
    ''' totals, so those concepts must already be computed for this period.
    ''' </summary>
    Public Function p_23_COMPENSACION_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS

            ' Example: Cap1 2 with DVIG 3000 and DPEND 500 gives 2 × 3500 = 7000. Cap2 or Cap3 are
            ' taken as amounts.
            If Conceptos("23").Capturado Then
                If Conceptos("23").Cap1 <> 0 Then
                    ' 23	Compensación Extraordinaria	F	0	0	0	99.99	PP
                    Conceptos("23").Total = Conceptos("23").Cap1 * (Conceptos("DVIG").Total + Conceptos("DPEND").Total)
                ElseIf Conceptos("23").Cap2 <> 0 Then
                    Conceptos("23").Total = Conceptos("23").Cap2
                ElseIf Conceptos("23").Cap3 <> 0 Then
                    Conceptos("23").Total = Conceptos("23").Cap3
                Else
                    ' A captured concept with all three values at zero is explicitly zeroed. An
                    ' uncaptured one keeps its earlier Total, which is still added to PGR1.
                    Conceptos("23").Total = 0
                End If
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("23").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("23").Exento = 0
            ' Fully taxed: Exento 0, so Gravado equals Total.
            Conceptos("23").Gravado = Conceptos("23").Total - Conceptos("23").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_EXTRAORDINARIA_() : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "LIDER_DE_SERVICIO"
    ''' <summary>
    ''' Concept 24 uses the first non-zero captured value as its amount, adds it to PGR1, and is
    ''' fully taxed. All zeros leave Total unchanged.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            If Conceptos("24").Cap1 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap1
            ElseIf Conceptos("24").Cap2 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap2
            ElseIf Conceptos("24").Cap3 <> 0 Then
                Conceptos("24").Total = Conceptos("24").Cap3
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("24").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("24").Exento = 0
            Conceptos("24").Gravado = Conceptos("24").Total - Conceptos("24").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "LIDER_DE_CALIDAD"
    ''' <summary>
    ''' Concept 24A follows the same rule as 24: first non-zero of Cap1, Cap2, Cap3, then added to
    ''' PGR1 and fully taxed.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            If Conceptos("24A").Cap1 <> 0 Then
                Conceptos("24A").Total = Conceptos("24A").Cap1
            ElseIf Conceptos("24A").Cap2 <> 0 Then
                Conceptos("24A").Total = Conceptos("24A").Cap2
            ElseIf Conceptos("24A").Cap3 <> 0 Then
                Conceptos("24A").Total = Conceptos("24A").Cap3
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("24A").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("24A").Exento = 0
            Conceptos("24A").Gravado = Conceptos("24A").Total - Conceptos("24A").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "COMPENSACION_RENTA"
    ''' <summary>
    ''' Concept 27 takes the first non-zero captured value without checking Capturado, adds it to
    ''' PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_27_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            ' Capturado = FALSO SOLAMENTE CAPTURADO
            If Conceptos("27").Cap1 <> 0 Then
                Conceptos("27").Total = Conceptos("27").Cap1
            ElseIf Conceptos("27").Cap2 <> 0 Then
                Conceptos("27").Total = Conceptos("27").Cap2
            ElseIf Conceptos("27").Cap3 <> 0 Then
                Conceptos("27").Total = Conceptos("27").Cap3
            End If


            '------Calcula Concepto-----------------------------------
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("27").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("27").Exento = 0
            Conceptos("27").Gravado = Conceptos("27").Total - Conceptos("27").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_27_COMPENSACION_RENTA_() : " & ex.Message)
        End Try
        '------------------------------------------------------
    End Function
#End Region
#Region "REMONERACION_VARIABLE_"
    ''' <summary>
    ''' Concept 28 is recalculated from zero on every call, so an uncaptured concept always ends at
    ''' 0. Unlike its neighbours, it is not added to any aggregate here.
    ''' </summary>
    Public Function p_28_REMONERACION_VARIABLE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            ' Resetting first keeps a Total from an earlier run from carrying over when the
            ' concept is no longer captured.
            Conceptos("28").Total = 0
            If Conceptos("28").Capturado Then
                Conceptos("28").Total = Conceptos("28").Cap1
            End If

            Conceptos("28").Exento = 0
            ' Fully taxed: Gravado equals Total.
            Conceptos("28").Gravado = Conceptos("28").Total - Conceptos("28").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_28_REMONERACION_VARIABLE_ : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "InteresesFondoAhorro"
    ''' <summary>
    ''' Concept 28I is fully exempt: Exento equals Total, Gravado is 0, and EX28I receives the same
    ''' exempt amount.
    ''' </summary>
    Public Function p_28I_InteresesFondoAhorro_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            ' Only Cap1 is read. When not captured, Total keeps its earlier value and is still
            ' treated as exempt.
            If Conceptos("28I").Capturado Then
                Conceptos("28I").Total = Conceptos("28I").Cap1
            End If

            Conceptos("28I").Exento = Conceptos("28I").Total
            Conceptos("28I").Gravado = 0
            ' EX28I gets its Exento field set, not its Total, and no aggregate such as EXEN is
            ' updated here.
            Conceptos("EX28I").Exento = Conceptos("28I").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_28I_Concepto28I_ : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "OTRAS_PERCEPCIONES_"
    ''' <summary>
    ''' Concept 29 takes the first non-zero of Cap1, Cap2, Cap3, adds it to PGR1 and is fully taxed.
    ''' All zeros leave Total unchanged.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            If Conceptos("29").Cap1 <> 0 Then
                Conceptos("29").Total = Conceptos("29").Cap1
            ElseIf Conceptos("29").Cap2 <> 0 Then
                Conceptos("29").Total = Conceptos("29").Cap2
            ElseIf Conceptos("29").Cap3 <> 0 Then
                Conceptos("29").Total = Conceptos("29").Cap3
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("29").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("29").Exento = 0
            Conceptos("29").Gravado = Conceptos("29").Total - Conceptos("29").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "AGUINALDO_"
    ''' <summary>
    ''' Aguinaldo (concept 30): days times SueldoDiario or a captured amount, with an exempt ceiling
    ''' of 30 times the base reduced by the year's EX30 accumulation. Anuales must not be Nothing,
    ''' or the EX30 lookup throws into the Catch.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc
            Dim Anuales As CLS_COLLECTION_CONCEPTOS
            Dim vExentoTotal As Double
            Dim vExentoDisponible As Double

            Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR
            Anuales = mANUALES

            ' BLINDAR CONCEPTOS DE LA COMPENSACION DE 2017

            If Conceptos("30").Capturado Then
                ' Captured: Cap1 is days paid at SueldoDiario, else Cap2 is an amount, else 0.
                If Conceptos("30").Cap1 <> 0 Then
                    Conceptos("30").Total = Conceptos("30").Cap1 * Trabajador.SueldoDiario
                ElseIf Conceptos("30").Cap2 <> 0 Then
                    Conceptos("30").Total = Conceptos("30").Cap2
                Else
                    Conceptos("30").Total = 0
                End If
            Else
                ' Not captured: Cap1 is still read as days, so a zero Cap1 gives a zero aggregate
                ' amount.
                Conceptos("30").Total = Conceptos("30").Cap1 * Trabajador.SueldoDiario
            End If
            '----- Calcula el Exento del Aguinaldo ---------------------------
            vExentoTotal = IIf(Conceptos("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Comparing the text forms makes a fully used ceiling give exactly 0 available. Any
            ' negative remainder is clamped to 0 on the next line.
            If CStr(vExentoTotal) = CStr(Anuales("EX30").AcumuladoAnual) Then
                vExentoDisponible = 0
            Else
                vExentoDisponible = vExentoTotal - Anuales("EX30").AcumuladoAnual
            End If
            vExentoDisponible = IIf(vExentoDisponible <= 0, 0, vExentoDisponible)

            ' Example: ceiling 3000 with 1000 accumulated leaves 2000. A Total of 5000 gives EX30
            ' = 2000, Gravado 3000, and PGR2 grows by 3000.
            If Conceptos("30").Total > vExentoDisponible Then
                Conceptos("EX30").Total = vExentoDisponible
                ' Only the taxed part is added to PGR2.
                Conceptos("PGR2").Total += Conceptos("30").Total - Conceptos("EX30").Total

                Conceptos("30").Exento = vExentoDisponible
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            Else
                ' Fully exempt case: EX30 equals Total, so PGR2 grows by 0.
                Conceptos("EX30").Total = Conceptos("30").Total
                Conceptos("PGR2").Total += Conceptos("30").Total - Conceptos("EX30").Total
                Conceptos("30").Exento = Conceptos("30").Total
                Conceptos("30").Gravado = Conceptos("30").Total - Conceptos("30").Exento
            End If
            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "PTU_"
    ''' <summary>
    ''' PTU payment (concept 31): first non-zero captured value, exempt up to 15 times UMA_Diario or
    ''' SalarioMinimoDf per call, with the taxed remainder added to PGR2. No annual accumulation is
    ''' consulted.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            '------------------------------------------------------------
            Conceptos = mCONCEPTOS

            ' No Capturado check. When all three values are zero, Total keeps its earlier value
            ' and is still split below.
            If Conceptos("31").Cap1 <> 0 Then
                Conceptos("31").Total = Conceptos("31").Cap1
            ElseIf Conceptos("31").Cap2 <> 0 Then
                Conceptos("31").Total = Conceptos("31").Cap2
            ElseIf Conceptos("31").Cap3 <> 0 Then
                Conceptos("31").Total = Conceptos("31").Cap3
            End If
            Dim vExento As Double
            vExento = IIf(Conceptos("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
            ' Example: Total 4000 against a ceiling of 1500 gives EX31 = 1500, Exento 1500,
            ' Gravado 2500, and PGR2 grows by 2500.
            If Conceptos("31").Total > vExento Then
                Conceptos("EX31").Total = vExento
                Conceptos("PGR2").Total += Conceptos("31").Total - Conceptos("EX31").Total
                Conceptos("31").Exento = vExento
                Conceptos("31").Gravado = Conceptos("31").Total - Conceptos("31").Exento
            Else
                Conceptos("EX31").Total = Conceptos("31").Total
                Conceptos("PGR2").Total += Conceptos("31").Total - Conceptos("EX31").Total
                Conceptos("31").Exento = Conceptos("31").Total
                Conceptos("31").Gravado = Conceptos("31").Total - Conceptos("31").Exento
            End If

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "COMPENSACION_PTU"
    ''' <summary>
    ''' PTU compensation (concept 31A), paid only to active workers: a captured amount, or for
    ''' worker types starting with "S" the gap between 25 times concept 31's Cap3 and concept 31's
    ''' Total. Because it reads concept 31, p_31_PTU_PAGO_ must run first.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS
            Dim Trabajador As CLS_TRABAJADORc
            Dim Concep As CLS_CONCEPTO

            Conceptos = mCONCEPTOS
            Trabajador = mTRABAJADOR

            ' Inactive workers always get 0, so they add nothing to PGR2.
            If Trabajador.Activo Then
                Concep = Conceptos("31A")
                ' Captured: first non-zero Cap value. If all are zero, Total keeps its earlier
                ' value.
                If Concep.Capturado Then
                    If Concep.Cap1 <> 0 Then
                        Concep.Total = Concep.Cap1
                    ElseIf Concep.Cap2 <> 0 Then
                        Concep.Total = Concep.Cap2
                    ElseIf Concep.Cap3 <> 0 Then
                        Concep.Total = Concep.Cap3
                    End If
                Else
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ' Example: 31.Cap3 = 200 gives 5000, minus 31.Total 4000 leaves 1000. A
                        ' Cap3 of 0 gives a negative result, which is floored to 0 below.
                        Concep.Total = Conceptos("31").Cap3 * 25
                        Concep.Total = Concep.Total - Conceptos("31").Total
                        If Concep.Total < 0 Then Concep.Total = 0
                    Else
                        Conceptos("31A").Total = 0
                    End If
                End If
            Else
                ' Not active: zeroed regardless of captured values.
                Conceptos("31A").Total = 0
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("PGR2").Total = Conceptos("PGR2").Total + Conceptos("31A").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("31A").Exento = 0
            ' The whole amount goes to PGR2 and is fully taxed: Exento 0, Gravado equals Total.
            Conceptos("31A").Gravado = Conceptos("31A").Total - Conceptos("31A").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "GARANTIA_PTU"
    ''' <summary>
    ''' PTU guarantee (concept 31B): first non-zero of Cap1, Cap2, Cap3, fully taxed. Unlike the
    ''' other PTU concepts, it is added to PGR1, not PGR2.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------
        Try
            Dim Conceptos As CLS_COLLECTION_CONCEPTOS

            Conceptos = mCONCEPTOS
            If Conceptos("31B").Cap1 <> 0 Then
                Conceptos("31B").Total = Conceptos("31B").Cap1
            ElseIf Conceptos("31B").Cap2 <> 0 Then
                Conceptos("31B").Total = Conceptos("31B").Cap2
            ElseIf Conceptos("31B").Cap3 <> 0 Then
                Conceptos("31B").Total = Conceptos("31B").Cap3
            End If

            '------Calcula Concepto-----------------------------------
            Conceptos("PGR1").Total = Conceptos("PGR1").Total + Conceptos("31B").Total
            '------Calcula Concepto-----------------------------------
            Conceptos("31B").Exento = 0
            ' Exento is 0, so Gravado equals Total. All-zero captures leave the earlier Total,
            ' which was still added to PGR1.
            Conceptos("31B").Gravado = Conceptos("31B").Total - Conceptos("31B").Exento

            '------------------------------------------------------------
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
        '------------------------------------------------------------
    End Function
#End Region
#Region "ESTRUCTURAS PARA EL CALCULO DE INGRESOS"
#End Region

#End Region
End Class
