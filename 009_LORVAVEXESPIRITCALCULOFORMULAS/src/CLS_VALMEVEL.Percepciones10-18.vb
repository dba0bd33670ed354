' Computes payroll earning concepts for one worker and writes the results into a concept
' collection keyed by string codes, filling Total, Exento (exempt), Gravado (taxable) and
' sometimes Cap1. The overtime entry point groups extra-time records by week, splits each week's
' hours into double-paid and triple-paid portions, and calls private helpers that each return an
' array: index 0 the gross amount, 1 the exempt part, 2 the taxable part, 3 the running exempt
' amount. That running amount is passed from one helper call to the next, so the order of the
' calls matters. Most methods add their gross amount into "PGR1", and exempt totals go into
' "EXEN". Many of them add to values the collection already holds, so calling one twice on the
' same collection counts twice. Exceptions are shown in a message box, and any updates made before
' the error stay in place.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.Model

Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' Records for the same week must arrive one after another, because grouping only compares each
    ''' record with the previous record's Semana. mANTERIOR starts at 0, so a first record whose
    ''' Semana is 0 takes the lookup branch against the still empty weekly collection.
    ''' </summary>
    Public Overridable Function p_10_HORAS_EXTRAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA
        Dim mTIEMPO_SEMANA As CLS_TIEMPoEXTRA
        Dim mTIEMPo_EXTRAS As CLS_TIEMPoEXTRA_COLLECTION
        Dim mCONCEPTO_COL As CLS_COLLECTION_CONCEPTOS

        Dim mMONTO_ACUMULADO As Double
        Dim nDATOS_HEXTRAS() As Double
        Dim nDATOS_HTriples() As Double
        Dim nDATOS_DESCANSOS() As Double
        Dim nDATOS_FESTIVOS() As Double
        Dim mEXENTO_HEXTRAS As Integer
        Dim mEXENTO_DESCANSOS As Double
        Dim mSDOS As Double
        Dim mACUMULADO_EX As Double
        Dim mANTERIOR As Integer
        ' When no extra-time collection is given, the method leaves every concept untouched.
        If mCONCEPTOSHrs IsNot Nothing Then
            Try
                mCONCEPTO_COL = mCONCEPTOS
                ' Only these three totals are cleared. Cap1 and Exento values, and the totals of
                ' 17, 18, EX17, EX18 and PGR1, keep what they held, and the code below adds onto
                ' them.
                mCONCEPTO_COL.Item("10").Total = 0
                mCONCEPTO_COL.Item("EX10").Total = 0
                mCONCEPTO_COL.Item("11").Total = 0
                ' This running exempt amount carries over from week to week and through the
                ' doubles, holiday and rest-day calls inside each week. Each helper caps exemption
                ' against it.
                mACUMULADO_EX = 0
                mTIEMPo_EXTRAS = New CLS_TIEMPoEXTRA_COLLECTION
                For Each mTIEMPOEXTRA In mCONCEPTOSHrs
                    ' A change of week number starts a new weekly group, keyed by the week number
                    ' as text.
                    If mTIEMPOEXTRA.Semana <> mANTERIOR Then
                        mTIEMPO_SEMANA = New CLS_TIEMPoEXTRA
                        mTIEMPO_SEMANA.ClaveConcepto = mTIEMPOEXTRA.Semana.ToString
                    Else
                        mTIEMPO_SEMANA = mTIEMPo_EXTRAS.Item(mTIEMPOEXTRA.Semana.ToString)
                    End If
                    With mTIEMPO_SEMANA
                        .DescansoActuales += mTIEMPOEXTRA.DescansoActuales
                        .DescansoAnteriores += mTIEMPOEXTRA.DescansoAnteriores
                        .DescansoTotal += mTIEMPOEXTRA.DescansoTotal
                        .FestivoActual += mTIEMPOEXTRA.FestivoActual
                        .FestivoAnteriores += mTIEMPOEXTRA.FestivoAnteriores
                        .FestivoTotal += mTIEMPOEXTRA.FestivoTotal
                        .HorasExtraActuales += mTIEMPOEXTRA.HorasExtraActuales
                        .HorasExtraAnteriores += mTIEMPOEXTRA.HorasExtraAnteriores
                        .HorasExtraTotales += mTIEMPOEXTRA.HorasExtraTotales
                        .ClavePeriodo = mTIEMPOEXTRA.ClavePeriodo
                        .Semana = mTIEMPOEXTRA.Semana
                        ' The flags are ORed, so a single truncated record marks its whole week as
                        ' truncated.
                        .IsSemanaTrunca = .IsSemanaTrunca Or mTIEMPOEXTRA.IsSemanaTrunca
                    End With
                    ' The group is added only when it was created for this record. Later records
                    ' of the same week add into it through the lookup branch.
                    If mTIEMPOEXTRA.Semana <> mANTERIOR Then mTIEMPo_EXTRAS.Add(mTIEMPO_SEMANA)
                    mANTERIOR = mTIEMPOEXTRA.Semana
                Next
                For Each mTIEMPOEXTRA In mTIEMPo_EXTRAS
                    mSDOS = 1
                    ' mSDOS is fixed at 1, so the split point is 9 hours. For example, 12 actual
                    ' hours give 9 double and 3 triple hours, and 5 hours give 5 double and 0
                    ' triple hours.
                    mEXENTO_HEXTRAS = 9 * mSDOS
                    With mTIEMPOEXTRA
                        .HorasExtraDobles += IIf(.HorasExtraActuales >= mEXENTO_HEXTRAS, mEXENTO_HEXTRAS, .HorasExtraActuales)
                        .HorasExtraTriples += IIf(.HorasExtraActuales >= mEXENTO_HEXTRAS, .HorasExtraActuales - mEXENTO_HEXTRAS, 0)
                        ' Truncated weeks add nothing to any concept. Their hours are summed above
                        ' but never paid here.
                        If Not .IsSemanaTrunca Then
                            'Calcular Dobles
                            nDATOS_HEXTRAS = SUB_HORAS_EXTRAS_DOBLES_P_(mTRABAJADOR, mPERIODO, .HorasExtraDobles, 0, mSDOS, mACUMULADO_EX)
                            mCONCEPTO_COL.Item("10").Cap1 = mCONCEPTO_COL.Item("10").Cap1 + .HorasExtraDobles
                            mCONCEPTO_COL.Item("10").Total = mCONCEPTO_COL.Item("10").Total + nDATOS_HEXTRAS(0)
                            mCONCEPTO_COL.Item("EX10").Total = mCONCEPTO_COL.Item("EX10").Total + nDATOS_HEXTRAS(1)
                            mCONCEPTO_COL.Item("PGR1").Total = mCONCEPTO_COL.Item("PGR1").Total + nDATOS_HEXTRAS(2)
                            mCONCEPTO_COL.Item("10").Exento = mCONCEPTO_COL.Item("10").Exento + nDATOS_HEXTRAS(1)
                            mCONCEPTO_COL.Item("10").Gravado = mCONCEPTO_COL.Item("10").Total - mCONCEPTO_COL.Item("10").Exento
                            ' The accumulator is taken only when hours were paid, because with
                            ' zero hours the helper returns an all-zero array, which would reset
                            ' it to 0.
                            If .HorasExtraDobles > 0 Then mACUMULADO_EX = nDATOS_HEXTRAS(3)
                            ' Triple hours get no exemption. Only index 0 and index 2 are filled,
                            ' and the Exento of 11 is forced to 0.
                            nDATOS_HTriples = SUB_HORAS_EXTRAS_TRIPLES_01_(mTRABAJADOR, .HorasExtraTriples)
                            mCONCEPTO_COL.Item("11").Cap1 = mCONCEPTO_COL.Item("11").Cap1 + .HorasExtraTriples
                            mCONCEPTO_COL.Item("11").Total = mCONCEPTO_COL.Item("11").Total + nDATOS_HTriples(0)
                            mCONCEPTO_COL.Item("PGR1").Total = mCONCEPTO_COL.Item("PGR1").Total + nDATOS_HTriples(2)
                            mCONCEPTO_COL.Item("11").Exento = 0
                            mCONCEPTO_COL.Item("11").Gravado = mCONCEPTO_COL.Item("11").Total - mCONCEPTO_COL.Item("11").Exento
                            ' The holiday helper receives the accumulator as it stands after the
                            ' doubles, so exemption already used by double hours shrinks what is
                            ' left for holidays.
                            nDATOS_FESTIVOS = SUB_FESTIVO_(mTRABAJADOR, mPERIODO, .FestivoActual, 0, mSDOS, mACUMULADO_EX)
                            mCONCEPTO_COL.Item("17").Cap1 = mCONCEPTO_COL.Item("17").Cap1 + .FestivoActual
                            mCONCEPTO_COL.Item("17").Total = mCONCEPTO_COL.Item("17").Total + nDATOS_FESTIVOS(0)
                            mCONCEPTO_COL.Item("EX17").Total = mCONCEPTO_COL.Item("EX17").Total + nDATOS_FESTIVOS(1)
                            mCONCEPTO_COL.Item("PGR1").Total = mCONCEPTO_COL.Item("PGR1").Total + nDATOS_FESTIVOS(2)
                            mCONCEPTO_COL.Item("17").Exento = mCONCEPTO_COL.Item("17").Exento + nDATOS_FESTIVOS(1)
                            mCONCEPTO_COL.Item("17").Gravado = mCONCEPTO_COL.Item("17").Total - mCONCEPTO_COL.Item("17").Exento
                            If .FestivoActual > 0 Then mACUMULADO_EX = nDATOS_FESTIVOS(3)
                            ' Rest days come last and see the exemption already used by both the
                            ' doubles and the holidays.
                            nDATOS_DESCANSOS = SUB_DESCANSO_(mTRABAJADOR, mPERIODO, .DescansoActuales, 0, mSDOS, mACUMULADO_EX)
                            mCONCEPTO_COL.Item("18").Cap1 = mCONCEPTO_COL.Item("18").Cap1 + .DescansoActuales
                            mCONCEPTO_COL.Item("18").Total = mCONCEPTO_COL.Item("18").Total + nDATOS_DESCANSOS(0)
                            mCONCEPTO_COL.Item("EX18").Total = mCONCEPTO_COL.Item("EX18").Total + nDATOS_DESCANSOS(1)
                            mCONCEPTO_COL.Item("PGR1").Total = mCONCEPTO_COL.Item("PGR1").Total + nDATOS_DESCANSOS(2)
                            mCONCEPTO_COL.Item("18").Exento = mCONCEPTO_COL.Item("18").Exento + nDATOS_DESCANSOS(1)
                            mCONCEPTO_COL.Item("18").Gravado = mCONCEPTO_COL.Item("18").Total - mCONCEPTO_COL.Item("18").Exento
                            If .DescansoActuales > 0 Then mACUMULADO_EX = nDATOS_DESCANSOS(3)
                        End If
                    End With
                Next
                ' EXEN collects the three exempt totals. EX17 and EX18 were not cleared at the
                ' start, so any amounts they held before this call flow in as well.
                mCONCEPTO_COL.Item("EXEN").Total = mCONCEPTO_COL.Item("EXEN").Total + mCONCEPTO_COL.Item("EX10").Total
                mCONCEPTO_COL.Item("EXEN").Total = mCONCEPTO_COL.Item("EXEN").Total + mCONCEPTO_COL.Item("EX17").Total
                mCONCEPTO_COL.Item("EXEN").Total = mCONCEPTO_COL.Item("EXEN").Total + mCONCEPTO_COL.Item("EX18").Total
            Catch ex As Exception
                ' The message shows the error, and the concepts keep whatever partial updates were
                ' made before it.
                MessageBox.Show("p_10_HORAS_EXTRAS_ : " & ex.Message)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Pays triple hours as SueldoDiario / 8 × 3 × Horas. For example, a daily wage of 400 and 3
    ''' hours give 50 × 3 × 3 = 450, and all of it goes to index 2 (taxable). With zero hours the
    ''' four-element array stays all zeros. If an exception is caught, the function ends without
    ''' Return and gives Nothing.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_TRIPLES_01_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal Horas As Double) As Double()
        Dim nDATOS(3) As Double
        With mTRABAJADOR
            Try
                If Horas > 0 Then
                    nDATOS(0) = (.SueldoDiario / 8) * 3 * Horas
                    nDATOS(2) = nDATOS(0)
                    nDATOS(2) = nDATOS(0)
                End If
                Return nDATOS
            Catch ex As Exception
                MessageBox.Show("SUB_HORAS_EXTRAS_TRIPLES_ : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays double hours as SueldoDiario / 8 × 2 × Horas. The exempt cap is 5 × the
    ''' GetSalarioMinimo_ value × nExentos. A wage at or below that value makes the whole amount
    ''' exempt and leaves index 2 at 0. Otherwise half is exempt, limited to the cap. MontoAnterior
    ''' is not read. With zero hours it returns zeros.
    ''' </summary>
    Private Function SUB_HORAS_EXTRAS_DOBLES_P_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Horas As Double, ByVal MontoAnterior As Double, ByVal nExentos As Integer, ByVal AcumEx As Double) As Double()
        Dim nDATOS(4) As Double
        With mTRABAJADOR
            With mPERIODO
                Try
                    Dim nSalarioMinimo As Double
                    Dim mEXENTO As Double
                    If Horas > 0 Then
                        nSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Example: a value of 200 with nExentos 1 gives a cap of 1000. With a
                        ' daily wage of 400 and 9 hours, gross is 900, and half of it, 450, fits
                        ' under the cap, so 450 is exempt and 450 is taxable.
                        mEXENTO = (nSalarioMinimo * 5) * nExentos
                        nDATOS(0) = (mTRABAJADOR.SueldoDiario / 8) * 2 * Horas
                        If mTRABAJADOR.SueldoDiario <= nSalarioMinimo Then
                            nDATOS(1) = nDATOS(0)
                            nDATOS(3) = nDATOS(0)
                        ElseIf (nDATOS(0) / 2) <= mEXENTO Then
                            nDATOS(1) = nDATOS(0) / 2
                            nDATOS(2) = nDATOS(0) / 2
                            nDATOS(3) = nDATOS(0) / 2
                        Else
                            nDATOS(1) = mEXENTO
                            nDATOS(2) = nDATOS(0) - mEXENTO
                            nDATOS(3) = mEXENTO
                        End If
                        ' Exemption already counted in AcumEx is taken off the cap. With a cap of
                        ' 1000, AcumEx 900 and a new half of 450, exempt drops to 100 and index 3
                        ' becomes 1000. If AcumEx already exceeds the cap, exempt is clamped to 0
                        ' rather than going negative.
                        If AcumEx + nDATOS(3) > mEXENTO Then
                            nDATOS(1) = mEXENTO - AcumEx
                            If nDATOS(1) < 0 Then
                                nDATOS(1) = 0
                            End If
                            nDATOS(3) = mEXENTO
                        Else
                            ' Below the cap, index 3 grows by this call's exempt share. For
                            ' example, 450 + 450 gives 900 for the next call.
                            nDATOS(3) = AcumEx + nDATOS(3)
                        End If
                    End If
                    Return nDATOS
                Catch ex As Exception
                    MessageBox.Show("SUB_HORAS_EXTRAS_DOBLES_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same exemption rules as the doubles helper, but the gross amount is SueldoDiario × 2 × Dias.
    ''' For example, a wage of 400 and 1 day give 800, with 400 exempt if the cap allows. nExentos
    ''' is taken from the caller unchanged.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim nDATOS(4) As Double
        With mTRABAJADOR
            With mPERIODO
                Try
                    Dim nSalarioMinimo As Double
                    Dim mEXENTO As Double
                    If Dias > 0 Then
                        nSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mEXENTO = (nSalarioMinimo * 5) * nExentos
                        nDATOS(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        If mTRABAJADOR.SueldoDiario <= nSalarioMinimo Then
                            nDATOS(1) = nDATOS(0)
                            nDATOS(3) = nDATOS(0)
                        ElseIf (nDATOS(0) / 2) <= mEXENTO Then
                            nDATOS(1) = nDATOS(0) / 2
                            nDATOS(2) = nDATOS(0) / 2
                            nDATOS(3) = nDATOS(0) / 2
                        Else
                            nDATOS(1) = mEXENTO
                            nDATOS(2) = nDATOS(0) - mEXENTO
                            nDATOS(3) = mEXENTO
                        End If
                        ' Same accumulator clamp as in the doubles helper. Index 3 never exceeds
                        ' the cap of this call.
                        If AcumEx + nDATOS(3) > mEXENTO Then
                            nDATOS(1) = mEXENTO - AcumEx
                            If nDATOS(1) < 0 Then
                                nDATOS(1) = 0
                            End If
                            nDATOS(3) = mEXENTO
                        Else
                            nDATOS(3) = AcumEx + nDATOS(3)
                        End If
                    End If
                    Return nDATOS
                Catch ex As Exception
                    MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Same exemption rules as the rest-day helper, except that the cap multiplier is recomputed
    ''' from Dias and the caller's nExentos is ignored.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double) As Double()
        Dim nDATOS(4) As Double
        With mTRABAJADOR
            With mPERIODO
                Try
                    Dim nSalarioMinimo As Double
                    Dim mEXENTO As Double
                    If Dias > 0 Then
                        nSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' Rounds Dias up to a whole count. For example, 1.5 gives 2 and 2 gives 2,
                        ' so 1.5 days give a cap of 10 × the GetSalarioMinimo_ value.
                        nExentos = IIf(Dias - Decimal.Truncate(CDec(Dias)) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                        mEXENTO = (nSalarioMinimo * 5) * nExentos
                        nDATOS(0) = (mTRABAJADOR.SueldoDiario * 2) * Dias
                        If mTRABAJADOR.SueldoDiario <= nSalarioMinimo Then
                            nDATOS(1) = nDATOS(0)
                            nDATOS(3) = nDATOS(0)
                        ElseIf (nDATOS(0) / 2) <= mEXENTO Then
                            nDATOS(1) = nDATOS(0) / 2
                            nDATOS(2) = nDATOS(0) / 2
                            nDATOS(3) = nDATOS(0) / 2
                        Else
                            nDATOS(1) = mEXENTO
                            nDATOS(2) = nDATOS(0) - mEXENTO
                            nDATOS(3) = mEXENTO
                        End If
                        ' The accumulator is checked against this recomputed cap, so a larger day
                        ' count can leave room for exemption that a previous call had already used
                        ' up.
                        If AcumEx + nDATOS(3) > mEXENTO Then
                            nDATOS(1) = mEXENTO - AcumEx
                            If nDATOS(1) < 0 Then
                                nDATOS(1) = 0
                            End If
                            nDATOS(3) = mEXENTO
                        Else
                            nDATOS(3) = AcumEx + nDATOS(3)
                        End If
                    End If
                    Return nDATOS
                Catch ex As Exception
                    MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' When the concept is marked Capturado, Total is set from Cap1. Otherwise Total keeps its
    ''' existing value. In both cases it is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            With mCONCEPTOS
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If
                .Item("PGR1").Total += .Item("10A").Total

                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total becomes Cap1 × SueldoDiario plus the Cap2 amount. For example, Cap1 2, a wage of 400
    ''' and Cap2 100 give 900. With Cap1 at zero, Total is not reset, so Cap2 is added onto whatever
    ''' it already held.
    ''' </summary>
    Public Function p_12_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim nDATOS() As Double
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("12").Cap1 <> 0 Then
                        .Item("12").Total = .Item("12").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    ' The whole amount is taxable and is added to PGR1.
                    .Item("12").Total += .Item("12").Cap2
                    .Item("PGR1").Total += .Item("12").Total
                    .Item("12").Exento = 0
                    .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
                Catch ex As Exception
                    MessageBox.Show("p_12_ANTICIPO_SUELDO_() : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Follows the same rule as p_12 for concept "13": Cap1 days at the daily wage plus Cap2, fully
    ''' taxable. Cap2 is added onto the existing Total when Cap1 is zero.
    ''' </summary>
    Public Function p_13_GRATIFICACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim nDATOS() As Double
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("13").Cap1 <> 0 Then
                        .Item("13").Total = .Item("13").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("13").Total += .Item("13").Cap2
                    .Item("PGR1").Total += .Item("13").Total
                    .Item("13").Exento = 0
                    .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                Catch ex As Exception
                    MessageBox.Show("p_13_GRATIFICACIONES_() : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Cap1 is the taxable amount and goes to PGR1. Cap2 is the exempt amount and goes to EXEN.
    ''' Total is their sum. For example, Cap1 300 and Cap2 100 give Total 400, Gravado 300 and
    ''' Exento 100.
    ''' </summary>
    Public Function p_14_RETROACTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        With mCONCEPTOS
            Dim nDIAS As Double
            Dim nVALORES As Double
            Try
                If .Item("14").Cap1 <> 0 Then
                    nVALORES = .Item("14").Cap1
                End If

                If .Item("14").Cap2 <> 0 Then
                    nDIAS = .Item("14").Cap2
                End If

                .Item("14").Total = nVALORES + nDIAS
                .Item("PGR1").Total += nVALORES
                .Item("EXEN").Total += nDIAS
                .Item("14").Exento = nDIAS
                .Item("14").Gravado = nVALORES

            Catch ex As Exception
                MessageBox.Show("p_14_RETROACTIVO_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Pays Cap1 units at twice the daily wage plus Cap2, fully taxable. For example, Cap1 1 and a
    ''' wage of 400 give 800.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim nDATOS() As Double
        Dim mTIEMPOEXTRA As CLS_TIEMPoEXTRA
        With mCONCEPTOS
            Dim nDIAS As Double
            Dim nVALORES As Double
            Try

                ' For a captured concept with Cap1 zero, Total is reset to 0 before Cap2 is added.
                ' Otherwise both branches compute the same product.
                If .Item("15").Capturado Then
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
            Catch ex As Exception
                MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Follows the same rule as p_12 for concept "16": Cap1 days at the daily wage plus Cap2, fully
    ''' taxable.
    ''' </summary>
    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim nDATOS() As Double
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                    .Item("16").Total += .Item("16").Cap2
                    .Item("PGR1").Total += .Item("16").Total
                    .Item("16").Exento = 0
                    .Item("16").Gravado = .Item("16").Total - .Item("16").Exento
                Catch ex As Exception
                    MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Cap1 is taken as the final amount and is fully taxable. Each call overwrites Total rather
    ''' than adding to it.
    ''' </summary>
    Public Function p_16A_EVENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        Dim nDATOS() As Double
        With mCONCEPTOS
            Try
                .Item("16A").Total = .Item("16A").Cap1
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            Catch ex As Exception
                MessageBox.Show("p_16A_EVENTOS_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Like p_16A_EVENTOS_, this copies Cap1 straight into Total, treats it as fully taxable and
    ''' adds it to PGR1.
    ''' </summary>
    Public Function p_16B_PMOMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        With mCONCEPTOS
            Try
                .Item("16B").Total = .Item("16B").Cap1
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            Catch ex As Exception
                MessageBox.Show("p_16B_PMOMES_() : " & ex.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Total is Cap1 days × 2 × the daily wage plus Cap2. Exempt is half of Total, capped at 5 ×
    ''' the GetSalarioMinimo_ value for fewer than 2 days and at 10 × that value otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim nSalarioMinimo As Double
                        nSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                        .Item("PGR1").Total += .Item("17").Total
                        .Item("17").Exento = 0
                        ' Example: a value of 200 and a wage of 1000. One day gives 2000, and half
                        ' is 1000, which is not over the cap of 1000, so 1000 is exempt. Three
                        ' days give 6000, and half is 3000, which is over the cap of 2000, so 2000
                        ' is exempt and 4000 is taxable.
                        If .Item("17").Cap1 < 2 Then
                            If .Item("17").Total / 2 > (nSalarioMinimo * 5) Then
                                .Item("17").Exento = nSalarioMinimo * 5
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        Else
                            If .Item("17").Total / 2 > (nSalarioMinimo * 10) Then
                                .Item("17").Exento = nSalarioMinimo * 10
                            Else
                                .Item("17").Exento = .Item("17").Total / 2
                            End If
                        End If
                        ' EX17 is overwritten here, while the overtime path adds onto it.
                        ' Whichever runs last decides its value.
                        .Item("EX17").Total = .Item("17").Exento
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Catch ex As Exception
                        MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

    ''' <summary>
    ''' Same calculation as p_17 for the rest-day concept "18": Cap1 days at double the daily wage
    ''' plus Cap2, with half exempt up to 5 × or 10 × the GetSalarioMinimo_ value depending on
    ''' whether Cap1 is under 2.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEPTO As CLS_CONCEPTO
        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try
                        Dim nSalarioMinimo As Double
                        nSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                        .Item("PGR1").Total += .Item("18").Total
                        .Item("18").Exento = 0
                        If .Item("18").Cap1 < 2 Then
                            If .Item("18").Total / 2 > (nSalarioMinimo * 5) Then
                                .Item("18").Exento = nSalarioMinimo * 5
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        Else
                            If .Item("18").Total / 2 > (nSalarioMinimo * 10) Then
                                .Item("18").Exento = nSalarioMinimo * 10
                            Else
                                .Item("18").Exento = .Item("18").Total / 2
                            End If
                        End If
                        ' EX18 is overwritten rather than added to, so any earlier value from the
                        ' overtime path is replaced.
                        .Item("EX18").Total = .Item("18").Exento
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Catch ex As Exception
                        MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
                    End Try
                End With
            End With
        End With
    End Function

End Class
