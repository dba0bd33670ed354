' Computes earnings concepts for one employee inside a shared concepts collection. The public p_
' methods read the daily wage, the captured values Cap1, Cap2 and Cap3 and the global gPARAMS02
' settings, then store Total, Exento and Gravado for their own key. Several also add into running
' items such as PGR1, EXEN and EX10 with +=, so a second call adds the amount again. Concept 10C
' reads the exempt parts of concepts 10, 17 and 18, so it needs those already computed. Exempt
' limits are multiples of UMA_Diario or SalarioMinimoDf, picked per concept, and the two private
' helpers return a five-slot array instead of writing to the collection.
Imports Espirit_INVERT.FORMULAS__CRYSTAL_.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MinetraLogic

Imports System.Data.DataRow

Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits a double-pay amount for Dias days into res(0) total, res(1) exempt, res(2) taxable
    ''' and res(3) the running exempt sum including AcumEx. Index 4 stays 0, and every slot stays 0
    ''' when Dias is zero or negative. The exempt limit is five base units per unit of nExentos.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                   ByVal MontoAnterior As Double, ByVal nExentos As Double, _
                                   ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim res(4) As Double
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim TopeExentos As Double
                    ' The base unit is UMA_Diario when ExentoUMA is set, otherwise
                    ' SalarioMinimoDf. Example: base 100 and nExentos 1 give a limit of 500, while
                    ' nExentos 0 gives a zero limit.
                    TopeExentos = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) _
                                * 5 * nExentos
                    ' Pay is doubled, so the total is twice the daily wage per day: SueldoDiario
                    ' 300 and Dias 1 give 600.
                    res(0) = .SueldoDiario * 2 * Dias
                    ' At or below the minimum wage the whole amount is exempt and res(2) stays 0,
                    ' whatever the limit.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        res(1) = res(0)
                        res(3) = res(0)
                    Else
                        ' Above the minimum wage, half the total is exempt up to the limit and the
                        ' rest is taxable. Continuing the example, 300 fits under 500, so res(1),
                        ' res(2) and res(3) are all 300.
                        If res(0) / 2 <= TopeExentos Then
                            res(1) = res(0) / 2
                            res(2) = res(0) / 2
                            res(3) = res(0) / 2
                        Else
                            res(1) = TopeExentos
                            res(2) = res(0) - TopeExentos
                            res(3) = TopeExentos
                        End If
                    End If

                    ' Keeps the prior accumulated exemption AcumEx plus this one within the limit.
                    ' With AcumEx 250, 250 + 300 = 550 exceeds 500, so res(1) becomes 250 and
                    ' res(3) becomes 500, while res(2) keeps its value from above. A negative
                    ' remainder is floored at 0.
                    If AcumEx + res(3) > TopeExentos Then
                        res(1) = TopeExentos - (AcumEx)
                        If res(1) < 0 Then res(1) = 0
                        res(3) = TopeExentos
                    Else
                        ' Under the limit, res(3) carries the new accumulated total forward for
                        ' the caller.
                        res(3) = AcumEx + res(3)
                    End If
                End If
            End With
            Return res
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same split and return layout as SUB_DESCANSO_, except that the incoming nExentos is replaced
    ''' by the day count rounded up. The exempt limit therefore grows with the number of days, and a
    ''' partial day counts as a full one.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, ByVal nExentos As Double, _
                                  ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()
        Try
            Dim res(4) As Double
            With mTRABAJADOR
                If Dias > 0 Then
                    Dim UMACalculo As Double
                    Dim TopeExentos As Double

                    UMACalculo = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Rounds Dias up to a whole number: 2.3 truncates to 2 and leaves 0.3, so
                    ' nExentos becomes 3, while exactly 2 stays 2. Dias is positive here, so
                    ' truncation equals the floor.
                    nExentos = IIf((Dias - CDbl(Decimal.Truncate(CDec(Dias)))) > 0, Decimal.Truncate(CDec(Dias)) + 1, Decimal.Truncate(CDec(Dias)))
                    ' With base 100 and Dias 2.3 the limit is 100 × 5 × 3 = 1500.
                    TopeExentos = UMACalculo * 5 * nExentos

                    res(0) = .SueldoDiario * 2 * Dias
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        res(1) = res(0)
                        res(3) = res(0)
                    Else
                        If res(0) / 2 <= TopeExentos Then
                            res(1) = res(0) / 2
                            res(2) = res(0) / 2
                            res(3) = res(0) / 2
                        Else
                            res(1) = TopeExentos
                            res(2) = res(0) - TopeExentos
                            res(3) = TopeExentos
                        End If
                    End If
                    If AcumEx + res(3) > TopeExentos Then
                        res(1) = TopeExentos - (AcumEx)
                        If res(1) < 0 Then res(1) = 0
                        res(3) = TopeExentos
                    Else
                        res(3) = AcumEx + res(3)
                    End If
                End If
            End With
            Return res
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When the concept is captured, Cap1 becomes the amount; otherwise Total keeps whatever it
    ''' already holds. The amount is then added into PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles( _
              ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
    ''' Acts only when 10C is captured. Cap1 is a count priced at one seventh of the daily wage,
    ''' doubled, then split into exempt and taxable parts with a limit of five base units. When not
    ''' captured, nothing is written, not even a reset of Total. Being Overridable, it can be
    ''' replaced by a derived class.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
               ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("10C").Capturado Then

                    ' Example: Cap1 3 and SueldoDiario 350 give 3 × (350 / 7) × 2 = 300.
                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0

                    Dim UMACalculo As Double
                    UMACalculo = IIf(.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim TopeExento As Double
                    TopeExento = UMACalculo * 5

                    ' A zero total skips the split, leaving Exento and Gravado at the 0 set above
                    ' and adding nothing to EX10 or EXEN.
                    If .Item("10C").Total <> 0 Then
                        Dim acumulado As Double

                        ' This full-exemption test compares the wage with the chosen base unit
                        ' itself, not with SalarioMinimoDf as the helpers do.
                        If mTRABAJADOR.SueldoDiario <= UMACalculo Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0
                        Else
                            ' Half of the total is exempt up to the limit: a total of 300 with
                            ' base 100 gives a limit of 500, so 150 is exempt and 150 taxable.
                            If (.Item("10C").Total / 2) <= TopeExento Then

                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2
                            Else
                                .Item("10C").Exento = TopeExento
                                .Item("10C").Gravado = .Item("10C").Total - TopeExento
                            End If

                            ' Reads the exempt parts already stored for concepts 10, 17 and 18. If
                            ' together they exceed the limit, the whole 10C amount becomes
                            ' taxable. This check runs only in the above-base branch.
                            acumulado = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If acumulado > TopeExento Then
                                .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total
                            End If

                        End If

                        ' Both are running sums, so the exempt part is added rather than assigned.
                        .Item("EX10").Total += .Item("10C").Exento
                        .Item("EXEN").Total += .Item("10C").Exento

                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_10A_HorasDobles for concept 12: a captured Cap1 replaces Total, the amount
    ''' goes into PGR1, and all of it is taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("12").Capturado Then
                    .Item("12").Total = .Item("12").Cap1
                End If
                .Item("PGR1").Total += .Item("12").Total
                .Item("12").Exento = 0
                .Item("12").Gravado = .Item("12").Total - .Item("12").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_12_COMPENSACION_SALARIO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Works only for the five listed company keys. For any other key, Total is set to 0 and Exento
    ''' and Gravado are left unchanged. A nonzero captured Cap1 is taken as the amount. Otherwise
    ''' the amount is computed from the gdtDATOsEXTRAS flag and counted days, except that a captured
    ''' zero Cap1 without Cap3 = 1 forces 0. The result is fully taxable and is not added to PGR1
    ''' here.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim dse_Vacaciones As Double = 0
        Dim dse_vacaciones_AUS As Double = 0
        Dim dse_Dias As Double
        Dim dse_Sueldo As Double
        Dim topePremioSectorEjecutivo As Double
        Dim TopeDiasEjecutivo As Boolean = False

        Try
            With mCONCEPTOS
                ' Starts as the base unit and is later turned into the period cap.
                topePremioSectorEjecutivo = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                dse_Sueldo = 0
                ' Resets Total before any branch, so an early exit leaves it at 0.
                .Item("13").Total = dse_Sueldo

                If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or mTRABAJADOR.ClaveCompania.Trim = "005" Then

                    If (mCONCEPTOS("13").Capturado) Then
                        If (mCONCEPTOS("13").Cap1 <> 0) Then
                            mCONCEPTOS("13").Total = mCONCEPTOS("13").Cap1
                            dse_Sueldo = mCONCEPTOS("13").Total
                        Else
                            ' Cap3 = 1 on a captured zero amount asks for the computed amount
                            ' instead of zero.
                            If (mCONCEPTOS("13").Cap3 = 1) Then
                                TopeDiasEjecutivo = True
                            Else
                                dse_Sueldo = 0
                                mCONCEPTOS("13").Total = dse_Sueldo
                            End If
                        End If
                    Else
                        ' When the concept is not captured, the computed amount is always
                        ' attempted.
                        TopeDiasEjecutivo = True
                    End If
                    If (TopeDiasEjecutivo) Then

                        ' Single quotes in the key are doubled so the DataTable.Select filter
                        ' stays a valid string literal.
                        Dim drs As DataRow() = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim lfPremioSector As Boolean = False

                        If drs.Length > 0 Then
                            ' Only the first matching row is read. A DBNull value or no row leaves
                            ' the flag False, so no amount is computed.
                            lfPremioSector = IIf(Not IsDBNull(drs(0)("COMP_EJECUTIVA")), drs(0)("COMP_EJECUTIVA"), False)
                        End If

                        If lfPremioSector Then
                            ' InStr finds the key text anywhere in the parameter string, with no
                            ' delimiters added. Exiting here skips the Exento and Gravado
                            ' assignments below and leaves Total at 0.
                            If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                Exit Function
                            End If
                            dse_Dias = (.Item("DVIG").Total + .Item("DVAC").Total) + .Item("SEPD").Total
                            dse_Vacaciones = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total
                            dse_vacaciones_AUS = mCONCEPTOS("DAUS").Total
                            ' Counted days are DVIG plus DVAC, DIASC and DPEND, minus DAUS, plus
                            ' DIASO, replacing the value from the line above. Negative results are
                            ' clamped to 0.
                            dse_Dias = (.Item("DVIG").Total + dse_Vacaciones) - dse_vacaciones_AUS
                            dse_Dias += .Item("DIASO").Total
                            If dse_Dias <= 0 Then
                                dse_Dias = 0
                            End If
                            ' The cap simplifies to base × 1.3 × days. Example: base 100 and 15
                            ' days give 1950.
                            topePremioSectorEjecutivo = topePremioSectorEjecutivo * 10 * 30 * 0.13 / 30 * dse_Dias

                            ' Pays 13% of the daily wage per counted day, capped. SueldoDiario 500
                            ' over 15 days gives 975, under 1950, while 2000 gives 3900, which is
                            ' cut to 1950. The cap therefore applies whenever the wage exceeds ten
                            ' base units.
                            dse_Sueldo = mTRABAJADOR.SueldoDiario * 0.13 * dse_Dias
                            If dse_Sueldo > topePremioSectorEjecutivo Then
                                dse_Sueldo = topePremioSectorEjecutivo
                            End If
                            mCONCEPTOS("13").Cap2 = dse_Sueldo
                            mCONCEPTOS("13").Total = dse_Sueldo
                        End If
                    End If

                    ' Gravado takes dse_Sueldo, which equals Total in every branch that reaches
                    ' here.
                    .Item("13").Exento = 0
                    .Item("13").Gravado = dse_Sueldo
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_10A_HorasDobles for concept 13A.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("13A").Capturado Then

                    .Item("13A").Total = .Item("13A").Cap1
                End If
                .Item("PGR1").Total += .Item("13A").Total
                .Item("13A").Exento = 0
                .Item("13A").Gravado = .Item("13A").Total - .Item("13A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_13A_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the other fixed-amount concepts, a nonzero Cap1 replaces Total whether or not the
    ''' concept is captured. With Cap1 zero, the existing Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("14").Cap1 <> 0 Then
                    .Item("14").Total = .Item("14").Cap1
                End If
                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 counts double shifts at twice the daily wage: 2 × (400 × 2) = 1600. Both branches give
    ''' the same result, including 0 when Cap1 is zero. Cap2 is then added as an extra amount, and
    ''' the total goes to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
            End With
        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 days times the daily wage becomes the amount, or Cap2 if Cap1 is zero.
    ''' When not captured, the existing Total is kept. The whole amount is exempt and is added to no
    ''' running total here.
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16").Capturado Then
                    If .Item("16").Cap1 <> 0 Then
                        .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        .Item("16").Total = .Item("16").Cap2
                    End If
                End If

                .Item("16").Exento = .Item("16").Total
                .Item("16").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 replaces Total, and Cap2 is always added on top. When the concept is not
    ''' captured, Cap2 is added to the Total already held. The amount goes into PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_16A_COMPENSACION_GRATIFICACION_ for concept 16B.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("16B").Capturado Then
                    .Item("16B").Total = .Item("16B").Cap1
                End If
                .Item("16B").Total += .Item("16B").Cap2
                .Item("PGR1").Total += .Item("16B").Total
                .Item("16B").Exento = 0
                .Item("16B").Gravado = .Item("16B").Total - .Item("16B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_16B_COMPENSACION_TEMPORAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_16A_COMPENSACION_GRATIFICACION_ for concept 17B.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("17B").Capturado Then
                    .Item("17B").Total = .Item("17B").Cap1
                End If
                .Item("17B").Total += .Item("17B").Cap2
                .Item("PGR1").Total += .Item("17B").Total
                .Item("17B").Exento = 0
                .Item("17B").Gravado = .Item("17B").Total - .Item("17B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17B_FESTIVO_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is always recomputed as Cap1 days at double wage plus Cap2, regardless of Capturado.
    ''' Half of it is exempt, capped at five base units when Cap1 is below 2 and at ten otherwise.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim UMADia As Double
                UMADia = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("17").Total = (.Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("17").Cap2
                .Item("PGR1").Total += .Item("17").Total
                .Item("17").Exento = 0

                ' Example with base 100 and SueldoDiario 300: Cap1 1 gives 600, whose half of 300
                ' is under the 500 cap, so 300 is exempt. Cap1 3 gives 1800, whose half of 900 is
                ' under the 1000 cap. A fractional Cap1 such as 1.5 still uses the five-unit cap.
                If .Item("17").Cap1 < 2 Then
                    If (.Item("17").Total / 2) > (UMADia * 5) Then
                        .Item("17").Exento = UMADia * 5
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                Else
                    If (.Item("17").Total / 2) > (UMADia * 10) Then
                        .Item("17").Exento = UMADia * 10
                    Else
                        .Item("17").Exento = .Item("17").Total / 2
                    End If
                End If

                ' EX17 is assigned, not accumulated, so it holds only this concept's exempt part.
                .Item("EX17").Total = .Item("17").Exento
                .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as p_17_FESTIVOTRABAJADO_ for concept 18, with the exempt part stored in
    ''' EX18.
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim UMADia As Double
                UMADia = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                .Item("18").Total = (.Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2) + .Item("18").Cap2
                .Item("PGR1").Total += .Item("18").Total
                .Item("18").Exento = 0

                If .Item("18").Cap1 < 2 Then
                    If (.Item("18").Total / 2) > (UMADia * 5) Then
                        .Item("18").Exento = UMADia * 5
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                Else
                    If (.Item("18").Total / 2) > (UMADia * 10) Then
                        .Item("18").Exento = UMADia * 10
                    Else
                        .Item("18").Exento = .Item("18").Total / 2
                    End If
                End If

                .Item("EX18").Total = .Item("18").Exento
                .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A nonzero Cap2 counts Sundays paid without any exclusion checks. Otherwise Cap1 is the
    ''' count, and the employee is first screened against exclusion lists and rest days. Each Sunday
    ''' is exempt up to one base unit, chosen by the Exento_UMA flag rather than AplicaUma text.
    ''' With both Cap1 and Cap2 at zero, nothing is written.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
               ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("19").Cap1 <> 0) Or (.Item("19").Cap2 <> 0) Or .Item("19").Capturado Then
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: Cap2 2, SueldoDiario 400 and PrimaDominical 0.25 give 200. With
                        ' base 100 the exempt limit is 200, and 200 is not greater, so all of it
                        ' is exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim UMADia As Double
                        UMADia = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If .Item("19").Total > (UMADia * .Item("19").Cap2) Then
                            .Item("EX19").Total = UMADia * .Item("19").Cap2
                            .Item("19").Exento = UMADia * .Item("19").Cap2
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' The key is wrapped in commas before searching, so only list entries with
                        ' commas on both sides can match. A match clears Capturado and exits,
                        ' leaving Total, Exento, Gravado and EX19 unchanged.
                        If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If
                        ' Employees whose first or second rest day is the text DOMINGO are
                        ' excluded the same way.
                        If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        Dim UMADia As Double
                        UMADia = IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' One base unit per Sunday is exempt: 3 Sundays, SueldoDiario 1000 and
                        ' PrimaDominical 0.25 give 750, above 300, so 300 is exempt and 450
                        ' taxable.
                        If .Item("19").Total > (UMADia * .Item("19").Cap1) Then
                            .Item("EX19").Total = UMADia * .Item("19").Cap1
                            .Item("19").Exento = UMADia * .Item("19").Cap1
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function

End Class
