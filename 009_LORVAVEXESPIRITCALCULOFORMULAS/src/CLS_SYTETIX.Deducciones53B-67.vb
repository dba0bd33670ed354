' Computes a worker's payroll deductions for one period by writing Total, Saldo, capture and tax
' fields on entries of a concept collection keyed by string codes. Nearly every method follows the
' same shape: when an entry is marked Capturado, an entered amount from Cap1 (or the first
' non-zero of Cap1 to Cap3) becomes its Total; otherwise the amount is derived from other entries,
' from balance records in mSALDOS, from yearly or bimonthly accumulations in mANUALES, or from
' worker, period and gPARAMS02 values. Several methods read totals that must already be computed,
' such as "PERC", "42", the day-count keys, and "65" (which d_66 reads). Each method catches its
' own exceptions and shows them in a message box instead of rethrowing, so the run continues with
' whatever values were already assigned.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports MINETRA.CORE_CLASS
Imports MINETRA.VISUAL_CLASS
Imports MINETRA.SQL_CLASS
Imports MINETRA.CORE_MODULO
Imports MINETRA.VISUAL_MODULO

Partial Public Class CLS_SYTETIX
    Implements I_FORMULARIO

    '************************************************************************************************************************************************************
    '                   CALCULOS PELDADOR
    '************************************************************************************************************************************************************

    Public Overridable Function d_53B_CUOTA_EXTRA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' For "53B", an entered amount wins: Total becomes Cap1, which is 0 when nothing was
        ' entered. Otherwise a flat 2.5 is charged only when "PERC" is positive and the worker
        ' type is SA or SB. In every other case Total is left as it was, not reset to zero.
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado = True Then
                    If .Item("53B").Cap1 <> 0 Then
                        .Item("53B").Total = .Item("53B").Cap1
                    Else
                        .Item("53B").Total = 0
                    End If
                Else

                    ' "PERC" must already hold this period's total; with zero or negative "PERC"
                    ' no amount is assigned.
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        ' Or evaluates both comparisons, so TipoTrabajador is trimmed twice; if it
                        ' is Nothing, Trim throws and the Catch below reports it.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("53B").Total = 2.5
                        End If
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Keeps "54" and "54A" equal. A captured non-zero Cap1 goes into both, a captured zero
        ' Cap1 leaves both untouched, and an uncaptured entry makes both copy the Total of "42".
        ' The saldo and annual collections are accepted but not read here.
        Try
            With mCONCEPTOS
                If .Item("54").Capturado = True Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' "42" must be calculated before this method runs, or both entries copy a
                    ' stale or zero value.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54D_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured "54D" gets a Total (its Cap1, zero included); an uncaptured entry keeps
        ' whatever Total it already had.
        Try
            With mCONCEPTOS
                If .Item("54D").Capturado = True Then
                    .Item("54D").Total = .Item("54D").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A captured "54B" takes Cap1, or 0 when Cap1 is zero; an uncaptured "54B" is not touched,
        ' so no amount is ever derived for it here.
        Try
            With mCONCEPTOS
                If .Item("54B").Capturado = True Then
                    If .Item("54B").Cap1 <> 0 Then
                        .Item("54B").Total = .Item("54B").Cap1
                    Else
                        .Item("54B").Total = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54C_FONDO_AHORRO_DIC(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A captured "54C" takes Cap1 only when it is non-zero. Otherwise the period amount copies
        ' "42", and Saldo becomes the running annual total including this period.
        Try
            With mCONCEPTOS
                If .Item("54C").Capturado = True Then
                    If .Item("54C").Cap1 <> 0 Then
                        .Item("54C").Total = .Item("54C").Cap1
                    End If
                Else
                    .Item("54C").Total = .Item("42").Total

                    ' Item is expected to return Nothing for a missing key, which this check
                    ' relies on. For example, AcumuladoAnual 1,200 with a period Total of 150
                    ' gives Saldo 1,350; with no annual entry Saldo is just 150.
                    If Not mANUALES.Item("54C") Is Nothing Then
                        .Item("54C").Saldo = mANUALES.Item("54C").AcumuladoAnual + .Item("54C").Total
                    Else
                        .Item("54C").Saldo = .Item("54C").Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DIC : " & ex.Message)
        End Try
    End Function

    Public Function d_55_SOLO_POR_AYUDAR(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capturado is not consulted for "55": Total is the first non-zero of Cap1, Cap2, Cap3, so
        ' Cap1 0, Cap2 80, Cap3 50 gives 80. With all three zero, Total keeps its prior value.
        Try
            With mCONCEPTOS
                If .Item("55").Cap1 <> 0 Then
                    .Item("55").Total = .Item("55").Cap1
                ElseIf .Item("55").Cap2 <> 0 Then
                    .Item("55").Total = .Item("55").Cap2
                ElseIf .Item("55").Cap3 <> 0 Then
                    .Item("55").Total = .Item("55").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_SOLO_POR_AYUDAR() : " & ex.Message)
        End Try
    End Function

    Public Function d_56_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The nested With blocks add nothing here, since every member is fully qualified. A
        ' captured "56" takes Cap1; otherwise the amount comes from
        ' CLS_CONCEPTO.CalculaPensionAlimenticia.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("56").Capturado = True Then
                            mCONCEPTOS.Item("56").Total = mCONCEPTOS.Item("56").Cap1
                        Else
                            ' Called on the worker before the shared calculation is made, on every
                            ' uncaptured run.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Passes company, worker, payroll type and period keys, then the
                            ' Totals of "PERC", "51", "51A" and "52", six literal zeros, and
                            ' "NOGR"; all of those entries must be computed before this deduction.
                            mCONCEPTOS.Item("56").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, _
                                                                                mCONCEPTOS.Item("PERC").Total, _
                                                                                mCONCEPTOS.Item("51").Total, _
                                                                                mCONCEPTOS.Item("51A").Total, _
                                                                                mCONCEPTOS.Item("52").Total, _
                                                                                0, 0, 0, 0, 0, 0, _
                                                                                mCONCEPTOS.Item("NOGR").Total)
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' A captured "57" takes the first non-zero of Cap1 to Cap3; with all three zero, Total is
        ' unchanged. Otherwise the deduction is built from every "57" record in mSALDOS, and a
        ' Nothing collection simply leaves Total at 0.
        Try
            With mCONCEPTOS
                If .Item("57").Capturado = True Then
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' Total is reset because the loop adds to it with +=, so a value left from an
                    ' earlier run would otherwise be counted again.
                    .Item("57").Total = 0
                    If mSALDOS IsNot Nothing Then
                        Dim mSALDO As CLS_SALDOS
                        Dim _saldo As Double

                        For Each mSALDO In mSALDOS
                            If mSALDO.ClaveConcepto = "57" Then
                                ' The full Descuento is taken while it leaves a positive
                                ' remainder; otherwise only the outstanding Saldo is taken and the
                                ' new Saldo is 0. For example, Saldo 500 and Descuento 200 adds
                                ' 200 and leaves 300, while Saldo 150 and Descuento 200 adds 150
                                ' and leaves 0.
                                _saldo = mSALDO.Saldo - mSALDO.Descuento
                                .Item("57").Total += IIf(_saldo > 0, mSALDO.Descuento, mSALDO.Saldo)
                                .Item("57").Saldo = IIf(_saldo > 0, _saldo, 0)
                                ' Total accumulates over all matching records, but Saldo and Cap1
                                ' to Cap3 are overwritten on each match. With several records,
                                ' they describe the last one, while Cap2 mirrors the running
                                ' Total.
                                .Item("57").Cap1 = mSALDO.MontoTotal
                                .Item("57").Cap2 = .Item("57").Total
                                .Item("57").Cap3 = .Item("57").Saldo
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_60_PRESTAMO_FA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        ' Same rules as the "57" method, applied to "60" records of mSALDOS. A captured entry
        ' takes its first non-zero Cap; otherwise the Total is reset and rebuilt from the
        ' balances, with the last matching record filling Saldo and the Cap fields.
        Try
            With mCONCEPTOS
                If .Item("60").Capturado = True Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                Else
                    .Item("60").Total = 0
                    If mSALDOS IsNot Nothing Then
                        Dim mSALDO As CLS_SALDOS
                        Dim _saldo As Double

                        For Each mSALDO In mSALDOS
                            If mSALDO.ClaveConcepto = "60" Then
                                _saldo = mSALDO.Saldo - mSALDO.Descuento
                                .Item("60").Total += IIf(_saldo > 0, mSALDO.Descuento, mSALDO.Saldo)
                                .Item("60").Saldo = IIf(_saldo > 0, _saldo, 0)
                                .Item("60").Cap1 = mSALDO.MontoTotal
                                .Item("60").Cap2 = .Item("60").Total
                                .Item("60").Cap3 = .Item("60").Saldo
                            End If
                        Next
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_PRESTAMO_FA_ : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_61_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured "61" takes the first non-zero of Cap1 to Cap3. Otherwise, with a positive
        ' "PERC", SA and SB workers are charged gPARAMS02.SeguroVidaSindicato and all other types
        ' 0. A zero "PERC" leaves Total unchanged.
        Try
            With mCONCEPTOS
                If .Item("61").Capturado = True Then
                    If .Item("61").Cap1 <> 0 Then
                        .Item("61").Total = .Item("61").Cap1
                    ElseIf .Item("61").Cap2 <> 0 Then
                        .Item("61").Total = .Item("61").Cap2
                    ElseIf .Item("61").Cap3 <> 0 Then
                        .Item("61").Total = .Item("61").Cap3
                    End If
                Else
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                            .Item("61").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            .Item("61").Total = 0
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    Public Function d_62_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Same rule as "54B", applied to "62": only a captured entry is written, with Cap1 or 0.
        Try
            With mCONCEPTOS
                If .Item("62").Capturado = True Then
                    If .Item("62").Cap1 <> 0 Then
                        .Item("62").Total = .Item("62").Cap1
                    Else
                        .Item("62").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_64A_PTMO_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        ' Writes the "63" entry: when captured it takes Cap1 or 0, and when not captured it is
        ' left untouched.
        Try
            With mCONCEPTOS
                If .Item("63").Capturado = True Then
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PTMO_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes "65" from the worker's credit settings, scaled by a day count taken from other
        ' concept totals or, when the credit started inside the period, from calendar dates. The
        ' day-count concepts must be computed first, and each count is stored as Integer, so
        ' fractional totals are rounded.
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDiasNomina As Integer = mCONCEPTOS.Item("DVIG").Total
                        Dim mDiasTrabajados As Integer
                        Dim mDiasDescanso As Integer = mCONCEPTOS.Item("DVAC").Total
                        Dim mDiasFaltas As Integer
                        Dim mDiasIncapacidades As Integer = mCONCEPTOS.Item("DAUS").Total
                        Dim mDiasFaltasM As Integer = mCONCEPTOS.Item("DICG").Total
                        Dim mDiasFestivosP As Integer = mCONCEPTOS.Item("DIPE").Total
                        mDiasFaltas = mCONCEPTOS.Item("DPEND").Total
                        Dim mDiasIncapacidadF As Integer = mCONCEPTOS.Item("DINCAP").Total
                        Dim mDIASM As Integer = mCONCEPTOS.Item("DIASM").Total
                        Dim mDiasIncapacidadT As Integer = mCONCEPTOS.Item("DIAST").Total
                        ' Adds the "DVIG", "DVAC", "DPEND" and "DICG" counts and subtracts
                        ' "DINCAP", "DIASM", "DIAST", "DAUS" and "DIPE". For example, 15 + 0 + 0 +
                        ' 0 minus 2 gives 13 days.
                        mDiasTrabajados = mDiasNomina + mDiasDescanso + mDiasFaltas + mDiasFaltasM - (mDiasIncapacidadF + mDIASM + mDiasIncapacidadT + mDiasIncapacidades + mDiasFestivosP)
                        ' When the credit began after the period start, the count is replaced by
                        ' calendar days from the credit start, inclusive. A start on the 10th with
                        ' a period ending the 15th gives 6 days; with a termination in the period,
                        ' FechaBaja is used as the end date instead.
                        If mTRABAJADOR.FechaIniciaCredito > mPERIODO.FechaInicial Then
                            mDiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal) + 1
                            If mTRABAJADOR.BajaEnPeriodo = True Then
                                mDiasTrabajados = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mTRABAJADOR.FechaBaja) + 1
                            End If
                        End If
                        ' The day count above is computed even for a captured entry but only used
                        ' on the uncaptured path.
                        If mCONCEPTOS.Item("65").Capturado = True Then
                            mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1
                        Else
                            Dim mVSM As Double
                            ' A Tipo_mov_infonavit of 1 forces a zero Total and skips the Saldo
                            ' update; every other value applies the credit type formulas.
                            If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                    ' ValorCredito acts as a percentage of integrated salary times
                                    ' days. For example, 20 × (500 × 15) / 100 gives 1,500.
                                    mCONCEPTOS.Item("65").Total = mTRABAJADOR.ValorCredito * ((mTRABAJADOR.SueldoIntegrado * mDiasTrabajados)) / 100
                                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                    ' Equivalent to ValorCredito × days / days in the month of
                                    ' FechaInicial, so 3,000 over a 30-day month with 15 days
                                    ' gives 1,500. With 0 days the inner floating-point division
                                    ' is infinite and the result is 0.
                                    mCONCEPTOS.Item("65").Total = mTRABAJADOR.ValorCredito / ((Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) / mDiasTrabajados))
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                    ' IIf evaluates both parameters before choosing; the UMA value
                                    ' is used only when the "65" entry's AplicaUma is exactly
                                    ' "SI", otherwise SalarioMinimoDf.
                                    mVSM = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Daily base times ValorCredito is spread over the month and
                                    ' multiplied by days: 100 × 30 / 30 × 15 gives 1,500.
                                    ' ValorCredito is kept in Cap3. Credit types other than 1 to 4
                                    ' leave Total unchanged.
                                    mCONCEPTOS.Item("65").Total = mVSM * mTRABAJADOR.ValorCredito / (Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)) * mDiasTrabajados
                                    mCONCEPTOS.Item("65").Cap3 = mTRABAJADOR.ValorCredito
                                End If
                                ' Runs for every credit type. If mANUALES has no "65" entry,
                                ' reading AcumuladoAnual throws after Total was already set, and
                                ' the Catch reports it.
                                mCONCEPTOS.Item("65").Saldo = mANUALES.Item("65").AcumuladoAnual
                            Else
                                mCONCEPTOS.Item("65").Total = 0

                            End If
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_CreditoInfonavit : " & ex.Message)
        End Try
    End Function

    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Charges "66" only when "65" has a non-zero Total, so it must run after the "65" method;
        ' a zero "65" forces "66" to 0 even if an amount was entered.
        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("65").Total <> 0 Then
                        If .Item("66").Capturado = True Then
                            If .Item("66").Cap1 <> 0 Then
                                .Item("66").Total = .Item("66").Cap1
                            ElseIf .Item("66").Cap2 <> 0 Then
                                .Item("66").Total = .Item("66").Cap2
                            ElseIf .Item("66").Cap3 <> 0 Then
                                .Item("66").Total = .Item("66").Cap3
                            Else
                                .Item("66").Total = .Item("66").Cap1
                            End If
                        Else
                            ' At the start of a bimester the full gPARAMS02.PolizaSeguroInfonavit
                            ' is charged; later periods charge only what the bimonthly
                            ' accumulation has not yet covered.
                            If mPERIODO.IsBimestreInicio Then
                                .Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                            Else
                                If mANUALES.Item("66").AcumuladoBimestral = 0 Then
                                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit
                                Else
                                    ' For example, a policy amount of 15 with 10 already
                                    ' accumulated in the bimester charges 5, and with 15
                                    ' accumulated it charges 0.
                                    mCONCEPTOS.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("66").AcumuladoBimestral
                                End If

                            End If
                        End If
                    Else
                        .Item("66").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_66A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capturado is not consulted: Total for "66A" becomes the first non-zero of Cap1 to Cap3,
        ' and stays unchanged when all are zero. d_66A_Uniformes also writes "66A", so whichever
        ' runs later decides the final values.
        Try
            With mCONCEPTOS
                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    Public Function d_67_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Keeps "67" and "67A" together. A captured "67" sets both from its Cap1 and ignores the
        ' capture state of "67A". A captured "67A" overrides only "67A" while "67" still follows
        ' "42". A captured Cap1 of zero in either case writes nothing.
        Try
            With mCONCEPTOS
                If .Item("67").Capturado = True Then
                    If .Item("67").Cap1 <> 0 Then
                        .Item("67").Total = .Item("67").Cap1
                        .Item("67A").Total = .Item("67").Cap1
                    End If
                ' Reached only when "67" is not captured, so an entry for "67A" can differ from
                ' the "42" amount given to "67".
                ElseIf .Item("67A").Capturado = True Then
                    If .Item("67A").Cap1 <> 0 Then
                        .Item("67").Total = .Item("42").Total
                        .Item("67A").Total = .Item("67A").Cap1
                    End If
                Else
                    .Item("67").Total = .Item("42").Total
                    .Item("67A").Total = .Item("42").Total
                    ' Only the presence of the "67" annual entry is checked; when it exists, the
                    ' "67A" annual entry is read as well. Each Saldo is the annual accumulation
                    ' plus this period's Total.
                    If Not mANUALES.Item("67") Is Nothing Then
                        .Item("67").Saldo = mANUALES.Item("67").AcumuladoAnual + .Item("67").Total
                        .Item("67A").Saldo = mANUALES.Item("67A").AcumuladoAnual + .Item("67A").Total
                    Else
                        .Item("67").Saldo = .Item("67").Total
                        .Item("67A").Saldo = .Item("67A").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65A_TarjetaSalud(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The default indexer selects the "65A" entry. A captured entry takes the first non-zero
        ' of Cap1 to Cap3, or 0; an uncaptured one keeps its Total.
        Try
            With mCONCEPTOS("65A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                ' Exento and Gravado are cleared on every run, captured or not, so no exempt or
                ' taxable split is kept for this entry.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_TarjetaSalud : " & ex.Message)
        End Try
    End Function

    Public Function d_65B_AnticipoNomina(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rules as the "65A" method, for the "65B" entry: the first non-zero captured field
        ' or 0, Total kept when not captured, and Exento and Gravado always cleared.
        Try
            With mCONCEPTOS("65B")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_AnticipoNomina : " & ex.Message)
        End Try
    End Function


    Public Function d_66A_Uniformes(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same rules as the "65A" method, for the "66A" entry, which d_66A_AJUSTE_INFONAVIT_ also
        ' writes without checking Capturado; the call order decides which result stands.
        Try
            With mCONCEPTOS("66A")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_Uniformes : " & ex.Message)
        End Try
    End Function

    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Capturado is not consulted: "65D" takes the first non-zero of Cap1 to Cap3, and keeps
        ' its Total when all three are zero.
        Try
            With mCONCEPTOS
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function

    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Same first-non-zero rule for "65E", with no capture check and no reset when Cap1 to Cap3
        ' are all zero.
        Try
            With mCONCEPTOS
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

End Class
