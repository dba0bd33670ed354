' Computes payroll concepts 05, 06, 07, 08, 08A and the overtime group (10, 10C, 11, 17, 18) for
' one worker. Each public method either takes a captured amount (Capturado/Cap1) or derives one
' from the worker's daily salary and the period. It writes Total, Exento and Gravado into entries
' of the shared concept collection, keyed by code strings, and adds into accumulator entries such
' as PGR1, PGR2 and EXEN. The overtime method first merges hour rows by week. It then lets the
' dobles, festivo, descanso and fixed-hours steps of each week draw from one shared exento Limit,
' using private helpers that return arrays of total, exento, gravado and running exento. Errors
' are shown in a message box and are not rethrown.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Microsoft
Imports Microsoft.Win32
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.CONSULTA
Imports LORVAVEX.ESPIRIT.DATOS
Imports LORVAVEX.ESPIRIT.CALCULO.RECIBO
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CLS_OPERACIONES_BD
Imports LORVAVEX.ESPIRIT.CLS_OPERACIONES_BD_INCAPACIDADES
Imports LORVAVEX.ESPIRIT.CLS_OPERACIONES_BD_PRIMAVACACIONAL

Partial Public Class CLS_CRYSTAL_B2B
    Implements I_FORMULARIO

    ''' <summary>
    ''' Produces concept 05 from a number of pending days times SueldoDiario. The source is chosen
    ''' in a fixed order: captured DPEND days, then a captured 05 amount, then an automatic count of
    ''' days. The automatic count runs only when Operacion is "N". The result is written into
    ''' mCONCEPTOS, and the function returns Nothing.
    ''' </summary>
    Public Function p_05_DiasPendientes(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal Operacion As String) As Object
        '-----------------------------------------------------------------------------------------
        '  "05", "DIAS PENDIENTES"
        '-----------------------------------------------------------------------------------------
        Try
            With mCONCEPTOS
                '**********************************************************************************************
                ' El calculo por concepto 05 "Dias Pendientes" se realiza en 2 formas.
                ' Q esta escrito en la VB6
                ' Nueva logica para el calculo Dias Pendientes 
                '**********************************************************************************************
                ' la captura se hace en el monto total del recibo
                .Item("DPEND").Total = 0
                ' Both totals start at zero, so any branch that is skipped or whose capture is
                ' zero leaves 05 and DPEND at 0.
                .Item("05").Total = 0
                ' A DPEND capture takes priority over a 05 capture. The automatic count is reached
                ' only when neither entry is marked as captured.
                If .Item("DPEND").Capturado = True Then

                    If .Item("DPEND").Cap1 <> 0 Then
                        ' Cap1 holds days here. For example, 3 days with SueldoDiario 250 gives
                        ' DPEND Total 3 and 05 Total 750, and 05.Cap1 keeps the 3 days.
                        .Item("DPEND").Total = .Item("DPEND").Cap1
                        .Item("05").Cap1 = .Item("DPEND").Total
                        .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If

                    '**********************************************************************************************
                    ' la captura se hace en el signo por hora del recibo
                    '**********************************************************************************************
                ElseIf .Item("05").Capturado = True Then

                    ' Cap1 on concept 05 is taken as the amount itself and is not multiplied by
                    ' the daily salary.
                    If .Item("05").Cap1 <> 0 Then
                        .Item("05").Total = .Item("05").Cap1
                    End If
                ElseIf Operacion.Trim = "N" Then
                    '**********************************************************************************************
                    ' la captura no se hace en ninguno de los 2 --> Calculo por concepto 05 "Dias Pendientes"
                    '**********************************************************************************************
                    If mTRABAJADOR.PercPeriodoAnt = 0 And _
                       (mTRABAJADOR.UltimoMovimiento = "A" Or _
                        mTRABAJADOR.UltimoMovimiento = "R") _
                            Then
                        '----------------------------
                        ' ultimo movimiento ALTA REINGRESO
                        If mTRABAJADOR.FechaUltimoMov >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                           mTRABAJADOR.FechaUltimoMov <= mTRABAJADOR.FechaFinalPeriodoAnt _
                                Then
                            ' Counts calendar days from the last movement to the start of the
                            ' current period. For example, a movement on the 10th with a period
                            ' starting on the 16th gives 6, and with SueldoDiario 300 concept 05
                            ' becomes 1800. This applies only when the movement fell inside the
                            ' previous period.
                            .Item("DPEND").Total = _
                                DateDiff(DateInterval.DayOfYear, _
                                         mTRABAJADOR.FechaUltimoMov, _
                                         mPERIODO.FechaInicial)
                            ' A movement dated after the period start would give a negative count,
                            ' so it is clamped to zero days.
                            If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                            .Item("05").Cap1 = .Item("DPEND").Total
                            .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                        End If
                    Else
                        '----------------------------
                        ' SIN ULTIMO MOVIMIENTO
                        If mTRABAJADOR.PercPeriodoAnt = 0 And _
                                mTRABAJADOR.UltimoMovimiento.Trim = "" Then
                            ' Reached when there is no prior-period income and no last movement.
                            ' The same day count is then measured from FechaIngreso, again only if
                            ' that date lies inside the previous period.
                            If mTRABAJADOR.FechaIngreso >= mTRABAJADOR.FechaInicialPeriodoAnt And _
                                    mTRABAJADOR.FechaIngreso <= mTRABAJADOR.FechaFinalPeriodoAnt _
                                        Then

                                ' tienen percepcion quincena pasada
                                .Item("DPEND").Total = _
                                    DateDiff(DateInterval.DayOfYear, _
                                             mTRABAJADOR.FechaIngreso, _
                                             mPERIODO.FechaInicial)
                                If .Item("DPEND").Total < 0 Then .Item("DPEND").Total = 0
                                .Item("05").Cap1 = .Item("DPEND").Total
                                .Item("05").Total = .Item("DPEND").Total * mTRABAJADOR.SueldoDiario
                            End If
                        End If
                    End If
                End If

                ' Exento is always 0 for concept 05, so Gravado equals Total in every branch,
                ' including the zero case.
                .Item("05").Exento = 0
                .Item("05").Gravado = .Item("05").Total - .Item("05").Exento
            End With

        Catch ex As Exception
            ' On an error, the entries already written keep their values, and the function still
            ' returns Nothing.
            MessageBox.Show("p_05_DIAS_PENDIENTES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reimbursement concept 06. A captured Cap1 replaces Total, and the whole Total is then
    ''' recorded as exento.
    ''' </summary>
    Public Function p_06_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '-----------------------------------------------------------------------------------------
        '  "06", "REMBOLSO"
        '-----------------------------------------------------------------------------------------
        '_EXENTO=[06_TOTAL]
        Try
            With mCONCEPTOS
                ' When the entry is not captured, Total keeps whatever value it held on entry.
                If .Item("06").Capturado Then .Item("06").Total = .Item("06").Cap1

                ' Gravado is forced to 0, and unlike 07 and 08 this amount is not added to PGR1.
                .Item("06").Exento = .Item("06").Total
                .Item("06").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_06_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 07. It takes the captured amount when present, records it fully as gravado, and adds
    ''' it to the PGR1 accumulator.
    ''' </summary>
    Public Function p_07_CompensacionRET(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '-----------------------------------------------------------------------------------------
        '  "07", "COMPENSACION RET."
        '-----------------------------------------------------------------------------------------
        '_EXENTO=0
        '_GRAVADO=[07_TOTAL]-[07_EXENTO]
        '_PGR1=([PGR1]+[07_TOTAL])
        Try
            With mCONCEPTOS
                If .Item("07").Capturado Then .Item("07").Total = .Item("07").Cap1       ' Traer Total capturado

                ' PGR1 is only increased here and never reset, so calling this twice in one run
                ' adds 07 twice.
                .Item("PGR1").Total += .Item("07").Total  ' Agrega al total percepciones gravadas 
                .Item("07").Exento = 0                    ' 07 concepto de percepcion con monto > 0 gravado y exento = 0 
                .Item("07").Gravado = .Item("07").Total - .Item("07").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_07_CompensacionRET : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 08. It follows the same steps as 07: captured Cap1 becomes Total, the full amount is
    ''' gravado, and it is added to PGR1.
    ''' </summary>
    Public Function p_08_CompensacionEXT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '-----------------------------------------------------------------------------------------
        '  "08", "COMPENSACION EXT."
        '-----------------------------------------------------------------------------------------
        '_EXENTO=0
        '_GRAVADO=[08_TOTAL]-[08_EXENTO]
        '_PGR1=([PGR1]+[08_TOTAL])
        Try
            With mCONCEPTOS
                If .Item("08").Capturado Then .Item("08").Total = .Item("08").Cap1

                .Item("PGR1").Total += .Item("08").Total
                .Item("08").Exento = 0
                .Item("08").Gravado = .Item("08").Total - .Item("08").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08_CompensacionEXT : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 08A. It uses a captured amount, or else the gap between a fixed cap and the total of
    ''' concept 31. The result is fully gravado and is added to PGR2, so concept 31 must already be
    ''' computed when this runs.
    ''' </summary>
    Public Function p_08A_CompensacionCCT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        '-----------------------------------------------------------------------------------------
        '  "08A", "COMPENSACION CCT."
        '-----------------------------------------------------------------------------------------
        '_EXENTO=0
        '_GRAVADO=[08A_TOTAL]-[08A_EXENTO]
        '_PGR2=[PGR2]+[08A_TOTAL]
        Try
            With mCONCEPTOS
                Dim Limit As Double
                ' Total is cleared first, so when there is no capture and concept 31 is zero, 08A
                ' ends at 0.
                .Item("08A").Total = 0
                mTRABAJADOR.LoadKardexBasico()

                If .Item("08A").Capturado Then
                    .Item("08A").Total = .Item("08A").Cap1
                Else
                    ' The cap is 16 times either the daily UMA (when AplicaUma is "SI") or the
                    ' minimum wage. For example, a daily value of 100 gives 1600.
                    Limit = IIf(.Item("08A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 16
                    ' With a cap of 1600 and concept 31 at 1000, 08A becomes 600. If concept 31
                    ' exceeds the cap, the difference is negative and is stored as is.
                    If .Item("31").Total <> 0 Then
                        .Item("08A").Total = Limit - .Item("31").Total
                    End If
                End If

                ' Added to PGR2, not PGR1, and accumulated with +=, like the other accumulators in
                ' this file.
                .Item("PGR2").Total += .Item("08A").Total
                .Item("08A").Exento = 0
                .Item("08A").Gravado = .Item("08A").Total - .Item("08A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_08A_CompensacionCCT : " & ex.Message)
        End Try
    End Function

    '-----------------------------------------------------------------------------------------
    '  "10,10A,10C,11,17,18,10B", "HORAS EXTRAS DOBLES, HORAS EXTRAS TRIPLES, FESTIVO, DESCANSO"
    '-----------------------------------------------------------------------------------------
    Public Overridable Function p_10_HORAS_EXTRAS_( _
                        ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION) As Object

        '-----------------------------------------------------------------------------------------
        '  p_10_HORAS_EXTRAS
        '-----------------------------------------------------------------------------------------

        If mCONCEPTOSHrs IsNot Nothing Then
            ' The method runs in two passes. The first merges the hour rows into one record per
            ' week. The second, for each week that is not truncated, splits the hours into dobles
            ' and triples and prices them along with festivo, descanso and fixed hours. All of
            ' that runs against one exento Limit per week, which each step reduces and which the
            ' last steps can find already at 0. Nothing is done when mCONCEPTOSHrs is Nothing.
            Try
                With mPERIODO

                    With mCONCEPTOS
                        ' Only these three totals are cleared here. Every other field updated
                        ' below uses += and so builds on the value it held on entry.
                        .Item("10").Total = 0
                        .Item("EX10").Total = 0
                        .Item("11").Total = 0

                        Dim mCOLLECTION As CLS_TIEMPoEXTRA_COLLECTION
                        Dim mTIEMPoEXTRA As CLS_TIEMPoEXTRA
                        Dim HorasReportadas As CLS_TIEMPoEXTRA
                        Dim DatosTotal() As Double
                        Dim DatosTotalFestivo() As Double
                        Dim DatosTotalDescanso() As Double
                        Dim DatosTotalFIJO() As Double
                        Dim ExentoUMA As Double

                        Dim IndexAnterior As Integer

                        Dim GravadoTotal As Double
                        Dim GravadoAnteriores As Double
                        Dim Limit As Double
                        Dim LimitExt As Integer
                        Dim AcumuladoExento As Double
                        Dim nReng As Integer

                        GravadoAnteriores = 0
                        ' A fresh collection is built on each call, so the merged weekly records
                        ' never carry over between calls.
                        mCOLLECTION = New CLS_TIEMPoEXTRA_COLLECTION

                        nReng = 0
                        ' Trabajar las hextras

                        For Each HorasReportadas In mCONCEPTOSHrs
                            ' nReng counts raw input rows, not weeks. Its final value is what is
                            ' later passed to the helpers as GravadoTotal.
                            nReng += 1
                            ' Rows are merged only when they follow one another with the same
                            ' Semana. The first row of a new week creates a record keyed by the
                            ' week number as text, and later rows of that week are looked up by
                            ' that key.
                            If HorasReportadas.Semana <> IndexAnterior Then
                                mTIEMPoEXTRA = New CLS_TIEMPoEXTRA
                                mTIEMPoEXTRA.ClaveConcepto = (HorasReportadas.Semana).ToString
                            Else
                                mTIEMPoEXTRA = mCOLLECTION.Item((HorasReportadas.Semana).ToString)
                            End If
                            With mTIEMPoEXTRA
                                .DescansoActuales = .DescansoActuales + HorasReportadas.DescansoActuales
                                .DescansoAnteriores = .DescansoAnteriores + HorasReportadas.DescansoAnteriores
                                .DescansoTotal = .DescansoTotal + HorasReportadas.DescansoTotal

                                .FestivoActual = .FestivoActual + HorasReportadas.FestivoActual
                                .FestivoAnteriores = .FestivoAnteriores + HorasReportadas.FestivoAnteriores
                                .FestivoTotal = .FestivoTotal + HorasReportadas.FestivoTotal

                                .HorasExtraActuales = .HorasExtraActuales + HorasReportadas.HorasExtraActuales
                                .HorasExtraAnteriores = .HorasExtraAnteriores + HorasReportadas.HorasExtraAnteriores
                                .HorasExtraTotales = .HorasExtraTotales + HorasReportadas.HorasExtraTotales
                                .HorasExtra_fijas = .HorasExtra_fijas + HorasReportadas.HorasExtra_fijas
                                ' A week counts as truncated if any one of its rows is flagged.
                                ' Truncated weeks are skipped entirely in the pricing pass.
                                .IsSemanaTrunca = .IsSemanaTrunca Or HorasReportadas.IsSemanaTrunca
                                .ClavePeriodo = HorasReportadas.ClavePeriodo
                                .Semana = HorasReportadas.Semana
                            End With
                            ' The new record is added only once, after its first row has been
                            ' summed into it. Records already in the collection are updated in
                            ' place.
                            If HorasReportadas.Semana <> IndexAnterior Then mCOLLECTION.Add(mTIEMPoEXTRA)
                            IndexAnterior = HorasReportadas.Semana
                        Next

                        IndexAnterior = 0
                        ' The daily base for the shared Limit comes from concept 10's Exento_UMA
                        ' flag and applies to every concept in the week. Each helper call,
                        ' however, receives its own concept's flag.
                        ExentoUMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        For Each HorasReportadas In mCOLLECTION
                            LimitExt = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                            ' The Limit is rebuilt at the start of every week. For example, a
                            ' daily base of 100 gives 1000 for a Categoria starting with "Q" and
                            ' 500 otherwise.
                            Limit = ExentoUMA * LimitExt

                            ' GravadoAnteriores is the running amount passed to the helpers as
                            ' AcumEx. It restarts at 0 whenever the week differs from the last
                            ' priced week.
                            If HorasReportadas.Semana <> IndexAnterior Then GravadoAnteriores = 0
                            'Anteriores Horas extras

                            GravadoTotal = nReng

                            LimitExt = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 18, 9)
                            ' Hours are split at 18 for "Q" and at 9 otherwise. For example, 20
                            ' hours under "Q" give 18 dobles and 2 triples, while 7 hours
                            ' otherwise give 7 dobles and 0 triples. The split uses +=, so it adds
                            ' to any existing values in the record.
                            HorasReportadas.HorasExtraDobles += IIf(HorasReportadas.HorasExtraActuales >= LimitExt, LimitExt, HorasReportadas.HorasExtraActuales)
                            HorasReportadas.HorasExtraTriples += IIf(HorasReportadas.HorasExtraActuales >= LimitExt, HorasReportadas.HorasExtraActuales - LimitExt, 0)

                            ' Trabajar las dobles
                            If Not HorasReportadas.IsSemanaTrunca Then
                                ' Positions in the returned array are 0 total, 1 exento, 2 gravado
                                ' and 3 running exento. MontoAnterior is passed as 0, and the
                                ' running amount for the week is passed as AcumEx.
                                DatosTotal = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, _
                                                                        HorasReportadas.HorasExtraDobles, _
                                                                        0, _
                                                                        GravadoTotal, _
                                                                        GravadoAnteriores, _
                                                                        .Item("10").Exento_UMA)
                                .Item("10").Cap1 += HorasReportadas.HorasExtraDobles
                                .Item("10").Total += DatosTotal(0)
                                GravadoAnteriores += DatosTotal(3)
                                AcumuladoExento = DatosTotal(1)

                                ' When the exento reaches the remaining Limit, only the Limit is
                                ' booked to EX10 and 10.Exento, and the Limit drops to 0.
                                ' Otherwise the full exento is booked, the gravado part goes to
                                ' PGR1, and the Limit is reduced, floored at 0.
                                If AcumuladoExento >= Limit Then
                                    .Item("EX10").Total += Limit
                                    .Item("10").Exento += Limit
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Limit = 0
                                Else
                                    .Item("EX10").Total += DatosTotal(1)
                                    .Item("PGR1").Total += DatosTotal(2)
                                    .Item("10").Exento += DatosTotal(1)
                                    .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                                    Limit -= DatosTotal(1)
                                    Limit = IIf(Limit <= 0, 0, Limit)
                                End If

                                ' Trabajar las triples
                                DatosTotal = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasReportadas.HorasExtraTriples)
                                ' Triples carry no exento. The whole amount goes to 11.Gravado and
                                ' to PGR1, and the Limit is untouched.
                                .Item("11").Cap1 += HorasReportadas.HorasExtraTriples
                                .Item("11").Total += DatosTotal(0)
                                .Item("PGR1").Total += DatosTotal(2)
                                .Item("11").Exento = 0
                                .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                                ' Trabajar les el festivo
                                DatosTotalFestivo = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, _
                                                                HorasReportadas.FestivoActual, _
                                                                0, _
                                                                GravadoTotal, _
                                                                GravadoAnteriores, _
                                                                .Item("17").Exento_UMA)

                                .Item("17").Cap1 += HorasReportadas.FestivoActual
                                .Item("17").Total += DatosTotalFestivo(0)
                                GravadoAnteriores += DatosTotalFestivo(3)
                                AcumuladoExento = DatosTotalFestivo(1)

                                ' Position 1 of the festivo result is treated as exento. The first
                                ' branch is taken when that exento covers the remaining Limit, or
                                ' when Limit is still positive and both the festivo total and this
                                ' week's festivo hours are nonzero. With a positive Limit, the
                                ' whole exento is booked and the Limit is zeroed.
                                If AcumuladoExento >= Limit Or (Limit > 0 And Not .Item("17").Total = 0 And HorasReportadas.FestivoActual > 0) Then
                                    ' cuando ya cubri el tope de uno o mas conceptos anteriores

                                    If Limit > 0 Then
                                        'si hubo un concepto anterior exento ....si no aplica para los conceptos en cero
                                        .Item("EX17").Total += DatosTotalFestivo(1)
                                        .Item("17").Exento += DatosTotalFestivo(1)
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Limit = 0
                                    Else
                                        'cuando ya se tubo un anterior completamente gravado
                                        If Not .Item("17").Total = 0 And AcumuladoExento > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            Limit = 0
                                        End If

                                    End If
                                Else

                                    ' This path is reached with a positive Limit only when festivo
                                    ' is zero. A nonzero exento is booked in full and reduces the
                                    ' Limit; otherwise the entry's Gravado is simply recomputed.
                                    If AcumuladoExento <> 0 Then
                                        ' primer concepto que cubre el tope

                                        .Item("EX17").Total += AcumuladoExento
                                        .Item("17").Exento += AcumuladoExento
                                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                        Limit -= AcumuladoExento
                                        Limit = IIf(Limit <= 0, 0, Limit)

                                    Else
                                        'caso de que ya se tubo un anterior completamente gravado
                                        If Not .Item("17").Total = 0 And AcumuladoExento > 0 Then
                                            .Item("EX17").Total += 0
                                            .Item("17").Exento += 0
                                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                                            Limit = 0
                                        End If

                                    End If


                                End If


                                ' Trabajar les el descanso
                                DatosTotalDescanso = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, _
                                                                HorasReportadas.DescansoActuales, _
                                                                0, _
                                                                GravadoTotal, _
                                                                GravadoAnteriores, _
                                                                .Item("18").Exento_UMA)
                                ' Hours are added to 18.Cap1. Position 0 of the result is added to
                                ' the total, and position 3 feeds both GravadoAnteriores and the
                                ' amount compared against Limit.
                                .Item("18").Cap1 += HorasReportadas.DescansoActuales
                                .Item("18").Total += DatosTotalDescanso(0)
                                GravadoAnteriores += DatosTotalDescanso(3)
                                AcumuladoExento = DatosTotalDescanso(3)

                                ' If the compared amount reaches the remaining Limit, only the
                                ' Limit is booked as exento. If it is below the Limit, position 1
                                ' is booked and deducted. Otherwise nothing is exempted, Gravado
                                ' is recomputed, and the Limit is zeroed whenever the concept has
                                ' a total.
                                If AcumuladoExento >= Limit And Limit > 0 Then
                                    ' cuando ya cubri el tope de uno o mas conceptos anteriores

                                    .Item("EX18").Total += Limit
                                    .Item("18").Exento += Limit
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Limit = 0

                                ElseIf AcumuladoExento > 0 And Limit > 0 And AcumuladoExento < Limit Then
                                    ' primer concepto que cubre el tope

                                    .Item("EX18").Total += DatosTotalDescanso(1)
                                    .Item("18").Exento += DatosTotalDescanso(1)
                                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                    Limit -= DatosTotalDescanso(1)
                                    Limit = IIf(Limit <= 0, 0, Limit)

                                Else
                                    'caso de que ya se tubo un anterior completamente gravado
                                    If Not .Item("18").Total = 0 And AcumuladoExento >= 0 Then
                                        .Item("EX18").Total += 0
                                        .Item("18").Exento += 0
                                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                                        Limit = 0
                                    End If

                                End If

                                ' Fixed hours use their own helper. Their exento is booked to
                                ' EX10, shared with dobles, and to 10C. The same capped, partial
                                ' and none branches as descanso apply.
                                DatosTotalFIJO = SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR, mPERIODO, HorasReportadas.HorasExtra_fijas, _
                                                                           0, GravadoTotal, GravadoAnteriores, .Item("10C").Exento_UMA)
                                .Item("10C").Cap1 += HorasReportadas.HorasExtra_fijas
                                .Item("10C").Total += DatosTotalFIJO(0)
                                GravadoAnteriores += DatosTotalFIJO(1)
                                ' The fixed-hours helper returns only positions 0 to 3. Position 1
                                ' is used both to advance GravadoAnteriores and as the amount
                                ' compared against Limit.
                                AcumuladoExento = DatosTotalFIJO(1)

                                If AcumuladoExento >= Limit And Limit > 0 Then
                                    ' cuando ya cubri el tope de uno o mas conceptos anteriores

                                    .Item("EX10").Total += Limit
                                    .Item("10C").Exento += Limit
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Limit = 0

                                ElseIf AcumuladoExento > 0 And Limit > 0 And AcumuladoExento < Limit Then
                                    ' primer concepto que cubre el tope

                                    .Item("EX10").Total += DatosTotalFIJO(1)
                                    .Item("10C").Exento += DatosTotalFIJO(1)
                                    .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                    Limit -= DatosTotalFIJO(1)
                                    Limit = IIf(Limit <= 0, 0, Limit)

                                Else
                                    'caso de que ya se tubo un anterior completamente gravado
                                    If Not .Item("10C").Total = 0 And AcumuladoExento >= 0 Then
                                        .Item("EX10").Total += 0
                                        .Item("10C").Exento += 0
                                        .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento
                                        Limit = 0
                                    End If

                                End If

                                ' IndexAnterior is updated only for weeks that are priced, so a
                                ' truncated week does not change the week used for the
                                ' GravadoAnteriores reset.
                                IndexAnterior = HorasReportadas.Semana

                            End If   'trunco
                        Next


                        ' The exento subtotals for overtime, festivo and descanso are added to the
                        ' global EXEN accumulator once, after all weeks are done.
                        .Item("EXEN").Total += .Item("EX10").Total
                        .Item("EXEN").Total += .Item("EX17").Total
                        .Item("EXEN").Total += .Item("EX18").Total

                    End With  'CONCEPTOS

                End With

            Catch ex As Exception
                ' An error in any week stops the remaining weeks. Amounts already booked stay in
                ' the collection.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try

        End If

    End Function

    ''' <summary>
    ''' Prices triple hours at one eighth of SueldoDiario times 3 per hour. Position 0 is the total
    ''' and position 2 the gravado, while exento at position 1 stays 0. For example, SueldoDiario
    ''' 400 and 2 hours gives 50 × 3 × 2 = 300.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()

        ' regresa el total,exento,gravado = SalarioDiario/8 * 3 * Horas

        'USO =  SUB_HORAS_EXTRAS_TRIPLES_(mTRABAJADOR,Horas)

        Dim Datos(3) As Double

        Try

            With mTRABAJADOR
                If Horas > 0 Then
                    Datos(0) = .SueldoDiario / 8 * 3 * Horas
                    ' Correcion testeo 2017
                    Datos(2) = Datos(0)
                    Datos(2) = Datos(0)
                End If
            End With
            ' When Horas is zero or negative, a four-element array of zeros is returned.
            Return (Datos)

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices double hours and splits them into exento and gravado against a cap of a daily base
    ''' times 10 for "Q" and 5 otherwise. It then trims the exento so that AcumEx plus this exento
    ''' does not pass the cap.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer, _
                                                ByVal AcumEx As Double, _
                                                ByVal ExentoUMA As Boolean) As Double()
        '--------------------------------------------------------------------------------------------------------------
        ' CALCULA DATOS DE MONTO TOTAL, EXENTO Y GRAVADO DE UN CONCEPTO
        ' regresa el total,exento,gravado = SalarioDiario/8 * 2 * Horas
        '--------------------------------------------------------------------------------------------------------------
        'USO =  SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR,mPERIODO,Horas,MontoAnterior, _
        'ExentosAnteriores,AcumuladoExento,ExentoUMA)


        Dim Datos(4) As Double
        Dim UMA As Double
        Dim Factor As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then
                    UMA = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    '******************************************************************************************************
                    ' Tiempo Extra Exento
                    ' UMA *  Limite por Tipo de Empleado (5 Categoria, 10 Confianza)
                    '******************************************************************************************************
                    ' 09022022 --> UMA * 10
                    Factor = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 10, 5)
                    ' For example, a daily base of 100 gives Limit 1000 under "Q" and 500
                    ' otherwise.
                    Dim Limit As Double = UMA * Factor

                    ' For example, SueldoDiario 400 and 9 hours gives 400 / 8 × 2 × 9 = 900.
                    Datos(0) = .SueldoDiario / 8 * 2 * Horas

                    ' si tiene solo 1 semana  porcentaje= 1 igual se reparte igualito
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        ' At or below the minimum wage, the whole amount is exento and gravado
                        ' stays 0.
                        Datos(1) = Datos(0)
                        Datos(3) = Datos(0)
                    Else
                        ' Otherwise half the amount is exento, up to Limit. For example, 900
                        ' against Limit 500 gives half 450, so exento, gravado and running amount
                        ' are each 450.
                        If Datos(0) / 2 <= Limit Then
                            Datos(1) = Datos(0) / 2
                            Datos(2) = Datos(0) / 2
                            Datos(3) = Datos(0) / 2
                        Else
                            '----------------------------------------------------------------------------------
                            ' cuando las horas extras exceden del limite
                            ' el gravado se toma en cuenta como percepciones anteriores, no uso esta propiedad
                            ' Excedente = 0 entra completo como gravado ,egreso como resta del limite neto
                            '----------------------------------------------------------------------------------
                            Datos(1) = Limit
                            ' Above the cap, exento is Limit and the rest is gravado. For example,
                            ' 1200 against 500 gives 500 exento and 700 gravado.
                            Datos(2) = (Datos(0) - Limit)
                            Datos(3) = Limit
                        End If
                    End If

                    ' correcion
                    ' cuando ya no hay monto exento sino todo lo anterior es gravado
                    If AcumEx + Datos(3) > Limit Then
                        ' When AcumEx plus this amount would pass Limit, exento becomes only what
                        ' is left and the running amount is pinned at Limit. For example, AcumEx
                        ' 200 plus 450 against 500 gives exento 300 and running amount 500.
                        ' Otherwise the running amount is AcumEx plus this exento.
                        Datos(1) = Limit - AcumEx
                        If Datos(1) < 0 Then Datos(1) = 0
                        Datos(3) = Limit
                    Else
                        Datos(3) = AcumEx + Datos(3)
                    End If

                End If

            End With

            ' When Horas is zero or negative, all five positions are 0 and no correction is
            ' applied.
            Return (Datos)

        Catch ex As Exception
            ' If this catch runs, the function ends without a Return, so the caller receives
            ' Nothing instead of an array.
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prices fixed extra hours at SueldoDiario / 7 × 2 per hour, using the same exento split as
    ''' the dobles helper. It applies no correction against AcumEx.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_FIJAS_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer, _
                                                ByVal AcumEx As Double, _
                                                ByVal ExentoUMA As Boolean) As Double()
        '--------------------------------------------------------------------------------------------------------------
        ' CALCULA DATOS DE MONTO TOTAL, EXENTO Y GRAVADO DE UN CONCEPTO
        ' regresa el total,exento,gravado = SalarioDiario/7 * 2 * Horas
        '--------------------------------------------------------------------------------------------------------------
        'USO =  SUB_HORAS_EXTRAS_FIJAS_P_(mTRABAJADOR,mPERIODO,Horas,MontoAnterior, _
        'ExentosAnteriores,AcumuladoExento,ExentoUMA)


        Dim Datos(4) As Double
        Dim Limit As Double

        Try

            With mTRABAJADOR

                If Horas > 0 Then
                    ' The cap here is always 5 times the daily base, whatever the Categoria.
                    Limit = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5
                    ' For example, SueldoDiario 350 and 3 hours gives 50 × 2 × 3 = 300. Against a
                    ' cap of 500, half is 150, so exento, gravado and running amount are each 150.
                    Datos(0) = .SueldoDiario / 7 * 2 * Horas

                    ' si tiene solo 1 semana  porcentaje= 1 igual se reparte igualito
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Datos(1) = Datos(0)
                        Datos(3) = Datos(0)
                    Else
                        ' Amounts whose half exceeds the cap are split as Limit exento and the
                        ' rest gravado, with position 3 set to Limit.
                        If Datos(0) / 2 <= Limit Then
                            Datos(1) = Datos(0) / 2
                            Datos(2) = Datos(0) / 2
                            Datos(3) = Datos(0) / 2
                        Else
                            Datos(1) = Limit
                            Datos(2) = (Datos(0) - Limit)
                            Datos(3) = Limit
                        End If
                    End If
                End If

            End With

            ' When Horas is zero or negative, the array returned is all zeros.
            Return (Datos)
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_FIJAS_P_ : " & ex.Message)
        End Try
    End Function

End Class
