' Calculates the income concepts keyed "19" through "29" for one worker in one payroll period.
' Results are written into the shared concept collection rather than returned, so each function
' returns Nothing. Each concept gets a Total from its captured values (Cap1, Cap2, Cap3) or from
' other concepts. Most of them split that Total into Exento and Gravado and add the taxable part
' to the "PGR1" accumulator. The collection is state shared between calls: vacation pay reads and
' writes "DVAC", the proportional vacation premium reads the totals of "20" and "20A", and "EXEN",
' "EX19" and "EX21" carry exempt amounts, so the order of calls matters. Exceptions are shown in a
' message box and swallowed, and any values already written stay in place.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.SERVICIOS_

Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO
#Region "'DIVISION DE PERCEPCIONES'"
#Region "'PERCEPCIONES'"
#Region " 'PERCEPCIONES'"

    ''' <summary>
    ''' Sunday premium for concept "19" is days × daily wage × the PrimaDominical parameter, exempt
    ''' up to one daily limit per day. Cap2 is tested before Cap1, so a Cap2 value is paid without
    ''' the catalog exclusions that apply to Cap1. With both captures zero but Capturado set, the
    ''' outer test passes yet neither branch writes anything. Unlike the other concepts here, it
    ''' does not add to "PGR1".
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(
   ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim monto As Double

            If (oCONCEPTOS("19").Cap1 <> 0.0 Or oCONCEPTOS("19").Cap2 <> 0.0 Or oCONCEPTOS("19").Capturado) Then

                If oCONCEPTOS("19").Cap2 <> 0.0 Then

                    ' Example: Cap2 = 2 days, SueldoDiario = 500 and PrimaDominical = 0.25 give a
                    ' Total of 250.
                    oCONCEPTOS("19").Total = oCONCEPTOS("19").Cap2 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ' IIf evaluates both arguments. The daily limit is UMA_Diario when the concept
                    ' is flagged Exento_UMA, otherwise the SalarioMinimoDf parameter.
                    monto = IIf(oCONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' The exempt cap scales with the number of days: a daily limit of 100 over 2
                    ' days caps it at 200, so a Total of 250 splits into Exento 200 and Gravado
                    ' 50. A Total equal to the cap takes the Else branch, with the same result.
                    If (oCONCEPTOS("19").Total > (monto * oCONCEPTOS("19").Cap2)) Then

                        ' EX19 receives the same exempt amount that is stored in concept 19's
                        ' Exento.
                        oCONCEPTOS("EX19").Total = monto * oCONCEPTOS("19").Cap2
                        oCONCEPTOS("19").Exento = monto * oCONCEPTOS("19").Cap2
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento

                    Else

                        ' Below the cap the whole premium is exempt, and Gravado ends at zero.
                        oCONCEPTOS("EX19").Total = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Exento = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento

                    End If

                ElseIf oCONCEPTOS("19").Cap1 <> 0.0 Then

                    ' VALIDACIONES CONFORME A CATÁLOGOS PARA NO PAGARLE LA PRIMA: TIPO DE TRABAJADOR, DEPARTAMENTO, PUESTO, DÍA DE DESCANSO
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & oTRABAJADOR.TipoTrabajador.Trim & ",") Then
                        ' InStr matches only when the code appears wrapped in commas, so each
                        ' exclusion parameter must hold entries such as ",A,B," with commas at
                        ' both ends. A match clears Capturado and leaves the function without
                        ' touching Total, Exento or Gravado.
                        oCONCEPTOS("19").Capturado = False : Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & oTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        oCONCEPTOS("19").Capturado = False : Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & oTRABAJADOR.ClavePuesto.Trim & ",") Then
                        oCONCEPTOS("19").Capturado = False : Exit Function
                    End If
                    ' Workers with Sunday as either rest day get no premium; the trimmed text must
                    ' equal "DOMINGO".
                    If oTRABAJADOR.Descanso1.Trim = "DOMINGO" Or oTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                        oCONCEPTOS("19").Capturado = False : Exit Function
                    End If
                    ' From here the calculation repeats the Cap2 branch, with Cap1 as the number
                    ' of days.
                    oCONCEPTOS("19").Total = oCONCEPTOS("19").Cap1 * oTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    monto = IIf(oCONCEPTOS("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If (oCONCEPTOS("19").Total > (monto * oCONCEPTOS("19").Cap1)) Then

                        oCONCEPTOS("EX19").Total = monto * oCONCEPTOS("19").Cap1
                        oCONCEPTOS("19").Exento = monto * oCONCEPTOS("19").Cap1
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento

                    Else

                        oCONCEPTOS("EX19").Total = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Exento = oCONCEPTOS("19").Total
                        oCONCEPTOS("19").Gravado = oCONCEPTOS("19").Total - oCONCEPTOS("19").Exento

                    End If

                End If


            End If


        Catch ex As Exception
            ' The error is shown and swallowed, the function returns Nothing, and any fields
            ' already set in this call keep their new values.
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Vacation pay for concept "20" is days × daily wage. The days come from the first nonzero of
    ''' Cap1, Cap2 or Cap3, otherwise from the vacation days held in "DVAC".Total. All of it is
    ''' taxable and all of it is added to "PGR1".
    ''' </summary>
    Public Function p_20_VACACIONES_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("20").Cap1 <> 0.0 Then
                oCONCEPTOS("20").Total = oCONCEPTOS("20").Cap1 * oTRABAJADOR.SueldoDiario
                ' Only the Cap1 path copies its days into "DVAC".Cap1; the Cap2 and Cap3 paths
                ' leave "DVAC" untouched.
                oCONCEPTOS("DVAC").Cap1 = oCONCEPTOS("20").Cap1

            ElseIf oCONCEPTOS("20").Cap2 <> 0.0 Then
                oCONCEPTOS("20").Total = oCONCEPTOS("20").Cap2 * mTRABAJADOR.SueldoDiario

            ElseIf oCONCEPTOS("20").Cap3 <> 0.0 Then
                oCONCEPTOS("20").Total = oCONCEPTOS("20").Cap3 * mTRABAJADOR.SueldoDiario

            Else
                ''*** ASIGNADO = (DIAS * Sueldo Diario)
                If oCONCEPTOS("DVAC").Total > 0.0 Then
                    ' Example: 6 days in DVAC at 500 a day give 3000, and Cap1 records the 6 days
                    ' that the proportional premium later sums. If DVAC.Total is zero or negative,
                    ' Total keeps whatever value it had before this call.
                    oCONCEPTOS("20").Total = oTRABAJADOR.SueldoDiario * oCONCEPTOS("DVAC").Total
                    oCONCEPTOS("20").Cap1 = oCONCEPTOS("DVAC").Total
                End If

            End If

            ' PGR1 is accumulated with +=, so running this function twice for the same worker adds
            ' the amount twice.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("20").Total

            ' Vacation pay is treated as fully taxable: an Exento of 0 makes Gravado equal Total.
            oCONCEPTOS("20").Exento = 0.0
            oCONCEPTOS("20").Gravado = oCONCEPTOS("20").Total - oCONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Unpaid-vacation concept "20A" is paid as days × daily wage: Cap1 days when captured,
    ''' otherwise the days in "DVAC".Total. In the captured case it writes "DVAC".Cap1, as
    ''' p_20_VACACIONES_ does on its Cap1 path, so whichever of the two runs later decides that
    ''' value.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(
         ByVal mTRABAJADOR As CLS_TRABAJADORc,
         ByVal mPERIODO As CLS_PERIODO,
         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS


            ''*** ASIGNADO = (CAPTURADO * Sueldo Diario)
            If oCONCEPTOS("20A").Capturado Then

                If oCONCEPTOS("20A").Cap1 <> 0 Then
                    oCONCEPTOS("20A").Total = oCONCEPTOS("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    oCONCEPTOS("DVAC").Cap1 = oCONCEPTOS("20A").Cap1
                Else
                    ' A captured concept with Cap1 zero pays nothing and copies the zero into
                    ' "DVAC".Cap1.
                    oCONCEPTOS("20A").Total = 0.0
                    oCONCEPTOS("DVAC").Cap1 = oCONCEPTOS("20A").Cap1
                End If

            Else

                ' Uncaptured, it pays the DVAC days at the daily wage; these are the same days
                ' p_20_VACACIONES_ uses when its own captures are all zero.
                oCONCEPTOS("20A").Total = mTRABAJADOR.SueldoDiario * oCONCEPTOS("DVAC").Total
                oCONCEPTOS("20A").Cap1 = oCONCEPTOS("DVAC").Total

            End If

            ' The whole amount goes to PGR1, and the proportional vacation premium later reads
            ' this Total.
            oCONCEPTOS("PGR1").Total += oCONCEPTOS("20A").Total

            oCONCEPTOS("20A").Exento = 0.0
            oCONCEPTOS("20A").Gravado = oCONCEPTOS("20A").Total - oCONCEPTOS("20A").Exento


        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation premium dispatcher for concept "21". A captured concept is settled here as Cap1
    ''' days × daily wage × the worker's f_pvaca percentage, with all of it copied to EX21, and
    ''' Exento, Gravado, PGR1 and EXEN are left untouched. Otherwise TipoPrimaVacacional picks the
    ''' proportional ("P"), anniversary ("A") or captured ("C") routine, and any other value
    ''' computes nothing. Because captured concepts stop here, the Capturado branches inside those
    ''' routines run only when the routines are called directly.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("21").Capturado Then
                ' Example: Cap1 = 6, SueldoDiario = 500 and f_pvaca = 25 give 6 × 500 × 0.25 =
                ' 750.
                oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then
                Call p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then
                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
            End If
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Proportional premium: a percentage of the vacation pay already computed in concepts "20" and
    ''' "20A", so those must run first in the same period. The exempt part is limited to 15 days of
    ''' minimum wage. When annual concepts are supplied, that limit is reduced by what "EX21" has
    ''' already accumulated in the year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOSA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim oCONCEPTO As CLS_CONCEPTO

            ' montoPV is the exempt ceiling; with a minimum wage of 200 it is 3000.
            Dim montoPV As Double = (GetSalarioMinimo_(oTRABAJADOR, oPERIODO) * 15)
            Dim montoex As Double

            ' Captured input is tried as Cap1 days, then Cap2 as a fixed amount, then Cap3 as a
            ' percentage of vacation pay; with all three zero the premium is zero.
            If oCONCEPTOS("21").Capturado Then
                If oCONCEPTOS("21").Cap1 <> 0 Then
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap1 * oTRABAJADOR.SueldoDiario * (oTRABAJADOR.f_pvaca / 100)
                ElseIf oCONCEPTOS("21").Cap2 <> 0 Then
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap2
                ElseIf oCONCEPTOS("21").Cap3 <> 0 Then
                    ' Example: vacation pay of 3000 with Cap3 = 20 gives 600.
                    oCONCEPTOS("21").Total = (oCONCEPTOS("20").Total + oCONCEPTOS("20A").Total) * (oCONCEPTOS("21").Cap3 / 100)
                Else
                    oCONCEPTOS("21").Total = 0.0
                End If
            Else
                'Calculo de la prima vacacional normalmente
                oCONCEPTOS("21").Total = (oCONCEPTOS("20").Total + oCONCEPTOS("20A").Total) * (oTRABAJADOR.f_pvaca / 100)
                ' Cap1 stores the combined vacation days of "20" and "20A". With 3000 of vacation
                ' pay and f_pvaca = 25, the Total above is 750.
                oCONCEPTOS("21").Cap1 = oCONCEPTOS("20").Cap1 + oCONCEPTOS("20A").Cap1
            End If

            'La prima vacacional es exenta hasta quince días del salario mínimo
            ''Miramos cuánto del salario mínimo ya se ocupó..                

            '---------------------------------------------------------------------------
            'Calculo de la Prima Vacacional
            '---------------------------------------------------------------------------
            If Not oCONCEPTOSA Is Nothing Then

                ' EX21 in the annual collection supplies AcumuladoAnual, the exempt premium
                ' already granted earlier in the year.
                oCONCEPTO = oCONCEPTOSA("EX21")
                '-------------------------------------------------------------------------------
                'Si el bono se ha pagado con anterioridad al periodo actual
                '------------------------------------------------------------------------------

                If oPERIODO.IsAnioInicio Then
                    ' At the start of the year no earlier exemption is subtracted, so the whole
                    ' ceiling is available.
                    montoex = montoPV
                Else
                    ' Example: a ceiling of 3000 with 2500 already exempt leaves 500.
                    montoex = (montoPV - oCONCEPTO.AcumuladoAnual)
                End If

                ' If earlier exemptions exceed the ceiling, the remainder is clamped to zero so
                ' Exento never goes negative.
                If montoex < 0 Then
                    montoex = 0
                End If

                ' With 500 remaining and a Total of 750, the Else branch exempts 500 and adds the
                ' taxable 250 to PGR1. When the remainder exceeds the Total, everything is exempt
                ' and PGR1 is not touched; equal values take the Else branch and add zero.
                If montoex > oCONCEPTOS("21").Total Then
                    oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                Else
                    oCONCEPTOS("EX21").Total = montoex
                    oCONCEPTOS("PGR1").Total += (oCONCEPTOS("21").Total - montoex)
                    oCONCEPTOS("21").Exento = montoex
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                End If

            Else

                'Si Solo se va a calcular la prima vac. sin Proponer montos en el Aguinaldo
                If montoPV < oCONCEPTOS("21").Total And oCONCEPTOS("21").Total > 0 Then
                    ' Without annual data, the full ceiling applies to this payment alone, with no
                    ' reduction for earlier payments. A zero or negative Total falls to the Else
                    ' branch and is recorded as wholly exempt.
                    oCONCEPTOS("EX21").Total = montoPV
                    oCONCEPTOS("PGR1").Total += (oCONCEPTOS("21").Total - montoPV)
                    oCONCEPTOS("21").Exento = montoPV
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                Else
                    oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                End If

            End If
            ' EXEN accumulates the exempt premium on every path, including when Total is zero.
            oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX21").Total


        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Anniversary premium: f_vaca days × daily wage × f_pvaca percent, paid only in the period
    ''' that contains the worker's seniority anniversary. The exempt and taxable parts are then
    ''' split with the same ceiling rules as the proportional routine. Outside that period no
    ''' concept-21 field is written, but EXEN still adds whatever EX21.Total already holds.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim oTRABAJADOR As CLS_TRABAJADORc
        Dim oPERIODO As CLS_PERIODO
        Dim oCONCEPTOSA As CLS_COLLECTION_CONCEPTOS
        Dim oCONCEPTO As CLS_CONCEPTO
        Dim monto As Double
        Dim FchAntig As Date
        Dim DiasVac As Integer = 0
        Dim PorPrimaV As Integer = 0

        Try

            oCONCEPTOS = mCONCEPTOS
            oTRABAJADOR = mTRABAJADOR
            oPERIODO = mPERIODO
            oCONCEPTOSA = mCONCEPTOSANUALES

            Dim montoPV As Double = (GetSalarioMinimo_(oTRABAJADOR, oPERIODO) * 15)
            Dim montoex As Double

            ' A FechaIngreso equal to the default Date value (midnight of the zero date) falls
            ' back to FechaAlta as the seniority start; IIf evaluates both arguments.
            FchAntig = IIf(oTRABAJADOR.FechaIngreso = #12:00:00 AM#, oTRABAJADOR.FechaAlta, oTRABAJADOR.FechaIngreso)
            DiasVac = oTRABAJADOR.f_vaca
            ' PorPrimaV is an Integer, so any fractional part of f_pvaca is lost in the
            ' conversion.
            PorPrimaV = oTRABAJADOR.f_pvaca

            ' The anniversary is rebuilt from the start date's day and month in the current year
            ' of the system clock, not the period's year. CDate parses that text with the current
            ' culture, so a day-first date format is assumed. Workers whose start date is on or
            ' after FechaInicial are excluded. A leap-day start date in a non-leap current year
            ' makes CDate throw, and the Catch reports it.
            If FchAntig < oPERIODO.FechaInicial And
             CDate(FchAntig.Day.ToString & "/" & FchAntig.Month.ToString & "/" & CStr(DateTime.Now.Year)) >= CDate(oPERIODO.FechaInicial) And
             CDate(FchAntig.Day.ToString & "/" & FchAntig.Month.ToString & "/" & CStr(DateTime.Now.Year)) <= CDate(oPERIODO.FechaFinal) Then

                ' Whole years of seniority, counted up to two months before the period start and
                ' truncated: 800 days give 2.
                monto = Decimal.Truncate(DateDiff(DateInterval.Day, FchAntig, oPERIODO.FechaInicial.AddMonths(-2)) / 365)

                'Calculo de acuerdo al tipo de prima vacacional:
                oCONCEPTOS("21").Total = DiasVac * oTRABAJADOR.SueldoDiario * (PorPrimaV / 100)
                ' Cap1 records the vacation days the premium was paid on.
                oCONCEPTOS("21").Cap1 = DiasVac

                If Not oCONCEPTOSA Is Nothing Then

                    ' The split below applies the same rules as the proportional routine: a yearly
                    ' ceiling reduced by the prior EX21 accumulation, clamped at zero.
                    oCONCEPTO = oCONCEPTOSA("EX21")  'Ya se Calculó la PV Proporcional

                    '-------------------------------------------------------------------------------
                    'Si el bono se ha pagado con anterioridad al periodo actual
                    '------------------------------------------------------------------------------

                    If oPERIODO.IsAnioInicio Then
                        montoex = montoPV
                    Else
                        montoex = (montoPV - oCONCEPTO.AcumuladoAnual)
                    End If

                    If montoex < 0 Then
                        montoex = 0
                    End If

                    If montoex > oCONCEPTOS("21").Total Then
                        oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    Else
                        oCONCEPTOS("EX21").Total = montoex
                        oCONCEPTOS("PGR1").Total += (oCONCEPTOS("21").Total - montoex)
                        oCONCEPTOS("21").Exento = montoex
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    End If

                Else

                    'Si Solo se va a calcular la prima vac. sin Proponer montos en el Aguinaldo
                    If montoPV < oCONCEPTOS("21").Total And oCONCEPTOS("21").Total > 0 Then
                        oCONCEPTOS("EX21").Total = montoPV
                        oCONCEPTOS("PGR1").Total += (oCONCEPTOS("21").Total - montoPV)
                        oCONCEPTOS("21").Exento = montoPV
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    Else
                        oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                        oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento
                    End If

                End If

            End If

            oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured premium: when Capturado is set, Cap1 days × daily wage × Cap2 as the percentage, or
    ''' else Cap3 as a fixed amount. Otherwise, or when neither capture applies, Total keeps its
    ''' earlier value. The exempt split then follows the same ceiling rules as the other two
    ''' routines.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oCONCEPTOSA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
            Dim oCONCEPTO As CLS_CONCEPTO

            Dim montoPV As Double = (GetSalarioMinimo_(oTRABAJADOR, oPERIODO) * 15)
            Dim montoex As Double

            If oCONCEPTOS("21").Capturado Then

                If oCONCEPTOS("21").Cap1 <> 0 AndAlso oCONCEPTOS("21").Cap2 <> 0 Then
                    ' Both Cap1 and Cap2 must be nonzero; example: 6 days × 500 × 30/100 = 900.
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap1 * oTRABAJADOR.SueldoDiario * (oCONCEPTOS("21").Cap2 / 100)

                ElseIf oCONCEPTOS("21").Cap3 <> 0 Then
                    oCONCEPTOS("21").Total = oCONCEPTOS("21").Cap3

                End If
            End If

            '---------------------------------------------------------------------------
            'Calculo de la Prima Vacacional
            '---------------------------------------------------------------------------
            If Not oCONCEPTOSA Is Nothing Then

                oCONCEPTO = oCONCEPTOSA("EX21")
                '-------------------------------------------------------------------------------
                'Si el bono se ha pagado con anterioridad al periodo actual
                '------------------------------------------------------------------------------

                If oPERIODO.IsAnioInicio Then
                    montoex = montoPV
                Else
                    montoex = (montoPV - oCONCEPTO.AcumuladoAnual)
                End If

                If montoex < 0 Then
                    montoex = 0
                End If

                ' Example: a remaining ceiling of 1000 against a Total of 900 exempts all 900.
                If montoex > oCONCEPTOS("21").Total Then

                    oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento

                Else

                    oCONCEPTOS("EX21").Total = montoex
                    oCONCEPTOS("PGR1").Total += (oCONCEPTOS("21").Total - montoex)
                    oCONCEPTOS("21").Exento = montoex
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento

                End If

            Else

                'Si Solo se va a calcular la prima vac. sin Proponer montos en el Aguinaldo

                If montoPV < oCONCEPTOS("21").Total And oCONCEPTOS("21").Total > 0 Then

                    oCONCEPTOS("EX21").Total = montoPV
                    oCONCEPTOS("PGR1").Total += (oCONCEPTOS("21").Total - montoPV)
                    oCONCEPTOS("21").Exento = montoPV
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento

                Else

                    oCONCEPTOS("EX21").Total = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Exento = oCONCEPTOS("21").Total
                    oCONCEPTOS("21").Gravado = oCONCEPTOS("21").Total - oCONCEPTOS("21").Exento

                End If

            End If
            ' This is added on every path, so a Total kept from an earlier call also contributes
            ' here.
            oCONCEPTOS("EXEN").Total += oCONCEPTOS("EX21").Total
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Productivity bonus "22": Total is the first nonzero of Cap1, Cap2 or Cap3, fully taxable and
    ''' added to PGR1. With all three zero, Total keeps its earlier value, and that value is still
    ''' added.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("22").Cap1 <> 0.0 Then
                oCONCEPTOS("22").Total = oCONCEPTOS("22").Cap1

            ElseIf oCONCEPTOS("22").Cap2 <> 0.0 Then
                oCONCEPTOS("22").Total = oCONCEPTOS("22").Cap2

            ElseIf oCONCEPTOS("22").Cap3 <> 0.0 Then
                oCONCEPTOS("22").Total = oCONCEPTOS("22").Cap3

            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("22").Total

            oCONCEPTOS("22").Exento = 0.0
            oCONCEPTOS("22").Gravado = oCONCEPTOS("22").Total - oCONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Compensation "23": Cap1 is a fixed amount, and Cap2 is a monthly amount prorated over a
    ''' 30-day month by the payroll days in "DNOM", which must be computed first. Example: Cap2 =
    ''' 3000 with 15 days gives 1500. Cap3 is not read.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(
   ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("23").Cap1 <> 0.0 Then
                oCONCEPTOS("23").Total = oCONCEPTOS("23").Cap1

            ElseIf oCONCEPTOS("23").Cap2 <> 0.0 Then
                ''*** ASIGNADO = (((Capturado / 30) * Dias de Nomina)
                oCONCEPTOS("23").Total = ((oCONCEPTOS("23").Cap2 / 30) * oCONCEPTOS("DNOM").Total)

            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("23").Total

            oCONCEPTOS("23").Exento = 0.0
            oCONCEPTOS("23").Gravado = oCONCEPTOS("23").Total - oCONCEPTOS("23").Exento

        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed-fund concept "24" follows the same first-nonzero-capture rule as concept 22 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("24").Cap1 <> 0.0 Then
                oCONCEPTOS("24").Total = oCONCEPTOS("24").Cap1

            ElseIf oCONCEPTOS("24").Cap2 <> 0.0 Then
                oCONCEPTOS("24").Total = oCONCEPTOS("24").Cap2

            ElseIf oCONCEPTOS("24").Cap3 <> 0.0 Then
                oCONCEPTOS("24").Total = oCONCEPTOS("24").Cap3

            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("24").Total

            oCONCEPTOS("24").Exento = 0.0
            oCONCEPTOS("24").Gravado = oCONCEPTOS("24").Total - oCONCEPTOS("24").Exento

        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incentive "25" takes the first nonzero capture as its Total, all of it taxable and added to
    ''' PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(
         ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("25").Cap1 <> 0.0 Then
                oCONCEPTOS("25").Total = oCONCEPTOS("25").Cap1

            ElseIf oCONCEPTOS("25").Cap2 <> 0.0 Then
                oCONCEPTOS("25").Total = oCONCEPTOS("25").Cap2

            ElseIf oCONCEPTOS("25").Cap3 <> 0.0 Then
                oCONCEPTOS("25").Total = oCONCEPTOS("25").Cap3

            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("25").Total

            oCONCEPTOS("25").Exento = 0.0
            oCONCEPTOS("25").Gravado = oCONCEPTOS("25").Total - oCONCEPTOS("25").Exento

        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rent aid "27" is paid only in a month-end period, taking the first nonzero capture.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO

            ' Resetting Total first makes other periods, and empty captures, add zero to PGR1
            ' instead of an earlier amount.
            oCONCEPTOS("27").Total = 0.0

            ''*** SI ES FIN DE MES
            If oPERIODO.IsMesFin Then

                If oCONCEPTOS("27").Cap1 <> 0.0 Then
                    oCONCEPTOS("27").Total = oCONCEPTOS("27").Cap1

                ElseIf oCONCEPTOS("27").Cap2 <> 0.0 Then
                    oCONCEPTOS("27").Total = oCONCEPTOS("27").Cap2

                ElseIf oCONCEPTOS("27").Cap3 <> 0.0 Then
                    oCONCEPTOS("27").Total = oCONCEPTOS("27").Cap3

                End If

            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("27").Total

            oCONCEPTOS("27").Exento = 0.0
            oCONCEPTOS("27").Gravado = oCONCEPTOS("27").Total - oCONCEPTOS("27").Exento

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept "28" takes the first nonzero of Cap1, Cap2 or Cap3 as a fully taxable amount added
    ''' to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("28").Cap1 <> 0.0 Then
                oCONCEPTOS("28").Total = oCONCEPTOS("28").Cap1

            ElseIf oCONCEPTOS("28").Cap2 <> 0.0 Then
                oCONCEPTOS("28").Total = oCONCEPTOS("28").Cap2

            ElseIf oCONCEPTOS("28").Cap3 <> 0.0 Then
                oCONCEPTOS("28").Total = oCONCEPTOS("28").Cap3

            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("28").Total

            oCONCEPTOS("28").Exento = 0.0
            oCONCEPTOS("28").Gravado = oCONCEPTOS("28").Total - oCONCEPTOS("28").Exento

        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Other income "29" uses the same first-nonzero-capture rule, with Exento fixed at zero so
    ''' that Gravado equals Total.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(
     ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("29").Cap1 <> 0.0 Then
                oCONCEPTOS("29").Total = oCONCEPTOS("29").Cap1

            ElseIf oCONCEPTOS("29").Cap2 <> 0.0 Then
                oCONCEPTOS("29").Total = oCONCEPTOS("29").Cap2

            ElseIf oCONCEPTOS("29").Cap3 <> 0.0 Then
                oCONCEPTOS("29").Total = oCONCEPTOS("29").Cap3

            End If

            oCONCEPTOS("PGR1").Total += oCONCEPTOS("29").Total

            oCONCEPTOS("29").Exento = 0.0
            oCONCEPTOS("29").Gravado = oCONCEPTOS("29").Total - oCONCEPTOS("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function
#End Region
#End Region
#End Region

End Class
