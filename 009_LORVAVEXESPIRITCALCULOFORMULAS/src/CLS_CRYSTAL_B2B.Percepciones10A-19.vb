' Computes the payroll concepts keyed "10A" through "19" for one worker, writing Total, Exento and
' Gravado onto items of the mCONCEPTOS collection. Each p_ method reads the concept's captured
' inputs (Capturado, Cap1, Cap2, Cap3) and the worker's SueldoDiario, then adds the amount into
' shared accumulator items such as "PGR1", "EX10" or "EXEN", or writes it to items such as "EX17",
' "EX18" and "EX19". Because the PGR1, EX10 and EXEN accumulators use +=, calling a method twice
' without resetting them counts the amount twice. p_10C reads the Exento already stored on "10",
' "17" and "18", so its result depends on whether those were computed first. Exempt caps come from
' gPARAMS02, choosing UMA_Diario or SalarioMinimoDf per concept, and every method catches its own
' errors and shows them in a MessageBox.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.NEGOCIO

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_B2B : Implements I_FORMULARIO

    ''' <summary>
    ''' Calculo de monto, exento y gravado de descanso trabajado
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                           ByVal Dias As Double,
                           ByVal MontoAnterior As Double,
                           ByVal nExentos As Double,
                           ByVal AcumEx As Double,
                            ByVal ExentoUMA As Boolean) As Double()
        ' All slots start at zero, so when Dias is zero or negative the caller receives an array
        ' of zeros.
        Dim Desc(4) As Double      ' 0=> Base Pago / 1= Exento / 2= Gravado / 3= Exento Acumulado

        ' On an exception the message is shown and the function returns Nothing, because the
        ' result is only assigned after the calculation succeeds.
        Try


            With mTRABAJADOR
                If Dias > 0 Then
                    ' ExentoUMA selects which daily value sets the exempt cap.
                    Dim Valor_dia As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' The cap is five daily values per exempt day, e.g. Valor_dia 100 and nExentos
                    ' 2 give 1000.
                    Dim Monto_Diario_Exento As Double = Valor_dia * 5 * nExentos
                    ' Rest days worked pay double, e.g. SueldoDiario 300 and Dias 2 give 1200.
                    Desc(0) = .SueldoDiario * 2 * Dias      ' Monto total por desc trabajado
                    ' Always compared against SalarioMinimoDf, even when ExentoUMA picked
                    ' UMA_Diario for the cap; at or below it the whole amount is exempt and
                    ' Desc(2) stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Desc(1) = Desc(0)                          ' Exento
                        Desc(3) = Desc(0)          ' Total Exento
                    Else
                        ' Above minimum wage, half the amount is exempt up to the cap: 1200 gives
                        ' 600 exempt and 600 taxed under a 1000 cap, while SueldoDiario 600 gives
                        ' 2400, half 1200 exceeds 1000, so 1000 is exempt and 1400 taxed.
                        If (Desc(0) / 2) <= Monto_Diario_Exento Then
                            Desc(1) = (Desc(0) / 2)                  ' Exento
                            Desc(2) = (Desc(0) / 2)                  ' Gravado
                            Desc(3) = (Desc(0) / 2)     ' Calculo de Exento
                        Else
                            Desc(1) = Monto_Diario_Exento
                            Desc(2) = Desc(0) - Monto_Diario_Exento
                            Desc(3) = Monto_Diario_Exento
                        End If

                    End If


                    ' Limits the exemption by what the caller has already exempted (AcumEx): with
                    ' AcumEx 700, Desc(3) 600 and cap 1000, the sum 1300 exceeds the cap, so
                    ' Desc(1) becomes 300 and the running total is pinned at 1000.
                    If AcumEx + Desc(3) > Monto_Diario_Exento Then
                        Desc(1) = Monto_Diario_Exento - AcumEx
                        ' When AcumEx alone already exceeds the cap the difference is negative, so
                        ' it is clamped to zero exemption.
                        If Desc(1) < 0 Then Desc(1) = 0
                        Desc(3) = Monto_Diario_Exento
                    Else
                        ' Under the cap, Desc(3) returns the new running exempt total for the
                        ' caller to pass back as AcumEx.
                        Desc(3) = AcumEx + Desc(3)
                    End If
                End If


            End With

            SUB_DESCANSO_ = Desc

        Catch EX As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Calculo de monto, exento y gravado de festivo trabajado
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                           ByVal Dias As Double,
                           ByVal MontoAnterior As Double,
                           ByVal nExentos As Double,
                           ByVal AcumEx As Double,
                            ByVal ExentoUMA As Boolean) As Double()
       ' Same layout as in SUB_DESCANSO_: 0 base pay, 1 exempt, 2 taxed, 3 accumulated exempt.
       Dim Desc(4) As Double      ' 0=> Base Pago / 1= Exento / 2= Gravado / 3= Exento Acumulado

        Try

            With mTRABAJADOR
                If Dias > 0 Then

                    Dim Valor_dia As Double = IIf(ExentoUMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' se redondea a entero hacia arriba porque no puede aver un festivo con decimales
                    nExentos = IIf((Dias - Convert.ToDouble(Decimal.Truncate(Dias))) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    ' nExentos as passed in is replaced just above by Dias rounded up, e.g. Dias
                    ' 1.5 becomes 2, so the cap here is Valor_dia times 10.
                    Dim Monto_Diario_Exento As Double = Valor_dia * 5 * nExentos
                    ' The rest of the calculation, including the AcumEx limit below, matches
                    ' SUB_DESCANSO_ step for step.
                    Desc(0) = .SueldoDiario * 2 * Dias      ' Monto total por desc trabajado
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        Desc(1) = Desc(0)                          ' Exento
                        Desc(3) = Desc(0)          ' Total Exento
                    Else
                        If (Desc(0) / 2) <= Monto_Diario_Exento Then
                            Desc(1) = (Desc(0) / 2)                  ' Exento
                            Desc(2) = (Desc(0) / 2)                  ' Gravado
                            Desc(3) = (Desc(0) / 2)     ' Calculo de Exento
                        Else
                            Desc(1) = Monto_Diario_Exento
                            Desc(2) = Desc(0) - Monto_Diario_Exento
                            Desc(3) = Monto_Diario_Exento
                        End If

                    End If


                    ' Clamp against the amount already exempted, as in SUB_DESCANSO_; a negative
                    ' remainder becomes zero.
                    If AcumEx + Desc(3) > Monto_Diario_Exento Then
                        Desc(1) = Monto_Diario_Exento - AcumEx
                        If Desc(1) < 0 Then Desc(1) = 0
                        Desc(3) = Monto_Diario_Exento
                    Else
                        Desc(3) = AcumEx + Desc(3)
                    End If

                End If
            End With

            SUB_FESTIVO_ = Desc

        Catch EX As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & EX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Flat captured amount that is fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      mSALDOS As CLS_SALDOS_COLLECTION,
                                      mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' When not captured, Total keeps whatever value it already held and that value is
                ' still added to PGR1.
                If .Item("10A").Capturado Then
                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' Runs before Exento is zeroed; the amount added to the accumulator is the gross
                ' Total.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable, so a derived formula class can replace this calculation; it takes the
    ''' extra-time collection but computes from the captured count in Cap1.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                                          mPERIODO As CLS_PERIODO,
                                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                          mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        Dim dblUMA As Double
        Dim UMA_3dobles As Double

        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("10C").Capturado Then

                        ' Captured count times a seventh of the daily salary, doubled: Cap1 3 and
                        ' SueldoDiario 700 give 3 * 100 * 2 = 600.
                        mCONCEPTOS.Item("10C").Total = mCONCEPTOS.Item("10C").Cap1 * (.SueldoDiario / 7) * 2
                        mCONCEPTOS.Item("10C").Exento = 0
                        mCONCEPTOS.Item("10C").Gravado = 0

                        ' Only the exact string "SI" selects UMA_Diario; any other value uses
                        ' SalarioMinimoDf.
                        dblUMA = IIf(mCONCEPTOS.Item("10C").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Exempt cap of five daily values, e.g. dblUMA 100 gives 500.
                        UMA_3dobles = dblUMA * 5

                        ' A zero Total skips the split and adds nothing to EX10 or EXEN.
                        If mCONCEPTOS.Item("10C").Total <> 0 Then

                            ' se valida si entra en el exento
                            If .SueldoDiario <= dblUMA Then
                                ' Unlike SUB_DESCANSO_, the low-salary test here compares
                                ' SueldoDiario to dblUMA, the same value used for the cap.
                                mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total
                                mCONCEPTOS.Item("10C").Gravado = 0
                            Else

                                '// Dependiendo de las horas dobles se realiza el calculo
                                If mCONCEPTOS.Item("10C").Total / 2 <= UMA_3dobles Then
                                    ' Half exempt while it fits the cap: Total 600 gives 300
                                    ' exempt and 300 taxed under a 500 cap.
                                    mCONCEPTOS.Item("10C").Exento = mCONCEPTOS.Item("10C").Total / 2
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total / 2
                                Else '' aqui se validación cuando el calculo de las dos horas por dia ya rebasan el criterio
                                    ' Above the cap the exempt part is fixed at the cap and the
                                    ' rest is taxed, e.g. Total 1400 gives 500 and 900.
                                    mCONCEPTOS.Item("10C").Exento = UMA_3dobles
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - UMA_3dobles
                                End If

                                ' si lo ya exento rebaza el limite exento se hace una validación
                                Dim TotalExento As Double = mCONCEPTOS.Item("10").Exento + mCONCEPTOS.Item("17").Exento + mCONCEPTOS.Item("18").Exento
                                ' Exemptions already stored on concepts 10, 17 and 18 count
                                ' against the same cap; with a cap of 500 and 600 already exempt,
                                ' 500 - 600 is negative, clamped to 0, and the whole Total becomes
                                ' taxable.
                                If TotalExento > UMA_3dobles Then
                                    mCONCEPTOS.Item("10C").Exento = UMA_3dobles - TotalExento
                                    If mCONCEPTOS.Item("10C").Exento < 0 Then mCONCEPTOS.Item("10C").Exento = 0
                                    mCONCEPTOS.Item("10C").Gravado = mCONCEPTOS.Item("10C").Total - mCONCEPTOS.Item("10C").Exento
                                End If

                            End If

                            ' Only the exempt part flows into EX10 and EXEN; this method adds
                            ' nothing to PGR1.
                            mCONCEPTOS.Item("EX10").Total += mCONCEPTOS.Item("10C").Exento
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("10C").Exento
                        End If ' fin_vslidacion_de_captura

                    End If
                End With
            End With

        Catch EX As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Flat captured amount that is fully taxable and added to PGR1, following the same pattern as
    ''' p_10A.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes the concept only for five listed company keys, taking a captured amount or deriving
    ''' a proportional one from day counts and a per-worker flag in gdtDATOsEXTRAS.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc,
                                                mPERIODO As CLS_PERIODO,
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                mSALDOS As CLS_SALDOS_COLLECTION,
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim UMA_Vigor As Double


                        ' Only the exact string "SI" selects UMA_Diario for the proportional cap.
                        UMA_Vigor = IIf(.Item("13").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim dblProporcional As Double
                        Dim ComEjeProporcional As Double
                        Dim ComEjeFinal As Double
                        Dim DescuentosPeriodo As Double
                        Dim LimiteFondoEje As Double = 0
                        Dim bnnoprocrpocional As Boolean = False
                        Dim DiasPeriodo As Double = mPERIODO.Dias

                        ComEjeFinal = 0
                        ' Total is reset first, so workers outside the listed companies, or those
                        ' leaving early below, end with Total 0 and with Exento and Gravado
                        ' unchanged.
                        .Item("13").Total = ComEjeFinal
                        If (mTRABAJADOR.ClaveCompania.Trim = "001") Or (mTRABAJADOR.ClaveCompania.Trim = "002") Or (mTRABAJADOR.ClaveCompania.Trim = "003") Or (mTRABAJADOR.ClaveCompania.Trim = "004") Or (mTRABAJADOR.ClaveCompania.Trim = "005") Then

                            ' A nonzero Cap1 is paid as entered; Cap1 zero with Cap3 equal to 1,
                            ' or no capture at all, triggers the proportional calculation; any
                            ' other capture pays zero.
                            If mCONCEPTOS.Item("13").Capturado = True Then

                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    ComEjeFinal = mCONCEPTOS.Item("13").Total
                                Else
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        bnnoprocrpocional = True
                                    Else
                                        ComEjeFinal = 0
                                        mCONCEPTOS.Item("13").Total = ComEjeFinal
                                    End If
                                End If
                            Else
                                bnnoprocrpocional = True
                            End If

                            If bnnoprocrpocional = True Then

                                Dim RowIndex() As DataRow
                                ' Apostrophes in the worker key are doubled so the DataTable
                                ' filter expression stays valid.
                                RowIndex = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")

                                Dim BMuestraCE As Boolean = False

                                If RowIndex.Length > 0 Then
                                    ' Only the first matching row is read, and a DBNull flag
                                    ' counts as False, so workers without a row or flag get no
                                    ' proportional amount.
                                    BMuestraCE = IIf(Not IsDBNull(RowIndex(0).Item("COMP_EJECUTIVA")), RowIndex(0).Item("COMP_EJECUTIVA"), False)
                                End If

                                If BMuestraCE = True Then


                                    ' InStr matches the key anywhere inside the parameter string
                                    ' with no delimiters; a match leaves the function with Total
                                    ' still 0 and Exento and Gravado not set.
                                    If InStr(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                        Exit Function
                                    End If
                                    If InStr(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                        Exit Function
                                    End If

                                    ComEjeProporcional = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                                    ' The proportional day count becomes DVIG + DVAC + DIASC +
                                    ' DPEND + DIASO - DAUS, read from day-count concepts that must
                                    ' already hold this period's values.
                                    LimiteFondoEje = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                                    DescuentosPeriodo = mCONCEPTOS.Item("DAUS").Total
                                    ComEjeProporcional = mCONCEPTOS.Item("DVIG").Total + LimiteFondoEje - DescuentosPeriodo
                                    ComEjeProporcional += mCONCEPTOS.Item("DIASO").Total


                                    ' Absences larger than the credited days give a negative
                                    ' count, clamped to zero so the amount is 0.
                                    If ComEjeProporcional <= 0 Then ComEjeProporcional = 0

                                    ' Simplifies to UMA_Vigor * 1.3 * days, e.g. UMA_Vigor 100 and
                                    ' 15 days cap the amount at 1950.
                                    dblProporcional = UMA_Vigor * 10 * 30 * 0.13 / 30 * ComEjeProporcional

                                    ' 13 percent of daily salary per day, capped above:
                                    ' SueldoDiario 1200 for 15 days gives 2340, reduced to 1950.
                                    ComEjeFinal = mTRABAJADOR.SueldoDiario * 0.13 * ComEjeProporcional
                                    If ComEjeFinal > dblProporcional Then
                                        ComEjeFinal = dblProporcional
                                    End If
                                    ' Cap2 keeps the computed amount alongside Total.
                                    mCONCEPTOS.Item("13").Cap2 = ComEjeFinal
                                    mCONCEPTOS.Item("13").Total = ComEjeFinal
                                End If
                            End If
                            ' Whatever amount was reached is fully taxable; Exento is always 0
                            ' here.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = ComEjeFinal
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Flat captured amount, fully taxable and added to PGR1, as in p_10A.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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

    Public Function p_14_COMPENSACION_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Keyed on a nonzero Cap1 rather than Capturado; with Cap1 zero the prior Total is
                ' kept and still added to PGR1.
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

    Public Function p_15_TURNOS_DOBLES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Both branches give Cap1 shifts at double daily salary, and a zero Cap1 yields 0
                ' either way: Cap1 2 and SueldoDiario 300 give 1200.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If

                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If

                ' Cap2 is a direct amount added on top of the computed shifts before the total
                ' reaches PGR1.
                .Item("15").Total += .Item("15").Cap2
                .Item("PGR1").Total += .Item("15").Total
                .Item("15").Exento = 0

                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_16_DEVOLUCION_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Cap1 counts days paid at the daily salary; otherwise Cap2 is the amount.
                    ' When not captured the prior Total is kept.
                    If .Item("16").Capturado Then
                        If .Item("16").Cap1 <> 0 Then '  Otros  Qnas
                            .Item("16").Total = .Item("16").Cap1 * mTRABAJADOR.SueldoDiario
                        Else
                            .Item("16").Total = .Item("16").Cap2
                        End If
                    End If
                    ' The whole amount is exempt and, unlike its neighbours, it is not added to
                    ' PGR1.
                    .Item("16").Exento = .Item("16").Total
                    .Item("16").Gravado = 0

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        End Try

    End Function

    Public Function p_16A_COMPENSACION_GRATIFICACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' When not captured, Total keeps its prior value and Cap2 is still added to it.
                If .Item("16A").Capturado Then
                    .Item("16A").Total = .Item("16A").Cap1
                End If

                ' Cap2 is added after Cap1 replaced Total, so a captured entry pays Cap1 + Cap2.
                .Item("16A").Total += .Item("16A").Cap2
                .Item("PGR1").Total += .Item("16A").Total
                .Item("16A").Exento = 0
                .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_GRATIFICACION_ : " & ex.Message)
        End Try

    End Function

    Public Function p_16B_COMPENSACION_TEMPORAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Same pattern as 16A: Cap1 replaces Total only when captured, then Cap2 is added
                ' to whatever Total holds.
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

    Public Function p_17B_FESTIVO_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' Same pattern as 16A; the whole result is taxable and added to PGR1.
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

    Public Function p_17_FESTIVOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' se calcula el exento del 17
                    Dim dblUMA As Double
                    ' Only the exact string "SI" selects UMA_Diario for the exempt caps.
                    dblUMA = IIf(.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    ' Computed on every call regardless of Capturado: days at double salary plus
                    ' the direct amount in Cap2.
                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2
                    .Item("PGR1").Total += .Item("17").Total
                    .Item("17").Exento = 0

                    ' Fewer than two days caps the exempt half at five daily values, two or more
                    ' at ten: dblUMA 100, Cap1 1 and SueldoDiario 700 give Total 1400, half 700,
                    ' exempt 500 and taxed 900.
                    If .Item("17").Cap1 < 2 Then
                        If .Item("17").Total / 2 > dblUMA * 5 Then
                            .Item("17").Exento = dblUMA * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    Else
                        If .Item("17").Total / 2 > dblUMA * 10 Then
                            .Item("17").Exento = dblUMA * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If
                    End If

                    ' EX17 is assigned rather than accumulated, and p_10C later reads this
                    ' concept's Exento.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_18_DESCANSOTRABAJADO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mTRABAJADOR
                With mCONCEPTOS

                    ' se calcula el exento del 18
                    Dim dblUMA As Double
                    ' Same rule as concept 17: only "SI" selects UMA_Diario.
                    dblUMA = IIf(.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                    ' Always recomputed from Cap1 days at double salary plus Cap2, whether or not
                    ' the concept was captured.
                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2
                    .Item("PGR1").Total += .Item("18").Total
                    .Item("18").Exento = 0

                    ' Same caps as concept 17: Cap1 2 and SueldoDiario 700 give Total 2800, half
                    ' 1400, exempt limited to 1000 when dblUMA is 100.
                    If .Item("18").Cap1 < 2 Then
                        If .Item("18").Total / 2 > dblUMA * 5 Then
                            .Item("18").Exento = dblUMA * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    Else
                        If .Item("18").Total / 2 > dblUMA * 10 Then
                            .Item("18").Exento = dblUMA * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If
                    End If

                    ' EX18 is overwritten, not accumulated; p_10C reads this concept's Exento as
                    ' part of its shared cap.
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        End Try

    End Function

    Public Function p_19_PRIMA_DOMINICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Returns with nothing changed only when both inputs are zero and the concept
                    ' is not captured.
                    If (.Item("19").Cap1 = 0) Then
                        If (.Item("19").Cap2 = 0) Then
                            If (.Item("19").Capturado = False) Then
                                Exit Function
                            End If
                        End If
                    End If

                    Dim MontoExentoDiario As Double
                    ' A nonzero Cap2 takes priority over Cap1 and skips the exclusion checks
                    ' below.
                    If (.Item("19").Cap2 <> 0) Then
                        ' If PrimaDominical were 0.25, Cap2 3 and SueldoDiario 800 would give 600.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        MontoExentoDiario = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' The cap is one daily value per Sunday: 100 * 3 = 300, so 600 splits into
                        ' 300 exempt and 300 taxed; a Total at or below the cap is fully exempt.
                        If .Item("19").Total > (MontoExentoDiario * .Item("19").Cap2) Then
                            .Item("EX19").Total = (MontoExentoDiario * .Item("19").Cap2)
                            .Item("19").Exento = (MontoExentoDiario * .Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ElseIf (.Item("19").Cap1 <> 0) Then
                        ' The key is wrapped in commas, so it matches only when the parameter
                        ' string holds it between commas; a match clears Capturado and leaves
                        ' Total, Exento and Gravado as they were.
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
                        ' Workers whose rest day is Sunday get no premium through Cap1; the
                        ' comparison is exact and case-sensitive against "DOMINGO".
                        If (mTRABAJADOR.Descanso1.Trim = "DOMINGO") Or (mTRABAJADOR.Descanso2.Trim = "DOMINGO") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula and exempt split as the Cap2 branch, using Cap1 as the
                        ' count of Sundays.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical
                        MontoExentoDiario = IIf(.Item("19").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Item("19").Total > (MontoExentoDiario * .Item("19").Cap1) Then
                            .Item("EX19").Total = (MontoExentoDiario * .Item("19").Cap1)
                            .Item("19").Exento = (MontoExentoDiario * .Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If

                End With
            End With

        Catch EX As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & EX.Message)
        End Try
    End Function

End Class
