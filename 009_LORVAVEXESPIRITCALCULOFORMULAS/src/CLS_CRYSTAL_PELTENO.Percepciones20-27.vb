' Calculates payroll perception concepts for vacation pay, proportional vacation, vacation premium
' (concept 21 and its variants), prior-year vacation premium, productivity, gratification, an
' overpayment discount, incentive and rent help. Every method works on one shared
' CLS_COLLECTION_CONCEPTOS. It reads each concept's captured inputs (Capturado, Cap1..Cap3),
' writes its Total, and splits that Total into Exento and Gravado; most methods also add the Total
' into PGR1. p_21_PRIMA_VACACIONAL_ dispatches to the proportional, anniversary or captured
' variant using ClaveCompania and gPARAMS02.TipoPrimaVacacional. Those variants limit the exempt
' part to 15 daily UMA or minimum-wage units, less the EX21 amount already accumulated in the
' year, and add the result to EXEN. Call order matters: the proportional variant reads the totals
' of 20 and 20A, and p_20A writes Cap1 and Capturado of concept 21, which changes the branch p_21
' then takes.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.OBJETOS

Partial Public Class CLS_CRYSTAL_PELTENO
    Implements I_FORMULARIO
    'Cod_Formula:=20
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Any exception is only shown in a message box and then swallowed, so concepts written
        ' before the failure keep their partial values; the same pattern is used by every method
        ' below.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' For captured vacations, Cap1 is a number of days priced at the daily wage,
                    ' and Cap2 is a direct amount used only when Cap1 is zero. Example: Cap1 = 6
                    ' and SueldoDiario = 300 give a Total of 1800.
                    If .Item("20").Capturado = True Then
                        If .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = (.Item("20").Cap1 * mTRABAJADOR.SueldoDiario)
                            ' Copies the captured days into DVAC.Cap1 so that the day concept
                            ' shows the same count as the paid vacation.
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                        Else
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Without a capture, the days come from DVAC's Total. When that Total is
                        ' zero or negative, concept 20's Total is left at whatever value it
                        ' already had.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            ' Stores the day count in Cap1, because the proportional premium later
                            ' sums 20.Cap1 and 20A.Cap1.
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' PGR1 is accumulated with +=, so each call adds 20's current Total again,
                    ' including a Total left over from before.
                    .Item("PGR1").Total += .Item("20").Total

                    ' Vacation pay is treated as fully taxable, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function
    'COD_FORMULA=20A;
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Días pagados
        Dim mFACTOR_VACACIONES_PROPORCIONALES As Double
        Dim mDIaMes As Integer
        Dim rowsINTEGRA() As System.Data.DataRow
        'variable para calcular lo diarseo del subsidio al empleo
        Dim mDiasSubsidioEmpleo As Integer
        Dim m_ANTIGUEDAD_AÑOS As Integer
        Dim pDIAS_VACACIONES As Integer
        Dim PORCENTAJE_INTEGRA As Double

        Try

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        mDiasSubsidioEmpleo = 0
                        ' Number of days in the month of the period's start date; it is used only
                        ' to detect 31-day months.
                        mDIaMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' Grants one extra paid day only when all of these hold: the month has 31
                        ' days, the period category starts with "Q", the period closes the month,
                        ' the worker type starts with "C", and PagoConfianza is set. VB's And does
                        ' not short-circuit, so every operand is evaluated.
                        If mDIaMes = 31 And Mid$(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And (Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza = True Then
                            mDiasSubsidioEmpleo = 1
                        End If
                        ' Completed years plus one, so the lookup uses the year being worked. A
                        ' hire in December with a period ending the next January gives 0 + 1 = 1.
                        m_ANTIGUEDAD_AÑOS = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        ' Completed years plus one is used, so the lookup uses the year being
                        ' worked: a hire in December with a period ending the next January gives 0
                        ' + 1 = 1. Single quotes in the worker type are doubled so the DataTable
                        ' filter stays valid. Seniority is matched as a quoted value.
                        rowsINTEGRA = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & m_ANTIGUEDAD_AÑOS & "'")

                        ' Reset first, so that when no row matches, the factor and the resulting
                        ' 20A Total are both zero.
                        mFACTOR_VACACIONES_PROPORCIONALES = 0

                        ' Only the first matching row is read. Its dias_vacaciones value sets the
                        ' factor.
                        If rowsINTEGRA.Length > 0 Then

                            pDIAS_VACACIONES = rowsINTEGRA(0).Item("dias_vacaciones")
                            PORCENTAJE_INTEGRA = CDbl(rowsINTEGRA(0).Item("porcentaje_prima"))

                            ' The factor is vacation days per calendar day of the year. VB's /
                            ' operator returns a Double, so 12 days give 12 / 365 ≈ 0.03288.
                            mFACTOR_VACACIONES_PROPORCIONALES = pDIAS_VACACIONES / 365
                        End If

                        ' Writes the factor into concept 21 and marks it captured. If
                        ' p_21_PRIMA_VACACIONAL_ runs afterwards, it takes its captured branch and
                        ' prices Cap1 as factor × SueldoDiario × f_pvaca / 100.
                        .Item("21").Cap1 = mFACTOR_VACACIONES_PROPORCIONALES
                        .Item("21").Capturado = True

                        .Item("20A").Cap1 = mFACTOR_VACACIONES_PROPORCIONALES
                        ' Pays the factor over paid days (DNOM plus DPEND plus the possible extra
                        ' day) at the daily wage. Example: 0.03288 × (15 + 0 + 1) × 400 ≈ 210.41.
                        .Item("20A").Total = mFACTOR_VACACIONES_PROPORCIONALES * (.Item("DNOM").Total + .Item("DPEND").Total + mDiasSubsidioEmpleo) * mTRABAJADOR.SueldoDiario

                        ' Fully taxable. Unlike concept 20, this method does not add anything to
                        ' PGR1.
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function
    'Cod_Formula:=21;
    ''' <summary>
    ''' Con base en la fecha de ingreso del trabajador. Es decir si entró el 5 de febrero, a los 5 de febrero el trabajador comienza
    ''' a ganar prima vacacional. El monto se calcula con base en una propoción del trabajador.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSANUALES"></param>
    ''' <remarks></remarks>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mCONCEPTOSLOCAL = mCONCEPTOS

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSLOCAL
                        ' The exemption cap is 15 daily units. The concept's Exento_UMA flag
                        ' chooses between UMA_Diario and SalarioMinimoDf; for example, a
                        ' UMA_Diario of 100 gives a cap of 1500. IIf evaluates both arguments
                        ' before choosing.
                        Dim mTOPE_EXENCION As Double = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' Captured values are tried in order: Cap1 is days × daily wage × f_pvaca
                        ' percent, then Cap2 is a direct amount, otherwise zero. Example: 12 days
                        ' × 300 × 25 / 100 = 900.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                            Else
                                If .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    .Item("21").Total = 0
                                End If
                            End If
                            ' EX21 is reset before the split. When Total is zero, the empty Then
                            ' branch leaves 21's Exento and Gravado at their previous values.
                            .Item("EX21").Total = 0
                            If .Item("21").Total = 0 Then
                            Else
                                ' A Total below the cap is entirely exempt. Example: with a cap of
                                ' 1500 and a Total of 900, Exento is 900 and Gravado is 0.
                                If mTOPE_EXENCION > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("PGR1").Total += .Item("21").Total - mTOPE_EXENCION
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    ' At or above the cap, the cap is exempt and the excess is
                                    ' taxable: a Total of 2000 gives Exento 1500 and Gravado 500.
                                    ' This captured path does not look at the annual accumulation
                                    ' and does not add to EXEN.
                                    .Item("EX21").Total = mTOPE_EXENCION
                                    .Item("21").Exento = mTOPE_EXENCION
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If
                            End If
                        Else
                            ' Without a capture, company "003" with category "C" uses the
                            ' anniversary rule. Other companies dispatch on TipoPrimaVacacional
                            ' "P", "A" or "C". Company "003" with any other category, or an
                            ' unknown type letter, computes nothing here.
                            If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOSLOCAL, mCONCEPTOSANUALES)
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim <> "003" Then
                                If gPARAMS02.TipoPrimaVacacional = "P" Then
                                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOSLOCAL, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOSLOCAL, mCONCEPTOSANUALES)
                                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOSLOCAL, mCONCEPTOSANUALES)
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function
    'Cod_Formula:=21;
    ''' <summary>
    ''' Con base a la fecha inicial del periodo activo del trabajador. Por ejemplo, si el periódo va del 1 al 15 de Nomviembre el 
    ''' trabajador gana prima vacacional a partir de la quincena de noviembre.
    ''' </summary>
    ''' <param name="mTRABAJADOR"></param>
    ''' <param name="mPERIODO"></param>
    ''' <param name="mCONCEPTOS"></param>
    ''' <param name="mCONCEPTOSANUALES"></param>
    ''' <remarks></remarks>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------
        '------- Infomración qaunto tiene Prima Vacacional Capturada -------
        '-------------------------------------------------------------------
        Dim mTOPE_EXENCION As Double
        ' Holds the EX21 concept from the annual collection; its AcumuladoAnual is the exemption
        ' already used this year.
        Dim mCAPTURADO_ANUAL As CLS_CONCEPTO
        Dim mTOPE_VARIABLE_EXENTO21 As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Same 15-unit cap as in the dispatcher, chosen by Exento_UMA.
                        mTOPE_EXENCION = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                        ' Captured values are tried in order Cap1, Cap2, Cap3; only the first
                        ' nonzero one is used. Cap3 is a percentage applied to the vacation
                        ' totals.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (mTRABAJADOR.f_pvaca / 100)
                            Else
                                If .Item("21").Cap2 <> 0 Then
                                    .Item("21").Total = .Item("21").Cap2
                                Else
                                    If .Item("21").Cap3 <> 0 Then
                                        ' Example: a 20 Total of 1800, a 20A Total of 210 and Cap3
                                        ' = 25 give (1800 + 210) × 0.25 = 502.5.
                                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                                    Else
                                        .Item("21").Total = 0
                                    End If
                                End If
                            End If
                        Else
                            ' Not captured: the premium is f_pvaca percent of the 20 and 20A
                            ' totals, so those formulas must already have run on this collection.
                            ' Cap1 records their combined days and factor.
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                            .Item("21").Cap1 = .Item("20").Cap1 + .Item("20A").Cap1
                        End If

                        ' When annual data exist, the exemption still available is the cap minus
                        ' what EX21 has accumulated this year. The first period of the year gets
                        ' the full cap. Example: a cap of 1500 minus an accumulated 1000 leaves
                        ' 500.
                        If mCONCEPTOSANUALES IsNot Nothing Then
                            mCAPTURADO_ANUAL = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                mTOPE_VARIABLE_EXENTO21 = mTOPE_EXENCION
                            ElseIf mTOPE_EXENCION.ToString = mCAPTURADO_ANUAL.AcumuladoAnual.ToString Then
                                mTOPE_VARIABLE_EXENTO21 = 0
                            Else
                                mTOPE_VARIABLE_EXENTO21 = mTOPE_EXENCION - mCAPTURADO_ANUAL.AcumuladoAnual
                            End If
                            If mTOPE_VARIABLE_EXENTO21 < 0 Then mTOPE_VARIABLE_EXENTO21 = 0

                            ' Three outcomes. If the remaining cap exceeds Total, everything is
                            ' exempt. If the remaining cap is positive but not larger, only that
                            ' remainder is exempt: 500 remaining on a Total of 900 gives Exento
                            ' 500 and Gravado 400. Otherwise nothing is exempt.
                            If mTOPE_VARIABLE_EXENTO21 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mTOPE_VARIABLE_EXENTO21 > 0 Then
                                .Item("EX21").Total = mTOPE_VARIABLE_EXENTO21
                                .Item("21").Exento = mTOPE_VARIABLE_EXENTO21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else
                            ' Without annual data, the cap is applied to this period alone, in the
                            ' same way as the dispatcher's captured branch.
                            If mTOPE_EXENCION > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - mTOPE_EXENCION)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mTOPE_EXENCION
                                .Item("21").Exento = mTOPE_EXENCION
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If
                        ' Every path of this method ends by adding this period's exempt premium to
                        ' the EXEN accumulator.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOSLOCAL = mCONCEPTOS

            '-------------------------------------------------------------------
            '------- Infomración qaunto tiene Prima Vacacional Capturada -------
            '-------------------------------------------------------------------

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSLOCAL
                        ' Company "003" with category "S" (compared untrimmed here) is handed to
                        ' the proportional rule. That rule does its own EXEN addition, and the
                        ' addition at the end of this method is skipped.
                        If mTRABAJADOR.ClaveCompania.Trim = "003" And mTRABAJADOR.CategoriaFactor = "S" Then
                            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOSLOCAL, mCONCEPTOSANUALES)
                        Else

                            Dim mF_VACA_ANTIGUEDAD As Integer = 0 'FACTOR DE DIAS DE VACACIONES DE ACUERDO AL SALARIO MINIMO ACTUAL VIGENTE
                            Dim mF_PVACA_ANTIGUEDAD As Integer = 0 'FACTOR DE DIAS DE VACACIONES DE ACUERDO AL SALARIO MINIMO ACTUAL VIGENTE PARA PRIMA VACACIONAL

                            Dim mTOPE_EXENCION As Double
                            Dim mCAPTURADO_ANUAL As CLS_CONCEPTO
                            Dim mTOPE_VARIABLE_EXENTO21 As Double
                            mTOPE_EXENCION = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                            'LOS TRABAJADORES INGRESADOS A PARTIR DEL 29 DE FEBRERO, NO SE PODRÁN CALCULAR SUS VACACIONES
                            Dim mFECHA_INGRESO As Date = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                            ' A February 29 hire is moved back to February 28 in a non-leap
                            ' period, so the anniversary text built next is a real date.
                            If mPERIODO.IsBisiesto = False And mFECHA_INGRESO.Day.ToString = "29" And mFECHA_INGRESO.Month.ToString = "2" Then
                                mFECHA_INGRESO = mFECHA_INGRESO.AddDays(-1)
                            End If
                            ' The anniversary in the exercise year is built as day/month/year
                            ' text; a hire on day 5 of month 2 gives "5/2/" followed by Ejercicio.
                            ' CDate later parses it with the current culture's date order.
                            Dim dxxx = mFECHA_INGRESO.Day.ToString & "/" & mFECHA_INGRESO.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim

                            'A LOS TRABAJADORES EN LOS PERIODOS ANUALES (PA), SE LES PAGA PRIMA VACACIONAL
                            Dim dfini As New Date
                            Dim dffin As New Date
                            Dim isMes As Boolean = False
                            ' "PA" uses the period's own dates as the window and is always
                            ' eligible. "IM" and "FM" use the whole accumulation month, from day 1
                            ' to Dias_Mes. Any other value leaves isMes False, so no premium is
                            ' computed.
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                                dfini = mPERIODO.FechaInicial
                                dffin = mPERIODO.FechaFinal
                                isMes = True
                            End If
                            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                                dfini = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                dffin = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                                ' Monthly windows pay only once: in the month's first period for
                                ' "IM", or in its last period for "FM".
                                If mPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then isMes = True
                                If mPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then isMes = True
                            End If
                            ' f_vaca (days) and f_pvaca (percent) are stored in Integer variables,
                            ' so any fractional factor would be rounded.
                            mF_VACA_ANTIGUEDAD = mTRABAJADOR.f_vaca
                            mF_PVACA_ANTIGUEDAD = mTRABAJADOR.f_pvaca
                            'CALCULA LA PRIMA VACACIONAL EN LOS PERIODOS ANUALES (PA)
                            If isMes And mFECHA_INGRESO < dfini And dfini <= CDate(dxxx) And dffin >= CDate(dxxx) Then
                                Dim mANTIGÜEDADAÑOS As Double = Math.Truncate(CDec(DateDiff(DateInterval.Day, CDate(mFECHA_INGRESO), CDate(mPERIODO.FechaInicial.AddMonths(-2))) / 365))

                                ' Premium = vacation days × daily wage × premium percent. Example:
                                ' 12 × 300 × 25 / 100 = 900.
                                .Item("21").Total = mF_VACA_ANTIGUEDAD * mTRABAJADOR.SueldoDiario * (mF_PVACA_ANTIGUEDAD / 100)
                                .Item("21").Cap1 = mF_VACA_ANTIGUEDAD

                                ' For company "009", Cap3 keeps a daily share of Total / 365, and
                                ' Total becomes that share multiplied by mNum_dias.
                                If mTRABAJADOR.ClaveCompania.Trim = "009" Then

                                    .Item("21").Cap3 = .Item("21").Total / 365
                                    Dim mNum_dias As Integer = DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(mFECHA_INGRESO.Day.ToString & "/" & mFECHA_INGRESO.Month.ToString & "/" & mPERIODO.Ejercicio)) And (mPERIODO.FechaFinal >= CDate(mFECHA_INGRESO.Day.ToString & "/" & mFECHA_INGRESO.Month.ToString & "/" & mPERIODO.Ejercicio))
                                    .Item("21").Total = .Item("21").Cap3 * mNum_dias

                                End If
                                ' Same remaining-cap logic as the proportional rule; here both
                                ' sides of the text comparison are trimmed.
                                If mCONCEPTOSANUALES IsNot Nothing Then
                                    mCAPTURADO_ANUAL = mCONCEPTOSANUALES.Item("EX21")

                                    If mPERIODO.IsAnioInicio Then
                                        mTOPE_VARIABLE_EXENTO21 = mTOPE_EXENCION
                                    ElseIf mTOPE_EXENCION.ToString.Trim = mCAPTURADO_ANUAL.AcumuladoAnual.ToString.Trim Then
                                        mTOPE_VARIABLE_EXENTO21 = 0
                                    Else
                                        mTOPE_VARIABLE_EXENTO21 = mTOPE_EXENCION - mCAPTURADO_ANUAL.AcumuladoAnual
                                    End If
                                    If mTOPE_VARIABLE_EXENTO21 < 0 Then mTOPE_VARIABLE_EXENTO21 = 0

                                    If mTOPE_VARIABLE_EXENTO21 > .Item("21").Total Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("21").Exento = .Item("21").Total
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    ElseIf mTOPE_VARIABLE_EXENTO21 > 0 Then
                                        .Item("EX21").Total = mTOPE_VARIABLE_EXENTO21
                                        .Item("21").Exento = mTOPE_VARIABLE_EXENTO21
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                                    ElseIf mTOPE_VARIABLE_EXENTO21 = 0 Then
                                        .Item("EX21").Total = 0
                                        .Item("21").Exento = 0
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                Else
                                    ' Without annual data, only a positive Total below the cap is
                                    ' fully exempt. A Total of zero falls to the Else branch,
                                    ' which records the full cap as exempt.
                                    If mTOPE_EXENCION > .Item("21").Total And .Item("21").Total > 0 Then
                                        .Item("EX21").Total = .Item("21").Total
                                        .Item("PGR1").Total += (.Item("21").Total - mTOPE_EXENCION)
                                        .Item("21").Exento = .Item("21").Total

                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    Else
                                        .Item("EX21").Total = mTOPE_EXENCION
                                        .Item("21").Exento = mTOPE_EXENCION
                                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                    End If

                                End If
                            End If
                            ' Adds EX21's current Total to EXEN. This is reached even when no
                            ' anniversary fell inside the window.
                            .Item("EXEN").Total += .Item("EX21").Total
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    'Cod_Formula:=21;
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                    ByVal mPERIODO As CLS_PERIODO, _
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                    ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        '-------------------------------------------------------------------
        '------- Infomración qaunto tiene Prima Vacacional Capturada -------
        '-------------------------------------------------------------------

        Dim mTOPE_EXENCION As Double
        Dim mCAPTURADO_ANUAL As CLS_CONCEPTO
        Dim mTOPE_VARIABLE_EXENTO21 As Double

        Try
            Dim mCONCEPTOSLOCAL = mCONCEPTOS

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOSLOCAL
                        mTOPE_EXENCION = IIf(.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                        ' Only captured input is priced. With Cap1 days, the worker's f_pvaca is
                        ' also written into Cap2: 10 days × 250 × 25 / 100 = 625. Otherwise Cap3
                        ' is taken as a direct amount. When 21 is not captured, its Total keeps
                        ' its previous value.
                        If .Item("21").Capturado Then
                            If .Item("21").Cap1 <> 0 Then
                                .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                                .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR.SueldoDiario) * (.Item("21").Cap2 / 100)
                            Else
                                .Item("21").Total = .Item("21").Cap3
                            End If
                        End If

                        If mCONCEPTOSANUALES IsNot Nothing Then
                            mCAPTURADO_ANUAL = mCONCEPTOSANUALES.Item("EX21")

                            ' There is no text-equality check here; subtracting and then clamping
                            ' at zero gives the same zero when the accumulated amount equals the
                            ' cap.
                            If mPERIODO.IsAnioInicio Then
                                mTOPE_VARIABLE_EXENTO21 = mTOPE_EXENCION
                            Else
                                mTOPE_VARIABLE_EXENTO21 = mTOPE_EXENCION - mCAPTURADO_ANUAL.AcumuladoAnual
                            End If
                            If mTOPE_VARIABLE_EXENTO21 < 0 Then mTOPE_VARIABLE_EXENTO21 = 0

                            ' The split is identical to the proportional rule: fully exempt,
                            ' exempt up to the remainder, or nothing exempt.
                            If mTOPE_VARIABLE_EXENTO21 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf mTOPE_VARIABLE_EXENTO21 > 0 Then
                                .Item("EX21").Total = mTOPE_VARIABLE_EXENTO21
                                .Item("21").Exento = mTOPE_VARIABLE_EXENTO21
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else
                            ' Without annual data, the cap is applied to this period alone.
                            If mTOPE_EXENCION > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("PGR1").Total += (.Item("21").Total - mTOPE_EXENCION)
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mTOPE_EXENCION
                                .Item("21").Exento = mTOPE_EXENCION
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                        ' The exempt part is accumulated into EXEN whether or not annual data were
                        ' present.
                        .Item("EXEN").Total += .Item("EX21").Total

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function
    'Cod_Formula:=21A;
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                ' A captured Cap1 is taken as the amount. Otherwise the existing Total is kept,
                ' and it is still added to PGR1 and treated as fully taxable.
                If .Item("21A").Capturado Then .Item("21A").Total = .Item("21A").Cap1
                .Item("PGR1").Total += .Item("21A").Total

                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function
    'Cod_Formula:=22;
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Uses the first nonzero of Cap1, Cap2 and Cap3, without checking Capturado. If
                ' all three are zero, Total is left unchanged but still added to PGR1.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                Else
                    If .Item("22").Cap2 <> 0 Then
                        .Item("22").Total = .Item("22").Cap2
                    Else
                        If .Item("22").Cap3 <> 0 Then
                            .Item("22").Total = .Item("22").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function
    'Cod_formula:=23
    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try


            With mCONCEPTOS
                ' A captured Cap1 becomes the amount, which is fully taxable and added to PGR1.
                ' Otherwise the previous Total is reused.
                If .Item("23").Capturado Then .Item("23").Total = .Item("23").Cap1

                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function
    'Cod_formula: 24;
    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The captured amount is stored negated, so 500 becomes -500. This concept is not
                ' added to PGR1, and its Gravado equals that negative Total.
                If .Item("24").Capturado Then .Item("24").Total = .Item("24").Cap1 * -1

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function
    'Cod_formula: 25;
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Same precedence as concept 22: the first nonzero of Cap1, Cap2 and Cap3, then
                ' added to PGR1 as fully taxable.
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                Else
                    If .Item("25").Cap2 <> 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    Else
                        If .Item("25").Cap3 <> 0 Then
                            .Item("25").Total = .Item("25").Cap3
                        End If
                    End If
                End If

                .Item("PGR1").Total += .Item("25").Total

                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    'Cod_formula: 27;
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasPagados As Double
        Dim mDiaMes As Integer

        Try

            With mPERIODO
                With mCONCEPTOS
                    ' Days in the month of the period's start date; this is the divisor for
                    ' workers outside company "008" and category "C".
                    mDiaMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    'En procesos finales y adicionales no ponderamos descuentos de dias. Por eso se quita los días de incapacidad,falta, ausencia
                    mDiasPagados = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                    ' Subtracts the day-count concepts DIASF, DIASP and DIASS from the paid-day
                    ' sum.
                    mDiasPagados -= (.Item("DIASF").Total + .Item("DIASP").Total + .Item("DIASS").Total)
                    If .Item("27").Capturado Then
                        ' The captured amount is prorated per paid day. Company "008" divides by
                        ' 30, category "C" by 15, and others by the month's length. Example: 3000
                        ' / 31 × 15 paid days ≈ 1451.61.
                        If mTRABAJADOR.ClaveCompania.Trim = "008" Then
                            .Item("27").Total = (.Item("27").Cap1 / 30) * mDiasPagados
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Item("27").Total = (.Item("27").Cap1 / 15) * mDiasPagados
                            Else
                                .Item("27").Total = (.Item("27").Cap1 / mDiaMes) * mDiasPagados
                            End If
                        End If
                    End If


                    ' When 27 is not captured, its previous Total is still added to PGR1 and
                    ' treated as fully taxable.
                    .Item("PGR1").Total += .Item("27").Total

                    .Item("27").Exento = 0
                    .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
