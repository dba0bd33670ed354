' Calculates the vacation, vacation-prima and other payments coded 20 through 27 for one worker in
' one period. Each routine reads and writes entries in a shared concept collection keyed by code.
' It builds Total from captured fields (Cap1 to Cap3), the worker's daily salary and day counters
' such as DVAC, DNOM and DPEND. It then splits Total into Exento and Gravado, and most routines
' add it to the PGR1 accumulator. Prima 21 is routed by p_21_PRIMA_VACACIONAL_ to a proportional,
' anniversary or captured variant, which limits the exempt part by a yearly ceiling tracked
' through EX21 and adds it to EXEN. Order matters: the proportional prima reads the 20 and 20A
' totals, and p_20A_VacacionesProporcionNom marks 21 as captured.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_CIS_506 : Implements I_FORMULARIO

    'materno 
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'AQUI NO SE CHECA SI ENTRA EN ESTE PERIODO

        Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
        ' Concepts are fetched by code from the shared collection and changed in place, so the
        ' caller sees every Total, Exento and Gravado written here; the function returns nothing.
        Dim mCN As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
        Try

            'AQUI NO SE CHECA EL PERIODO, PORQUE PAGAN TODOS LOS DIAS DE VACACIONES CAPTURADOS.
            If mCN("20").Capturado Then

                ' When 20 is captured, Cap1 is a count of vacation days; a zero Cap1 makes the
                ' amount in Cap2 the total as it stands.
                If mCN("20").Cap1 <> 0 Then

                    ' Example: Cap1 = 5 days and SueldoDiario = 400 give Total = 2000.
                    mCN("20").Total = mCN("20").Cap1 * mTR.SueldoDiario
                    ' The captured days are copied into DVAC.Cap1 so later formulas see the same
                    ' day count.
                    mCN("DVAC").Cap1 = mCN("20").Cap1
                Else

                    ' CAP2 es una prima vacacional capturada
                    '----------------------------------------------------
                    mCN("20").Total = mCN("20").Cap2
                    '----------------------------------------------------

                End If

            Else

                'ESTA POR DEFAULT SE CALCULA PORQUE NO HAY NINGUN CONCEPTO QUE TRAIGA DIAS
                If mCN("DVAC").Total > 0 Then
                    ' Without a capture the days come from DVAC.Total; with DVAC at zero or below,
                    ' 20.Total keeps whatever value it already held.
                    mCN("20").Total = mTR.SueldoDiario * mCN("DVAC").Total
                    ' Cap1 records the days used, which p_21_PRIMA_VACACIONAL_PROPORCIONAL_ later
                    ' adds to 20A.Cap1 when it fills 21.Cap1.
                    mCN("20").Cap1 = mCN("DVAC").Total
                End If

            End If

            '2-MAY-2012
            'BUG: 2671
            'FORMULARIO : CLS_CRYSTAL_CIS_506, PROCEDIMIENTO: "p_20_VACACIONES_" Y "p_20A_VacacionesProporionNom"
            '-------------------------------------------------------------------------------------------
            'El concepto 20 no es exento, debe lanzarse totalmente al concepto
            'Percepciones de nómina global PGR1.
            '-------------------------------------------------------------------------------------------
            'NO_EXENTAR: EL GENERADOR DEBE PONER EXENTO_UMA COMO NO_EXENTO(FACTOR16)
            'ENTONCES, NO EXENTAMOS NADA
            '-------------------------------------------------------------------------------------------
            mCN("PGR1").Total += mCN("20").Total
            ' PGR1 is accumulated with +=, so this routine must run once per worker and period or
            ' the amount is counted twice; vacation pay has no exempt part, so Gravado equals
            ' Total.
            mCN("20").Exento = 0
            mCN("20").Gravado = mCN("20").Total - mCN("20").Exento

        Catch ex As Exception

            ' An exception is only reported in a message box; values written before it stay in the
            ' collection and the calculation carries on.
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function


    'materno 
    Public Function p_20A_VacacionesProporcionNom(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the vacation pay that accrues with the days of this payroll and stores the same
        ' yearly proportion as the day factor of prima 21.
        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO

            ' Days in the calendar month where the period starts; here it only gates the extra day
            ' below.
            Dim numero_dias As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            'SI ES BISIESTO, QUE PASA....
            'BUG 1597
            Dim agregaDiaCat01Mes31Q As Integer = 0
            ' One extra day is added when the month has 31 days, the period category starts with
            ' Q, the period closes the month, the worker type starts with C and PagoConfianza is
            ' set; VB And does not short-circuit, so every operand is evaluated.
            If ((numero_dias = 31) And (Mid(mPER.Categoria, 1, 1) = "Q") And mPER.IsMesFin And (Mid(mTR.TipoTrabajador.Trim, 1, 1) = "C") And gPARAMS02.PagoConfianza) Then
                agregaDiaCat01Mes31Q = 1
            End If

            'ANTIGUEDAD DE TRABAJADOR
            Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

            'sentencia select que busca la tabla dbTIPOSINTEGRACION donde coincida CLAVE_FACTOR y la antiguedad del trabajdo
            Dim sentencias() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "'" & " AND antiguedad = '" & antiguedad & "'")

            'PROPORION DEL CONCEPTO VACACIONES
            Dim proporcion As Double = 0.0
            ' antiguedad counts completed years plus one: ingreso 31/12/2020 and FechaFinal
            ' 01/01/2021 give 1. With no matching row in
            ' dbTIPOSINTEGRACION the proportion stays 0, so 20A totals 0.
            If (sentencias.Length > 0) Then
                ' Only the first matching row is used; dias_vacaciones is the yearly entitlement
                ' for that seniority.
                Dim dias_vacaciones As Integer = sentencias(0)("dias_vacaciones")
                Dim porc_prima_vaca As Double = sentencias(0)("porcentaje_prima")
                ' Example: 20 days a year give proporcion = 20 / 365 ≈ 0.0548.
                proporcion = dias_vacaciones / 365
            End If


            ' Marking 21 as captured with Cap1 = proporcion changes p_21_PRIMA_VACACIONAL_ when it
            ' runs afterwards: it takes its captured branch and pays Cap1 × SueldoDiario × f_pvaca
            ' / 100 instead of dispatching to the proportional, anniversary or captured routine.
            mCNS("21").Cap1 = proporcion 'CONCEPTO 21 valor de la proporcion
            mCNS("21").Capturado = True

            mCNS("20A").Cap1 = proporcion 'CONCEPTO 20A valor de la proporcion
            ' Paid days are DNOM plus DPEND plus the extra day; example 0.0548 × (15 + 0 + 1) ×
            ' 400 ≈ 350.68.
            mCNS("20A").Total = proporcion * (mCNS("DNOM").Total + mCNS("DPEND").Total + agregaDiaCat01Mes31Q) * mTR.SueldoDiario

            ' 20A is fully taxed, and unlike 20 it is not added to PGR1 here.
            mCNS("20A").Exento = 0
            mCNS("20A").Gravado = mCNS("20A").Total

        Catch ex As Exception
            MessageBox.Show("p_20A_VacacionesProporcionNom : " & ex.Message)
        End Try
    End Function


    'materno 
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            'SI NO ESTA CAPTURADA, USAMOS LA TABLA DE VACACIONES QUE SE LEE AQUI ABAJO
            'SI ESTA CAPTURADA, SI ES UN ACUMULADO EL TOTAL QUE YA FUE CALCULADO POR LOS CALCULADORES REALES, 
            'SINO, ES UN VALOR CAPTURADO QUE TOMAMOS Y MODIFICAMOS PARA QUE PUEDA SER EXENTO Y GRAVADO

            'EN SUELDO : SE CALCULA IGUAL, PERO NO CAMBIA LA SUMA DE PERCEPCIONES SIN AFECTAR IMSS NI ISPT 

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR

            ' Yearly exempt ceiling for the prima: 15 daily UMA when 21 is flagged Exento_UMA,
            ' otherwise 15 daily minimum wages; UMA_Diario = 100 gives 1500. IIf evaluates both
            ' arguments, so both parameters are read either way.
            Dim percExent As Double = IIf(mCNS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)


            ' A captured 21 is priced here directly, whether the user entered it or
            ' p_20A_VacacionesProporcionNom marked it.
            If mCNS("21").Capturado Then

                'MOVTOS CAPTURADOS, LOS ESPERADOS A CALCULAR ESTAN EN MOVTOS_CALCULADOS
                If mCNS("21").Cap1 <> 0 Then

                    ' Cap1 is a number of days paid at the prima percentage f_pvaca, e.g. 10 × 400
                    ' × 25 / 100 = 1000; Cap2 is a fixed amount, and with neither set the prima is
                    ' 0.
                    mCNS("21").Total = mCNS("21").Cap1 * mTR.SueldoDiario * (mTR.f_pvaca / 100)
                ElseIf mCNS("21").Cap2 <> 0 Then

                    mCNS("21").Total = mCNS("21").Cap2
                Else
                    mCNS("21").Total = 0
                End If
                ' EX21 is reset first; with a zero Total the split below is skipped and Exento and
                ' Gravado keep their earlier values.
                mCNS("EX21").Total = 0

                If mCNS("21").Total <> 0 Then
                    ' Exento is the smaller of ceiling and Total: ceiling 1500 with Total 1000
                    ' exempts all 1000, while Total 2000 exempts 1500 and taxes 500. This branch
                    ' compares against the full ceiling, not against exemptions already used in
                    ' the year.
                    If percExent > mCNS("21").Total Then
                        mCNS("EX21").Total = mCNS("21").Total
                        mCNS("PGR1").Total += (mCNS("21").Total - percExent)
                        mCNS("21").Exento = mCNS("21").Total
                        mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                    Else
                        mCNS("EX21").Total = percExent
                        mCNS("21").Exento = percExent
                        mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                    End If
                End If
            Else
                'MOVTOS A CALCULAR

                'prima vacacional dada de alta para trabajadores eventuales camineros
                If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor.Trim() = "C" Then

                    ' Company "003" with CategoriaFactor "C" always uses the anniversary rule,
                    ' whatever TipoPrimaVacacional says; company "003" with any other category
                    ' gets no prima on this path.
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCNS, mCONCEPTOSANUALES)

                End If


                'prima vacacional basada en la FORMULA 21    
                If mTRABAJADOR.ClaveCompania.Trim() <> "003" Then
                    ' Other companies choose by the TipoPrimaVacacional parameter: P proportional,
                    ' A anniversary, C captured; any other value leaves 21 untouched.
                    If gPARAMS02.TipoPrimaVacacional = "P" Then

                        ' Each routine called from here receives 21 with Capturado false, so the
                        ' captured branches inside them are not taken on this path.
                        p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCNS, mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                        p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCNS, mCONCEPTOSANUALES)

                    ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                        p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCNS, mCONCEPTOSANUALES)

                    End If
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)

        End Try
    End Function


    'materno 
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim previoPrima As CLS_CONCEPTO
        Dim exceso As Double

        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim percExent As Double = IIf(mCNS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            If mCNS("21").Capturado Then
                'PENDIENTES                     
                If mCNS("21").Cap1 <> 0 Then

                    mCNS("21").Total = mCNS("21").Cap1 * mTR.SueldoDiario * (mTR.f_pvaca / 100)
                ElseIf mCNS("21").Cap2 <> 0 Then

                    mCNS("21").Total = mCNS("21").Cap2
                ElseIf mCNS("21").Cap3 <> 0 Then

                    ' Cap3 is a percentage applied to the combined vacation pay of 20 and 20A.
                    mCNS("21").Total = (mCNS("20").Total + mCNS("20A").Total) * (mCNS("21").Cap3 / 100)
                Else
                    mCNS("21").Total = 0
                End If
            Else
                ' The uncaptured prima is the f_pvaca percentage of the vacation pay already
                ' stored in 20 and 20A, so p_20_VACACIONES_ and p_20A_VacacionesProporcionNom must
                ' run first; example (2000 + 350.68) × 25 / 100 = 587.67.
                mCNS("21").Total = (mCNS("20").Total + mCNS("20A").Total) * (mTR.f_pvaca / 100)

                ' Cap1 records the days behind the prima, e.g. 5 + 0.0548.
                mCNS("21").Cap1 = mCNS("20").Cap1 + mCNS("20A").Cap1
            End If

            ' With annual concepts available, the exemption is limited to what remains of the
            ' yearly ceiling after the EX21 accumulated in earlier periods.
            If mCON_ANUALES IsNot Nothing Then

                previoPrima = mCON_ANUALES("EX21")

                ' In the year's first period nothing has accumulated, so the whole ceiling is
                ' available.
                If mPER.IsAnioInicio Then
                    exceso = percExent
                Else
                    ' Equal values, compared as text, mean the ceiling is used up; otherwise the
                    ' remainder is ceiling minus accumulated, e.g. 1500 − 1200 = 300, and a
                    ' negative remainder is clamped to 0 below.
                    If percExent.ToString() = previoPrima.AcumuladoAnual.ToString() Then
                        exceso = 0
                    Else
                        exceso = percExent - previoPrima.AcumuladoAnual
                    End If
                End If

                If exceso < 0 Then
                    exceso = 0
                End If

                ' Exento is the smaller of remainder and Total: remainder 300 with Total 587.67
                ' gives Exento 300 and Gravado 287.67; a remainder of 0 makes the whole prima
                ' taxed.
                If exceso > mCNS("21").Total Then
                    mCNS("EX21").Total = mCNS("21").Total
                    mCNS("21").Exento = mCNS("21").Total
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                ElseIf exceso > 0 Then
                    mCNS("EX21").Total = exceso
                    mCNS("21").Exento = exceso
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                Else
                    mCNS("EX21").Total = 0
                    mCNS("21").Exento = 0
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                End If
            Else
                ' Without annual data the full ceiling is compared with this period's Total alone.
                If percExent > mCNS("21").Total And mCNS("21").Total > 0 Then
                    mCNS("EX21").Total = mCNS("21").Total
                    mCNS("PGR1").Total += (mCNS("21").Total - percExent)

                    mCNS("21").Exento = mCNS("21").Total
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                Else
                    mCNS("EX21").Total = percExent
                    mCNS("21").Exento = percExent
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                End If
            End If

            ' EXEN gathers exempt amounts across concepts, so each call adds this prima's exempt
            ' part once.
            mCNS("EXEN").Total += mCNS("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    'materno 
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            ' Company "003" with CategoriaFactor "S" is priced proportionally instead;
            ' p_21_PRIMA_VACACIONAL_ only sends company "003" here with category "C", so from that
            ' caller this branch is not taken.
            If mTRABAJADOR.ClaveCompania.Trim() = "003" And mTRABAJADOR.CategoriaFactor = "S" Then

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCNS, mCONCEPTOSANUALES)

            Else

                Dim previoPrima As CLS_CONCEPTO
                Dim exceso As Double
                Dim primaDeClave009 As Integer

                Dim percExent As Double = IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' A FechaIngreso equal to Nothing, the default date, falls back to FechaAlta; the
                ' result is the date whose anniversary is looked for.
                Dim dFecha As DateTime = IIf(mTR.FechaIngreso = Nothing, mTR.FechaAlta, mTR.FechaIngreso)


                Dim MesesDiasIgnorar As Double
                Dim anioAnt As Integer = 0
                Dim vCriteriosProporcionalesAnuales As Integer = 0
                Dim cadFechasFin As String
                Dim fini As Date
                Dim ffin As Date
                Dim bEntraIf As Boolean = False
                ' A 29 February start date is moved to 28 February in non-leap periods so the
                ' anniversary string below forms a valid date.
                If mPER.IsBisiesto = False And dFecha.Day.ToString = "29" And dFecha.Month.ToString = "2" Then
                    dFecha = dFecha.AddDays(-1)
                End If
                ' Anniversary in the exercise year as a day/month/year string; CDate reads it with
                ' the current culture, so a day-first date format is assumed.
                cadFechasFin = dFecha.Day.ToString + "/" + dFecha.Month.ToString + "/" + mPER.Ejercicio.ToString().Trim()
                ' PA: the window is the period itself, and every period is checked.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "PA" Then 'si la prima se maneja proporcional al pago anual
                    fini = mPER.FechaInicial
                    ffin = mPER.FechaFinal
                    bEntraIf = True
                End If
                ' IM and FM: the window is the whole accumulation month, checked only in its first
                ' period (IM) or last period (FM); any other Frecuencia_PrimaVac value leaves
                ' bEntraIf false, so no prima is computed.
                If gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then  'si la prima se maneja por mes al pago anual
                    fini = "1" & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio
                    ffin = mPER.Dias_Mes & "/" & mPER.MesAcumula & "/" & mPER.Ejercicio
                    If mPER.IsMesInicio = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "IM" Then
                        bEntraIf = True
                    End If
                    If mPER.IsMesFin = True And gPARAMS02.Frecuencia_PrimaVac.Trim() = "FM" Then
                        bEntraIf = True
                    End If
                End If

                ' f_vaca supplies the prima days for the year and f_pvaca the percentage, both
                ' assigned to Integer variables.
                anioAnt = mTR.f_vaca
                vCriteriosProporcionalesAnuales = mTR.f_pvaca

                'AqUI es MIENTRAS EN UN AñO
                If bEntraIf = True And dFecha < fini And fini <= CDate(cadFechasFin) And ffin >= CDate(cadFechasFin) Then

                    'dias pre-aniversario
                    MesesDiasIgnorar = Decimal.Truncate(DateDiff(DateInterval.Day, dFecha, mPERIODO.FechaInicial.AddMonths(-2)) / 365)

                    ' The prima is paid only in the window that holds the anniversary and only for
                    ' workers who started before the window; otherwise 21 is left as it was.
                    ' Example: f_vaca 12, SueldoDiario 400, f_pvaca 25 give 12 × 400 × 25 / 100 =
                    ' 1200.
                    mCNS("21").Total = anioAnt * mTR.SueldoDiario * (vCriteriosProporcionalesAnuales / 100)
                    mCNS("21").Cap1 = anioAnt

                    ' For company "009" the annual amount becomes a daily rate in Cap3, e.g. 1200
                    ' / 365 ≈ 3.29, and Total becomes that rate times primaDeClave009.
                    If mTR.ClaveCompania.Trim() = "009" Then '509
                        mCNS("21").Cap3 = mCNS("21").Total / 365 '(primaAnual/365) SALDIAR
                        primaDeClave009 = (DateDiff(DateInterval.Day, CDate("16/01/2014"), CDate(dFecha.Day.ToString + "/" + dFecha.Month.ToString() + "/" + Date.Now.Year.ToString)) And (mPERIODO.FechaFinal >= CDate(dFecha.Day.ToString + "/" + dFecha.Month.ToString() + "/" + Date.Now.Year.ToString))) ' (prima anualSALDIAR*dias)
                        mCNS("21").Total = mCNS("21").Cap3 * primaDeClave009
                    End If

                    ' The exemption split follows the proportional routine: remaining yearly
                    ' ceiling, clamped at 0, capped at Total.
                    If Not mCON_ANUALES Is Nothing Then
                        previoPrima = mCON_ANUALES("EX21")
                        If mPERIODO.IsAnioInicio Then
                            exceso = percExent
                        Else
                            If percExent.ToString().Trim = previoPrima.AcumuladoAnual.ToString().Trim Then
                                exceso = 0
                            Else
                                exceso = percExent - previoPrima.AcumuladoAnual
                            End If
                        End If

                        If exceso < 0 Then
                            exceso = 0
                        End If

                        If exceso > mCNS("21").Total Then
                            mCNS("EX21").Total = mCNS("21").Total
                            mCNS("21").Exento = mCNS("21").Total
                            mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                        ElseIf exceso > 0 Then
                            mCNS("EX21").Total = exceso
                            mCNS("21").Exento = exceso
                            mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                        ElseIf exceso = 0 Then
                            mCNS("EX21").Total = 0
                            mCNS("21").Exento = 0
                            mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                        End If
                    Else
                        If percExent > mCNS("21").Total And mCNS("21").Total > 0 Then
                            mCNS("EX21").Total = mCNS("21").Total
                            mCNS("PGR1").Total += (mCNS("21").Total - percExent)
                            mCNS("21").Exento = mCNS("21").Total
                            mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                        Else
                            mCNS("EX21").Total = percExent
                            mCNS("21").Exento = percExent
                            mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                        End If
                    End If
                End If

                ' This runs even when no prima was computed in this period, adding whatever EX21
                ' currently holds.
                mCNS("EXEN").Total += mCNS("EX21").Total
            End If

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function

    'materno 
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim previoPrima As CLS_CONCEPTO
        Dim exceso As Double

        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCON_ANUALES As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            Dim percExent As Double = IIf(mCONCEPTOS("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            ' Only a captured 21 is priced here; p_21_PRIMA_VACACIONAL_ calls this with 21
            ' uncaptured, so Total keeps the value 21 already holds and only the exemption split
            ' runs.
            If mCNS("21").Capturado Then
                If mCNS("21").Cap1 <> 0 Then
                    ' Cap2 is overwritten with the worker's f_pvaca so the record shows the
                    ' percentage used; Cap1 is days, e.g. 10 × 400 × 25 / 100 = 1000, and without
                    ' Cap1 the amount in Cap3 is taken.
                    mCNS("21").Cap2 = mTR.f_pvaca
                    mCNS("21").Total = mCNS("21").Cap1 * mTR.SueldoDiario * (mCNS("21").Cap2 / 100)
                Else
                    mCNS("21").Total = mCNS("21").Cap3
                End If
            End If

            If mCON_ANUALES IsNot Nothing Then

                previoPrima = mCON_ANUALES("EX21")

                If mPER.IsAnioInicio Then
                    exceso = percExent
                Else
                    ' There is no text comparison here; a remainder of zero or below ends as 0
                    ' after the clamp.
                    exceso = percExent - previoPrima.AcumuladoAnual
                End If

                If exceso < 0 Then
                    exceso = 0
                End If

                If exceso > mCNS("21").Total Then
                    mCNS("EX21").Total = mCNS("21").Total
                    mCNS("21").Exento = mCNS("21").Total
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                ElseIf exceso > 0 Then
                    mCNS("EX21").Total = exceso
                    mCNS("21").Exento = exceso
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                Else
                    mCNS("EX21").Total = 0
                    mCNS("21").Exento = 0
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                End If

            Else
                If percExent > mCNS("21").Total And mCNS("21").Total > 0 Then
                    mCNS("EX21").Total = mCNS("21").Total
                    mCNS("PGR1").Total += (mCNS("21").Total - percExent)

                    mCNS("21").Exento = mCNS("21").Total
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                Else
                    mCNS("EX21").Total = percExent
                    mCNS("21").Exento = percExent
                    mCNS("21").Gravado = mCNS("21").Total - mCNS("21").Exento
                End If
            End If

            ' The exempt part joins the EXEN accumulator once per call.
            mCNS("EXEN").Total += mCNS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    'ENERO MATERNO
    Public Function p_21A_P_VACACION_EJER_ANT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' A captured 21A takes Cap1 as its amount; otherwise the existing Total is kept, and
            ' either way it goes whole to PGR1 and is fully taxed.
            If mCNS("21A").Capturado Then
                mCNS("21A").Total = mCNS("21A").Cap1
            End If

            mCNS("PGR1").Total += mCNS("21A").Total
            mCNS("21A").Exento = 0
            mCNS("21A").Gravado = mCNS("21A").Total - mCNS("21A").Exento

        Catch ex As Exception
            MessageBox.Show("p_21A_P_VACACION_EJER_ANT_ : " & ex.Message)
        End Try
    End Function

    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The first non-zero of Cap1, Cap2 and Cap3 becomes the total; Capturado is not
            ' checked, and with all three at zero Total keeps its prior value.
            If mCNS("22").Cap1 <> 0 Then
                mCNS("22").Total = mCNS("22").Cap1
            ElseIf mCNS("22").Cap2 <> 0 Then
                mCNS("22").Total = mCNS("22").Cap2
            ElseIf mCNS("22").Cap3 <> 0 Then
                mCNS("22").Total = mCNS("22").Cap3
            End If

            mCNS("PGR1").Total += mCNS("22").Total
            mCNS("22").Exento = 0
            mCNS("22").Gravado = mCNS("22").Total - mCNS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    Public Function p_23_GRATIFICACION_10_MAYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The captured Cap1 is paid as is and added whole to PGR1 with no exempt part.
            If mCNS("23").Capturado Then
                mCNS("23").Total = mCNS("23").Cap1
            End If

            mCNS("PGR1").Total += mCNS("23").Total
            mCNS("23").Exento = 0
            mCNS("23").Gravado = mCNS("23").Total - mCNS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_10_MAYO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_24_DESCUENTO_PAGO_EN_EXCESO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCNS("24").Capturado Then
                ' Cap1 is stored negated, so a captured 1000 becomes −1000; unlike the other
                ' concepts here it is not added to PGR1.
                mCNS("24").Total = mCNS("24").Cap1 * -1
            End If

            mCNS("24").Exento = 0
            mCNS("24").Gravado = mCNS("24").Total - mCNS("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_DESCUENTO_PAGO_EN_EXCESO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The first non-zero capture field wins, as in 22, and with all three at zero the
            ' prior Total is kept.
            If mCNS("25").Cap1 <> 0 Then
                mCNS("25").Total = mCNS("25").Cap1
            ElseIf mCNS("25").Cap2 <> 0 Then
                mCNS("25").Total = mCNS("25").Cap2
            ElseIf mCNS("25").Cap3 <> 0 Then
                mCNS("25").Total = mCNS("25").Cap3
            End If

            mCNS("PGR1").Total += mCNS("25").Total
            mCNS("25").Exento = 0
            mCNS("25").Gravado = mCNS("25").Total - mCNS("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function


    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim mCNS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTR As CLS_TRABAJADORc = mTRABAJADOR

            ' Days in the month of the period's start date, the divisor for workers not covered by
            ' the two fixed divisors below.
            Dim numero_dias As Integer = DateTime.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))
            'SI ES BISIESTO, QUE PASA....



            Dim dias_pagados As Double = 0
            ' Paid days add DVIG, DVAC, SEPD and DPEND and subtract DIASF, DIASP and DIASS.
            dias_pagados = (mCNS("DVIG").Total + mCNS("DVAC").Total + mCNS("SEPD").Total + mCNS("DPEND").Total)
            dias_pagados -= (mCNS("DIASF").Total + mCNS("DIASP").Total + mCNS("DIASS").Total)

            ' Cap1 is turned into a daily rate: divisor 30 for company "008", 15 for
            ' CategoriaFactor "C", else the month's days. Example: Cap1 3000, category C and 14
            ' paid days give 3000 / 15 × 14 = 2800; another category in a 31-day month gives 3000
            ' / 31 × 14 ≈ 1354.84.
            If mCNS("27").Capturado Then
                If mTR.ClaveCompania.Trim() = "008" Then
                    mCNS("27").Total = (mCNS("27").Cap1 / 30) * dias_pagados
                ElseIf mTR.CategoriaFactor.Trim() = "C" Then
                    mCNS("27").Total = (mCNS("27").Cap1 / 15) * dias_pagados
                Else
                    mCNS("27").Total = (mCNS("27").Cap1 / numero_dias) * dias_pagados
                End If
            End If

            ' The amount goes whole to PGR1 and is fully taxed; when 27 is not captured, its
            ' previous Total is used.
            mCNS("PGR1").Total += mCNS("27").Total
            mCNS("27").Exento = 0
            mCNS("27").Gravado = mCNS("27").Total - mCNS("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function

End Class
