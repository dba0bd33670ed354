' Computes payroll amounts for overtime, rest-day and holiday work, salary advances and bonuses,
' and writes each result into named entries of a concept collection as Total, Exento and Gravado,
' with Gravado kept at Total minus Exento. The two overtime entry points first merge adjacent
' time-extra records of the same week. They then split each week's hours into a doubled part (the
' first 9) and a tripled part, and price them through the private SUB_ helpers, which return
' fixed-position arrays and carry a running exempt accumulator from one call to the next. The
' non-R methods also add amounts to "PGR1" and, for overtime, roll exempt totals into "EXEN"; the
' R methods fill only their own entries. p_10C_R_HORAS_EXTRAS_FIJAS_ reads the Exento values that
' p_10_R_HORAS_EXTRAS_ leaves in "10R", "17R" and "18R", so that method has to run first on the
' same collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.CLASES
Imports LORVAVEX.ZALBENO.CALCULO.FUNCIONES
Imports LORVAVEX.ZALBENO.CALCULO.MODULOS
Imports System.Math
Imports System.Windows.Forms

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_VALVOVIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Builds the overtime, holiday and rest-day amounts for concepts "10", "11", "17" and "18"
    ''' from the worker's time-extra records. Only the Totals of "10", "EX10" and "11" are reset.
    ''' Cap1, Exento and the "17", "18", "EX17", "EX18" and "PGR1" totals are added to, so they keep
    ''' whatever the collection held on entry.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mConcepto As CLS_COLLECTION_CONCEPTOS

        Dim nDIAS_SEMANAS As Double = 0
        ' Holds the week of the previous record, starting at 0; the grouping loop compares against
        ' it to detect a change of week.
        Dim nSemanaTmp As Integer

        ' With no time-extra records the method returns before the Try, so not even the totals
        ' below are reset.
        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try

            mConcepto = mCONCEPTOS

            mConcepto("10").Total = 0
            mConcepto("EX10").Total = 0
            mConcepto("11").Total = 0

            ' Exemption already granted, shared by every helper call across all weeks and all
            ' three priced concepts. Once it reaches a call's cap, that call gets no further
            ' exemption.
            Dim nAcumExentas As Double = 0

            Dim mHOR As CLS_TIEMPoEXTRA
            Dim mHORtmp As CLS_TIEMPoEXTRA
            Dim NewConcHrs As CLS_TIEMPoEXTRA_COLLECTION

            ' Folds the records into one entry per week. A record whose Semana differs from the
            ' previous record starts a new entry keyed by the week number as text. A record with
            ' the same Semana is summed into the entry fetched by that key, so only adjacent
            ' records of one week are combined.
            NewConcHrs = New CLS_TIEMPoEXTRA_COLLECTION()
            For Each mHOR In mCONCEPTOSHrs
                If mHOR.Semana <> nSemanaTmp Then
                    mHORtmp = New CLS_TIEMPoEXTRA()
                    mHORtmp.ClaveConcepto = mHOR.Semana.ToString()
                Else
                    mHORtmp = NewConcHrs(mHOR.Semana.ToString())
                End If

                mHORtmp.DescansoActuales = mHORtmp.DescansoActuales + mHOR.DescansoActuales
                mHORtmp.DescansoAnteriores = mHORtmp.DescansoAnteriores + mHOR.DescansoAnteriores
                mHORtmp.DescansoTotal = mHORtmp.DescansoTotal + mHOR.DescansoTotal

                mHORtmp.FestivoActual = mHORtmp.FestivoActual + mHOR.FestivoActual
                mHORtmp.FestivoAnteriores = mHORtmp.FestivoAnteriores + mHOR.FestivoAnteriores
                mHORtmp.FestivoTotal = mHORtmp.FestivoTotal + mHOR.FestivoTotal

                mHORtmp.HorasExtraActuales = mHORtmp.HorasExtraActuales + mHOR.HorasExtraActuales
                mHORtmp.HorasExtraAnteriores = mHORtmp.HorasExtraAnteriores + mHOR.HorasExtraAnteriores
                mHORtmp.HorasExtraTotales = mHORtmp.HorasExtraTotales + mHOR.HorasExtraTotales

                mHORtmp.ClavePeriodo = mHOR.ClavePeriodo
                mHORtmp.Semana = mHOR.Semana
                ' A merged week counts as truncated if any of its records is.
                mHORtmp.IsSemanaTrunca = mHORtmp.IsSemanaTrunca Or mHOR.IsSemanaTrunca

                ' A new entry is added to the collection only after its first record's amounts are
                ' copied in.
                If mHOR.Semana <> nSemanaTmp Then NewConcHrs.Add(mHORtmp)

                nSemanaTmp = mHOR.Semana
            Next
            For Each mHOR In NewConcHrs

                ' Fixed at 1, so the doubled-hours threshold is 9 and each helper's exempt-cap
                ' multiplier is 1. SUB_FESTIVO_ replaces that multiplier with its own day count.
                nDIAS_SEMANAS = 1

                Dim nHrsExtDobles As Integer = 9 * nDIAS_SEMANAS
                ' Splits the week's current overtime at the threshold. Example: 12 hours gives 9
                ' doubled and 3 tripled, while 6 hours gives 6 doubled and 0 tripled.
                mHOR.HorasExtraDobles += IIf(mHOR.HorasExtraActuales >= nHrsExtDobles, nHrsExtDobles, mHOR.HorasExtraActuales)
                mHOR.HorasExtraTriples += IIf(mHOR.HorasExtraActuales >= nHrsExtDobles, mHOR.HorasExtraActuales - nHrsExtDobles, 0)

                Dim Values() As Double

                ' Truncated weeks are skipped entirely and add nothing to any concept.
                If mHOR.IsSemanaTrunca = False Then
                    ' Values comes back as pay, exempt part, taxed part and updated exempt
                    ' accumulator, in slots 0 to 3.
                    Values = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHOR.HorasExtraDobles, 0, nDIAS_SEMANAS, nAcumExentas)

                    mConcepto("10").Cap1 += mHOR.HorasExtraDobles
                    mConcepto("10").Total += Values(0)

                    mConcepto("EX10").Total += Values(1)
                    mConcepto("PGR1").Total += Values(2)
                    mConcepto("10").Exento += Values(1)
                    ' Recomputed from the running Total and Exento, so Gravado reflects every week
                    ' priced so far, not just this one.
                    mConcepto("10").Gravado = mConcepto("10").Total - mConcepto("10").Exento
                    ' Max keeps the accumulator from dropping when the helper returns 0 (no hours)
                    ' or returns its cap while the accumulator was already above it.
                    nAcumExentas = Max(nAcumExentas, Values(3))


                    ' Tripled hours carry no exemption: the helper leaves slot 1 at 0, and its
                    ' whole amount goes to "PGR1".
                    Values = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHOR.HorasExtraTriples)

                    mConcepto("11").Cap1 += mHOR.HorasExtraTriples
                    mConcepto("11").Total += Values(0)

                    mConcepto("PGR1").Total += Values(2)
                    mConcepto("11").Exento = 0
                    mConcepto("11").Gravado = mConcepto("11").Total - mConcepto("11").Exento

                    ' Holiday days are priced by SUB_FESTIVO_, which sizes its exempt cap by the
                    ' day count rounded up rather than by the 1 passed here.
                    Values = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHOR.FestivoActual, 0, nDIAS_SEMANAS, nAcumExentas)

                    mConcepto("17").Cap1 += mHOR.FestivoActual
                    mConcepto("17").Total += Values(0)

                    mConcepto("EX17").Total += Values(1)
                    mConcepto("PGR1").Total += Values(2)
                    mConcepto("17").Exento += Values(1)
                    mConcepto("17").Gravado = mConcepto("17").Total - mConcepto("17").Exento
                    nAcumExentas = Max(nAcumExentas, Values(3))

                    ' Rest days are priced like holidays, but the cap multiplier stays the 1
                    ' passed here.
                    Values = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHOR.DescansoActuales, 0, nDIAS_SEMANAS, nAcumExentas)

                    mConcepto("18").Cap1 += mHOR.DescansoActuales
                    mConcepto("18").Total += Values(0)

                    mConcepto("EX18").Total += Values(1)
                    mConcepto("PGR1").Total += Values(2)
                    mConcepto("18").Exento += Values(1)
                    mConcepto("18").Gravado = mConcepto("18").Total - mConcepto("18").Exento
                    nAcumExentas = Max(nAcumExentas, Values(3))
                End If

            Next

            ' Exempt totals are rolled into "EXEN" only after all weeks are priced. Because "EX17"
            ' and "EX18" are not reset at the start, any amount they held on entry is included as
            ' well.
            mConcepto("EXEN").Total += mConcepto("EX10").Total
            mConcepto("EXEN").Total += mConcepto("EX17").Total
            mConcepto("EXEN").Total += mConcepto("EX18").Total

        Catch ex As Exception
            ' Errors are only displayed, and concepts updated before the failure keep their
            ' partial values.
            MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same grouping and pricing as p_10_HORAS_EXTRAS_, but results go to "10R", "11R", "17R" and
    ''' "18R", and nothing is added to "PGR1", the "EX" concepts or "EXEN". Only the Totals of "10R"
    ''' and "11R" are reset; the "17R" and "18R" totals and all Cap1 and Exento values are added to.
    ''' </summary>
    Public Overridable Function p_10_R_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO,
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                  ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mConcepto As CLS_COLLECTION_CONCEPTOS

        Dim nDIAS_SEMANAS As Double = 0
        Dim nSemanaTmp As Integer

        If mCONCEPTOSHrs Is Nothing Then
            Exit Function
        End If

        Try

            mConcepto = mCONCEPTOS

            mConcepto("10R").Total = 0
            mConcepto("11R").Total = 0

            ' Shared exemption already granted across weeks and concepts, as in
            ' p_10_HORAS_EXTRAS_.
            Dim nAcumExentas As Double = 0

            Dim mHOR As CLS_TIEMPoEXTRA
            Dim mHORtmp As CLS_TIEMPoEXTRA
            Dim NewConcHrs As CLS_TIEMPoEXTRA_COLLECTION

            NewConcHrs = New CLS_TIEMPoEXTRA_COLLECTION()
            ' Merges adjacent records of the same week into one entry keyed by the week number as
            ' text.
            For Each mHOR In mCONCEPTOSHrs
                If mHOR.Semana <> nSemanaTmp Then
                    mHORtmp = New CLS_TIEMPoEXTRA()
                    mHORtmp.ClaveConcepto = mHOR.Semana.ToString()
                Else
                    mHORtmp = NewConcHrs(mHOR.Semana.ToString())
                End If

                mHORtmp.DescansoActuales = mHORtmp.DescansoActuales + mHOR.DescansoActuales
                mHORtmp.DescansoAnteriores = mHORtmp.DescansoAnteriores + mHOR.DescansoAnteriores
                mHORtmp.DescansoTotal = mHORtmp.DescansoTotal + mHOR.DescansoTotal

                mHORtmp.FestivoActual = mHORtmp.FestivoActual + mHOR.FestivoActual
                mHORtmp.FestivoAnteriores = mHORtmp.FestivoAnteriores + mHOR.FestivoAnteriores
                mHORtmp.FestivoTotal = mHORtmp.FestivoTotal + mHOR.FestivoTotal

                mHORtmp.HorasExtraActuales = mHORtmp.HorasExtraActuales + mHOR.HorasExtraActuales
                mHORtmp.HorasExtraAnteriores = mHORtmp.HorasExtraAnteriores + mHOR.HorasExtraAnteriores
                mHORtmp.HorasExtraTotales = mHORtmp.HorasExtraTotales + mHOR.HorasExtraTotales

                mHORtmp.ClavePeriodo = mHOR.ClavePeriodo
                mHORtmp.Semana = mHOR.Semana
                mHORtmp.IsSemanaTrunca = mHORtmp.IsSemanaTrunca Or mHOR.IsSemanaTrunca

                If mHOR.Semana <> nSemanaTmp Then NewConcHrs.Add(mHORtmp)

                nSemanaTmp = mHOR.Semana
            Next
            For Each mHOR In NewConcHrs

                nDIAS_SEMANAS = 1

                ' First 9 hours of the week are doubled and the rest tripled. Example: 10 hours
                ' gives 9 and 1.
                Dim nHrsExtDobles As Integer = 9 * nDIAS_SEMANAS
                mHOR.HorasExtraDobles += IIf(mHOR.HorasExtraActuales >= nHrsExtDobles, nHrsExtDobles, mHOR.HorasExtraActuales)
                mHOR.HorasExtraTriples += IIf(mHOR.HorasExtraActuales >= nHrsExtDobles, mHOR.HorasExtraActuales - nHrsExtDobles, 0)

                Dim Values() As Double

                ' Truncated weeks contribute nothing.
                If mHOR.IsSemanaTrunca = False Then
                    Values = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, mHOR.HorasExtraDobles, 0, nDIAS_SEMANAS, nAcumExentas)

                    mConcepto("10R").Cap1 += mHOR.HorasExtraDobles
                    mConcepto("10R").Total += Values(0)

                    ' p_10C_R_HORAS_EXTRAS_FIJAS_ later sums these Exento values to decide whether
                    ' fixed overtime still has exemption left.
                    mConcepto("10R").Exento += Values(1)
                    mConcepto("10R").Gravado = mConcepto("10R").Total - mConcepto("10R").Exento

                    nAcumExentas = Max(nAcumExentas, Values(3))


                    ' Tripled hours are fully taxed, so "11R" gets Exento 0.
                    Values = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, mHOR.HorasExtraTriples)

                    mConcepto("11R").Cap1 += mHOR.HorasExtraTriples
                    mConcepto("11R").Total += Values(0)

                    mConcepto("11R").Exento = 0
                    mConcepto("11R").Gravado = mConcepto("11R").Total - mConcepto("11R").Exento

                    Values = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, mHOR.FestivoActual, 0, nDIAS_SEMANAS, nAcumExentas)

                    mConcepto("17R").Cap1 += mHOR.FestivoActual
                    mConcepto("17R").Total += Values(0)

                    mConcepto("17R").Exento += Values(1)
                    mConcepto("17R").Gravado = mConcepto("17R").Total - mConcepto("17R").Exento
                    nAcumExentas = Max(nAcumExentas, Values(3))

                    Values = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, mHOR.DescansoActuales, 0, nDIAS_SEMANAS, nAcumExentas)

                    mConcepto("18R").Cap1 += mHOR.DescansoActuales
                    mConcepto("18R").Total += Values(0)

                    mConcepto("18R").Exento += Values(1)
                    mConcepto("18R").Gravado = mConcepto("18R").Total - mConcepto("18R").Exento
                    nAcumExentas = Max(nAcumExentas, Values(3))
                End If

            Next


        Catch ex As Exception
            MessageBox.Show("p_10_R_HORAS_EXTRAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices tripled overtime at the hourly rate (SueldoDiario / 8) times 3. Example: daily wage
    ''' 400 and 3 hours gives 50 × 3 × 3 = 450. Slot 0 holds the pay and slot 2 the same amount as
    ''' taxed, while slot 1 (exempt) stays 0.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal Horas As Double) As Double()
        ' Slots 0 to 3, all left at 0 when Horas is zero or negative.
        Dim Values(3) As Double

        Try


            With mTRABAJADOR
                If Horas > 0 Then
                    Values(0) = .SueldoDiario / 8 * 3 * Horas
                    Values(2) = Values(0)
                    Values(2) = Values(0)
                End If
            End With

            Return Values

        Catch ex As Exception
            ' After the message the function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices doubled overtime and decides its exempt part. Returns pay, exempt part, taxed part
    ''' and updated exempt accumulator in slots 0 to 3. nExentos multiplies the exempt cap, and
    ''' AcumEx is the exemption already granted by earlier calls.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal Horas As Double, _
                                                ByVal MontoAnterior As Double, _
                                                ByVal nExentos As Integer, _
                                                ByVal AcumEx As Double) As Double()
        Dim Values(4) As Double
        Dim SalMinExento As Double

        Try


            With mTRABAJADOR
                If Horas > 0 Then

                    SalMinExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Exempt cap for this call is five minimum wages per unit of nExentos.
                    ' Example: minimum 200 and nExentos 1 gives 1000.
                    Dim nSalarioAcumExentos As Double = (SalMinExento * 5) * nExentos
                    ' Hourly rate is the daily wage over 8, doubled. Example: daily wage 400 and 9
                    ' hours gives 400 / 8 × 2 × 9 = 900.
                    Values(0) = .SueldoDiario / 8 * 2 * Horas
                    ' At or below the minimum wage the whole amount is exempt, and slot 2 stays 0.
                    If .SueldoDiario <= SalMinExento Then
                        Values(1) = Values(0)
                        Values(3) = Values(0)
                    Else
                        ' Above it, half the pay is exempt, up to the cap. Example: with a cap of
                        ' 1000, pay 900 gives 450 exempt and 450 taxed, while pay 2400 gives 1000
                        ' exempt and 1400 taxed.
                        If Values(0) / 2 <= nSalarioAcumExentos Then
                            Values(1) = Values(0) / 2
                            Values(2) = Values(0) / 2
                            Values(3) = Values(0) / 2
                        Else
                            Values(1) = nSalarioAcumExentos
                            Values(2) = (Values(0) - nSalarioAcumExentos)
                            Values(3) = nSalarioAcumExentos
                        End If
                    End If
                    ' Limits this call by exemption already used. Example: cap 1000, AcumEx 700
                    ' and 450 for this call exceeds the cap, so exempt becomes 300 and the
                    ' accumulator becomes 1000. With AcumEx 1200, exempt is clamped to 0.
                    If AcumEx + Values(3) > nSalarioAcumExentos Then
                        Values(1) = nSalarioAcumExentos - AcumEx
                        If Values(1) < 0 Then
                            Values(1) = 0
                        End If
                        Values(3) = nSalarioAcumExentos
                    Else
                        Values(3) = AcumEx + Values(3)
                    End If
                End If

            End With

            ' When Horas is zero or less, the all-zero array is returned without looking up the
            ' minimum wage.
            Return Values

        Catch ex As Exception
            MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices rest days as daily wage × 2 × Dias. Example: daily wage 400 and 1.5 days gives 1200.
    ''' The exempt split and accumulator rules match SUB_HORAS_EXTRAS_DOBLES_P_, with the cap
    ''' multiplier nExentos taken as passed.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal Dias As Double, _
                                ByVal MontoAnterior As Double, _
                                ByVal nExentos As Double, _
                                ByVal AcumEx As Double) As Double()
        Dim Values(4) As Double
        Dim SalMinExento As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then

                    SalMinExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Example: minimum 200 and nExentos 1 gives a cap of 1000, so pay of 1200
                    ' above the minimum yields 600 exempt and 600 taxed before the accumulator
                    ' check.
                    Dim nSalarioAcumExentos As Double = (SalMinExento * 5) * nExentos
                    Values(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalMinExento Then
                        Values(1) = Values(0)
                        Values(3) = Values(0)
                    Else
                        If Values(0) / 2 <= nSalarioAcumExentos Then
                            Values(1) = Values(0) / 2
                            Values(2) = Values(0) / 2
                            Values(3) = Values(0) / 2
                        Else
                            Values(1) = nSalarioAcumExentos
                            Values(2) = (Values(0) - nSalarioAcumExentos)
                            Values(3) = nSalarioAcumExentos
                        End If
                    End If
                    ' Same accumulator rule: the exemption is cut to whatever room AcumEx leaves
                    ' under the cap, never below 0, and the returned accumulator stops at the cap.
                    If AcumEx + Values(3) > nSalarioAcumExentos Then
                        Values(1) = nSalarioAcumExentos - AcumEx
                        If Values(1) < 0 Then
                            Values(1) = 0
                        End If
                        Values(3) = nSalarioAcumExentos
                    Else
                        Values(3) = AcumEx + Values(3)
                    End If
                End If

            End With

            Return Values

        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices holiday days as daily wage × 2 × Dias with the same exempt rules as SUB_DESCANSO_.
    ''' The difference is that the nExentos argument is overwritten by the day count rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal Dias As Double, _
                                ByVal MontoAnterior As Double, _
                                ByVal nExentos As Double, _
                                ByVal AcumEx As Double) As Double()
        Dim Values(4) As Double
        Dim SalMinExento As Double

        Try

            With mTRABAJADOR
                If Dias > 0 Then

                    SalMinExento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                    ' Rounds Dias up to a whole number: 1.5 gives 2, 2 gives 2, and 0.25 gives 1.
                    ' Dias is positive here, so the multiplier is at least 1.
                    nExentos = IIf(Dias - Fix(CDec(Dias)) > 0, Fix(CDec(Dias)) + 1, Fix(CDec(Dias)))

                    ' Example: minimum 200 and 2 days gives a cap of 2000.
                    Dim nSalarioAcumExentos As Double = (SalMinExento * 5) * nExentos
                    Values(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= SalMinExento Then
                        Values(1) = Values(0)
                        Values(3) = Values(0)
                    Else
                        If Values(0) / 2 <= nSalarioAcumExentos Then
                            Values(1) = Values(0) / 2
                            Values(2) = Values(0) / 2
                            Values(3) = Values(0) / 2
                        Else
                            Values(1) = nSalarioAcumExentos
                            Values(2) = (Values(0) - nSalarioAcumExentos)
                            Values(3) = nSalarioAcumExentos
                        End If
                    End If
                    ' Same accumulator rule as the other helpers, using this call's day-based cap.
                    If AcumEx + Values(3) > nSalarioAcumExentos Then
                        Values(1) = nSalarioAcumExentos - AcumEx
                        If Values(1) < 0 Then
                            Values(1) = 0
                        End If
                        Values(3) = nSalarioAcumExentos
                    Else
                        Values(3) = AcumEx + Values(3)
                    End If
                End If

            End With

            Return Values

        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When "10A" is marked Capturado, Cap1 becomes its Total; otherwise the Total already present
    ''' is kept. The amount is added to "PGR1" and is fully taxed.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC("10A").Capturado Then
                mC("10A").Total = mC("10A").Cap1
            End If

            mC("PGR1").Total += mC("10A").Total

            mC("10A").Exento = 0
            mC("10A").Gravado = mC("10A").Total - mC("10A").Exento

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same as p_10A_HorasDobles for "10AR", without touching "PGR1".
    ''' </summary>
    Public Function p_10A_R_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim mC As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mC("10AR").Capturado Then
                mC("10AR").Total = mC("10AR").Cap1
            End If

            mC("10AR").Exento = 0
            mC("10AR").Gravado = mC("10AR").Total - mC("10AR").Exento

        Catch ex As Exception
            MessageBox.Show("p_10A_R_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Prices fixed overtime entered in "10CR".Cap1 and splits it into exempt and taxed parts under
    ''' a cap of five minimum wages, with no day multiplier. When "10CR" is not marked Capturado,
    ''' nothing changes.
    ''' </summary>
    Public Overridable Function p_10C_R_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If .Item("10CR").Capturado = True Then
                            ' Daily wage spread over 7 days, doubled, per unit of Cap1. Example:
                            ' Cap1 3 and daily wage 350 gives 3 × 50 × 2 = 300.
                            .Item("10CR").Total = .Item("10CR").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2

                            .Item("10CR").Exento = 0
                            ' Cleared first, so a zero Total ends with both Exento and Gravado at
                            ' 0.
                            .Item("10CR").Gravado = 0

                            Dim SalMinExento As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                            Dim nSalarioAcumExentos As Double = SalMinExento * 5

                            If .Item("10CR").Total <> 0 Then

                                ' At or below the minimum wage everything is exempt, and the check
                                ' against the other R exemptions below is not applied.
                                If mTRABAJADOR.SueldoDiario <= SalMinExento Then
                                    .Item("10CR").Exento = .Item("10CR").Total
                                    .Item("10CR").Gravado = 0
                                Else
                                    ' Half exempt, up to the cap. Example: minimum 200 gives a cap
                                    ' of 1000, and a total of 300 gives 150 exempt and 150 taxed.
                                    If .Item("10CR").Total / 2 <= nSalarioAcumExentos Then
                                        .Item("10CR").Exento = .Item("10CR").Total / 2
                                        .Item("10CR").Gravado = (.Item("10CR").Total / 2)
                                    Else
                                        .Item("10CR").Exento = nSalarioAcumExentos
                                        .Item("10CR").Gravado = (.Item("10CR").Total - nSalarioAcumExentos)
                                    End If

                                    ' Exemption already granted on the other R concepts. If it
                                    ' exceeds the cap, Max(0, cap − total) is 0 and "10CR" becomes
                                    ' fully taxed. Example: cap 1000 with 1200 already exempt
                                    ' gives Exento 0 and Gravado 300. At or below the cap, the
                                    ' half split stands.
                                    Dim nTotalExentas As Double = .Item("10R").Exento + .Item("17R").Exento + .Item("18R").Exento

                                    If nTotalExentas > nSalarioAcumExentos Then
                                        .Item("10CR").Exento = Max(0, nSalarioAcumExentos - nTotalExentas)
                                        .Item("10CR").Gravado = .Item("10CR").Total - .Item("10CR").Exento
                                    End If
                                End If
                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_R_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Amount is Cap1 days at the daily wage plus the fixed Cap2. Example: Cap1 2, daily wage 300
    ''' and Cap2 100 gives 700. When Cap1 is 0, the Total already present is kept and Cap2 is added
    ''' to it. The whole amount goes to "PGR1" and is taxed.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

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
    ''' Same calculation as p_12_ANTICIPO_SUELDO_ for "12R", without touching "PGR1".
    ''' </summary>
    Public Function p_12_R_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    If .Item("12R").Cap1 <> 0 Then
                        .Item("12R").Total = .Item("12R").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("12R").Total += .Item("12R").Cap2

                    .Item("12R").Exento = 0
                    .Item("12R").Gravado = .Item("12R").Total - .Item("12R").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_12_R_ANTICIPO_SUELDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same shape as p_12_ANTICIPO_SUELDO_ for "13": Cap1 days at the daily wage plus Cap2, added
    ''' to "PGR1" and fully taxed.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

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
    ''' Same calculation for "13R", without touching "PGR1".
    ''' </summary>
    Public Function p_13_R_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("13R").Cap1 <> 0 Then
                        .Item("13R").Total = .Item("13R").Cap1 * mTRABAJADOR.SueldoDiario
                    End If

                    .Item("13R").Total += .Item("13R").Cap2

                    .Item("13R").Exento = 0
                    .Item("13R").Gravado = .Item("13R").Total - .Item("13R").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_R_GRATIFICACIONES_ : " & ex.Message)
        End Try

    End Function


End Class
End Namespace
