''' <summary>
''' Computes the payroll concepts of one worker's settlement run. Each function reads and writes
''' entries of a shared concept collection keyed by code, setting Total, Exento and Gravado. A
''' captured entry (Capturado with Cap1, Cap2 or Cap3) generally replaces the automatic formula.
''' ProcesarCalculoFiniquito runs the steps in a fixed order because later ones read what earlier
''' ones wrote: day counters feed earnings, 20A decides how 21 is computed, EX10 and EX17 limit the
''' exemptions of 17 and 18, 44 sets EX44 and 44A adds to it, and several earnings add their taxable
''' part into the running PGR1 total. Exempt caps come from gPARAMS02 daily values, UMA_Diario or
''' SalarioMinimoDf, chosen per concept; the functions show their own errors in a message box, and
''' the driver also rethrows.
''' </summary>
Public Class CLS_CRYSTAL_TORTANOR_fin
    Inherits CLS_CRYSTAL_TORTANOR
    '
    Dim OPERACION As String
    '

    Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                             ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes overtime concepts 10, 11, 17 and 18 and their exempt parts. For 10, 17 and 18,
        ' half of the amount is exempt, up to a cap of five daily values times IPH. Concepts 17
        ' and 18 draw on the part of that cap that 10 (and 17) already used, read from EX10 and
        ' EX17. Anything above the exempt part is added to PGR1. Concept 11 is wholly taxable.
        Dim ValorExento As Double
        ' IPH comes from concept 10's Cap1: below 9 it is 1, otherwise 2. So Cap1 = 6 gives a cap
        ' of 5 daily values and Cap1 = 10 gives 10. The same IPH also scales the caps of 17 and
        ' 18.
        Dim IPH As Integer
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADOR
        '
        Try
            '
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            '
            'REALIZA LA INICIALIZACION DE LOS CONCEPTOS A CERO
            '
            mCONCEPTOS_("10").Total = 0
            mCONCEPTOS_("11").Total = 0
            ' EX10 is zeroed even when 10 is not captured, because the 17 and 18 branches subtract
            ' it from their caps; a value left from an earlier run would shrink their exemption.
            mCONCEPTOS_("EX10").Total = 0
            '
            'SE DETERMINA SI ES JORNADA DIURNA O NOCTURNA
            '

            IPH = IIf(mCONCEPTOS_("10").Cap1 < 9, 1, 2)
            '
            '
            '
            If mCONCEPTOS_("10").Capturado Then
                '
                'REGLAMENTO ( condiciones DOBLE )
                '
                If mCONCEPTOS_("10").Cap1 <> 0 And mCONCEPTOS_("10").Cap2 = 0 Then
                    ' Cap1 counts hours: the daily wage over 8 is the hourly rate, and it is
                    ' doubled. Example: SueldoDiario 400 and Cap1 3 give 400 / 8 = 50, times 2 =
                    ' 100, times 3 = 300. When Cap1 and Cap2 are both zero or both nonzero,
                    ' neither branch runs and Total stays at the zero set above.
                    mCONCEPTOS_("10").Total = mTRABAJADOR_.SueldoDiario / 8 * 2 * mCONCEPTOS_("10").Cap1
                End If
                '
                '
                '
                If mCONCEPTOS_("10").Cap1 = 0 And mCONCEPTOS_("10").Cap2 <> 0 Then
                    ' A Cap2 amount becomes the total directly, with no hourly formula.
                    mCONCEPTOS_("10").Total = mCONCEPTOS_("10").Cap2
                End If
                '
                'SE OBTIENE EL VALOR EXENTO
                '
                ValorExento = IIf(mCONCEPTOS_("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * IPH

                ' A worker paid at or below SalarioMinimoDf gets the whole amount exempt with no
                ' cap, and nothing goes to PGR1. This test always uses SalarioMinimoDf, even when
                ' Exento_UMA chose UMA_Diario for the cap.
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS_("EX10").Total = mCONCEPTOS_("10").Total
                    mCONCEPTOS_("10").Exento = mCONCEPTOS_("10").Total
                    mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento
                Else
                    ' Half of the total is exempt while that half fits under ValorExento. Example
                    ' with a daily value of 100 and IPH 1 (cap 500): a total of 300 gives 150
                    ' exempt and 150 taxable. A total of 1400 has a half of 700, which is over the
                    ' cap, so the else branch applies.
                    If (((mCONCEPTOS_("10").Total) / 2) <= ValorExento) Then
                        mCONCEPTOS_("EX10").Total = (mCONCEPTOS_("10").Total) / 2
                        ' PGR1 is added to, not set, so it keeps what earlier steps put there;
                        ' running this function twice on the same collection adds the taxable part
                        ' twice.
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("10").Total) / 2
                        mCONCEPTOS_("10").Exento = (mCONCEPTOS_("10").Total) / 2
                        mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento
                    Else
                        ' Over the cap, the exempt part is the whole cap and the rest is taxable.
                        ' Continuing the example, a total of 1400 gives 500 exempt and 900 added
                        ' to PGR1 and to Gravado.
                        mCONCEPTOS_("EX10").Total = ValorExento
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("10").Total - ValorExento)
                        mCONCEPTOS_("10").Exento = ValorExento
                        mCONCEPTOS_("10").Gravado = mCONCEPTOS_("10").Total - mCONCEPTOS_("10").Exento
                    End If
                End If
                '
            End If
            '
            If mCONCEPTOS_("11").Capturado Then
                '
                'REGLAMENTO ( condiciones TRIPLE)
                '
                mCONCEPTOS_("11").Total = mTRABAJADOR_.SueldoDiario / 8 * 3 * mCONCEPTOS_("11").Cap1
                '
                mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("11").Total
                '
                '
                mCONCEPTOS_("11").Exento = 0
                ' Triple time has no exempt share and no EX entry, so its whole Total, already
                ' added to PGR1 above, is also its Gravado.
                mCONCEPTOS_("11").Gravado = mCONCEPTOS_("11").Total - mCONCEPTOS_("11").Exento
                '
            End If
            '
            If mCONCEPTOS_("17").Capturado Then
                '
                'REGLAMENTO ( condiciones DOBLE+7mo) INCISO/A
                '
                If mCONCEPTOS_("17").Cap1 <> 0 And mCONCEPTOS_("17").Cap2 = 0 Then
                    ' Unlike 10, Cap1 here multiplies the full daily wage, not the hourly eighth:
                    ' SueldoDiario 400 and Cap1 2 give 400 × 2 × 2 = 1600.
                    mCONCEPTOS_("17").Total = mTRABAJADOR_.SueldoDiario * 2 * mCONCEPTOS_("17").Cap1
                End If
                ' Concept 17 is not zeroed at the top of the function, so when both Cap fields are
                ' zero, or both are nonzero, Total keeps the value it already had.
                If mCONCEPTOS_("17").Cap1 = 0 And mCONCEPTOS_("17").Cap2 <> 0 Then
                    mCONCEPTOS_("17").Total = mCONCEPTOS_("17").Cap2
                End If
                '
                'SE OBTIENE EL VALOR EXENTO
                '
                ValorExento = IIf(mCONCEPTOS_("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * IPH
                '
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    ' Same rule as for 10: a wage at or below SalarioMinimoDf makes the whole
                    ' amount exempt.
                    mCONCEPTOS_("EX17").Total = mCONCEPTOS_("17").Total
                    mCONCEPTOS_("17").Exento = mCONCEPTOS_("17").Total
                    mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento
                Else
                    '
                    If (((mCONCEPTOS_("17").Total) / 2) + mCONCEPTOS_("EX10").Total <= ValorExento) Then
                        ' The test adds what 10 already took from the cap (EX10). Example with a
                        ' cap of 500 and EX10 of 200: a 17 total of 400 gives 200 + 200 = 400,
                        ' under the cap, so 200 is exempt. A total of 800 gives 400 + 200 = 600,
                        ' which is over the cap, so the else branch applies.
                        mCONCEPTOS_("EX17").Total = (mCONCEPTOS_("17").Total) / 2
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + ((mCONCEPTOS_("17").Total) / 2)
                        mCONCEPTOS_("17").Exento = (mCONCEPTOS_("17").Total) / 2
                        mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento
                    Else
                        ' The exempt part is what is left of the cap after EX10. Continuing the
                        ' example, 500 − 200 = 300 is exempt, and 800 − 300 = 500 goes to PGR1 and
                        ' to Gravado.
                        mCONCEPTOS_("EX17").Total = ValorExento - mCONCEPTOS_("EX10").Total
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("17").Total - mCONCEPTOS_("EX17").Total)
                        mCONCEPTOS_("17").Exento = ValorExento - mCONCEPTOS_("EX10").Total
                        mCONCEPTOS_("17").Gravado = mCONCEPTOS_("17").Total - mCONCEPTOS_("17").Exento
                    End If
                    '
                End If
                '
            End If
            '
            If mCONCEPTOS_("18").Capturado Then
                '
                'REGLAMENTO ( condiciones DOBLE+7mo) INCISO/A
                '
                If mCONCEPTOS_("18").Cap1 <> 0 And mCONCEPTOS_("18").Cap2 = 0 Then
                    ' Same formula as 17: the full daily wage × 2 × Cap1.
                    mCONCEPTOS_("18").Total = mTRABAJADOR_.SueldoDiario * 2 * mCONCEPTOS_("18").Cap1
                End If
                '
                If mCONCEPTOS_("18").Cap1 = 0 And mCONCEPTOS_("18").Cap2 <> 0 Then
                    mCONCEPTOS_("18").Total = mCONCEPTOS_("18").Cap2
                End If
                '
                'SE OBTIENE EL VALOR EXENTO
                '
                ValorExento = IIf(mCONCEPTOS_("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 5 * IPH
                '
                If mTRABAJADOR_.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCONCEPTOS_("EX18").Total = mCONCEPTOS_("18").Total
                    mCONCEPTOS_("18").Exento = mCONCEPTOS_("18").Total
                    mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento
                Else
                    ' Concept 18 shares the cap with both earlier concepts, so EX10 and EX17 must
                    ' already hold this run's values; that is why the order 10, 17, 18 is kept.
                    If (((mCONCEPTOS_("18").Total) / 2) + mCONCEPTOS_("EX10").Total + mCONCEPTOS_("EX17").Total <= ValorExento) Then
                        mCONCEPTOS_("EX18").Total = (mCONCEPTOS_("18").Total) / 2
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + ((mCONCEPTOS_("18").Total) / 2)
                        mCONCEPTOS_("18").Exento = (mCONCEPTOS_("18").Total) / 2
                        mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento
                    Else
                        ' Whatever remains of the cap after EX10 and EX17 is exempt. Example: cap
                        ' 500, EX10 200, EX17 150 and an 18 total of 600 give 300 + 350 = 650,
                        ' over 500. So 500 − 350 = 150 is exempt and 450 goes to PGR1.
                        mCONCEPTOS_("EX18").Total = ValorExento - mCONCEPTOS_("EX10").Total - mCONCEPTOS_("EX17").Total
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("18").Total - mCONCEPTOS_("EX18").Total)
                        mCONCEPTOS_("18").Exento = ValorExento - mCONCEPTOS_("EX10").Total - mCONCEPTOS_("EX17").Total
                        mCONCEPTOS_("18").Gravado = mCONCEPTOS_("18").Total - mCONCEPTOS_("18").Exento
                    End If
                    '
                End If
                '
            End If
            '
        Catch ex As Exception
            '
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
            '
        End Try
        '
    End Function
    '
    Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes the Sunday premium (19): a count from Cap2 (or, failing that, from Cap1) times
        ' SueldoDiario times the PrimaDominical factor. Each counted unit carries an exempt
        ' allowance of one daily value, and the excess goes to PGR1. Cap2 wins when both are set;
        ' only the Cap1 path applies the exclusion checks below. When Capturado is true but both
        ' counts are zero, nothing is written.
        Dim ValorExento As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Try
            '
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            '
            If mCONCEPTOS_("19").Cap1 <> 0 Or mCONCEPTOS_("19").Cap2 <> 0 Or mCONCEPTOS_("19").Capturado = True Then
                '
                If mCONCEPTOS_("19").Cap2 <> 0 Then
                    '
                    'MONTO CAPTURADO
                    '
                    mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap2 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical
                    '
                    'SI NO ESTA INDICADO EL EXENTO, EL SISTEMA DETERMINA EL VALOR
                    '
                    ValorExento = IIf(mCONCEPTOS_("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Example: SueldoDiario 400, PrimaDominical 0.25 and Cap2 2 give 200. With a
                    ' daily value of 100 the allowance is also 200, so the total is not greater
                    ' and all of it is exempt. With SueldoDiario 1000 the total is 500, so 200 is
                    ' exempt and 300 goes to PGR1.
                    If mCONCEPTOS_("19").Total > ValorExento * mCONCEPTOS_("19").Cap2 Then
                        mCONCEPTOS_("EX19").Total = ValorExento * mCONCEPTOS_("19").Cap2
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("19").Total - (ValorExento * mCONCEPTOS_("19").Cap2))
                        mCONCEPTOS_("19").Exento = ValorExento * mCONCEPTOS_("19").Cap2
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    Else
                        mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    End If
                    '
                ElseIf mCONCEPTOS_("19").Cap1 <> 0 Then
                    '
                    'VALIDAR SI EL PUESTO APLICA PAGO DE PRIMA DOMINICAL AUTOMATICAMENTE
                    'SIEMPRE Y CUANDO NO LE CORRESPONDA EL DESCANSO DOMINICAL
                    '
                    If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR_.TipoTrabajador.Trim) <> 0 Then
                        ' InStr matches by substring, so the worker is excluded when the trimmed
                        ' key appears anywhere inside the parameter text, including as part of a
                        ' longer key. On exclusion, Capturado is cleared and the function returns
                        ' without touching Total, Exento or Gravado.
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If
                    '
                    If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR_.ClaveDepartamento.Trim) <> 0 Then
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If
                    '
                    If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR_.ClavePuesto.Trim) <> 0 Then
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If
                    '
                    If mTRABAJADOR_.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR_.Descanso2.Trim = "DOMINGO" Then
                        ' The worker is also excluded when either configured rest day is
                        ' "DOMINGO"; this check runs after the type, department and position
                        ' checks.
                        mCONCEPTOS_("19").Capturado = False
                        Exit Function
                    End If
                    '

                    'DIAS CAPTURADO
                    '
                    mCONCEPTOS_("19").Total = mCONCEPTOS_("19").Cap1 * mTRABAJADOR_.SueldoDiario * gPARAMS02.PrimaDominical
                    '
                    'SI NO ESTA INDICADO EL EXENTO, EL SISTEMA DETERMINA EL VALOR
                    '
                    ValorExento = IIf(mCONCEPTOS_("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Same cap rule as the Cap2 path, scaled by Cap1 instead.
                    If mCONCEPTOS_("19").Total > ValorExento * mCONCEPTOS_("19").Cap1 Then
                        mCONCEPTOS_("EX19").Total = ValorExento * mCONCEPTOS_("19").Cap1
                        mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + (mCONCEPTOS_("19").Total - (ValorExento * mCONCEPTOS_("19").Cap1))
                        mCONCEPTOS_("19").Exento = ValorExento * mCONCEPTOS_("19").Cap1
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    Else
                        mCONCEPTOS_("EX19").Total = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Exento = mCONCEPTOS_("19").Total
                        mCONCEPTOS_("19").Gravado = mCONCEPTOS_("19").Total - mCONCEPTOS_("19").Exento
                    End If
                    '
                End If
                '
            End If
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
            '
        End Try
        '
    End Function
    '
    '
    Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        ' Computes proportional vacation (20A). A captured entry pays Cap1 days at SueldoDiario,
        ' or else the Cap2 amount. Otherwise, any finiquito key other than "F09" pays the share of
        ' the yearly vacation entitlement earned since the last anniversary, and "F09" pays a
        ' factor looked up by whole years of service. All of it is taxable. The resulting Cap1 is
        ' then copied to DVAC and, unless 21 was captured, to 21's Cap1.
        Dim PrimaVacacional As Double
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        '
        mTRABAJADOR_ = mTRABAJADOR
        mCONCEPTOS_ = mCONCEPTOS
        '
        Try
            '
            If mCONCEPTOS_("20A").Capturado Then
                '
                If mCONCEPTOS_("20A").Cap1 <> 0 Then
                    mCONCEPTOS_("20A").Total = mCONCEPTOS_("20A").Cap1 * mTRABAJADOR_.SueldoDiario
                Else
                    mCONCEPTOS_("20A").Total = mCONCEPTOS_("20A").Cap2
                End If
                '
                mCONCEPTOS_("20A").Exento = 0
                mCONCEPTOS_("20A").Gravado = mCONCEPTOS_("20A").Total - mCONCEPTOS_("20A").Exento
                '
            Else
                '
                If (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
                    '
                    mCONCEPTOS_("21").Cap1 = 0
                    ' Clearing 21 here ensures the block at the end copies 20A's days into 21
                    ' whenever 21's Cap3 is zero.
                    mCONCEPTOS_("21").Capturado = False
                    '
                    Dim Dias As Integer
                    Dim DiasAusent As Double
                    Dim Fecha_Aniversario As Date
                    Dim DTS As Double
                    '
                    DiasAusent = 0
                    '
                    Fecha_Aniversario = fnUltimoAniversario(mFINIQUITO.FechaIngreso)
                    '
                    If mFINIQUITO.FechaBaja < Fecha_Aniversario Then
                        ' When the separation date falls before the date returned by
                        ' fnUltimoAniversario, that date is moved back one year, so the span below
                        ' never starts after FechaBaja.
                        Fecha_Aniversario = DateAdd(DateInterval.Year, -1, Fecha_Aniversario)
                    End If

                    ' The count is inclusive: an anniversary on the separation day itself gives 1.
                    Dias = DateDiff(DateInterval.Day, Fecha_Aniversario, mFINIQUITO.FechaBaja) + 1
                    '
                    DTS = (mTRABAJADOR_.PrestacionVacaciones / 365)

                    Dim Coeficiente, TotalVacaciones As Double
                    '
                    Coeficiente = DiasAusent
                    ' DiasAusent is 0 here, so the coefficient is simply entitlement / 365 × days.
                    ' Example: PrestacionVacaciones 12 and 146 days give 12 / 365 × 146 = 4.8
                    ' days, which at SueldoDiario 400 is 1920.
                    Coeficiente += DTS * Dias
                    '
                    TotalVacaciones = Coeficiente * mTRABAJADOR_.SueldoDiario
                    PrimaVacacional = mCONCEPTOS_("20A").Total * (mTRABAJADOR_.PrestacionPrimaVacacional / 100)
                    '
                    mCONCEPTOS_("20A").Cap1 = Coeficiente
                    ' Cap1 keeps the fractional day count (4.8 in the example), and that is the
                    ' value DVAC and 21 receive.
                    mCONCEPTOS_("20A").Total = TotalVacaciones
                    mCONCEPTOS_("20A").Exento = 0
                    mCONCEPTOS_("20A").Gravado = mCONCEPTOS_("20A").Total - mCONCEPTOS_("20A").Exento
                    '
                ElseIf (mFINIQUITO.ClaveFiniquito.Trim = "F09") Then
                    '
                    mCONCEPTOS_("21").Cap1 = 0
                    mCONCEPTOS_("21").Capturado = False
                    '
                    Dim Antiguedad As Integer
                    Dim CoeficienteVacaciones As Double

                    '
                    Antiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                    ' Integer division drops the fraction. Example: 548 days gives 1.501, which
                    ' becomes 1; 500 days gives 1.37, which becomes 1. The truncate that follows
                    ' works on a value that is already whole. Less than a year gives 0
                    ' and is then raised to 1.
                    Antiguedad = Antiguedad \ 365
                    Antiguedad = Convert.ToInt32(Decimal.Truncate(Antiguedad))
                    '
                    Antiguedad = IIf(Antiguedad <= 0, 1, Antiguedad)
                    '
                    CoeficienteVacaciones = 0
                    '
                    Dim dt As DataTable
                    ' The whole years are the lookup key into the factor table.
                    dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antiguedad)
                    ' When no table comes back, the factor stays 0, so 20A ends with Cap1 and
                    ' Total both 0.
                    If Not (dt Is Nothing) Then
                        '
                        Dim drVac As DataRow
                        ' Only the first row is read. A table with no rows makes Rows(0) throw;
                        ' the catch reports it, and the DVAC and 21 updates below are skipped.
                        drVac = dt.Rows(0)
                        '
                        CoeficienteVacaciones = IIf(Not (IsDBNull(drVac("VACACIONES_DIF"))), drVac("VACACIONES_DIF"), 0)
                        '
                    End If
                    '
                    mCONCEPTOS_("20A").Cap1 = CoeficienteVacaciones
                    ' In this branch Cap1 is the looked-up factor, not a day count derived from
                    ' dates.
                    mCONCEPTOS_("20A").Total = CoeficienteVacaciones * mTRABAJADOR_.SueldoDiario
                    mCONCEPTOS_("20A").Exento = 0
                    mCONCEPTOS_("20A").Gravado = mCONCEPTOS_("20A").Total - mCONCEPTOS_("20A").Exento
                    '
                End If
                '
            End If
            '
            mCONCEPTOS_("DVAC").Total = mCONCEPTOS_("20A").Cap1
            '
            If mCONCEPTOS_("21").Cap3 = 0 And (mCONCEPTOS_("21").Capturado = False) Then
                If mCONCEPTOS_("21").Cap1 = 0 And (mCONCEPTOS_("21").Capturado = False) Then
                    ' With 21's Capturado now true, p_21_PRIMA_VACACIONAL_FIN_ takes its captured
                    ' path with these days. A 21 captured by the user, or one with a nonzero Cap3,
                    ' is left as it was. This is why the driver calls 20A before 21.
                    mCONCEPTOS_("21").Cap1 = mCONCEPTOS_("20A").Cap1
                    mCONCEPTOS_("21").Capturado = True
                End If
            End If
            '
        Catch ex As Exception
            ' An error leaves in place whatever fields were already written; nothing is rolled
            ' back.
            MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
        End Try
    End Function
    '
    Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        ' Computes the vacation balance (20B). The days come from a captured Cap1; otherwise, when
        ' the finiquito's PagaVac is "SI", from the first row of gdtVACACIONESSALDOS for the
        ' worker; otherwise they are 0. The days are paid at SueldoDiario and are wholly taxable.
        Try
            '
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mFINIQUITO_ As FINIQUITOS.CLS_FINIQUITO
            '
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mFINIQUITO_ = mFINIQUITO
            '
            Dim dr As DataRow()
            '
            Dim Saldo, Prestacion, Duracion As Integer
            '
            Saldo = 0
            Prestacion = 0
            Duracion = 0
            '
            If mCONCEPTOS_("20B").Capturado Then
                '
                Saldo = mCONCEPTOS_("20B").Cap1
                '
            ElseIf mFINIQUITO_.PagaVac = "SI" Then
                '
                dr = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" + Replace(mFINIQUITO_.ClaveTrabajador, "'", "''") + "'")
                '
                If (dr.Length > 0) Then
                    '
                    Saldo = dr(0)("SALDO")
                    ' Apostrophes in the worker key are doubled in the filter so the Select
                    ' expression stays valid. Only the first matching row is used, and when no row
                    ' matches, all three values stay 0.
                    Prestacion = dr(0)("PRESTACION")
                    Duracion = dr(0)("DURACION")
                    '
                    mCONCEPTOS_("20B").Cap1 = Saldo
                    mCONCEPTOS_("20B").Cap2 = Prestacion
                    mCONCEPTOS_("20B").Cap3 = Duracion
                    '
                End If
                '
            End If
            '
            mCONCEPTOS_("20B").Cap1 = Saldo
            mCONCEPTOS_("20B").Cap2 = Prestacion
            mCONCEPTOS_("20B").Cap3 = Duracion
            '
            mCONCEPTOS_("20B").Total = Saldo * mTRABAJADOR_.SueldoDiario
            mCONCEPTOS_("20B").Exento = 0
            mCONCEPTOS_("20B").Gravado = mCONCEPTOS_("20B").Total
            '
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try

    End Function
    '
    Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Chooses how the prima vacacional (21) is computed. A captured 21, or one with a nonzero
        ' Cap3, gets Cap2 from the worker's f_pvaca and goes to the captured routine; any other 21
        ' goes to the proportional routine. p_20A_VacacionesProporcion, which runs just before,
        ' can mark 21 as captured with its vacation days.
        Try
            '
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mPeriodo_ As CLS_PERIODO
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mCONCEPTOSANUALES_ As CLS_COLLECTION_CONCEPTOS
            '
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mPeriodo_ = mPERIODO
            mCONCEPTOSANUALES_ = mCONCEPTOSANUALES
            '
            If mCONCEPTOS_("21").Capturado Or mCONCEPTOS_("21").Cap3 <> 0 Then
                mCONCEPTOS_("21").Cap2 = mTRABAJADOR_.f_pvaca
                Call p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR_, mPeriodo_, mCONCEPTOS_, mCONCEPTOSANUALES_)
            Else
                Call p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR_, mPeriodo_, mCONCEPTOS_, mCONCEPTOSANUALES_)
            End If
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
            '
        End Try
        '
    End Function
    '
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        '
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        ' Computes the proportional aguinaldo (30). A captured entry pays Cap1 days at
        ' SueldoDiario, else the Cap2 amount, else 0. Otherwise, a non-"F09" key pays the yearly
        ' entitlement in proportion to the days present in the separation year, and "F09" pays a
        ' factor looked up by whole years. Last, an exempt part is split off: up to 30 daily
        ' values, less what was already exempted this year.
        Dim mTRABAJADOR_ As CLS_TRABAJADOR
        '
        Try
            '
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            Dim Dias, DiasAusent As Integer
            Dim DiasAgui As Double
            Dim Fecha_UltimoIngreso As Date

            If mCONCEPTOS_("30").Capturado Then
                'DIAS CAPTURADOS
                If mCONCEPTOS_("30").Cap1 <> 0 Then
                    mCONCEPTOS_("30").Total = mTRABAJADOR_.SueldoDiario * mCONCEPTOS_("30").Cap1
                ElseIf mCONCEPTOS_("30").Cap2 <> 0 Then
                    mCONCEPTOS_("30").Total = mCONCEPTOS_("30").Cap2
                Else
                    mCONCEPTOS_("30").Total = 0
                End If
            Else
                '
                If (mFINIQUITO.ClaveFiniquito.Trim <> "F09") Then
                    '
                    Fecha_UltimoIngreso = "01/01/" + mFINIQUITO.FechaBaja.Year.ToString
                    ' The year comes from FechaBaja, not from the machine clock. "01/01" reads the
                    ' same in day-first and month-first cultures. A hire date within this year
                    ' moves the start forward.
                    If mFINIQUITO.FechaIngreso >= Fecha_UltimoIngreso Then
                        Fecha_UltimoIngreso = mFINIQUITO.FechaIngreso
                    End If
                    '
                    DiasAusent = 0
                    '
                    Dim dt_Aust As DataTable
                    Dim vFiltroT As String
                    dt_Aust = mTRABAJADOR_.GetAusentismos()
                    If Not (dt_Aust Is Nothing) Then

                        ' The filter counts absence rows of types F, P, X and S dated from the
                        ' start to FechaBaja, both ends included. Dates are written month-first
                        ' between # marks, as DataTable expressions read them.
                        vFiltroT = "(fecha_ausentismo>=#" + Format(Fecha_UltimoIngreso, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + _
                                                            Format(mFINIQUITO.FechaBaja, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','P','X','S'))"
                        ' Each matching row counts as one day, so two rows on the same date count
                        ' twice.
                        DiasAusent = dt_Aust.Select(vFiltroT).Length
                    End If

                    ' The span is inclusive. On the next line DiasAusent is reused to hold the
                    ' days in the span minus absences, which are the days counted for aguinaldo.
                    Dias = DateDiff(DateInterval.Day, Fecha_UltimoIngreso, mFINIQUITO.FechaBaja) + 1
                    '
                    DiasAusent = Dias - DiasAusent
                    '
                    DiasAgui = (mTRABAJADOR_.PrestacionAguinaldo / 365)
                    '
                    Dim Coeficiente, TotalAguinaldo As Double
                    '
                    Coeficiente = DiasAgui * DiasAusent
                    ' Example: PrestacionAguinaldo 15 and a 181-day span with 1 absence give 180 ×
                    ' 15 / 365 ≈ 7.397 days, which at SueldoDiario 400 is about 2958.90.
                    TotalAguinaldo = Coeficiente * mTRABAJADOR_.SueldoDiario
                    '
                    mCONCEPTOS_("30").Cap1 = DiasAgui * DiasAusent
                    mCONCEPTOS_("30").Total = TotalAguinaldo
                    '
                ElseIf (mFINIQUITO.ClaveFiniquito.Trim = "F09") Then
                    '
                    Dim Antiguedad As Integer
                    ' This factor is an Integer, so AGUINALDO_DIF is rounded when stored (7.5
                    ' becomes 8, 6.5 becomes 6), unlike the Double factor used for 20A.
                    Dim CoeficienteAguinaldo As Integer

                    '
                    Antiguedad = DateDiff(DateInterval.Day, mFINIQUITO.FechaIngreso, mFINIQUITO.FechaBaja) + 1

                    ' This truncates the same way as in p_20A: a 1.501-year span counts as 1 year.
                    Antiguedad = Antiguedad \ 365
                    Antiguedad = Convert.ToInt32(Decimal.Truncate(Antiguedad))
                    '
                    Antiguedad = IIf(Antiguedad <= 0, 1, Antiguedad)
                    '
                    CoeficienteAguinaldo = 0
                    '
                    Dim dt As DataTable
                    ' Same lookup as in 20A, with the same whole years. A missing table leaves the
                    ' factor at 0; an empty one throws at Rows(0), and the catch reports it.
                    dt = mFINIQUITO.FactoresDiferentes(mFINIQUITO.ClaveCompania, "SAE", "SA", Antiguedad)
                    If Not (dt Is Nothing) Then
                        '
                        Dim drAgui As DataRow
                        drAgui = dt.Rows(0)
                        '
                        CoeficienteAguinaldo = IIf(Not (IsDBNull(drAgui("AGUINALDO_DIF"))), drAgui("AGUINALDO_DIF"), 0)
                        '
                    End If
                    '
                    mCONCEPTOS_("30").Cap1 = CoeficienteAguinaldo
                    mCONCEPTOS_("30").Total = CoeficienteAguinaldo * mTRABAJADOR_.SueldoDiario
                    '
                End If
                '
            End If
            '
            Dim SalarioMinimo, Aguinaldo As Double
            '
            SalarioMinimo = IIf(mCONCEPTOS_("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The cap is 30 daily values less the EX30 already accumulated this year, floored at
            ' 0. Example: a daily value of 100 gives 3000; with 1000 already exempted the cap is
            ' 2000, so an aguinaldo of 2958.90 gets 2000 exempt and 958.90 taxable. With 3500
            ' already exempted, the cap becomes 0 and the last branch makes all of it taxable.
            SalarioMinimo -= mANUALES("EX30").AcumuladoAnual
            SalarioMinimo = IIf(SalarioMinimo < 0, 0, SalarioMinimo)
            Aguinaldo = mCONCEPTOS_("30").Total
            '
            If Aguinaldo > SalarioMinimo And SalarioMinimo > 0 Then
                ' The floor keeps the cap at zero or above, so exactly one of the three branches
                ' runs. Unlike the overtime functions, nothing is added to PGR1 here.
                mCONCEPTOS_("EX30").Total = SalarioMinimo
                mCONCEPTOS_("30").Exento = SalarioMinimo
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento
            ElseIf Aguinaldo <= SalarioMinimo And SalarioMinimo > 0 Then
                mCONCEPTOS_("EX30").Total = mCONCEPTOS_("30").Total
                mCONCEPTOS_("30").Exento = mCONCEPTOS_("30").Total
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento
            ElseIf SalarioMinimo = 0 Then
                mCONCEPTOS_("EX30").Total = 0
                mCONCEPTOS_("30").Exento = 0
                mCONCEPTOS_("30").Gravado = mCONCEPTOS_("30").Total - mCONCEPTOS_("30").Exento
            End If
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
            '
        End Try

    End Function
    '
    Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        '
        Dim mCONCEPTOS_ As CLS_CONCEPTO
        ' Computes the indemnity (32). For keys other than "F05", a captured entry pays Cap1 days
        ' at SueldoDiario, else the Cap2 amount, else 0. An uncaptured entry is filled from the
        ' first nonzero of AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias and
        ' AntiguedadDias. For "F05" the same four fields are used, captured or not, but Cap3
        ' replaces SueldoDiario as the daily rate. Exento and Gravado are left to
        ' c_EXENTOS_INDEMNIZACION_, which the driver runs later.
        Dim mFINIQUITO_ As FINIQUITOS.CLS_FINIQUITO
        '
        Try
            '
            mCONCEPTOS_ = mCONCEPTOS("32")
            mFINIQUITO_ = mFINIQUITO
            '
            If mCONCEPTOS_.Capturado And mFINIQUITO_.ClaveFiniquito <> "F05" Then
                '
                If mCONCEPTOS_.Cap1 <> 0 Then
                    mCONCEPTOS_.Total = mCONCEPTOS_.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS_.Cap2 <> 0 Then
                    mCONCEPTOS_.Total = mCONCEPTOS_.Cap2
                Else
                    mCONCEPTOS_.Total = 0
                End If
                '
            ElseIf (mFINIQUITO_.ClaveFiniquito <> "F05") Then
                '
                If mFINIQUITO_.AntiguedadMonto <> 0 Then
                    ' A fixed amount is stored as given, and Cap1 is worked back into days: 12000
                    ' at SueldoDiario 400 gives 30.
                    mCONCEPTOS_.Cap1 = mFINIQUITO_.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTOS_.Total = mFINIQUITO_.AntiguedadMonto
                ElseIf mFINIQUITO_.IndemnizacionMeses <> 0 Then
                    ' Each month counts as 30 days: 3 months give Cap1 90 and, at 400 a day,
                    ' 36000. When all four fields are zero, neither Cap1 nor Total is written.
                    mCONCEPTOS_.Cap1 = mFINIQUITO_.IndemnizacionMeses * 30
                    mCONCEPTOS_.Total = (mFINIQUITO_.IndemnizacionMeses * 30) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO_.IndeminizacionDias <> 0 Then
                    mCONCEPTOS_.Cap1 = mFINIQUITO_.IndeminizacionDias
                    mCONCEPTOS_.Total = (mFINIQUITO_.IndeminizacionDias) * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO_.AntiguedadDias <> 0 Then
                    mCONCEPTOS_.Cap1 = mFINIQUITO_.AntiguedadDias
                    mCONCEPTOS_.Total = (mFINIQUITO_.AntiguedadDias) * mTRABAJADOR.SueldoDiario
                End If
                '
            Else
                '
                If mFINIQUITO_.AntiguedadMonto <> 0 Then
                    ' Here Cap3 is the daily rate: AntiguedadMonto 12000 with Cap3 300 gives Cap1
                    ' 40.
                    mCONCEPTOS_.Cap1 = mFINIQUITO_.AntiguedadMonto / mCONCEPTOS_.Cap3
                    mCONCEPTOS_.Total = mFINIQUITO_.AntiguedadMonto
                ElseIf mFINIQUITO_.IndemnizacionMeses <> 0 Then
                    mCONCEPTOS_.Cap1 = mFINIQUITO_.IndemnizacionMeses * 30
                    mCONCEPTOS_.Total = (((mFINIQUITO_.IndemnizacionMeses * 30) * mCONCEPTOS_.Cap3))
                ElseIf mFINIQUITO_.IndeminizacionDias <> 0 Then
                    mCONCEPTOS_.Cap1 = mFINIQUITO_.IndeminizacionDias
                    mCONCEPTOS_.Total = ((mFINIQUITO_.IndeminizacionDias) * mCONCEPTOS_.Cap3)
                ElseIf mFINIQUITO_.AntiguedadDias <> 0 Then
                    mCONCEPTOS_.Cap1 = mFINIQUITO_.AntiguedadDias
                    mCONCEPTOS_.Total = (((mFINIQUITO_.AntiguedadDias) * mCONCEPTOS_.Cap3))
                End If
                '
            End If
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
            '
        End Try

        '
    End Function
    '
    Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        '
        Dim ValorExento As Double
        ' Computes concept 32A. The year figure dias_20 is the captured Cap1, or else
        ' AntiguedadDias / 365, rounded up to the next whole year when the fraction is 0.49 or
        ' more. When dias_20 is positive and the key is "F03" or the worker's Antiguedad is at
        ' least 15, Cap1 becomes dias_20 × Antiguedad × 365, Total becomes that many daily wages,
        ' and any captured values are replaced. The result is wholly taxable.
        Dim dias_20 As Double
        '
        Try
            '
            ValorExento = IIf(mCONCEPTOS("32A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '
            If mCONCEPTOS("32A").Capturado Then
                dias_20 = mCONCEPTOS("32A").Cap1
                mCONCEPTOS("32A").Total = mCONCEPTOS("32A").Cap2
            Else
                dias_20 = mFINIQUITO.AntiguedadDias
                dias_20 /= 365

                ' Example: 548 days give 1.5014, whose fraction 0.5014 is at least 0.49, so the
                ' result is 2. 500 days give 1.3699, whose fraction 0.3699 is smaller, so the
                ' unrounded 1.3699 is kept.
                If (dias_20 - Convert.ToDouble(Decimal.Truncate(dias_20))) >= 0.49 Then
                    dias_20 = Convert.ToDouble(Decimal.Truncate(dias_20) + 1)
                Else
                    dias_20 = mFINIQUITO.AntiguedadDias / 365
                End If
            End If
            '
            If dias_20 > 0 Then

                If mFINIQUITO.ClaveFiniquito = "F03" Then
                    mCONCEPTOS("32A").Cap1 = dias_20 * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1)
                End If

                ' Both conditions can hold; the second block then writes the same values again.
                ' When neither holds, Cap1 and Total stay as captured or as they were.
                If mTRABAJADOR.Antiguedad >= 15 Then
                    mCONCEPTOS("32A").Cap1 = dias_20 * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = (mTRABAJADOR.SueldoDiario * mCONCEPTOS("32A").Cap1)
                End If
                '
            End If
            '
            mCONCEPTOS("32A").Exento = 0
            ' Exento is always 0 here, so Gravado equals Total.
            mCONCEPTOS("32A").Gravado = mCONCEPTOS("32A").Total - mCONCEPTOS("32A").Exento
            '

        Catch ex As Exception
            '
            MessageBox.Show("p_32A_INDEMNIZACION_20_DIAS_AÑO_ : " & ex.Message)
            '
        End Try
        '
    End Function
    '
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Try
            '
            With mCONCEPTOS
                '
                If .Item("32B").Capturado Then
                    ' Only a captured 32B is set, from Cap1; otherwise Total stays as it was.
                    ' Exento and Gravado are not touched here.
                    .Item("32B").Total = .Item("32B").Cap1
                End If

            End With
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
            '
        End Try
        '
    End Function
    '
    Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        '
        Dim ValorExento As Double
        ' Computes concept 33, which pays units of a daily base: SueldoDiario capped at twice the
        ' chosen daily value (UMA_Diario when AplicaUma is "SI"). A captured Cap1 is multiplied by
        ' that base; otherwise a captured Cap2 is the amount, else 0. An uncaptured 33 is computed
        ' only for key "F03", from the finiquito's Antiguedad and PrimaAntiguedad.
        Try
            '
            ValorExento = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '
            If mCONCEPTOS("33").Capturado Then
                If mCONCEPTOS("33").Cap1 <> 0 Then
                    ' Example: a daily value of 100 caps the base at 200. So SueldoDiario 400 with
                    ' Cap1 12 gives 2400, while SueldoDiario 150 gives 1800.
                    If mTRABAJADOR.SueldoDiario > (ValorExento * 2) Then
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * (ValorExento * 2)
                    Else
                        mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS("33").Cap2 <> 0 Then
                    mCONCEPTOS("33").Total = mCONCEPTOS("33").Cap2
                Else
                    mCONCEPTOS("33").Total = 0
                End If

            Else
                If (mFINIQUITO.ClaveFiniquito = "F03") Then
                    '
                    Dim Anios As Double
                    Anios = mFINIQUITO.Antiguedad
                    '
                    If mTRABAJADOR.SueldoDiario > (ValorExento * 2) Then
                        mCONCEPTOS("33").Cap1 = Anios
                        ' Example: base 200, PrimaAntiguedad 12 and Antiguedad 3 give 200 × 12 × 3
                        ' = 7200, with Cap1 set to the 3 years. Other keys leave 33 untouched.
                        mCONCEPTOS("33").Total = (ValorExento * 2) * mFINIQUITO.PrimaAntiguedad * Anios
                    Else
                        mCONCEPTOS("33").Cap1 = Anios
                        mCONCEPTOS("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * Anios
                    End If

                End If
                '

            End If
            '

            '
        Catch ex As Exception
            '
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
            '
        End Try
    End Function
    '
    Function p_40B_PREMIO_PUNTUALIDAD_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 40B takes Cap1 as Total. The Total is then added to PGR1 whether captured or
        ' not, so an amount already in 40B also counts. All of it is taxable.
        Try
            '
            With mCONCEPTOS
                '
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If
                '
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                '
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                '
            End With
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_FIN_ : " & ex.Message)
            '
        End Try

        '
    End Function
    '
    Function p_41A_PREMIO_ASISTENCIA_A_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 41A prefers Cap2 over Cap1 and copies the result into 53E. As with 40B, the
        ' Total is added to PGR1 in every case and is wholly taxable.
        Try
            '
            With mCONCEPTOS
                '
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                    .Item("53E").Total = .Item("41A").Total
                End If
                '
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41A").Total
                '
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
                '
            End With
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_FIN_ : " & ex.Message)
            '
        End Try

        '
    End Function
    '
    Function p_41C_PREMIO_ASISTENCIA_CC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' A captured 41C pays Cap1 days at SueldoDiario and writes the same amount into 40B,
        ' marked wholly taxable. Then 41C's Total is added to PGR1.
        Try
            '
            With mCONCEPTOS
                '
                If .Item("41C").Capturado Then
                    '
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    '
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    '
                End If
                '
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("41C").Total
                '
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
                '
            End With
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_FIN_ : " & ex.Message)
            '
        End Try

        '
    End Function
    '
    Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Computes concept 44. A captured entry takes the first nonzero of Cap1, Cap2 and Cap3, or
        ' 0 if none. Otherwise it is the saldo "54" balance, when present, plus concept 42's
        ' current Total. Either way the whole amount is exempt and EX44 is set to it; p_44A then
        ' adds to EX44, so 44 must run first.
        Try
            '
            With mCONCEPTOS("44")
                '
                If .Capturado Then
                    '
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    '
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total = .Exento
                    '
                Else
                    '
                    'AUTOMATICAMENTE
                    '
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    '
                    .Total += mCONCEPTOS("42").Total
                    ' When saldo "54" is absent, 42 is added onto whatever Total and Exento
                    ' already held.
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total = .Exento
                    '
                End If
                '
            End With
        Catch ex As Exception
            '
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
            '
        End Try
    End Function
    '
    Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Works like p_44, using saldo "54A", except that EX44 is increased rather than set, so
        ' after both steps EX44 is the sum of 44 and 44A. Example: balances of 5000 and 5000 with
        ' 42 at 200 give 5200 each and EX44 of 10400; 42's Total is counted in both.
        Try
            '
            With mCONCEPTOS("44A")
                '
                If .Capturado Then
                    '
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                    '
                    .Exento = .Total
                    mCONCEPTOS("EX44").Total += .Exento
                    '
                Else
                    '
                    'AUTOMATICAMENTE
                    '
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    '
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                    '
                End If
                '
            End With
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
            '
        End Try
    End Function

    '
    Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        ' Computes concept 45, priced per prorated day. Its amount is mirrored into 49 and EX49,
        ' which hold the exempt part; 45 itself gets no Exento or Gravado here.
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        '
        Dim ValeMensual As Double
        '
        Dim Prorrateo As Integer
        '
        Try
            '
            mPERIODO_ = mPERIODO
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            '
            CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)
            CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR_.Clave.Trim, mPERIODO_.Ejercicio, mPERIODO_.MesAcumula)

            'PRORRATEO
            'TOMA LINEAMIENTO TIPO DE NÓMINA (DÍAS PAGADOS)
            If mCONCEPTOS_("DVIG").Total <> 0 And mCONCEPTOS_("DNOM").Total = 0 Then
                ' Prorrateo uses DNOM whenever it is nonzero and falls back to DVIG; when both are
                ' zero it keeps its default of 0. It is an Integer, so fractional day totals are
                ' rounded on assignment.
                Prorrateo = mCONCEPTOS_("DVIG").Total
            ElseIf mCONCEPTOS_("DVIG").Total = 0 And mCONCEPTOS_("DNOM").Total <> 0 Then
                Prorrateo = mCONCEPTOS_("DNOM").Total
            ElseIf mCONCEPTOS_("DVIG").Total <> 0 And mCONCEPTOS_("DNOM").Total <> 0 Then
                Prorrateo = mCONCEPTOS_("DNOM").Total
            End If

            ' Example: DVIG 10, DNOM 0, SEPD 2 and DPEND 1 give 13 days.
            Prorrateo = Prorrateo + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total

            ValeMensual = IIf(mCONCEPTOS_("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            ' Multiplying by 30 and dividing by 30 cancel out, so the cap is one daily value per
            ' prorated day: 100 × 13 = 1300.
            ValeMensual = (ValeMensual / 30) * Prorrateo

            Dim ValeDespensa, ValeDespensaExento As Double

            ValeDespensa = 0
            mCONCEPTOS_("45").Total = ValeDespensa

            '---------------------------------VALES DE DESPENSA ASISGNADOS MANUALMENTE--------------------------------
            If mCONCEPTOS_("45").Capturado Then

                ' A captured Cap1 is taken as the amount and is wholly exempt in 49, with no cap
                ' applied.
                ValeDespensa = mCONCEPTOS_("45").Cap1
                mCONCEPTOS_("45").Total = ValeDespensa
                mCONCEPTOS_("49").Total = mCONCEPTOS_("45").Total
                mCONCEPTOS_("EX49").Total = ValeDespensa
                mCONCEPTOS_("49").Exento = ValeDespensa
                mCONCEPTOS_("49").Gravado = mCONCEPTOS_("49").Total - mCONCEPTOS_("49").Exento

            Else
                Dim ValeDespensaSp_Cp As Double
                ' Worker types whose first character is "S" use ValesDespensaSp; all others use
                ' ValesDespensaCp.
                If Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "S" Then
                    ValeDespensaSp_Cp = gPARAMS02.ValesDespensaSp
                Else
                    ValeDespensaSp_Cp = gPARAMS02.ValesDespensaCp
                End If

                ' Example: SueldoDiario 400, 13 days and a factor of 0.1 give 520, under the 1300
                ' cap, so all 520 is exempt. At a factor of 0.3 the amount is 1560, of which 1300
                ' is exempt and 260 taxable.
                ValeDespensa = mTRABAJADOR_.SueldoDiario * Prorrateo * ValeDespensaSp_Cp
                '
                mCONCEPTOS_("45").Total = ValeDespensa
                '
                ValeDespensaExento = IIf(mCONCEPTOS_("45").Total <= ValeMensual, mCONCEPTOS_("45").Total, ValeMensual)
                mCONCEPTOS_("49").Total = mCONCEPTOS_("45").Total
                mCONCEPTOS_("EX49").Total = ValeDespensaExento
                mCONCEPTOS_("49").Exento = ValeDespensaExento
                mCONCEPTOS_("49").Gravado = mCONCEPTOS_("49").Total - mCONCEPTOS_("49").Exento
            End If
            '
        Catch ex As Exception
            '
            MessageBox.Show("p_45_ValesDespensa_FIN " & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
            '
        End Try

        '
    End Function
    '
    Function p_45A_ComplementoVales_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Computes concept 45A. A captured Cap2 is paid as given. Otherwise a captured Cap1 is
        ' treated as a monthly amount, prorated over the day count below and capped at 30 daily
        ' values rounded to a whole number. An uncaptured 45A stays at 0. The amount is added to
        ' PGR1 and is wholly taxable.
        Try
            '
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mPERIODO_ As CLS_PERIODO
            '
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mANUALES_ = mANUALES
            mPERIODO_ = mPERIODO
            '
            Dim DiasMes As Double
            Dim Prorrateo As Double
            Dim MontoPP As Double
            '
            mCONCEPTOS_("45A").Total = 0
            '
            mTRABAJADOR_.LoadKardexBasico()
            '
            DiasMes = DateTime.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))

            ' Days = DVIG + DVAC + SEPD + DPEND − DAUS + DIASO, all from this run's concepts, so
            ' those counters must already be filled.
            Prorrateo = mCONCEPTOS_("DVIG").Total() + mCONCEPTOS_("DVAC").Total() + mCONCEPTOS_("SEPD").Total + mCONCEPTOS_("DPEND").Total
            Prorrateo -= mCONCEPTOS_("DAUS").Total
            Prorrateo += mCONCEPTOS_("DIASO").Total()

            MontoPP = mANUALES_("DVIG").AcumuladoMensual() + mANUALES_("DVAC").AcumuladoMensual + mANUALES_("SEPD").AcumuladoMensual + mANUALES_("DPEND").AcumuladoMensual
            MontoPP -= mANUALES_("DAUS").AcumuladoMensual
            MontoPP += mANUALES_("DIASO").AcumuladoMensual()

            Dim ValeDespensaExento As Double
            ValeDespensaExento = IIf(mCONCEPTOS_("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
            ' Example: a daily value of 103.74 × 30 = 3112.2, which rounds to 3112. Math.Round
            ' rounds halves to even.
            ValeDespensaExento = Math.Round(ValeDespensaExento, 0)

            If mCONCEPTOS_("45A").Capturado() Then
                If mCONCEPTOS_("45A").Cap2 <> 0 Then
                    mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap2
                Else
                    ' Example: Cap1 3000 over 15 days gives 3000 / 30 × 15 = 1500, under the 3112
                    ' cap. Over 40 days it would give 4000 and be cut to 3112. A Cap2 amount
                    ' bypasses the cap.
                    mCONCEPTOS_("45A").Total = mCONCEPTOS_("45A").Cap1 / 30 * Prorrateo
                    If mCONCEPTOS_("45A").Total > ValeDespensaExento Then
                        mCONCEPTOS_("45A").Total = ValeDespensaExento
                    End If

                End If

            End If
            '
            mCONCEPTOS_("PGR1").Total = mCONCEPTOS_("PGR1").Total + mCONCEPTOS_("45A").Total
            '
            mCONCEPTOS_("45A").Exento = 0
            mCONCEPTOS_("45A").Gravado = mCONCEPTOS_("45A").Total - mCONCEPTOS_("45A").Exento
            '
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    '
    '
    Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '
        Dim mCONCEPTOS_ As CLS_CONCEPTO
        '
        Try
            '
            mCONCEPTOS_ = mCONCEPTOS("49Y")
            '
            If mCONCEPTOS_.Capturado Then
                '
                mCONCEPTOS_.Total = mCONCEPTOS_.Cap1
                '
            ElseIf mSALDOS("64") IsNot Nothing Then
                '
                mCONCEPTOS_.Total = mSALDOS("64").Saldo
                '
            End If
            '
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    '
    Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                         ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)


        ' Concept 49Z is set only when captured, from Cap1; otherwise its Total is left as it was.
        Dim mCONCEPTOS_ As CLS_CONCEPTO
        '
        Try
            '
            mCONCEPTOS_ = mCONCEPTOS("49Z")
            '
            If mCONCEPTOS_.Capturado Then
                '
                mCONCEPTOS_.Total = mCONCEPTOS_.Cap1
                '
            End If


        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try

    End Function
    '
    Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal AplicaPagoSubs As Boolean)
        '
        Try
            '
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)

        Catch ex As Exception
            ' CalculaISRFiniquitoIncisoC does the work; errors it throws are shown here and not
            ' passed on. The function is Overridable, so a derived class can replace the whole
            ' step.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try
        '
    End Function
    '
    Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, _
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Try
            '
            With mCONCEPTOS
                '
                If .Item("53").Capturado Then
                    ' A captured 53 takes Cap1; otherwise it mirrors 45's Total, and a negative 45
                    ' gives 0.
                    .Item("53").Total = .Item("53").Cap1
                ElseIf .Item("45").Total < 0 Then
                    .Item("53").Total = 0
                Else
                    .Item("53").Total = .Item("45").Total
                End If
                '
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '
    Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '
        Dim mCONCEPTOS_ As CLS_CONCEPTO
        ' Computes concept 54B. A captured entry takes the first nonzero Cap. Otherwise, when
        ' saldo "54" exists, it is the balances of "54" and "54A" plus twice concept 42, less what
        ' 54B already accumulated this year. Example: 5000 + 5000 + 2 × 200 − 1000 = 9400. Without
        ' saldo "54" the Total is left as it was.
        Dim mCONCEPTOSS_ As CLS_COLLECTION_CONCEPTOS
        Dim FondoAnual As Double
        '
        Try
            '
            FondoAnual = mANUALES("54B").AcumuladoAnual
            mCONCEPTOS_ = mCONCEPTOS("54B")
            mCONCEPTOSS_ = mCONCEPTOS
            '
            If mCONCEPTOS_.Capturado Then
                '
                If mCONCEPTOS_.Cap1 <> 0 Then
                    mCONCEPTOS_.Total = mCONCEPTOS_.Cap1
                ElseIf mCONCEPTOS_.Cap2 <> 0 Then
                    mCONCEPTOS_.Total = mCONCEPTOS_.Cap2
                ElseIf mCONCEPTOS_.Cap3 <> 0 Then
                    mCONCEPTOS_.Total = mCONCEPTOS_.Cap3
                Else
                    mCONCEPTOS_.Total = 0
                End If
                '
            Else
                '
                If mSALDOS("54") IsNot Nothing Then
                    mCONCEPTOS_.Total = mSALDOS("54").Saldo + mSALDOS("54A").Saldo + (mCONCEPTOSS_("42").Total() * 2) - FondoAnual
                End If
                '
            End If

        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    '
    '
    Function d_58_CUOTA_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '
        Dim ValorMaxFac As Double
        ' Concept 58 starts at 0 and a captured Cap1 wins. Otherwise, only when DVIG is nonzero
        ' and CategoriaFactor is "S", it is CuotaSindicalMonto when that is set, or else 3% of
        ' SueldoDiario per day.
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        '
        Try
            '
            mCONCEPTOS_ = mCONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            '
            ValorMaxFac = IIf(mCONCEPTOS_("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '
            mCONCEPTOS_("58").Total = 0
            '
            If mCONCEPTOS_("58").Capturado Then
                mCONCEPTOS_("58").Total = mCONCEPTOS_("58").Cap1
            ElseIf mCONCEPTOS_("DVIG").Total <> 0 Then
                If (mTRABAJADOR_.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0) Then
                    mCONCEPTOS_("58").Total = gPARAMS02.CuotaSindicalMonto
                ElseIf (mTRABAJADOR_.CategoriaFactor.Trim = "S") Then
                    Dim Dias As Double
                    ' Days = DVIG + DPEND − DAUS. Example: 400 × 0.03 × 14 = 168.
                    Dias = mCONCEPTOS_("DVIG").Total + mCONCEPTOS_("DPEND").Total - mCONCEPTOS_("DAUS").Total
                    mCONCEPTOS_("58").Total = mTRABAJADOR_.SueldoDiario * 0.03 * Dias
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_FIN_ : " & ex.Message)
        End Try

    End Function
    '
    Function d_58A_SEGURO_VIDA_CROC_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Concept 58A applies only for company keys "009" or "012", CategoriaFactor "S" and a DNOM
        ' of at least 1. A captured Cap1 wins; otherwise the month's accumulated 58A is topped up
        ' to 69, so 40 already taken gives 29. At 69 or more, Total is not written.
        Try
            '
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            '
            mCONCEPTOS_ = mCONCEPTOS
            mANUALES_ = mANUALES
            mTRABAJADOR_ = mTRABAJADOR
            '
            If (mTRABAJADOR_.ClaveCompania.Trim = "009" Or mTRABAJADOR_.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR_.CategoriaFactor.Trim = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                '
                If mCONCEPTOS_("58A").Capturado Then
                    mCONCEPTOS_("58A").Total = mCONCEPTOS_("58A").Cap1
                ElseIf mANUALES_("58A").AcumuladoMensual < 69 Then
                    mCONCEPTOS_("58A").Total = 69 - mANUALES_("58A").AcumuladoMensual
                End If

            End If
            '
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_FIN_ : " & ex.Message)
        End Try

        '
    End Function
    '
    Function d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Same scheme as 58A, with a monthly ceiling of 5: 2 already taken gives 3.
        Try
            '
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            '
            mCONCEPTOS_ = mCONCEPTOS
            mANUALES_ = mANUALES
            mTRABAJADOR_ = mTRABAJADOR
            '
            If (mTRABAJADOR_.ClaveCompania.Trim = "009" Or mTRABAJADOR_.ClaveCompania.Trim = "012") AndAlso mTRABAJADOR_.CategoriaFactor.Trim = "S" And mCONCEPTOS_("DNOM").Total >= 1 Then
                '
                If mCONCEPTOS_("58B").Capturado Then
                    mCONCEPTOS_("58B").Total = mCONCEPTOS_("58B").Cap1
                ElseIf mANUALES_("58B").AcumuladoMensual < 5 Then
                    mCONCEPTOS_("58B").Total = 5 - mANUALES_("58B").AcumuladoMensual
                End If

            End If
            '
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_FIN_ : " & ex.Message)
        End Try

        '
    End Function
    '
    Function d_66_SEGURO_VIVIENDA_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Concept 66 is charged only when concept 56 has a nonzero Total in this run, so 56 must
        ' be computed first. A captured Cap1 wins. Otherwise the bimonthly accumulation is topped
        ' up to PolizaSeguroInfonavit (a policy of 15 with 10 accumulated gives 5), and the charge
        ' is 0 once that is reached.
        Try
            '
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS
            '
            mCONCEPTOS_ = mCONCEPTOS
            mANUALES_ = mANUALES
            '
            If mCONCEPTOS_("56").Total <> 0 Then
                '
                If mCONCEPTOS_("66").Capturado Then

                    mCONCEPTOS_("66").Total = mCONCEPTOS_("66").Cap1

                ElseIf mANUALES_("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then

                    mCONCEPTOS_("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES_("66").AcumuladoBimestral

                Else
                    mCONCEPTOS_("66").Total = 0
                End If
                '
            Else
                mCONCEPTOS_("66").Total = 0
            End If
            '
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_FIN_ : " & ex.Message)
        End Try

    End Function
    '
    '
    Overridable Function c_DINCAP_DiasIncapacidadEGFIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        ' A captured DINCAP uses Cap1 as given. Otherwise the function counts type 'I' absence
        ' rows in a window: the cut-off dates when TipoCorteIncapacidades is "A", and the period
        ' dates otherwise.
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim FechaInicio, FechaFin As Date
        Dim MyDataTable As DataTable
        Dim vFiltroT As String
        Dim Valor As Integer
        '
        Try
            '
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            Valor = 0

            If mCONCEPTOS_("DINCAP").Capturado Then
                mCONCEPTOS_("DINCAP").Total = mCONCEPTOS_("DINCAP").Cap1
            Else
                '
                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                    FechaInicio = mPERIODO_.FechaCorteInicial
                    FechaFin = mPERIODO_.FechaCorteFinal
                Else
                    FechaInicio = mPERIODO_.FechaInicial
                    FechaFin = mPERIODO_.FechaFinal
                End If
                '
                If mTRABAJADOR_.FechaUltimoMov >= FechaInicio And mTRABAJADOR_.FechaUltimoMov <= FechaFin Then FechaInicio = mTRABAJADOR_.FechaUltimoMov
                '
                MyDataTable = mTRABAJADOR_.GetAusentismos()
                ' The window start has already moved to FechaUltimoMov when that date falls inside
                ' the window. Each 'I' row from start to end inclusive counts as one day, and when
                ' no table is returned the count is 0.
                If MyDataTable IsNot Nothing Then
                    '
                    vFiltroT = "(fecha_ausentismo>=#" + Format(FechaInicio, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + _
                                                        Format(FechaFin, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('I'))"
                    Valor = MyDataTable.Select(vFiltroT).Length
                    '
                End If
                mCONCEPTOS_("DINCAP").Total = Valor

            End If

        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEGFIN : " & ex.Message)
        End Try
    End Function
    '
    Overridable Function c_DIASF_DiasFaltaInjustificada_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                             ByVal mPERIODO As CLS_PERIODO, _
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' A captured DIASF uses Cap1. When not captured and PagoVigencia is "NO", the count is
        ' taken from gdtFALTAS rows whose cve146 equals the worker key, capped at 6 for
        ' ClaveTipoNomina "1". With any other PagoVigencia, an uncaptured Total is left as it was.
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim mPERIODO_ As CLS_PERIODO
        Dim FechaInicio, FechaFin As Date
        Dim Valor As Integer
        '
        Try
            '
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            Valor = 0

            If mCONCEPTOS_("DIASF").Capturado Then
                mCONCEPTOS_("DIASF").Total = mCONCEPTOS_("DIASF").Cap1
                '
            ElseIf gPARAMS02.PagoVigencia = "NO" Then
                '
                Dim vFiltroT As String

                If gPARAMS02.TipoCorteAusentismo = "A" Then
                    FechaInicio = mPERIODO_.FechaCorteInicial
                    FechaFin = mPERIODO_.FechaCorteFinal
                Else
                    FechaInicio = mPERIODO_.FechaInicial
                    FechaFin = mPERIODO_.FechaFinal
                End If

                If mTRABAJADOR_.FechaUltimoMov >= FechaInicio And mTRABAJADOR_.FechaUltimoMov <= FechaFin Then FechaInicio = mTRABAJADOR_.FechaUltimoMov

                ' Apostrophes in the key are doubled so it stays a valid literal; each matching
                ' row counts as one.
                vFiltroT = "(cve146='" + Replace(mTRABAJADOR_.Clave.Trim, "'", "''") + "')"
                Valor = gdtFALTAS.Select(vFiltroT).Length

                ' Example: 8 rows give 6 for payroll type "1" and 8 for any other type.
                If mTRABAJADOR_.ClaveTipoNomina.Trim = "1" And Valor > 6 Then Valor = 6
                '
                mCONCEPTOS_("DIASF").Cap1 = Valor
                mCONCEPTOS_("DIASF").Total = Valor
            End If

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada_FIN : " & ex.Message)
        End Try
    End Function
    '
    Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                            ByVal mPERIODO As CLS_PERIODO, _
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        ' DVIG uses Cap1 when that is nonzero or captured. Otherwise it is days worked less DVAC,
        ' with one limit: when PagoConfianza is on, the worker type is not "SA", the period
        ' IsMesFin, period Dias is at least 15 and DiasTrabajados is over 15, it is 15 − DVAC.
        ' Negative results become 0. DVAC must be set before this runs.
        Dim mPERIODO_ As CLS_PERIODO
        Dim mTRABAJADOR_ As CLS_TRABAJADORc
        '
        Try
            '
            mTRABAJADOR_ = mTRABAJADOR
            mPERIODO_ = mPERIODO
            mCONCEPTOS_ = mCONCEPTOS
            '
            'REALIZA EL CALCULO NORMAL (CON LA FORMULA)
            '
            If mCONCEPTOS_("DVIG").Cap1 <> 0 Or mCONCEPTOS_("DVIG").Capturado Then
                mCONCEPTOS_("DVIG").Total = mCONCEPTOS_("DVIG").Cap1
            Else
                If gPARAMS02.PagoConfianza Then

                    If mTRABAJADOR_.TipoTrabajador.Trim <> "SA" And mPERIODO_.IsMesFin Then
                        If mPERIODO_.Dias >= 15 And mTRABAJADOR_.DiasTrabajados > 15 Then
                            ' Example: DiasTrabajados 16 and DVAC 3 give 12, not 13.
                            mCONCEPTOS_("DVIG").Total = 15 - mCONCEPTOS_("DVAC").Total
                        Else
                            mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                        End If

                    Else
                        mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                    End If

                Else
                    mCONCEPTOS_("DVIG").Total = mTRABAJADOR_.DiasTrabajados - mCONCEPTOS_("DVAC").Total
                End If
            End If
            '
            If mCONCEPTOS_("DVIG").Total < 0 Then
                mCONCEPTOS_("DVIG").Total = 0
            End If
            '
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR_.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    '
    Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        ' Counts absence rows of types F, I, O, P, R, S and PE between the period's cut-off dates,
        ' stores the count in DAUS and subtracts it from DVIG, floored at 0. Calling it twice in
        ' one run subtracts twice, so it must run once, after DVIG.
        Dim mPERIODO_ As CLS_PERIODO
        '
        Try
            '
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim Fecha_Inicial, Fecha_Final As Date
            '
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO


            '
            '09090909
            Dim MesPeriodoAnterior As Integer
            Dim EjercicioPeriodoAnterior As Integer
            '
            MesPeriodoAnterior = CInt(mPERIODO_.FechaCorteFinal.Month.ToString()) - 1
            EjercicioPeriodoAnterior = mPERIODO_.FechaCorteFinal.Year.ToString()

            ' Month 1 wraps to month 12 of the previous year: a cut-off ending in month 1 gives
            ' month 12 and the year minus 1.
            If MesPeriodoAnterior <= 0 Then
                MesPeriodoAnterior = 12
                EjercicioPeriodoAnterior = EjercicioPeriodoAnterior - 1
            End If

            Fecha_Inicial = "23/" & MesPeriodoAnterior & "/" & EjercicioPeriodoAnterior
            Fecha_Final = "22/" + mPERIODO_.FechaCorteFinal.Month.ToString + "/" + mPERIODO_.FechaCorteFinal.Year.ToString
            '


            Dim dt_Aust As DataTable
            Dim vFiltroT As String
            ' Valor starts at 0, so DAUS is 0 when no absence table is returned.
            Dim Valor As Integer

            dt_Aust = mTRABAJADOR_.GetAusentismos()

            If Not (dt_Aust Is Nothing) Then
                vFiltroT = "(fecha_ausentismo>=#" + Format(mPERIODO_.FechaCorteInicial, "MM/dd/yyyy") + "#) AND (fecha_ausentismo<=#" + _
                                                      Format(mPERIODO_.FechaCorteFinal, "MM/dd/yyyy") + "#) AND (tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                Valor = dt_Aust.Select(vFiltroT).Length
            End If

            mCONCEPTOS_("DAUS").Total = 0
            mCONCEPTOS_("DAUS").Total = Valor

            ' Example: DVIG 15 with 3 absences leaves 12; 20 absences would give −5, which is
            ' raised to 0.
            mCONCEPTOS_("DVIG").Total -= mCONCEPTOS_("DAUS").Total

            If mCONCEPTOS_("DVIG").Total < 0 Then
                mCONCEPTOS_("DVIG").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    '
    Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        '
        Dim NetoRedondeado As Double
        ' The net pay PERC − DEDU is rounded to a whole amount. The rounding difference goes to
        ' REDO and is added to DEDU, so PERC − DEDU still equals the new TOTA.
        Dim NetoFraccion As Double
        '
        Try
            '
            mCONCEPTOS_ = mCONCEPTOS
            '
            mCONCEPTOS_("TOTA").Total = mCONCEPTOS_("PERC").Total - mCONCEPTOS_("DEDU").Total
            '
            NetoRedondeado = Math.Round(mCONCEPTOS_("TOTA").Total, 0)
            ' Example: 800.60 rounds to 801, a fraction of −0.40, so DEDU drops by 0.40. 800.50
            ' rounds to 800 under Math.Round's half-to-even rule, a fraction of 0.50, so DEDU
            ' rises by 0.50.
            NetoFraccion = mCONCEPTOS_("TOTA").Total - NetoRedondeado
            '
            NetoFraccion = Math.Round(NetoFraccion, 2)
            '
            mCONCEPTOS_("REDO").Total = NetoFraccion
            mCONCEPTOS_("TOTA").Total = NetoRedondeado
            mCONCEPTOS_("DEDU").Total += mCONCEPTOS_("REDO").Total
            '
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    '
    Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '
        Try
            '
            Call EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
        Catch ex As Exception
            ' Errors from EXENTOS_INDEMNIZACION_G_ are shown and not passed on.
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement in a fixed order. First come day counts, then earnings, then
    ''' totals and taxable base, then tax and deductions, then provisions, then final totals. Each
    ''' step reads values written by earlier ones. The outer catch only sees exceptions the inner
    ''' functions do not catch themselves or rethrow, and passes them on.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                          ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                          ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                          ByVal mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)

        ' The steps defined in this class catch and show their own errors, so a failing step does
        ' not stop the run; later steps use whatever values it left.
        Try

            '*****************************************************************************************************************
            ' C O N T R O L  D E  F A L T A S,  A U S E N T I S M O S  Y  O T R O S  V A L O R E S  D E S D E  C A P T U R A  .
            '*****************************************************************************************************************
            Call c_DIASF_DiasFaltaInjustificada_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Day counters come first, because the earnings below read DVIG, DVAC, DAUS, DNOM,
            ' SEPD and DPEND.
            Call c_DINCAP_DiasIncapacidadEGFIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Vacation days are counted before DVIG and DNOM.
            Call c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            'CALCULA SABADO DE PAGO
            If mPERIODO.Categoria.Trim = "SEMANAL" Then
                ' Only "SEMANAL" periods get a SEPD count here; other categories keep whatever
                ' SEPD already holds, and the voucher steps add SEPD into their day counts.
                Call c_SEPD_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            End If

            Call p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_02P_PermisoPaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '
            Call p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_06_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            '
            'calcula cada una de las percepciones
            Call p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            Call p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 20A must come before 21: it fills DVAC and can mark 21 as captured with the vacation
            ' days, which decides how 21 is computed.
            Call p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The aguinaldo cap reads EX30 from mANUALES, the yearly accumulations.
            Call p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            Call p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            Call p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Runs after 32, 32A, 32B and 33 so their Totals are in place before the exempt split;
            ' 32 and 32B leave Exento and Gravado unset.
            Call c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call p_40_PremioPuntualidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_41_PremioAsistencia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            ' 44 sets EX44 and 44A adds to it, so this order must stay.
            Call p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            Call p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' The vouchers read DVIG, DNOM, SEPD and DPEND filled by the counters above.
            Call p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            Call p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call c_49_PREVISION_SOCIAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'CAJA
            Call p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            ' 49Y takes a captured Cap1, or else the saldo "64" balance when present.
            Call p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            Call p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The totals of earnings, exempt parts and taxable base are built only after all
            ' earning steps have run.
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            Call fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")
            ' The finiquito's AplicaPagoSubs flag is passed through to the tax step.
            Call d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)
            Call d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            Call d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            Call d_53_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            Call d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' 56 runs only when DVIG is positive; d_66_SEGURO_VIVIENDA_FIN_ below also needs 56's
            ' Total to be nonzero, or it charges 0.
            If mCONCEPTOS("DVIG").Total > 0 Then
                Call d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            End If
            Call d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            Call d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            If mCONCEPTOS("DVIG").Total > 0 Then
                Call d_66_SEGURO_VIVIENDA_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End If

            Call d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'PROVISIONES
            Call c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            Call c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The provision steps run after all deductions.
            Call c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '
            Call c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed a second time just above, after the deduction and provision steps,
            ' and DEDU now sums all deductions.
            Call c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '--
            Call c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            Call c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw with no argument passes the same exception on to the caller, with its original
            ' stack trace, after the message is shown.
            Throw
        End Try
    End Sub

End Class
