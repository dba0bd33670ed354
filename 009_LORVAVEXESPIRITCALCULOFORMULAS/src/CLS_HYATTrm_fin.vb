' Computes a worker's termination settlement by overriding and adding per-concept routines to its
' base class, each writing Total, Exento and Gravado into one concept collection keyed by code.
' ProcesarCalculoFiniquito fixes the order: day counts, perceptions, indemnity concepts, exemption
' and taxable totals, deductions, then final totals. The routines talk only through that shared
' collection, so later steps read what earlier ones wrote, such as 20A feeding 21, concepts 32,
' 32A and 33 feeding EX32, and the PGR1 accumulator feeding the tax step. Captured values take
' priority over calculation, and failures are shown in a message box while the run goes on.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS

''' <summary>
''' Specialises the base calculation class for settlement runs; the Overrides members replace the
''' base versions wherever they are called through this type, and the added methods take the
''' settlement record so they can read its day, month and amount settings.
''' </summary>
Public Class CLS_HYATTrm_fin
    Inherits CLS_HYATTrm

    ''' <summary>
    ''' No setup beyond the base constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Splits overtime concepts 10, 11, 17 and 18 into exempt and taxable parts. Exempt amounts go
    ''' into EX10, EX17 and EX18, and later concepts read the earlier ones, so 10 is handled before
    ''' 17 and both before 18; each later concept only gets the exemption left after the earlier
    ''' ones. Taxable parts are added to PGR1. A concept with both Cap1 and Cap2 set, or neither,
    ''' keeps the Total it already had, which for 10 is the zero set at the start.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'FINIQUITOS HAY DOS VEZ EL CONCEPTO 10, UNO DOBLE Y OTRO TRIPLE.
            '**************************************************************************
            Dim mTrabajador_ As CLS_TRABAJADOR
            With mCONCEPTOS
                mTrabajador_ = mTRABAJADOR
                ' Resetting these keeps values from an earlier pass over the same collection out
                ' of this one; 17, 18, EX17 and EX18 are not reset here, so they keep earlier
                ' values when not recalculated.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0 'Exento horas extras 
                Dim mPrimeraCept25Ysegunda50 As Integer = 0
                ' Multiplier for the exemption cap: 1 when concept 10's Cap1 is below 9, otherwise
                ' 2. It is taken from concept 10 even when 10 is not captured, and it is reused
                ' for 17 and 18. Example: Cap1 = 6 gives 1, Cap1 = 12 gives 2.
                mPrimeraCept25Ysegunda50 = IIf(.Item("10").Cap1 < 9, 1, 2)
                '&&&&&&&&&&&&&&&&&
                ' Calculo de exentos para horas extras
                Dim mSalarioSinExtras As Double
                ' ---------- calculo de exentos anuales
                Dim mExentoAnual As Double
                If .Item("10").Capturado Then
                    ' si cap1 es cero entonces el pntaje esta en cap2 y el monto ya esta calculado 
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Cap1 holds hours paid at double the hourly rate, the hourly rate being a
                        ' day's wage over 8. Example: SueldoDiario 400 and Cap1 6 give 400 / 8 * 2
                        ' * 6 = 600.
                        .Item("10").Total = (mTrabajador_.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        ' Cap2 holds an amount entered directly and is used as is.
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' The exemption base is chosen per concept by its own Exento_UMA flag, from
                    ' the global parameters.
                    mSalarioSinExtras = IIf(.Item("10").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    ' Cap = base * 5 * multiplier. Example: base 100 with multiplier 1 gives 500;
                    ' with multiplier 2 it gives 1000.
                    mExentoAnual = mSalarioSinExtras * 5 * mPrimeraCept25Ysegunda50
                    'SI LAS HORAS EXTRAS NO SON EXENTAS POR RAZON DE DIAS DE DESCANSO
                    '*******************************************************************************
                    If mTrabajador_.SueldoDiario <= mSalarioSinExtras Then
                        ' A worker earning no more than the exemption base gets the whole amount
                        ' exempt with no cap applied, and nothing is added to PGR1 in this branch.
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        '*******************************************************************************
                        ' caso contrario si son excentas 
                        If .Item("10").Total / 2 <= mExentoAnual Then
                            ' Otherwise half the amount is exempt as long as that half fits under
                            ' the cap, and the other half goes to PGR1. Example: Total 600, cap
                            ' 500: half is 300, so EX10 is 300 and PGR1 gains 300.
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' When half exceeds the cap, only the cap is exempt and everything
                            ' above it is taxable. Example: Total 1400, cap 500: half 700 > 500,
                            ' so EX10 is 500 and PGR1 gains 900.
                            .Item("EX10").Total = mExentoAnual
                            .Item("PGR1").Total += .Item("10").Total - mExentoAnual
                            .Item("10").Exento = mExentoAnual
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If

                    End If

                End If
                ' ------------------------------------------
                If .Item("11").Capturado Then

                    ' Concept 11 is always Cap1 hours at triple the hourly rate and fully taxable;
                    ' Cap2 is not read. Example: SueldoDiario 400 and Cap1 3 give 400 / 8 * 3 * 3
                    ' = 450, all added to PGR1.
                    .Item("11").Total = (mTrabajador_.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                'TIEMPO EXTRA DOMINICAL
                '**************************************
                If .Item("17").Capturado Then
                    'SI CAP1 ES CERO ENTONCES EL PUNTAJE ES EL CAP2 Y SE LE ASIGNA EL MONTO CAPTURADO DIRECTAMENTE
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' For 17, Cap1 is multiplied by twice the full daily wage, not by an
                        ' hourly rate. Example: SueldoDiario 400 and Cap1 2 give 1600.
                        .Item("17").Total = mTrabajador_.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    mSalarioSinExtras = IIf(.Item("17").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    ' The cap is recomputed from 17's own Exento_UMA flag, so 17 may use a
                    ' different base from 10.
                    mExentoAnual = mSalarioSinExtras * 5 * mPrimeraCept25Ysegunda50

                    If mTrabajador_.SueldoDiario <= mSalarioSinExtras Then
                        ' Same full-exemption rule as for 10; EX10 is not taken into account in
                        ' this branch.
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        If .Item("17").Total / 2 + .Item("EX10").Total <= mExentoAnual Then
                            ' Half of 17 is exempt only if it fits together with the exemption
                            ' already used by 10. Example: cap 500, EX10 300, 17 Total 300: 150 +
                            ' 300 = 450 fits, so EX17 is 150.
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Otherwise 17 gets only what remains of the cap after EX10, and the
                            ' rest of its Total is taxable. Example: cap 500, EX10 300, 17 Total
                            ' 600: 300 + 300 > 500, so EX17 is 200 and PGR1 gains 400.
                            .Item("EX17").Total = mExentoAnual - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = mExentoAnual - .Item("EX10").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                    End If

                End If

                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Concept 18 uses the same double-daily-wage rule as 17 for Cap1 and the
                        ' entered amount for Cap2.
                        .Item("18").Total = mTrabajador_.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    mSalarioSinExtras = IIf(.Item("18").Exento_UMA, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    mExentoAnual = mSalarioSinExtras * 5 * mPrimeraCept25Ysegunda50

                    If mTrabajador_.SueldoDiario <= mSalarioSinExtras Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The test subtracts both EX10 and EX17 from the shared cap, so 18 only
                        ' gets exemption still unused by 10 and 17.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= mExentoAnual Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' Remaining cap after 10 and 17. Example: cap 1000, EX10 500 and EX17
                            ' 300 leave 200 for EX18.
                            .Item("EX18").Total = mExentoAnual - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mExentoAnual - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If

                        ' When the remainder is zero or negative, EX18's Total is set to 0.01;
                        ' 18's Exento field and the PGR1 addition above keep the unadjusted value.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If

                    End If

                End If

            End With
        Catch ex As Exception
            ' A failure is shown to the user and the routine ends with whatever partial totals
            ' were already written.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation pay, stored in 20A, which p_21_PRIMA_VACACIONAL_PROPORCIONAL_ reads
    ''' afterwards, so this must run first. A captured 20A takes Cap1 as days or Cap2 as an amount
    ''' and does not touch PGR1, Exento or Gravado. Otherwise the days accrued since the last
    ''' anniversary, plus the balance from GetSaldoVacacionesDesdeKardex_, are paid at the daily
    ''' wage and added in full to PGR1.
    ''' </summary>
    Public Function p_20A_VACACIONES_prop_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)


        '20 Vacaciones
        '**************************************
        ' SUELDO DIARIO * PRESTACIÓN VACACIONES / 365
        '**************************************
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20A").Capturado Then

                        If .Item("20A").Cap1 <> 0 Then
                            ' Cap1 is days of vacation. Example: 5 days at 400 give 2000.
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                    Else
                        '================= BUSCANDO LA FECHA DE CALCULO
                        Dim FechaCalculo As Date
                        ' fnUltimoAniversario works from today's date, not the termination date,
                        ' so the next line moves the start back a year when termination falls
                        ' before that anniversary.
                        FechaCalculo = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                        ' Example: computed anniversary 10 March of this year and termination 1
                        ' February of this year: the start becomes 10 March of the previous year.
                        If mTRABAJADOR.FechaBaja < FechaCalculo Then FechaCalculo = DateAdd(DateInterval.Year, -1, FechaCalculo)

                        Dim DIAS As Integer
                        ' With CalculoPorDias and a captured DVIG, the days come from the first
                        ' nonzero of Cap1, Cap2 and Cap3; if all are zero DIAS stays 0 and only
                        ' the balance is paid.
                        If mFINIQUITO.CalculoPorDias And .Item("DVIG").Capturado Then
                            If .Item("DVIG").Cap1 <> 0 Then
                                DIAS = .Item("DVIG").Cap1
                            ElseIf .Item("DVIG").Cap2 <> 0 Then
                                DIAS = .Item("DVIG").Cap2
                            ElseIf .Item("DVIG").Cap3 <> 0 Then
                                DIAS = .Item("DVIG").Cap3
                            End If
                        Else
                            ' Days from the start date to termination, both included. Example:
                            ' start 10 March and termination 20 May give 71 + 1 = 72.
                            DIAS = DateDiff(DateInterval.Day, FechaCalculo, mTRABAJADOR.FechaBaja) + 1
                        End If

                        ' Accrued days = yearly entitlement / 365 * days, plus the balance
                        ' returned by the stored procedure. Example: entitlement 12 and 73 days
                        ' give 2.4, and a balance of 1.5 makes 3.9 days.
                        Dim mDiasVacaciones As Double = (mTRABAJADOR.PrestacionVacaciones / 365 * DIAS) + GetSaldoVacacionesDesdeKardex_(mTRABAJADOR.Clave)
                        '======================================
                        Dim mVacaciones As Double = mDiasVacaciones * mTRABAJADOR.SueldoDiario

                        ' Cap1 is overwritten with the computed days, so after this it holds days
                        ' paid, not a captured value; 3.9 days at 400 give a Total of 1560.
                        .Item("20A").Cap1 = mDiasVacaciones
                        .Item("20A").Total = mVacaciones

                        .Item("PGR1").Total += mVacaciones
                        ' All of 20A is taxable in this branch.
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento

                    End If

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm_fin.p_20_VACACIONES_prop_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium 21 as a percentage of vacation pay, with an exemption of 15 days of minimum
    ''' wage per year recorded in EX21 and added to EXEN. The percentage comes from
    ''' dbTIPOSINTEGRACION by worker type and seniority year. With mCONCEPTOSANUALES present, EX21
    ''' already accumulated this year is deducted from the limit; without it the full limit applies.
    ''' Reads 20A, so p_20A_VACACIONES_prop_ must have run first.
    ''' </summary>
    Public Overrides Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mExento As Double

        Dim mConcepto As CLS_CONCEPTO
        Dim FechaAux As DateTime
        Dim antiguedadAnios As Double
        Dim Porcentaje As Integer
        'Obtenemos los dias de vacaciones y el porcentaje de prima 
        Dim dias_vacaciones As Integer = 0
        Dim Drresult As DataRow()

        Try
            With mCONCEPTOS
                ' The hire date falls back to FechaAlta when FechaIngreso is unset.
                FechaAux = IIf(mTRABAJADOR.FechaIngreso = Nothing, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                ' Seniority year counted up to the day before the period starts, truncated and
                ' then increased by one, so the first year is 1. Example: 913 days give 913 / 365
                ' = 2.50, truncated to 2, then 3.
                antiguedadAnios = DateDiff(DateInterval.Day, FechaAux, mPERIODO.FechaInicial.AddDays(-1)) / 365
                antiguedadAnios = Decimal.Truncate(antiguedadAnios)
                antiguedadAnios = antiguedadAnios + 1
                Drresult = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim() & "' AND antiguedad = '" & antiguedadAnios & "'")
                ' Only the first matching row is used; with no match Porcentaje stays 0, so an
                ' uncaptured 21 comes out as zero.
                If Drresult.Length > 0 Then
                    dias_vacaciones = Drresult(0).Item("dias_vacaciones")
                    Porcentaje = Drresult(0).Item("porcentaje_prima")
                End If

                'INICIO SAlario minimo 
                Dim mSalarioMinimo15dias As Double = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)


                If .Item("21").Capturado Then
                    'SI CAPTURE ALGO, ENTONCES SE OMITE EL CALCULO MANUAL

                    If .Item("21").Cap1 <> 0 Then
                        ' Captured Cap1 is days paid at the daily wage times the table percentage.
                        ' Example: 6 days at 400 with 25 percent give 600.
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * Porcentaje / 100
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2

                    ElseIf .Item("21").Cap3 <> 0 Then
                        ' Cap3 is a percentage applied to vacation pay 20A in place of the table
                        ' percentage. Example: 20A of 1560 and Cap3 30 give 468.
                        .Item("21").Total = .Item("20A").Total * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Default: table percentage of 20A. Example: 1560 at 25 percent gives 390.
                    .Item("21").Total = .Item("20A").Total * Porcentaje / 100

                End If
                'CALCULO DE PRIMA VACACIONAL

                If Not mCONCEPTOSANUALES Is Nothing Then
                    'LA SEGUNDA VEZ YA DE CONSULTA PORQUE SI CONSULTA EN EL PRIMER INGRESO EL CONCEPTO NO EXISTE
                    mConcepto = mCONCEPTOSANUALES.Item("EX21")

                    ' VALIDACION CUANDO ES ENERO PORQUE SOLO SE HACE DOS MESES
                    If mPERIODO.IsAnioInicio Then
                        ' In the year's first period no earlier exemption is deducted.
                        mExento = mSalarioMinimo15dias
                    Else
                        ' Later periods subtract EX21 already accumulated this year; the result is
                        ' floored at zero on the next line. Example: limit 3000 with 1000
                        ' accumulated leaves 2000.
                        mExento = mSalarioMinimo15dias - mConcepto.AcumuladoAnual
                    End If
                    If mExento < 0 Then mExento = 0
                    '--------------------------------------------------
                    If mExento > .Item("21").Total Then

                        ' The whole premium fits under the remaining limit and is exempt, adding
                        ' nothing to PGR1.
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else

                        ' Only the remaining limit is exempt and the excess goes to PGR1. Example:
                        ' premium 2500, limit 2000: EX21 is 2000 and PGR1 gains 500. A premium
                        ' exactly equal to the limit also lands here and is still fully exempt.
                        .Item("EX21").Total = mExento
                        .Item("PGR1").Total += (.Item("21").Total - mExento)
                        .Item("21").Exento = mExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento


                    End If

                Else

                    ' Without annual data the full 15-day limit applies. Example: minimum wage 200
                    ' gives 3000; a premium of 3500 leaves 500 taxable.
                    If .Item("21").Total > mSalarioMinimo15dias Then

                        .Item("EX21").Total = mSalarioMinimo15dias
                        .Item("PGR1").Total += (.Item("21").Total - mSalarioMinimo15dias)
                        .Item("21").Exento = mSalarioMinimo15dias
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else

                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    End If

                End If

                ' EX21 is added to the running EXEN total whichever branch ran.
                mConcepto = .Item("EXEN")
                mConcepto.Total += .Item("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional year-end bonus 30. Captured Cap1 is days at the daily wage and Cap2 an amount;
    ''' otherwise the days from 1 January or hire to termination, less counted absences, accrue the
    ''' yearly entitlement. The exemption is 30 days of minimum wage less EX30 already accumulated
    ''' this year in mANUALES, which is read without a Nothing check. The taxable part goes to PGR2,
    ''' while the other routines here add to PGR1.
    ''' </summary>
    Public Overloads Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim FechaInicial As DateTime
        Dim qFecha As String
        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    Dim DIAS, CUANTOS As Integer
                    Dim CantidadDiasAguinaldoAnual, AguinaldoDiario, Aguinaldo As Double
                    If .Item("30").Capturado Then
                        If .Item("30").Cap1 <> 0 Then 'cap1, pagos2,no.dias
                            ' Cap1 is days of bonus. Example: 15 days at 400 give 6000.
                            CUANTOS = .Item("30").Cap1
                            Aguinaldo = CUANTOS * mTRABAJADOR.SueldoDiario
                            .Item("30").Cap1 = CUANTOS
                            .Item("30").Total = Aguinaldo
                        ElseIf .Item("30").Cap2 <> 0 Then
                            .Item("30").Total = .Item("30").Cap2
                        ' Reached only with Cap1 and Cap2 both zero, so the condition holds and
                        ' the bonus is cleared.
                        ElseIf .Item("30").Cap1 = 0 Or .Item("30").Cap2 = 0 Then
                            .Item("30").Cap1 = 0
                            .Item("30").Total = 0

                        End If
                    Else

                        ' Counting starts on 1 January of the termination year, or on the hire
                        ' date if that is later.
                        FechaInicial = "01/01/" & mTRABAJADOR.FechaBaja.Year.ToString

                        ' A hire date on or after 1 January moves the start forward to it.
                        If mTRABAJADOR.FechaIngreso >= FechaInicial Then
                            FechaInicial = mTRABAJADOR.FechaIngreso
                        End If
                        ' Absences are counted only when the table exists; otherwise
                        ' aTotausentismos stays 0.
                        Dim aAusentismos As DataTable = mTRABAJADOR.GetAusentismos()
                        Dim aTotausentismos As Integer
                        If Not aAusentismos Is Nothing Then
                            ' DataTable filter with date literals written as MM/dd/yyyy between #
                            ' signs; each row of type F, P, X or S from the start date to
                            ' termination, both included, counts as one day.
                            qFecha = "(fecha_ausentismo>=#" + Format(FechaInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                            aTotausentismos = aAusentismos.Select(qFecha).Length
                        End If


                        ' With CalculoPorDias and a captured DVIG the day count comes from its
                        ' first nonzero capture, and absences are not subtracted.
                        If mFINIQUITO.CalculoPorDias And .Item("DVIG").Capturado Then
                            If .Item("DVIG").Cap1 <> 0 Then
                                DIAS = .Item("DVIG").Cap1
                            ElseIf .Item("DVIG").Cap2 <> 0 Then
                                DIAS = .Item("DVIG").Cap2
                            ElseIf .Item("DVIG").Cap3 <> 0 Then
                                DIAS = .Item("DVIG").Cap3
                            End If
                        Else

                            ' Days between the dates, less absences, plus one to include the
                            ' termination day; a termination before the start gives 0. Example: 1
                            ' January to 31 March is 89, less 4 absences is 85, plus 1 is 86.
                            DIAS = DateDiff(DateInterval.Day, FechaInicial, mTRABAJADOR.FechaBaja)
                            DIAS -= aTotausentismos
                            If mTRABAJADOR.FechaBaja >= FechaInicial Then DIAS += 1 Else DIAS = 0
                        End If
                        '-----------------------
                        CantidadDiasAguinaldoAnual = (mTRABAJADOR.PrestacionAguinaldo / 365)
                        ' Bonus = yearly entitlement / 365 * days * daily wage. Example: 15 days
                        ' per year, 86 days and 400 give 15 / 365 * 86 * 400 = 1413.70.
                        Aguinaldo = CantidadDiasAguinaldoAnual * DIAS * mTRABAJADOR.SueldoDiario
                        AguinaldoDiario = CantidadDiasAguinaldoAnual * DIAS

                        ' Cap1 stores the accrued days, 3.53 in the example, not a daily amount.
                        .Item("30").Cap1 = AguinaldoDiario
                        .Item("30").Total = Aguinaldo
                    End If
                    '***************************************
                    ' Exento de aguinaldo
                    '***************************************
                    Dim mMontoExento As Double
                    ' Exemption = 30 days of minimum wage less EX30 already accumulated this year,
                    ' floored at zero. Example: minimum wage 200 gives 6000; with 2000
                    ' accumulated, 4000 remains.
                    mMontoExento = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30) 'Obtenemos el monto exento
                    mMontoExento -= mANUALES.Item("EX30").AcumuladoAnual
                    mMontoExento = IIf(mMontoExento < 0, 0, mMontoExento)
                    '***************************************
                    If .Item("30").Total > mMontoExento Then
                        ' Above the remaining exemption the excess goes to PGR2. Example: bonus
                        ' 5000 with 4000 remaining leaves 1000 taxable.
                        .Item("EX30").Total = mMontoExento
                        .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                        .Item("30").Exento = mMontoExento
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    Else
                        ' Within the exemption everything is exempt, and the PGR2 addition is
                        ' zero.
                        .Item("EX30").Total = .Item("30").Total
                        .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                    End If
                    '***************************************
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Indemnity concept 32. Captured Cap1 is days at the daily wage, and any other capture gives
    ''' zero. Otherwise the first nonzero of IndemnizacionMonto, IndemnizacionMeses and
    ''' IndeminizacionDias decides; if all three are zero the Total keeps its earlier value. No
    ''' exempt or taxable split is made here; c_EX32_EXENTOS_INDEMINZACION_ does that later for 32,
    ''' 32A and 33 together.
    ''' </summary>
    Public Function p_32_INDEMNIZACION_90DIAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        '32	Menos indemnización 90 dias
        '****************************************************************************
        'optiene el total de la indemnizacion 
        Dim mTrabajador_ As CLS_TRABAJADORc
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mFiniquito_ As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO

        mTrabajador_ = mTRABAJADOR
        mConceptos_ = mCONCEPTOS
        mFiniquito_ = mFINIQUITO

        Try


            With mTrabajador_

                With mConceptos_


                    If .Item("32").Capturado Then
                        If .Item("32").Cap1 <> 0 Then
                            ' cap1 tiene el número de días
                            .Item("32").Total = .Item("32").Cap1 * mTrabajador_.SueldoDiario
                        Else
                            .Item("32").Total = 0

                        End If
                    Else

                        If mFiniquito_.IndemnizacionMonto <> 0 Then
                            ' A fixed amount is converted back to equivalent days for Cap1.
                            ' Example: 36000 at 400 gives 90.
                            .Item("32").Cap1 = mFiniquito_.IndemnizacionMonto / mTrabajador_.SueldoDiario
                            .Item("32").Total = mFiniquito_.IndemnizacionMonto
                        ElseIf mFiniquito_.IndemnizacionMeses <> 0 Then

                            ' Months count as 30 days each. Example: 3 months give 90 days and 90
                            ' * 400 = 36000.
                            .Item("32").Cap1 = mFiniquito_.IndemnizacionMeses * 30
                            .Item("32").Total = mFiniquito_.IndemnizacionMeses * 30 * mTrabajador_.SueldoDiario

                        ElseIf mFiniquito_.IndeminizacionDias <> 0 Then

                            .Item("32").Cap1 = mFiniquito_.IndeminizacionDias
                            ' Days are paid once at the daily wage, with no seniority factor.
                            .Item("32").Total = mFiniquito_.IndeminizacionDias * mTrabajador_.SueldoDiario

                        End If

                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_32_INDEMNIZACION_90DIAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Indemnity concept 32A follows the same capture and priority rules as 32, reading the
    ''' settlement's AntiguedadMonto, AntiguedadMeses and AntiguedadDias instead. It adds nothing to
    ''' PGR1; its exemption is handled with 32 and 33 in c_EX32_EXENTOS_INDEMINZACION_.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        Dim mTrabajador_ As CLS_TRABAJADORc
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mFiniquito_ As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO

        mTrabajador_ = mTRABAJADOR
        mConceptos_ = mCONCEPTOS
        mFiniquito_ = mFINIQUITO

        Try


            With mTrabajador_

                With mConceptos_
                    If .Item("32A").Capturado Then
                        If .Item("32A").Cap1 <> 0 Then
                            ' cap1 tiene el número de días
                            .Item("32A").Total = .Item("32A").Cap1 * mTrabajador_.SueldoDiario
                        Else
                            .Item("32A").Total = 0

                        End If
                    Else

                        If mFiniquito_.AntiguedadMonto <> 0 Then
                            ' Amount converted to equivalent days for Cap1, as for 32.
                            .Item("32A").Cap1 = mFiniquito_.AntiguedadMonto / mTrabajador_.SueldoDiario
                            .Item("32A").Total = mFiniquito_.AntiguedadMonto
                        ElseIf mFiniquito_.AntiguedadMeses <> 0 Then
                            .Item("32A").Cap1 = mFiniquito_.AntiguedadMeses * 30
                            ' Months at 30 days each, not multiplied by seniority.
                            .Item("32A").Total = mFiniquito_.AntiguedadMeses * 30 * mTrabajador_.SueldoDiario
                        ElseIf mFiniquito_.AntiguedadDias <> 0 Then
                            .Item("32A").Cap1 = mFiniquito_.AntiguedadDias
                            ' Days here are per year of service, so the total is also multiplied
                            ' by the worker's Antiguedad. Example: 20 days, wage 400 and 5 years
                            ' give 40000, while Cap1 keeps 20.
                            .Item("32A").Total = mFiniquito_.AntiguedadDias * mTrabajador_.SueldoDiario * mTrabajador_.Antiguedad
                        End If

                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Seniority premium 33, with the daily wage capped at twice the minimum wage on both the
    ''' captured and the computed path. When not captured, the days per year come from the
    ''' settlement, or 12 when that is zero and seniority is at least 15, and the total multiplies
    ''' capped wage, days and seniority. Like 32 and 32A it sets only Cap1 and Total.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        '' *********************************************************************************
        '' ESTA CONFIGURADO PARA QUE SI :
        '' Sueldo Diario es menor o  igual que  2 salarios minimos => 12 dias
        '' de lo contrario => 12 dias * salario  diario minimo * 2

        '**************************************
        Dim mTrabajador_ As CLS_TRABAJADORc
        Dim mConceptos_ As CLS_COLLECTION_CONCEPTOS
        Dim mFiniquito_ As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO

        mTrabajador_ = mTRABAJADOR
        mConceptos_ = mCONCEPTOS
        mFiniquito_ = mFINIQUITO

        Try


            With mTrabajador_

                With mConceptos_
                    'INICIO SAlario minimo 
                    Dim mSalarioMinimo As Double = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)


                    If .Item("33").Capturado Then
                        If .Item("33").Cap1 <> 0 Then
                            ' cap1 tiene el número de días
                            If mTrabajador_.SueldoDiario > (mSalarioMinimo * 2) Then
                                ' Captured Cap1 days at the capped wage. Example: minimum 200 and
                                ' wage 500, which is above 400, so 10 days give 4000.
                                .Item("33").Total = .Item("33").Cap1 * (mSalarioMinimo * 2)
                            Else
                                .Item("33").Total = .Item("33").Cap1 * mTrabajador_.SueldoDiario
                            End If

                        Else
                            .Item("33").Total = 0

                        End If
                    Else
                        Dim PrimaAntiguedad As Double
                        ' The default of 12 days per year applies only when the settlement gives
                        ' none and seniority is 15 or more; with less seniority and no value the
                        ' result is zero.
                        If mFiniquito_.PrimaAntiguedad = 0 And mTrabajador_.Antiguedad >= 15 Then
                            PrimaAntiguedad = 12
                        Else
                            PrimaAntiguedad = mFiniquito_.PrimaAntiguedad
                        End If

                        If mTrabajador_.SueldoDiario > (mSalarioMinimo * 2) Then
                            .Item("33").Cap1 = PrimaAntiguedad
                            ' Example: minimum 200, wage 500 capped to 400, 12 days and 16 years
                            ' give 400 * 12 * 16 = 76800.
                            .Item("33").Total = (mSalarioMinimo * 2) * PrimaAntiguedad * mTrabajador_.Antiguedad
                        Else
                            .Item("33").Cap1 = PrimaAntiguedad
                            ' A wage at or below twice the minimum is used as is. Example: wage
                            ' 350, 12 days and 16 years give 67200.
                            .Item("33").Total = mTrabajador_.SueldoDiario * PrimaAntiguedad * mTrabajador_.Antiguedad
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function

    '	EXENTO EN INDEMNIZACION (90 dias por año)
    Public Function c_EX32_EXENTOS_INDEMINZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        ' Combined exemption for 32, 32A and 33: 90 days of minimum wage per rounded year of
        ' seniority, with at least one year. The exempt part goes to EX32, and the split is stored
        ' on concept 32 only, its Gravado holding the whole excess of all three. Nothing is added
        ' to PGR1 here. Must run after the three indemnity routines.
        Dim mTempAntiguedad As Integer
        With mTRABAJADOR
            ' Math.Round to zero decimals rounds halves to even, and a result of zero or less
            ' becomes 1. Example: 4.5 becomes 4, 5.5 becomes 6, 0.3 becomes 0 and then 1.
            mTempAntiguedad = Math.Round(.Antiguedad, 0)
            mTempAntiguedad = IIf(mTempAntiguedad <= 0, 1, mTempAntiguedad)

            ' Example: minimum 200 and 4 years give 200 * 90 * 4 = 72000.
            Dim mMontoExento As Double
            'Obtenemos los dias config * salario minimo
            mMontoExento = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 90 * mTempAntiguedad

            Try
                With mCONCEPTOS


                    Dim mTotalIndemnizacion As Double
                    mTotalIndemnizacion = .Item("32").Total + .Item("32A").Total + .Item("33").Total


                    ' Above the limit only the limit is exempt. Example: 36000 + 40000 + 14000 =
                    ' 90000 against 72000 leaves 18000 taxable.
                    If mTotalIndemnizacion > mMontoExento Then
                        .Item("EX32").Total = mMontoExento
                        .Item("32").Exento = mMontoExento
                        .Item("32").Gravado = mTotalIndemnizacion - mMontoExento
                    Else
                        ' At or under the limit all three are exempt and Gravado is zero.
                        .Item("EX32").Total = mTotalIndemnizacion
                        .Item("32").Exento = mTotalIndemnizacion
                        .Item("32").Gravado = 0
                    End If
                End With


            Catch ex As Exception
                MessageBox.Show("SUMA_PGR3_ : " & ex.Message)
            End Try
        End With

    End Function

    ''' <summary>
    ''' Attendance premium 41. A manual value is used as entered. Otherwise the amount depends on
    ''' the trimmed worker type: fixed shares of a daily minimum wage for several types, and for
    ''' SBA, SBD, SBE and SBG a half-month amount cut to zero by any fault and reduced by permission
    ''' and incapacity days. Some types are then pro-rated to the days in the period, CalculoPorDias
    ''' clears the result, and what remains is added in full to PGR1 and PERC.
    ''' </summary>
    Public Overloads Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
     ByVal mFINIQUITO As LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS.CLS_FINIQUITO)

        '====================================================================================
        Dim mSalarioMinimo, mPremioAsistenciaCp As Double
        ' Multipliers per worker type used below: 0.1 for SA, SAA and SAB; 0 for SB, SBB and SBF;
        ' 7.5 for SBA and SBG; 15 for SBD and SBE.
        Dim PorcSalarionASIB As Double = 0.1
        Dim PorcSalarionASIC As Double = 0.1
        Dim PorcSalarionASID As Double = 0.1
        Dim PorcSalarionASIE As Double = 0
        Dim PorcSalarionASIG As Double = 7.5
        Dim PorcSalarionASIH As Double = 0
        Dim PorcSalarionASII As Double = 15
        Dim PorcSalarionASIJ As Double = 15
        Dim PorcSalarionASIK As Double = 0
        Dim PorcSalarionASIL As Double = 7.5

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim infons As String
                        Dim dias As Integer
                        Dim DiasFaltas As Integer
                        Dim DiasPermisos As Integer
                        Dim DiasIncapacidades As Integer
                        '********
                        mSalarioMinimo = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        'SI DESEA APLICAR EL CONCEPTO MANUALMENTE

                        If .Item("41").Cap1 <> 0 Or (.Item("41").Capturado And .Item("41").Cap2 = 0 And .Item("41").Cap3 = 0) Then

                            ' Manual path taken when Cap1 is nonzero, or when 41 is captured with
                            ' Cap2 and Cap3 both zero, in which case Cap1 is zero and so is the
                            ' premium. Cap2 and Cap3 are reached only with Cap1 zero. None of the
                            ' manual paths is pro-rated or cleared by CalculoPorDias.
                            .Item("41").Total = .Item("41").Cap1
                            .Item("PGR1").Total += .Item("41").Total
                            .Item("PERC").Total += .Item("41").Total
                            .Item("41").Exento = 0
                            .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

                            'SI APLICA EN VEZ DE UNA PROPORCION
                        ElseIf .Item("41").Cap2 <> 0 Then
                            .Item("41").Total = .Item("41").Cap2
                            .Item("PGR1").Total += .Item("41").Total
                            .Item("PERC").Total += .Item("41").Total
                            .Item("41").Exento = 0
                            .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

                        ElseIf .Item("41").Cap3 <> 0 Then
                            .Item("41").Total = .Item("41").Cap3
                            .Item("PGR1").Total += .Item("41").Total
                            .Item("PERC").Total += .Item("41").Total
                            .Item("41").Exento = 0
                            .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

                        Else
                            'SI ES EL CASO DEL 80%
                            'SI LA PERSONA FALTO, NI SE NOS OCURRA DARLE UN CENTAVO DE PREMIO 
                            ' BUSCAREMOS EN EL KARDEX DE FALTAS SI EXISTE ALGUN REGISTRO DE FALTA
                            If mTRABAJADOR.TipoTrabajador.Trim = "SBA" Or mTRABAJADOR.TipoTrabajador.Trim = "SBD" Or mTRABAJADOR.TipoTrabajador.Trim = "SBE" Or mTRABAJADOR.TipoTrabajador.Trim = "SBG" Then
                                'Primero revisamos si hay alguna falta marcada en el periodo para el trabajador
                                infons = "(cve146='" & mTRABAJADOR.Clave & "') and" &
                                " (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and" &
                                " fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo='F' or tipo='S')"
                                ' Rows of type F or S for this worker within the cutoff range,
                                ' each counted as one fault day; the bounds are written into the
                                ' filter as dd/MM/yyyy text. These counts are filled only for SBA,
                                ' SBD, SBE and SBG, and stay 0 for other types.
                                DiasFaltas = MOD_TABLAS.gdtFALTAS.Select(infons).Length
                                'Option para buscar dias de permiso pagados 
                                infons = "(cve146='" & mTRABAJADOR.Clave & "') and" &
                                " (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and" &
                                " fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')" &
                                " and (tipo='P')"
                                ' Rows of type P in the same range count as permission days.
                                DiasPermisos = MOD_TABLAS.gdtFALTAS.Select(infons).Length
                                'Option para las incapacidades
                                infons = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and" &
                                       " (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and" &
                                       " fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"

                                ' Incapacity rows for the worker in the same range, one per row.
                                DiasIncapacidades = MOD_TABLAS.gdtINCAPACIDADES.Select(infons).Length

                                ' If the last movement is A or R and falls inside the period, dias
                                ' becomes the days from it to the period end, both included;
                                ' otherwise dias stays 0, meaning a full half month. In DateDiff,
                                ' DayOfYear counts days as Day does. Example: a movement on the
                                ' 10th and a period end on the 15th give 6.
                                If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                                    dias = (DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1)
                                End If

                            End If
                            '================================================================

                            mPremioAsistenciaCp = gPARAMS02.SalarioMinimoDf
                            ' CA, CB, CC and CE get SalarioMinimoDf * PremioAsistenciaCp * 30 / 2;
                            ' CD gets 0. Types not named anywhere in this chain keep 41's earlier
                            ' Total. Example: 200 and a parameter of 0.1 give 300.
                            If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CB" Or
                                mTRABAJADOR.TipoTrabajador.Trim = "CC" Or
                             mTRABAJADOR.TipoTrabajador.Trim = "CE" Then
                                .Item("41").Total = mPremioAsistenciaCp * gPARAMS02.PremioAsistenciaCp * 30 / 2
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CD" Then
                                .Item("41").Total = 0

                            End If


                            If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                                ' SA, SAA and SAB get 0.1 * 30 / 2, that is 1.5 times
                                ' SalarioMinimoDf; SB, SBB and SBF get zero through their 0
                                ' multipliers. Example: 200 gives 300.
                                .Item("41").Total = mPremioAsistenciaCp * PorcSalarionASIB * 30 / 2
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SAA" Then
                                .Item("41").Total = mPremioAsistenciaCp * PorcSalarionASIC * 30 / 2
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                                .Item("41").Total = mPremioAsistenciaCp * PorcSalarionASID * 30 / 2

                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                .Item("41").Total = mPremioAsistenciaCp * PorcSalarionASIE * 30 / 2

                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBA" Then

                                ' SBA: any fault gives zero. With permissions or incapacities, the
                                ' half-month amount is paid per day for dias less those days, with
                                ' dias defaulting to 15. Without them the full half month is paid,
                                ' or the per-day amount times dias when a movement set it. These
                                ' four types use GetSalarioMinimo_ rather than SalarioMinimoDf.
                                If (DiasFaltas > 0) Then
                                    'Se le da un total de 0 porque no hubo asistencia en el mes
                                    .Item("41").Total = 0
                                    'Checamos si por lo menos para el calculo tenga un valor minimo de 1
                                ElseIf (DiasPermisos > 0 Or DiasIncapacidades > 0) Then
                                    If dias = 0 Then
                                        dias = 15
                                    End If
                                    ' Example: minimum 200 and multiplier 7.5 give a half month of
                                    ' 750, or 50 per day; 2 permission days with dias 15 give 50 *
                                    ' 13 = 650.
                                    .Item("41").Total = mSalarioMinimo * PorcSalarionASIG / 2 / 15 * (dias - (DiasPermisos + DiasIncapacidades))
                                Else
                                    If dias = 0 Then
                                        'Se le da normal el total 
                                        .Item("41").Total = mSalarioMinimo * PorcSalarionASIG / 2
                                    Else
                                        ' Example: dias 6 gives 50 * 6 = 300.
                                        .Item("41").Total = mSalarioMinimo * PorcSalarionASIG / 2 / 15 * dias
                                    End If

                                End If

                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBB" Then
                                .Item("41").Total = mPremioAsistenciaCp * PorcSalarionASIH * 30 / 2

                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBD" Then
                                ' BRISAVAN CALCULO DEL PREMIO 15% 
                                If (DiasFaltas > 0) Then
                                    ' SBD follows the SBA rules with multiplier 15, and any fault
                                    ' gives zero.
                                    .Item("41").Total = 0
                                ElseIf (DiasPermisos > 0 Or DiasIncapacidades > 0) Then
                                    If dias = 0 Then
                                        dias = 15
                                    End If
                                    ' Example: minimum 200 gives a half month of 1500, or 100 per
                                    ' day; 1 incapacity day with dias 15 gives 1400.
                                    .Item("41").Total = mSalarioMinimo * PorcSalarionASII / 2 / 15 * (dias - (DiasPermisos + DiasIncapacidades))
                                Else
                                    If dias = 0 Then
                                        .Item("41").Total = mSalarioMinimo * PorcSalarionASII / 2
                                    Else
                                        .Item("41").Total = mSalarioMinimo * PorcSalarionASII / 2 / 15 * dias
                                    End If
                                End If


                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBE" Then
                                ' BRISAVAN CALCULO DEL PREMIO 15% 
                                If (DiasFaltas > 0) Then
                                    ' SBE repeats the SBD rules, also with multiplier 15.
                                    .Item("41").Total = 0
                                ElseIf (DiasPermisos > 0 Or DiasIncapacidades > 0) Then
                                    If dias = 0 Then
                                        dias = 15
                                    End If
                                    .Item("41").Total = mSalarioMinimo * PorcSalarionASIJ / 2 / 15 * (dias - (DiasPermisos + DiasIncapacidades))
                                Else
                                    If dias = 0 Then
                                        .Item("41").Total = mSalarioMinimo * PorcSalarionASIJ / 2
                                    Else
                                        .Item("41").Total = mSalarioMinimo * PorcSalarionASIJ / 2 / 15 * dias
                                    End If
                                End If

                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBF" Then
                                .Item("41").Total = mPremioAsistenciaCp * PorcSalarionASIK * 30 / 2
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBG" Then

                                ' SBG repeats the SBA rules with multiplier 7.5.
                                If (DiasFaltas > 0) Then
                                    .Item("41").Total = 0
                                    'Checamos si por lo menos para el calculo tenga un valor minimo de 1
                                ElseIf (DiasPermisos > 0 Or DiasIncapacidades > 0) Then
                                    If dias = 0 Then
                                        dias = 15
                                    End If
                                    .Item("41").Total = mSalarioMinimo * PorcSalarionASIL / 2 / 15 * (dias - (DiasPermisos + DiasIncapacidades))
                                Else
                                    If dias = 0 Then
                                        'Se le da normal el total 
                                        .Item("41").Total = mSalarioMinimo * PorcSalarionASIL / 2
                                    Else
                                        .Item("41").Total = mSalarioMinimo * PorcSalarionASIL / 2 / 15 * dias
                                    End If

                                End If

                            End If

                            ' Fixed-rate types are pro-rated to the days counted in DVIG, DIAS and
                            ' DPEND over the period's days. Example: 300 in a 15-day period with
                            ' 10 counted days gives 200.
                            If mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CB" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "CC" Or
                                 mTRABAJADOR.TipoTrabajador.Trim = "CE" Or
                                 mTRABAJADOR.TipoTrabajador.Trim = "SA" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "SAA" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "SAB" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "SB" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "SBB" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "SBF" Then

                                .Item("41").Total = .Item("41").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                                'calculo propocional de los conceptos cuando es finiquito 
                            ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SBA" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "SBD" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "SBE" Or
                                    mTRABAJADOR.TipoTrabajador.Trim = "SBG") AndAlso (DiasFaltas = 0 And DiasPermisos = 0 And DiasIncapacidades = 0 And dias = 0) Then

                                ' The attendance-based types are pro-rated the same way only when
                                ' they had no faults, permissions, incapacities or movement date,
                                ' that is, when the full half month was given. Example: 1500 over
                                ' 15 days with 10 counted days gives 1000.
                                .Item("41").Total = .Item("41").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)

                            End If

                            'se agrega una variable global para validar el premiso asi como la validacion por campo 
                            ' se cambia el orden 
                            If mFINIQUITO.CalculoPorDias Then .Item("41").Total = 0

                            ' Whatever remains after the CalculoPorDias check, zero included, is
                            ' added in full to PGR1 and PERC as taxable.
                            .Item("PGR1").Total += .Item("41").Total
                            .Item("PERC").Total += .Item("41").Total
                            .Item("41").Exento = 0
                            .Item("41").Gravado = .Item("41").Total - .Item("41").Exento


                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try

    End Function

    '*********************************************************************************
    Public Overrides Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                        , ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'As Double

        ' Food vouchers 45, mirrored into deduction 68. A captured 45 sets only its Total, from
        ' the first nonzero Cap. Otherwise, with days in DVIG and days worked, a monthly amount
        ' chosen by worker type is capped, increased by a share tied to concept 05, pro-rated to
        ' the days paid in the termination month and rounded to a whole amount. The exempt part,
        ' bounded by minimum wage times DVIG plus DIAS days, goes to EX49 and EXEN, and the rest
        ' to PGR1.
        Dim DiasDespensa As Integer
        Dim SNMensual, TopeDespensa, Despensa, ValesDespensaCp, descuentos As Double

        ' Multipliers of the GetSalarioMinimo_ value for SA, SAA, SAB, SB, SBA, SBB, SBD, SBE, SBF
        ' and SBG, in that order.
        Dim PorcSalarionDESB As Double = 11.55
        Dim PorcSalarionDESC As Double = 13.65
        Dim PorcSalarionDESD As Double = 11.55
        Dim PorcSalarionDESE As Double = 11.03
        Dim PorcSalarionDESF As Double = 11.55
        Dim PorcSalarionDESG As Double = 11.55
        Dim PorcSalarionDESH As Double = 12.6
        Dim PorcSalarionDESI As Double = 13.65
        Dim PorcSalarionDESJ As Double = 13.65
        Dim PorcSalarionDESK As Double = 13.65

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Days for the exempt base are DVIG plus DIAS; DPEND is not included.
                        DiasDespensa = .Item("DVIG").Total + .Item("DIAS").Total

                        SNMensual = MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' Cap = GetSalarioMinimo_ value * 15.2, rounded to a whole amount with
                        ' halves to even. Example: 207.44 * 15.2 = 3153.09, which rounds to 3153.
                        TopeDespensa = SNMensual * 15.2
                        TopeDespensa = Math.Round(TopeDespensa, 0)

                        'Valida si aplica el concepto de manera manual
                        If .Item("45").Capturado Then

                            ' A captured value is used without exemption, pro-rating or copying
                            ' into 68, and Total keeps its earlier value if all Caps are zero.
                            If .Item("45").Cap1 <> 0 Then
                                .Item("45").Total = .Item("45").Cap1
                            ElseIf .Item("45").Cap2 <> 0 Then 'Significa que obtiene el monto en una cantidad que se captura
                                .Item("45").Total = .Item("45").Cap2
                            ElseIf .Item("45").Cap3 <> 0 Then
                                .Item("45").Total = .Item("45").Cap3
                            End If

                            'Si no aplica concepto de manera manual realizara el siguiente pass
                            'Primero hay que validar que la persona no se encuentre de Baja o Vacaciones solo se le va a pagar los dias que trabaje
                            'SE VALIDA QUE TENGA DIAS TRABAJADOS PARA QUE SE LE PAGUE VALES 
                        ElseIf .Item("DVIG").Total > 0 And mTRABAJADOR.DiasTrabajados > 0 Then

                            If .Item("45").Capturado Then

                                If .Item("45").Cap1 <> 0 Then
                                    Despensa = .Item("45").Cap1
                                Else
                                    Despensa = 0
                                End If
                            Else
                                ' The listed types get their multiplier only in a period that ends
                                ' a month; in other periods Despensa stays 0. Example: 200 * 11.55
                                ' = 2310 for SA.
                                If (mTRABAJADOR.TipoTrabajador.Trim = "SA") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESB
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SAA") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESC
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SAB") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESD
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SB") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESE
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SBA") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESF
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SBB") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESG
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SBD") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESH
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SBE") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESI
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SBF") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESJ
                                ElseIf (mTRABAJADOR.TipoTrabajador.Trim = "SBG") And mPERIODO.IsMesFin Then
                                    Despensa = SNMensual * PorcSalarionDESK
                                End If
                                ' CE gets no vouchers.
                                If mTRABAJADOR.TipoTrabajador.Trim = "CE" Then
                                    Despensa = 0
                                End If

                                If (Not mTRABAJADOR.TipoTrabajador.Trim = "SA") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SAA") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SAB") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SB") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SBA") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SBB") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SBD") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SBE") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SBF") And
                                 (Not mTRABAJADOR.TipoTrabajador.Trim = "SBG") And
                                  (Not mTRABAJADOR.TipoTrabajador.Trim = "CE") Then

                                    ' Types outside the lists get wage * days * ValesDespensaCp.
                                    ' ValesDespensaCp is loaded only here, so for the listed types
                                    ' it stays 0 and the concept 05 share below is also 0.
                                    ValesDespensaCp = gPARAMS02.ValesDespensaCp
                                    Despensa = mTRABAJADOR.SueldoDiario * (DiasDespensa) * ValesDespensaCp

                                End If

                            End If

                            'Deduccion anticipo de despensa
                            If Despensa > TopeDespensa Then Despensa = TopeDespensa

                            ' After capping at TopeDespensa, a share tied to concept 05 is added:
                            ' 05's Total times ValesDespensaCp or, when that exceeds the cap, the
                            ' cap per voucher day times 05's Total expressed in days of wage.
                            ' Example: 05 at 4000, wage 400, 15 voucher days and cap 3153 give
                            ' 3153 / 15 * 10 = 2102.
                            If .Item("05").Total >= 0 Then
                                descuentos = .Item("05").Total * ValesDespensaCp
                                If descuentos > TopeDespensa Then descuentos = (TopeDespensa / DiasDespensa) * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                            End If
                            Despensa += descuentos

                            .Item("45").Total = Despensa

                            Dim mFechaBusqueda As Date
                            Dim mDiasPago As Integer

                            ' First day of the termination month, built as day/month/year text and
                            ' converted with the current culture.
                            mFechaBusqueda = "1" & "/" & mTRABAJADOR.FechaBaja.Month & "/" & mTRABAJADOR.FechaBaja.Year

                            ' Days paid are the termination day of the month when hired before
                            ' that month, otherwise the days from hire to termination, both included.
                            ' Example: left on the 20th gives 20, and hired on the 5th gives 16.
                            If mTRABAJADOR.FechaIngreso < mFechaBusqueda Then
                                mDiasPago = mTRABAJADOR.FechaBaja.Day
                            Else
                                mDiasPago = mTRABAJADOR.FechaBaja.Day - mTRABAJADOR.FechaIngreso.Day + 1
                            End If

                            ' Pro-rated over 30 days, then rounded: a fraction above 0.5 rounds
                            ' up, and exactly 0.5 or less rounds down. Example: 2400 over 20 days
                            ' gives 1600; 1234.6 becomes 1235 and 1234.5 becomes 1234.
                            Despensa = .Item("45").Total / 30 * mDiasPago
                            If Despensa - Decimal.Truncate(Despensa) > 0.5 Then
                                Despensa = Decimal.Truncate(Despensa) + 1
                            Else
                                Despensa = Decimal.Truncate(Despensa)
                            End If
                            .Item("45").Total = Despensa
                            ' 68 receives the same rounded amount; d_68_VALES_DESPENSA_ later
                            ' copies 45 into 68 again when 68 is not captured.
                            .Item("68").Total = Despensa


                            'Base exenta por salario minimo del concepto Despensa 
                            TopeDespensa = SNMensual * DiasDespensa
                            Dim Exento As Double
                            ' The exempt part is the lesser of the amount and the
                            ' GetSalarioMinimo_ value times DVIG plus DIAS days. Example: 200 * 15
                            ' = 3000 against 1600 makes all 1600 exempt.
                            Exento = IIf(.Item("45").Total <= TopeDespensa, .Item("45").Total, TopeDespensa)
                            .Item("EX49").Total = Exento
                            'SE SUMA PERCEPCIONES Y EXENTOS 
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)

                            .Item("45").Exento = Exento
                            .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                        Else
                            ' No days in DVIG or no days worked clears both 45 and 68.
                            .Item("45").Total = 0
                            .Item("68").Total = 0
                        End If 'Fin si calcula de forma automatica

                    End With ' conceptos
                End With ' trabajador
            End With ' periodo

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Income tax 51. A captured 51 takes the first nonzero Cap, and IMP1 and CRED take their Cap1
    ''' when captured. Otherwise the base PGR1, plus this month's earlier PGR1 unless this is the
    ''' month's first period, is looked up in the tax table; the tax less IMP1 already accumulated
    ''' this month becomes IMP1, and 51 is IMP1 less CRED when positive. A negative IMP1 is moved to
    ''' concept 800. PGR1 must already be complete from the perception routines.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                 ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            '*********
            Dim mPeriodo_ As CLS_PERIODO
            Dim mConceptosANUALES_ As CLS_COLLECTION_CONCEPTOS

            Dim LimInf, cuotaFija, porcentaje, Existente As Double


            mPeriodo_ = mPERIODO
            mConceptosANUALES_ = mANUALES

            'Calcula el impuesto anualizando la tarifa desde nuestra base de datos 

            With mCONCEPTOS.Item("51")

                '---------------------- CAPTURA O CAP1 PRINCIPALMENTE, NO RECALCULARLO
                If .Capturado Then

                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else

                        .Total = 0

                    End If

                    ' With a captured 51, IMP1 and CRED change only when they are captured
                    ' themselves; otherwise they keep earlier values.
                    If mCONCEPTOS.Item("IMP1").Capturado Then mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                    If mCONCEPTOS.Item("CRED").Capturado Then mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1

                Else 'no capturado

                    Dim Concepto_PGR1 As Double
                    Dim DviaTrabajo As Double
                    ' Days used to scale a captured PGR1: DVIG + DIAS + DPEND.
                    DviaTrabajo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIAS").Total + mCONCEPTOS.Item("DPEND").Total

                    ' Inside this inner block a leading dot refers to the collection, not to
                    ' concept 51 from the outer block.
                    With mCONCEPTOS
                        If mPeriodo_.IsMesInicio Then
                            Concepto_PGR1 = .Item("PGR1").Total
                        Else
                            ' Outside the month's first period, PGR1 already accumulated this
                            ' month is added, so the table sees the whole month's base.
                            Concepto_PGR1 = .Item("PGR1").Total + mConceptosANUALES_.Item("PGR1").AcumuladoMensual
                        End If

                        ' All tax concepts are cleared first, so a zero base leaves 51, 51A, IMP1
                        ' and CRED at zero and 800 untouched.
                        .Item("IMP1").Total = 0

                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                        If Concepto_PGR1 <> 0 Then

                            If .Item("PGR1").Capturado Then
                                If .Item("PGR1").Cap1 <> 0 Then
                                    ' A captured PGR1 replaces the base with a 30.4166-day
                                    ' equivalent of the captured amount over the days in
                                    ' DviaTrabajo; captured with Cap1 zero, the base becomes zero.
                                    ' Example: 6000 over 15 days gives 400 * 30.4166 = 12166.64.
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    Concepto_PGR1 = (.Item("PGR1").Total / DviaTrabajo) * 30.4166
                                Else
                                    .Item("PGR1").Total = 0
                                    Concepto_PGR1 = (.Item("PGR1").Total / DviaTrabajo) * 30.4166
                                End If
                            End If

                            'PRIMERO BUSCAMOS EL RANGO CORRESPONDIENTE EN LAS TABLAS DE IMPUESTOS EN BASE A LOS PERCEPCIONES 
                            With CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Concepto_PGR1)
                                LimInf = .LimiteInferior
                                cuotaFija = .CuotaFija
                                porcentaje = .Excedente / 100
                                ' Tax = (base - lower limit) * excess rate + fixed fee. Example:
                                ' base 12166.64, limit 10000, 20 percent and fee 800 give 433.33 +
                                ' 800 = 1233.33.
                                Existente = (Concepto_PGR1 - LimInf) * porcentaje + cuotaFija
                            End With


                            If .Item("IMP1").Capturado Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf mPeriodo_.IsMesInicio Then
                                .Item("IMP1").Total = Existente
                            Else
                                ' Tax already withheld earlier in the month is subtracted, so IMP1
                                ' can come out negative.
                                .Item("IMP1").Total = Existente - mConceptosANUALES_.Item("IMP1").AcumuladoMensual
                            End If

                            ' CRED stays zero unless captured.
                            If .Item("CRED").Capturado Then .Item("CRED").Total = .Item("CRED").Cap1


                            Dim ProcesoA As Double
                            ProcesoA = .Item("IMP1").Total - .Item("CRED").Total

                            ' Only a positive difference becomes tax 51; this branch only ever
                            ' sets 51A to zero.
                            If ProcesoA > 0 Then
                                .Item("51").Total = ProcesoA
                                .Item("51A").Total = 0
                            Else
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If

                            If .Item("IMP1").Total < 0 Then
                                ' A negative IMP1 is stored as a positive amount in 800 and clears
                                ' 51. Example: IMP1 of -150 puts 150 in 800.
                                .Item("800").Total = .Item("IMP1").Total * -1
                                .Item("51").Total = 0
                                .Item("51A").Total = 0
                            End If

                        End If

                    End With

                End If


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm_fin.d_51_ISPT_ : " & ex.Message)
        End Try

    End Function


    '************ Casi igual a la funcion original 
    Public Overrides Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Union dues 53: captured Caps in priority order; otherwise SB pays the flat parameter, SA
        ' pays 10 per DVIG day, and SC pays the flat parameter pro-rated over 30 days. Other types
        ' keep 53's earlier Total. Exento and Gravado are zeroed on every path.
        Try

            With mCONCEPTOS.Item("53")
                If .Capturado Then
                    '---------------------- CAPTURA O CAP1 PRINCIPALMENTE, NO RECALCULARLO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        .Total = gPARAMS02.CuotaSindicalMonto
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                        ' Example: 12 DVIG days give 120.
                        .Total = mCONCEPTOS.Item("DVIG").Total * 10
                    ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SC" Then
                        .Total = gPARAMS02.CuotaSindicalMonto
                        ' Example: a parameter of 300 and 15 DVIG days give 300 / 30 * 15 = 150.
                        .Total = (.Total / 30) * mCONCEPTOS.Item("DVIG").Total
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_ : " & ex.Message)
        End Try

    End Function


    Public Overrides Function d_53A_INSCRIPCION_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
        ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
        ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            ' Union registration 53A is only ever a captured value, from the first nonzero Cap,
            ' and otherwise zero; it is never split into exempt or taxable parts.
            With mCONCEPTOS.Item("53A")
                If .Capturado Then
                    '---------------------- CAPTURA O CAP1 PRINCIPALMENTE, NO RECALCULARLO
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = 0
                End If
                .Exento = 0
                .Gravado = 0
            End With


        Catch ex As Exception
            MessageBox.Show("d_53A_INSCRIPCION_SINDICAL_ : " & ex.Message)
        End Try

    End Function

    Public Overrides Function d_68_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Try

            With mCONCEPTOS
                ' Deduction 68: a captured nonzero Cap1 overrides both 68 and perception 45; a
                ' captured 68 with Cap1 zero leaves both as they were; otherwise 68 mirrors 45.
                ' This runs in the deduction phase, after EX49, PGR1 and tax were already computed
                ' from 45, and does not recompute them.
                If .Item("68").Capturado Then
                    If .Item("68").Cap1 <> 0 Then
                        .Item("68").Total = .Item("68").Cap1
                        .Item("45").Total = .Item("68").Cap1
                    End If
                Else
                    .Item("68").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    '-------------------------------------------------------------------------
    Public Overrides Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim mTrabajador_ As CLS_TRABAJADORc

        Try

            mTrabajador_ = mTRABAJADOR

            With mCONCEPTOS
                ' DVIG is Cap1 when Cap1 is nonzero or the concept is captured, even if that Cap1
                ' is zero. Otherwise it is days worked less DIAS, which c_DIAS_DIAS_VACACIONES_
                ' fills earlier in the run. Example: 15 days worked and 3 in DIAS give 12.
                If (.Item("DVIG").Cap1 <> 0) Or (.Item("DVIG").Capturado = True) Then
                    .Item("DVIG").Total = .Item("DVIG").Cap1
                Else
                    .Item("DVIG").Total = mTrabajador_.DiasTrabajados - .Item("DIAS").Total
                End If
            End With

        Catch ex As Exception
            ' mTrabajador_ is assigned as the first step inside Try, so the handler can show the
            ' worker key.
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTrabajador_.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    '-------------------------------------------------------------------------------
    '--------------- funciones para calculo de finiquito -------------------
    '-------------------------------------------------------------------------------

    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Obtiene los montos exentos en los casos o conceptos de FINIQUITO para el EX32 (indemnizacion)
        Try
            ' Delegates the indemnity exemption to the shared module routine with the same three
            ' arguments.
            MOD_FUNCIONES.EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Anniversary of the hire date relative to today: this year's if it is already past, otherwise
    ''' last year's. Here dia holds the month and mes the day, and the text is built as
    ''' day/month/year and converted with the current culture. A 29 February hire date becomes 28
    ''' February in a non-leap year. Example: hire 10 March and today 1 June give this year's 10
    ''' March; today 1 February gives last year's.
    ''' </summary>
    Private Function fnUltimoAniversario(ByVal FechaIngreso As Date) As Date
        Dim dia As Integer = FechaIngreso.Month
        Dim mes As Integer = FechaIngreso.Day
        Dim fechaval As String
        If dia = 2 And mes = 29 Then
            If DateTime.IsLeapYear(Date.Now.Year) = False Then
                fechaval = mes - 1 & "/" & dia & "/" & Date.Now.Year.ToString
            Else
                fechaval = mes & "/" & dia & "/" & Date.Now.Year.ToString
            End If
        Else
            fechaval = mes & "/" & dia & "/" & Date.Now.Year.ToString
        End If

        Dim fechaAux As Date = Convert.ToDateTime(fechaval)
        ' DateDiff in days is positive only when the anniversary is an earlier date than today, so
        ' an anniversary falling today gives 0 and therefore last year's date.
        If DateDiff(DateInterval.Day, fechaAux, Date.Now) > 0 Then
            Return fechaAux
        Else
            If dia = 2 And mes = 29 Then
                If DateTime.IsLeapYear(Date.Now.Year - 1) = False Then
                    fechaval = mes - 1 & "/" & dia & "/" & Date.Now.Year - 1
                Else
                    fechaval = mes & "/" & dia & "/" & Date.Now.Year - 1
                End If
            Else
                fechaval = mes & "/" & dia & "/" & Date.Now.Year - 1
            End If
            Return Convert.ToDateTime(fechaval)
        End If
    End Function
    ''' <summary>
    ''' Runs the stored procedure for the worker key and returns the first column of the first row
    ''' as a Double. No rows gives Nothing, which CDbl turns into 0; a DBNull value makes CDbl
    ''' throw, which is reported here, and the function then returns no value. The connection is
    ''' closed in Finally on every path.
    ''' </summary>
    Private Function GetSaldoVacacionesDesdeKardex_(ByVal CLAVE_TRABAJADOR As String)
        Dim conn As New SqlConnection(gCONFIG.CONN_STRING_SIST)
        Dim sqlCmd As New SqlCommand("sp_FIN_GetSaldoVacacionesDesdeKardex_", conn)
        Try
            conn.Open()
            ' CommandTimeout is measured in seconds.
            sqlCmd.CommandTimeout = 30000
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.Parameters.Add("@CLAVE_TRABAJADOR", CLAVE_TRABAJADOR)

            Return CDbl(sqlCmd.ExecuteScalar)
        Catch ex As Exception
            MessageBox.Show("GetSaldoVacacionesDesdeKardex_ : " & ex.Message)
        Finally
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Runs one settlement calculation end to end on the shared concept collection; the order
    ''' matters because each routine reads totals that earlier ones wrote.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                     ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO,
                     ByVal LiqPrestamos As Boolean)

        Try

            ' Nota:Favor de anotar las rectificaciones y la fecha de anotacion del codigo 

            c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' DVIG subtracts DIAS, so c_DIAS_DIAS_VACACIONES_ on the line above must run first;
            ' the day concepts then feed the premiums, vouchers and tax below.
            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04A_CLAUSULA_26_CC_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_07_PREST_ACUERDO_ART5_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Resolves to this class's override, which adds taxable overtime to PGR1 before the
            ' other perceptions.
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation pay 20A must precede the premium on the next line, which takes a percentage
            ' of it.
            p_20A_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIO_PRODUCCION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Resolves to this class's overload taking the settlement and annual collections; its
            ' taxable part goes to PGR2.
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '******************************************
            '-----------------------------------------------------------
            '---------------------------------------------------------------------------
            ' CONCEPTO DE INDEMNIZACION 
            p_32_INDEMNIZACION_90DIAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' 32, 32A and 33 set only their totals here; their exempt and taxable split is made
            ' later by c_EX32_EXENTOS_INDEMINZACION_.
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '************************************************
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)

            '************************************
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Last perception of the run; the totals that follow need all perceptions in place.
            p_48_COMPENSACION_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            '****************************************************************
            '****************************************************************

            'antes de aplicar los saldos se realizan los totales 
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' EX32 is computed from the three indemnity totals before EXEN and PGR1 are summed.
            c_EX32_EXENTOS_INDEMINZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)



            '************************************************************************************************************************************************
            'DEDUCCIONES
            '************************************************************************************************************************************************
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax uses the completed PGR1, after fnAplicaSaldoSyDeducciones has applied balances
            ' and deductions.
            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_53A_INSCRIPCION_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_54_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            '*********************************************************************
            'descontar el ahorro antes (sino calcularia el infon desde el sueldo bruto)
            d_60_PRESTAMO_PERSONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_61_OTRAS_RETENCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_62_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_65_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' Runs after p_45_VALES_DESPENSA_, so that 68 can mirror the final 45.
            d_68_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            '********************************************************************
            'DEDUCCIONES VARIAS
            '*********************************************************************

            d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_70_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_70A_DEDUCCIONES_VARIAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            d_72_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            '*******************************************************

            ''CALCULAR LOS TOTALES

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Totals are recomputed after all deductions: perceptions, deductions, then the
            ' payment amounts.
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '-----------------------------------------

        Catch ex As Exception
            MessageBox.Show("CLS_HYATTrm_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
