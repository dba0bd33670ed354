' Computes one worker's amounts for one period for a series of concepts keyed by codes such as
' "10A" through "19". Each method writes Total, Exento and Gravado into entries of the shared
' concept collection. Many methods take a captured amount (Cap1, often plus Cap2) as Total, add it
' to the running "PGR1" total, and split it into exempt and taxable parts. Where there is an
' exempt part, it is capped by a daily reference chosen per concept between gPARAMS02.UMA_Diario
' and gPARAMS02.SalarioMinimoDf, and some methods also record it in "EX10", "EX17", "EX18", "EX19"
' or "EXEN". Because "10C" reads the Exento already stored on "10", "17" and "18", and several
' methods use += on shared totals, results depend on call order and on those totals being reset
' between runs. Each method catches its exceptions and shows them in a message box instead of
' propagating them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODuloFechas
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MODduracion


Partial Public Class CLS_CRYSTAL_DRANORO_027
    Implements I_FORMULARIO


    ''' <summary>
    ''' Returns a five-slot array, indices 0 to 4, that is all zeros when Dias is not positive. Slot
    ''' 0 is the full amount, twice the daily wage times Dias. Slot 1 is the exempt part for this
    ''' call, slot 2 the taxable part, and slot 3 the running exempt total including AcumEx. The
    ''' exempt cap is the reference value × 5 × nExentos. Example: wage 300, Dias 2, reference 100,
    ''' nExentos 1 gives slot 0 = 1200; half (600) exceeds the cap (500), so slot 1 = 500, slot 2 =
    ''' 700, slot 3 = 500.
    ''' </summary>
    Private Function SUB_DESCANSO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
      ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()


        Dim Importe(4) As Double

        Try

            With mTRABAJADOR

                If Dias > 0 Then
                    ' nExentos comes from the caller unchanged here, so the cap scales with
                    ' whatever count of exempt units the caller passes. IIf evaluates both
                    ' parameters before choosing one.
                    Dim ValorDiaEx As Double = CDbl(IIf(ExentoUMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 5 * nExentos
                    ' The doubled daily wage times the number of days is the gross amount every
                    ' branch below splits.
                    Importe(0) = (.SueldoDiario * 2) * Dias
                    ' The low-wage test always compares against SalarioMinimoDf, even when
                    ' ExentoUMA selects UMA_Diario for the cap. Below it the whole amount is
                    ' exempt and slot 2 stays zero.
                    If .SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        Importe(1) = Importe(0)
                        Importe(3) = Importe(0)

                    ElseIf (Importe(0) / 2) <= ValorDiaEx Then
                        ' Only half of the gross amount can be exempt; it fits under the cap, so
                        ' the two halves become exempt and taxable.
                        Importe(1) = Importe(0) / 2
                        Importe(2) = Importe(0) / 2
                        Importe(3) = Importe(0) / 2

                    Else
                        ' Half the gross exceeds the cap, so exactly the cap is exempt and
                        ' everything above it is taxable.
                        Importe(1) = ValorDiaEx
                        Importe(2) = Importe(0) - ValorDiaEx
                        Importe(3) = ValorDiaEx

                    End If

                    ' Applies the cap across earlier exempt amounts too. Example: AcumEx 200 plus
                    ' slot 3 of 500 exceeds 500, so slot 1 drops to 300 and slot 3 is pinned at
                    ' the cap of 500.
                    If (AcumEx + Importe(3)) > ValorDiaEx Then
                        Importe(1) = (ValorDiaEx - AcumEx)

                        ' When AcumEx alone is already over the cap, the difference is negative,
                        ' so it is floored at zero.
                        If Importe(1) < 0 Then Importe(1) = 0
                        Importe(3) = ValorDiaEx

                    Else
                        ' Under the cap, slot 3 carries the new running exempt total forward for
                        ' the caller's next accumulation.
                        Importe(3) = AcumEx + Importe(3)
                    End If

                End If


            End With
            Return Importe
        Catch ex As Exception
            MessageBox.Show("SUB_DESCANSO_ : " & ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Uses the same split and accumulation as SUB_DESCANSO_, except that the nExentos argument is
    ''' ignored and recomputed from Dias rounded up.
    ''' </summary>
    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
  ByVal Dias As Double, ByVal MontoAnterior As Double, ByVal nExentos As Double, ByVal AcumEx As Double, ByVal ExentoUMA As Boolean) As Double()


        Dim Importe(4) As Double

        Try

            With mTRABAJADOR

                If Dias > 0 Then

                    Dim ValorDia As Double = IIf(ExentoUMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario,
                                                  MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    ' Any fractional day counts as a whole exempt unit. Dias 2.5 gives 3 and Dias
                    ' 2 gives 2, so the cap for 2.5 days with reference 100 is 100 × 5 × 3 = 1500.
                    nExentos = IIf((Dias - Decimal.Truncate(Dias)) > 0, Decimal.Truncate(Dias) + 1, Decimal.Truncate(Dias))
                    Dim ValorDiaEx As Double = ValorDia * 5 * nExentos

                    Importe(0) = (.SueldoDiario * 2) * Dias
                    If .SueldoDiario <= MOD_GLOBAL.gPARAMS02.SalarioMinimoDf Then
                        Importe(1) = Importe(0)
                        Importe(3) = Importe(0)

                    ElseIf (Importe(0) / 2) <= ValorDiaEx Then
                        Importe(1) = Importe(0) / 2
                        Importe(2) = Importe(0) / 2
                        Importe(3) = Importe(0) / 2

                    Else
                        Importe(1) = ValorDiaEx
                        Importe(2) = Importe(0) - ValorDiaEx
                        Importe(3) = ValorDiaEx

                    End If

                    ' Same accumulated-cap step as in SUB_DESCANSO_, measured against the cap
                    ' derived from the rounded-up day count.
                    If (AcumEx + Importe(3)) > ValorDiaEx Then
                        Importe(1) = (ValorDiaEx - AcumEx)

                        If Importe(1) < 0 Then Importe(1) = 0
                        Importe(3) = ValorDiaEx

                    Else
                        Importe(3) = AcumEx + Importe(3)
                    End If

                End If


            End With
            Return Importe
        Catch ex As Exception
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' When the concept is captured, Cap1 becomes the Total. Otherwise Total keeps whatever value
    ''' it already held, and in both cases the amount is fully taxable.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            'Expresiones:
            With mCONCEPTOS

                If .Item("10A").Capturado Then

                    .Item("10A").Total = .Item("10A").Cap1
                End If

                ' Because this uses +=, a second call in the same run adds the amount to "PGR1"
                ' again.
                .Item("PGR1").Total += .Item("10A").Total
                .Item("10A").Exento = 0
                .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Prices captured hours at double the hourly rate, taken as a seventh of the daily wage.
    ''' Example: Cap1 7, wage 350 gives 7 × 50 × 2 = 700. Exento and Gravado are zeroed first, so an
    ''' uncaptured or zero Total leaves both at zero.
    ''' </summary>
    Public Overridable Function p_10C_HORAS_EXTRAS_FIJAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("10C").Capturado Then

                    .Item("10C").Total = .Item("10C").Cap1 * (mTRABAJADOR.SueldoDiario / 7) * 2
                    .Item("10C").Exento = 0
                    .Item("10C").Gravado = 0



                    ' AplicaUma is a text flag, and only the exact value "SI" selects UMA_Diario.
                    Dim ValorDiaEx As Double = IIf(.Item("10C").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    ' Five daily references form the exempt ceiling used in every comparison
                    ' below.
                    Dim ValorDiaER As Double = ValorDiaEx * 5


                    If .Item("10C").Total <> 0 Then

                        Dim ExentoAcumulado As Double

                        ' Unlike the private helpers, the low-wage test here compares against the
                        ' selected reference, so a switch to UMA_Diario also moves this threshold.
                        ' This branch skips the shared cap below.
                        If mTRABAJADOR.SueldoDiario <= ValorDiaEx Then
                            .Item("10C").Exento = .Item("10C").Total
                            .Item("10C").Gravado = 0

                        Else

                            ' With reference 100 the ceiling is 500. A Total of 700 splits
                            ' 350/350, while a Total of 1400 gives Exento 500 and Gravado 900.
                            If (.Item("10C").Total / 2) <= ValorDiaER Then

                                .Item("10C").Exento = .Item("10C").Total / 2
                                .Item("10C").Gravado = .Item("10C").Total / 2

                            Else

                                .Item("10C").Exento = ValorDiaER
                                .Item("10C").Gravado = .Item("10C").Total - ValorDiaER

                            End If

                            ' The ceiling is shared with the exempt amounts already stored on
                            ' "10", "17" and "18", so those concepts must be calculated before
                            ' this one. Example: 300 already exempt plus 350 exceeds 500, so
                            ' Exento becomes 200 and Gravado 500 out of 700.
                            ExentoAcumulado = .Item("10").Exento + .Item("17").Exento + .Item("18").Exento
                            If ExentoAcumulado + .Item("10C").Exento > ValorDiaER Then

                                .Item("10C").Exento = ValorDiaER - ExentoAcumulado
                                ' A prior exempt total above the ceiling would give a negative
                                ' value; it is floored at zero so Gravado never exceeds Total.
                                If .Item("10C").Exento < 0 Then .Item("10C").Exento = 0
                                .Item("10C").Gravado = .Item("10C").Total - .Item("10C").Exento

                            End If


                        End If

                        ' Both accumulators grow by +=, including in the low-wage branch, so they
                        ' must start from zero for each worker and period.
                        .Item("EX10").Total += .Item("10C").Exento

                        .Item("EXEN").Total += .Item("10C").Exento
                    End If

                End If

            End With


        Catch ex As Exception
            MessageBox.Show("p_10C_HORAS_EXTRAS_FIJAS_ : " & ex.Message)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as "10A": Cap1 replaces Total only when captured, the amount is added to
    ''' "PGR1", and it is fully taxable.
    ''' </summary>
    Public Function p_12_COMPENSACION_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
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
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Computes a fully taxable amount only for workers whose company key is one of the listed
    ''' codes. Total is reset to zero first, so other workers end at zero, with Exento and Gravado
    ''' untouched. A captured nonzero Cap1 is used as the amount as is. The amount is calculated
    ''' from days instead when the concept is not captured, or when Cap1 is zero and Cap3 is 1; any
    ''' other captured entry yields zero.
    ''' </summary>
    Public Function p_13_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim importePrima As Double
        Dim ValorDia As Double
        Dim DiasPagados As Double
        Dim diasTOT As Double
        Dim diasPAGAR As Double = 0
        Dim diasAUS As Double = 0
        Dim arePrimaVacacional As Boolean = False


        Try

            With mPERIODO

                With mTRABAJADOR

                    With mCONCEPTOS

                        ValorDia = IIf(.Item("13").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario,
                                       MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                        Dim nDiasPeriodo = mPERIODO.Dias

                        DiasPagados = 0
                        ' Zeroing Total here means every early exit below leaves the concept at
                        ' zero instead of a prior value.
                        .Item("13").Total = DiasPagados
                        If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "002" Or
                       mTRABAJADOR.ClaveCompania.Trim = "003" Or mTRABAJADOR.ClaveCompania.Trim = "004" Or
                       mTRABAJADOR.ClaveCompania.Trim = "005" Then

                            If mCONCEPTOS.Item("13").Capturado = True Then

                                If mCONCEPTOS.Item("13").Cap1 <> 0 Then

                                    mCONCEPTOS.Item("13").Total = mCONCEPTOS.Item("13").Cap1
                                    DiasPagados = mCONCEPTOS.Item("13").Total
                                Else
                                    If mCONCEPTOS.Item("13").Cap3 = 1 Then
                                        arePrimaVacacional = True
                                    Else
                                        DiasPagados = 0
                                        mCONCEPTOS.Item("13").Total = DiasPagados
                                    End If

                                End If


                            Else
                                arePrimaVacacional = True

                            End If

                            If arePrimaVacacional Then
                                ' Looks up the worker's extra-data rows with a DataTable filter.
                                ' Single quotes in the key are doubled so they stay inside the
                                ' quoted literal of the filter expression.
                                Dim aCriteriosFondo = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim().Replace("'", "''") & "'")
                                Dim bPagaFondo As Boolean = False
                                ' Only the first matching row is read, and a DBNull flag counts as
                                ' not paying.
                                If aCriteriosFondo.Length > 0 Then bPagaFondo = IIf(Not (IsDBNull(aCriteriosFondo(0)("COMP_EJECUTIVA"))), aCriteriosFondo(0)("COMP_EJECUTIVA"), False)


                                If bPagaFondo Then

                                    ' The worker is excluded when its department key appears
                                    ' anywhere in the parameter string. Leaving here skips the
                                    ' Exento and Gravado assignments at the end.
                                    If InStr(MOD_GLOBAL.gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then Exit Function
                                    If InStr(MOD_GLOBAL.gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then Exit Function

                                    diasTOT = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                                    ' These are the days to be paid in addition to the days from
                                    ' "DVIG".
                                    diasPAGAR = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total
                                    diasAUS = mCONCEPTOS.Item("DAUS").Total

                                    ' Days counted are "DVIG" + "DVAC" + "DIASC" + "DPEND" −
                                    ' "DAUS", then "DIASO" is added. Any negative result is
                                    ' floored at zero so the amount cannot go negative.
                                    diasTOT = mCONCEPTOS.Item("DVIG").Total + diasPAGAR - diasAUS

                                    diasTOT += mCONCEPTOS.Item("DIASO").Total

                                    If diasTOT <= 0 Then diasTOT = 0
                                    ' The factors reduce to reference × 1.3 per day. Example:
                                    ' reference 100 and 15 days give a ceiling of 1950.
                                    importePrima = ValorDia * 10 * 30 * 0.13 / 30 * diasTOT
                                    ' The wage-based amount is 13% of the daily wage per day,
                                    ' limited to the ceiling. Wage 1500 over 15 days gives 2925,
                                    ' which is cut to 1950.
                                    DiasPagados = mTRABAJADOR.SueldoDiario * 0.13 * diasTOT
                                    If DiasPagados > importePrima Then DiasPagados = importePrima


                                    ' The computed amount is kept in Cap2 as well as Total, so it
                                    ' stays visible next to the captured fields.
                                    mCONCEPTOS.Item("13").Cap2 = DiasPagados
                                    mCONCEPTOS.Item("13").Total = DiasPagados

                                End If

                            End If

                            ' In every path DiasPagados ends equal to Total, so the whole amount
                            ' is taxable.
                            .Item("13").Exento = 0
                            .Item("13").Gravado = DiasPagados

                        End If

                    End With

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_13_COMPENSACION_EJECUTIVA_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Same pattern as "10A" for "13A": Cap1 when captured, added to "PGR1", fully taxable.
    ''' </summary>
    Public Function p_13A_COMPENSACION_EJECUTIVA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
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
        Finally

        End Try

    End Function
    Public Function p_14_COMPENSACION_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
            With mCONCEPTOS

                ' This concept is driven by a nonzero Cap1 rather than the Capturado flag. A zero
                ' Cap1 leaves the existing Total, which is still added to "PGR1" below.
                If .Item("14").Cap1 <> 0 Then

                    .Item("14").Total = .Item("14").Cap1

                End If

                .Item("PGR1").Total += .Item("14").Total
                .Item("14").Exento = 0
                .Item("14").Gravado = .Item("14").Total - .Item("14").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_14_COMPENSACION_RENTA_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Pays Cap1 days at double the daily wage, then adds Cap2 as a flat amount. Example: Cap1 2,
    ''' wage 300, Cap2 100 gives 1300, which is added to "PGR1" as fully taxable.
    ''' </summary>
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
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
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Captured entries use Cap1 days times the daily wage, or Cap2 as an amount when Cap1 is zero.
    ''' The result is entirely exempt and is not added to "PGR1".
    ''' </summary>
    Public Function p_16_DEVOLUCION_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
            With mTRABAJADOR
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

            End With


        Catch ex As Exception
            MessageBox.Show("p_16_DEVOLUCION_FONACOT_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Cap1 becomes Total only when captured, but Cap2 is always added on top of whatever Total
    ''' holds. The sum goes to "PGR1" as fully taxable.
    ''' </summary>
    Public Function p_16A_COMPENSACION_GRATIFICACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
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
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Same as "16A" for "16B": Cap1 when captured, Cap2 always added, then added to "PGR1" and
    ''' fully taxable.
    ''' </summary>
    Public Function p_16B_COMPENSACION_TEMPORAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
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
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Same as "16A" for "17B": Cap1 when captured, Cap2 always added, then added to "PGR1" and
    ''' fully taxable.
    ''' </summary>
    Public Function p_17B_FESTIVO_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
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
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Total is recomputed on every call from Cap1 days at double wage plus Cap2, whatever the
    ''' captured flag says. Half of Total is exempt up to five references when Cap1 is below 2, and
    ''' up to ten otherwise. Example: wage 400, reference 100, Cap1 3 gives Total 2400; half is
    ''' 1200, more than 1000, so Exento is 1000 and Gravado 1400.
    ''' </summary>
    Public Function p_17_FESTIVOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
            With mTRABAJADOR

                With mCONCEPTOS


                    Dim ValorDiaEx As Double = IIf(.Item("17").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario,
                                              MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                    .Item("17").Total = .Item("17").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("17").Cap2

                    .Item("PGR1").Total += .Item("17").Total

                    .Item("17").Exento = 0

                    If .Item("17").Cap1 < 2 Then

                        If .Item("17").Total / 2 > (ValorDiaEx * 5) Then
                            .Item("17").Exento = ValorDiaEx * 5
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If

                    Else

                        If .Item("17").Total / 2 > (ValorDiaEx * 10) Then
                            .Item("17").Exento = ValorDiaEx * 10
                        Else
                            .Item("17").Exento = .Item("17").Total / 2
                        End If


                    End If
                    ' Plain assignment, so "EX17" holds only this concept's exempt amount. "10C"
                    ' later reads the same Exento for its shared ceiling.
                    .Item("EX17").Total = .Item("17").Exento
                    .Item("17").Gravado = .Item("17").Total - .Item("17").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_17_DESCANSO_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Mirrors "17" for "18": double-wage days plus Cap2, with half exempt up to five or ten
    ''' references depending on Cap1. The exempt amount is written to "EX18" and read later by
    ''' "10C".
    ''' </summary>
    Public Function p_18_DESCANSOTRABAJADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            'Expresiones:
            With mTRABAJADOR

                With mCONCEPTOS


                    Dim ValorDiaEx As Double = IIf(.Item("18").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario,
                                              MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                    .Item("18").Total = .Item("18").Cap1 * mTRABAJADOR.SueldoDiario * 2 + .Item("18").Cap2


                    .Item("PGR1").Total += .Item("18").Total

                    .Item("18").Exento = 0

                    If .Item("18").Cap1 < 2 Then

                        If .Item("18").Total / 2 > (ValorDiaEx * 5) Then
                            .Item("18").Exento = ValorDiaEx * 5
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If

                    Else

                        If .Item("18").Total / 2 > (ValorDiaEx * 10) Then
                            .Item("18").Exento = ValorDiaEx * 10
                        Else
                            .Item("18").Exento = .Item("18").Total / 2
                        End If


                    End If
                    .Item("EX18").Total = .Item("18").Exento
                    .Item("18").Gravado = .Item("18").Total - .Item("18").Exento

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_18_DESCANSOTRABAJADO_ : " & ex.Message)
        Finally

        End Try

    End Function
    ''' <summary>
    ''' Runs when Cap1 or Cap2 is nonzero or the concept is captured. Cap2 takes priority and skips
    ''' the exclusion checks. Otherwise Cap1 is used after the worker type, department, puesto and
    ''' rest-day exclusions. Each path prices days at wage × PrimaDominical and exempts at most one
    ''' reference per day.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR

                With mCONCEPTOS

                    ' When captured but with both Cap1 and Cap2 zero, neither inner branch runs
                    ' and the concept keeps its previous values.
                    If Not (.Item("19").Cap1 = 0 And .Item("19").Cap2 = 0) _
            Or .Item("19").Capturado Then

                        If .Item("19").Cap2 <> 0 Then


                            ' Example: Cap2 2, wage 400 and PrimaDominical 0.25 give Total 200.
                            ' With reference 100 the limit is 200, so the whole 200 is exempt.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical


                            ' This concept chooses its reference with the Boolean Exento_UMA
                            ' instead of the "SI" text flag used by the other concepts.
                            Dim ValorDia As Double = IIf(.Item("19").Exento_UMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario,
                                  MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            If .Item("19").Total > ValorDia * .Item("19").Cap2 Then
                                .Item("EX19").Total = ValorDia * .Item("19").Cap2
                                .Item("19").Exento = ValorDia * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            End If

                        ElseIf .Item("19").Cap1 <> 0 Then

                            ' The key is wrapped in commas before searching, so the parameter list
                            ' must also begin and end with a comma for its first and last entries
                            ' to match.
                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then

                                ' Each exclusion clears Capturado and exits before Total, Exento
                                ' or Gravado are written.
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then

                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            If InStr(MOD_GLOBAL.gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then

                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' A worker whose first or second rest day is "DOMINGO" gets nothing on
                            ' the Cap1 path.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then

                                .Item("19").Capturado = False
                                Exit Function
                            End If


                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * MOD_GLOBAL.gPARAMS02.PrimaDominical

                            Dim ValorDia As Double = IIf(.Item("19").Exento_UMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario,
                                  MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                            ' Exempt is the smaller of Total and one reference per Cap1 day.
                            ' "EX19" is overwritten with it rather than accumulated.
                            If .Item("19").Total > ValorDia * .Item("19").Cap1 Then
                                .Item("EX19").Total = ValorDia * .Item("19").Cap1
                                .Item("19").Exento = ValorDia * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento

                            End If

                        End If

                    End If

                End With

            End With


        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        Finally

        End Try

    End Function


End Class
