' Computes payroll earning concepts for one worker and period, writing Total, Exento and Gravado
' into items of the passed CLS_COLLECTION_CONCEPTOS, keyed by concept codes such as "05", "06",
' "10", "11", "15", "17", "18" and "10C". p_10_HORAS_EXTRAS_ first merges time-extra rows by week.
' It then calls private helpers for each week; they return Double arrays (index 0 total, 1 exempt,
' 2 taxed, 3 running exempt). One weekly exempt allowance is spent across concepts 10, 17, 18 and
' 10C in that order. Limits come from gPARAMS02 (UMA_Diario or SalarioMinimoDf). Each method
' catches its own exceptions and shows them in a MessageBox instead of rethrowing.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.MODULO_ENCRIPT
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports LORVAVEX.data
Imports LORVAVEX.data.DDBB

Imports MINETRA.Solution
Imports MINETRA.CLS_LOGUEO
Imports MINETRA.ModActualizaNomina
Imports ESPIRIT.CLS_IMSS_INFONAVIT
Imports ESPIRIT.CLS_CONCEPTO


Partial Public Class CLS_DISENOS : Implements I_FORMULARIO

#Region "Percepciones"

    ''' <summary>
    ''' Works out pending days (DPEND) and their pay (05) by one of three paths: captured DPEND
    ''' days, a captured 05 amount, or days derived from the worker's last movement. The parameters
    ''' mANUALES, mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Public Function p_05_DiasPendientes(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS


                ' Both totals start at zero, so any path that assigns nothing leaves 05 at 0
                ' before Exento and Gravado are set at the end.
                .Item("DPEND").Total = 0
                .Item("05").Total = 0

                'Siempre que existan dias pendientes los pagos tiene que ser sobre el sueldo diario sin importar el tipo jornada y quincenal o semanal

                If .Item("DPEND").Capturado Then

                    ' A captured DPEND whose Cap1 is 0 leaves both totals at 0.
                    If .Item("DPEND").Cap1 <> 0 Then

                        ' Captured days are scaled by 1.1666, and the scaled figure becomes both
                        ' the DPEND total and the day count kept in 05.Cap1. For example, Cap1 6
                        ' gives 6.9996 days, and with SueldoDiario 300 the 05 total is about
                        ' 2099.88.
                        .Item("DPEND").Total = .Item("DPEND").Cap1 * 1.1666

                        .Item("05").Cap1 = .Item("DPEND").Total

                        If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                        End If


                    End If

                Else
                    ' Without captured days, a captured 05 Cap1 is taken as a ready money amount
                    ' rather than as days; a Cap1 of 0 leaves 05 at 0.
                    If .Item("05").Capturado Then
                        If .Item("05").Cap1 <> 0 Then
                            .Item("05").Total = .Item("05").Cap1
                        End If
                    Else
                        'OBTENCION AUTOMATICA DE LOS DÌAS PENDIENTES.
                        If mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                           AndAlso (mTRABAJADOR.FechaUltimoMov >=
                     mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt) Then

                            ' The automatic path runs only when the worker had no perceptions in
                            ' the previous period and the last movement, coded "A" or "R", falls
                            ' inside that period. The day count is the calendar-day gap from that
                            ' movement date to the current period start, so a movement 10 days
                            ' before FechaInicial gives 10.
                            .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                            ' A movement dated after the period start would give a negative count,
                            ' so the count is clamped to 0.
                            If .Item("DPEND").Total < 0 Then
                                .Item("DPEND").Total = 0
                            End If
                            .Item("05").Cap1 = .Item("DPEND").Total

                            'Siempre que existan dias pendientes los pagos tiene que ser sobre el sueldo diario sin importar el tipo jornada y quincenal o semanal
                            If Mid$(mPERIODO.Categoria, 1, 1) = "S" Then
                                ' Only a Categoria starting with "S" applies the 1.1666 factor
                                ' here: 10 days at SueldoDiario 300 give 3499.8, while any other
                                ' category gives 3000.
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario * 1.1666
                            Else
                                .Item("05").Total = (.Item("DPEND").Total * mTRABAJADOR.SueldoDiario)
                            End If
                        End If

                    End If

                End If
                ' Pending-day pay is treated as fully taxed.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With


        Catch ex As Exception
            ' On error the message is shown and the method ends without rethrowing, leaving
            ' whatever totals were already written.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 06 as a fully exempt amount; parameters other than mCONCEPTOS are not read.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try


            With mCONCEPTOS

                ' When 06 is not captured, its existing Total is kept as it is, so the value comes
                ' from whatever set it before this call.
                If .Item("06").Capturado Then
                    .Item("06").Total = .Item("06").Cap1
                End If
                ' The whole amount goes to Exento with Gravado 0, whichever path supplied the
                ' Total.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function


#End Region

#Region "Calculos_Sueldo_QuincSem"

    ''' <summary>
    ''' Turns the period's time-extra rows into overtime (10, 11, 10C), holiday (17) and rest-day
    ''' (18) pay. Each is split into exempt and taxed parts against a weekly allowance, and the
    ''' exempt subtotals are added into EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                                   mPERIODO As CLS_PERIODO,
                                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' Nothing is reset when the collection is missing, so earlier values in the concepts stay
        ' untouched.
        If mCONCEPTOSHrs Is Nothing Then Exit Function

        Try


            With mPERIODO
                Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA

                With mCONCEPTOS

                    ' Only these three totals are zeroed. The totals of 17, 18, 10C, EX17 and
                    ' EX18, the Cap1 fields of 10, 11, 17, 18 and 10C, and the Exento fields of
                    ' 10, 17, 18 and 10C are all added onto whatever they already hold.
                    .Item("10").Total = 0
                    .Item("EX10").Total = 0
                    .Item("11").Total = 0


                    Dim mExtras As CLS_TIEMPoEXTRA
                    Dim mHoras As CLS_TIEMPoEXTRA_COLLECTION
                    Dim MontoExtras() As Double
                    Dim MontoTriples() As Double
                    Dim MontoFestivo() As Double
                    Dim MontoDescanso() As Double
                    Dim MontoHrsFijas() As Double
                    Dim mSem_Ant As Integer
                    ' AcumEx carries the exempt amount already used within the current week into
                    ' each helper call, so the helpers can cap against it.
                    Dim AcumEx As Double = 0  'Acumulador: de numero de horas extras para los exentos
                    Dim Acumulado As Double


                    mHoras = New CLS_TIEMPoEXTRA_COLLECTION
                    ' nSemana counts input rows, not distinct weeks, and is later passed to the
                    ' helpers as their nExentos argument.
                    Dim nSemana As Integer = 0 'contador de la Semana

                    ' The first pass merges consecutive rows with the same Semana into one
                    ' CLS_TIEMPoEXTRA per week, keyed by the week number as text. Only consecutive
                    ' rows merge: a week that comes back after another week starts a second entry
                    ' with the same key.
                    For Each mExtras In mCONCEPTOSHrs
                        nSemana += 1
                        '''''''''''''''''''HORAS EXTRAS POR SEMANAS''''''''''''''''

                        If mExtras.Semana <> mSem_Ant Then
                            ' mSem_Ant starts at 0, so the first row is expected to have a Semana
                            ' other than 0; otherwise the Else branch would look up a week not yet
                            ' added to mHoras.
                            mTIEMPoEXTRA = New CLS_TIEMPoEXTRA
                            mTIEMPoEXTRA.ClaveConcepto = mExtras.Semana.ToString()
                        Else
                            mTIEMPoEXTRA = mHoras(mExtras.Semana.ToString())
                        End If

                        mTIEMPoEXTRA.DescansoActuales += mExtras.DescansoActuales
                        mTIEMPoEXTRA.DescansoAnteriores += mExtras.DescansoAnteriores
                        mTIEMPoEXTRA.DescansoTotal += mExtras.DescansoTotal

                        mTIEMPoEXTRA.FestivoActual += mExtras.FestivoActual
                        mTIEMPoEXTRA.FestivoAnteriores += mExtras.FestivoAnteriores
                        mTIEMPoEXTRA.FestivoTotal += mExtras.FestivoTotal

                        mTIEMPoEXTRA.HorasExtraActuales += mExtras.HorasExtraActuales
                        mTIEMPoEXTRA.HorasExtraAnteriores += mExtras.HorasExtraAnteriores
                        mTIEMPoEXTRA.HorasExtraTotales += mExtras.HorasExtraTotales
                        mTIEMPoEXTRA.HorasExtra_fijas += mExtras.HorasExtra_fijas
                        ' A week counts as truncated if any of its rows is truncated.
                        mTIEMPoEXTRA.IsSemanaTrunca = mTIEMPoEXTRA.IsSemanaTrunca Or mExtras.IsSemanaTrunca

                        mTIEMPoEXTRA.ClavePeriodo = mExtras.ClavePeriodo
                        mTIEMPoEXTRA.Semana = mExtras.Semana

                        ' The new week object is added only once, on its first row; later rows of
                        ' the same week update it through the reference fetched from mHoras.
                        If mExtras.Semana <> mSem_Ant Then mHoras.Add(mTIEMPoEXTRA)
                        mSem_Ant = mExtras.Semana
                    Next

                    ' Reset so that the second pass starts with no previous week.
                    mSem_Ant = 0   'para la siguiente seccion

                    Dim ExentoHrsExtras As Double
                    Dim TopeHrsExtras As Integer
                    Dim TopeDobles As Integer
                    ' Concept 10's Exento_UMA flag picks the daily base for the allowance:
                    ' UMA_Diario when set, otherwise SalarioMinimoDf.
                    Dim UMA_Dias As Double = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    For Each mExtras In mHoras
                        '''''''''''''''''''HORAS EXTRAS POR SEMANAS''''''''''''''''

                        TopeHrsExtras = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                        ' The weekly allowance is the base times 10 when Categoria starts with "Q"
                        ' and times 5 otherwise, so a base of 100 gives 1000 or 500. It is rebuilt
                        ' for each week and shrinks as concepts 10, 17, 18 and 10C consume it.
                        ExentoHrsExtras = UMA_Dias * TopeHrsExtras

                        ' mSem_Ant is updated only for non-truncated weeks, so AcumEx resets
                        ' whenever this week differs from the last week that was paid.
                        If mExtras.Semana <> mSem_Ant Then AcumEx = 0

                        Acumulado = nSemana

                        ' Cap on double-rate hours: 18 for "Q" categories, 9 otherwise.
                        TopeDobles = IIf(Mid$(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)

                        ' Hours up to the cap are double and the rest are triple, using only
                        ' HorasExtraActuales. With cap 18 and 20 hours, 18 are double and 2
                        ' triple; with cap 9 and 7 hours, 7 are double and none triple.
                        mExtras.HorasExtraDobles += IIf(mExtras.HorasExtraActuales >= TopeDobles,
                     TopeDobles, mExtras.HorasExtraActuales)
                        'horas extras triples = IIf(numero de horas extras de la semana > = a la quincena 18 : 9,numero de horas extras de la semana - 18 , 0)
                        mExtras.HorasExtraTriples += IIf(mExtras.HorasExtraActuales >= TopeDobles,
                                    mExtras.HorasExtraActuales - TopeDobles, 0)

                        ' Truncated weeks produce no pay or exemption in any concept, although
                        ' their double and triple hour counts were still added above.
                        If mExtras.IsSemanaTrunca = False Then
                            'HORAS EXTRAS
                            MontoExtras = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR,
                                               mPERIODO,
                                               mExtras.HorasExtraDobles,
                                               0,
                                               Acumulado,
                                               AcumEx,
                                               .Item("10").Exento_UMA)

                            .Item("10").Cap1 += mExtras.HorasExtraDobles
                            ' Only indexes 0, 1 and 3 of the helper result are read here. Gravado
                            ' is always recomputed as Total minus Exento, so index 2 is not used.
                            .Item("10").Total += MontoExtras(0)
                            AcumEx += MontoExtras(3)

                            Dim ExentoAux As Double = MontoExtras(1)

                            ' If the helper's exempt part reaches the remaining allowance, only
                            ' the allowance is booked and it is used up. Otherwise the helper's
                            ' exempt part is booked and subtracted, so an allowance of 1000 with
                            ' an exempt part of 150 leaves 850 for the next concept.
                            If ExentoAux >= ExentoHrsExtras Then

                                ' Exempt overtime is recorded both in EX10, which feeds EXEN, and
                                ' in concept 10 itself.
                                .Item("EX10").Total += ExentoHrsExtras
                                .Item("10").Exento += ExentoHrsExtras
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                ExentoHrsExtras = 0 'para el sigte concepto

                            Else

                                .Item("EX10").Total += MontoExtras(1)
                                .Item("10").Exento += MontoExtras(1)
                                .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                                ExentoHrsExtras -= MontoExtras(1)
                                ExentoHrsExtras = IIf(ExentoHrsExtras <= 0, 0, ExentoHrsExtras)
                            End If

                            'HORAS EXTRAS triples
                            MontoTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mExtras.HorasExtraTriples)

                            ' Triple hours are fully taxed, so concept 11 gets no exemption and
                            ' does not touch the allowance.
                            .Item("11").Cap1 += mExtras.HorasExtraTriples
                            .Item("11").Total += MontoTriples(0)
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                            'DIAS FESTIVOS
                            MontoFestivo = SUB_FESTIVO_(mTRABAJADOR,
                                               mPERIODO,
                                               mExtras.FestivoActual,
                                               0,
                                               Acumulado,
                                               AcumEx,
                                               .Item("17").Exento_UMA)

                            ' Holiday pay uses concept 17's own Exento_UMA flag inside the helper,
                            ' while the allowance it is checked against was built from concept
                            ' 10's flag.
                            .Item("17").Cap1 += mExtras.FestivoActual
                            .Item("17").Total += MontoFestivo(0)
                            AcumEx += MontoFestivo(3)

                            ExentoAux = MontoFestivo(1)

                            ' When the allowance is already 0, a nonzero holiday total only has
                            ' its Gravado refreshed, with no extra exemption. When the helper
                            ' returns 0 exempt while allowance remains, nothing is booked for 17.
                            If ExentoAux >= ExentoHrsExtras Then
                                If ExentoHrsExtras > 0 Then
                                    .Item("EX17").Total += ExentoHrsExtras
                                    .Item("17").Exento += ExentoHrsExtras
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    ExentoHrsExtras = 0 'para el sigte concepto
                                ElseIf .Item("17").Total <> 0 Then
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    ExentoHrsExtras = 0 'para el sigte concepto
                                End If
                            Else
                                If ExentoAux <> 0 Then
                                    .Item("EX17").Total += (ExentoAux)
                                    .Item("17").Exento += (ExentoAux)
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    ExentoHrsExtras -= ExentoAux
                                    ExentoHrsExtras = IIf(ExentoHrsExtras <= 0, 0, ExentoHrsExtras)
                                ElseIf .Item("17").Total <> 0 And ExentoAux > 0 Then 'si tiene gravado o si se dieron dias festivos con exento agotado
                                    .Item("EX17").Total += 0
                                    .Item("17").Exento += 0
                                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                                    ExentoHrsExtras = 0 'para el sigte concepto
                                End If

                            End If

                            'DIAS DE DESCANSO
                            MontoDescanso = SUB_DESCANSO_(mTRABAJADOR,
                                               mPERIODO,
                                               mExtras.DescansoActuales,
                                               0,
                                               Acumulado,
                                               AcumEx,
                                               .Item("18").Exento_UMA)

                            ' Rest-day pay follows the overtime split: book the allowance if the
                            ' exempt part reaches it, otherwise book the exempt part and reduce
                            ' the allowance.
                            .Item("18").Cap1 += mExtras.DescansoActuales
                            .Item("18").Total += MontoDescanso(0)
                            AcumEx += MontoDescanso(3)

                            ExentoAux = MontoDescanso(1)

                            If ExentoAux >= ExentoHrsExtras Then

                                .Item("EX18").Total += ExentoHrsExtras
                                .Item("18").Exento += ExentoHrsExtras
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                ExentoHrsExtras = 0 'para el sigte concepto

                            Else

                                .Item("EX18").Total += MontoDescanso(1)
                                .Item("18").Exento += MontoDescanso(1)
                                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                                ExentoHrsExtras -= MontoDescanso(1)
                                ExentoHrsExtras = IIf(ExentoHrsExtras <= 0, 0, ExentoHrsExtras)

                            End If

                            'Horas extras FIJAS
                            MontoHrsFijas = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR,
                                                 mPERIODO,
                                                 mExtras.HorasExtra_fijas,
                                                 0,
                                                 Acumulado,
                                                 AcumEx,
                                                 .Item("10C").Exento_UMA)

                            ' Fixed overtime is booked into 10C, but its exempt part is added to
                            ' EX10 rather than to a separate subtotal.
                            .Item("10C").Cap1 += mExtras.HorasExtra_fijas
                            .Item("10C").Total += MontoHrsFijas(0)
                            AcumEx += MontoHrsFijas(1)

                            ExentoAux = MontoHrsFijas(1)

                            ' Exemption is booked only while allowance remains; once the allowance
                            ' is 0, a nonzero 10C total only has its Gravado refreshed.
                            If ExentoAux >= ExentoHrsExtras And ExentoHrsExtras > 0 Then

                                .Item("EX10").Total += ExentoHrsExtras
                                .Item("10C").Exento += ExentoHrsExtras
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                ExentoHrsExtras = 0 'para el sigte concepto

                            ElseIf ExentoAux > 0 And ExentoHrsExtras > 0 And ExentoAux < ExentoHrsExtras Then

                                .Item("EX10").Total += MontoHrsFijas(1)
                                .Item("10C").Exento += MontoHrsFijas(1)
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                ExentoHrsExtras -= MontoDescanso(1)
                                ExentoHrsExtras = IIf(ExentoHrsExtras <= 0, 0, ExentoHrsExtras)

                            ElseIf .Item("10C").Total <> 0 And ExentoAux >= 0 Then 'si tiene gravado o si se dieron dias festivos con exento agotado
                                .Item("EX10").Total += 0
                                .Item("10C").Exento += 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                                ExentoHrsExtras = 0 'para el sigte concepto

                            End If

                            ' Records the last paid week so the next entry can tell whether AcumEx
                            ' must restart.
                            mSem_Ant = mExtras.Semana
                        End If

                    Next

                    'SE SUMAN DE GOLPE TODAS LAS EXENCIONES POR U/Y QUEDEN REGISTRADOS SUBTOTALES 
                    .Item("EXEN").Total += .Item("EX10").Total
                    ' EXEN is added to, not replaced, so it keeps any exemption already placed
                    ' there.
                    .Item("EXEN").Total += .Item("EX17").Total
                    .Item("EXEN").Total += .Item("EX18").Total

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double-rate overtime hours and splits the amount into exempt and taxed parts;
    ''' MontoAnterior and nExentos are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           Horas As Double,
                                           MontoAnterior As Double,
                                           nExentos As Integer,
                                           AcumEx As Double,
                                           ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim Diario As Double
                    Dim Totales(4) As Double

                    If Horas > 0 Then

                        Dim UMA_Dias As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        Dim TopeHoras As Double = IIf(Mid$(.Categoria, 1, 1) = "Q", 10, 5)

                        ' The cap Diario is the daily base times 10 for "Q" categories or times 5
                        ' otherwise, for example 100 × 5 = 500.
                        Diario = UMA_Dias * TopeHoras

                        ' Pay is SueldoDiario / 8 × 2 per hour, so SueldoDiario 400 and 3 hours
                        ' give 50 × 2 × 3 = 300.
                        Totales(0) = ((mTRABAJADOR.SueldoDiario / 8) * 2) * CDbl(Horas)


                        ' A worker earning at most SalarioMinimoDf gets the whole amount exempt.
                        ' Otherwise half is exempt up to Diario and the rest is taxed: with Diario
                        ' 500, a total of 300 gives 150 exempt, and a total of 1200 gives 500
                        ' exempt and 700 taxed.
                        If mTRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then 'SI gana <= sm p_05l todo es exento


                            Totales(1) = Totales(0)
                            Totales(3) = Totales(0)

                        ElseIf (Totales(0) / 2) <= Diario Then 'not EXEMPT

                            Totales(1) = (Totales(0) / 2)
                            Totales(2) = (Totales(0) / 2)
                            Totales(3) = Totales(0) / 2

                        Else

                            Totales(1) = Diario
                            Totales(2) = Totales(0) - Diario
                            Totales(3) = Diario
                        End If

                        ' The exemption is then cut so that AcumEx plus it reaches no more than
                        ' Diario. With AcumEx 400, Diario 500 and an exempt part of 150, the
                        ' exempt part becomes 100 and index 3 becomes Diario.
                        If (AcumEx + Totales(3)) > Diario Then
                            Totales(1) = Diario - AcumEx
                            If Totales(1) < 0 Then
                                Totales(1) = 0
                            End If
                            Totales(3) = Diario
                        Else

                            ' Otherwise index 3 returns the running exempt total: AcumEx plus this
                            ' call's exempt part.
                            Totales(3) = AcumEx + Totales(3)

                        End If

                    End If
                    ' With Horas at 0 or less, every element stays 0.
                    Return Totales
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices triple-rate hours at SueldoDiario / 8 × 3 per hour, all of it taxed: index 0 and
    ''' index 2 hold the amount and index 1 stays 0. For example, SueldoDiario 400 and 2 hours give
    ''' 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, Horas As Double) As Double()
        Try
            Dim Totales(3) As Double

            With mTRABAJADOR
                If Horas > 0 Then

                    Totales(0) = ((.SueldoDiario / 8) * 3) * Horas
                    Totales(2) = Totales(0)


                    Totales(2) = (Totales(0))
                End If
                Return Totales
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices holiday days at twice SueldoDiario per day, with an exempt cap that grows with the
    ''' number of days. The incoming nExentos value is replaced, and MontoAnterior and mPERIODO are
    ''' not read.
    ''' </summary>
    Private Function SUB_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             Dias As Double,
                             MontoAnterior As Double,
                             nExentos As Double,
                             AcumEx As Double,
                             ExentoUMA As Boolean) As Double()
        Try
            Dim Diario As Double
            Dim Totales(4) As Double

            With mTRABAJADOR
                If Dias > 0 Then

                    Dim UMA_Dias As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Fractional days round up for the cap: 1.5 days count as 2, and 2 days stay
                    ' 2.
                    nExentos = IIf(Dias - CDbl(Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    ' A base of 100 and 2 counted days give a cap of 1000. With SueldoDiario 400
                    ' and 1.5 days the pay is 1200, and half of it, 600, fits within the cap and
                    ' is exempt.
                    Diario = UMA_Dias * 5 * nExentos

                    Totales(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then 'SI gana <= sm p_05l todo es exento


                        Totales(1) = Totales(0)
                        Totales(3) = Totales(0)

                    ElseIf (Totales(0) / 2) <= Diario Then 'not EXEMPT

                        Totales(1) = (Totales(0) / 2)
                        Totales(2) = (Totales(0) / 2)
                        Totales(3) = Totales(0) / 2

                    Else

                        Totales(1) = Diario
                        Totales(2) = Totales(0) - Diario
                        Totales(3) = Diario
                    End If

                    ' Applies the same running cap against AcumEx as the double-hour helper, using
                    ' the per-day cap Diario.
                    If (AcumEx + Totales(3)) > Diario Then
                        Totales(1) = Diario - AcumEx
                        If Totales(1) < 0 Then
                            Totales(1) = 0
                        End If
                        Totales(3) = Diario
                    Else
                        Totales(3) = AcumEx + Totales(3)
                    End If

                End If


                Return Totales
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices rest days at twice SueldoDiario per day. Unlike the holiday helper, its cap uses the
    ''' nExentos argument as given, which the caller fills with its count of input rows.
    ''' </summary>
    Private Function SUB_DESCANSO_(mTRABAJADOR As CLS_TRABAJADORc,
                             mPERIODO As CLS_PERIODO,
                             Dias As Double,
                             MontoAnterior As Double,
                             nExentos As Double,
                             AcumEx As Double,
                             ExentoUMA As Boolean) As Double()
        Try
            Dim Diario As Double
            Dim Totales(4) As Double

            With mTRABAJADOR
                If Dias > 0 Then

                    ' A base of 100 with nExentos 3 gives a cap of 1500. If nExentos is 0 the cap
                    ' is 0, so above the minimum-wage threshold none of the amount is exempt.
                    Diario = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * (5) * nExentos


                    Totales(0) = (.SueldoDiario * 2) * Dias


                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then 'SI gana <= sm p_05l todo es exento


                        Totales(1) = Totales(0)
                        Totales(3) = Totales(0)

                    ElseIf (Totales(0) / 2) <= Diario Then 'not EXEMPT

                        Totales(1) = (Totales(0) / 2)
                        Totales(2) = (Totales(0) / 2)
                        Totales(3) = Totales(0) / 2

                    Else

                        Totales(1) = Diario
                        Totales(2) = Totales(0) - Diario
                        Totales(3) = Diario
                    End If

                    If (AcumEx + Totales(3)) > Diario Then
                        Totales(1) = Diario - AcumEx
                        If Totales(1) < 0 Then
                            Totales(1) = 0
                        End If
                        Totales(3) = Diario
                    Else
                        Totales(3) = AcumEx + Totales(3)
                    End If

                End If


                Return Totales
            End With
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed overtime hours at SueldoDiario / 7 × 2 each, against a fixed cap of the base
    ''' times 5 and with no AcumEx cap. Index 3 holds only this call's exempt part, and mPERIODO,
    ''' MontoAnterior, nExentos and AcumEx are not read.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              Horas As Double,
                                              MontoAnterior As Double,
                                              nExentos As Integer,
                                              AcumEx As Double,
                                              ExentoUMA As Boolean) As Double()
        Try
            With mTRABAJADOR

                Dim Diario As Double
                Dim Totales(4) As Double

                If Horas > 0 Then

                    Diario = CDbl(IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5


                    ' SueldoDiario 700 and 3 hours give 100 × 2 × 3 = 600. With a base of 100 the
                    ' cap is 500, so half (300) fits and is exempt, and the other 300 is taxed.
                    Totales(0) = (.SueldoDiario / 7) * 2 * Horas


                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then 'SI gana <= sm p_05l todo es exento

                        Totales(1) = Totales(0)
                        Totales(3) = Totales(0)

                    ElseIf (Totales(0) / 2) <= Diario Then 'not EXEMPT

                        Totales(1) = (Totales(0) / 2)
                        Totales(2) = (Totales(0) / 2)
                        Totales(3) = Totales(0) / 2


                    Else

                        Totales(1) = Diario
                        Totales(2) = Totales(0) - Diario
                        Totales(3) = Diario
                    End If

                End If


                Return Totales

            End With
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Prices double shifts (concept 15) as fully taxed pay.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                ' When captured, Cap1 shifts are paid at twice SueldoDiario each; otherwise a
                ' nonzero Cap2 is taken as a ready amount, else the total is 0. When not captured,
                ' Cap1 is still priced the same way, so 2 shifts at 300 give 1200.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    ElseIf .Item("15").Cap2 <> 0 Then
                        .Item("15").Total = .Item("15").Cap2
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    'TURNOS DOBLES AUTOMATICAMENTE
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' The whole amount is taxed.
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_ : " & ex.Message)
        End Try

    End Function


#End Region

End Class
