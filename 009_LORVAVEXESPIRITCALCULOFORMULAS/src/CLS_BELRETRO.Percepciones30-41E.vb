' Computes the bonus and premium payroll concepts for one worker and period: year-end bonus
' (aguinaldo), PTU, special and retirement gratifications, and punctuality, attendance and
' productivity premiums. Each method reads and writes items of the shared concept collection
' mCONCEPTOS, keyed by concept code. Each sets that concept's Total, Exento and Gravado in place
' and returns nothing. A captured (Capturado) item takes its amount from Cap1, Cap2 or Cap3 in a
' fixed priority; otherwise the amount is computed from the daily salary and from day counts held
' in other concepts (DNOM, DPEND, DVAC, SEPD, DINCAP), so those must be filled first. Several
' methods add their taxable or full amount into the PGR1 or PGR2 accumulators with +=, so each
' should run once per calculation. Any exception is shown in a message box and swallowed, which
' can leave the items partly updated.
Imports MinetraCore
Imports Espirit_INVERT
Partial Public Class CLS_BELRETRO
    Implements I_FORMULARIO

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'valida capturas o importacion manual
            '-----------------------------------
            If mCONCEPTOS.Item("30").Capturado = True Then
                ' For a captured aguinaldo, Cap1 counts days and is multiplied by the daily
                ' salary; Cap2 is only consulted when Cap1 is zero, and it holds a ready amount
                ' rather than days.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    ' When neither capture field holds a value, the Total is forced to 0 instead
                    ' of keeping any earlier value.
                    If mCONCEPTOS.Item("30").Cap2 <> 0 Then mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2 Else mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' An uncaptured item uses the same days-times-salary formula, so Cap1 must already
                ' hold the day count from an import or an earlier step; if Cap1 is 0, Total
                ' becomes 0.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The yearly exempt ceiling is 30 days of either the UMA or the minimum wage, chosen
            ' by the concept's Exento_UMA flag.
            Dim DblExentoEntidad As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The exemption already used this year (the EX30 annual accumulation in mANUALES) is
            ' subtracted, and the next line floors the result at zero. For example, a daily UMA of
            ' 100 gives a ceiling of 3000; with 1000 already exempted this leaves 2000.
            DblExentoEntidad = DblExentoEntidad - mANUALES.Item("EX30").AcumuladoAnual
            DblExentoEntidad = IIf(DblExentoEntidad < 0, 0, DblExentoEntidad)
            ' Continuing the example, a Total of 2500 exceeds the 2000 still available, so EX30
            ' gets 2000, Gravado gets 500 and PGR2 grows by 500.
            If mCONCEPTOS.Item("30").Total > DblExentoEntidad Then
                mCONCEPTOS.Item("EX30").Total = DblExentoEntidad
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = DblExentoEntidad
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Within the remaining ceiling the whole amount is exempt; the PGR2 addition on
                ' the next line is then zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            ' The error is only displayed, so the run continues with whatever values were already
            ' written.
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        ' The ceiling is 30 days of UMA or minimum wage, as in p_30_AGUINALDO_.
                        ' Unlike that method, nothing already exempted this year is subtracted, so
                        ' each call can exempt up to the full 30 days.
                        Dim dblMin As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        ' The month length comes from the period's start date and is used only for
                        ' the extra-day rule below.
                        Dim daysinmonth As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(.FechaInicial), DateAndTime.Month(.FechaInicial))
                        Dim DblFactorAguinaldo As Double
                        Dim AplicaAguinaldoDoble As Integer

                        'valida capturas o importacion manual
                        '-----------------------------------
                        If mCONCEPTOS.Item("30").Capturado = True Then
                            ' Here a captured Cap1 is taken as the amount itself, not as days;
                            ' this differs from p_30_AGUINALDO_, where Cap1 is multiplied by the
                            ' daily salary.
                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1
                            '+++++++++ validacion para exento ++++++++++++
                            If dblMin > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = dblMin
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - dblMin
                            End If
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                            '+++++++++++++++++++++++++++++++++++++++++++++
                        Else
                            AplicaAguinaldoDoble = 0
                            ' One extra day is paid only when all five conditions hold: the month
                            ' has 31 days, the period Categoria starts with Q, IsMesFin is set,
                            ' the worker type starts with C, and the PagoConfianza parameter is
                            ' on.
                            If daysinmonth = 31 And (Mid(.Categoria, 1, 1) = "Q" And .IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True) Then
                                AplicaAguinaldoDoble = 1
                            End If
                            ' DateDiff by year counts calendar year boundaries crossed, so one is taken off
                            ' when the anniversary has not yet been reached: completed years plus 1.
                            Dim intYear As Integer = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal, FirstDayOfWeek.Sunday) + 1
                            ' For a worker hired in June and a period ending in March three
                            ' calendar years later, DateDiff gives 3 and intYear starts at 4; the
                            ' third anniversary falls after the period end, so intYear drops to 3,
                            ' which is two completed years plus 1.
                            If DateAdd(DateInterval.Year, intYear - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then intYear -= 1
                            ' The aguinaldo days come from the integration table row that matches
                            ' the worker type and the seniority year; the seniority is compared as
                            ' text.
                            Dim datarows As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & intYear & "'")

                            ' If no row matches, the factor stays at 0, and so the computed Total
                            ' is 0.
                            If datarows.Length > 0 Then
                                ' The yearly days are turned into a per-day factor; for example,
                                ' 15 days gives 15 / 365 ≈ 0.0411.
                                DblFactorAguinaldo = CInt(datarows(0)("dias_aguinaldo")) / 365
                            End If

                            ' The factor is kept in Cap1, so after an uncaptured run Cap1 holds a
                            ' rate rather than an amount.
                            mCONCEPTOS.Item("30").Cap1 = DblFactorAguinaldo

                            ' The factor accrues over the payroll days plus pending days plus the
                            ' optional extra day. For example, 15/365 × (15 + 0 + 1) × 500 ≈
                            ' 328.77.
                            mCONCEPTOS.Item("30").Total = DblFactorAguinaldo * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + AplicaAguinaldoDoble) * mTRABAJADOR.SueldoDiario

                            '+++++++++ validacion para exento ++++++++++++
                            If dblMin > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = dblMin
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - dblMin
                            End If
                            ' EX30 mirrors the exempt part so that later steps and the annual
                            ' accumulation can read it.
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento
                            '+++++++++++++++++++++++++++++++++++++++++++++
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " + ex.Message)
        End Try
    End Function
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'valida capturas o importacion manual
                'captura manual tiene prioridad ante calculo/importacion
                '------------------------------------------------------
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    Else
                        If .Item("31").Cap2 <> 0 Then
                            .Item("31").Total = .Item("31").Cap2
                        Else
                            ' The capture fields are tried in the order Cap1, Cap2, Cap3; the
                            ' first non-zero one wins, and if all are zero the Total becomes 0.
                            If .Item("31").Cap3 <> 0 Then .Item("31").Total = .Item("31").Cap3 Else .Item("31").Total = 0
                        End If
                    End If
                End If

                ' The PTU exemption is 15 days of UMA or minimum wage for each call, with no
                ' annual accumulation subtracted. For example, with a UMA of 100 the ceiling is
                ' 1500, so a Total of 2000 gives an exempt 1500 and a taxable 500 that is added to
                ' PGR2.
                Dim dblEx As Double = IIf(mCONCEPTOS.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If mCONCEPTOS.Item("31").Total > dblEx Then
                    .Item("EX31").Total = dblEx
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = dblEx
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function

    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                'valida capturas o importacion manual
                'captura manual tiene prioridad ante calculo/importacion
                '------------------------------------------------------
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                ' The full amount is taxable and goes into PGR1. By contrast, the aguinaldo, PTU
                ' and retirement concepts feed PGR2.
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " + ex.Message)
        End Try
    End Function
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Cap1 takes priority over Cap2, and if both are zero the Total is reset to 0; an
                ' uncaptured item keeps its existing Total.
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    Else
                        If mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                        Else
                            mCONCEPTOS.Item("32B").Total = 0
                        End If
                    End If
                End If

                ' The whole retirement gratification is taxable and accumulates into PGR2 rather
                ' than PGR1.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function

    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim Dblfa As Double = mCONCEPTOS.Item("02G").Cap1
                    Dim dblip As Double = mCONCEPTOS.Item("02G").Cap2
                    Dim dblap As Double = mCONCEPTOS.Item("02G").Cap3
                    Dim dblV As Double = mCONCEPTOS.Item("DVAC").Total
                    Dim DblH As Double = mCONCEPTOS.Item("02T").Cap1
                    Dim FA As Double
                    Dim strselect As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(.FechaCorteInicial, "dd/MM/yyyy") & _
                                               "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='I' or tipo='S')"
                    FA = gdtFALTAS.Select(strselect).Length


                    Dim DblUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ExentoPrimaDominical As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ImpExento As Double

                    ' Paid days are payroll days plus vacation days plus SEPD days, minus
                    ' incapacity days; the next line floors the count at 0. For example, 15 + 0 +
                    ' 0 − 3 gives 12.
                    Dim DblDNOM As Double = ( _
                        mCONCEPTOS.Item("DNOM").Total + _
                        mCONCEPTOS.Item("DVAC").Total + _
                        mCONCEPTOS.Item("SEPD").Total) - _
                        mCONCEPTOS.Item("DINCAP").Total

                    DblDNOM = IIf(DblDNOM < 0, 0, DblDNOM)
                    ImpExento = DblUMA * DblDNOM
                    ' A weekly divisor of 7 applies when the period Categoria starts with S; every
                    ' other category uses 15.
                    Dim CatFactor As Double = IIf(Mid(.Categoria, 1, 1) = "S", 7, 15)

                    With mCONCEPTOS.Item("40")
                        'valida capturas o importacion manual
                        'captura manual tiene prioridad ante calculo/importacion
                        '------------------------------------------------------
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            ' The exclusion list is searched for the key wrapped in commas, so the
                            ' list must begin and end with a comma for its first and last entries
                            ' to match. A listed worker leaves the function at once, keeping the
                            ' previous Total, Exento and Gravado.
                            If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") = 0 Then
                                ' Only categories S and C get a computed premium; any other
                                ' category keeps its prior Total but is still capped below.
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Or mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    Dim PrimaPunt As Double = IIf(mTRABAJADOR.CategoriaFactor = "S", gPARAMS02.PremioPuntualidadSp, gPARAMS02.PremioPuntualidadCp)
                                    If mTRABAJADOR.AltaEnPeriodo Then
                                        ' A worker hired within the period gets the rate × salary
                                        ' ÷ divisor × days. For example, 0.1 × 500 ÷ 15 × 12 = 40.
                                        .Total = PrimaPunt * mTRABAJADOR.SueldoDiario / CatFactor * DblDNOM
                                    Else
                                        If ((mTRABAJADOR.AltaEnPeriodo) And System.DateTime.Compare(mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial) > 0) Then
                                            .Total = 0
                                        Else
                                            ' Other workers get the rate × salary × days with no
                                            ' divisor. For example, 0.1 × 500 × 12 = 600.
                                            .Total = PrimaPunt * mTRABAJADOR.SueldoDiario * DblDNOM
                                        End If
                                    End If
                                End If
                                ' The premium cannot exceed the daily rate times the paid days.
                                ' For example, with a UMA of 100 and 12 days the cap is 1200, so
                                ' 600 is kept.
                                If .Total >= ImpExento Then
                                    .Total = ImpExento
                                End If
                            Else
                                Exit Function
                            End If
                        End If
                        ' Exento is always 0, so the whole Total, even after the cap, is recorded
                        ' as taxable. This concept is not added to PGR1 or PGR2 here.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                'valida capturas o importacion manual
                '------------------------------------------------------
                If .Item("40B").Capturado = True Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " + ex.Message)
        End Try
    End Function
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mPERIODO
                    Dim Dblfa As Double = mCONCEPTOS.Item("02G").Cap1
                    Dim dblip As Double = mCONCEPTOS.Item("02G").Cap2
                    Dim dblap As Double = mCONCEPTOS.Item("02G").Cap3
                    Dim dblV As Double = mCONCEPTOS.Item("DVAC").Total
                    Dim DblH As Double = mCONCEPTOS.Item("02T").Cap1
                    Dim FA As Double
                    Dim strselect As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(.FechaCorteInicial, "dd/MM/yyyy") & _
                                               "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='I' or tipo='S')"
                    FA = gdtFALTAS.Select(strselect).Length


                    ' The cap is the daily UMA or minimum wage, chosen by concept 41's AplicaUma
                    ' flag, times the paid days computed below.
                    Dim DblUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ExentoPrimaDominical As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim ImpExento As Double

                    ' Paid days are computed as in p_40_PremioPuntualidad: DNOM + DVAC + SEPD −
                    ' DINCAP, floored at 0.
                    Dim DblDNOM As Double = ( _
                        mCONCEPTOS.Item("DNOM").Total + _
                        mCONCEPTOS.Item("DVAC").Total + _
                        mCONCEPTOS.Item("SEPD").Total) - _
                        mCONCEPTOS.Item("DINCAP").Total

                    DblDNOM = IIf(DblDNOM < 0, 0, DblDNOM)
                    ImpExento = DblUMA * DblDNOM
                    Dim CatFactor As Double = IIf(Mid(.Categoria, 1, 1) = "S", 7, 15)

                    With mCONCEPTOS.Item("41")
                        'valida capturas o importacion manual
                        'captura manual tiene prioridad ante calculo/importacion
                        '------------------------------------------------------
                        If .Capturado = True Then
                            If .Cap1 <> 0 Then
                                .Total = .Cap1
                            Else
                                If .Cap2 <> 0 Then
                                    .Total = .Cap2
                                Else
                                    If .Cap3 <> 0 Then
                                        .Total = .Cap3
                                    Else
                                        .Total = 0
                                    End If
                                End If
                            End If
                        Else
                            ' Exclusion uses the Trab_p_asis list with the same comma-wrapped key;
                            ' a listed worker returns early and keeps any earlier values.
                            If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") = 0 Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Or mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    ' The rate is PremioPuntualidadSp for category S and
                                    ' PremioPuntualidadCp otherwise, the same parameters concept
                                    ' 40 reads.
                                    Dim PrimaPunt As Double = IIf(mTRABAJADOR.CategoriaFactor = "S", gPARAMS02.PremioPuntualidadSp, gPARAMS02.PremioPuntualidadCp)
                                    If mTRABAJADOR.AltaEnPeriodo Then
                                        ' A worker hired within the period gets the rate × salary
                                        ' ÷ divisor (7 or 15) × paid days; other workers skip the
                                        ' divisor.
                                        .Total = PrimaPunt * mTRABAJADOR.SueldoDiario / CatFactor * DblDNOM
                                    Else
                                        If ((mTRABAJADOR.AltaEnPeriodo) And System.DateTime.Compare(mTRABAJADOR.FechaIngreso, mPERIODO.FechaInicial) > 0) Then
                                            .Total = 0
                                        Else
                                            .Total = PrimaPunt * mTRABAJADOR.SueldoDiario * DblDNOM
                                        End If
                                    End If
                                End If
                                ' The attendance premium is capped at the daily rate times the
                                ' paid days, the same as concept 40.
                                If .Total >= ImpExento Then
                                    .Total = ImpExento
                                End If
                            Else
                                Exit Function
                            End If
                        End If
                        ' The whole amount is taxable, and nothing is added to PGR1 or PGR2 by
                        ' this method.
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41A").Capturado = True Then
                    ' Unlike most concepts here, Cap2 takes priority over Cap1, and a zero Cap2
                    ' falls back to Cap1 even when Cap1 is also zero.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' The full amount, captured or kept from before, is taxable and added to PGR1.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message)
        End Try
    End Function
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                'valida capturas o importacion manual
                '------------------------------------------------------
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message)
        End Try
    End Function
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    'valida capturas o importacion manual
                    '------------------------------------------------------
                    If mCONCEPTOS.Item("41C").Capturado = True Then
                        ' Cap1 holds days and is multiplied by the daily salary. For example, 2
                        ' days × 500 gives 1000.
                        mCONCEPTOS.Item("41C").Total = mCONCEPTOS.Item("41C").Cap1 * .SueldoDiario
                        ' The same amount is also written to concept 40B. Because of this, whether
                        ' 40B's own method sees this value, and adds it to PGR1, depends on the
                        ' order in which the two methods run.
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("41C").Total
                        mCONCEPTOS.Item("40B").Exento = 0
                        mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                    End If

                    ' Both captured and uncaptured totals are added to PGR1 in full as taxable
                    ' income.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41C").Total
                    mCONCEPTOS.Item("41C").Exento = 0
                    mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
        End Try
    End Function
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                'valida capturas o importacion manual
                '------------------------------------------------------
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                'valida capturas o importacion manual
                '------------------------------------------------------
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
        End Try
    End Function
End Class
