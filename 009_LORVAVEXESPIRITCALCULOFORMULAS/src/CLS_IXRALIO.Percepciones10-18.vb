' Computes payroll perception concepts: overtime, holidays and rest days worked, advances,
' bonuses, retroactive pay, double shifts, compensations and amounts captured directly. Each
' method reads a worker's SueldoDiario and the Cap1/Cap2 values captured on a concept, then writes
' Total, Exento and Gravado into the shared concept collection by code. Each one also adds onto
' the running totals PGR1 and EXEN, so every call adds again. p_10_HORAS_EXTRAS_ groups overtime
' records by week and feeds each week to private helpers. Each helper returns an array of total,
' exempt, taxed and running exempt. Errors are shown in a message box instead of being rethrown.
Imports System.Windows.Forms

Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Merges the overtime records into one row per week and splits each week's hours into doubles
    ''' and triples. Concepts 10, 11, 17 and 18 are then priced week by week. mSUMAPERCEPCIONES
    ''' carries the exempt amount already granted, across weeks and across concepts 10, 17 and 18,
    ''' so that later weeks are limited by what earlier ones used. If a helper fails it shows its
    ''' message and returns Nothing, and indexing that result fails here and lands in this method's
    ''' Catch.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        ''''''***************************************************************
        ''''''********************** CONCEPTOS ******************************
        ''''''***************************************************************

        ' FORMULA DE  HORAS EXTRAS DOBLES 
        ' NOM10 
        ' HORAS EXTRAS EXENTAS 
        ' PGR1 
        ' EXEN 
        ' ________________12______________________________________
        ' FORMULA DE  HORAS EXTRAS DOBLES 
        ' EXTRAS_1 = EX10 
        ' ________________12A_____________________________________
        ' FORMULA DE LA HORAS EXTRAS TRIPLES 
        ' ( NOM10 /8 )  * 3 * NIVEL DE LAS HORAS  
        ' PGR1 

        If mCONCEPTOSHrs Is Nothing Then
            ' Without overtime records nothing is reset or added, and every concept keeps its
            ' incoming values.
            Exit Function
        End If

        Dim mCONCEPTOR As CLS_CONCEPTO
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mCONCEPTOSCALC As CLS_COLLECTION_CONCEPTOS

        Try

            ' Both names refer to the same collection, so every change below lands in the caller's
            ' mCONCEPTOS.
            mCONCEPTOSCALC = mCONCEPTOS

            'INICIALIZA LOS IMPORTES 
            mCONCEPTOSCALC.Item("10").Total = 0
            ' The weekly loop adds onto these with +=, so they must start from zero on each run.
            mCONCEPTOSCALC.Item("EX10").Total = 0
            mCONCEPTOSCALC.Item("11").Total = 0

            'CONCEPTOS DE  FESTIVOS 
            Dim xFestivos() As Double
            Dim xDescanso() As Double
            Dim xDescansoL() As Double
            Dim nFestivos() As Double

            Dim iDomingosLaborados As Integer
            Dim nImporteLaborado1 As Double
            Dim nImporteLaborado2 As Double
            Dim nImporteLaborado3 As Double
            Dim nExentos As Integer, nGravados As Integer
            Dim mDOS As Double, mTRES As Double, mDIAS As Double
            Dim mLIMITE As Double, mSUMAPERCEPCIONES As Double
            Dim mTiempoExtra As CLS_TIEMPoEXTRA
            Dim mLista As CLS_TIEMPoEXTRA_COLLECTION
            Dim iSEMANAS_TRUNCAS As Integer
            mSUMAPERCEPCIONES = 0
            Dim mSumaTiempoExtra As CLS_TIEMPoEXTRA

            mLista = New CLS_TIEMPoEXTRA_COLLECTION

            ' iCALC holds the previous record's week. It starts at 0, so the first record with a
            ' nonzero week opens a new summary row.
            Dim iCALC As Integer

            ' Records are merged only when the same week appears on consecutive records. A change
            ' of week opens a new summary row, which is added to mLista under the week number as
            ' its key.
            For Each mTiempoExtra In mCONCEPTOSHrs
                If mTiempoExtra.Semana <> iCALC Then
                    mSumaTiempoExtra = New CLS_TIEMPoEXTRA
                    mSumaTiempoExtra.ClaveConcepto = mTiempoExtra.Semana.ToString
                Else
                    ' Same week as the previous record, so the row already in mLista is fetched by
                    ' its week key and the amounts keep adding onto it.
                    mSumaTiempoExtra = mLista.Item(mTiempoExtra.Semana.ToString)
                End If

                mSumaTiempoExtra.DescansoActuales += mTiempoExtra.DescansoActuales
                mSumaTiempoExtra.DescansoAnteriores += mTiempoExtra.DescansoAnteriores
                mSumaTiempoExtra.DescansoTotal += mTiempoExtra.DescansoTotal
                mSumaTiempoExtra.FestivoActual += mTiempoExtra.FestivoActual
                mSumaTiempoExtra.FestivoAnteriores += mTiempoExtra.FestivoAnteriores
                mSumaTiempoExtra.FestivoTotal += mTiempoExtra.FestivoTotal
                mSumaTiempoExtra.HorasExtraActuales += mTiempoExtra.HorasExtraActuales
                mSumaTiempoExtra.HorasExtraAnteriores += mTiempoExtra.HorasExtraAnteriores
                mSumaTiempoExtra.HorasExtraTotales += mTiempoExtra.HorasExtraTotales
                ' A week counts as truncated if any of its records is, and truncated weeks are
                ' skipped by the pricing step below.
                mSumaTiempoExtra.IsSemanaTrunca = mSumaTiempoExtra.IsSemanaTrunca Or mTiempoExtra.IsSemanaTrunca
                mSumaTiempoExtra.ClavePeriodo = mTiempoExtra.ClavePeriodo
                mSumaTiempoExtra.Semana = mTiempoExtra.Semana

                ' Only a newly created row is added. A fetched row is already in the list and is
                ' changed in place.
                If mTiempoExtra.Semana <> iCALC Then mLista.Add(mSumaTiempoExtra)
                iCALC = mTiempoExtra.Semana
            Next

            'SE LOS AGREGA A LOS CONCEPTOS  
            With mCONCEPTOSCALC
                ' Each pass handles one merged week. mDOS is always 1 here, and the helpers use it
                ' as the multiplier of their exempt cap.
                For Each mTiempoExtra In mLista
                    'VALIDACION DE HORAS EXTRAS  DOBLES 
                    mDOS = 1
                    mTRES = 0
                    mDIAS = 0
                    mLIMITE = 0

                    'HORAS EXTRAS SEMANALES  
                    'HORAS EXTRAS SEMANALES TOPE DE DOBLES 
                    nGravados = (9 * mDOS)
                    ' The first nGravados hours of the week (9 with mDOS = 1) count as doubles and
                    ' the rest as triples. For example, 12 hours gives 9 doubles and 3 triples,
                    ' while 5 hours gives 5 doubles and 0 triples. Both splits use +=, onto
                    ' whatever the row already holds.
                    mTiempoExtra.HorasExtraDobles += IIf(mTiempoExtra.HorasExtraActuales >= nGravados, nGravados, mTiempoExtra.HorasExtraActuales)

                    'TIPO DE HORAS TRIPLES 
                    mTiempoExtra.HorasExtraTriples += IIf(mTiempoExtra.HorasExtraActuales >= nGravados, mTiempoExtra.HorasExtraActuales - nGravados, 0)


                    ' Truncated weeks keep their hour split but add nothing to concepts 10, 11, 17
                    ' or 18.
                    If Not mTiempoExtra.IsSemanaTrunca Then
                        'CONCEPTO 10 
                        'MODULO DE CALCULO DE  HORAS EXTRAS 
                        nFestivos = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mTiempoExtra.HorasExtraDobles, 0, mDOS, mSUMAPERCEPCIONES, .Item("10").Exento_UMA)
                        .Item("10").Cap1 += mTiempoExtra.HorasExtraDobles
                        .Item("10").Total += nFestivos(0)
                        .Item("EX10").Total += nFestivos(1)
                        .Item("PGR1").Total += nFestivos(2)
                        .Item("10").Exento += nFestivos(1)
                        ' Gravado is recomputed from the running totals, so it includes any amount
                        ' that AcumEx cut from the exempt share.
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        mSUMAPERCEPCIONES += nFestivos(1)

                        'CONCEPTO 11
                        'MODULO DE CALCULO DE  HORAS EXTRAS 
                        nFestivos = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mTiempoExtra.HorasExtraTriples)
                        .Item("11").Cap1 += mTiempoExtra.HorasExtraTriples
                        .Item("11").Total += nFestivos(0)
                        .Item("PGR1").Total += nFestivos(2)
                        .Item("11").Exento = 0
                        .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                        'CONCEPTO 17
                        'MODULO DE CALCULO DE  HORAS EXTRAS 
                        xDescanso = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mTiempoExtra.FestivoActual, 0, mDOS, mSUMAPERCEPCIONES, .Item("17").AplicaUma)
                        .Item("17").Cap1 += mTiempoExtra.FestivoActual
                        .Item("17").Total += xDescanso(0)
                        .Item("EX17").Total += xDescanso(1)
                        .Item("PGR1").Total += xDescanso(2)
                        .Item("17").Exento += xDescanso(1)
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        mSUMAPERCEPCIONES += xDescanso(1)

                        'CONCEPTO 18
                        'MODULO DE CALCULO DE  HORAS EXTRAS 
                        xDescansoL = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mTiempoExtra.DescansoActuales, 0, mDOS, mSUMAPERCEPCIONES, .Item("18").AplicaUma)
                        .Item("18").Cap1 += mTiempoExtra.DescansoActuales
                        .Item("18").Total += xDescansoL(0)
                        .Item("EX18").Total += xDescansoL(1)
                        .Item("PGR1").Total += xDescansoL(2)
                        .Item("18").Exento += xDescansoL(1)
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        mSUMAPERCEPCIONES += xDescansoL(1)
                    End If
                Next
                ' After all weeks, the three exempt subtotals are folded into EXEN.
                .Item("EXEN").Total += .Item("EX10").Total
                .Item("EXEN").Total += .Item("EX17").Total
                .Item("EXEN").Total += .Item("EX18").Total

            End With

        Catch ex As Exception
            ' Errors are reported and swallowed, so totals written before the failure stay in the
            ' collection.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices triple overtime as SueldoDiario / 8 × 3 per hour. For example, SueldoDiario 400 with
    ''' 3 hours gives 450. The whole amount goes to index 2 (taxed) and index 1 stays 0. Hours of
    ''' zero or less return an all-zero array of four elements (xR(3) declares indexes 0 to 3).
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim t As Double
        Dim xR(3) As Double


        Try
            With mTRABAJADOR
                t = Horas
                'IMPORTE EXENTO 
                If Horas > 0 Then
                    xR(0) = ((.SueldoDiario / 8) * 3) * Horas
                    xR(2) = xR(0)
                    xR(2) = xR(0)

                End If

            End With

            SUB_HORAS_EXTRAS_TRIPLES_01_ = xR

            '3 EXTRAS GRAVADAS 

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Prices double overtime as SueldoDiario / 8 × 2 per hour. The exempt cap is the UMA or
    ''' minimum-wage daily value × 5 × nExentos. Returns five elements: 0 total, 1 exempt, 2 taxed,
    ''' 3 running exempt including AcumEx. Hours of zero or less return all zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, _
                                        ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double, _
                                        ByVal ExentoUMA As Boolean) As Double()

        Dim TopeExento As Double
        Dim xR(4) As Double


        Try
            With mTRABAJADOR

                'IMPORTE EXENTO 
                If Horas > 0 Then
                    ' IIf evaluates both values before choosing. With ExentoUMA, a daily value of
                    ' 100 and nExentos 1, the cap is 500.
                    TopeExento = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * nExentos
                    xR(0) = ((.SueldoDiario / 8) * 2) * Horas

                    ' The all-exempt test compares against SalarioMinimoDf whether or not
                    ' ExentoUMA is set. At or below it, the whole amount is exempt and nothing is
                    ' taxed.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        xR(1) = xR(0)
                        xR(3) = xR(0)
                    ElseIf (xR(0) / 2) <= TopeExento Then
                        xR(1) = xR(0) / 2
                        xR(2) = xR(0) / 2
                        xR(3) = xR(0) / 2
                    Else
                        xR(1) = TopeExento
                        xR(2) = xR(0) - TopeExento
                        xR(3) = TopeExento
                    End If


                    ' Limits the exempt share by what earlier calls already used. With AcumEx 450
                    ' and a new 450 against a cap of 500, the exempt share drops to 50 and index 3
                    ' becomes 500. Once AcumEx reaches the cap the exempt share is 0. Index 2 is
                    ' not raised here.
                    If AcumEx + xR(3) > TopeExento Then
                        xR(1) = TopeExento - AcumEx
                        If xR(1) < 0 Then xR(1) = 0
                        xR(3) = TopeExento
                    Else
                        xR(3) = AcumEx + xR(3)
                    End If

                End If

            End With

            SUB_HORAS_EXTRAS_DOBLES_P_ = xR

            '3 EXTRAS GRAVADAS 

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Prices rest days worked at SueldoDiario × 2 per day, with the same split and AcumEx limit as
    ''' the double-overtime helper. The base is UMA only when AplicaUMA trims to "SI", and the
    ''' all-exempt test compares against that same base. The cap uses nExentos as passed, so it does
    ''' not grow with the number of days.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                            ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, _
                            ByVal AplicaUMA As String) As Double()

        Dim SalarioBase As Double
        Dim TopeExento As Double
        Dim xR(4) As Double


        Try
            With mTRABAJADOR


                'IMPORTE EXENTO 
                If Dias > 0 Then
                    SalarioBase = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    TopeExento = SalarioBase * 5 * nExentos
                    ' For example, SueldoDiario 400 for 1.5 days gives 1200. Against a base of 100
                    ' the cap is 500 (nExentos 1), so half (600) is over the cap: 500 is exempt
                    ' and 700 taxed.
                    xR(0) = (.SueldoDiario * 2) * Dias


                    If .SueldoDiario <= SalarioBase Then
                        xR(1) = xR(0)
                        xR(3) = xR(0)
                    ElseIf (xR(0) / 2) <= TopeExento Then
                        xR(1) = xR(0) / 2
                        xR(2) = xR(0) / 2
                        xR(3) = xR(0) / 2
                    Else
                        xR(1) = TopeExento
                        xR(2) = xR(0) - TopeExento
                        xR(3) = TopeExento
                    End If

                    If AcumEx + xR(3) > TopeExento Then
                        xR(1) = TopeExento - AcumEx
                        If xR(1) < 0 Then xR(1) = 0
                        xR(3) = TopeExento
                    Else
                        xR(3) = AcumEx + xR(3)
                    End If

                End If

            End With

            SUB_DESCANSO_ = xR

            '3 EXTRAS GRAVADAS 

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Prices holidays worked like SUB_DESCANSO_. Here, though, nExentos is replaced by the number
    ''' of days rounded up, so the exempt cap grows with each day or part of a day.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                            ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, _
                            ByVal AplicaUMA As String) As Double()

        Dim SalarioBase As Double
        Dim TopeExento As Double
        Dim xR(4) As Double


        Try
            With mTRABAJADOR


                'IMPORTE EXENTO 
                If Dias > 0 Then
                    SalarioBase = IIf(AplicaUMA.Trim = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' Rounds days up to whole days: 1.5 becomes 2 and 2 stays 2. The Double is
                    ' converted to Decimal for Truncate.
                    nExentos = IIf((Dias - Decimal.Truncate(Dias) > 0), Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))

                    ' With a base of 100 and 1.5 days, the cap is 100 × 5 × 2 = 1000, so for
                    ' SueldoDiario 400 (total 1200) half (600) is fully exempt.
                    TopeExento = SalarioBase * 5 * nExentos
                    xR(0) = (.SueldoDiario * 2) * Dias


                    If .SueldoDiario <= SalarioBase Then
                        xR(1) = xR(0)
                        xR(3) = xR(0)
                    ElseIf (xR(0) / 2) <= TopeExento Then
                        xR(1) = xR(0) / 2
                        xR(2) = xR(0) / 2
                        xR(3) = xR(0) / 2
                    Else
                        xR(1) = TopeExento
                        xR(2) = xR(0) - TopeExento
                        xR(3) = TopeExento
                    End If

                    ' The running-exempt limit uses this call's own cap, which depends on the day
                    ' count, against the AcumEx built up by the other concepts.
                    If AcumEx + xR(3) > TopeExento Then
                        xR(1) = TopeExento - AcumEx
                        If xR(1) < 0 Then xR(1) = 0
                        xR(3) = TopeExento
                    Else
                        xR(3) = AcumEx + xR(3)
                    End If

                End If

            End With
            SUB_FESTIVO_ = xR

            '3 EXTRAS GRAVADAS 

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, Cap1 is taken directly as the amount. Otherwise the Total
    ''' already present is kept. The amount is entirely taxed and added to PGR1.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("10A").Capturado = True Then .Item("10A").Total = .Item("10A").Cap1

                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is Cap1 days × SueldoDiario plus the Cap2 amount. For example, 2 days at 400 plus 100
    ''' gives 900. When Cap1 is zero the existing Total is kept and Cap2 is added onto it.
    ''' Everything is taxed.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("12").Cap1 <> 0 Then .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("12").Total += .Item("12").Cap2

                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 12: Cap1 days × SueldoDiario, then Cap2 is added onto Total. The whole
    ''' amount goes to PGR1 as taxed.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13").Cap1 <> 0 Then .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("13").Total += .Item("13").Cap2

                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is the taxed part and Cap2 the exempt part, added to PGR1 and EXEN respectively. For
    ''' example, Cap1 300 and Cap2 200 give Total 500 with 200 exempt.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Cant As Double, Cant1 As Double
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then Cant1 = .Item("14").Cap1
                If .Item("14").Cap2 <> 0 Then Cant = .Item("14").Cap2
                .Item("14").Total = Cant1 + Cant
                .Item("PGR1").Total += Cant1
                .Item("EXEN").Total += Cant
                .Item("14").Exento = Cant
                .Item("14").Gravado = Cant1
            End With

        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Each Cap1 day is paid at twice SueldoDiario, and Cap2 is then added. For example, 1 day at
    ''' 400 plus 50 gives 850. Both branches give 0 when Cap1 is 0, because Total is set before Cap2
    ''' is added.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("15").Capturado = True Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                .Item("15").Total += .Item("15").Cap2

                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as concepts 12 and 13: Cap1 days × SueldoDiario, with Cap2 added onto Total. The
    ''' result is fully taxed.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("16").Cap1 <> 0 Then .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("16").Total += .Item("16").Cap2

                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 is taken directly as the amount, overwriting Total, and is fully taxed.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as concept 16A: Cap1 becomes Total, all taxed and added to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices holidays worked from captured days, paying each day at twice SueldoDiario plus Cap2.
    ''' Half the total is exempt, capped at 5 × base when Cap1 is under 2 and 10 × base otherwise.
    ''' EX17 is overwritten, not added to, so it replaces any value p_10_HORAS_EXTRAS_ put there.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    Dim TopeExento As Double
                    'DOMINGO LABORADO 
                    'SALARIO normal + 50% del salario normal = 2 dias de percepciones 
                    TopeExento = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' PGR1 receives the whole Total here, exempt part included.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2

                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    'IMPORTE EXENTO SERA EL 50% ( Dias Laborados * Salario Diario ) / 2 
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > TopeExento * 5 Then
                            .Item("17").Exento = TopeExento * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        'cuando es una semana 
                        If .Item("17").Total / 2 > TopeExento * 10 Then
                            .Item("17").Exento = TopeExento * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    .Item("EX17").Total = .Item("17").Exento

                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rule as concept 17, applied to concept 18 and EX18. The base is UMA only when AplicaUma
    ''' equals "SI" exactly, without trimming.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim TopeExento As Double
                    'DOMINGO LABORADO 
                    'SALARIO normal + 50% del salario normal = 2 dias de percepciones 

                    TopeExento = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0
                    'IMPORTE EXENTO SERA EL 50% ( Dias Laborados * Salario Diario ) / 2 
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > TopeExento * 5 Then
                            .Item("18").Exento = TopeExento * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        'cuando es una semana 
                        If .Item("18").Total / 2 > TopeExento * 10 Then
                            .Item("18").Exento = TopeExento * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    ' Overwrites EX18 with this concept's exempt amount alone.
                    .Item("EX18").Total = .Item("18").Exento

                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

End Class
