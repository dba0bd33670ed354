' Computes payroll concept amounts for one worker and period by reading and writing entries of a
' concept collection keyed by short codes such as "01", "02", "DVIG", "79" and "PGR1". Most p_
' methods fill one concept's Total, Exento and Gravado, either from captured values (Capturado,
' Cap1 to Cap3) or from the worker's SueldoDiario, and add the taxable part into the running PGR1
' entry. The methods share state only through that collection, so call order matters: p_01_Sueldo
' sets or reads DVIG, and p_02_SeptimoDia then reads and extends it. p_10_HORAS_EXTRAS_ sums the
' overtime entries and splits double-rate, triple-rate, festivo and descanso pay into exempt and
' taxable parts through the private SUB_ helpers, each of which returns a four-slot array of
' total, exempt and taxable. Every method catches exceptions and shows them in a message box
' instead of rethrowing them.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraLogic.ExtClases

Imports LORVAVEX.ESPIRIT.LOGIC.Clases
Imports LORVAVEX.ESPIRIT.CALCULO.Interfaces
Imports LORVAVEX.ESPIRIT.CALCULO.Resoluciones
Imports LORVAVEX.ESPIRIT.CALCULO.Metodos

Partial Public Class CLS_MELRIVAN
    Implements I_FORMULARIO

#Region "Propiedades"
#End Region

#Region "Funciones Calculo de Conceptos"
    ''' <summary>
    ''' Concept 01 is days times SueldoDiario. When captured, a non-zero Cap1 is a day count that
    ''' also overwrites DVIG.Total, a non-zero Cap2 is a ready amount, and Total is 0 if neither is
    ''' set. When not captured, DVIG.Total supplies the days and concept 79's total is subtracted:
    ''' 15 days at 300 with 79 = 200 gives 4300. Exento is always 0, so the whole Total is taxable
    ''' and goes into PGR1.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            ' DVIG then holds the captured day count, which p_02_SeptimoDia reads
                            ' on its non-captured path.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ElseIf .Item("01").Cap2 <> 0 Then
                            ' Cap2 is an amount, not days, so DVIG is left as it was.
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' DVIG must already hold the day count before this method runs. It is
                        ' copied into Cap1 so the concept shows its days.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total - .Item("79").Total
                    End If
                    .Item("01").Exento = 0
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    .Item("PGR1").Total += .Item("01").Total
                End With
            End With

        Catch ex As Exception
            ' The error is only displayed, so later concept methods still run on whatever this
            ' method left in the collection.
            Windows.Forms.MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 02. On the non-captured path, Cap1 is DVIG.Total times 0.16666666666666674: DVIG 12
    ''' gives a Cap1 of about 2, and at SueldoDiario 300 with 79 = 0 that gives a Total of about
    ''' 600. Those days are added to DVIG and copied into DVIG.Cap1, so p_01_Sueldo must run first,
    ''' and later readers of DVIG see both sets of days. A captured Cap1 is a day count that also
    ''' raises DVIG, while Cap2 and Cap3 are amounts. This Total is not added to PGR1 here.
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' mCONCEPTOS("02") goes through the collection's default indexer and reaches the same
            ' entry that later lines read as Item("02").
            With mCONCEPTOS("02")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                Else
                    Dim mPRIMAD As Double = mCONCEPTOS.Item("DVIG").Total
                    .Cap1 = mPRIMAD * 0.16666666666666674
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario - mCONCEPTOS.Item("79").Total

                    ' DVIG.Total must be increased before it is mirrored into DVIG.Cap1, so both
                    ' hold the combined day count.
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                    mCONCEPTOS.Item("DVIG").Cap1 = mCONCEPTOS.Item("DVIG").Total
                End If
                mCONCEPTOS.Item("02").Exento = 0
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured non-zero Cap1 is used as a ready amount and is not multiplied by salary.
    ''' Otherwise the days come from DPXP.Total: 5 days at 300 gives 1500. Exento is 0, and the
    ''' result is not added to PGR1 here.
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario

                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' No Capturado check is made. The first non-zero of Cap1, Cap2 and Cap3 becomes Total. If all
    ''' three are zero, Total keeps the value it came in with, and that value is still added to
    ''' PGR1.
    ''' </summary>
    Public Function p_03_BonificacionAnual(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("03").Cap1 <> 0 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 <> 0 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 <> 0 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                .Item("03").Exento = 0
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_03_BONIFICACION_ANUAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is recalculated only for a captured, non-zero Cap1, as Cap1 times the global
    ''' gPARAMS02.CuartosExtras: 2 times 150 gives 300. In every other case the incoming Total is
    ''' kept and still added to PGR1.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 <> 0 Then
                        'tomara en cuenta los cuartos extras del mes
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                .Item("PGR1").Total += .Item("04").Total
                .Item("04").Exento = 0
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills DPEND (days) and concept 05 (days times SueldoDiario). A captured DPEND takes its Cap1
    ''' as the days. Otherwise days are derived only when PercPeriodoAnt is 0, the last movement is
    ''' "A" or "R", and its date falls within the previous period's start and end dates. Because the
    ''' condition uses And rather than AndAlso, all its parts are evaluated. If neither case
    ''' applies, DPEND and 05 keep their incoming totals.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    .Item("DPEND").Total = .Item("DPEND").Cap1
                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                ElseIf mTRABAJADOR.PercPeriodoAnt = 0 And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") _
                And mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt Then

                    ' Counts the days from the movement date to this period's start date: a
                    ' movement on the 10th and a period starting on the 16th give 6 days, and at
                    ' 300 a day concept 05 becomes 1800.
                    .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)

                    .Item("05").Cap1 = .Item("DPEND").Total
                    .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario

                End If

            End With
            ' These steps run after the With block on every path, so concept 05's total always
            ' reaches PGR1 whatever its source.
            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("05").Total
            mCONCEPTOS.Item("05").Exento = 0
            mCONCEPTOS.Item("05").Gravado = mCONCEPTOS.Item("05").Total - mCONCEPTOS.Item("05").Exento

        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same selection as p_03_BonificacionAnual: the first non-zero capture wins, and if
    ''' none is set the prior Total is kept. Exento is 0, and the Total is added to PGR1.
    ''' </summary>
    Public Function p_06_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("06").Cap1 <> 0 Then
                    '' tomara en cuenta solo los concepto de las comisiones del mes
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 <> 0 Then
                    '' tomara en cuenta solo los concepto de las comisiones del mes
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 <> 0 Then
                    '' tomara en cuenta solo los concepto de las comisiones del mes
                    .Item("06").Total = .Item("06").Cap3
                End If

                .Item("PGR1").Total += .Item("06").Total

                .Item("06").Exento = 0
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("p_06_COMISIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes a narrower parameter list than the other p_ methods and does nothing when no overtime
    ''' collection is passed. It zeroes 10, EX10, 11 and BIMS. It then either takes a captured
    ''' 10.Cap1 as the amount, or sums all entries and computes concepts 10 (double-rate hours), 11
    ''' (triple-rate hours), 17 (festivo) and 18 (descanso). IsSemanaTrunca chooses between the
    ''' Actuales and Anteriores fields. Exempt parts go to Exento and to EX10, EX17 and EX18,
    ''' taxable parts go to PGR1, and the EX totals are finally added to EXEN.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try
            Dim mMontoAnterior1 As Double
            Dim mMontoAnterior2 As Double

            Dim wHrsExtr As Double

            Dim mHrsExtDbs() As Double
            Dim mHrsExtTrs() As Double
            ' This array is the only one sized up front. Its zero slots let the descanso call read
            ' mHrsFstvo(1) even on paths where no festivo helper call ran.
            Dim mHrsFstvo(3) As Double
            Dim mHrsDscnso() As Double

            With mCONCEPTOS

                ' Only these four totals are reset. Concepts 17, 18, EX17 and EX18 keep their
                ' incoming values and are added onto.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("BIMS").Total = 0

                'mismos calculos para horas extras que con dias
                If .Item("10").Cap1 <> 0 Then
                    ' With a captured 10.Cap1, the Exento and Gravado of concept 10 are not
                    ' touched, and EX10 stays 0 when it is added to EXEN.
                    .Item("10").Total = .Item("10").Cap1
                Else
                    ' mCONCEPTOShp is a fresh aggregate. Each Descanso, Festivo and HorasExtra
                    ' field is summed over all entries, while ClavePeriodo and Semana end up
                    ' holding the last entry's values.
                    Dim mCONCEPTOShp As New CLS_TIEMPoEXTRA
                    Dim wPrimera As Boolean = True
                    For Each mCONCEPTOHp As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                        'Agrega los campos de descanso
                        mCONCEPTOShp.DescansoActuales += mCONCEPTOHp.DescansoActuales
                        mCONCEPTOShp.DescansoAnteriores += mCONCEPTOHp.DescansoAnteriores
                        mCONCEPTOShp.DescansoTotal += mCONCEPTOHp.DescansoTotal
                        'Agrega los campos de festivos
                        mCONCEPTOShp.FestivoActual += mCONCEPTOHp.FestivoActual
                        mCONCEPTOShp.FestivoAnteriores += mCONCEPTOHp.FestivoAnteriores
                        mCONCEPTOShp.FestivoTotal += mCONCEPTOHp.FestivoTotal
                        'Agrega los campos de hrx extras
                        mCONCEPTOShp.HorasExtraActuales += mCONCEPTOHp.HorasExtraActuales
                        mCONCEPTOShp.HorasExtraAnteriores += mCONCEPTOHp.HorasExtraAnteriores
                        mCONCEPTOShp.HorasExtraTotales += mCONCEPTOHp.HorasExtraTotales

                        'Otros campos
                        mCONCEPTOShp.ClavePeriodo = mCONCEPTOHp.ClavePeriodo
                        ' Counts how often Semana changes between consecutive entries,
                        ' starting from the first entry's Semana. Total is only a
                        ' scratch counter here and is set back to zero once the multiplier is
                        ' taken from it.
                        mCONCEPTOShp.Total += IIf(wPrimera OrElse mCONCEPTOShp.Semana = mCONCEPTOHp.Semana, 0, 1)
                        mCONCEPTOShp.Semana = mCONCEPTOHp.Semana
                        wPrimera = False
                    Next

                    'Variables
                    Dim mMontoAnterior As Double = 0
                    ' Hours up to this limit are paid at the double rate, and hours beyond it go
                    ' to concept 11 at the triple rate: 20 hours split into 18 double and 2
                    ' triple.
                    Dim wHrsMaximo As Integer = 18
                    ' Entries that all share one Semana give 1, and any change of Semana between
                    ' consecutive entries gives 2. For example, Semana values 10, 10, 11 give one
                    ' change and a value of 2. The value is passed to the helpers as nExentos and
                    ' multiplies their exempt cap.
                    Dim wDobleEspecial As Double = IIf(mCONCEPTOShp.Total > 0, 2, 1)

                    mCONCEPTOShp.Total = 0

                    ' The not-truncated branch uses the Actuales fields. The Else branch repeats
                    ' the same steps on the Anteriores fields.
                    If Not mCONCEPTOShp.IsSemanaTrunca Then
                        If mCONCEPTOShp.HorasExtraActuales > wHrsMaximo Then
                            wHrsExtr = wHrsMaximo

                            ' MontoAnterior is passed as 0. Exento_UMA decides whether the cap is
                            ' based on UMA_Diario or on SalarioMinimoDf.
                            mHrsExtDbs = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wHrsExtr, 0, wDobleEspecial, .Item("10").Exento_UMA)

                            ' Cap1 and the totals are increased rather than set. Total was zeroed
                            ' above but Cap1 was not, so Cap1 adds onto any earlier value.
                            .Item("10").Cap1 += wHrsExtr
                            .Item("10").Total += mHrsExtDbs(0) 'gravado y exento
                            .Item("EX10").Total += mHrsExtDbs(1) 'exento
                            .Item("PGR1").Total += mHrsExtDbs(2) 'gravado

                            ' Gravado is recomputed from Total minus Exento, so Exento plus
                            ' Gravado always equals Total.
                            .Item("10").Exento += mHrsExtDbs(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            'Resto triples
                            wHrsExtr = mCONCEPTOShp.HorasExtraActuales - wHrsMaximo

                            ' A captured 11.Cap1 overrides the computed remainder as the
                            ' triple-hour count.
                            If .Item("11").Cap1 <> 0 Then
                                wHrsExtr = .Item("11").Cap1
                            End If

                            mHrsExtTrs = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, wHrsExtr)

                            .Item("11").Cap1 = wHrsExtr
                            .Item("11").Total += mHrsExtTrs(0)
                            .Item("PGR1").Total += mHrsExtTrs(2)


                            ' Triple-rate pay is fully taxable. The helper leaves the exempt slot
                            ' at 0, and its slot 2 goes into PGR1.
                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        Else

                            ' With 18 hours or fewer, all hours go to the double rate. Concept 11
                            ' is computed only when 11.Cap1 was captured.
                            wHrsExtr = mCONCEPTOShp.HorasExtraActuales

                            mHrsExtDbs = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wHrsExtr, 0, wDobleEspecial, .Item("10").Exento_UMA)

                            .Item("10").Cap1 += wHrsExtr
                            .Item("10").Total += mHrsExtDbs(0) 'gravado y exento
                            .Item("EX10").Total += mHrsExtDbs(1) 'exento
                            .Item("PGR1").Total += mHrsExtDbs(2) 'gravado

                            .Item("10").Exento += mHrsExtDbs(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            'Triples

                            If .Item("11").Cap1 <> 0 Then
                                wHrsExtr = .Item("11").Cap1

                                mHrsExtTrs = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, wHrsExtr)

                                .Item("11").Cap1 = wHrsExtr
                                .Item("11").Total += mHrsExtTrs(0)
                                .Item("PGR1").Total += mHrsExtTrs(2)

                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                            End If
                        End If

                        ' A captured 17.Cap1 is taken as the amount with no helper call and no
                        ' exempt split. In that case mHrsFstvo stays all zeros for the descanso
                        ' step.
                        If .Item("17").Cap1 <> 0 Then
                            .Item("17").Total = .Item("17").Cap1
                        Else
                            If .Item("17").Cap2 <> 0 Then
                                wHrsExtr = mCONCEPTOShp.FestivoActual

                                mHrsFstvo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wHrsExtr, mHrsExtDbs(1), wDobleEspecial, .Item("17").Exento_UMA)

                                ' Cap2 becomes Total, but EX17, 17.Exento and PGR1 still receive
                                ' the helper's exempt and taxable slots computed from
                                ' FestivoActual. Gravado is therefore Cap2 minus that exempt
                                ' amount.
                                .Item("17").Total = .Item("17").Cap2
                                .Item("EX17").Total += mHrsFstvo(1)
                                .Item("PGR1").Total += mHrsFstvo(2)

                                .Item("17").Exento += mHrsFstvo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            Else
                                wHrsExtr = mCONCEPTOShp.FestivoActual

                                mHrsFstvo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wHrsExtr, mHrsExtDbs(1), wDobleEspecial, .Item("17").Exento_UMA)

                                .Item("17").Cap1 += wHrsExtr
                                .Item("17").Total += mHrsFstvo(0)
                                .Item("EX17").Total += mHrsFstvo(1)
                                .Item("PGR1").Total += mHrsFstvo(2)

                                .Item("17").Exento += mHrsFstvo(1)
                                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                            End If
                        End If

                        wHrsExtr = mCONCEPTOShp.DescansoActuales

                        ' Descanso is always computed by the helper in this branch. The exempt
                        ' amounts already given to double hours and festivo are summed and passed
                        ' in.
                        mHrsDscnso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, wHrsExtr, mHrsExtDbs(1) + mHrsFstvo(1), wDobleEspecial, .Item("18").Exento_UMA)

                        .Item("18").Cap1 += wHrsExtr
                        .Item("18").Total += mHrsDscnso(0)
                        .Item("EX18").Total += mHrsDscnso(1)
                        .Item("PGR1").Total += mHrsDscnso(2)

                        .Item("18").Exento += mHrsDscnso(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    Else
                        ' The truncated week applies the same 18-hour split to
                        ' HorasExtraAnteriores. A captured 11.Cap1 is not checked on this path.
                        If mCONCEPTOShp.HorasExtraAnteriores > wHrsMaximo Then

                            wHrsExtr = wHrsMaximo

                            ' The helper is called twice here. The first result is held in the
                            ' mMontoAnterior variables and its exempt slot is passed to the second
                            ' call. Only the second call's result is posted.
                            mHrsExtDbs = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wHrsExtr, 0, wDobleEspecial, .Item("10").Exento_UMA)

                            mMontoAnterior = mHrsExtDbs(0)
                            mMontoAnterior1 = mHrsExtDbs(1)
                            mMontoAnterior2 = mHrsExtDbs(2)

                            mHrsExtDbs = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wHrsExtr, mMontoAnterior1, wDobleEspecial, .Item("10").Exento_UMA)

                            .Item("10").Cap1 += wHrsExtr
                            .Item("10").Total += mHrsExtDbs(0) 'gravado y exento
                            .Item("EX10").Total += mHrsExtDbs(1) 'exento
                            .Item("PGR1").Total += mHrsExtDbs(2) 'gravado

                            .Item("10").Exento += mHrsExtDbs(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                            wHrsExtr = mCONCEPTOShp.HorasExtraAnteriores - wHrsMaximo

                            mHrsExtTrs = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, wHrsExtr)

                            mMontoAnterior = mHrsExtTrs(0)
                            mMontoAnterior1 = mHrsExtTrs(1)
                            mMontoAnterior2 = mHrsExtTrs(2)

                            .Item("11").Cap1 = wHrsExtr
                            .Item("11").Total += mHrsExtTrs(0)
                            .Item("PGR1").Total += mHrsExtTrs(2)

                            .Item("11").Exento = 0
                            .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        Else
                            'Ninguna sale triple todas extras
                            wHrsExtr = mCONCEPTOShp.HorasExtraAnteriores

                            mHrsExtDbs = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wHrsExtr, 0, wDobleEspecial, .Item("10").Exento_UMA)

                            mMontoAnterior = mHrsExtDbs(0)
                            mMontoAnterior1 = mHrsExtDbs(1)
                            mMontoAnterior2 = mHrsExtDbs(2)

                            mHrsExtDbs = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, wHrsExtr, mMontoAnterior1, wDobleEspecial, .Item("10").Exento_UMA)

                            .Item("10").Cap1 += wHrsExtr
                            .Item("10").Total += mHrsExtDbs(0) 'gravado y exento
                            .Item("EX10").Total += mHrsExtDbs(1) 'exento
                            .Item("PGR1").Total += mHrsExtDbs(2) 'gravado

                            .Item("10").Exento += mHrsExtDbs(1)
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento

                        End If

                        ' In the truncated week only Cap2 overrides the festivo amount, and Cap1
                        ' is not checked. With Cap2 set, no helper call runs, Gravado uses the
                        ' Exento already on 17, and mHrsFstvo stays all zeros for descanso.
                        If .Item("17").Cap2 <> 0 Then
                            .Item("17").Total = .Item("17").Cap2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            wHrsExtr = mCONCEPTOShp.FestivoAnteriores

                            mHrsFstvo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wHrsExtr, mHrsExtDbs(1), wDobleEspecial, .Item("17").Exento_UMA)

                            mMontoAnterior = mHrsFstvo(0)
                            mMontoAnterior1 = mHrsFstvo(1)
                            mMontoAnterior2 = mHrsFstvo(2)

                            mHrsFstvo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, wHrsExtr, mMontoAnterior, wDobleEspecial, .Item("17").Exento_UMA)

                            .Item("17").Cap1 += wHrsExtr
                            .Item("17").Total += mHrsFstvo(0)
                            .Item("EX17").Total += mHrsFstvo(1)
                            .Item("PGR1").Total += mHrsFstvo(2)

                            .Item("17").Exento += mHrsFstvo(1)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If

                        ' Descanso uses DescansoAnteriores with the same two-call pattern. The
                        ' second call's result is posted to 18, EX18 and PGR1.
                        wHrsExtr = mCONCEPTOShp.DescansoAnteriores

                        mHrsDscnso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, wHrsExtr, mHrsExtDbs(1) + mHrsFstvo(1), wDobleEspecial, .Item("18").Exento_UMA)

                        mMontoAnterior = mHrsDscnso(0)
                        mMontoAnterior1 = mHrsDscnso(1)
                        mMontoAnterior2 = mHrsDscnso(2)

                        mHrsDscnso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, wHrsExtr, mMontoAnterior, wDobleEspecial, .Item("18").Exento_UMA)

                        .Item("18").Cap1 += wHrsExtr
                        .Item("18").Total += mHrsDscnso(0)
                        .Item("EX18").Total += mHrsDscnso(1)
                        .Item("PGR1").Total += mHrsDscnso(2)

                        .Item("18").Exento += mHrsDscnso(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                    End If
                End If

                'Add exentos
                .Item("EXEN").Total += .Item("EX10").Total
                ' EXEN grows by EX10, EX17 and EX18 on each run. EX17 and EX18 were not reset
                ' here, so any incoming values are included.
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            ' A failure part-way leaves some concepts updated and others not. The caller sees only
            ' the message box and no exception.
            Windows.Forms.MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Returns a four-slot array. Slot 0 is SueldoDiario / 8 * 3 * hours, slot 2 copies it as the
    ''' taxable amount, and slots 1 (exempt) and 3 stay 0. SueldoDiario 400 and 2 hours give 50 * 3
    ''' * 2 = 300 in slots 0 and 2. Zero or negative hours return all zeros. On an exception the
    ''' return value is Nothing, so the caller's indexing fails inside the caller's own Try.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                           , ByVal Horas As Double) As Double()
        Dim wTotal(3) As Double

        Try

            With mTRABAJADOR
                If Horas > 0 Then

                    wTotal(0) = .SueldoDiario / 8 * 3 * Horas
                    wTotal(2) = wTotal(0) 'gravado y exento

                    wTotal(2) = wTotal(0)
                End If
            End With

            SUB_HORAS_EXTRAS_TRIPLES_01_ = wTotal
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is SueldoDiario / 8 * 2 * hours. The exempt cap is a daily base times 5 times
    ''' nExentos, where the base is UMA_Diario when ExentoUMA is set and SalarioMinimoDf otherwise.
    ''' Slots are 0 = total, 1 = exempt and 2 = taxable. Zero or negative hours return all zeros,
    ''' and an exception returns Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                         , ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal Horas As Double _
                                         , ByVal MontoAnterior As Double _
                                         , ByVal nExentos As Integer _
                                         , ByVal ExentoUMA As Boolean) As Double()

        Dim wTotal(3) As Double
        Dim mExento As Double

        Try

            With mTRABAJADOR
                If Horas > 0 Then

                    ' nExentos receives the caller's 1-or-2 multiplier, so a change of Semana
                    ' doubles the cap.
                    mExento = (CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos)

                    wTotal(0) = (.SueldoDiario / 8 * 2 * Horas)

                    ' A salary at or below SalarioMinimoDf makes the whole amount exempt
                    ' regardless of the cap, and the taxable slot stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        wTotal(1) = wTotal(0)
                    Else

                        ' Exempt is half the amount, limited to the cap. SueldoDiario 400 and 9
                        ' hours give 900, and with a base of 100 and nExentos 1 the cap is 500, so
                        ' 450 is exempt and 450 taxable. At 18 hours, 1800 gives 500 exempt and
                        ' 1300 taxable.
                        If wTotal(0) / 2 <= mExento Then
                            wTotal(1) = wTotal(0) / 2
                            wTotal(2) = wTotal(0) / 2
                        Else
                            wTotal(1) = mExento
                            wTotal(2) = wTotal(0) - mExento
                        End If
                    End If
                End If
            End With

            SUB_HORAS_EXTRAS_DOBLES_P_ = wTotal
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same exempt rule and slot layout as the double-hours helper, but the amount is
    ''' SueldoDiario * 2 * days with no division by 8. SueldoDiario 400 and 1 day give 800, and with
    ''' a base of 100 and nExentos 2 the cap is 1000, so 400 is exempt and 400 taxable. Zero or
    ''' negative days return zeros.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc _
                                   , ByVal mPERIODO As CLS_PERIODO _
                                   , ByVal Dias As Double _
                                   , ByVal MontoAnterior As Double _
                                   , ByVal nExentos As Double _
                                   , ByVal ExentoUMA As Boolean) As Double()

        Dim wTotal(3) As Double
        Dim mExento As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then

                    mExento = (CDbl(IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * nExentos)

                    wTotal(0) = (.SueldoDiario * 2 * Dias)

                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        wTotal(1) = wTotal(0)
                    Else
                        If wTotal(0) / 2 <= mExento Then
                            wTotal(1) = wTotal(0) / 2
                            wTotal(2) = wTotal(0) / 2
                        Else
                            wTotal(1) = mExento
                            wTotal(2) = wTotal(0) - mExento
                        End If
                    End If
                End If
            End With

            SUB_DESCANSO_ = wTotal
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("SUB_DESCANSO_: " & ex.Message)
        End Try
    End Function

#End Region

End Class
