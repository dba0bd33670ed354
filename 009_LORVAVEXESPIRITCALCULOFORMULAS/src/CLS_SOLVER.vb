' Computes a worker's payroll concepts for one period by reading and writing entries of a shared
' concept collection keyed by codes such as "01", "DVIG" and "PGR1". Most methods set a concept's
' Total from captured values (Cap1, Cap2, Cap3) or derive it from day counts and the daily wage,
' then set Exento and Gravado and add to the running sum in "PGR1". Order matters because some
' methods read or change entries that others also use; for example p_02 adds to "DVIG", which p_01
' reads. The overtime method sums the time records, splits hours into double and triple pay, and
' passes the exempt amounts already used to the holiday and rest-day steps. Two private helpers
' return four-slot arrays holding the amount, the exempt part and the taxed part.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_SOLVER
    Implements I_FORMULARIO

#Region "PRIVATE"
    ''' <summary>
    ''' Pays the base salary into concept "01" and adds it to "PGR1". A nonzero Double in an If
    ''' counts as True, so each Cap field acts as a flag and a value at once. The whole amount is
    ''' taxed because Exento is always set to zero.
    ''' </summary>
    Public Function p_01_Sueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then 'CAPTURADO
                        If .Item("01").Cap1 Then
                            ' Captured days overwrite "DVIG", so later steps that read "DVIG" work
                            ' from the captured count.
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("01").Cap1
                        ' Cap2 is taken as a ready amount rather than days, and "DVIG" is left
                        ' unchanged.
                        ElseIf .Item("01").Cap2 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else 'SI NO ESTA CAPTURADO EL CONCEPTO
                        ' When nothing is captured, the days come from "DVIG". For example, DVIG 7
                        ' and SueldoDiario 300 give Cap1 7 and Total 2100. p_02 adds to "DVIG", so
                        ' if it ran before this method, its days would be paid here as well.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total
                    End If
                    'EXENTO
                    .Item("01").Exento = 0.0#

                    'GRAVADO
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento

                    'SUMA DE CONCEPTO
                    .Item("PGR1").Total += .Item("01").Total

                End With
            End With
        Catch ex As Exception
            ' Errors are only shown in a message box. Entries written before the failure keep
            ' their new values.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays the seventh day into concept "02". It either takes captured values or derives the days
    ''' as one sixth of "DVIG", and it adds those days back into "DVIG".
    ''' </summary>
    Public Function p_02_SeptimoDia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02")
                If .Capturado Then  'CAPTURADO
                    ' Captured days are priced at the daily wage and also added to "DVIG".
                    If .Cap1 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        mCONCEPTOS.Item("DVIG").Total += .Cap1
                    ' Cap2, and then Cap3, are taken as fixed amounts and do not change "DVIG".
                    ElseIf .Cap2 Then
                        .Total = .Cap2
                    ElseIf .Cap3 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else   'SI NO ESTA CAPTURADO EL CONCEPTO --- 16.6666666666667
                    ' One sixth of the days in force. For example, DVIG 6 gives Cap1 1.0 and a
                    ' Total of one daily wage, and DVIG then becomes 7.
                    .Cap1 = CDbl(mCONCEPTOS("DVIG").Total * CDbl(0.16666666666666674))
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("DVIG").Total += .Cap1
                End If
                'EXENTO
                mCONCEPTOS("02").Exento = 0.0#
                'GRAVADO
                mCONCEPTOS.Item("02").Gravado = mCONCEPTOS.Item("02").Total - mCONCEPTOS.Item("02").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SeptimoDia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays paternity leave into concept "02P". When nothing is captured, it uses the day count
    ''' held in "DPXP".
    ''' </summary>
    Public Function p_02P_PermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("02P")
                If .Capturado Then  'CAPTURADO
                    ' In this branch the captured Cap1 is used directly as the amount. In the
                    ' other branch Cap1 holds days.
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else   'SI NO ESTA CAPTURADO EL CONCEPTO
                    ' For example, DPXP 5 and SueldoDiario 300 give Cap1 5 and Total 1500.
                    .Cap1 = mCONCEPTOS.Item("DPXP").Total
                    .Total = mCONCEPTOS.Item("DPXP").Total * mTRABAJADOR.SueldoDiario
                End If
                'EXENTO
                .Exento = 0.0#
                'GRAVADO
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_02P_PermisoPaternidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 or Cap3 as the commission amount without checking
    ''' Capturado. If all three are zero, Total keeps the value it held on entry, and that value is
    ''' still added to "PGR1".
    ''' </summary>
    Public Function p_03_Comisiones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("03").Cap1 Then
                    .Item("03").Total = .Item("03").Cap1
                ElseIf .Item("03").Cap2 Then
                    .Item("03").Total = .Item("03").Cap2
                ElseIf .Item("03").Cap3 Then
                    .Item("03").Total = .Item("03").Cap3
                End If
                .Item("PGR1").Total += .Item("03").Total
                'EXENTO
                .Item("03").Exento = 0.0#
                'GRAVADO
                .Item("03").Gravado = .Item("03").Total - .Item("03").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays extra rooms into concept "04". The captured count is multiplied by the global rate in
    ''' gPARAMS02.CuartosExtras, and Cap2 is added as a lump amount.
    ''' </summary>
    Public Function p_04_CuartosExtras(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("04").Capturado Then
                    If .Item("04").Cap1 Then
                        ' For example, Cap1 3 with a rate of 50 gives 150, and a Cap2 of 20 then
                        ' makes 170.
                        .Item("04").Total = .Item("04").Cap1 * gPARAMS02.CuartosExtras
                    End If
                    ' When Cap1 is zero, Total is not reset first, so Cap2 is added to whatever
                    ' Total already held.
                    .Item("04").Total += .Item("04").Cap2 'sobre tiempo ... en cantidad total
                End If
                .Item("PGR1").Total += .Item("04").Total
                'EXENTO
                .Item("04").Exento = 0.0#
                'GRAVADO
                .Item("04").Gravado = .Item("04").Total - .Item("04").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays pending days into concept "05", with the day count kept in "DPEND". The days are either
    ''' captured or derived for a worker who was hired or rehired during the previous period without
    ''' being paid then.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("DPEND").Capturado Then
                    ' The captured day count is copied into "DPEND", into "05".Cap1, and priced at
                    ' the daily wage.
                    If .Item("DPEND").Cap1 Then
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        '---
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        '---
                    End If
                Else
                    ' The derivation applies only when there were no perceptions in the previous
                    ' period, the last movement code is "A" or "R", and its date falls within the
                    ' previous period, both ends included. Otherwise "05" keeps its entry values,
                    ' and they are still added to "PGR1".
                    If ((mTRABAJADOR.PercPeriodoAnt = 0) And (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R")) _
                        AndAlso ((DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaInicialPeriodoAnt) >= 0) _
                        And (DateTime.Compare(mTRABAJADOR.FechaUltimoMov, mTRABAJADOR.FechaFinalPeriodoAnt) <= 0)) Then
                        ' Counts the days from the movement date up to the start of this period.
                        ' For example, a movement on the 10th and a period starting on the 15th
                        ' give 5 days.
                        .Item("DPEND").Total = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaInicial)
                        '---
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        '---
                    End If
                End If
                'SUMA
                .Item("PGR1").Total += .Item("05").Total
                'EXENTO
                .Item("05").Exento = 0.0#
                'GRAVADO
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_03 for concept "06". The first nonzero Cap field wins, Capturado is not
    ''' checked, and the whole amount is taxed and added to "PGR1".
    ''' </summary>
    Public Function p_06_Destajos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("06").Cap1 Then
                    .Item("06").Total = .Item("06").Cap1
                ElseIf .Item("06").Cap2 Then
                    .Item("06").Total = .Item("06").Cap2
                ElseIf .Item("06").Cap3 Then
                    .Item("06").Total = .Item("06").Cap3
                End If
                .Item("PGR1").Total += .Item("06").Total
                'EXENTO
                .Item("06").Exento = 0.0#
                'GRAVADO
                .Item("06").Gravado = .Item("06").Total - .Item("06").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_06_DESTAJOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "07" takes Cap1 only when captured. Otherwise its existing Total is still summed
    ''' into "PGR1" as fully taxed.
    ''' </summary>
    Public Function p_07_NivelacionPuesto(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then
                    .Item("07").Total = .Item("07").Cap1
                End If
                .Item("PGR1").Total += .Item("07").Total
                'EXENTO
                .Item("07").Exento = 0.0#
                'GRAVADO
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_NivelacionPuesto_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept "08" follows the same pattern as "07": Cap1 when captured, otherwise the existing
    ''' Total, always fully taxed and added to "PGR1".
    ''' </summary>
    Public Function p_08_DescDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then
                    .Item("08").Total = .Item("08").Cap1
                End If
                .Item("PGR1").Total += .Item("08").Total
                'EXENTO
                .Item("08").Exento = 0.0#
                'GRAVADO
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_DescDespensa_() : " & ex.Message)
        End Try
    End Function

    ''' <summary> CALCULA HORAS EXTRAS </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Splits overtime into double hours ("10"), triple hours ("11"), holiday ("17") and rest
        ' day ("18"), with their exempt sums in "EX10", "EX17" and "EX18", which are finally added
        ' to "EXEN". Only the taxed part of doubles, holidays and rest days goes to "PGR1".
        Dim hData As CLS_TIEMPoEXTRA
        Dim MontoAnterior, MontoActual, TopeExentoDobles As Double
        Dim MontoAnteriorExtra, ExentoAnteriorExtra, GravadoAnteriorExtra As Double
        Dim nHoraExenta(), LimiteTriples(), nFestivo(), nDescanso() As Double
        Dim HrsActuales As Integer
        '--- HORAS EXTRAS ---
        'EXENTO 1.0
        'GRAVADO 2.0
        'TOTAL
        '--- TOPE EXENTO ---
        Dim ExentoAnterior, GravadoAnterior As Double

        ' With no time records, nothing is reset or computed.
        If mCONCEPTOSHrs IsNot Nothing Then

            Try
                ' Only Total is zeroed, and only for these four codes. Cap1 and Exento of "10",
                ' "17" and "18" are not reset, so the += below add to whatever they held on entry.
                With mCONCEPTOS
                    With .Item("10")
                        .Total = 0.0#
                    End With
                    With .Item("EX10")
                        .Total = 0.0#
                    End With
                    With .Item("11")
                        .Total = 0.0#
                    End With
                    With .Item("BIMS")
                        .Total = 0.0#
                    End With
                End With
                ' Accumulates every time record into one fresh object, so the hour thresholds
                ' below apply to the summed hours.
                hData = New CLS_TIEMPoEXTRA

                For Each mCONCEPTOSACT As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                    hData.DescansoActuales += mCONCEPTOSACT.DescansoActuales
                    hData.DescansoAnteriores += mCONCEPTOSACT.DescansoAnteriores
                    hData.DescansoTotal += mCONCEPTOSACT.DescansoTotal

                    hData.FestivoActual += mCONCEPTOSACT.FestivoActual
                    hData.FestivoAnteriores += mCONCEPTOSACT.FestivoAnteriores
                    hData.FestivoTotal += mCONCEPTOSACT.FestivoTotal

                    hData.HorasExtraActuales += mCONCEPTOSACT.HorasExtraActuales
                    hData.HorasExtraAnteriores += mCONCEPTOSACT.HorasExtraAnteriores
                    hData.HorasExtraTotales += mCONCEPTOSACT.HorasExtraTotales

                    ' After the loop, ClavePeriodo holds the last record's value.
                    hData.ClavePeriodo = mCONCEPTOSACT.ClavePeriodo

                    ' Counts changes of Semana between consecutive records, comparing the first
                    ' one with the value a new object starts with. For example, weeks 5, 5, 6 add
                    ' one for each change.
                    hData.Total += IIf(hData.Semana <> mCONCEPTOSACT.Semana, 1, 0)
                    hData.Semana = mCONCEPTOSACT.Semana
                Next

                MontoAnterior = 0.0#
                ' Up to 18 hours are paid as doubles, and hours beyond that as triples.
                HrsActuales = 18
                ' Any counted week change doubles the exempt cap passed to the helpers (nExentos 2
                ' instead of 1).
                TopeExentoDobles = IIf(hData.Total > 0.0#, 2, 1)
                ' Total was only a counter, so it is cleared before IsSemanaTrunca is checked.
                hData.Total = 0

                If Not hData.IsSemanaTrunca Then
                    'SI NO ES SEMANATRUNCA SE SUMA TODO
                    '---
                    If (hData.HorasExtraActuales > HrsActuales) Then
                        ' For example, 22 current hours give 18 double hours here and 4 triple
                        ' hours below.
                        MontoActual = HrsActuales
                        nHoraExenta = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, 0.0#, TopeExentoDobles)
                        mCONCEPTOS.Item("10").Cap1 += MontoActual
                        mCONCEPTOS.Item("10").Total += nHoraExenta(0)
                        mCONCEPTOS.Item("EX10").Total += nHoraExenta(1)
                        ' Slot 2 is the taxed part only, so "PGR1" grows by the taxed share of
                        ' doubles.
                        mCONCEPTOS.Item("PGR1").Total += nHoraExenta(2)
                        '//SUMA A EXENTA EN CONCEPTO 
                        mCONCEPTOS.Item("10").Exento += nHoraExenta(1)
                        mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento

                        '//SUMA A EXENTA EN CONCEPTO 
                        '---
                        '---------------------------------------------
                        MontoActual = hData.HorasExtraActuales - HrsActuales
                        ' Captured triple hours in "11".Cap1 replace the computed excess.
                        If mCONCEPTOS.Item("11").Cap1 Then
                            MontoActual = mCONCEPTOS.Item("11").Cap1
                        End If
                        LimiteTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MontoActual)
                        mCONCEPTOS.Item("11").Cap1 = MontoActual
                        mCONCEPTOS.Item("11").Total += LimiteTriples(0)
                        ' Triple pay is never exempt: slot 2 equals slot 0, so the full amount
                        ' goes to "PGR1".
                        mCONCEPTOS.Item("PGR1").Total += LimiteTriples(2)
                        mCONCEPTOS.Item("11").Exento = 0
                        mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento

                    Else
                        '---
                        MontoActual = hData.HorasExtraActuales
                        ' At or below the threshold, all current hours are doubles, and triples
                        ' are paid only if "11".Cap1 was captured.
                        nHoraExenta = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, 0.0#, TopeExentoDobles)
                        mCONCEPTOS.Item("10").Cap1 += MontoActual
                        mCONCEPTOS.Item("10").Total += nHoraExenta(0)
                        mCONCEPTOS.Item("EX10").Total += nHoraExenta(1)
                        mCONCEPTOS.Item("PGR1").Total += nHoraExenta(2)
                        '//SUMA A EXENTA EN CONCEPTO 
                        mCONCEPTOS.Item("10").Exento += nHoraExenta(1)
                        mCONCEPTOS.Item("10").Gravado = mCONCEPTOS.Item("10").Total - mCONCEPTOS.Item("10").Exento
                        '//SUMA A EXENTA EN CONCEPTO 
                        '---
                        If mCONCEPTOS.Item("11").Cap1 Then
                            MontoActual = mCONCEPTOS.Item("11").Cap1
                            LimiteTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MontoActual)
                            ' Cap1 keeps the captured hours.
                            mCONCEPTOS.Item("11").Cap1 = MontoActual
                            mCONCEPTOS.Item("11").Total += LimiteTriples(0)
                            mCONCEPTOS.Item("PGR1").Total += LimiteTriples(2)
                            mCONCEPTOS.Item("11").Exento = 0
                            mCONCEPTOS.Item("11").Gravado = mCONCEPTOS.Item("11").Total - mCONCEPTOS.Item("11").Exento
                        End If
                        '---------------------------------------------
                    End If
                    '----------------------------------------------
                    '*********************** FESTIVOS ***********************'
                    If mCONCEPTOS.Item("17").Cap2 Then
                        ' With a captured amount in Cap2, the pay is fixed, but the exemption is
                        ' still computed from the current holiday hours.
                        MontoActual = hData.FestivoActual
                        ' The exempt amount already taken by doubles is passed on, so the holiday
                        ' step receives what has been used.
                        nFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MontoActual, nHoraExenta(1), TopeExentoDobles)
                        mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap2
                        '//SUMA A EXENTA EN CONCEPTO 
                        mCONCEPTOS.Item("EX17").Total += nFestivo(1)
                        mCONCEPTOS.Item("PGR1").Total += nFestivo(2)
                        mCONCEPTOS.Item("17").Exento += nFestivo(1)
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                        '//SUMA A EXENTA EN CONCEPTO
                    Else
                        MontoActual = hData.FestivoActual
                        nFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MontoActual, nHoraExenta(1), TopeExentoDobles) 'DESCUENTA EXENCION EN DOBLES
                        mCONCEPTOS.Item("17").Cap1 += MontoActual
                        mCONCEPTOS.Item("17").Total += nFestivo(0)
                        mCONCEPTOS.Item("EX17").Total += nFestivo(1)
                        mCONCEPTOS.Item("PGR1").Total += nFestivo(2)
                        '//SUMA A EXENTA EN CONCEPTO 
                        mCONCEPTOS.Item("17").Exento += nFestivo(1)
                        mCONCEPTOS.Item("17").Gravado = mCONCEPTOS.Item("17").Total - mCONCEPTOS.Item("17").Exento
                        '//SUMA A EXENTA EN CONCEPTO

                    End If
                    '----------------------------------------------
                    '*********************** DESCANSOS ***********************'
                    MontoActual = hData.DescansoActuales
                    ' The rest-day step receives the exempt amounts of both doubles and holidays.
                    ' Both arrays are always set on this path.
                    nDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, MontoActual, nHoraExenta(1) + nFestivo(1), TopeExentoDobles)
                    mCONCEPTOS.Item("18").Cap1 += MontoActual
                    mCONCEPTOS.Item("18").Total += nDescanso(0)
                    mCONCEPTOS.Item("EX18").Total += nDescanso(1)
                    mCONCEPTOS.Item("PGR1").Total += nDescanso(2)
                    '//SUMA A EXENTA EN CONCEPTO
                    mCONCEPTOS.Item("18").Exento += nDescanso(1)
                    mCONCEPTOS.Item("18").Gravado = mCONCEPTOS.Item("18").Total - mCONCEPTOS.Item("18").Exento
                    '//SUMA A EXENTA EN CONCEPTO

                    '----------------------------------------------
                Else 'SE SUMAN LAS ANTERIORES
                    'SI ES SEMANATRUNCA

                    '----------------------------------------------
                    '------------ CALCULANDO  ANTERIOR ------------
                    '*********************** HORAS EXTRAS ***********************'
                    If hData.HorasExtraAnteriores > HrsActuales Then
                        ' For a truncated week, the previous counts (Anteriores) are used instead
                        ' of the current ones, with the same 18-hour threshold.
                        MontoActual = HrsActuales
                        nHoraExenta = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, 0.0#, TopeExentoDobles)
                        MontoAnterior = nHoraExenta(0)
                        ExentoAnterior = nHoraExenta(1)
                        GravadoAnterior = nHoraExenta(2)
                        ' The second call receives the first call's exempt part, and its results
                        ' are what get added. In this branch the Exento and Gravado of "10" are
                        ' not updated.
                        nHoraExenta = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, ExentoAnterior, TopeExentoDobles)
                        mCONCEPTOS.Item("10").Cap1 += MontoActual
                        mCONCEPTOS.Item("10").Total += nHoraExenta(0)
                        mCONCEPTOS.Item("EX10").Total += nHoraExenta(1)
                        mCONCEPTOS.Item("PGR1").Total += nHoraExenta(2)
                        'NO SE SUMA A EXENTA EN CONCEPTO

                        '---
                        '---------------------------------------------
                        MontoActual = hData.HorasExtraAnteriores - HrsActuales
                        LimiteTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, MontoActual)
                        MontoAnteriorExtra = LimiteTriples(0)
                        ExentoAnteriorExtra = LimiteTriples(1)
                        GravadoAnteriorExtra = LimiteTriples(2)
                        '---------------------------------------------

                    Else
                        '---
                        MontoActual = hData.HorasExtraAnteriores
                        ' All previous hours fit within the threshold, so every hour is paid as a
                        ' double.
                        nHoraExenta = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, 0.0#, TopeExentoDobles)
                        MontoAnterior = nHoraExenta(0)
                        ExentoAnterior = nHoraExenta(1)
                        GravadoAnterior = nHoraExenta(2)
                        nHoraExenta = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, MontoActual, ExentoAnterior, TopeExentoDobles)
                        mCONCEPTOS.Item("10").Cap1 += MontoActual
                        mCONCEPTOS.Item("10").Total += nHoraExenta(0)
                        mCONCEPTOS.Item("EX10").Total += nHoraExenta(1)
                        mCONCEPTOS.Item("PGR1").Total += nHoraExenta(2)
                        '---
                    End If

                    '*********************** FESTIVOS ***********************'
                    If mCONCEPTOS.Item("17").Cap2 Then
                        ' When Cap2 is captured, SUB_FESTIVO_ is not called on this path and
                        ' nFestivo stays Nothing.
                        mCONCEPTOS.Item("17").Total = mCONCEPTOS.Item("17").Cap2
                    Else
                        MontoActual = hData.FestivoAnteriores
                        nFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MontoActual, nHoraExenta(1), TopeExentoDobles)
                        MontoAnterior = nFestivo(0)
                        ExentoAnterior = nFestivo(1)
                        GravadoAnterior = nFestivo(2)
                        ' The second call receives the amount returned by the first call.
                        nFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, MontoActual, MontoAnterior, TopeExentoDobles)
                        mCONCEPTOS.Item("17").Cap1 += MontoActual
                        mCONCEPTOS.Item("17").Total += nFestivo(0)
                        mCONCEPTOS.Item("EX17").Total += nFestivo(1)
                        mCONCEPTOS.Item("PGR1").Total += nFestivo(2)
                    End If
                    '----------------------------------------------
                    '*********************** DESCANSOS ***********************'
                    MontoActual = hData.DescansoAnteriores
                    ' The guard is needed because nFestivo is Nothing when "17".Cap2 was captured
                    ' on this path.
                    nDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, MontoActual, nHoraExenta(1) + If(nFestivo IsNot Nothing, nFestivo(1), 0.0#), TopeExentoDobles)
                    MontoAnterior = nDescanso(0)
                    ExentoAnterior = nDescanso(1)
                    GravadoAnterior = nDescanso(2)
                    ' As with holidays, the second call receives the first call's amount, and its
                    ' results are accumulated.
                    nDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, MontoActual, MontoAnterior, TopeExentoDobles)
                    mCONCEPTOS.Item("18").Cap1 += MontoActual
                    mCONCEPTOS.Item("18").Total += nDescanso(0)
                    mCONCEPTOS.Item("EX18").Total += nDescanso(1)
                    mCONCEPTOS.Item("PGR1").Total += nDescanso(2)
                    '----------------------------------------------

                End If
                '----------------------------------------------
                '//////////////////////////// SUMA EXENTO ////////////////////////////
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX10").Total
                ' "EX17" and "EX18" are not zeroed in this method, so any value they held on entry
                ' also reaches "EXEN".
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX17").Total
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX18").Total
                '//////////////////////////// SUMA EXENTO ////////////////////////////


            Catch ex As Exception
                ' A failure leaves the concepts partly updated, and the error is only shown.
                MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
            End Try
        End If
    End Function

#End Region
#Region "SUB MODULOS"
    ''' <summary>
    ''' Prices triple overtime as three times the hourly wage (daily wage over 8). None of it is
    ''' exempt.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' The upper bound of 3 gives slots 0 to 3. Slot 1, the exempt part, stays 0 here.
        Dim nResults(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0.0# Then
                    'SI ES SUMATORIOHORAS
                    nResults(0) = (.SueldoDiario / 8) * 3 * Horas
                    ' For example, SueldoDiario 400 and 2 hours give 50 × 3 × 2 = 300 in slots 0
                    ' and 2.
                    nResults(2) = nResults(0)
                    nResults(2) = nResults(0)

                    'NO SE SUMA A EXENTA EN CONCEPTO
                End If
            End With

            ' Zero or negative hours return all zeros.
            Return nResults
        Catch ex As Exception
            ' After the message, the function ends without a Return, so the caller gets Nothing,
            ' and indexing it then fails.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prices double overtime as twice the hourly wage and splits it into exempt (slot 1) and taxed
    ''' (slot 2) parts. The exempt part is capped at five minimum wages times nExentos.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        Dim SalarioMinimo, LimiteExentoHrsExtra As Double
        Dim nResults(3) As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    '--- HORAS EXTRAS ---
                    'EXENTO 1.0
                    'GRAVADO 2.0
                    'TOTAL
                    '--- TOPE EXENTO ---

                    If Horas > 0 Then
                        'SI ES SUMATORIOHORAS
                        SalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' For example, a minimum wage of 100 with nExentos 2 gives a cap of 1000.
                        LimiteExentoHrsExtra = SalarioMinimo * 5 * nExentos
                        ' For example, SueldoDiario 400 and 9 hours give 50 × 2 × 9 = 900.
                        nResults(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        ' At or below the minimum wage, the whole amount is exempt and slot 2
                        ' stays 0.
                        If mTRABAJADOR.SueldoDiario <= SalarioMinimo Then
                            nResults(1) = nResults(0)
                        ElseIf ((nResults(0) / 2)) <= LimiteExentoHrsExtra Then
                            '//aquí va la propuesta de corrección paso 3 inciso si no
                            nResults(1) = nResults(0) / 2
                            ' Half is exempt when that half fits under the cap. For example, 900
                            ' with a cap of 500 gives 450 exempt and 450 taxed.
                            nResults(2) = nResults(0) / 2
                        Else
                            ' Otherwise the cap is exempt and the rest is taxed. For example, 900
                            ' with a cap of 400 gives 400 exempt and 500 taxed.
                            nResults(1) = LimiteExentoHrsExtra
                            nResults(2) = nResults(0) - LimiteExentoHrsExtra
                        End If

                        'NO SE SUMA A EXENTA EN CONCEPTO
                    End If
                End With
            End With

            ' Zero or negative hours return all zeros. On an exception the function returns
            ' Nothing.
            Return nResults
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try
    End Function

#End Region

End Class
