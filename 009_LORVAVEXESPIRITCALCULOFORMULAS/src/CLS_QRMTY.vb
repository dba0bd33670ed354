' Computes one worker's payroll for one period by writing Total, Exento, Gravado, Cap1 and Saldo
' values into a string-keyed concept collection that every method reads and changes in place.
' ProcesarCalculoNomina sets the order. Day counts come first. Perceptions follow; they add
' taxable amounts to PGR1 or PGR2 and exempt amounts to EX keys. A totals pass then rebuilds PERC,
' EXEN and PGR1, PGR2, PGR3 from each concept, and deductions, provision concepts, net pay and
' rounding come after it. The aguinaldo, savings-fund and special-period entry points run shorter
' chains over the same collection. Each calculation method catches its own exceptions and shows a
' message box, so a failing step leaves its concepts as they were and the chain goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

''' <summary>
''' The ProcesarCalculo* subs implement I_FORMULARIO. The p_, d_ and c_ functions are declared
''' without a return type, so they return Object, and since none assigns a result each yields
''' Nothing. Callers use them only for what they write into mCONCEPTOS. The SUB_ helpers are the
''' only functions that return values, as Double arrays.
''' </summary>
Public Class CLS_QRMTY
    Implements I_FORMULARIO
    ''' <summary>
    ''' Sets concept 01 as days times SueldoDiario. Captured with Cap1 non-zero, Cap1 is a day count
    ''' that also replaces DVIG's total. Captured with Cap1 zero, a non-zero Cap2 is a fixed amount,
    ''' and with both zero the total is 0. Not captured, the day count and Cap1 both come from DVIG,
    ''' so c_DVIG_DIAS_TRABAJADOS_ and the DAUS and DINCAP steps must run first. Example:
    ''' SueldoDiario 300 and DVIG 15 give Total 4500, all of it Gravado, and PGR1 rises by 4500.
    ''' </summary>
    Public Function p_01_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("01")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' Writing the captured days into DVIG makes every later reader of DVIG use
                        ' the captured count instead of DiasTrabajados. Those readers include
                        ' p_42, p_45, d_51_ISPT_, d_52, d_59 and the provision methods.
                        mCONCEPTOS("DVIG").Total = mCONCEPTOS("01").Cap1
                        .Total = mTRABAJADOR.SueldoDiario * .Cap1

                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2

                    Else
                        ' A capture with all fields zero clears a previous salary instead of
                        ' keeping it.
                        .Total = 0
                    End If

                Else
                    ' Cap1 is refreshed from DVIG on every uncaptured run, so it always shows the
                    ' days actually paid.
                    .Cap1 = mCONCEPTOS("DVIG").Total
                    .Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("DVIG").Total
                End If
                ' No part of this salary is exempt, so Gravado equals Total here.
                .Exento = 0
                .Gravado = .Total - .Exento
                ' PGR1 is a running sum at this point. In ProcesarCalculoNomina,
                ' c_PGR1_PERCEPCION_GRAVADA_ later replaces it with the sum of Gravado over
                ' Reglamento 80 concepts.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("01").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 02 to the worker's DiasDescanso times SueldoDiario, e.g. 2 × 300 = 600. It is
    ''' Overridable so a derived class can supply another rule. Exento, Gravado and PGR1 are not
    ''' written here.
    ''' </summary>
    Public Overridable Function p_02_SEPTIMO_DIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim DiasDomingos As Integer
            With mCONCEPTOS("02")
                Dim Dif As Integer = 0
                Dim f As Integer
                ' DateDiff counts day boundaries crossed, so a period from the 1st to the 15th
                ' gives 14 and the loop below makes 15 passes.
                Dif = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mPERIODO.FechaFinal)


                Dim Fec As Date = mPERIODO.FechaInicial
                For f = 0 To Dif
                    ' The date moves forward before the test, so the dates examined run from the
                    ' day after FechaInicial through the day after FechaFinal.
                    Fec = Fec.AddDays(1)
                    If (Fec.DayOfWeek = DayOfWeek.Sunday) Then
                        DiasDomingos += 1
                    End If
                Next

                ' The total comes from the worker's DiasDescanso field and does not depend on the
                ' period dates.
                .Total = mTRABAJADOR.DiasDescanso * mTRABAJADOR.SueldoDiario
            End With
        Catch ex As Exception
            MessageBox.Show("p_02_SEPTIMO_DIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured, non-zero Cap1 sets concept 03. In every other case Total keeps the value it
    ''' entered with, and that value is still added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_03_COMISIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("03")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    End If
                End If
                ' The addition happens whether or not Total changed, so a value carried in from an
                ' earlier step is counted as taxable too.
                mCONCEPTOS("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_03_COMISIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays captured units at the fixed rate gPARAMS02.CuartosExtras; Cap1 4 at a rate of 50 gives
    ''' 200. Without a non-zero capture, Total is left as it was and is still added to PGR1.
    ''' </summary>
    Public Function p_04_CUARTOS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("04")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * gPARAMS02.CuartosExtras
                    End If
                End If
                mCONCEPTOS("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_04_CUARTOS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 05 is driven by the DPEND concept's capture, not by its own. A captured non-zero
    ''' DPEND.Cap1 becomes DPEND's total and 05's Cap1, and pays that many days at SueldoDiario: 2
    ''' days × 300 = 600. p_42_FONDO_AHORRO_ and p_45_VALES_DESPENSA_ read 05's Total afterwards.
    ''' DPEND itself enters the day sums of d_51_ISPT_, d_52 and the provision methods.
    ''' </summary>
    Public Function p_05_DIAS_PENDIENTES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("05")
                If mCONCEPTOS("DPEND").Capturado Then
                    If mCONCEPTOS("DPEND").Cap1 <> 0 Then
                        mCONCEPTOS("DPEND").Total = mCONCEPTOS("DPEND").Cap1
                        mCONCEPTOS("05").Cap1 = mCONCEPTOS("DPEND").Total
                        .Total = mCONCEPTOS("DPEND").Total * mTRABAJADOR.SueldoDiario
                    End If
                End If

                mCONCEPTOS("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("d_05_DIAS_PENDIENTES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Turns the overtime records into concepts 10 and 11 (hours at double and triple pay), 17
    ''' (Festivo hours through SUB_FESTIVO_) and 18 (Descanso hours through SUB_DESCANSO_). Exempt
    ''' parts go to EX10, EX17 and EX18, and taxable parts are added to PGR1. A Nothing collection
    ''' exits before any reset, so the concepts keep their previous values.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If
        Try

            With mCONCEPTOS
                ' Only Total is cleared. Cap1 and Exento keep their incoming values and are added
                ' to with += below.
                .Item("10").Total = 0
                .Item("EX10").Total = 0
                .Item("11").Total = 0
                .Item("17").Total = 0
                .Item("EX17").Total = 0
                .Item("18").Total = 0
                .Item("EX18").Total = 0
                .Item("BIMS").Total = 0
            End With

            Dim HorasExtras As New CLS_TIEMPoEXTRA
            ' Folds every record into one object. Hour fields are summed, and ClavePeriodo and
            ' Semana end as the last record's. Total counts how often Semana differs from the
            ' previous record's; the first record is compared with the new object's starting
            ' Semana.
            For Each hrs As CLS_TIEMPoEXTRA In mCONCEPTOSHrs
                With HorasExtras
                    .DescansoActuales += hrs.DescansoActuales
                    .DescansoAnteriores += hrs.DescansoAnteriores
                    .DescansoTotal += hrs.DescansoTotal
                    .FestivoActual += hrs.FestivoActual
                    .FestivoAnteriores += hrs.FestivoAnteriores
                    .FestivoTotal += hrs.FestivoTotal
                    .HorasExtraActuales += hrs.HorasExtraActuales
                    .HorasExtraAnteriores += hrs.HorasExtraAnteriores
                    .HorasExtraTotales += hrs.HorasExtraTotales
                    .ClavePeriodo = hrs.ClavePeriodo
                    ' Example: records for weeks 10, 10 and 11 add one for the change to 11, plus
                    ' one at the first record if 10 differs from the starting value.
                    .Total += IIf(.Semana <> hrs.Semana, 1, 0)
                    .Semana = hrs.Semana
                End With
            Next

            Dim MontoAnterior As Double = 0
            Dim HorasTotales As Double
            ' Up to 18 hours are paid at double and the hours beyond 18 at triple. For example, 20
            ' current hours split into 18 double and 2 triple.
            Dim JornadaSemanal As Integer = 18
            ' nExentos is 2 when any change of week was counted and 1 otherwise. It multiplies the
            ' exempt cap of 5 × minimum wage in the double-hours and rest-day helpers. Total is
            ' cleared next because it only served as this counter.
            Dim nExentos As Double = IIf(HorasExtras.Total > 0, 2, 1)
            HorasExtras.Total = 0
            Dim mHED() As Double
            Dim mHET() As Double
            Dim mHEF() As Double
            Dim mHED17() As Double

            ' The normal path uses the Actuales fields. The truncated-week path below uses the
            ' Anteriores fields and calls each helper twice with the same hours, keeping the
            ' second result.
            If Not HorasExtras.IsSemanaTrunca Then
                'CALCULO DE HORAS EXTRAS FERIADAS Y DESCANSADAS POR SEPARADO Y GUARDAR RESULTADOS EN ARREGLO MONTOS DE HORAS EXTRAS DOBLES

                'En estructura del arreglo, la posicion 0 indica el monto total, la 1 los monto exentos y la 2 los monto gravados


                If HorasExtras.HorasExtraActuales > JornadaSemanal Then
                    HorasTotales = JornadaSemanal
                    mHED = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasTotales, 0, nExentos)
                    mCONCEPTOS("10").Cap1 += HorasTotales
                    mCONCEPTOS("10").Total += mHED(0)
                    mCONCEPTOS("EX10").Total += mHED(1)
                    mCONCEPTOS("PGR1").Total += mHED(2)
                    mCONCEPTOS("10").Exento += mHED(1)
                    mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento

                    HorasTotales = HorasExtras.HorasExtraActuales - JornadaSemanal
                    ' A non-zero captured 11.Cap1 replaces the computed excess of triple hours.
                    If mCONCEPTOS("11").Cap1 <> 0 Then
                        HorasTotales = mCONCEPTOS("11").Cap1
                    End If
                    ' Triple hours carry no exempt part. Index 2 equals index 0, so the whole
                    ' amount goes to PGR1 and concept 11 stays fully taxable.
                    mHET = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasTotales)
                    mCONCEPTOS("11").Cap1 += HorasTotales
                    mCONCEPTOS("11").Total += mHET(0)
                    mCONCEPTOS("PGR1").Total += mHET(2)
                    mCONCEPTOS("11").Exento = 0
                    mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento
                Else
                    HorasTotales = HorasExtras.HorasExtraActuales
                    mHED = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasTotales, 0, nExentos)
                    mCONCEPTOS("10").Cap1 += HorasTotales
                    mCONCEPTOS("10").Total += mHED(0)
                    mCONCEPTOS("EX10").Total += mHED(1)
                    mCONCEPTOS("PGR1").Total += mHED(2)
                    mCONCEPTOS("10").Exento += mHED(1)
                    mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                    ' With 18 or fewer current hours, triple hours are paid only when 11.Cap1 was
                    ' captured, and Cap1 is then set to those hours rather than added to.
                    If mCONCEPTOS("11").Cap1 <> 0 Then
                        HorasTotales = mCONCEPTOS("11").Cap1
                        mHET = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasTotales)
                        mCONCEPTOS("11").Cap1 = HorasTotales
                        mCONCEPTOS("11").Total += mHET(0)
                        mCONCEPTOS("PGR1").Total += mHET(2)
                        mCONCEPTOS("11").Exento = 0
                        mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento
                    End If
                End If

                HorasTotales = HorasExtras.FestivoActual
                ' SUB_FESTIVO_ recomputes its own exempt multiplier from the hour count, so the
                ' nExentos passed here does not affect its result.
                mHEF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasTotales, mHED(1), nExentos)
                mCONCEPTOS("17").Cap1 += HorasTotales
                mCONCEPTOS("17").Total += mHEF(0)
                mCONCEPTOS("EX17").Total += mHEF(1)
                mCONCEPTOS("PGR1").Total += mHEF(2)
                mCONCEPTOS("17").Exento += mHEF(1)
                mCONCEPTOS("17").Gravado = mCONCEPTOS("17").Total - mCONCEPTOS("17").Exento

                HorasTotales = HorasExtras.DescansoActuales
                ' SUB_DESCANSO_ pays SueldoDiario × 2 per unit and caps the exempt half at 5 ×
                ' minimum wage × nExentos.
                mHED17 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasTotales, mHED(1) + mHEF(1), nExentos)
                mCONCEPTOS("18").Cap1 += HorasTotales
                mCONCEPTOS("18").Total += mHED17(0)
                mCONCEPTOS("EX18").Total += mHED17(1)
                mCONCEPTOS("PGR1").Total += mHED17(2)
                mCONCEPTOS("18").Exento += mHED17(1)
                mCONCEPTOS("18").Gravado = mCONCEPTOS("18").Total - mCONCEPTOS("18").Exento
            Else
                'INICIA EL PROCESO DE LA SEMANA TRUNCA (INICIO, MITAD O FIN DE MES) 
                If HorasExtras.HorasExtraAnteriores > JornadaSemanal Then
                    HorasTotales = JornadaSemanal
                    ' Two calls are made with the same hours, and only the second result, mHED,
                    ' reaches concept 10.
                    Dim mHEDA() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasTotales, 0, nExentos)
                    Dim MontoDoblesAnteriores As Double = mHEDA(0)
                    Dim MontoDoblesExentos As Double = mHEDA(1)
                    Dim MontoDoblesGravados As Double = mHEDA(2)
                    mHED = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasTotales, MontoDoblesExentos, nExentos)
                    mCONCEPTOS("10").Cap1 += HorasTotales
                    mCONCEPTOS("10").Total += mHED(0)
                    mCONCEPTOS("EX10").Total += mHED(1)
                    mCONCEPTOS("PGR1").Total += mHED(2)
                    mCONCEPTOS("10").Exento += mHED(1)
                    mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento

                    ' Hours beyond 18 go to the triple calculation. In this path 11.Cap1 is
                    ' neither read nor updated.
                    HorasTotales = HorasExtras.HorasExtraAnteriores - JornadaSemanal

                    mHET = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, HorasTotales)
                    Dim MontoTriplesAnteriores As Double = mHET(0)
                    Dim MontoTriplesExentos As Double = mHET(1)
                    Dim MontoTriplesGravados As Double = mHET(2)
                    mCONCEPTOS("11").Total += mHET(0)
                    mCONCEPTOS("PGR1").Total += mHET(2)
                    mCONCEPTOS("11").Exento = 0
                    mCONCEPTOS("11").Gravado = mCONCEPTOS("11").Total - mCONCEPTOS("11").Exento
                Else
                    HorasTotales = HorasExtras.HorasExtraAnteriores
                    Dim mHEDA() As Double = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasTotales, 0, nExentos)
                    Dim MontoDoblesAnteriores As Double = mHEDA(0)
                    Dim MontoDoblesExentos As Double = mHEDA(1)
                    Dim MontoDoblesGravados As Double = mHEDA(2)

                    mHED = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, HorasTotales, MontoDoblesExentos, nExentos)
                    mCONCEPTOS("10").Cap1 += HorasTotales
                    mCONCEPTOS("10").Total += mHED(0)
                    mCONCEPTOS("EX10").Total += mHED(1)
                    mCONCEPTOS("PGR1").Total += mHED(2)
                    mCONCEPTOS("10").Exento += mHED(1)
                    mCONCEPTOS("10").Gravado = mCONCEPTOS("10").Total - mCONCEPTOS("10").Exento
                End If

                ' In this path Exento and Gravado of 17 and 18 are not set, and their exempt
                ' amounts are written only to EX17 and EX18.
                HorasTotales = HorasExtras.FestivoAnteriores
                mHEF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasTotales, mHED(1), nExentos)
                Dim MontoFestivosAnteriores As Double = mHEF(0)
                Dim MontoFestivosExentos As Double = mHEF(1)
                Dim MontoFestivosGravados As Double = mHEF(2)
                mHEF = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, HorasTotales, MontoFestivosAnteriores, nExentos)
                mCONCEPTOS("17").Cap1 += HorasTotales
                mCONCEPTOS("17").Total += mHEF(0)
                mCONCEPTOS("EX17").Total += mHEF(1)
                mCONCEPTOS("PGR1").Total += mHEF(2)

                HorasTotales = HorasExtras.DescansoAnteriores
                mHED17 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasTotales, mHED(1) + mHEF(1), nExentos)
                Dim MontoDescansosAnteriores As Double = mHED17(0)
                Dim MontoDescansosExentos As Double = mHED17(1)
                Dim MontoDescansosGravados As Double = mHED17(2)
                mHED17 = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, HorasTotales, MontoDescansosAnteriores, nExentos)
                mCONCEPTOS("18").Cap1 += HorasTotales
                mCONCEPTOS("18").Total += mHED17(0)
                mCONCEPTOS("EX18").Total += mHED17(1)
                mCONCEPTOS("PGR1").Total += mHED17(2)
            End If

            ' Adds the three exempt concepts to EXEN. In ProcesarCalculoNomina,
            ' c_EXEN_EXENTOS_NOMINA_ later replaces EXEN with the sum of every concept's Exento.
            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX10").Total
            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX17").Total
            mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX18").Total

        Catch ex As Exception
            MessageBox.Show("p_10_HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    'TRIPLES
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        ' With upper bound 3 the array has four elements: index 0 holds the amount, 1 the exempt
        ' part and 2 the taxable part. Triple pay is SueldoDiario / 8 × 3 per hour, so 400 a day
        ' and 2 hours give 300, all taxable. Zero or negative hours return zeros. On an exception
        ' the message is shown and the function ends without Return, so the caller gets Nothing
        ' and its own index access throws into its catch.
        Dim mRESULTADOS(3) As Double
        Try
            With mTRABAJADOR
                If Horas > 0 Then
                    mRESULTADOS(0) = (.SueldoDiario / 8) * 3 * Horas
                    mRESULTADOS(2) = mRESULTADOS(0)
                    mRESULTADOS(2) = mRESULTADOS(0)

                End If
            End With
            Return mRESULTADOS
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try
    End Function

    'DOBLES
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer) As Double()
        ' Double pay is SueldoDiario / 8 × 2 per hour. A worker at or below the minimum wage gets
        ' the whole amount exempt. Otherwise half the amount is exempt, up to 5 × minimum ×
        ' nExentos, and the rest is taxable. Example with minimum 200, nExentos 1 (cap 1000) and
        ' SueldoDiario 400: 10 hours give 1000, and half, 500, is under the cap, so 500 is exempt
        ' and 500 taxable. 30 hours give 3000, and half, 1500, exceeds the cap, so 1000 is exempt
        ' and 2000 taxable.
        Dim mRESULTADOS(3) As Double
        Try
            With mTRABAJADOR
                Dim mPeriodo2 As CLS_PERIODO = mPERIODO
                If Horas > 0 Then
                    ' The minimum wage is fetched only when there are hours, so a zero-hour call
                    ' returns zeros without reading it.
                    Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim ExentaDoble As Double = (SalarioMinimoGeneral * 5) * nExentos
                    mRESULTADOS(0) = ((.SueldoDiario / 8) * 2) * Horas
                    If .SueldoDiario <= SalarioMinimoGeneral Then
                        ' Index 2 stays 0 in this branch, so nothing from it reaches PGR1.
                        mRESULTADOS(1) = mRESULTADOS(0)
                    Else
                        If (mRESULTADOS(0) / 2) <= ExentaDoble Then
                            mRESULTADOS(1) = (mRESULTADOS(0) / 2)
                            mRESULTADOS(2) = (mRESULTADOS(0) / 2)
                        Else
                            mRESULTADOS(1) = ExentaDoble
                            mRESULTADOS(2) = mRESULTADOS(0) - ExentaDoble
                        End If
                    End If
                End If
            End With
            Return mRESULTADOS
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same exempt rule as the double-hours helper, but the unit is a whole day: SueldoDiario × 2 ×
    ''' Dias. With SueldoDiario 400, 1 day, minimum 200 and nExentos 2 (cap 2000), the amount is
    ''' 800. Half, 400, is under the cap, so 400 is exempt and 400 taxable.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mRESULTADOS(3) As Double
        Try
            With mTRABAJADOR
                Dim mPeriodo2 As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim ExentaDoble As Double = (SalarioMinimoGeneral * 5) * nExentos
                    mRESULTADOS(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= SalarioMinimoGeneral Then
                        mRESULTADOS(1) = mRESULTADOS(0)
                    Else
                        If (mRESULTADOS(0) / 2) <= ExentaDoble Then
                            mRESULTADOS(1) = (mRESULTADOS(0) / 2)
                            mRESULTADOS(2) = (mRESULTADOS(0) / 2)
                        Else
                            mRESULTADOS(1) = ExentaDoble
                            mRESULTADOS(2) = mRESULTADOS(0) - ExentaDoble
                        End If
                    End If
                End If
            End With
            Return mRESULTADOS
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Pays SueldoDiario × 2 per unit like SUB_DESCANSO_, but replaces the nExentos argument with
    ''' the unit count rounded up. Each started unit therefore adds 5 × minimum wage to the exempt
    ''' cap.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double) As Double()
        Dim mRESULTADOS(3) As Double
        Try
            With mTRABAJADOR
                Dim mPeriodo2 As CLS_PERIODO = mPERIODO
                If Dias > 0 Then
                    Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Rounds Dias up to a whole number: 2.5 gives 3, 2 gives 2 and 0.1 gives 1.
                    ' IIf evaluates both results, which does no harm here.
                    nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    Dim ExentaDoble As Double = (SalarioMinimoGeneral * 5) * nExentos
                    mRESULTADOS(0) = (.SueldoDiario * 2) * Dias

                    If .SueldoDiario <= SalarioMinimoGeneral Then
                        mRESULTADOS(1) = mRESULTADOS(0)
                    Else
                        If (mRESULTADOS(0) / 2) <= ExentaDoble Then
                            mRESULTADOS(1) = (mRESULTADOS(0) / 2)
                            mRESULTADOS(2) = (mRESULTADOS(0) / 2)
                        Else
                            mRESULTADOS(1) = ExentaDoble
                            mRESULTADOS(2) = mRESULTADOS(0) - ExentaDoble
                        End If
                    End If
                End If
            End With
            Return mRESULTADOS
        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as the amount. With all three zero, Total
    ''' keeps its previous value. The amount is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("13")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
                mCONCEPTOS("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Splits the amount by capture field: Cap1 is the taxable part and Cap2 the exempt part.
    ''' Example: Cap1 1000 and Cap2 200 give Total 1200, PGR1 + 1000 and EXEN + 200. Total is
    ''' rebuilt from the captures on each call, so empty captures give 0.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("14")
                Dim mGravado As Double
                Dim mExento As Double

                If .Cap1 <> 0 Then mGravado = .Cap1
                If .Cap2 <> 0 Then mExento = .Cap2
                .Total = mGravado + mExento
                mCONCEPTOS("PGR1").Total += mGravado
                mCONCEPTOS("EXEN").Total += mExento
                .Exento = mExento
                .Gravado = mGravado
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays Cap1 units at twice SueldoDiario whether or not the concept is captured: 2 × (300 × 2)
    ''' = 1200. A captured Cap1 of zero gives 0, the same as the uncaptured formula would.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("15")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = .Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                mCONCEPTOS("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-non-zero rule as p_13_GRATIFICACIONES_, applied to concept 16 and added to PGR1.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("16")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
                mCONCEPTOS("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A capture sets Total to Cap1 or 0, and without one Total keeps its value. Either way the
    ''' total is added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_16B_PRESTAMO_EMPLEADO_MES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("16B")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                End If
                mCONCEPTOS("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_PRESTAMO_EMPLEADO_MES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Pays days × SueldoDiario × gPARAMS02.PrimaDominical. The exempt part is capped at one
    ''' minimum amount per day: UMA_Diario when the concept's Exento_UMA is set, otherwise
    ''' SalarioMinimoDf. Cap2 takes precedence and skips the exclusion checks, while Cap1 is subject
    ''' to them. Example: Cap1 2, SueldoDiario 300 and rate 0.25 give 150; with a daily minimum of
    ''' 100 the cap is 200, so all 150 is exempt. Nothing is added to PGR1 here; the taxable part
    ''' reaches it through Gravado in the totals pass.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS("19")
                    ' A captured concept with both Cap1 and Cap2 zero enters this block but
                    ' matches neither branch, so nothing changes.
                    If (.Cap1 <> 0) Or (.Cap2 <> 0) Or (.Capturado = True) Then
                        If .Cap2 <> 0 Then
                            .Total = (.Cap2 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                            Dim SalarioMinimo As Double
                            SalarioMinimo = IIf(.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            ' The test is strictly greater, so a total equal to the cap goes to
                            ' the else branch and becomes fully exempt, which gives the same
                            ' split.
                            If .Total > (SalarioMinimo * .Cap2) Then
                                mCONCEPTOS("EX19").Total = (SalarioMinimo * .Cap2)
                                .Exento = (SalarioMinimo * .Cap2)
                                .Gravado = .Total - .Exento
                            Else
                                mCONCEPTOS("EX19").Total = .Total
                                .Exento = .Total
                                .Gravado = .Total - .Exento
                            End If
                        ElseIf .Cap1 <> 0 Then
                            ' Each exclusion list is searched for the value wrapped in commas. An
                            ' entry therefore matches only when commas surround it in the
                            ' parameter string, and that includes the first and last entries. An
                            ' excluded worker gets Capturado False, and the function exits with
                            ' Total, Exento and EX19 as they were.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Capturado = False
                                Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Capturado = False
                                Exit Function
                            ElseIf InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Capturado = False
                                Exit Function
                            ElseIf mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Capturado = False
                                Exit Function
                            Else
                                .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * gPARAMS02.PrimaDominical
                                Dim SalarioMinimo As Double
                                SalarioMinimo = IIf(.Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If .Total > (SalarioMinimo * .Cap1) Then
                                    mCONCEPTOS("EX19").Total = (SalarioMinimo * .Cap1)
                                    .Exento = (SalarioMinimo * .Cap1)
                                    .Gravado = .Total - .Exento
                                Else
                                    mCONCEPTOS("EX19").Total = .Total
                                    .Exento = .Total
                                    .Gravado = .Total - .Exento
                                End If
                            End If
                        End If
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Captured: Cap1 vacation days × SueldoDiario, and Cap1 is copied to DVAC.Cap1, not to its
    ''' Total. Not captured: SueldoDiario × DVAC's total from c_DVAC_DIAS_VACACIONES_. Example: 6
    ''' days × 300 = 1800, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS("20")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                            mCONCEPTOS("DVAC").Cap1 = mCONCEPTOS("20").Cap1

                        Else
                            .Total = 0
                        End If
                    Else
                        .Total = mTRABAJADOR.SueldoDiario * mCONCEPTOS("DVAC").Total
                    End If
                    mCONCEPTOS("PGR1").Total += .Total

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 21 from the worker's seniority row in dbTIPOSINTEGRACION. The total is then
    ''' split into exempt and taxable parts against a cap of 15 × minimum wage. When mANUALES is
    ''' given, the cap is reduced by what EX21 has already accumulated in the year.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mPeriodo2 As CLS_PERIODO = mPERIODO
                Dim SalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                ' Integer division of elapsed days by 365, so 800 days gives 2. The provision
                ' methods use AniosCumplidos + 1 instead, so the two lookups can fall on different
                ' seniority rows for the same worker.
                Dim Antiguedad As Integer = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPeriodo2.FechaFinal) \ 365
                Dim Filtro As String = "CLAVE_FACTOR='" + mTRABAJADOR.TipoTrabajador.Trim + "' and antiguedad=" & Antiguedad.ToString & ""
                Dim DiasVacaciones, PorcentajePrima As Double
                Dim mEXENTA As Double
                ' The first matching row supplies dias_vacaciones and porcentaje_prima, each 0
                ' when DBNull. With no row both stay 0, which makes the automatic amount 0.
                Dim drTipos() As DataRow = dbTIPOSINTEGRACION.Select(Filtro)
                If drTipos.Length > 0 Then
                    With drTipos(0)
                        DiasVacaciones = IIf(Not IsDBNull(.Item("dias_vacaciones")), .Item("dias_vacaciones"), 0)
                        PorcentajePrima = IIf(Not IsDBNull(.Item("porcentaje_prima")), .Item("porcentaje_prima"), 0)
                    End With
                End If

                With mCONCEPTOS("21")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            ' A captured Cap1 is a day count multiplied by PorcentajePrima
                            ' divided by 100, as in the automatic path.
                            .Total = (.Cap1 * mTRABAJADOR.SueldoDiario) * (PorcentajePrima / 100)
                        ' Cap2 is a fixed amount. Cap3 is a percentage applied to DiasVacaciones
                        ' alone, so 12 days with Cap3 25 give 3, with no salary factor.
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = DiasVacaciones * (.Cap3 / 100)
                        Else
                            .Total = 0
                        End If
                    Else
                        ' Pays automatically only in the hire anniversary period. The hire month
                        ' must equal the period's start month in a later year, and the hire day
                        ' must lie between the period's first and last day numbers. Example: 12
                        ' days, SueldoDiario 300 and 25% give 900, less what 21 has accumulated
                        ' this year. Outside that window Total keeps its previous value.
                        If mTRABAJADOR.FechaIngreso.Year < mPeriodo2.FechaInicial.Year And mTRABAJADOR.FechaIngreso.Month = mPeriodo2.FechaInicial.Month Then
                            If mTRABAJADOR.FechaIngreso.Day >= mPeriodo2.FechaInicial.Day And mTRABAJADOR.FechaIngreso.Day <= mPeriodo2.FechaFinal.Day Then
                                .Total = DiasVacaciones * mTRABAJADOR.SueldoDiario * (PorcentajePrima / 100) - mANUALES("21").AcumuladoAnual
                            End If
                        End If

                    End If
                End With


                ' With annual figures, the cap is what remains after EX21's annual accumulation,
                ' floored at 0. Example: cap 1500 with 1000 already exempt leaves 500, so a Total
                ' of 900 gives EX21 500, Exento 500 and PGR1 + 400. A Total below the remaining
                ' cap is fully exempt.
                If Not mANUALES Is Nothing Then
                    With mANUALES("EX21")
                        mEXENTA = SalarioMinimo - .AcumuladoAnual
                        If mEXENTA < 0 Then mEXENTA = 0
                        ' The comparison is strict: when the remaining cap equals Total the else
                        ' branch runs, which gives the same full exemption with PGR1 + 0.
                        If mEXENTA > mCONCEPTOS("21").Total Then
                            mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        Else
                            mCONCEPTOS("EX21").Total = mEXENTA
                            mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - mEXENTA)
                            mCONCEPTOS("21").Exento = mEXENTA
                            mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                        End If
                    End With
                ElseIf mCONCEPTOS("21").Total > SalarioMinimo And mCONCEPTOS("21").Total > 0 Then
                    mCONCEPTOS("EX21").Total = SalarioMinimo
                    mCONCEPTOS("PGR1").Total += (mCONCEPTOS("21").Total - SalarioMinimo)
                    mCONCEPTOS("21").Exento = SalarioMinimo
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                Else
                    mCONCEPTOS("EX21").Total = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Exento = mCONCEPTOS("21").Total
                    mCONCEPTOS("21").Gravado = mCONCEPTOS("21").Total - mCONCEPTOS("21").Exento
                End If
                mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX21").Total
            End With

        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets Total to Cap1, or to 0 when Cap1 is zero, so an empty capture clears a previous value.
    ''' The amount goes to PGR2, not PGR1.
    ''' </summary>
    Public Function p_22_BONOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("22")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                Else
                    .Total = 0
                End If
                mCONCEPTOS("PGR2").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_BONOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("29")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
                mCONCEPTOS("PGR1").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Pays Cap1 days × SueldoDiario in both branches, and a captured zero gives 0. The exempt cap
    ''' is 30 × minimum wage. Example with minimum 200 (cap 6000) and SueldoDiario 300: 15 days give
    ''' 4500, fully exempt, and PGR2 + 0; 40 days give 12000, so EX30 is 6000 and PGR2 + 6000. It is
    ''' Overridable, and d_51x_REGLAMENTO_86_ later reads 30 − EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("30")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                End If
                Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                If mCONCEPTOS("30").Total > SalarioMinimoGeneral Then
                    mCONCEPTOS("EX30").Total = SalarioMinimoGeneral
                    mCONCEPTOS("PGR2").Total += (mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total)

                    mCONCEPTOS("30").Exento = SalarioMinimoGeneral
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                Else
                    mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                    ' In this branch EX30 equals Total, so the addition to PGR2 is 0.
                    mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                    mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                    mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, or keeps the previous Total. The amount is
    ''' fully taxable and goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("31")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
                mCONCEPTOS("PGR2").Total += .Total
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works only when captured. Cap1 is hours: up to 18 are paid at SueldoDiario / 8 × 2 and the
    ''' excess at / 8 × 3. Example with SueldoDiario 400: 20 hours give 50 × 2 × 18 = 1800 plus 50 ×
    ''' 3 × 2 = 300, a total of 2100, all taxable. When not captured, Total, Exento and Gravado stay
    ''' as they were and PGR1 is not touched.
    ''' </summary>
    Public Function p_39_TIEMPO_EXTRA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("39")
                If .Capturado Then
                    If .Cap1 <= 18 Then
                        .Total = ((mTRABAJADOR.SueldoDiario / 8) * 2) * .Cap1
                    Else
                        .Total = ((mTRABAJADOR.SueldoDiario / 8) * 2) * 18
                        .Total += (((mTRABAJADOR.SueldoDiario / 8) * 3) * (.Cap1 - 18))
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                    mCONCEPTOS("PGR1").Total += .Gravado
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_39_TIEMPO_EXTRA_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured concept or a non-zero Cap1 takes the first branch, so a captured concept with
    ''' Cap1 0 gets Total 0 and Cap2 and Cap3 are never read. Without captures, a worker of type SA
    ''' whose DiasAusentismo minus DiasDescansoVacaciones is below 1 gets
    ''' gPARAMS02.PremioAsistenciaSc. Each paying branch adds the amount to PGR1 and PERC, both of
    ''' which the totals pass rebuilds later. When no branch applies, nothing changes.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("40").Cap1 <> 0 Or .Item("40").Capturado Then
                    .Item("40").Total = .Item("40").Cap1
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

                ElseIf .Item("40").Cap2 <> 0 Then
                    .Item("40").Total = .Item("40").Cap2
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

                ElseIf .Item("40").Cap3 <> 0 Then
                    .Item("40").Total = .Item("40").Cap3
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

                ElseIf (mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasDescansoVacaciones) < 1 AndAlso mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                    Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("40").Total = gPARAMS02.PremioAsistenciaSc
                    .Item("PGR1").Total += .Item("40").Total
                    .Item("PERC").Total += .Item("40").Total
                    .Item("40").Exento = 0
                    .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same rules as p_40_PREMIO_PUNTUALIDAD_, applied to concept 41, and the automatic amount is
    ''' the same gPARAMS02.PremioAsistenciaSc.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                    .Item("41").Total = .Item("41").Cap1
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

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

                ElseIf (mTRABAJADOR.DiasAusentismo - mTRABAJADOR.DiasDescansoVacaciones) < 1 AndAlso mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                    Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total
                    .Item("41").Exento = 0
                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds concept 42 from three parts: the days paid, a share based on 05's amount and a share
    ''' of 14's amount. The whole sum is marked exempt in EX42 and Exento, with Gravado 0.
    ''' Porcentaje is gPARAMS02.FondoAhorroSp for type SA and FondoAhorroCp otherwise.
    ''' d_54_FONDO_AHORRO_ later copies 42's Total into 54 and 54A.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPeriodo2 As CLS_PERIODO = mPERIODO
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' The cap for the days part is minimum × 30.4166 × 10 × 0.13, halved. With
                    ' minimum 200 that is 7908.316 / 2 = 3954.158.
                    Dim AFirmeEx As Double = SalarioMinimoGeneral * 30.4166 * 10 * 0.13
                    AFirmeEx = AFirmeEx / 2
                    Dim DiasPerc As Integer = mPeriodo2.Dias
                    ' DVIG + DVAC is assigned to an Integer, so a fractional day count is rounded
                    ' to the nearest whole number, with halves going to even.
                    Dim DiasExAF As Integer = (.Item("DVIG").Total + .Item("DVAC").Total)
                    Dim Porcentaje, MontoDias, MontoAguinaldo, MontoPrima As Double

                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                        Porcentaje = gPARAMS02.FondoAhorroSp
                    Else
                        Porcentaje = gPARAMS02.FondoAhorroCp
                    End If

                    ' The cap test uses all period days, but the amount uses DVIG + DVAC. Example:
                    ' SueldoDiario 300, 15 period days and 0.13 give 585, under 3954.158, so
                    ' MontoDias = 300 × 0.13 × 15 = 585. Above the cap, the cap is prorated by
                    ' DiasExAF / DiasPerc.
                    MontoDias = (mTRABAJADOR.SueldoDiario * DiasPerc) * Porcentaje
                    If MontoDias <= AFirmeEx Then
                        MontoDias = (mTRABAJADOR.SueldoDiario * Porcentaje) * DiasExAF
                    Else
                        MontoDias = (AFirmeEx / DiasPerc) * DiasExAF
                    End If


                    ' The test holds for any non-negative total, so 05 contributes unless it is
                    ' negative. Over the cap, the amount becomes the cap per period day times the
                    ' days 05 paid, which is 05's Total / SueldoDiario.
                    If .Item("05").Total >= 0 Then
                        MontoAguinaldo = (.Item("05").Total * Porcentaje)
                        If MontoAguinaldo > AFirmeEx Then
                            MontoAguinaldo = AFirmeEx / DiasPerc * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                        End If
                    End If
                    ' Adds Porcentaje of 14's total, with no cap.
                    If .Item("14").Total <> 0 Then
                        MontoPrima = (.Item("14").Total * Porcentaje)
                    End If

                    MontoDias += MontoAguinaldo
                    MontoDias += MontoPrima
                    .Item("42").Total = MontoDias
                    .Item("EX42").Total = MontoDias
                    .Item("EXEN").Total += .Item("EX42").Total
                    .Item("42").Exento = MontoDias
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 45 under two caps. The amount is capped at round(minimum × 15.2), and the
    ''' exempt part at minimum × (DVIG + DVAC); the exempt part is written to EX49 and Exento. The
    ''' taxable rest goes to PGR1. Example: minimum 200, 15 days, SueldoDiario 300 and 10% give 450,
    ''' under both caps (3040 and 3000), so it is fully exempt.
    ''' </summary>
    Public Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Try
            Dim mPeriodo2 As CLS_PERIODO = mPERIODO
            With mTRABAJADOR
                mTRABAJADOR2 = mTRABAJADOR
                With mCONCEPTOS
                    Dim DiasPerc As Integer = mPeriodo2.Dias
                    Dim DiasExSP As Integer = CInt(.Item("DVIG").Total + .Item("DVAC").Total)
                    Dim SalarioMinimoGeneral As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    ' Math.Round with 0 digits sends halves to even: 3040.5 gives 3040.
                    Dim VsFirmeEx As Double = SalarioMinimoGeneral * 15.2
                    Dim Monto, Porcentaje, MontoPrima As Double
                    VsFirmeEx = System.Math.Round(VsFirmeEx, 0)

                    ' A captured amount leaves Porcentaje at 0, so the 05-based addition below is
                    ' also 0 for captured workers.
                    If .Item("45").Capturado Then
                        If .Item("45").Cap1 <> 0 Then
                            Monto = .Item("45").Cap1
                        Else
                            Monto = 0
                        End If
                    Else
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                            Porcentaje = gPARAMS02.ValesDespensaSp
                            Monto = (mTRABAJADOR.SueldoDiario * DiasExSP) * Porcentaje
                        Else
                            Porcentaje = gPARAMS02.ValesDespensaCp
                            Monto = (mTRABAJADOR.SueldoDiario * DiasExSP) * Porcentaje
                        End If
                    End If
                    If Monto > VsFirmeEx Then
                        Monto = VsFirmeEx

                    End If

                    ' Same 05-based proration as in p_42_FONDO_AHORRO_, measured against the vales
                    ' cap.
                    If .Item("05").Total >= 0 Then
                        MontoPrima = (.Item("05").Total * Porcentaje)
                        If MontoPrima > VsFirmeEx Then
                            MontoPrima = (VsFirmeEx / DiasPerc) * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                        End If
                    End If
                    Monto += MontoPrima
                    ' Rounds to whole units with halves going down: 450.5 gives 450 and 450.51
                    ' gives 451. For a negative amount the fraction is negative, so it truncates
                    ' toward zero.
                    If Monto - Decimal.Truncate(CDec(Monto)) > 0.5 Then
                        Monto = Decimal.Truncate(CDec(Monto)) + 1
                    Else
                        Monto = Decimal.Truncate(CDec(Monto))
                    End If

                    .Item("45").Total = Monto

                    ' VsFirmeEx is reused as the exempt cap, now minimum × DiasExSP. The exempt
                    ' part is the smaller of Total and this cap.
                    VsFirmeEx = SalarioMinimoGeneral * DiasExSP
                    Dim mEXENTO As Double = IIf(.Item("45").Total <= VsFirmeEx, .Item("45").Total, VsFirmeEx)
                    .Item("EX49").Total = mEXENTO
                    .Item("EXEN").Total += .Item("EX49").Total
                    .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                    .Item("45").Exento = mEXENTO
                    .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Runs only from ProcesarCalculoFondoAhorro. A capture sets Total to Cap1 or 0. No Exento,
    ''' Gravado or PGR value is written here; the caller's totals pass reads whatever those fields
    ''' already hold.
    ''' </summary>
    Public Function p_71_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            'Se modifica para que pueda capturarse la clave de Ahorro pagada
            With mCONCEPTOS("71")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without a capture the result goes to the period concept. It is twice the
                    ' annual 42 accumulated, which d_54 deducts in the
                    ' same amount, less what 71 has already paid. e.g. 42 = 5000, paid 0 → 10000.
                    .Total = mANUALES("42").AcumuladoAnual * 2 - mANUALES("71").AcumuladoAnual
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Used when the period's table key is not "99". Tax and subsidy come from CLS_IMPUESTOS by
    ''' table key and PGR1; with PGR1 zero or negative both are 0. A positive net goes to 51 and
    ''' clears 51A, and a negative net goes to 51A as a negative number and clears 51. A net of
    ''' exactly 0 leaves both as they were. Example: tax 500 and credit 200 give 51 = 300; tax 100
    ''' and credit 250 give 51A = −150.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mImpuesto As Double
        Dim mCredito As Double
        Dim mTOTAL As Double
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Try
            mTRABAJADOR2 = mTRABAJADOR
            With mCONCEPTOS
                Dim PGR1 As Double = .Item("PGR1").Total
                mImpuesto = 0
                mCredito = 0
                If PGR1 > 0 Then
                    mImpuesto = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                    mCredito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)

                End If
                .Item("IMP1").Total = mImpuesto
                .Item("CRED").Total = mCredito

                mTOTAL = .Item("IMP1").Total - .Item("CRED").Total
                If mTOTAL > 0 Then
                    .Item("51").Total = mTOTAL
                    .Item("51A").Total = 0
                ElseIf mTOTAL < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mTOTAL
                End If

                ' Captures override the computed split. A captured 51 clears 51A and takes its
                ' first non-zero Cap, or keeps the computed value when all Caps are zero. A
                ' captured 51A is checked afterwards, so when both are captured 51 ends at 0.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If

                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes a prorated monthly tax. PGR1 is turned into a monthly base over the days paid, the
    ''' monthly tables give tax and subsidy, and both are scaled back to the days. After the month's
    ''' first period, the month's earlier PGR1, days, IMP1 and CRED from mANUALES are included, and
    ''' what was already withheld is subtracted. ProcesarCalculoNomina uses it for table key "99";
    ''' ProcesarCalculoAguinaldo always uses it.
    ''' </summary>
    Public Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                Dim mPeriodo2 As CLS_PERIODO = mPERIODO
                Dim mANUALEs2 As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim DiasActuales As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total
                Dim DiasAnteriores As Double = mANUALES("DVIG").AcumuladoMensual + mANUALES("DVAC").AcumuladoMensual + mANUALES("DPEND").AcumuladoMensual
                Dim BaseProrrateoIsptMensual As Double
                ' In the month's first period, base = PGR1 / current days × 30.4166, so 4500 over
                ' 15 days gives 9124.98. With no days the base is 0.
                If mPeriodo2.IsMesInicio Then
                    If DiasActuales > 0 Then
                        BaseProrrateoIsptMensual = (.Item("PGR1").Total / DiasActuales) * 30.4166
                    Else
                        BaseProrrateoIsptMensual = 0
                    End If
                Else
                    ' In later periods the month's accumulated PGR1 and days are added. Example:
                    ' 4500 now and 4500 before, over 15 + 15 days, give 9000 / 30 × 30.4166 =
                    ' 9124.98.
                    BaseProrrateoIsptMensual = (.Item("PGR1").Total + mANUALES("PGR1").AcumuladoMensual)
                    If (DiasActuales + DiasAnteriores) <> 0 Then
                        BaseProrrateoIsptMensual /= (DiasActuales + DiasAnteriores)
                        BaseProrrateoIsptMensual *= 30.4166
                    Else
                        BaseProrrateoIsptMensual = 0
                    End If
                End If

                ' A captured PGR1 replaces both the total and the base, and this base uses only
                ' the current days, even outside the month's first period.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    BaseProrrateoIsptMensual = (.Item("PGR1").Total / DiasActuales) * 30.4166
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    BaseProrrateoIsptMensual = (.Item("PGR1").Total / DiasActuales) * 30.4166
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    BaseProrrateoIsptMensual = (.Item("PGR1").Total / DiasActuales) * 30.4166
                End If

                Dim IsptMensual, CreditoSubsidio As Double
                Dim TablaImpuestos As CLS_TABLAS_IMPUESTOS
                TablaImpuestos = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(BaseProrrateoIsptMensual)
                Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS
                TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(BaseProrrateoIsptMensual)
                Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
                TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(BaseProrrateoIsptMensual)
                Dim LInferior, CuotaFija, Excedente, Impuesto As Double
                ' Tax from the table 113 row is (base − LimiteInferior) × Excedente / 100 +
                ' CuotaFija. Example: base 9124.98, limit 8000, 20% and fixed 700 give 224.996 +
                ' 700 = 924.996.
                LInferior = TablaImpuestos.LimiteInferior
                CuotaFija = TablaImpuestos.CuotaFija
                Excedente = TablaImpuestos.Excedente / 100
                Impuesto = ((BaseProrrateoIsptMensual - LInferior) * Excedente) + CuotaFija

                ' Scales back to the period: 924.996 / 30.4166 × 15 = 456.16. Later in the month
                ' the product covers all days so far, and the IMP1 already withheld this month is
                ' subtracted.
                If (mPeriodo2.IsMesInicio) Then
                    .Item("IMP1").Total = (Impuesto / 30.4166) * (DiasActuales)
                Else
                    .Item("IMP1").Total = (Impuesto / 30.4166) * (DiasActuales + DiasAnteriores) - mANUALEs2("IMP1").AcumuladoMensual
                End If

                ' The subsidy is the CuotaFija of the table 115 row for the same base, prorated
                ' the same way.
                CreditoSubsidio = TablaImpuestos115.CuotaFija

                If (mPeriodo2.IsMesInicio) Then
                    .Item("CRED").Total = (CreditoSubsidio / 30.4166) * (DiasActuales)
                Else
                    .Item("CRED").Total = (CreditoSubsidio / 30.4166) * (DiasActuales + DiasAnteriores) - mANUALES("CRED").AcumuladoMensual
                End If

                ' SUBS is subtracted together with CRED. This method does not set SUBS, so
                ' whatever total it holds counts.
                Dim mTOTAL As Double = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If mTOTAL > 0 Then
                    ' Rounds to whole units with halves going down: 456.5 gives 456 and 456.51
                    ' gives 457.
                    mTOTAL = IIf(Math.Abs(mTOTAL - Decimal.Truncate(CDec(mTOTAL))) > 0.5, Decimal.Truncate(CDec(mTOTAL)) + 1, Decimal.Truncate(CDec(mTOTAL)))
                    .Item("51").Total = mTOTAL
                    .Item("51A").Total = 0
                Else
                    ' A negative net rounds away from zero past a half (−12.7 gives −13, −12.4
                    ' gives −12) and is stored in 51A. A net of exactly 0 also lands here and sets
                    ' both 51 and 51A to 0.
                    mTOTAL = IIf(Math.Abs(mTOTAL - Decimal.Truncate(CDec(mTOTAL))) > 0.5, Decimal.Truncate(CDec(mTOTAL)) - 1, Decimal.Truncate(CDec(mTOTAL)))
                    .Item("51").Total = 0
                    .Item("51A").Total = mTOTAL
                End If
                ' A negative IMP1 is moved to concept 800 as a positive amount, and neither 51 nor
                ' 51A is charged.
                If .Item("IMP1").Total < 0 Then
                    .Item("800").Total = .Item("IMP1").Total * -1
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Adds to 51 the tax on the taxable parts of 30 and 21, each taken as Total minus its EX
    ''' concept. Each part is spread to a monthly share (/ 365 × 30.4), and the tax on a month of
    ''' salary is computed with and without that share. The rate, difference / share, is then
    ''' applied to the whole taxable part. A month of salary is SueldoDiario × the days in the month
    ''' of FechaInicial. Example: taxable 3650 gives a share of 304; if tax rises from 500 to 560,
    ''' 3650 × 60 / 304 ≈ 720.39 is added.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestosX As New CLS_IMPUESTOS
        Dim ImpuestosXX As New CLS_IMPUESTOS
        Dim ImpuestosXXX As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                ' The days in the month come from FechaInicial, so a period that crosses months
                ' uses its starting month.
                Dim DiasEnMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim BaseSueldoToMensual As Double = mTRABAJADOR.SueldoDiario * DiasEnMes
                Dim ImpuestoToMensual As Double
                ImpuestosX.CalculoReglamento113_(BaseSueldoToMensual)
                Dim BasePrimaRetiro As Double = .Item("30").Total - .Item("EX30").Total
                Dim PrimaRetiroMensual As Double = (BasePrimaRetiro / 365) * 30.4
                Dim BaseTotalMasPrimaRetiro As Double = BaseSueldoToMensual + PrimaRetiroMensual
                ImpuestosXX.CalculoReglamento113_(BaseTotalMasPrimaRetiro)
                Dim Diferencia As Double = ImpuestosXX.ISPT - ImpuestosX.ISPT
                Dim PorcentajePrimaRetiro As Double
                If PrimaRetiroMensual <> 0 Then

                    PorcentajePrimaRetiro = (Diferencia / PrimaRetiroMensual)
                    PorcentajePrimaRetiro = BasePrimaRetiro * PorcentajePrimaRetiro
                Else
                    PorcentajePrimaRetiro = 0
                End If
                Dim BasePrimaVacacional As Double = .Item("21").Total - .Item("EX21").Total
                Dim PrimaVacicionalMensual As Double = (BasePrimaVacacional / 365) * 30.4
                Dim BaseTotalMasPrimaVacacionals As Double = BaseSueldoToMensual + PrimaVacicionalMensual
                ImpuestosXXX.CalculoReglamento113_(BaseTotalMasPrimaVacacionals)
                Diferencia = ImpuestosXXX.ISPT - ImpuestosX.ISPT
                Dim PorcentajePrimaVacacionals As Double
                If PrimaVacicionalMensual <> 0 Then
                    PorcentajePrimaVacacionals = (Diferencia / PrimaVacicionalMensual)
                    PorcentajePrimaVacacionals = BasePrimaVacacional * PorcentajePrimaVacacionals
                Else
                    PorcentajePrimaVacacionals = 0
                End If
                .Item("51").Total += PorcentajePrimaRetiro + PorcentajePrimaVacacionals
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_QRMTY.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Adds to 51 the PGR3 total taxed at the effective rate of a month of salary, ISPT /
    ''' (SueldoDiario × days in the month). Example: ISPT 900 on 9000 is 10%, so a PGR3 of 2000 adds
    ''' 200.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ImpuestosX As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim DiasEnMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim BaseSueldoToMensual As Double = mTRABAJADOR.SueldoDiario * DiasEnMes
                Dim ImpuestoToMensual As Double
                ImpuestosX.CalculoReglamento113_(BaseSueldoToMensual)
                Dim PorcentajeIsptM As Double = ImpuestosX.ISPT / BaseSueldoToMensual
                Dim ImpuestoSumaGravada As Double = .Item("PGR3").Total * PorcentajeIsptM
                .Item("51").Total += ImpuestoSumaGravada

            End With
        Catch ex As Exception
            MessageBox.Show("CLS_QRMTY.d_51xx_REGLAMENTO_79_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Checks that the collection returns a 51D concept before using it. A capture sets Total to
    ''' Cap1 or 0; otherwise Total is left as it was.
    ''' </summary>
    Public Function d_51D_AJUSTE_ISR_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If Not mCONCEPTOS("51D") Is Nothing Then
                With mCONCEPTOS("51D")
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        Else
                            .Total = 0
                        End If
                    End If
                End With
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AJUSTE_ISR_ANUAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 52 from SueldoIntegrado, the day counts and the rates of the newest
    ''' dbPORCIMSS row. A non-zero Cap1, Cap2 or Cap3 is taken as the amount. Otherwise a
    ''' SueldoIntegrado below SalarioMinimoDf × 1.0452 gives 0, and any other worker gets the sum of
    ''' five rate components.
    ''' </summary>
    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim droPorcIMSS() As DataRow
        Dim mPORC As DataRow
        Dim mCPT, mPDT, mCRPT, mCVT, mIVT As Double
        Dim mCVST, mIVST As Integer

        Try
            With mCONCEPTOS("52")
                Dim SalMinGen As Double = gPARAMS02.SalarioMinimoDf
                Dim TopeSMG As Double = gPARAMS02.SalarioMinimoDf
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                ElseIf mTRABAJADOR.SueldoIntegrado < (TopeSMG * 1.0452) Then
                    .Total = 0
                Else

                    Dim mTotal30 As Double = 0
                    Dim mP30 As Double = ((mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total) + mTotal30) / 365
                    Dim mBonos As Double = ((((mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total) + mCONCEPTOS("17").Total) + mCONCEPTOS("45").Total) / mTRABAJADOR.DiasTrabajados)
                    Dim mSueldoIntegrado As Double = mTRABAJADOR.SueldoIntegrado


                    ' Takes the newest rate row whose FECHA is not later than the period's final date.
                    ' With no row all rates stay 0.
                    droPorcIMSS = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    If droPorcIMSS.Length > 0 Then
                        mPORC = droPorcIMSS(0)
                        mCPT = IIf(Not IsDBNull(mPORC.Item("cpt")), mPORC.Item("cpt"), 0)
                        mPDT = IIf(Not IsDBNull(mPORC.Item("pdt")), mPORC.Item("pdt"), 0)
                        mCRPT = IIf(Not IsDBNull(mPORC.Item("crpt")), mPORC.Item("crpt"), 0)
                        mIVT = IIf(Not IsDBNull(mPORC.Item("ivt")), mPORC.Item("ivt"), 0)
                        mCVT = IIf(Not IsDBNull(mPORC.Item("cvt")), mPORC.Item("cvt"), 0)
                        ' mCVST and mIVST are Integers, so these multipliers are rounded when
                        ' assigned.
                        mCVST = IIf(Not IsDBNull(mPORC.Item("cvst")), mPORC.Item("cvst"), 0)
                        mIVST = IIf(Not IsDBNull(mPORC.Item("ivst")), mPORC.Item("ivst"), 0)
                    End If
                    Dim mCFTOTAL, mPDTTOTAL, mCVTTOTAL, mIVTTOTALCP, mIVTTOTALSP As Double
                    ' DiasVigente (DVIG + DPEND + DVAC) drives the two capped components. mDIAS
                    ' adds DAUS and drives the other three.
                    Dim DiasVigente As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total
                    Dim DiasAusentismo As Integer = mCONCEPTOS("DAUS").Total
                    Dim DiasIncapacidad As Integer = mCONCEPTOS("DINCAP").Total
                    Dim mDIAS As Integer = DiasVigente + DiasAusentismo

                    ' Only the part of SueldoIntegrado above 3 × minimum pays the cpt rate,
                    ' floored at 0. Example: SueldoIntegrado 800, minimum 200, 0.4% and 15 days
                    ' give 200 × 0.004 × 15 = 12.
                    mCFTOTAL = (mSueldoIntegrado - (SalMinGen * 3)) * (mCPT / 100) * mDIAS
                    If mCFTOTAL < 0 Then mCFTOTAL = 0

                    mPDTTOTAL = mSueldoIntegrado * (mPDT / 100) * mDIAS

                    mCVTTOTAL = (mSueldoIntegrado * (mCRPT / 100) * mDIAS)


                    ' The ivt and cvt components cap the base at ivst or cvst times the minimum.
                    ' With minimum 200 and ivst 25, a SueldoIntegrado of 6000 is charged on 5000.
                    If (mTRABAJADOR.SueldoIntegrado >= (mIVST * SalMinGen)) Then
                        mIVTTOTALCP = ((SalMinGen * mIVST) * (mIVT / 100)) * DiasVigente
                    Else
                        mIVTTOTALCP = (mTRABAJADOR.SueldoIntegrado * (mIVT / 100)) * DiasVigente
                    End If


                    If (mTRABAJADOR.SueldoIntegrado >= (mCVST * SalMinGen)) Then
                        mIVTTOTALSP = ((SalMinGen * mCVST) * (mCVT / 100)) * DiasVigente
                    Else
                        mIVTTOTALSP = (mTRABAJADOR.SueldoIntegrado * (mCVT / 100)) * DiasVigente
                    End If

                    If mCFTOTAL < 0 Then mCFTOTAL = 0

                    .Total = mCFTOTAL + mPDTTOTAL + mCVTTOTAL + mIVTTOTALCP + mIVTTOTALSP
                    ' 52A is cleared only when the formula runs; a captured 52 leaves it as it
                    ' was.
                    mCONCEPTOS("52A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors perception 45 as deduction 53. A captured non-zero Cap1 sets both 53 and 45's total.
    ''' This runs after c_EXEN and c_PGR1, so only the final c_PERC_PERCEPCIONES_ picks up the new
    ''' 45, while 45's Exento and Gravado keep their earlier split.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("53")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        mCONCEPTOS("45").Total = .Cap1
                    End If
                Else
                    .Total = mCONCEPTOS("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3; with all zero, Total keeps its previous
    ''' value.
    ''' </summary>
    Public Function d_53A_CUOTA_SINDICAL_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("53A")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SINDICAL_EXTRAORDINARIA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a capture, 54 and 54A take 42's total, and their Saldo becomes the annual
    ''' accumulation plus this period, e.g. 5000 + 585 = 5585. When mANUALES returns no 54, Saldo is
    ''' just this period. A captured non-zero Cap1 sets both totals but leaves Saldo alone, and a
    ''' captured zero changes nothing.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("54")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        mCONCEPTOS("54A").Total = .Cap1
                    End If
                Else
                    .Total = mCONCEPTOS("42").Total
                    mCONCEPTOS("54A").Total = mCONCEPTOS("42").Total
                    If mANUALES("54") IsNot Nothing Then
                        .Saldo = mANUALES("54").AcumuladoAnual + .Total
                        mCONCEPTOS("54A").Saldo = mANUALES("54A").AcumuladoAnual + mCONCEPTOS("54A").Total

                    Else
                        .Saldo = .Total
                        mCONCEPTOS("54A").Saldo = mCONCEPTOS("54A").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is the amount, even if 0. Otherwise the kardex is loaded first, and
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia receives the worker, the period, PERC, 51, 51A, 52,
    ''' six zeros and NOGR. In ProcesarCalculoNomina the PERC it sees is the one from the first
    ''' c_PERC_PERCEPCIONES_ pass, and 51, 51A and 52 are already computed by then.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS("55")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        mTRABAJADOR.LoadKardexBasico()
                        .Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave,
                                                           mPERIODO.TipoNomina, mPERIODO.Clave, mCONCEPTOS("PERC").Total,
                                                            mCONCEPTOS("51").Total, mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total,
                                                            0, 0, 0, 0, 0, 0, mCONCEPTOS("NOGR").Total)

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function


    Public Function d_56_PRESTAMOS_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mSALARIO, PagosPorPeriodo, PagosPorSemana As Double
                    ' PeriodoDias is then set to 15 whatever mPERIODO.Dias holds, so 30 /
                    ' PeriodoDias is 2 and types 2 and 3 take half a monthly amount each period.
                    Dim PeriodoDias As Integer = mPERIODO.Dias 'OJO
                    PeriodoDias = 15 ''OJO

                    If .Item("56").Capturado Then
                        If .Item("56").Cap1 <> 0 Then
                            .Item("56").Total = .Item("56").Cap1
                        Else
                            .Item("56").Total = 0
                        End If
                    Else
                        ' Types 1 and 4 take ValorCredito percent of SueldoIntegrado × days; for
                        ' example 20, 500 and 15 days give 1500. Type 2 takes ValorCredito / 2, so
                        ' 1000 gives 500. Type 3 takes SalarioMinimoDf × ValorCredito / 2. Any
                        ' other type leaves Total as it was.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then

                            .Item("56").Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (.Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total))) / 100


                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            .Item("56").Total = mTRABAJADOR.ValorCredito / (30 / PeriodoDias)

                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            mSALARIO = gPARAMS02.SalarioMinimoDf

                            .Item("56").Total = (mSALARIO * mTRABAJADOR.ValorCredito) / (30 / PeriodoDias)

                        End If
                    End If
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_56_PRESTAMOS_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Total is Cap1 or 0. Otherwise CalculaSaldoConcepto computes it from the saldo
    ''' records with False as the third argument. 62, 65, 65A, 65C, 68, 75, 76 and 77 use the same
    ''' call, while 64 passes True.
    ''' </summary>
    Public Function d_57_SAM_CLUB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("57")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("57"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_SAM_CLUB : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Without a capture, only a type SA worker with CuotaSindical set gets
    ''' gPARAMS02.CuotaSindicalMonto; other workers keep their previous Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("58")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim = "SA" Then
                        If mTRABAJADOR.CuotaSindical = True Then
                            .Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Does nothing unless gPARAMS02.DescuentoComedor is set. Otherwise the amount is (DVIG +
    ''' DPEND) / 1.1666 × SalarioMinimoDf × Alimentos. Example: 15 days, minimum 200 and 0.1 give
    ''' 12.858 × 200 × 0.1 ≈ 257.16.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mDIAS As Integer
                Dim SalMinGen As Double = gPARAMS02.SalarioMinimoDf
                If gPARAMS02.DescuentoComedor Then
                    If .Item("59").Capturado Then
                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        Else
                            .Item("59").Total = 0
                        End If

                    Else
                        mDIAS = (.Item("DVIG").Total + .Item("DPEND").Total)
                        ' mDIAS is an Integer, so fractional day counts are rounded before this
                        ' division.
                        .Item("59").Total = (mDIAS / 1.1666)
                        .Item("59").Total = .Item("59").Total * SalMinGen * gPARAMS02.Alimentos
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3; with all zero, Total keeps its previous
    ''' value.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS("61")
                If .Cap1 <> 0 Then
                    .Total = .Cap1
                ElseIf .Cap2 <> 0 Then
                    .Total = .Cap2
                ElseIf .Cap3 <> 0 Then
                    .Total = .Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try

    End Function
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("62")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("62"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a capture changes 63, and otherwise it keeps its value. 64C, 69, 71A, 72 and 80 follow
    ''' the same captured-or-nothing pattern.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("63")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Walks every saldo record for 63A and adds to the current Total, which is not reset first.
    ''' Each record adds its Descuento when that leaves a positive remainder, and otherwise adds the
    ''' whole remaining Saldo. Example: Saldo 1000 with Descuento 300 adds 300 and leaves 700; Saldo
    ''' 200 with Descuento 300 adds 200 and leaves 0. With several records, the concept's Saldo is
    ''' the last one's remainder. A Nothing mSALDOS leaves 63A as it was.
    ''' </summary>
    Public Function d_63A_PRESTAMO_CAJA_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("63A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                ElseIf Not mSALDOS Is Nothing Then
                    For Each Saldo2 As CLS_SALDOS In mSALDOS
                        If Saldo2.ClaveConcepto = "63A" Then
                            Dim Total As Double = Saldo2.Saldo - Saldo2.Descuento
                            .Total += IIf(Total > 0, Saldo2.Descuento, Saldo2.Saldo)
                            mCONCEPTOS("63A").Saldo = IIf(Total > 0, Total, 0)
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63A_PRESTAMO_CAJA_SINDICATO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses CalculaSaldoConcepto with True, then sets Saldo to the year's accumulation plus this
    ''' period's Total, or to the Total alone when there is no annual 64.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("64")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("64"), mSALDOS, True)

                    If mANUALES("64") IsNot Nothing Then
                        mCONCEPTOS("64").Saldo = mANUALES("64").AcumuladoAnual + .Total
                    Else
                        mCONCEPTOS("64").Saldo = .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_64C_VENTAS_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("64C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64C_VENTAS_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("65")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("65"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("65A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("65A"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CxC_EMPLEADOS_d_ : " & ex.Message)
        End Try
    End Function
    Public Function d_65C_CITY_CLUB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("65C")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("65C"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CxC_EMPLEADOS_d_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Charges gPARAMS02.PolizaSeguroInfonavit only when 56 is positive and the period begins a
    ''' bimestre, so it must run after d_56_PRESTAMOS_INFONAVIT_. Otherwise 66 keeps its value.
    ''' </summary>
    Public Function d_66_POLIZA_SEGURO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS("56").Total > 0 Then
                If mPERIODO.IsBimestreInicio Then
                    mCONCEPTOS("66").Total = gPARAMS02.PolizaSeguroInfonavit
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_POLIZA_SEGURO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    Public Function d_68_VENTA_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("68")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("68"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CxC_EMPLEADOS_d_ : " & ex.Message)
        End Try
    End Function
    Public Function d_69_UNIFORMES_SOFT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("69")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("UNIFORMES_SOFT_d_ : " & ex.Message)
        End Try
    End Function

    Public Function d_71A_PRESTAMO_EMPRESA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("71A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("PRESTAMO_EMPRESA_d_ : " & ex.Message)
        End Try
    End Function

    Public Function d_72_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("72")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_UNIFORMES_ : " & ex.Message)
        End Try
    End Function

    Public Function d_75_PROMO_BIEN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("75")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("75"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("PROMO_BIEN_d_ : " & ex.Message)
        End Try
    End Function

    Public Function d_76_IMAGEN_DENTAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("76")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("76"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_76_IMAGEN_DENTAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_77_IMP_ELIZONDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS("77")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                Else
                    CalculaSaldoConcepto(mCONCEPTOS("77"), mSALDOS, False)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_IMP_ELIZONDO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_80_VENTA_COLABORADORES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS("80")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_VENTA_COLABORADORES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Rounds the net pay to whole units and books the difference in REDO, which is also added to
    ''' DEDU. Cash workers round TOTA and all others round CHEQ. Math.Round sends halves to even:
    ''' 1234.70 gives 1235 with REDO −0.30, and 1234.50 gives 1234 with REDO 0.50. It runs after
    ''' c_DEDU_DEDUCCIONES_, so DEDU keeps this adjustment.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim Enteros As Double
                Dim Decimales As Double
                If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                    Enteros = Math.Round(.Item("TOTA").Total, 0)
                    Decimales = .Item("TOTA").Total - Enteros
                    ' Rounding to 2 decimals removes floating-point residue left by the
                    ' subtraction.
                    Decimales = Math.Round(Decimales, 2)
                    .Item("REDO").Total = Decimales
                    .Item("TOTA").Total = Enteros
                    .Item("DEDU").Total += .Item("REDO").Total
                Else
                    Enteros = Math.Round(.Item("CHEQ").Total, 0)
                    Decimales = .Item("CHEQ").Total - Enteros
                    Decimales = Math.Round(Decimales, 2)
                    .Item("REDO").Total = Decimales
                    .Item("CHEQ").Total = Enteros
                    .Item("DEDU").Total += .Item("REDO").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums into 49 the Totals of every concept whose key appears in
    ''' gPARAMS02.ConceptosPrevisionSocial, with spaces removed. It runs last in
    ''' ProcesarCalculoNomina, so it sees the final totals.
    ''' </summary>
    Public Function c_49_PREVISION_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                Dim mPeriodo2 As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim Dias As Integer = (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)
                Dim TopeSalarial As Double = Decimal.Truncate(CDec(CDbl(GetSalarioMinimo_(mTRABAJADOR, mPeriodo2)) * Dias))
                mCONCEPTOS("49").Total = 0
                For Each Concepto As CLS_CONCEPTO In mCONCEPTOS
                    ' The list is wrapped in commas, so each key matches only a whole entry.
                    ' 49 is reset first, so its previous total is not included.
                    If InStr("," & Replace(gPARAMS02.ConceptosPrevisionSocial, " ", "") & ",", "," & Concepto.Clave.Trim & ",") Then
                        mCONCEPTOS("49").Total += Concepto.Total
                    End If
                Next
            End With
        Catch ex As Exception
            MessageBox.Show("c_49_PREVISION_SOCIAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Must run before c_DVIG_DIAS_TRABAJADOS_, which subtracts DVAC from the days worked. When
    ''' captured, DVAC is Cap1 or 0; otherwise it is the worker's DiasVacaciones.
    ''' </summary>
    Public Function c_DVAC_DIAS_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DVAC").Capturado Then
                        If .Item("DVAC").Cap1 <> 0 Then
                            .Item("DVAC").Total = .Item("DVAC").Cap1
                        Else
                            .Item("DVAC").Total = 0
                        End If
                    Else
                        .Item("DVAC").Total = mTRABAJADOR.DiasVacaciones
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DIAS_VACACIONES_: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' DVIG is normally DiasTrabajados − DVAC, floored at 0. With PagoConfianza set, workers of
    ''' type CA, CB or CC in a month-end period of at least 15 days who worked more than 15 days get
    ''' exactly 15. DVAC is not subtracted in that case, so 16 days worked with 3 vacation days
    ''' still gives 15.
    ''' </summary>
    Public Function c_DVIG_DIAS_TRABAJADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRABAJADOR2 As CLS_TRABAJADORc
        Try
            mTRABAJADOR2 = mTRABAJADOR
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If .Item("DVIG").Capturado Then
                            If .Item("DVIG").Cap1 <> 0 Then
                                .Item("DVIG").Total = .Item("DVIG").Cap1
                            Else
                                .Item("DVIG").Total = 0
                            End If
                        Else
                            If gPARAMS02.PagoConfianza Then
                                'Añadido para que no pase de 15 dias por mes completo. Cuando hay mes de 31 days el dvig se cuenta de más
                                If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC") And mPERIODO.IsMesFin Then
                                    If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                        .Item("DVIG").Total = 15
                                    Else
                                        .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                    End If
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        End If
                        ' The floor applies only to this method's result. c_DAUS and c_DINCAP
                        ' subtract from DVIG later without a floor.
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOS_ (" & mTRABAJADOR2.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture adds Cap1 to the worker's DiasAusentismo to give DAUS and takes only Cap1 off
    ''' DVIG. Example: worker count 1, Cap1 2 and DVIG 15 give DAUS 3 and DVIG 13. A Cap1 larger
    ''' than DVIG leaves DVIG negative, since c_DVIG_DIAS_TRABAJADOS_ applied its floor earlier.
    ''' </summary>
    Public Function c_DAUS_DIAS_AUSENTISMO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("DAUS").Cap1 <> 0 Or .Item("DAUS").Capturado Then
                        .Item("DAUS").Total = .Item("DAUS").Cap1 + mTRABAJADOR.DiasAusentismo
                        .Item("DVIG").Total -= .Item("DAUS").Cap1
                    Else
                        .Item("DAUS").Total = mTRABAJADOR.DiasAusentismo

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DIAS_AUSENTISMO_: " & ex.Message)
        End Try
    End Function

    Public Function c_DDESC_DIAS_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DDESC").Total = mTRABAJADOR.DiasDescanso
        Catch ex As Exception
            MessageBox.Show("c_DDESC_DIAS_DESCANSO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A capture replaces the worker's DiasIncapacidad with Cap1 and takes Cap1 off DVIG. Without
    ''' one, DINCAP is the worker's count and DVIG is not reduced.
    ''' </summary>
    Public Function c_DINCAP_DIAS_INCAPACIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DINCAP").Cap1 <> 0 Or .Item("DINCAP").Capturado Then
                    .Item("DINCAP").Total = .Item("DINCAP").Cap1
                    .Item("DVIG").Total -= .Item("DINCAP").Cap1
                Else
                    .Item("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DIAS_INCAPACIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills PIMSP with seven rate components over DVIG + DVAC + DPEND days. It uses the newest
    ''' dbPORCIMSS row and the worker's RIESGO_TRABAJO from gdtREgPATRONALES, which is 0 when there
    ''' is no row. The ivp part is also stored in PROIV, and PROCV is set to 0.
    ''' </summary>
    Public Function c_PIMSP_PROVISION_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim droPorcIMSS() As DataRow
            Dim mPORC As DataRow
            Dim SalMinGen As Double = gPARAMS02.SalarioMinimoDf
            Dim mTOPESMG As Double = SalMinGen * 25
            Dim mMINIMOSMG As Double = SalMinGen * 3
            Dim mCPT, mPDT, mNMP, mCRPT, mCVT, mIVT, mGMV As Double
            Dim mRiesgoTrabajo, mCVST, mIVST As Double


            droPorcIMSS = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If droPorcIMSS.Length > 0 Then
                mPORC = droPorcIMSS(0)
                ' These columns are read without a DBNull check. A DBNull makes the conversion to
                ' Double throw, and PIMSP then keeps its previous total.
                mCPT = mPORC.Item("cfp")
                mPDT = mPORC.Item("cpp")
                mNMP = mPORC.Item("pdp")
                mCRPT = mPORC.Item("crpp")
                mIVT = mPORC.Item("ivp")
                mGMV = mPORC.Item("guard")
                mIVST = mPORC.Item("ivst")
            End If

            droPorcIMSS = gdtREgPATRONALES.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "'")
            If droPorcIMSS.Length > 0 Then
                mRiesgoTrabajo = droPorcIMSS(0).Item("RIESGO_TRABAJO")
            Else
                mRiesgoTrabajo = 0
            End If

            ' cfi uses the minimum wage, not SueldoIntegrado, and conIS25 charges only the part
            ' above 3 × minimum. Example: minimum 200, SueldoIntegrado 800, 15 days and cpp 1.1%
            ' give 200 × 15 × 0.011 = 33.
            Dim cfi As Double = (SalMinGen * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)) * (mCPT / 100)
            Dim conIS25 As Double
            If mTRABAJADOR.SueldoIntegrado > mMINIMOSMG Then
                conIS25 = (mTRABAJADOR.SueldoIntegrado - mMINIMOSMG) * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total) * (mPDT / 100)
            Else
                conIS25 = 0
            End If

            Dim pd As Double = (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)) * (mNMP / 100)
            Dim PEXMG As Double = (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)) * (mCRPT / 100)
            Dim prt As Double = (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)) * (mRiesgoTrabajo / 100)
            Dim PIV As Double
            ' From 25 × minimum upward, the base is capped at minimum × ivst.
            If mTRABAJADOR.SueldoIntegrado >= mTOPESMG Then
                PIV = (SalMinGen * mIVST) * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total) * (mIVT / 100)
            Else
                PIV = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total) * (mIVT / 100)
            End If
            Dim GM As Double = (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)) * (mGMV / 100)
            mCONCEPTOS2("PROIV").Total = PIV
            mCONCEPTOS2("PROCV").Total = 0
            mCONCEPTOS2("PIMSP").Total = cfi + conIS25 + pd + PEXMG + prt + PIV + GM

        Catch ex As Exception
            MessageBox.Show("c_PIMSP_PROVISION_IMSS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sums the retiro, cvp and APINF rates over DVIG + DVAC + DPEND days. Once SueldoIntegrado
    ''' reaches 25 × minimum, cvp and APINF use the capped base minimum × ivst. Missing rates count
    ''' as 0. Example: SueldoIntegrado 500, 15 days and retiro 2% give 150 for the first part.
    ''' </summary>
    Public Function c_PINFP_PROVISION_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim droPorcIMSS() As DataRow
            Dim mPORC As DataRow
            Dim SalMinGen As Double = gPARAMS02.SalarioMinimoDf
            Dim mTOPESMG As Double = SalMinGen * 25
            Dim mCRP, mCVP, mAPINF, mIVST As Double

            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            droPorcIMSS = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If droPorcIMSS.Length > 0 Then
                mPORC = droPorcIMSS(0)
                mCRP = IIf(Not IsDBNull(mPORC.Item("retiro")), mPORC.Item("retiro"), 0)
                mCVP = IIf(Not IsDBNull(mPORC.Item("cvp")), mPORC.Item("cvp"), 0)
                mAPINF = IIf(Not IsDBNull(mPORC.Item("APINF")), mPORC.Item("APINF"), 0)
                mIVST = IIf(Not IsDBNull(mPORC.Item("ivst")), mPORC.Item("ivst"), 0)
            End If

            Dim RETIRO As Double = (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)) * (mCRP / 100)
            Dim CV, AP As Double
            If mTRABAJADOR.SueldoIntegrado >= mTOPESMG Then
                CV = (SalMinGen * mIVST) * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total) * (mCVP / 100)
                AP = (SalMinGen * mIVST) * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total) * (mAPINF / 100)
            Else
                CV = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total) * (mCVP / 100)
                AP = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total) * (mAPINF / 100)
            End If

            mCONCEPTOS2("PINFP").Total = RETIRO + CV + AP

        Catch ex As Exception
            MessageBox.Show("c_PINFP_PROVISION_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The provision is dias_aguinaldo / 365 × paid days × SueldoDiario. Example: 15 aguinaldo
    ''' days, 15 paid days and 300 give 184.93. With no matching row, AGUI is set to 0.
    ''' </summary>
    Public Function c_AGUI_PROVISION_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim droTiposInt() As DataRow
        Dim nFactor As Double
        Dim Antiguedad As Integer
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Completed years plus 1: hire in December with the period in the next January
            ' gives 0 + 1 = 1.
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            droTiposInt = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If droTiposInt.Length > 0 Then
                nFactor = (CInt(droTiposInt(0).Item("dias_aguinaldo")) / 365) * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)
                nFactor *= mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS2("AGUI").Total = nFactor
        Catch ex As Exception
            MessageBox.Show("c_AGUI_PROVISION_AGUINALDO_() : " & ex.Message)
        End Try
    End Function
    Public Function c_PVAC_PROVISION_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim droTiposInt() As DataRow
        Dim nFactor As Double
        Dim Antiguedad As Integer
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Same seniority rule and lookup as c_AGUI_PROVISION_AGUINALDO_, using
            ' dias_vacaciones.
            Antiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
            droTiposInt = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & Antiguedad & "'")
            If droTiposInt.Length > 0 Then
                nFactor = (CInt(droTiposInt(0).Item("dias_vacaciones")) / 365) * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total + mCONCEPTOS2("DPEND").Total)
                nFactor *= mTRABAJADOR.SueldoDiario
            End If
            mCONCEPTOS2("PVAC").Total = nFactor
        Catch ex As Exception
            MessageBox.Show("c_PVAC_PROVISION_VACACIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SueldoIntegrado × (DVIG + DVAC) × 2%, with DPEND not included. Example: 500 × 15 × 0.02 =
    ''' 150.
    ''' </summary>
    Public Function c_SAR_PROVISION_SAR_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCONCEPTOS2 As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTOTAL As Double = mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS2("DVIG").Total + mCONCEPTOS2("DVAC").Total)

            mTOTAL = mTOTAL * 0.02
            mCONCEPTOS2("SAR").Total = mTOTAL
        Catch ex As Exception
            MessageBox.Show("c_SAR_PROVISION_SAR_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resets PERC and sums the Total of every type P concept with Totaliza set, which discards the
    ''' additions p_40 and p_41 made to PERC. ProcesarCalculoNomina runs it twice, so the second
    ''' pass picks up changes made during deductions, such as d_53 writing 45.
    ''' </summary>
    Public Function c_PERC_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("PERC").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("PERC").Total += mCONCEPTO.Total
                End If
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("c_PERC_PERCEPCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as c_PERC_PERCEPCIONES_ for type D concepts. REDO is added to DEDU afterwards by
    ''' d_REDO_REDONDEO_.
    ''' </summary>
    Public Function c_DEDU_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTOS("DEDU").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim = "D" And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("DEDU").Total += mCONCEPTO.Total
                End If
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("c_DEDU_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Net pay is PERC − DEDU for TARJETA or CHEQUE payment, compared trimmed and
    ''' case-insensitively. Other payment types leave CHEQ unchanged.
    ''' </summary>
    Public Function c_CHEQ_NOMINA_ELECTRONICA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "TARJETA" Or UCase(mTRABAJADOR.TipoPago.Trim) = "CHEQUE" Then
                mCONCEPTOS("CHEQ").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_CHEQ_NOMINA_ELECTRONICA_() : " & ex.Message)
        End Try
    End Function

    Public Function c_TOTA_NOMINA_EN_EFECTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then
                mCONCEPTOS("TOTA").Total = mCONCEPTOS("PERC").Total - mCONCEPTOS("DEDU").Total
            End If
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces EXEN with the sum of Exento over all concepts, whatever their type or Totaliza
    ''' flag. This discards the additions made to EXEN by p_10, p_14, p_21, p_42 and p_45.
    ''' </summary>
    Public Function c_EXEN_EXENTOS_NOMINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mEXENTO As Double
        Try

            mEXENTO = 0
            For Each mCONCEPTO In mCONCEPTOS
                mEXENTO += mCONCEPTO.Exento
            Next mCONCEPTO
            mCONCEPTOS("EXEN").Total = mEXENTO
        Catch ex As Exception
            MessageBox.Show("c_EXEN_EXENTOS_NOMINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds PGR1, PGR2 and PGR3 from Gravado for Reglamento 80, 86 and 79; other Reglamento
    ''' values count nowhere. This replaces the running sums the perception methods added, so the
    ''' taxable figure d_51 uses is the sum of Gravado fields.
    ''' </summary>
    Public Function c_PGR1_PERCEPCION_GRAVADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mGrav80, mGrav86, mGrav79 As Double
        Try
            mGrav80 = 0
            mGrav86 = 0
            mGrav79 = 0
            For Each mCONCEPTO In mCONCEPTOS
                Select Case mCONCEPTO.Reglamento
                    Case 80 : mGrav80 += mCONCEPTO.Gravado
                    Case 86 : mGrav86 += mCONCEPTO.Gravado
                    Case 79 : mGrav79 += mCONCEPTO.Gravado
                End Select
            Next mCONCEPTO
            mCONCEPTOS("PGR1").Total = mGrav80
            mCONCEPTOS("PGR2").Total = mGrav86
            mCONCEPTOS("PGR3").Total = mGrav79
        Catch ex As Exception
            MessageBox.Show("c_PGR1_PERCEPCION_GRAVADA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' For each type P concept with non-zero Total and Totaliza set whose key is in Conceptos2pSn,
    ''' adds Total × gPARAMS02._2PorcientoSobreNomina. The list gets a leading comma but not a
    ''' trailing one, so its last entry matches only when the stored list ends with a comma.
    ''' Example: rate 0.03 and an 01 total of 4500 add 135.
    ''' </summary>
    Public Function c_DOS_POR_CIENTO_SN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim Conceptos2pSn As String
        Try
            mCONCEPTOS("2%SN").Total = 0
            For Each mCONCEPTO In mCONCEPTOS
                Conceptos2pSn = mCONCEPTO.Clave.Trim & ","
                ' The key between commas is searched, so key "1" matches only a whole entry "1,".
                If InStr("," & Replace(gPARAMS02.Conceptos2pSn, " ", ""), "," & Conceptos2pSn) And mCONCEPTO.TipoConcepto.Trim = "P" And mCONCEPTO.Total <> 0 And mCONCEPTO.Totaliza Then
                    mCONCEPTOS("2%SN").Total += (mCONCEPTO.Total * gPARAMS02._2PorcientoSobreNomina)
                End If
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("c_DOS_POR_CIENTO_SN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Used when CalcularNomina is False. Copies the worker's incapacity, vacation and absence
    ''' days, and zeroes the net pay concept for the payment type: CHEQ for TARJETA or CHEQUE, TOTA
    ''' otherwise.
    ''' </summary>
    Public Function c_NO_CALCULADO_INCAPACITADO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            mCONCEPTOS("DINCAP").Total = mTRABAJADOR.DiasIncapacidad
            mCONCEPTOS("DVAC").Total = mTRABAJADOR.DiasVacaciones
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


    ''' <summary>
    ''' Adds one concept's Total − Exento to PGR1, PGR2 or PGR3 by Reglamento 80, 86 or 79; any
    ''' other value adds nothing.
    ''' </summary>
    Protected Sub fnREGLAMENTO_IMPUESTOS(ByVal mCONCEPTO As CLS_CONCEPTO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTO
                Select Case .Reglamento
                    Case 80 : mCONCEPTOS("PGR1").Total += (.Total - .Exento)
                    Case 86 : mCONCEPTOS("PGR2").Total += (.Total - .Exento)
                    Case 79 : mCONCEPTOS("PGR3").Total += (.Total - .Exento)
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("f_REGLAMENTO_IMPUESTOS : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Handles concepts with IsManejaSaldo. A capture sets Total to Cap1 only when Cap1 is
    ''' positive, otherwise 0. Without a capture, CalculaSaldoConcepto runs with its third argument
    ''' True when IsRestaSaldo is False.
    ''' </summary>
    Protected Sub fnSALDOsDEDUCCIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.IsManejaSaldo Then
                    If mCONCEPTO.Capturado Then
                        If mCONCEPTO.Cap1 > 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        CalculaSaldoConcepto(mCONCEPTO, mSALDOS, (mCONCEPTO.IsRestaSaldo = False))
                    End If
                End If
            Next mCONCEPTO
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.fnSALDOsDEDUCCIONES : " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' First pass over deductions, meaning type D compared case-insensitively. A captured deduction
    ''' takes its first non-zero Cap, or 0. An uncaptured one with IsManejaSaldo goes to
    ''' fnCALCULaSALDoCONCEPTo with Operacion when AplicaSaldos is True. Every deduction then gets
    ''' Exento and Gravado 0. The d_ methods run afterwards and may set the same totals again.
    ''' </summary>
    Protected Sub fnAplicaSaldoSyDeducciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal AplicaSaldos As Boolean, ByVal Operacion As String)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            For Each mCONCEPTO In mCONCEPTOS
                If mCONCEPTO.TipoConcepto.Trim.ToUpper = "D" Then
                    If mCONCEPTO.Capturado Then

                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    Else
                        If AplicaSaldos Then
                            If mCONCEPTO.IsManejaSaldo Then
                                fnCALCULaSALDoCONCEPTo(mCONCEPTO, mSALDOS, Operacion)
                            End If
                        End If
                    End If
                    mCONCEPTO.Exento = 0
                    mCONCEPTO.Gravado = 0
                End If
            Next mCONCEPTO


        Catch ex As Exception
            MessageBox.Show("fnAplicaSaldoSyDeducciones : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the regular payroll for one worker. Each step changes the collection in place and later
    ''' steps read what earlier ones wrote, so reordering changes results. The catch shows the
    ''' message and rethrows. Each step already catches its own exceptions, so only failures outside
    ''' them, such as reading CalcularNomina, reach here.
    ''' </summary>
    Public Sub ProcesarCalculoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoNomina
        Try
            If mTRABAJADOR.CalcularNomina Then
                ' Day counts come first: DVAC before DVIG because DVIG subtracts it, then DAUS and
                ' DINCAP, which subtract captured days from DVIG.
                c_DVAC_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DVIG_DIAS_TRABAJADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Perceptions read the day counts set above. p_05 and p_14 come before p_42 and
                ' p_45, which read their totals.
                p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_02_SEPTIMO_DIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_04_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
                p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_16B_PRESTAMO_EMPLEADO_MES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                p_22_BONOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_39_TIEMPO_EXTRA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' The totals pass replaces PERC, EXEN and PGR1, PGR2, PGR3 with sums over the
                ' concepts, so the PGR1 taxed below is the sum of Gravado rather than the running
                ' sum.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' Generic deduction pass with saldos applied and operation "N". The specific d_
                ' methods below run after it and can overwrite its totals.
                fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, True, "N")

                ' Table key "99" selects the prorated monthly calculation; any other key uses the
                ' direct table lookup.
                If mPERIODO.Tabla_Ispt.Trim = "99" Then
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Else
                    d_51_ISPT_SegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                End If
                d_51D_AJUSTE_ISR_ANUAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_53A_CUOTA_SINDICAL_EXTRAORDINARIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_56_PRESTAMOS_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_57_SAM_CLUB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_63A_PRESTAMO_CAJA_SINDICATO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_64_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
                d_64C_VENTAS_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65A_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_65C_CITY_CLUB_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_66_POLIZA_SEGURO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_69_UNIFORMES_SOFT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_71A_PRESTAMO_EMPRESA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_72_UNIFORMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_75_PROMO_BIEN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_76_IMAGEN_DENTAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_77_IMP_ELIZONDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
                d_80_VENTA_COLABORADORES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                ' The provision concepts enter PERC or DEDU only if they are typed P or D with
                ' Totaliza set.
                c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                ' A second totals pass lets changes made during deductions, such as d_53 writing
                ' 45, reach PERC. Net pay and rounding follow, and then 2%SN and 49 are computed
                ' from the final totals.
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If


        Catch ex As Exception
            MessageBox.Show("ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Aguinaldo run. Only 30 is computed, followed by the totals pass and the prorated tax. d_51x
    ''' and d_51xx then add to 51, and the pension and net pay come last. When CalcularNomina is
    ''' False, only the day counts are copied and net pay is zeroed.
    ''' </summary>
    Public Sub ProcesarCalculoAguinaldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoAguinaldo
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_QRMTY.ProcesarCalculoAguinaldo : " & ex.Message)
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Savings-fund run: 71 is computed, the totals are rebuilt and net pay is computed, with no
    ''' tax step.
    ''' </summary>
    Public Sub ProcesarCalculoFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoFondoAhorro
        Try
            If mTRABAJADOR.CalcularNomina Then
                p_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Else
                c_NO_CALCULADO_INCAPACITADO(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_PALLADIUM.ProcesarCalculo : " & ex.Message)
            Throw
        End Try
    End Sub
    Public Sub ProcesarCalculoPTU(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPTU


    End Sub

    ''' <summary>
    ''' Recomputes totals and CHEQ from the concept values already set, without computing any
    ''' perception. When CalcularNomina is False, nothing is changed.
    ''' </summary>
    Public Sub ProcesarCalculoPeriodoEspecial(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoPeriodoEspecial
        Try
            If mTRABAJADOR.CalcularNomina Then
                c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

                c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
                c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoPeriodoEspecial : " & ex.Message)
            Throw
        End Try
    End Sub

    Public Sub ProcesarCalculoContingencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoContingencia
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoContingencia : " & ex.Message)
        End Try
    End Sub

    Public Sub ProcesarCalculoEspecial2(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) Implements I_FORMULARIO.ProcesarCalculoEspecial2
        Try
            If mTRABAJADOR.CalcularNomina Then

            End If
        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoEspecial2 : " & ex.Message)
        End Try
    End Sub
End Class
