' Computes one worker's payroll for one period by reading and writing entries of a concept
' collection keyed by short string codes, each with Cap1–Cap3 (captured inputs), Capturado, Total,
' Exento and Gravado. Methods prefixed p_ compute earnings, d_ deductions and taxes, and c_ day
' counts, sums, employer provisions and net pay; they share no state except that collection, the
' worker and period objects and global parameter tables such as gPARAMS02 and dbPORCIMSS. The
' Procesar subs call them in a fixed order because later methods read Totals written by earlier
' ones: day counts feed wages, wages feed exemptions, exemptions and taxable sums feed tax, and
' all of them feed net pay and rounding. Every method catches its own exceptions and shows a
' message box, so a failure leaves that concept partly updated while the remaining steps still
' run.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

''' <summary>
''' Implements I_FORMULARIO through the Procesar subs at the end, which are the entry points; no
''' fields are declared here, so every value lives in the collections, worker and period passed in,
''' or in the global parameters.
''' </summary>
Public Class CLS_PALLADIUM
    Implements I_FORMULARIO

    ''' <summary>
    ''' Base wage for the period. When the entry is captured, Cap1 is a day count multiplied by
    ''' SueldoDiario and Cap2 a ready amount; when it is not, the day count comes from "DVIG", which
    ''' c_DVIG_DIAS_TRABAJADOR_ and the absence and incapacity steps have already set. The whole
    ''' amount is taxable.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS

            ' Cap1 wins over Cap2; a captured entry with both at zero pays nothing rather than
            ' falling back to "DVIG".
            If CONCEPTOS("01").Capturado Then
                If CONCEPTOS("01").Cap1 <> 0 Then
                    ' Overwrites the worked-day count with the captured days, replacing what the
                    ' day-count steps produced; every later reader of "DVIG" (premiums, savings
                    ' fund, vouchers, tax days, provisions) then uses this captured figure.
                    CONCEPTOS("DVIG").Total = CONCEPTOS("01").Cap1
                    ' For example, SueldoDiario 300 and Cap1 6 give Total 1800.
                    CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("01").Cap1
                ElseIf CONCEPTOS("01").Cap2 <> 0 Then
                    CONCEPTOS("01").Total = CONCEPTOS("01").Cap2
                Else
                    CONCEPTOS("01").Total = 0
                End If
            Else
                ' Copies the computed days into Cap1 so the entry shows the day count it was paid
                ' on.
                CONCEPTOS("01").Cap1 = CONCEPTOS("DVIG").Total
                CONCEPTOS("01").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("DVIG").Total
            End If

            ' Nothing here is exempt, so Gravado equals Total and c_PGR1_PERCEPCION_GRAVADA_ later
            ' counts the whole amount.
            CONCEPTOS("01").Exento = 0
            CONCEPTOS("01").Gravado = CONCEPTOS("01").Total - CONCEPTOS("01").Exento
            ' Running taxable sum; c_PGR1_PERCEPCION_GRAVADA_ later replaces "PGR1" with a sum of
            ' Gravado fields, so Gravado is what ultimately counts.
            CONCEPTOS("PGR1").Total += CONCEPTOS("01").Total

        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the worker's rest days at the daily wage. It leaves Exento, Gravado and "PGR1"
    ''' untouched, unlike the other wage methods.
    ''' </summary>
    Public Function p_02_SEPTIMO_DIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim n_Domingo As Integer

            Dim dias = DateDiff(DateInterval.Day, PERIODO.FechaInicial, PERIODO.FechaFinal)
            Dim Fecha As DateTime = PERIODO.FechaInicial
            For i As Integer = 0 To dias
                Fecha = Fecha.AddDays(1)
                If Fecha.DayOfWeek = 0 Then : n_Domingo += 1 : End If
            Next

            ' Uses the rest-day count straight from the worker, not the "DDESC" entry; for example
            ' 2 rest days at 300 give 600.
            CONCEPTOS("02").Total = mTRABAJADOR.DiasDescanso * TRABAJADOR.SueldoDiario

        Catch ex As Exception

            MessageBox.Show("p_02_SEPTIMO_DIA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Commissions: a captured, nonzero Cap1 becomes Total as a plain amount; in every other case
    ''' Total keeps the value the entry already carried, which is still added to "PGR1" and treated
    ''' as fully taxable.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("03").Capturado Then
                If CONCEPTOS("03").Cap1 <> 0 Then
                    CONCEPTOS("03").Total = CONCEPTOS("03").Cap1
                End If
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("03").Total
            CONCEPTOS("03").Exento = 0
            CONCEPTOS("03").Gravado = CONCEPTOS("03").Total - CONCEPTOS("03").Exento

        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Extra quarters: a captured count in Cap1 is priced at gPARAMS02.CuartosExtras each;
    ''' otherwise the incoming Total is kept. The result is fully taxable.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("04").Capturado Then
                If CONCEPTOS("04").Cap1 <> 0 Then
                    ' For example, Cap1 3 at a CuartosExtras value of 150 gives 450.
                    CONCEPTOS("04").Total = CONCEPTOS("04").Cap1 * gPARAMS02.CuartosExtras
                End If
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("04").Total
            CONCEPTOS("04").Exento = 0
            CONCEPTOS("04").Gravado = CONCEPTOS("04").Total - CONCEPTOS("04").Exento

        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pending days from an earlier period. The captured day count is stored in "DPEND", mirrored
    ''' into Cap1 of "05" and paid at SueldoDiario; "DPEND" Total is read later by the premium,
    ''' savings-fund, voucher, meal, loan, tax and provision steps.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            ' Only a captured, nonzero "DPEND" Cap1 updates these entries; otherwise "05" keeps
            ' its incoming Total, which is still added to "PGR1".
            If CONCEPTOS("DPEND").Capturado Then
                If CONCEPTOS("DPEND").Cap1 <> 0 Then
                    CONCEPTOS("DPEND").Total = CONCEPTOS("DPEND").Cap1
                    CONCEPTOS("05").Cap1 = CONCEPTOS("DPEND").Total
                    ' For example, 2 pending days at SueldoDiario 300 give 600.
                    CONCEPTOS("05").Total = CONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                End If
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("05").Total
            CONCEPTOS("05").Exento = 0
            CONCEPTOS("05").Gravado = CONCEPTOS("05").Total - CONCEPTOS("05").Exento

        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Overtime, holiday and rest-day pay from the overtime records. All records are merged into
    ''' one aggregate, a threshold of double-paid hours is derived, hours up to it go to "10" as
    ''' double time and the excess goes either to "11" as triple time ("SA" workers) or to Cap1 of
    ''' "15" for p_15_TURNOS_DOBLES_ to pay. Double time, holiday days ("17") and rest days ("18")
    ''' share one exemption cap handed between calls as MontoAnterior. A truncated week uses the
    ''' earlier-period fields instead of the current ones.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ' With no overtime collection the method returns before touching any entry, so "10", "11"
        ' and their companions keep their incoming values.
        If mCONCEPTOSHrs Is Nothing Then : Exit Function : End If

        Try
            ' Workers of type "CA" get no overtime calculation at all.
            If mTRABAJADOR.TipoTrabajador.Trim <> "CA" Then
                Dim CONCEPTOS = mCONCEPTOS
                Dim TIEMPOEXTRA As CLS_TIEMPoEXTRA
                Dim Hora_Extra_Dobles, Total_Dobles As Double
                Dim Hora_Extra_Triples, Total_Triples As Double
                Dim Descanso, Total_Descanso, Descanso_Anterior, Total_Descanso_anterior As Double
                Dim Festivo, Total_festivo, Festivo_anterior, Total_festivo_anterior As Double
                Dim Exento_Doble_anterior As Integer

                Dim MontoAnterior As Double
                Dim MontoActual As Double

                Dim Porcentaje_dobles() As Double
                Dim Porcentaje_triples() As Double
                Dim Porcentaje_festivo() As Double
                Dim Descanso_anteriores As Double
                Dim Porcentaje_doblesP() As Double
                Dim Porcentaje_descansos() As Double
                Dim Porcentaje_festivosP() As Double
                Dim Festivo_Anteriores As Double
                Dim Num_Exentos As Integer
                Dim Dias_festivos As Double
                Dim Total_Exentos As Double
                Dim PGR1 As Double


                ' Totals are cleared but the Cap1 fields are not, so the hour counts added below
                ' are summed onto whatever Cap1 already holds.
                CONCEPTOS("10").Total = 0
                CONCEPTOS("EX10").Total = 0
                CONCEPTOS("11").Total = 0
                CONCEPTOS("BIMS").Total = 0
                ' Fresh aggregate whose numeric fields start at zero and receive the sums from
                ' every record.
                TIEMPOEXTRA = New CLS_TIEMPoEXTRA

                ' Adds up current, earlier and total figures for rest days, holidays and overtime
                ' hours across all records.
                For Each TiempoEx As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    TIEMPOEXTRA.DescansoActuales += TiempoEx.DescansoActuales
                    TIEMPOEXTRA.DescansoAnteriores += TiempoEx.DescansoAnteriores
                    TIEMPOEXTRA.DescansoTotal += TiempoEx.DescansoTotal
                    TIEMPOEXTRA.FestivoActual += TiempoEx.FestivoActual
                    TIEMPOEXTRA.FestivoAnteriores += TiempoEx.FestivoAnteriores
                    TIEMPOEXTRA.FestivoTotal += TiempoEx.FestivoTotal
                    TIEMPOEXTRA.HorasExtraActuales += TiempoEx.HorasExtraActuales
                    TIEMPOEXTRA.HorasExtraAnteriores += TiempoEx.HorasExtraAnteriores
                    TIEMPOEXTRA.HorasExtraTotales += TiempoEx.HorasExtraTotales
                    ' After the loop the aggregate carries the period key of the last record.
                    TIEMPOEXTRA.ClavePeriodo = TiempoEx.ClavePeriodo

                    ' Counts changes of week between consecutive records; for records of weeks 10,
                    ' 10, 11 the count rises on the first 10 and on 11 (given the aggregate's
                    ' starting Semana differs from 10), giving 2, while the repeated 10 adds
                    ' nothing.
                    TIEMPOEXTRA.Total += IIf(TIEMPOEXTRA.Semana <> TiempoEx.Semana, 1, 0)
                    TIEMPOEXTRA.Semana = TiempoEx.Semana
                Next

                MontoActual = 0
                ' Starting threshold of 18 hours paid at double rate before any excess.
                Exento_Doble_anterior = 18

                ' For workers other than "SA" the threshold is lowered so the excess above it
                ' comes out in whole blocks of 4. With 21 current hours, (21 − 18) Mod 4 is 3, so
                ' 4 − 3 = 1 and the threshold becomes 17, leaving an excess of 4; with 22 hours
                ' the remainder is 0 and it stays 18. When hours are below 18 the Mod result is
                ' zero or negative and the threshold is unchanged.
                If mTRABAJADOR.TipoTrabajador.Trim <> "SA" Then
                    Num_Exentos = (TIEMPOEXTRA.HorasExtraActuales - Exento_Doble_anterior) Mod 4
                    If Num_Exentos > 0 Then
                        Num_Exentos = 4 - Num_Exentos
                        Exento_Doble_anterior = Exento_Doble_anterior - Num_Exentos
                    End If
                End If

                ' Reuses Num_Exentos as the number of weekly exemption caps: 2 when the records
                ' span more than one week, otherwise 1; the helpers multiply the cap by this
                ' value.
                Num_Exentos = IIf(TIEMPOEXTRA.Total > 1, 2, 1)
                ' The week counter is cleared once it has been turned into Num_Exentos.
                TIEMPOEXTRA.Total = 0
                ' Normal week: only the current-period fields are paid.
                If TIEMPOEXTRA.IsSemanaTrunca = False Then
                    'Procesa Horas Extras Actuales
                    If TIEMPOEXTRA.HorasExtraActuales > Exento_Doble_anterior Then 'Dobles y Triples
                        ' Hours up to the threshold are double time; everything above it is
                        ' handled below as triple time or as hours for "15".
                        Hora_Extra_Dobles = Exento_Doble_anterior
                        ' MontoAnterior of 0 means the whole exemption cap is still available for
                        ' this first component.
                        Porcentaje_dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hora_Extra_Dobles, 0, Num_Exentos)
                        ' Cap1 of "10" records the hours paid as double time.
                        CONCEPTOS("10").Cap1 += Hora_Extra_Dobles
                        CONCEPTOS("10").Total += Porcentaje_dobles(0)
                        CONCEPTOS("EX10").Total += Porcentaje_dobles(1)
                        CONCEPTOS("PGR1").Total += Porcentaje_dobles(2)
                        ' Exento is added to while Gravado is recomputed from the full Total, so
                        ' both stay consistent with what has been added so far.
                        CONCEPTOS("10").Exento += Porcentaje_dobles(1)
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                        ' "SA" workers receive the excess above the threshold as triple time in
                        ' "11".
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            Hora_Extra_Triples = TIEMPOEXTRA.HorasExtraActuales - Exento_Doble_anterior
                            ' A nonzero captured Cap1 on "11" replaces the computed excess hours.
                            If CONCEPTOS("11").Cap1 <> 0 Then : Hora_Extra_Triples = CONCEPTOS("11").Cap1 : End If
                            Porcentaje_triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hora_Extra_Triples)
                            CONCEPTOS("11").Cap1 += Hora_Extra_Triples
                            CONCEPTOS("11").Total += Porcentaje_triples(0)
                            CONCEPTOS("PGR1").Total += Porcentaje_triples(2)
                            ' Triple time is never exempt, so Gravado equals Total for "11".
                            CONCEPTOS("11").Exento = 0
                            CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
                        Else
                            ' Non-"SA" workers get the excess hours written to Cap1 of "15", but
                            ' only when nothing was captured there; p_15_TURNOS_DOBLES_ runs later
                            ' and pays them as double time.
                            If CONCEPTOS("15").Cap1 = 0 Then : CONCEPTOS("15").Cap1 += TIEMPOEXTRA.HorasExtraActuales - Exento_Doble_anterior : End If
                        End If
                    Else 'Nada mas Dobles
                        ' At or below the threshold every current hour is double time.
                        Hora_Extra_Dobles = TIEMPOEXTRA.HorasExtraActuales
                        Porcentaje_dobles = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hora_Extra_Dobles, 0, Num_Exentos)
                        CONCEPTOS("10").Cap1 += Hora_Extra_Dobles
                        CONCEPTOS("10").Total += Porcentaje_dobles(0)
                        CONCEPTOS("EX10").Total += Porcentaje_dobles(1)
                        CONCEPTOS("PGR1").Total += Porcentaje_dobles(2)
                        CONCEPTOS("10").Exento += Porcentaje_dobles(1)
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                        ' Without excess hours, triple time is paid only when hours were captured
                        ' on "11".
                        If CONCEPTOS("11").Cap1 <> 0 Then
                            Hora_Extra_Triples = CONCEPTOS("11").Cap1
                            Porcentaje_triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hora_Extra_Triples)
                            CONCEPTOS("11").Cap1 = Hora_Extra_Triples
                            CONCEPTOS("11").Total += Porcentaje_triples(0)
                            CONCEPTOS("PGR1").Total += Porcentaje_triples(2)
                            CONCEPTOS("11").Exento = 0
                            CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
                        End If
                    End If
                    'Descanso Festivo
                    Dias_festivos = TIEMPOEXTRA.FestivoActual
                    ' Holiday days share the double-time cap: the exempt amount of double time is
                    ' passed as MontoAnterior, so the holiday exemption can only use what is left
                    ' of it.
                    Porcentaje_festivo = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, Dias_festivos, Porcentaje_dobles(1), Num_Exentos)
                    CONCEPTOS("17").Cap1 += Dias_festivos
                    CONCEPTOS("17").Total += Porcentaje_festivo(0)
                    CONCEPTOS("EX17").Total += Porcentaje_festivo(1)
                    CONCEPTOS("PGR1").Total += Porcentaje_festivo(2)
                    CONCEPTOS("17").Exento += Porcentaje_festivo(1)
                    CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento

                    'Descanso
                    Dias_festivos = TIEMPOEXTRA.DescansoActuales
                    ' Rest days see the cap consumed by both double time and holidays; the three
                    ' components together can never be exempt beyond one cap, except where a
                    ' worker at or below the minimum makes everything exempt.
                    Porcentaje_descansos = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, Dias_festivos, Porcentaje_dobles(1) + Porcentaje_festivo(1), Num_Exentos)
                    CONCEPTOS("18").Cap1 += Dias_festivos
                    CONCEPTOS("18").Total += Porcentaje_descansos(0)
                    CONCEPTOS("EX18").Total += Porcentaje_descansos(1)
                    CONCEPTOS("PGR1").Total += Porcentaje_descansos(2)
                    CONCEPTOS("18").Exento += Porcentaje_descansos(1)
                    CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                Else 'Semana trunca primera parte del calculo de Nomina
                    'Horas extras dobles
                    If TIEMPOEXTRA.HorasExtraAnteriores > Exento_Doble_anterior Then 'Dobles y Triples
                        ' Truncated week: the earlier-period hours (HorasExtraAnteriores) are
                        ' split at the same threshold.
                        Hora_Extra_Dobles = Exento_Doble_anterior
                        ' The first call, with MontoAnterior 0, only measures the exempt amount;
                        ' its result is then handed to a second call for the same hours.
                        Porcentaje_doblesP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hora_Extra_Dobles, 0, Num_Exentos)
                        Total_Dobles = Porcentaje_doblesP(0)
                        Total_Exentos = Porcentaje_doblesP(1)
                        PGR1 = Porcentaje_doblesP(2)
                        ' The second call treats the first call's exempt amount as cap already
                        ' used. With a cap of 1000 and double time of 1800 for a worker above the
                        ' minimum, the first call gives 900 exempt; the second sees 900 + 900 >
                        ' 1000 and returns 100 exempt and 1700 taxable.
                        Porcentaje_doblesP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hora_Extra_Dobles, Total_Exentos, Num_Exentos)
                        CONCEPTOS("10").Cap1 += Hora_Extra_Dobles
                        CONCEPTOS("10").Total += Porcentaje_doblesP(0)
                        CONCEPTOS("EX10").Total += Porcentaje_doblesP(1)
                        CONCEPTOS("PGR1").Total += Porcentaje_doblesP(2)
                        CONCEPTOS("10").Exento += Porcentaje_doblesP(1)
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                        ' "SA" workers again receive the excess as triple time, here with no
                        ' captured-hours override on "11".
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            Hora_Extra_Triples = TIEMPOEXTRA.HorasExtraAnteriores - Exento_Doble_anterior
                            Porcentaje_triples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, Hora_Extra_Triples)
                            Total_Triples = Porcentaje_triples(0)
                            Total_Exentos = Porcentaje_triples(1)
                            PGR1 = Porcentaje_triples(2)
                            CONCEPTOS("11").Cap1 += Hora_Extra_Triples
                            CONCEPTOS("11").Total += Porcentaje_triples(0)
                            CONCEPTOS("PGR1").Total += Porcentaje_triples(2)
                            CONCEPTOS("11").Exento = 0
                            CONCEPTOS("11").Gravado = CONCEPTOS("11").Total - CONCEPTOS("11").Exento
                        Else
                            ' Non-"SA" workers have the excess added to Cap1 of "15" even when
                            ' something is already captured there, unlike the normal-week branch.
                            CONCEPTOS("15").Cap1 += TIEMPOEXTRA.HorasExtraAnteriores - Exento_Doble_anterior
                        End If
                    Else 'Horas extras dobles, Nada mas Dobles
                        ' At or below the threshold all earlier-period hours are double time,
                        ' measured and then recomputed with the same two-call pattern.
                        Hora_Extra_Dobles = TIEMPOEXTRA.HorasExtraAnteriores
                        Porcentaje_doblesP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hora_Extra_Dobles, 0, Num_Exentos)
                        Total_Dobles = Porcentaje_doblesP(0)
                        Total_Exentos = Porcentaje_doblesP(1)
                        PGR1 = Porcentaje_doblesP(2)
                        Porcentaje_doblesP = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, Hora_Extra_Dobles, Total_Exentos, Num_Exentos)
                        CONCEPTOS("10").Cap1 += Hora_Extra_Dobles
                        CONCEPTOS("10").Total += Porcentaje_doblesP(0)
                        CONCEPTOS("EX10").Total += Porcentaje_doblesP(1)
                        CONCEPTOS("PGR1").Total += Porcentaje_doblesP(2)
                        CONCEPTOS("10").Exento += Porcentaje_doblesP(1)
                        CONCEPTOS("10").Gravado = CONCEPTOS("10").Total - CONCEPTOS("10").Exento
                    End If
                    'Descanso Festivo
                    Dias_festivos = TIEMPOEXTRA.FestivoAnteriores
                    ' Earlier-period holidays use the two-call pattern too, starting from the
                    ' double-time exempt amount as the cap already used.
                    Porcentaje_festivosP = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, Dias_festivos, Porcentaje_doblesP(1), Num_Exentos)
                    Total_festivo_anterior = Porcentaje_festivosP(0)
                    Total_Exentos = Porcentaje_festivosP(1)
                    PGR1 = Porcentaje_festivosP(2)
                    Porcentaje_festivosP = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, Dias_festivos, Total_Exentos, Num_Exentos)
                    CONCEPTOS("17").Cap1 += Dias_festivos
                    CONCEPTOS("17").Total += Porcentaje_festivosP(0)
                    CONCEPTOS("EX17").Total += Porcentaje_festivosP(1)
                    CONCEPTOS("PGR1").Total += Porcentaje_festivosP(2)
                    CONCEPTOS("17").Exento += Porcentaje_festivosP(1)
                    CONCEPTOS("17").Gravado = CONCEPTOS("17").Total - CONCEPTOS("17").Exento
                    'Descanso 
                    Descanso_anteriores = TIEMPOEXTRA.DescansoAnteriores
                    ' Earlier-period rest days start from the combined exempt amounts of double
                    ' time and holidays, then are recomputed with their own exempt amount as
                    ' MontoAnterior.
                    Porcentaje_descansos = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, Descanso_anteriores, Porcentaje_doblesP(1) + Porcentaje_festivosP(1), Num_Exentos)
                    Total_Descanso_anterior = Porcentaje_descansos(0)
                    Total_Exentos = Porcentaje_descansos(1)
                    PGR1 = Porcentaje_descansos(2)
                    Porcentaje_descansos = SUB_DESCANSO_FESTIVO_(mTRABAJADOR, mPERIODO, Descanso_anteriores, Total_Exentos, Num_Exentos)
                    CONCEPTOS("18").Cap1 += Descanso_anteriores
                    CONCEPTOS("18").Total += Porcentaje_descansos(0)
                    CONCEPTOS("EX18").Total += Porcentaje_descansos(1)
                    CONCEPTOS("PGR1").Total += Porcentaje_descansos(2)
                    CONCEPTOS("18").Exento += Porcentaje_descansos(1)
                    CONCEPTOS("18").Gravado = CONCEPTOS("18").Total - CONCEPTOS("18").Exento
                End If

                ' Adds the three exempt totals to the running exempt sum; c_EXEN_ExentosNomina
                ' later rebuilds "EXEN" from the Exento fields.
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX10").Total
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX17").Total
                CONCEPTOS("EXEN").Total += CONCEPTOS("EX18").Total
            End If

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices double-time hours and splits the amount into exempt and taxable parts. Returns a
    ''' four-slot array: slot 0 is the pay, slot 1 the exempt part, slot 2 the taxable part, and
    ''' slot 3 stays 0. MontoAnterior is exemption already used by earlier components; nExentos
    ''' multiplies the cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, nExentos As Integer) As Double()

        Dim TRABAJADOR = mTRABAJADOR
        Dim PERIODO = mPERIODO
        Dim Total As Double
        Dim MontoActual As Double
        Dim Porcentajes(3) As Double

        Try
            ' Zero or negative hours return an array of zeros, which callers add without effect.
            If Horas > 0 Then
                Dim nSalarioMinimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                ' Exemption cap: the value GetSalarioMinimo_ returns for this worker and period,
                ' times 5, times the number of weekly caps; a value of 200 and one cap give 1000.
                Dim nMontoExento As Double = nSalarioMinimo * 5 * nExentos

                ' Hourly wage (daily wage over 8) times 2 times hours; SueldoDiario 400 and 9
                ' hours give 900.
                Porcentajes(0) = TRABAJADOR.SueldoDiario / 8 * 2 * Horas
                ' Workers earning at or below that value have the whole amount exempt and slot 2
                ' stays 0.
                If TRABAJADOR.SueldoDiario <= nSalarioMinimo Then
                    Porcentajes(1) = Porcentajes(0)
                Else
                    ' Otherwise half the pay is exempt if, added to what was already used, it fits
                    ' under the cap: 900 pay gives 450 exempt and 450 taxable against a cap of
                    ' 1000.
                    If (Porcentajes(0) / 2) + MontoAnterior <= nMontoExento Then
                        Porcentajes(1) = Porcentajes(0) / 2
                        Porcentajes(2) = Porcentajes(0) / 2
                    Else
                        ' When half would exceed the cap, only the remainder of the cap is exempt:
                        ' pay 2700 with a cap of 1000 and nothing used gives 1000 exempt and 1700
                        ' taxable.
                        Porcentajes(1) = nMontoExento - MontoAnterior
                        Porcentajes(2) = Porcentajes(0) - nMontoExento + MontoAnterior
                    End If
                End If
            End If

            ' The Return sits inside the Try; when an exception is caught the function ends
            ' without a value and returns Nothing, so the caller's indexing fails and its own
            ' handler reports it.
            Return Porcentajes

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices triple-time hours in the same four-slot layout, with no exemption: slot 0 and slot 2
    ''' carry the full pay and slot 1 stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        Dim TRABAJADOR = mTRABAJADOR
        Dim Total As Double
        Dim Porcentajes(3) As Double

        Try
            If Horas > 0 Then
                ' Hourly wage times 3 times hours; SueldoDiario 400 and 2 hours give 50 × 3 × 2 =
                ' 300.
                Porcentajes(0) = TRABAJADOR.SueldoDiario / 8 * 3 * Horas
                Porcentajes(2) = Porcentajes(0)
                Porcentajes(2) = Porcentajes(0)
            End If

            Return Porcentajes

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices holiday or rest days worked at double the daily wage and splits the pay against the
    ''' same shared exemption cap as double time, in the same four-slot layout.
    ''' </summary>
    Private Function SUB_DESCANSO_FESTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, nExentos As Integer) As Double()

        Dim TRABAJADOR = mTRABAJADOR
        Dim PERIODO = mPERIODO
        Dim Total As Double
        Dim MontoActual As Double
        Dim Porcentajes(3) As Double

        Try
            If Dias > 0 Then
                Dim nSalarioMinimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                Dim nMontoExento As Double = nSalarioMinimo * 5 * nExentos

                ' Whole days, not hours: SueldoDiario 400 and 1 day give 800.
                Porcentajes(0) = TRABAJADOR.SueldoDiario * 2 * Dias
                ' At or below the minimum value the whole amount is exempt and the taxable slot is
                ' set to 0 explicitly.
                If TRABAJADOR.SueldoDiario <= nSalarioMinimo Then
                    Porcentajes(1) = Porcentajes(0)
                    Porcentajes(2) = 0
                Else
                    ' Half exempt when it fits under the cap left after MontoAnterior; for example
                    ' 800 pay with 450 already used and a cap of 1000 gives 400 exempt and 400
                    ' taxable.
                    If (Porcentajes(0) / 2) + MontoAnterior <= nMontoExento Then
                        Porcentajes(1) = Porcentajes(0) / 2
                        Porcentajes(2) = Porcentajes(0) / 2
                    Else
                        ' Otherwise only the rest of the cap is exempt: with 900 already used, 100
                        ' is exempt and 700 taxable.
                        Porcentajes(1) = nMontoExento - MontoAnterior
                        Porcentajes(2) = Porcentajes(0) - nMontoExento + MontoAnterior
                    End If
                End If
            End If

            Return Porcentajes

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Bonus taken from the first nonzero of Cap1, Cap2, Cap3; with all three at zero the incoming
    ''' Total stays. The amount is fully taxable.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("13").Cap1 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap1
            ElseIf CONCEPTOS("13").Cap2 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap2
            ElseIf CONCEPTOS("13").Cap3 <> 0 Then
                CONCEPTOS("13").Total = CONCEPTOS("13").Cap3
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("13").Total
            CONCEPTOS("13").Exento = 0
            CONCEPTOS("13").Gravado = CONCEPTOS("13").Total - CONCEPTOS("13").Exento
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Retroactive pay with explicit split: Cap1 is the taxable part and Cap2 the exempt part, so
    ''' Cap1 1000 and Cap2 200 give Total 1200, Gravado 1000, Exento 200.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim Total_Exentos As Double
            Dim Total_Gravados As Double

            If CONCEPTOS("14").Cap1 <> 0 Then
                Total_Gravados = CONCEPTOS("14").Cap1
            End If
            If CONCEPTOS("14").Cap2 <> 0 Then
                Total_Exentos = CONCEPTOS("14").Cap2
            End If
            CONCEPTOS("14").Total = Total_Gravados + Total_Exentos

            ' Each part goes straight to its running sum, taxable to "PGR1" and exempt to "EXEN".
            CONCEPTOS("PGR1").Total += Total_Gravados
            CONCEPTOS("EXEN").Total += Total_Exentos
            CONCEPTOS("14").Exento = Total_Exentos
            CONCEPTOS("14").Gravado = Total_Gravados

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Double shifts priced as hours at double the hourly wage. Uncaptured entries take their hours
    ''' from Cap1, which p_10_HORAS_EXTRAS_ fills with excess overtime for non-"SA" workers, so this
    ''' method must run after it.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            ' A captured entry uses Cap1 hours first, then Cap2 as a fixed amount, and otherwise
            ' pays 0.
            If CONCEPTOS("15").Capturado Then
                If CONCEPTOS("15").Cap1 <> 0 Then
                    ' For example, 3 hours at SueldoDiario 400 give 3 × 50 × 2 = 300.
                    CONCEPTOS("15").Total = (CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario / 8)) * 2
                ElseIf CONCEPTOS("15").Cap2 <> 0 Then
                    CONCEPTOS("15").Total = CONCEPTOS("15").Cap2
                Else
                    CONCEPTOS("15").Total = 0
                End If
            Else
                ' Without a capture the hours in Cap1 are priced the same way; with Cap1 at 0 the
                ' Total becomes 0.
                CONCEPTOS("15").Total = (CONCEPTOS("15").Cap1 * (mTRABAJADOR.SueldoDiario / 8)) * 2
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("15").Total
            CONCEPTOS("15").Exento = 0
            CONCEPTOS("15").Gravado = CONCEPTOS("15").Total - CONCEPTOS("15").Exento
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Compensation taken from the first nonzero of Cap1, Cap2, Cap3, otherwise the incoming Total;
    ''' fully taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("16").Cap1 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap1
            ElseIf CONCEPTOS("16").Cap2 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap2
            ElseIf CONCEPTOS("16").Cap3 <> 0 Then
                CONCEPTOS("16").Total = CONCEPTOS("16").Cap3
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("16").Total
            CONCEPTOS("16").Exento = 0
            CONCEPTOS("16").Gravado = CONCEPTOS("16").Total - CONCEPTOS("16").Exento
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sunday premium. Cap2 or Cap1 is a count of Sundays priced at SueldoDiario times
    ''' gPARAMS02.PrimaDominical; the exempt part is capped per Sunday by either UMA_Diario or
    ''' SalarioMinimoDf. Only Gravado is set here, so the taxable part reaches "PGR1" when
    ''' c_PGR1_PERCEPCION_GRAVADA_ sums Gravado fields.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS

            ' Runs when either count is nonzero or the entry is captured; a captured entry with
            ' both counts at 0 changes nothing.
            If CONCEPTOS("19").Cap1 <> 0 Or CONCEPTOS("19").Cap2 <> 0 Or CONCEPTOS("19").Capturado = True Then
                If CONCEPTOS("19").Cap2 <> 0 Then
                    ' The Cap2 count is paid without the exclusion checks applied to Cap1 below.
                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap2 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    ' Exento_UMA on the entry selects which daily value sets the per-Sunday cap.
                    Dim nSalarioMinimo As Double = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' For example, 2 Sundays at SueldoDiario 400 with a PrimaDominical of 0.25
                    ' give 200; against a daily value of 250 the cap is 500, so all 200 is exempt.
                    If CONCEPTOS("19").Total > nSalarioMinimo * CONCEPTOS("19").Cap2 Then
                        CONCEPTOS("EX19").Total = nSalarioMinimo * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Exento = nSalarioMinimo * CONCEPTOS("19").Cap2
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                ElseIf CONCEPTOS("19").Cap1 <> 0 Then
                    ' Exclusion lists are searched for the key wrapped in commas, so the parameter
                    ' text must carry commas around every key (",SA,CB," matches "SA" but not
                    ' "S"); on a match Capturado is cleared and Exit Try leaves without paying.
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & TRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then CONCEPTOS("19").Capturado = False : Exit Try
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & TRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then CONCEPTOS("19").Capturado = False : Exit Try
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & TRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then CONCEPTOS("19").Capturado = False : Exit Try
                    ' Workers whose first or second rest day is "DOMINGO" get no Sunday premium
                    ' from Cap1 either.
                    If TRABAJADOR.Descanso1.Trim = "DOMINGO" Or TRABAJADOR.Descanso2.Trim = "DOMINGO" Then CONCEPTOS("19").Capturado = False : Exit Try

                    CONCEPTOS("19").Total = CONCEPTOS("19").Cap1 * TRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                    Dim nSalarioMinimo As Double = IIf(CONCEPTOS("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    If CONCEPTOS("19").Total > nSalarioMinimo * CONCEPTOS("19").Cap1 Then
                        CONCEPTOS("EX19").Total = nSalarioMinimo * CONCEPTOS("19").Cap1
                        CONCEPTOS("19").Exento = nSalarioMinimo * CONCEPTOS("19").Cap1
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    Else
                        CONCEPTOS("EX19").Total = CONCEPTOS("19").Total
                        CONCEPTOS("19").Exento = CONCEPTOS("19").Total
                        CONCEPTOS("19").Gravado = CONCEPTOS("19").Total - CONCEPTOS("19").Exento
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation pay: a day count from Cap1, Cap2 or Cap3 (first nonzero) times SueldoDiario,
    ''' falling back to the "DIAS" Total from c_DIAS_DIAS_VACACIONES_. Fully taxable.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS

            ' Only the Cap1 path copies the days into Cap1 of "DIAS"; the "DIAS" Total that
            ' day-count readers use is not changed here.
            If CONCEPTOS("20").Cap1 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap1 * TRABAJADOR.SueldoDiario
                CONCEPTOS("DIAS").Cap1 = CONCEPTOS("20").Cap1
            ElseIf CONCEPTOS("20").Cap2 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap2 * mTRABAJADOR.SueldoDiario
            ElseIf CONCEPTOS("20").Cap3 <> 0 Then
                CONCEPTOS("20").Total = CONCEPTOS("20").Cap3 * mTRABAJADOR.SueldoDiario
            ElseIf CONCEPTOS("DIAS").Total > 0 Then
                CONCEPTOS("20").Total = TRABAJADOR.SueldoDiario * CONCEPTOS("DIAS").Total
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("20").Total
            CONCEPTOS("20").Exento = 0
            CONCEPTOS("20").Gravado = CONCEPTOS("20").Total - CONCEPTOS("20").Exento

        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation premium with an exemption that is either yearly (when annual accumulators are
    ''' passed) or per payment. Uncaptured entries take 25% of the "20" Total, so p_20_VACACIONES_
    ''' must run first.
    ''' </summary>
    Public Overridable Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOSA = mCONCEPTOSANUALES

            ' Exemption limit: 15 times the value GetSalarioMinimo_ returns; 200 gives 3000.
            Dim Saldo_minimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO) * 15
            Dim Saldo_por_ISR As Double

            ' Captured entries use Cap1 as days at 25% of the daily wage, Cap2 as an amount, or
            ' Cap3 as a percentage of the vacation pay, and otherwise 0.
            If CONCEPTOS("21").Capturado Then
                If CONCEPTOS("21").Cap1 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap1 * TRABAJADOR.SueldoDiario * 0.25
                ElseIf CONCEPTOS("21").Cap2 <> 0 Then
                    CONCEPTOS("21").Total = CONCEPTOS("21").Cap2
                ElseIf CONCEPTOS("21").Cap3 <> 0 Then
                    ' For example, Cap3 30 on vacation pay of 2000 gives 600.
                    CONCEPTOS("21").Total = CONCEPTOS("20").Total * (CONCEPTOS("21").Cap3 / 100)
                Else
                    CONCEPTOS("21").Total = 0
                End If
            Else
                CONCEPTOS("21").Total = CONCEPTOS("20").Total * 0.25
            End If

            ' With annual data, only the part of the limit not yet used this year ("EX21"
            ' AcumuladoAnual) is available.
            If Not CONCEPTOSA Is Nothing Then
                Dim EXEN21 = CONCEPTOSA("EX21")
                ' Limit 3000 with 2500 already exempt this year leaves 500; on a premium of 800
                ' that gives 500 exempt and 300 taxable. A negative remainder is raised to 0,
                ' making the whole premium taxable.
                Dim MontoExento = Saldo_minimo - EXEN21.AcumuladoAnual
                If MontoExento < 0 Then : MontoExento = 0 : End If
                ' Strictly greater: when the remaining limit equals Total exactly, the else branch
                ' runs and still exempts the whole amount, adding 0 to "PGR1".
                If MontoExento > CONCEPTOS("21").Total Then
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = MontoExento
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - MontoExento
                    CONCEPTOS("21").Exento = MontoExento
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            Else
                ' Without annual data the full limit applies to this payment alone; a zero premium
                ' falls to the else branch and records 0 exempt.
                If Saldo_minimo < CONCEPTOS("21").Total And CONCEPTOS("21").Total > 0 Then
                    CONCEPTOS("EX21").Total = Saldo_minimo
                    CONCEPTOS("PGR1").Total += CONCEPTOS("21").Total - Saldo_minimo
                    CONCEPTOS("21").Exento = Saldo_minimo
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                Else
                    CONCEPTOS("EX21").Total = CONCEPTOS("21").Total
                    CONCEPTOS("21").Exento = CONCEPTOS("21").Total
                    CONCEPTOS("21").Gravado = CONCEPTOS("21").Total - CONCEPTOS("21").Exento
                End If
            End If

            ' The exempt part joins the running exempt sum, which c_EXEN_ExentosNomina later
            ' rebuilds.
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX21").Total

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Productivity bonus from the first nonzero of Cap1, Cap2, Cap3, otherwise the incoming Total;
    ''' fully taxable.
    ''' </summary>
    Public Function p_22_BONOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("22").Cap1 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap1
            ElseIf CONCEPTOS("22").Cap2 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap2
            ElseIf CONCEPTOS("22").Cap3 <> 0 Then
                CONCEPTOS("22").Total = CONCEPTOS("22").Cap3
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("22").Total
            CONCEPTOS("22").Exento = 0
            CONCEPTOS("22").Gravado = CONCEPTOS("22").Total - CONCEPTOS("22").Exento

        Catch ex As Exception
            MessageBox.Show("p_22_BONOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Retirement bonus priced as days at SueldoDiario from the first nonzero capture; only
    ''' captured entries are computed and no exempt or taxable split is written.
    ''' </summary>
    Public Function p_23_GRATIFICACION_POR_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("23").Capturado Then
                If CONCEPTOS("23").Cap1 <> 0 Then
                    CONCEPTOS("23").Total = CONCEPTOS("23").Cap1 * TRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("23").Cap2 <> 0 Then
                    CONCEPTOS("23").Total = CONCEPTOS("23").Cap2 * TRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("23").Cap3 <> 0 Then
                    CONCEPTOS("23").Total = CONCEPTOS("23").Cap3 * TRABAJADOR.SueldoDiario
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("p_23_GRATIFICACION_POR_RETIRO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Other earnings from the first nonzero of Cap1, Cap2, Cap3, otherwise the incoming Total;
    ''' fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("29").Cap1 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap1
            ElseIf CONCEPTOS("29").Cap2 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap2
            ElseIf CONCEPTOS("29").Cap3 <> 0 Then
                CONCEPTOS("29").Total = CONCEPTOS("29").Cap3
            End If

            CONCEPTOS("PGR1").Total += CONCEPTOS("29").Total
            CONCEPTOS("29").Exento = 0
            CONCEPTOS("29").Gravado = CONCEPTOS("29").Total - CONCEPTOS("29").Exento

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Year-end bonus: Cap1 days times SueldoDiario, exempt up to 30 times the value
    ''' GetSalarioMinimo_ returns, with the taxable part going to "PGR2" rather than "PGR1".
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' A captured entry with Cap1 at 0 pays nothing; an uncaptured one also relies on Cap1
            ' holding the days.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' For example, a value of 200 gives a cap of 6000; 20 days at 400 pay 8000, so 6000 is
            ' exempt and 2000 taxable.
            Dim MontoExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            If mCONCEPTOS("30").Total > MontoExento Then
                mCONCEPTOS("EX30").Total = MontoExento
                ' "PGR2" is the running sum that d_51B_REGLAMENTO_86 relies on through
                ' c_PGR1_PERCEPCION_GRAVADA_, which rebuilds it from Gravado of entries whose
                ' Reglamento is 86.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = MontoExento
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                ' At or under the cap everything is exempt and 0 is added to "PGR2".
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Punctuality premium. Any capture is used as an amount; otherwise it is paid only when
    ''' absences, net of vacation-rest and permission days, are fewer than 2, at the minimum-wage
    ''' value times PremioPuntualidadSp per worked and pending day. Each path adds the amount to
    ''' "PGR1" and "PERC" and marks it fully taxable.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            ' A captured entry uses Cap1 even when Cap1 is 0, so Cap2 and Cap3 are reached only on
            ' uncaptured entries.
            If CONCEPTOS("40").Cap1 <> 0 Or CONCEPTOS("40").Capturado Then
                CONCEPTOS("40").Total = CONCEPTOS("40").Cap1

                CONCEPTOS("PGR1").Total += CONCEPTOS("40").Total
                ' "PERC" is added to here, but c_PERC_PERCEPCIONES_ later resets and rebuilds it
                ' from all earnings.
                CONCEPTOS("PERC").Total += CONCEPTOS("40").Total

                CONCEPTOS("40").Exento = 0
                CONCEPTOS("40").Gravado = CONCEPTOS("40").Total - CONCEPTOS("40").Exento
            ElseIf CONCEPTOS("40").Cap2 <> 0 Then
                CONCEPTOS("40").Total = CONCEPTOS("40").Cap2

                CONCEPTOS("PGR1").Total += CONCEPTOS("40").Total
                CONCEPTOS("PERC").Total += CONCEPTOS("40").Total

                CONCEPTOS("40").Exento = 0
                CONCEPTOS("40").Gravado = CONCEPTOS("40").Total - CONCEPTOS("40").Exento
            ElseIf CONCEPTOS("40").Cap3 <> 0 Then
                CONCEPTOS("40").Total = CONCEPTOS("40").Cap3

                CONCEPTOS("PGR1").Total += CONCEPTOS("40").Total
                CONCEPTOS("PERC").Total += CONCEPTOS("40").Total

                CONCEPTOS("40").Exento = 0
                CONCEPTOS("40").Gravado = CONCEPTOS("40").Total - CONCEPTOS("40").Exento
            Else
                ' Net absences: for example 3 absence days with 1 vacation-rest day and 1
                ' permission day give 1, which still qualifies.
                Dim nT = mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasDescansoVacaciones - mTRABAJADOR.DiasPermiso
                If nT < 2 Then
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' For example, a value of 200, a PremioPuntualidadSp of 0.1 and 6 + 1 days
                    ' give 140.
                    CONCEPTOS("40").Total = SalarioMinimo * gPARAMS02.PremioPuntualidadSp * (CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total)

                    CONCEPTOS("PGR1").Total += CONCEPTOS("40").Total
                    CONCEPTOS("PERC").Total += CONCEPTOS("40").Total

                    CONCEPTOS("40").Exento = 0
                    CONCEPTOS("40").Gravado = CONCEPTOS("40").Total - CONCEPTOS("40").Exento
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Attendance premium built exactly like p_40_PREMIO_PUNTUALIDAD_ but rated by
    ''' gPARAMS02.PremioAsistenciaSp; with 2 or more net absences and no capture the incoming Total
    ''' is left as is.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("41").Cap1 <> 0 Or CONCEPTOS("41").Capturado Then
                CONCEPTOS("41").Total = CONCEPTOS("41").Cap1

                CONCEPTOS("PGR1").Total += CONCEPTOS("41").Total
                CONCEPTOS("PERC").Total += CONCEPTOS("41").Total

                CONCEPTOS("41").Exento = 0
                CONCEPTOS("41").Gravado = CONCEPTOS("41").Total - CONCEPTOS("41").Exento
            ElseIf CONCEPTOS("41").Cap2 <> 0 Then
                CONCEPTOS("41").Total = CONCEPTOS("41").Cap2

                CONCEPTOS("PGR1").Total += CONCEPTOS("41").Total
                CONCEPTOS("PERC").Total += CONCEPTOS("41").Total

                CONCEPTOS("41").Exento = 0
                CONCEPTOS("41").Gravado = CONCEPTOS("41").Total - CONCEPTOS("41").Exento
            ElseIf CONCEPTOS("41").Cap3 <> 0 Then
                CONCEPTOS("41").Total = CONCEPTOS("41").Cap3

                CONCEPTOS("PGR1").Total += CONCEPTOS("41").Total
                CONCEPTOS("PERC").Total += CONCEPTOS("41").Total

                CONCEPTOS("41").Exento = 0
                CONCEPTOS("41").Gravado = CONCEPTOS("41").Total - CONCEPTOS("41").Exento
            Else
                ' Same net-absence count as the punctuality premium: absences minus vacation-rest
                ' days minus permission days.
                Dim nT = mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasDescansoVacaciones - mTRABAJADOR.DiasPermiso
                If nT < 2 Then
                    Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    CONCEPTOS("41").Total = SalarioMinimo * gPARAMS02.PremioAsistenciaSp * (CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total)

                    CONCEPTOS("PGR1").Total += CONCEPTOS("41").Total
                    CONCEPTOS("PERC").Total += CONCEPTOS("41").Total

                    CONCEPTOS("41").Exento = 0
                    CONCEPTOS("41").Gravado = CONCEPTOS("41").Total - CONCEPTOS("41").Exento
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Savings-fund contribution. A capture is used as the amount; otherwise the worker's
    ''' department and position are checked against exclusion lists, a daily contribution is
    ''' computed at a rate chosen by worker type and capped, and multiplied by worked, vacation and
    ''' pending days. The same amount is written to "42", "67A" and "67" and marked fully exempt.
    ''' </summary>
    Public Overridable Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Declared outside the Try so the handler can include the worker key in its message.
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            Dim PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim SalarioDiario As Double
            Dim Descuento As Double
            Dim Empresa As Double
            Dim FondoAhorro As Double

            ' A captured entry with Cap1 at 0 records a zero contribution.
            If CONCEPTOS("42").Capturado Then
                If CONCEPTOS("42").Cap1 <> 0 Then
                    FondoAhorro = CONCEPTOS("42").Cap1
                Else
                    FondoAhorro = 0
                End If
            Else
                ' Exclusion is a plain substring search of the parameter text (a key "20" is found
                ' in text holding "2001"); Exit Try then leaves every entry unchanged.
                If InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then : Exit Try : End If
                If InStr(gPARAMS02.NoPagaFondoPuesto, TRABAJADOR.ClavePuesto.Trim) <> 0 Then : Exit Try : End If
                Dim nSalarioMinimo As Double = GetSalarioMinimo_(TRABAJADOR, PERIODO)
                ' Daily cap: the minimum-wage value × 30 × 10 × 0.13 / 30, which reduces to 1.3
                ' times it; 200 gives 260.
                SalarioDiario = nSalarioMinimo * 30 * 10 * 0.13 / 30
                Dim DiasPeriodo = PERIODO.Dias
                ' "SA" workers use FondoAhorroSp and all others FondoAhorroCp.
                If TRABAJADOR.TipoTrabajador.Trim = "SA" Then : Empresa = gPARAMS02.FondoAhorroSp : Else : Empresa = gPARAMS02.FondoAhorroCp : End If
                ' Departments "2001" and "2002" get a rate of 0 and so a zero contribution.
                If (TRABAJADOR.ClaveDepartamento.Trim = "2001") Or (TRABAJADOR.ClaveDepartamento.Trim = "2002") Then : Empresa = 0 : End If
                FondoAhorro = TRABAJADOR.SueldoDiario * Empresa
                ' For example, SueldoDiario 3000 at a rate of 0.13 gives 390 a day, above the cap
                ' of 260, so 15 days pay 260 × 15 = 3900; at SueldoDiario 1000 the 130 a day is
                ' under the cap and 15 days pay 1950.
                If FondoAhorro > SalarioDiario Then
                    FondoAhorro = SalarioDiario * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total)
                Else
                    FondoAhorro = TRABAJADOR.SueldoDiario * Empresa * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total)
                End If
            End If

            ' The same amount fills the savings entry and both fund-balance entries "67A" and
            ' "67", which p_44 and p_44A later read through annual accumulators.
            CONCEPTOS("42").Total = FondoAhorro
            CONCEPTOS("67A").Total = FondoAhorro
            CONCEPTOS("67").Total = FondoAhorro

            ' Fully exempt, so "PGR1" receives 0 and Gravado is 0.
            CONCEPTOS("EX42").Total = FondoAhorro
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX42").Total
            CONCEPTOS("PGR1").Total += CONCEPTOS("42").Total - CONCEPTOS("EX42").Total
            CONCEPTOS("42").Exento = FondoAhorro
            CONCEPTOS("42").Gravado = CONCEPTOS("42").Total - CONCEPTOS("42").Exento

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Refund of the worker's savings fund. Uncaptured, it is the yearly "67" accumulation minus
    ''' half of the yearly "71" accumulation; no part is exempt or taxable.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(
                ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO = mCONCEPTOS("44")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Or CONCEPTO.Cap1 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                ' For example, 10000 accumulated in "67" and 4000 in "71" give 10000 − 2000 =
                ' 8000.
                CONCEPTO.Total = mANUALES("67").AcumuladoAnual - (mANUALES("71").AcumuladoAnual / 2)

            End If

            ' Both parts are zero, so this refund adds nothing to "EXEN" or to any taxable sum
            ' when those are rebuilt.
            CONCEPTO.Exento = 0
            CONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Refund of the employer's savings-fund share: the yearly "67A" accumulation minus half of the
    ''' yearly "71" accumulation, unless captured; Exento and Gravado are not set.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(
                ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim CONCEPTO = mCONCEPTOS("44A")
            If CONCEPTO.Capturado Then
                If CONCEPTO.Cap1 <> 0 Or CONCEPTO.Cap1 = 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap1
                ElseIf CONCEPTO.Cap2 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap2
                ElseIf CONCEPTO.Cap3 <> 0 Then
                    CONCEPTO.Total = CONCEPTO.Cap3
                Else
                    CONCEPTO.Total = 0
                End If
            Else
                CONCEPTO.Total = mANUALES("67A").AcumuladoAnual - (mANUALES("71").AcumuladoAnual / 2)
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery vouchers: a capture or a per-day rate by worker type, limited to the minimum-wage
    ''' value times the days paid and rounded to a whole amount. The result goes to "45" and "68";
    ''' the exemption is worked out later by c_49_PREVISION_SOCIAL_.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            Dim PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim Dias As Integer
            Dim Salario_minimo As Double
            Dim vales As Double
            Dim Empresa As Double

            ' Days are held as an Integer, so a fractional sum of day counts is rounded when
            ' stored.
            Dias = CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total
            Salario_minimo = GetSalarioMinimo_(TRABAJADOR, PERIODO) * Dias
            ' The limit drops its fractional part; for example 200 × 7 = 1400.
            Salario_minimo = Math.Truncate(CDec(Salario_minimo))

            If CONCEPTOS("45").Capturado Then
                If CONCEPTOS("45").Cap1 <> 0 Then
                    vales = CONCEPTOS("45").Cap1
                Else
                    vales = 0
                End If
            Else
                ' "SA" workers get a fixed amount per day; all others a share of the daily wage
                ' per day.
                If TRABAJADOR.TipoTrabajador.Trim = "SA" Then
                    Empresa = gPARAMS02.ValesDespensaSp
                    ' For example, 7 days at 250 give 1750.
                    vales = Dias * Empresa
                Else
                    Empresa = gPARAMS02.ValesDespensaCp
                    vales = TRABAJADOR.SueldoDiario * Dias * Empresa
                End If
            End If

            ' The limit applies to captured amounts too; 1750 against a limit of 1400 becomes
            ' 1400.
            If vales > Salario_minimo Then
                vales = Salario_minimo
            End If
            ' Math.Round with no mode rounds a midpoint to the even whole number.
            vales = Math.Round(vales, 0)

            CONCEPTOS("45").Total = vales
            CONCEPTOS("68").Total = vales

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Interest refund on the employer's fund share: Cap1 as the amount, otherwise 0.
    ''' </summary>
    Public Overridable Function p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("47").Cap1 <> 0 Then
                CONCEPTOS("47").Total = CONCEPTOS("47").Cap1
            Else
                CONCEPTOS("47").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Interest refund on the worker's fund share: Cap1 as the amount, otherwise 0.
    ''' </summary>
    Public Overridable Function p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("47A").Cap1 <> 0 Then
                CONCEPTOS("47A").Total = CONCEPTOS("47A").Cap1
            Else
                CONCEPTOS("47A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Savings-fund return during regular payroll: only a captured entry is changed, taking Cap1 or
    ''' 0; an uncaptured entry keeps its incoming Total.
    ''' </summary>
    Public Function p_71_DEVOLUCION_FONDO_AHORRO_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS("71").Capturado Then
                If mCONCEPTOS("71").Cap1 <> 0 Then
                    mCONCEPTOS("71").Total = mCONCEPTOS("71").Cap1
                Else
                    mCONCEPTOS("71").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Savings-fund return on settlement: a capture supplies the amount; otherwise twice the yearly
    ''' "42" accumulation minus what "71" has already returned this year.
    ''' </summary>
    Public Function p_71_DEVOLUCION_FONDO_AHORRO_LIQ_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            If mCONCEPTOS("71").Capturado Then
                'Ajuste Liquidación
                If mCONCEPTOS("71").Cap1 <> 0 Then
                    mCONCEPTOS("71").Total = mCONCEPTOS("71").Cap1
                Else
                    mCONCEPTOS("71").Total = 0
                End If
            Else
                ' For example, 5000 accumulated in "42" and 3000 already returned give 10000 −
                ' 3000 = 7000.
                mCONCEPTOS("71").Total = (mANUALES("42").AcumuladoAnual * 2) - mANUALES("71").AcumuladoAnual
            End If
        Catch ex As Exception
            MessageBox.Show("p_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Tax from the table named by the period's Tabla_Ispt: the tax and the credit for "PGR1" are
    ''' looked up, their difference goes to "51" when positive or to "51A" as a negative amount, and
    ''' captured values on either entry override the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PGR1 As Double
            Dim IMPUESTO As Double
            Dim CREDITO As Double
            Dim IMPUESTO_A_PAGAR As Double

            PGR1 = CONCEPTOS("PGR1").Total
            IMPUESTO = 0
            CREDITO = 0

            ' With no taxable income both tax and credit are 0.
            If PGR1 > 0 Then
                IMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                CREDITO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
            End If

            CONCEPTOS("IMP1").Total = IMPUESTO
            CONCEPTOS("CRED").Total = CREDITO

            IMPUESTO_A_PAGAR = CONCEPTOS("IMP1").Total - CONCEPTOS("CRED").Total

            ' A net of exactly 0 writes neither "51" nor "51A", so both keep their incoming
            ' values.
            If IMPUESTO_A_PAGAR > 0 Then
                CONCEPTOS("51").Total = IMPUESTO_A_PAGAR
                CONCEPTOS("51A").Total = 0
            ElseIf IMPUESTO_A_PAGAR < 0 Then
                CONCEPTOS("51").Total = 0
                CONCEPTOS("51A").Total = IMPUESTO_A_PAGAR
            End If

            ' A captured "51" clears "51A" and, when some Cap is nonzero, replaces the computed
            ' tax.
            If CONCEPTOS("51").Capturado Then
                CONCEPTOS("51A").Total = 0
                If CONCEPTOS("51").Cap1 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                ElseIf CONCEPTOS("51").Cap2 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap2
                ElseIf CONCEPTOS("51").Cap3 <> 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap3
                End If
            End If

            ' Checked after "51", so when both entries are captured "51A" wins and "51" ends at 0.
            If CONCEPTOS("51A").Capturado Then
                CONCEPTOS("51").Total = 0
                If CONCEPTOS("51A").Cap1 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap1
                ElseIf CONCEPTOS("51A").Cap2 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap2
                ElseIf CONCEPTOS("51A").Cap3 <> 0 Then
                    CONCEPTOS("51A").Total = CONCEPTOS("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Tax on a monthly basis, used when Tabla_Ispt is "99". Taxable income is scaled to a
    ''' 30.4166-day month, taxed by the bracket from GetTablaImpuestos113, then scaled back to the
    ''' days paid; away from the first period of a month, income and days already paid this month
    ''' are added in and tax and credit already applied are subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO
            Dim ANUALES = mANUALES

            ' A captured entry takes Cap1 whatever its value and skips the calculation.
            If CONCEPTOS("51").Capturado Then
                If CONCEPTOS("51").Cap1 < 0 Or CONCEPTOS("51").Cap1 > 0 Or CONCEPTOS("51").Cap1 = 0 Then
                    CONCEPTOS("51").Total = CONCEPTOS("51").Cap1
                End If
            Else
                Dim Dias_actuales As Double
                Dim Dias_anteriores As Double

                ' Days paid now: worked, vacation and pending days.
                Dias_actuales = CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total
                ' Days already paid this month, from the monthly accumulators of the same three
                ' entries.
                Dias_anteriores = ANUALES("DVIG").AcumuladoMensual + ANUALES("DPEND").AcumuladoMensual + ANUALES("DIAS").AcumuladoMensual

                Dim OTROS_DIAS As Double
                Dim IMPUESTOS As Double
                Dim CREDITOS As Double
                Dim CREDITO As Double
                Dim IMPUESTO As Double
                Dim IMPUESTO_A_PAGAR As Double
                Dim INFERIOR1 As Double
                Dim PORCIENTO1 As Double
                Dim exedente As Double

                Dim DOT As Double
                Dim PGR1 As Double

                ' In the first period of a month only this payment is projected: "PGR1" 3000 over
                ' 10 days gives 3000 / 10 × 30.4166 = 9124.98; with no days the base is 0.
                If PERIODO.IsMesInicio = True Then
                    If Dias_actuales > 0 Then
                        DOT = CONCEPTOS("PGR1").Total / Dias_actuales * 30.4166
                    Else
                        DOT = 0
                    End If
                Else
                    ' Later periods project this payment plus the month's earlier taxable income
                    ' over all days paid in the month.
                    DOT = CONCEPTOS("PGR1").Total + ANUALES("PGR1").AcumuladoMensual
                    If (Dias_actuales + Dias_anteriores) = 0 Then :  DOT = 0 :  Else : DOT = DOT / (Dias_actuales + Dias_anteriores) : DOT = DOT * 30.4166 : End If
                End If

                ' A capture on "PGR1" replaces the taxable amount and recomputes the base from the
                ' current days only.
                If CONCEPTOS("PGR1").Cap1 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap1
                    DOT = CONCEPTOS("PGR1").Total / Dias_actuales * 30.4166
                ElseIf CONCEPTOS("PGR1").Cap2 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap2
                    DOT = CONCEPTOS("PGR1").Total / Dias_actuales * 30.4166
                ElseIf CONCEPTOS("PGR1").Cap3 <> 0 Then
                    CONCEPTOS("PGR1").Total = CONCEPTOS("PGR1").Cap3
                    DOT = CONCEPTOS("PGR1").Total / Dias_actuales * 30.4166
                End If

                ' The base selects rows from three tables; only the rows from 113 and 115 are read
                ' below.
                Dim nTablaIMPUESTOS113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(DOT)
                Dim nTablaIMPUESTOS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(DOT)
                Dim nTablaIMPUESTOS115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(DOT)
                INFERIOR1 = nTablaIMPUESTOS113.LimiteInferior
                OTROS_DIAS = nTablaIMPUESTOS113.CuotaFija
                PORCIENTO1 = nTablaIMPUESTOS113.Excedente / 100

                ' Bracket arithmetic: (base − LimiteInferior) × Excedente% + CuotaFija. For the
                ' base of 9124.98 in a bracket with lower limit 8000, 10% and fixed fee 500, the
                ' monthly figure is 112.50 + 500 = 612.50.
                exedente = DOT - INFERIOR1
                exedente = exedente * PORCIENTO1
                exedente = exedente + OTROS_DIAS

                ' Back to the days paid: 612.50 / 30.4166 × 10 ≈ 201.37.
                If PERIODO.IsMesInicio = True Then
                    IMPUESTO = (exedente / 30.4166) * Dias_actuales
                Else
                    IMPUESTO = (exedente / 30.4166) * (Dias_actuales + Dias_anteriores)
                    ' Subtracting tax already recorded this month makes "IMP1" only the difference
                    ' still owed, which can be negative.
                    IMPUESTO = IMPUESTO - ANUALES("IMP1").AcumuladoMensual
                End If

                CONCEPTOS("IMP1").Total = IMPUESTO
                '---------------
                CREDITOS = nTablaIMPUESTOS115.CuotaFija

                ' The credit is CuotaFija of table 115's row, scaled and offset exactly like the
                ' tax.
                If PERIODO.IsMesInicio = True Then
                    CREDITO = (CREDITOS / 30.4166) * Dias_actuales
                Else
                    CREDITO = (CREDITOS / 30.4166) * (Dias_actuales + Dias_anteriores)
                    CREDITO = CREDITO - ANUALES("CRED").AcumuladoMensual
                End If

                CONCEPTOS("CRED").Total = CREDITO
                '--------
                IMPUESTO_A_PAGAR = CONCEPTOS("IMP1").Total - (CONCEPTOS("SUBS").Total + CONCEPTOS("CRED").Total)
                ' "SUBS" is subtracted as it stands; this method does not set it. A positive
                ' result is withheld in "51"; zero or negative goes to "51A".
                If IMPUESTO_A_PAGAR > 0 Then
                    CONCEPTOS("51").Total = IMPUESTO_A_PAGAR
                    CONCEPTOS("51A").Total = 0
                Else
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = IMPUESTO_A_PAGAR
                End If

                ' When the month's tax has been over-collected, the surplus is moved to "800" as a
                ' positive amount and both "51" and "51A" are cleared; for example an "IMP1" of
                ' −50 puts 50 in "800".
                If CONCEPTOS("IMP1").Total < 0 Then
                    CONCEPTOS("800").Total = CONCEPTOS("IMP1").Total * -1
                    CONCEPTOS("51").Total = 0
                    CONCEPTOS("51A").Total = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Extra tax on earnings taxed by the Reglamento-86 method (year-end bonus "30" and vacation
    ''' premium "21"). Each taxable amount is spread as a 30-day share of a year, the tax on 30 days
    ''' of wage with and without that share is compared, and the resulting rate is applied to the
    ''' whole taxable amount; the two results are summed into "51B".
    ''' </summary>
    Function d_51B_REGLAMENTO_86(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim Importe_Dias30, n_Dias_Imp30, I_P_Agui_imp30, I_P_Prima_imp30 As Double
        Dim Ispt_Importe As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim newImpuestoImporte30 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim newImpuestoPrima As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            Dim TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            Dim d_agui_imp30, d_prim_imp30 As Integer
            Dim Exen_ISR_Otr, Gravad_ISR_Otr As Double
            Dim Ingreso_bruto As Double
            Dim Exento_Bono As Double
            Dim Proporcion_dias As Double
            Dim PRIMA_EXE_ISR As Double


            ' Both earnings use a fixed 30-day base.
            d_agui_imp30 = 30
            d_prim_imp30 = 30
            Importe_Dias30 = TRABAJADOR.SueldoDiario * d_agui_imp30
            ' Baseline tax on 30 days of plain wage; each earning is measured against this.
            Ispt_Importe.CalculoReglamento113_(Importe_Dias30)

            ' Only when the year-end bonus entry is marked Reglamento 86; otherwise its share is
            ' 0.
            If CONCEPTOS("30").Reglamento = 86 Then
                ' A captured "51B" supplies the bonus share directly from Cap1.
                If CONCEPTOS("51B").Capturado Then
                    I_P_Agui_imp30 = CONCEPTOS("51B").Cap1
                Else
                    ' Despite its name this holds Total minus the exempt part, the taxable amount
                    ' of the bonus.
                    Exen_ISR_Otr = CONCEPTOS("30").Total - CONCEPTOS("EX30").Total
                    ' For example, 3650 taxable gives 3650 / 365 × 30 = 300 on top of a base of
                    ' 12000; if tax on 12300 exceeds tax on 12000 by 60, the rate is 60 / 300 =
                    ' 0.2 and the share is 3650 × 0.2 = 730.
                    Proporcion_dias = (Exen_ISR_Otr / 365) * d_agui_imp30
                    Ingreso_bruto = Importe_Dias30 + Proporcion_dias
                    newImpuestoImporte30.CalculoReglamento113_(Ingreso_bruto)
                    Dim Diferencia = newImpuestoImporte30.ISPT - Ispt_Importe.ISPT
                    ' A zero share would divide by zero, so a zero taxable amount yields 0.
                    If Not Proporcion_dias = 0 Then
                        Dim Ajuste = Diferencia / Proporcion_dias
                        I_P_Agui_imp30 = Exen_ISR_Otr * Ajuste
                    Else
                        I_P_Agui_imp30 = 0
                    End If
                End If
            Else
                I_P_Agui_imp30 = 0
            End If

            ' The vacation premium follows the same steps, reading "EX21" for its exempt part; the
            ' name Exento_Bono holds the taxable amount.
            If CONCEPTOS("21").Reglamento = 86 Then
                Exento_Bono = CONCEPTOS("21").Total - CONCEPTOS("EX21").Total
                PRIMA_EXE_ISR = (Exento_Bono / 365) * d_prim_imp30
                Ingreso_bruto = Importe_Dias30 + PRIMA_EXE_ISR
                newImpuestoPrima.CalculoReglamento113_(Ingreso_bruto)
                Dim Diferencia = newImpuestoPrima.ISPT - Ispt_Importe.ISPT
                If Not PRIMA_EXE_ISR = 0 Then
                    Dim Ajuste = Diferencia / PRIMA_EXE_ISR
                    I_P_Prima_imp30 = Exento_Bono * Ajuste
                Else
                    I_P_Prima_imp30 = 0
                End If
            Else
                I_P_Prima_imp30 = 0
            End If

            ' The two shares add up; when neither entry is Reglamento 86 "51B" becomes 0.
            CONCEPTOS("51B").Total = I_P_Agui_imp30 + I_P_Prima_imp30

            ' In special periods not flagged IsEspecial2, the regular tax, refund, tax and credit
            ' entries are zeroed so only "51B" is withheld.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                CONCEPTOS("51A").Total = 0
                CONCEPTOS("51").Total = 0
                CONCEPTOS("IMP1").Total = 0
                CONCEPTOS("CRED").Total = 0
            End If
        Catch EX As Exception
            MessageBox.Show("CLS_PALLADIUM.d_51B_REGLAMENTO_86 : " & EX.Message)
        End Try
    End Function
    ''' <summary>
    ''' Manual annual adjustment: a captured "51D" moves its Cap1 into "51B", replacing what
    ''' d_51B_REGLAMENTO_86 computed, and zeroes its own Total; ProcesarCalculoAguinaldo calls it
    ''' right after that method for this reason.
    ''' </summary>
    Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim CONCEPTO = mCONCEPTOS("51D")
            If CONCEPTO.Capturado Then
                mCONCEPTOS("51B").Total = CONCEPTO.Cap1
                CONCEPTO.Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Extra tax on Reglamento-79 earnings: the effective rate of tax on a full month of wage is
    ''' applied to "PGR3", which c_PGR1_PERCEPCION_GRAVADA_ builds from the Gravado of entries whose
    ''' Reglamento is 79.
    ''' </summary>
    Function d_51C_REGLAMENTO_79(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim TRABAJADOR As CLS_TRABAJADOR
        Dim PERIODO As CLS_PERIODO
        Dim dias As Integer
        Dim Ingreso_bruto, Impuesto_Ingreso, Porcentaje_Impuesto, value_Gravable_rfc_79 As Double
        Dim nImpuesto As CLS_IMPUESTOS = New CLS_IMPUESTOS

        Try
            TRABAJADOR = mTRABAJADOR
            CONCEPTOS = mCONCEPTOS
            PERIODO = mPERIODO

            ' The month length comes from the period's start date, so a period starting in a
            ' 31-day month uses 31.
            dias = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
            Ingreso_bruto = TRABAJADOR.SueldoDiario * dias

            nImpuesto.CalculoReglamento113_(Ingreso_bruto)

            Impuesto_Ingreso = nImpuesto.ISPT
            ' For example, SueldoDiario 400 over 31 days is 12400; if its tax is 1240 the rate is
            ' 0.1, and "PGR3" of 2000 gives 200.
            Porcentaje_Impuesto = Impuesto_Ingreso / Ingreso_bruto
            value_Gravable_rfc_79 = CONCEPTOS("PGR3").Total * Porcentaje_Impuesto
            CONCEPTOS("51C").Total = value_Gravable_rfc_79

        Catch ex As Exception
            MessageBox.Show("CLS_PALLADIUM.d_51C_REGLAMENTO_79 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Annual-adjustment entry for regular payroll: only a captured "51D" is changed, taking Cap1
    ''' or 0.
    ''' </summary>
    Function d_51D_AJUSTE_ISR_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            ' The collection lookup may yield Nothing for "51D", so it is checked before use.
            If Not mCONCEPTOS("51D") Is Nothing Then
                If mCONCEPTOS("51D").Capturado Then
                    If mCONCEPTOS("51D").Cap1 <> 0 Then
                        mCONCEPTOS("51D").Total = mCONCEPTOS("51D").Cap1
                    Else
                        mCONCEPTOS("51D").Total = 0
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AJUSTE_ISR_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worker's social-security deduction. A capture on "52" is used as the amount; otherwise, only
    ''' for wages above SalarioMinimoDf, five components are built from the latest rate row of
    ''' dbPORCIMSS, the worker's integrated wage (SueldoIntegrado) and the days paid, and summed
    ''' into "52"; "52A" is cleared.
    ''' </summary>
    Public Function d_52_IMSS_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Declared outside the Try so it stays in scope for the handler.
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            Dim PERIODO = mPERIODO
            TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim DescuentoIMSS As Double
            Dim nCesantiaVejez As Double
            Dim nCuotaFija As Double
            Dim nPrestacionesDinero As Double
            Dim nGastosMedicos As Double
            Dim SalarioIntegrado As Double
            Dim Factor_Porcentaje_fijo As Double
            Dim Factor_Porcentaje_Excedente As Double
            Dim Factor_Porcentaje_prestamo_dinero As Double
            Dim Salario_bono_SMGDF3 As Double
            Dim SalarioMinimo As Double

            SalarioMinimo = gPARAMS02.SalarioMinimoDf
            Salario_bono_SMGDF3 = SalarioMinimo * 3
            If CONCEPTOS("52").Cap1 <> 0 Then
                CONCEPTOS("52").Total = CONCEPTOS("52").Cap1
            ElseIf CONCEPTOS("52").Cap2 <> 0 Then
                CONCEPTOS("52").Total = CONCEPTOS("52").Cap2
            ElseIf CONCEPTOS("52").Cap3 <> 0 Then
                CONCEPTOS("52").Total = CONCEPTOS("52").Cap3
            ElseIf TRABAJADOR.SueldoDiario > SalarioMinimo Then
                Dim BaseBim As Double
                Dim Base_Val As Double

                BaseBim = CONCEPTOS("DIAS").Total * CONCEPTOS("21").Total / 365
                Base_Val = (CONCEPTOS("10").Total + CONCEPTOS("19").Total + CONCEPTOS("18").Total + CONCEPTOS("17").Total + CONCEPTOS("45").Total) / TRABAJADOR.DiasTrabajados

                SalarioIntegrado = TRABAJADOR.SueldoIntegrado
                ' Rows dated up to now are sorted newest first and the first one is used; with no
                ' row every rate stays 0 and the total is 0.
                Dim DePORCIMSS As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If DePORCIMSS.Length > 0 Then
                    With DePORCIMSS(0)
                        ' Columns cpt, pdt, crpt, ivt and cvt are percentages, divided by 100
                        ' below.
                        nCesantiaVejez = CDbl(.Item("cpt"))
                        nCuotaFija = CDbl(.Item("pdt"))
                        nPrestacionesDinero = CDbl(.Item("crpt"))
                        nGastosMedicos = CDbl(.Item("ivt"))
                        Factor_Porcentaje_fijo = CDbl(.Item("cvt"))
                        ' Columns cvst and ivst are multiples of the minimum wage that cap the
                        ' wage base of two components; CInt rounds them to whole numbers.
                        Factor_Porcentaje_Excedente = CInt(.Item("cvst"))
                        Factor_Porcentaje_prestamo_dinero = CInt(.Item("ivst"))
                    End With
                End If

                ' Days paid (worked, pending and vacation); absences are added only for the first
                ' three components.
                Dim nDiasCalculoImss01 As Integer = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIAS").Total
                Dim nDiasAus As Integer = CONCEPTOS("DAUS").Total
                Dim nDiasIncap As Integer = CONCEPTOS("DINCAP").Total
                Dim DescuentoCuotaFija As Double
                Dim DescuentoIMSSPensionado As Double
                Dim DescuentoIMSSPensionaMenor As Double
                Dim DescuentoPorcentajeFijo As Double

                ' Rate cpt applies only to the integrated wage above 3 minimums: with 200 as the
                ' minimum, SueldoIntegrado 800, a rate of 0.4 and 7 days, (800 − 600) × 0.004 × 7
                ' = 5.6; below 3 minimums the result is raised to 0.
                DescuentoIMSS = (SalarioIntegrado - (SalarioMinimo * 3)) * (nCesantiaVejez / 100) * (nDiasCalculoImss01 + nDiasAus)
                If DescuentoIMSS < 0 Then : DescuentoIMSS = 0 : End If

                ' Rates pdt and crpt apply to the full integrated wage over days paid plus
                ' absences.
                DescuentoCuotaFija = (SalarioIntegrado * (nCuotaFija / 100) * (nDiasCalculoImss01 + nDiasAus))
                DescuentoIMSSPensionado = (SalarioIntegrado * (nPrestacionesDinero / 100) * (nDiasCalculoImss01 + nDiasAus))
                ' Rate ivt applies to the integrated wage, capped at ivst minimums, over the days
                ' paid only.
                If TRABAJADOR.SueldoIntegrado >= (Factor_Porcentaje_prestamo_dinero * SalarioMinimo) Then
                    DescuentoIMSSPensionaMenor = (SalarioMinimo * Factor_Porcentaje_prestamo_dinero * (nGastosMedicos / 100) * nDiasCalculoImss01)
                Else
                    DescuentoIMSSPensionaMenor = (TRABAJADOR.SueldoIntegrado * (nGastosMedicos / 100) * nDiasCalculoImss01)
                End If
                ' Rate cvt applies to the integrated wage, capped at cvst minimums, over the days
                ' paid only.
                If TRABAJADOR.SueldoIntegrado >= (Factor_Porcentaje_Excedente * SalarioMinimo) Then
                    DescuentoPorcentajeFijo = (SalarioMinimo * Factor_Porcentaje_Excedente * (Factor_Porcentaje_fijo / 100) * nDiasCalculoImss01)
                Else
                    DescuentoPorcentajeFijo = (TRABAJADOR.SueldoIntegrado * (Factor_Porcentaje_fijo / 100) * nDiasCalculoImss01)
                End If
                If DescuentoIMSS < 0 Then : DescuentoIMSS = 0 : End If
                CONCEPTOS("52").Total = (DescuentoIMSS + DescuentoCuotaFija + DescuentoIMSSPensionado + DescuentoIMSSPensionaMenor + DescuentoPorcentajeFijo)
                CONCEPTOS("52A").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_01_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Union dues for "SA" workers flagged CuotaSindical: the first nonzero capture, otherwise
    ''' gPARAMS02.CuotaSindicalMonto; other workers keep the incoming Total.
    ''' </summary>
    Public Function d_53_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                If mTRABAJADOR.CuotaSindical = True Then
                    If CONCEPTOS("53").Cap1 <> 0 Then
                        CONCEPTOS("53").Total = CONCEPTOS("53").Cap1
                    ElseIf CONCEPTOS("53").Cap2 <> 0 Then
                        CONCEPTOS("53").Total = CONCEPTOS("53").Cap2
                    ElseIf CONCEPTOS("53").Cap3 <> 0 Then
                        CONCEPTOS("53").Total = CONCEPTOS("53").Cap3
                    Else
                        CONCEPTOS("53").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Extraordinary dues for any worker type starting with "S": the first nonzero capture,
    ''' otherwise the literal 2.
    ''' </summary>
    Public Function d_53C_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                If CONCEPTOS("53C").Cap1 <> 0 Then
                    CONCEPTOS("53C").Total = CONCEPTOS("53C").Cap1
                ElseIf CONCEPTOS("53C").Cap2 <> 0 Then
                    CONCEPTOS("53C").Total = CONCEPTOS("53C").Cap2
                ElseIf CONCEPTOS("53C").Cap3 <> 0 Then
                    CONCEPTOS("53C").Total = CONCEPTOS("53C").Cap3
                Else
                    CONCEPTOS("53C").Total = 2
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTA_EXTRAORDINARIA_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Housing-policy deduction from the first nonzero of Cap1, Cap2, Cap3; otherwise the incoming
    ''' Total stays.
    ''' </summary>
    Public Function d_53A_POLIZA_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("53A").Cap1 <> 0 Then
                CONCEPTOS("53A").Total = CONCEPTOS("53A").Cap1
            ElseIf CONCEPTOS("53A").Cap2 <> 0 Then
                CONCEPTOS("53A").Total = CONCEPTOS("53A").Cap2
            ElseIf CONCEPTOS("53A").Cap3 <> 0 Then
                CONCEPTOS("53A").Total = CONCEPTOS("53A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_53A_POLIZA_INFONAVIT_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Union enrollment fee: a capture, or gPARAMS02.InscripcionSindical for an "SA" worker whose
    ''' last movement is "A" (any case) and is either dated inside the period or has pending days.
    ''' </summary>
    Public Function d_53B_CUOTA_INSCRIPCION_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("53B").Cap1 <> 0 Then
                CONCEPTOS("53B").Total = CONCEPTOS("53B").Cap1
            ElseIf CONCEPTOS("53B").Cap2 <> 0 Then
                CONCEPTOS("53B").Total = CONCEPTOS("53B").Cap2
            ElseIf CONCEPTOS("53B").Cap3 <> 0 Then
                CONCEPTOS("53B").Total = CONCEPTOS("53B").Cap3
            ElseIf mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And mTRABAJADOR.TipoTrabajador.Trim = "SA" And ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or CONCEPTOS("DPEND").Total > 0) Then
                CONCEPTOS("53B").Total = gPARAMS02.InscripcionSindical
            End If
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_INSCRIPCION_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Meal deduction, active only when gPARAMS02.DescuentoComedor is set: the first nonzero
    ''' capture, otherwise gPARAMS02.Alimentos per worked and pending day minus rest days.
    ''' </summary>
    Public Function d_54_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            If gPARAMS02.DescuentoComedor = True Then
                If CONCEPTOS("54").Cap1 <> 0 Then
                    CONCEPTOS("54").Total = CONCEPTOS("54").Cap1
                ElseIf CONCEPTOS("54").Cap2 <> 0 Then
                    CONCEPTOS("54").Total = CONCEPTOS("54").Cap2
                ElseIf CONCEPTOS("54").Cap3 <> 0 Then
                    CONCEPTOS("54").Total = CONCEPTOS("54").Cap3
                Else
                    Dim Dias_Des As Integer
                    Dim Dias_Laborados As Integer
                    Dias_Des = CONCEPTOS("DDESC").Total
                    ' For example, 6 worked and 1 pending day minus 1 rest day give 6 days; at 20
                    ' each that is 120.
                    Dias_Laborados = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total
                    CONCEPTOS("54").Total = gPARAMS02.Alimentos * (Dias_Laborados - Dias_Des)
                    ' A negative result, when rest days exceed days paid, becomes 0.
                    CONCEPTOS("54").Total = IIf(CONCEPTOS("54").Total < 0, 0, CONCEPTOS("54").Total)
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_54_ALIMENTOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Salary-advance deduction from the first nonzero of Cap1, Cap2, Cap3; otherwise unchanged.
    ''' </summary>
    Public Function d_55_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("55").Cap1 <> 0 Then
                CONCEPTOS("55").Total = CONCEPTOS("55").Cap1
            ElseIf CONCEPTOS("55").Cap2 <> 0 Then
                CONCEPTOS("55").Total = CONCEPTOS("55").Cap2
            ElseIf CONCEPTOS("55").Cap3 <> 0 Then
                CONCEPTOS("55").Total = CONCEPTOS("55").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation-advance deduction: Cap1 is days priced at SueldoDiario, Cap2 and Cap3 are amounts.
    ''' </summary>
    Public Function d_56_ANTICIPO_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("56").Cap1 <> 0 Then
                CONCEPTOS("56").Total = CONCEPTOS("56").Cap1 * TRABAJADOR.SueldoDiario
            ElseIf CONCEPTOS("56").Cap2 <> 0 Then
                CONCEPTOS("56").Total = CONCEPTOS("56").Cap2
            ElseIf CONCEPTOS("56").Cap3 <> 0 Then
                CONCEPTOS("56").Total = CONCEPTOS("56").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_56_ANTICIPO_VACACIONES_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Vacation-premium advance for captured entries: Cap1 is a percentage of the "56" Total, Cap2
    ''' an amount.
    ''' </summary>
    Public Function d_57_ANTICIPO_PRIMA_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("57").Capturado Then
                If CONCEPTOS("57").Cap1 <> 0 Then
                    Dim Porcentaje As Double
                    ' For example, Cap1 25 on a vacation advance of 2000 gives 500.
                    Porcentaje = CONCEPTOS("57").Cap1 / 100
                    CONCEPTOS("57").Total = CONCEPTOS("56").Total * Porcentaje
                ElseIf CONCEPTOS("57").Cap2 <> 0 Then
                    CONCEPTOS("57").Total = CONCEPTOS("57").Cap2
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_57_ANTICIPO_PRIMA_VACACIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Life-insurance deduction. Departments found by substring in NoPagaFondoDepto are skipped
    ''' entirely; otherwise a capture wins, then SeguroVidaSindicato for "SA" workers, then the
    ''' literal 30 for types starting with "C".
    ''' </summary>
    Public Function d_61_SEGURO_DE_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS

            If InStr(gPARAMS02.NoPagaFondoDepto, TRABAJADOR.ClaveDepartamento.Trim) <> 0 Then : Exit Try : End If
            If CONCEPTOS("61").Cap1 <> 0 Then
                CONCEPTOS("61").Total = CONCEPTOS("61").Cap1
            ElseIf CONCEPTOS("61").Cap2 <> 0 Then
                CONCEPTOS("61").Total = CONCEPTOS("61").Cap2
            ElseIf CONCEPTOS("61").Cap3 <> 0 Then
                CONCEPTOS("61").Total = CONCEPTOS("61").Cap3
            Else
                If TRABAJADOR.TipoTrabajador.Trim = "SA" Then
                    CONCEPTOS("61").Total = gPARAMS02.SeguroVidaSindicato
                ElseIf Mid(TRABAJADOR.TipoTrabajador, 1, 1) = "C" Then
                    CONCEPTOS("61").Total = 30
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_SEGURO_DE_VIDA_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Consumer-credit deduction from captures. A captured entry takes Cap1 and replaces the sum
    ''' d_64_SALDOS_FONACOT_ just added; an uncaptured entry with no Cap values keeps that sum.
    ''' </summary>
    Public Function d_64_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("64").Cap1 <> 0 Or CONCEPTOS("64").Capturado Then
                CONCEPTOS("64").Total = CONCEPTOS("64").Cap1
            ElseIf CONCEPTOS("64").Cap2 <> 0 Then
                CONCEPTOS("64").Total = CONCEPTOS("64").Cap2
            ElseIf CONCEPTOS("64").Cap3 <> 0 Then
                CONCEPTOS("64").Total = CONCEPTOS("64").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_64_FONACOT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Adds the installment of every balance record with key "64" to "64" and the balance left
    ''' after it to "SDO64", onto whatever both Totals already hold.
    ''' </summary>
    Public Function d_64_SALDOS_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mCONCEPTO_SALDO As CLS_SALDOS_COLLECTION)
        If mCONCEPTO_SALDO Is Nothing Then : Exit Function : End If
        Dim CONCEPTOS As CLS_SALDOS
        Try
            For Each CONCEPTOS In mCONCEPTO_SALDO
                If CONCEPTOS.ClaveConcepto.Trim = "64" Then
                    mCONCEPTOS("64").Total += CONCEPTOS.Descuento
                    ' For example, a balance of 1000 with an installment of 200 adds 200 to "64"
                    ' and 800 to "SDO64".
                    mCONCEPTOS("SDO64").Total += CONCEPTOS.Saldo - CONCEPTOS.Descuento
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("d_64_SALDOS_FONACOT_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Housing-loan deduction by credit type when nothing is captured: type 1 or 4 is a percentage
    ''' of integrated wage per day paid, type 2 a fixed monthly amount prorated over days in the
    ''' month, type 3 a number of minimum wages prorated the same way; types 2 and 3 exclude
    ''' incapacity days and add a literal 2 or 3.5.
    ''' </summary>
    Public Function d_65_PRESTAMOS_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO

            If CONCEPTOS("65").Cap1 <> 0 Then
                CONCEPTOS("65").Total = CONCEPTOS("65").Cap1
            ElseIf CONCEPTOS("65").Cap2 <> 0 Then
                CONCEPTOS("65").Total = CONCEPTOS("65").Cap2
            ElseIf CONCEPTOS("65").Cap3 <> 0 Then
                CONCEPTOS("65").Total = CONCEPTOS("65").Cap3
            Else
                If TRABAJADOR.TipoCredito = 1 Or TRABAJADOR.TipoCredito = 4 Then
                    ' For example, ValorCredito 20 with SueldoIntegrado 500 over 7 days gives 20 ×
                    ' 3500 / 100 = 700.
                    CONCEPTOS("65").Total = TRABAJADOR.ValorCredito * (TRABAJADOR.SueldoIntegrado * (CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIAS").Total)) / 100
                ElseIf TRABAJADOR.TipoCredito = 2 Then
                    Dim dia As Integer
                    Dim Nueva_Fecha As Integer
                    dia = System.DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
                    Nueva_Fecha = DiasBimestre_(PERIODO.FechaInicial)
                    ' For example, 3100 a month in a 31-day month over 7 days gives 100 × 7 + 2 =
                    ' 702.
                    CONCEPTOS("65").Total = TRABAJADOR.ValorCredito / dia * (CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIAS").Total - CONCEPTOS("DINCAP").Total) + 2
                ElseIf TRABAJADOR.TipoCredito = 3 Then
                    Dim dia As Integer
                    Dim Salario_Minimo As Double
                    Dim Nueva_Fecha As Integer
                    dia = System.DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
                    Nueva_Fecha = DiasBimestre_(PERIODO.FechaInicial)
                    Salario_Minimo = gPARAMS02.SalarioMinimoDf
                    ' Same proration with the amount given as ValorCredito times SalarioMinimoDf.
                    CONCEPTOS("65").Total = Salario_Minimo * TRABAJADOR.ValorCredito / dia * (CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DIAS").Total - CONCEPTOS("DINCAP").Total) + 3.5
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_65_PRESTAMOS_INFONAVIT_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Other deductions from the first nonzero of Cap1, Cap2, Cap3; otherwise the incoming Total
    ''' stays.
    ''' </summary>
    Public Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("69").Cap1 <> 0 Then
                CONCEPTOS("69").Total = CONCEPTOS("69").Cap1
            ElseIf CONCEPTOS("69").Cap2 <> 0 Then
                CONCEPTOS("69").Total = CONCEPTOS("69").Cap2
            ElseIf CONCEPTOS("69").Cap3 <> 0 Then
                CONCEPTOS("69").Total = CONCEPTOS("69").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Employee receivable from the first nonzero capture; otherwise unchanged.
    ''' </summary>
    Public Function d_70_CXC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("70").Cap1 <> 0 Then
                CONCEPTOS("70").Total = CONCEPTOS("70").Cap1
            ElseIf CONCEPTOS("70").Cap2 <> 0 Then
                CONCEPTOS("70").Total = CONCEPTOS("70").Cap2
            ElseIf CONCEPTOS("70").Cap3 <> 0 Then
                CONCEPTOS("70").Total = CONCEPTOS("70").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_70_CXC_EMPLEADOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction "70A" from the first nonzero capture; otherwise unchanged.
    ''' </summary>
    Public Function d_70A_DEDUCCION_BLANCOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("70A").Cap1 <> 0 Then
                CONCEPTOS("70A").Total = CONCEPTOS("70A").Cap1
            ElseIf CONCEPTOS("70A").Cap2 <> 0 Then
                CONCEPTOS("70A").Total = CONCEPTOS("70A").Cap2
            ElseIf CONCEPTOS("70A").Cap3 <> 0 Then
                CONCEPTOS("70A").Total = CONCEPTOS("70A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_70A_DEDUCCION_BLANCOS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction "70B" from the first nonzero capture; otherwise unchanged.
    ''' </summary>
    Public Function d_70B_DEDUCCION_MOBILIARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("70B").Cap1 <> 0 Then
                CONCEPTOS("70B").Total = CONCEPTOS("70B").Cap1
            ElseIf CONCEPTOS("70B").Cap2 <> 0 Then
                CONCEPTOS("70B").Total = CONCEPTOS("70B").Cap2
            ElseIf CONCEPTOS("70B").Cap3 <> 0 Then
                CONCEPTOS("70B").Total = CONCEPTOS("70B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_70B_DEDUCCION_MOBILIARIO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction "70C" from the first nonzero capture; otherwise unchanged.
    ''' </summary>
    Public Function d_70C_DEDUCCION_ROPERIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("70C").Cap1 <> 0 Then
                CONCEPTOS("70C").Total = CONCEPTOS("70C").Cap1
            ElseIf CONCEPTOS("70C").Cap2 <> 0 Then
                CONCEPTOS("70C").Total = CONCEPTOS("70C").Cap2
            ElseIf CONCEPTOS("70C").Cap3 <> 0 Then
                CONCEPTOS("70C").Total = CONCEPTOS("70C").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_70C_DEDUCCION_ROPERIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction "70D" from the first nonzero capture; otherwise unchanged.
    ''' </summary>
    Public Function d_70D_DEDUCCION_EQUIPO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("70D").Cap1 <> 0 Then
                CONCEPTOS("70D").Total = CONCEPTOS("70D").Cap1
            ElseIf CONCEPTOS("70D").Cap2 <> 0 Then
                CONCEPTOS("70D").Total = CONCEPTOS("70D").Cap2
            ElseIf CONCEPTOS("70D").Cap3 <> 0 Then
                CONCEPTOS("70D").Total = CONCEPTOS("70D").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_70D_DEDUCCION_EQUIPO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction "70E" from the first nonzero capture; otherwise unchanged.
    ''' </summary>
    Public Function d_70E_DEDUCCION_CERRAJERIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("70E").Cap1 <> 0 Then
                CONCEPTOS("70E").Total = CONCEPTOS("70E").Cap1
            ElseIf CONCEPTOS("70E").Cap2 <> 0 Then
                CONCEPTOS("70E").Total = CONCEPTOS("70E").Cap2
            ElseIf CONCEPTOS("70E").Cap3 <> 0 Then
                CONCEPTOS("70E").Total = CONCEPTOS("70E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_70E_DEDUCCION_CERRAJERIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Discount "70F": the first nonzero capture, otherwise the installments of all balance records
    ''' with key "70F" added onto the current Total.
    ''' </summary>
    Public Function d_70F_DESCUENTO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mCONCEPTO_SALDO As CLS_SALDOS_COLLECTION)
        Try
            Dim CONCEPTOS As CLS_SALDOS
            Dim CONCEPTO1 = mCONCEPTOS

            If CONCEPTO1("70F").Cap1 <> 0 Then
                CONCEPTO1("70F").Total = CONCEPTO1("70F").Cap1
            ElseIf CONCEPTO1("70F").Cap2 <> 0 Then
                CONCEPTO1("70F").Total = CONCEPTO1("70F").Cap2
            ElseIf CONCEPTO1("70F").Cap3 <> 0 Then
                CONCEPTO1("70F").Total = CONCEPTO1("70F").Cap3
            Else
                ' Without balance records the entry keeps its Total.
                If mCONCEPTO_SALDO Is Nothing Then : Exit Try : End If

                For Each CONCEPTOS In mCONCEPTO_SALDO
                    If CONCEPTOS.ClaveConcepto.Trim = "70F" Then
                        mCONCEPTOS("70F").Total += CONCEPTOS.Descuento
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_70F_DESCUENTO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Phone deduction from the first nonzero capture; otherwise unchanged.
    ''' </summary>
    Public Function d_72_DESC_TELEFONOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("72").Cap1 <> 0 Then
                CONCEPTOS("72").Total = CONCEPTOS("72").Cap1
            ElseIf CONCEPTOS("72").Cap2 <> 0 Then
                CONCEPTOS("72").Total = CONCEPTOS("72").Cap2
            ElseIf CONCEPTOS("72").Cap3 <> 0 Then
                CONCEPTOS("72").Total = CONCEPTOS("72").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_72_DESC_TELEFONOS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Alimony deduction: Cap1 when captured, otherwise the amount
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia returns from the earnings, tax, tax-refund,
    ''' social-security and "NOGR" totals. It must run after those deductions and after "PERC" has
    ''' been summed.
    ''' </summary>
    Public Function d_73_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim PERIODO = mPERIODO

            If CONCEPTOS("73").Capturado Then
                CONCEPTOS("73").Total = CONCEPTOS("73").Cap1
            Else
                ' The worker's basic record is loaded first; the calculation below is given keys,
                ' not the worker object.
                TRABAJADOR.LoadKardexBasico()
                CONCEPTOS("73").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(TRABAJADOR.ClaveCompania, TRABAJADOR.Clave, PERIODO.TipoNomina, PERIODO.Clave, CONCEPTOS("PERC").Total, CONCEPTOS("51").Total, CONCEPTOS("51A").Total, CONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, CONCEPTOS("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_73_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Absence deduction for captured entries: the first nonzero Cap is a day count priced at
    ''' SueldoDiario, otherwise 0.
    ''' </summary>
    Public Function d_74_FALTAS_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Integer

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("74").Capturado Then
                If CONCEPTOS("74").Cap1 <> 0 Then
                    CONCEPTOS("74").Total = CONCEPTOS("74").Cap1 * TRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("74").Cap2 <> 0 Then
                    CONCEPTOS("74").Total = CONCEPTOS("74").Cap2 * TRABAJADOR.SueldoDiario
                ElseIf CONCEPTOS("74").Cap3 <> 0 Then
                    CONCEPTOS("74").Total = CONCEPTOS("74").Cap3 * TRABAJADOR.SueldoDiario
                Else
                    CONCEPTOS("74").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_74_FALTAS_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rounds net pay to a whole amount and books the difference as a deduction "REDO". Cash
    ''' payments ("EFECTIVO") round "TOTA"; all other payment types round "CHEQ".
    ''' </summary>
    Public Overridable Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim Redondeo As Double
            Dim Decimales As Double

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                ' Math.Round with no mode rounds a midpoint to even; 1234.56 becomes 1235 and the
                ' difference −0.44 goes to "REDO", while 1234.40 gives 1234 and 0.40.
                Redondeo = Math.Round(CONCEPTOS("TOTA").Total, 0)
                Decimales = CONCEPTOS("TOTA").Total - Redondeo
                Decimales = Math.Round(Decimales, 2)
                CONCEPTOS("REDO").Total = Decimales
                CONCEPTOS("TOTA").Total = Redondeo
                ' "REDO" is added to "DEDU" only here, since c_DEDU_DEDUCCIONES_ leaves it out of
                ' its sum.
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
            Else
                Redondeo = Math.Round(CONCEPTOS("CHEQ").Total, 0)
                Decimales = CONCEPTOS("CHEQ").Total - Redondeo
                Decimales = Math.Round(Decimales, 2)
                CONCEPTOS("REDO").Total = Decimales
                CONCEPTOS("CHEQ").Total = Redondeo
                CONCEPTOS("DEDU").Total += CONCEPTOS("REDO").Total
            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Social-welfare earning mirroring the vouchers in "45": exempt up to the minimum-wage value
    ''' times days paid (fractional part dropped), with the rest added to "PGR1". Needs
    ''' p_45_VALES_DESPENSA_ to have run.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimo As Double

            Dim Dias_actuales As Integer
            ' Days are stored as an Integer, so fractional day counts are rounded.
            Dias_actuales = CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total

            SalarioMinimo = GetSalarioMinimo_(TRABAJADOR, PERIODO) * Dias_actuales
            SalarioMinimo = Math.Truncate(CDec(SalarioMinimo))

            CONCEPTOS("49").Total = CONCEPTOS("45").Total
            ' For example, vouchers of 1400 against a limit of 1400 are fully exempt; vouchers of
            ' 1500 would leave 100 taxable.
            Dim nExento As Double = IIf(CONCEPTOS("49").Total <= SalarioMinimo, CONCEPTOS("49").Total, SalarioMinimo)
            CONCEPTOS("EX49").Total = nExento
            CONCEPTOS("EXEN").Total += CONCEPTOS("EX49").Total
            CONCEPTOS("PGR1").Total += CONCEPTOS("49").Total - CONCEPTOS("EX49").Total
            CONCEPTOS("49").Exento = nExento
            CONCEPTOS("49").Gravado = CONCEPTOS("49").Total - CONCEPTOS("49").Exento

        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Worked days. A capture (or nonzero Cap1) sets them directly; otherwise they are the worker's
    ''' DiasTrabajados minus vacation days, except that "CA", "CB" and "CC" workers at month end
    ''' under PagoConfianza are set to 15 when both the period and the worked days exceed 15.
    ''' Vacation days must already be in "DIAS", so c_DIAS_DIAS_VACACIONES_ runs first.
    ''' </summary>
    Public Overridable Function c_DVIG_DIAS_TRABAJADOR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            If CONCEPTOS("DVIG").Cap1 <> 0 Or CONCEPTOS("DVIG").Capturado Then
                CONCEPTOS("DVIG").Total = CONCEPTOS("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then
                    If (TRABAJADOR.TipoTrabajador.Trim = "CA" Or TRABAJADOR.TipoTrabajador.Trim = "CB" Or TRABAJADOR.TipoTrabajador.Trim = "CC") And PERIODO.IsMesFin Then
                        ' Both conditions must hold; a 16-day period with exactly 15 worked days
                        ' falls to the subtraction instead.
                        If PERIODO.Dias >= 15 And TRABAJADOR.DiasTrabajados > 15 Then
                            CONCEPTOS("DVIG").Total = 15
                        Else
                            ' For example, 7 worked days with 2 of them vacation give 5.
                            CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DIAS").Total
                        End If
                    Else
                        CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DIAS").Total
                    End If
                Else
                    CONCEPTOS("DVIG").Total = TRABAJADOR.DiasTrabajados - CONCEPTOS("DIAS").Total
                End If
            End If
            ' Negative results are raised to 0.
            If CONCEPTOS("DVIG").Total < 0 Then : CONCEPTOS("DVIG").Total = 0 : End If
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Vacation days: a capture or nonzero Cap1 sets them; otherwise the worker's DiasVacaciones
    ''' when positive, and the incoming Total when not.
    ''' </summary>
    Public Function c_DIAS_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS
            Dim DiasVaca As Integer

            If CONCEPTOS("DIAS").Cap1 <> 0 Or CONCEPTOS("DIAS").Capturado Then
                CONCEPTOS("DIAS").Total = CONCEPTOS("DIAS").Cap1
            Else
                DiasVaca = TRABAJADOR.DiasVacaciones
                If DiasVaca > 0 Then
                    CONCEPTOS("DIAS").Total = DiasVaca
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIAS_DIAS_VACACIONES_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Absence days: the worker's own count, plus captured extra days that are also taken off
    ''' "DVIG", so it must run after c_DVIG_DIAS_TRABAJADOR_.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR = mTRABAJADOR
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DAUS").Cap1 <> 0 Or CONCEPTOS("DAUS").Capturado Then
                ' For example, "DVIG" 7, Cap1 1 and 1 recorded absence give "DAUS" 2 and "DVIG" 6.
                CONCEPTOS("DAUS").Total = CONCEPTOS("DAUS").Cap1 + TRABAJADOR.DiasAusentismo
                CONCEPTOS("DVIG").Total -= CONCEPTOS("DAUS").Cap1
            Else
                CONCEPTOS("DAUS").Total = TRABAJADOR.DiasAusentismo
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rest days copied from the worker; d_54_ALIMENTOS_ subtracts them from meal days.
    ''' </summary>
    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Incapacity days: a capture sets them and takes them off "DVIG"; otherwise the worker's own
    ''' count is used without changing "DVIG".
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS

            If CONCEPTOS("DINCAP").Cap1 <> 0 Or CONCEPTOS("DINCAP").Capturado Then
                CONCEPTOS("DINCAP").Total = CONCEPTOS("DINCAP").Cap1
                CONCEPTOS("DVIG").Total -= CONCEPTOS("DINCAP").Cap1
            Else
                CONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Employer social-security provision, computed like d_52_IMSS_01_ but from the employer rate
    ''' columns of the newest dbPORCIMSS row and the worker's risk rate from gdtREgPATRONALES. Seven
    ''' components over days paid are summed into "PIMSP"; the capped component is also stored in
    ''' "PROIV", and "PROCV" is set to 0.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim TRABAJADOR As CLS_TRABAJADORc

        Try
            TRABAJADOR = mTRABAJADOR
            Dim PERIODO = mPERIODO
            Dim CONCEPTOS = mCONCEPTOS
            Dim DescuentoIMSS As Double
            Dim nCesantiaVejez As Double
            Dim nCuotaFija As Double
            Dim nPrestacionesDinero As Double
            Dim nGastosMedicos As Double
            Dim SalarioIntegrado As Double
            Dim SalarioIntegrado5 As Double
            Dim Factor_Porcentaje_fijo As Double
            Dim Factor_Porcentaje_prestamo_dinero As Double
            Dim Factor_Porcentaje_Cv_Patron As Double
            Dim Factor_Porcentaje_Cv_Sn_Patron As Double
            Dim SalarioMinimo As Double
            Dim SalarioCVSnPatron As Double

            SalarioMinimo = gPARAMS02.SalarioMinimoDf
            SalarioIntegrado = TRABAJADOR.SueldoIntegrado
            ' Despite the name, this threshold is 3 minimum wages.
            SalarioIntegrado5 = SalarioMinimo * 3
            ' Threshold of 25 minimum wages for capping the base of one component.
            SalarioCVSnPatron = SalarioMinimo * 25

            ' Newest rate row dated up to now; with none, every rate stays 0.
            Dim DePORCIMSS As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If DePORCIMSS.Length > 0 Then
                With DePORCIMSS(0)
                    nCesantiaVejez = CDbl(.Item("cfp"))
                    nCuotaFija = CDbl(.Item("cpp"))
                    nPrestacionesDinero = CDbl(.Item("pdp"))
                    nGastosMedicos = CDbl(.Item("crpp"))
                    Factor_Porcentaje_fijo = CDbl(.Item("ivp"))
                    Factor_Porcentaje_Cv_Patron = CDbl(.Item("guard"))
                    Factor_Porcentaje_prestamo_dinero = CDbl(.Item("ivst"))
                End With
            End If
            ' The worker's risk rate comes from the first matching row, or 0 without one.
            Dim DePatronales As DataRow() = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "'")
            If DePatronales.Length > 0 Then
                Factor_Porcentaje_Cv_Sn_Patron = DePatronales(0).Item("RIESGO_TRABAJO")
            Else
                Factor_Porcentaje_Cv_Sn_Patron = 0
            End If

            ' *************
            ' * Descuento *
            ' *************
            Dim nDiasCalculoImss01 As Double = CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total

            ' This component rates the minimum wage, not the worker's wage, per day paid.
            DescuentoIMSS = ((SalarioMinimo * nDiasCalculoImss01) * (nCesantiaVejez / 100))
            Dim DescuentoCuotaFija As Double
            If SalarioIntegrado > SalarioIntegrado5 Then
                ' Only the integrated wage above 3 minimums is rated: 800 against 600 over 7 days
                ' at 1.1% gives 15.4.
                DescuentoCuotaFija = ((SalarioIntegrado - (SalarioIntegrado5)) * nDiasCalculoImss01 * (nCuotaFija / 100))
            Else
                DescuentoCuotaFija = 0
            End If
            Dim DescuentoPrestacionesPesos As Double
            DescuentoPrestacionesPesos = (SalarioIntegrado * nDiasCalculoImss01) * (nPrestacionesDinero / 100)
            Dim DescuentoGastosMedicos As Double
            DescuentoGastosMedicos = (SalarioIntegrado * nDiasCalculoImss01) * (nGastosMedicos / 100)
            Dim Pr_RT As Double
            Pr_RT = (SalarioIntegrado * nDiasCalculoImss01) * (Factor_Porcentaje_Cv_Sn_Patron / 100)
            Dim DescuentoINFONAVIT As Double
            ' At or above 25 minimums, the base becomes the minimum wage times the ivst multiple.
            If SalarioIntegrado >= SalarioCVSnPatron Then
                DescuentoINFONAVIT = (SalarioMinimo * Factor_Porcentaje_prestamo_dinero * nDiasCalculoImss01) * (Factor_Porcentaje_fijo / 100)
            Else
                DescuentoINFONAVIT = (SalarioIntegrado * nDiasCalculoImss01) * (Factor_Porcentaje_fijo / 100)
            End If
            Dim DescuentoGuarderias As Double
            DescuentoGuarderias = (SalarioIntegrado * nDiasCalculoImss01) * (Factor_Porcentaje_Cv_Patron / 100)

            CONCEPTOS("PROIV").Total = DescuentoINFONAVIT
            CONCEPTOS("PROCV").Total = 0
            CONCEPTOS("PIMSP").Total = DescuentoIMSS + DescuentoCuotaFija + DescuentoPrestacionesPesos + DescuentoGastosMedicos + Pr_RT + DescuentoINFONAVIT + DescuentoGuarderias

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Employer housing-fund provision: a retirement rate on the integrated wage plus two rates
    ''' whose base is capped at ivst minimum wages once the integrated wage reaches 25 minimums;
    ''' rate columns holding DBNull count as 0.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim SalarioMinimo As Double
            Dim SalarioIntegrado5 As Double
            Dim Factor_Porcentaje_Cv_Patron As Double
            Dim Factor_Porcentaje_Cv_Sn_Patron As Double
            Dim Factor_Porcentaje_prestamo_dinero As Double
            Dim Factor_Porcentaje_Cv_Sn_Patron_preet_din As Double

            SalarioMinimo = gPARAMS02.SalarioMinimoDf
            ' Despite the name, this is the 25-minimum threshold.
            SalarioIntegrado5 = SalarioMinimo * 25
            Dim DePORCIMSS As DataRow() = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
            If DePORCIMSS.Length > 0 Then
                Dim drPorcImss As DataRow = DePORCIMSS(0)
                Factor_Porcentaje_Cv_Sn_Patron = IIf(Not IsDBNull(drPorcImss.Item("retiro")), drPorcImss.Item("retiro"), 0)
                Factor_Porcentaje_Cv_Patron = IIf(Not IsDBNull(drPorcImss.Item("cvp")), drPorcImss.Item("cvp"), 0)
                Factor_Porcentaje_prestamo_dinero = IIf(Not IsDBNull(drPorcImss.Item("APINF")), drPorcImss.Item("APINF"), 0)
                Factor_Porcentaje_Cv_Sn_Patron_preet_din = IIf(Not IsDBNull(drPorcImss.Item("ivst")), drPorcImss.Item("ivst"), 0)
            End If

            Dim Pr_Info_re As Double
            ' For example, SueldoIntegrado 500 over 7 days at 2% gives 70.
            Pr_Info_re = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * (Factor_Porcentaje_Cv_Sn_Patron / 100)
            Dim Pr_Infonavit_patron As Double
            Dim Pr_Infonavit_trabaj As Double
            ' At or above the threshold both rates use the capped base; below it they use the
            ' integrated wage.
            If mTRABAJADOR.SueldoIntegrado >= SalarioIntegrado5 Then
                Pr_Infonavit_patron = SalarioMinimo * Factor_Porcentaje_Cv_Sn_Patron_preet_din * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * (Factor_Porcentaje_Cv_Patron / 100)
                Pr_Infonavit_trabaj = SalarioMinimo * Factor_Porcentaje_Cv_Sn_Patron_preet_din * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * (Factor_Porcentaje_prestamo_dinero / 100)
            Else
                Pr_Infonavit_patron = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * (Factor_Porcentaje_Cv_Patron / 100)
                Pr_Infonavit_trabaj = mTRABAJADOR.SueldoIntegrado * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * (Factor_Porcentaje_prestamo_dinero / 100)
            End If

            CONCEPTOS("PINFP").Total = Pr_Info_re + Pr_Infonavit_patron + Pr_Infonavit_trabaj

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Provision of year-end bonus: the bonus days for the worker's type and seniority, from
    ''' dbTIPOSINTEGRACION, prorated over 365 days and priced at SueldoDiario for the days paid;
    ''' without a matching row the provision is 0.
    ''' </summary>
    Public Function c_PROAG_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim aguinaldo As Double
            Dim antiguedad As Integer
            ' Seniority counts calendar-year boundaries plus one: a hire late in one year and a
            ' period ending early the next year give 1 + 1 = 2.
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DeTipoFactor As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If DeTipoFactor.Length > 0 Then
                aguinaldo = CInt(DeTipoFactor(0).Item("dias_aguinaldo"))
                ' For example, 15 bonus days with a daily wage of 365 over 7 days give 15 / 365 ×
                ' 7 × 365 = 105.
                aguinaldo = aguinaldo / 365 * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PROAG").Total = aguinaldo
        Catch ex As Exception
            MessageBox.Show("c_PROAG_PROVISION_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Provision of vacations, built like the bonus provision but from the dias_vacaciones column.
    ''' </summary>
    Public Function c_PROPV_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vacaciones As Double
        Try
            Dim CONCEPTOS = mCONCEPTOS
            Dim antiguedad As Integer
            antiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            Dim DeTipoFactor As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & antiguedad & "'")
            If DeTipoFactor.Length > 0 Then
                vacaciones = CInt(DeTipoFactor(0).Item("dias_vacaciones"))
                vacaciones = vacaciones / 365 * (CONCEPTOS("DVIG").Total + CONCEPTOS("DIAS").Total + CONCEPTOS("DPEND").Total) * mTRABAJADOR.SueldoDiario
            End If
            CONCEPTOS("PROPV").Total = vacaciones
        Catch ex As Exception
            MessageBox.Show("c_PROPV_PROVISION_VACACIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds "PERC" from scratch as the sum of every earning ("P") marked Totaliza, replacing
    ''' the running additions made by earlier methods.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_CONCEPTO

        Try
            mCONCEPTOS("PERC").Total = 0

            For Each CONCEPTOS In mCONCEPTOS
                If CONCEPTOS.TipoConcepto.Trim = "P" And CONCEPTOS.Totaliza = True Then
                    mCONCEPTOS("PERC").Total += CONCEPTOS.Total
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rebuilds "DEDU" as the sum of every deduction ("D") marked Totaliza.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_CONCEPTO

        Try
            mCONCEPTOS("DEDU").Total = 0

            For Each CONCEPTOS In mCONCEPTOS
                If CONCEPTOS.TipoConcepto.Trim = "D" And CONCEPTOS.Totaliza = True Then
                    ' "REDO" is left out because d_REDO_REDONDEO_ adds it to "DEDU" itself after
                    ' rounding.
                    If CONCEPTOS.Clave.Trim <> "REDO" Then
                        mCONCEPTOS("DEDU").Total += CONCEPTOS.Total
                    End If
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("d_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay for card or check payments (case-insensitive): earnings minus deductions; other
    ''' payment types leave "CHEQ" unchanged.
    ''' </summary>
    Public Overridable Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                Dim CONCEPTOS = mCONCEPTOS
                CONCEPTOS("CHEQ").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Net pay for cash payments, written to "TOTA" with the same difference.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                Dim CONCEPTOS = mCONCEPTOS
                CONCEPTOS("TOTA").Total = CONCEPTOS("PERC").Total - CONCEPTOS("DEDU").Total
            End If

        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Rebuilds "EXEN" as the sum of Exento over every entry marked Totaliza, replacing the running
    ''' exempt sums built by the earning methods.
    ''' </summary>
    Public Function c_EXEN_ExentosNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim CONCEPTOS As CLS_CONCEPTO
        Dim totExento As Double

        Try
            totExento = 0
            For Each CONCEPTOS In mCONCEPTOS
                If CONCEPTOS.Totaliza = True Then : totExento += CONCEPTOS.Exento : End If
            Next
            mCONCEPTOS("EXEN").Total = totExento

        Catch ex As Exception
            MessageBox.Show("c_EXEN_ExentosNomina : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the three taxable sums from Gravado fields by Reglamento: 80 into "PGR1", 86 into
    ''' "PGR2", 79 into "PGR3"; entries with any other value are not counted. This replaces the
    ''' running additions, so the tax steps must run after it.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_CONCEPTO
        Dim Total01, Total02, Total03 As Double

        Try
            Total01 = 0
            Total02 = 0
            Total03 = 0
            For Each CONCEPTOS In mCONCEPTOS
                Select Case CONCEPTOS.Reglamento
                    Case 80
                        Total01 += CONCEPTOS.Gravado
                    Case 86
                        Total02 += CONCEPTOS.Gravado
                    Case 79
                        Total03 += CONCEPTOS.Gravado
                End Select
            Next
            mCONCEPTOS("PGR1").Total = Total01
            mCONCEPTOS("PGR2").Total = Total02
            mCONCEPTOS("PGR3").Total = Total03
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Payroll-based charge: each earning listed in gPARAMS02.Conceptos2pSn with a nonzero Total
    ''' and Totaliza contributes Total times gPARAMS02._2PorcientoSobreNomina to "2%SN", which
    ''' starts from 0.
    ''' </summary>
    Public Function c_2pSn_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim CONCEPTOS As CLS_CONCEPTO
        Dim cClaves As String

        Try
            mCONCEPTOS("2%SN").Total = 0
            For Each CONCEPTOS In mCONCEPTOS

                ' Commas on both sides match a whole listed key: ",1," is not found inside
                ' ",01,".
                cClaves = "," & CONCEPTOS.Clave.Trim & ","

                ' Spaces are stripped from the parameter list; InStr returns the match position,
                ' and with the Boolean terms combined by And a nonzero result counts as true.
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), cClaves) And CONCEPTOS.TipoConcepto.Trim = "P" And
                        CONCEPTOS.Total <> 0 And CONCEPTOS.Totaliza Then
                    ' For example, Total 1000 at a rate of 0.02 adds 20.
                    mCONCEPTOS("2%SN").Total += CONCEPTOS.Total * gPARAMS02._2PorcientoSobreNomina
                End If
            Next

        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For workers not being calculated: copies incapacity, vacation and absence days from the
    ''' worker and zeroes the net-pay entry that matches the payment type.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DIAS").Total = mTRABAJADOR.DiasVacaciones
            mCONCEPTOS("DAUS").Total = mTRABAJADOR.DiasAusentismo

            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = 0
            Else
                mCONCEPTOS("TOTA").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_NO_CALCULADO_INCAPACITADO : " & ex.Message)
        End Try

    End Function

    '---------------------------------------------------------------------------------------
    '-------------------------FORMULAS PARA CALCULO GENERAL---------------------------------
    '---------------------------------------------------------------------------------------

    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        ' Regular payroll run for one worker. Day counts come first, then earnings, then the
        ' totals and taxable sums are rebuilt, tax is chosen by table, deductions and provisions
        ' follow, and net pay is computed, rounded and charged. Workers with CalcularNomina off
        ' only get their day counts and a zero net pay.
        Try
            If mTRABAJADOR.CalcularNomina Then

                ' Vacation days before worked days, since worked days subtract them; absence and
                ' incapacity captures then take their days off "DVIG".
                c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Earnings read the day counts just set; p_01_SUELDO_ can still overwrite "DVIG"
                ' from a capture.
                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_02_SEPTIMO_DIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Overtime before double shifts, since it fills Cap1 of "15" for
                ' p_15_TURNOS_DOBLES_.
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Vacation premium after vacation pay, since its default is 25% of "20".
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                p_22_BONOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_71_DEVOLUCION_FONDO_AHORRO_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

                ' Vouchers must exist before their exempt share is worked out here.
                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Rebuilds earnings, exempt and taxable sums so tax sees final figures, whatever
                ' the running sums contained.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_ExentosNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Table "99" selects the month-projected calculation; any other key uses the table
                ' lookup directly.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If

                ' These extra tax steps read "PGR2" and "PGR3" built just above, and the 51B step
                ' may zero the regular tax in special periods.
                d_51B_REGLAMENTO_86(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51C_REGLAMENTO_79(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51D_AJUSTE_ISR_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Deductions come after tax because d_73_PENSION_ALIMENTICIA_ reads the tax and
                ' social-security totals.
                d_52_IMSS_01_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53C_CUOTA_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53A_POLIZA_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53B_CUOTA_INSCRIPCION_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_ANTICIPO_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_SEGURO_DE_VIDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Balance installments first, so the capture-based FONACOT step can either keep or
                ' replace their sum.
                d_64_SALDOS_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_65_PRESTAMOS_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


                d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70_CXC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70A_DEDUCCION_BLANCOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70B_DEDUCCION_MOBILIARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70C_DEDUCCION_ROPERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70D_DEDUCCION_EQUIPO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70E_DEDUCCION_CERRAJERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70F_DESCUENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_72_DESC_TELEFONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_73_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Provisions do not change net pay; they only read the day counts.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PROPV_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Earnings and deductions are summed again now that every deduction is in place.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Only one of the two net-pay entries is written, chosen by payment type.
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Rounding after net pay, since it adjusts the value just written and adds the
                ' difference to "DEDU".
                d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Runs last so it reads the final earning Totals.
                c_2pSn_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_PALLADIUM.ProcesarCalculo : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Year-end bonus run: only the bonus earning, then rebuilt totals, its extra tax (with a
    ''' captured "51D" override applied right after), two deductions and net pay. No rounding step
    ''' is applied.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then

                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_ExentosNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_51B_REGLAMENTO_86(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' Placed after d_51B_REGLAMENTO_86 so a captured annual adjustment replaces the
                ' computed "51B".
                d_51D_AjusteAnualIspt(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

                d_70F_DESCUENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_73_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_2pSn_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PALLADIUM.ProcesarCalculoAguinaldo : " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Savings-fund return run: interest and fund refunds, rebuilt totals, the receivable and
    ''' discount deductions and net pay; no tax or rounding step is applied.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro

        Try
            If mTRABAJADOR.CalcularNomina Then
                p_47_DEVOLUCION_INTERESES_FONDO_AHORRO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_47A_DEVOLUCION_INTERESES_FONDO_AHORRO_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_ExentosNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                d_70_CXC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70A_DEDUCCION_BLANCOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70B_DEDUCCION_MOBILIARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70C_DEDUCCION_ROPERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70D_DEDUCCION_EQUIPO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70E_DEDUCCION_CERRAJERIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_70F_DESCUENTO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

                d_72_DESC_TELEFONOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PALLADIUM.ProcesarCalculo : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU

    End Sub
    ''' <summary>
    ''' Special-period run that only re-sums entries already filled elsewhere and writes net pay for
    ''' card or check payments; cash net pay is not written here.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub
    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub

End Class
