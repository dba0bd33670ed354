' Payroll formulas for a set of perception concepts and the 590Z deduction. Each one reads and
' writes entries of the concept collection `mCONCEPTOS`, keyed by concept code. The usual pattern
' is that a captured concept takes its Total from the capture fields, is split into Exento and
' Gravado, and is added to the running totals PGR1 or PSGR. The savings-fund and voucher formulas
' also use monthly accumulations from `mANUALES`, balances from `mSALDOS` and limits from the
' global `gPARAMS02`. Several formulas read Totals written by other formulas or zero them, so the
' caller must run them in dependency order. None of them sets a return value, so callers always
' receive Nothing.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports NOMINA_LORVAVEX
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' When the concept is not captured, whatever Total it already holds is used as is. The amount
    ''' is treated as fully taxable. Because PGR1 is increased with +=, this must run only once per
    ''' calculation, or the amount is counted twice.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                ' The addition happens whether or not the concept was captured, so a Total set
                ' elsewhere also reaches PGR1.
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With

        Catch Err As Exception
            ' The exception is shown and swallowed, so the payroll run goes on. Any writes made
            ' before the failure stay in the collection.
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same steps as 41D applied to concept 41E: a captured Cap1 becomes the Total, the whole Total
    ''' is taxable, and it is added once to PGR1.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                       , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With

        Catch Err As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Has two routes. A captured amount is taken as given. Otherwise an amount is derived from the
    ''' days earned times the daily salary times a weighting, then capped per period. In both routes
    ''' the exempt part is capped at a monthly limit that shrinks by what EX42 has already exempted
    ''' this month. MOD_CALCULO "F" leaves out the stock-fund days and zeroes the concept unless it
    ''' is flagged IsFiniquito. The taxable remainder goes to PSGR, except for payroll type 6, where
    ''' everything is zeroed.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        Dim dblLimiteAnual As Double
        Dim dblTopeMensual As Double
        Dim dblDevengado As Double
        Dim dblCalculo As Double
        Dim dblPonderacion As Double
        Dim dblExentoActual As Double

        Dim dblAusentismos As Double
        Dim dblFondoAccionario As Double

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        Dim dblLimiteDiario As Double = CDbl(IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        ' Despite its name this is a Double. It holds the UMA daily value when
                        ' Exento_UMA is set, and SalarioMinimoDf otherwise, and it is the base of
                        ' the monthly exempt limit.
                        Dim intSalarioMinimoDiario As Double = CDbl(IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))


                        ' These three day counts are added to the earned days below, unless the
                        ' calculation mode is "F".
                        dblFondoAccionario = .Item("DVAC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                        If MOD_CALCULO = "F" Then dblFondoAccionario = 0
                        ' Per-period cap on the computed amount. With 2 sequences per month the
                        ' cap is 2000 / 2 = 1000.
                        dblLimiteAnual = 2000 / mPERIODO.SecuenciasMes
                        ' With a daily value of 100 the monthly limit is 100 × 30 × 10 × 0.13 =
                        ' 3900. If 3000 has already been exempted under EX42 this month, 900 is
                        ' left. A negative remainder is clamped to 0.
                        dblTopeMensual = intSalarioMinimoDiario * 30 * 10 * 0.13
                        dblTopeMensual = dblTopeMensual - mANUALES.Item("EX42").AcumuladoMensual
                        dblTopeMensual = IIf(dblTopeMensual <= 0, 0, dblTopeMensual)
                        Dim dblDiasPeriodo = mPERIODO.Dias
                        If mCONCEPTOS.Item("42").Capturado = True Then
                            ' Only Cap1 is consulted here. A zero Cap1 yields a zero Total even if
                            ' Cap2 or Cap3 hold values.
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                dblCalculo = mCONCEPTOS.Item("42").Total
                            Else
                                dblCalculo = 0
                                mCONCEPTOS.Item("42").Total = dblCalculo
                            End If
                            ' In mode "F" a concept not flagged as finiquito is cleared and
                            ' un-captured. Because `dblDevengado` is never set in this branch, the
                            ' later write to Cap1 stores 0.
                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                dblCalculo = 0
                                mCONCEPTOS.Item("42").Cap1 = dblCalculo
                                mCONCEPTOS.Item("42").Cap2 = dblCalculo
                                mCONCEPTOS.Item("42").Cap3 = dblCalculo
                                mCONCEPTOS.Item("42").Total = dblCalculo
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            ' The exempt part is the lesser of the amount and the remaining
                            ' monthly limit.
                            If dblCalculo > dblTopeMensual Then
                                .Item("42").Exento = dblTopeMensual
                                dblExentoActual = dblTopeMensual
                            Else
                                .Item("42").Exento = dblCalculo
                                dblExentoActual = .Item("42").Exento
                            End If

                        Else
                            ' The key is wrapped in commas, so clave "1" does not match "12". The
                            ' configured list must therefore begin and end with a comma. Leaving
                            ' here skips every later write, including the PSGR addition and the
                            ' type 6 zeroing.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                            dblCalculo = .Item("DVIG").Total + dblFondoAccionario + .Item("SEPD").Total + .Item("DPEND").Total
                            ' Earned days are current vigentes + stock-fund days + DIASC + DPEND +
                            ' SEPD, minus (DAUS + DINCAP − DIASO). Example: 15 + 0 + 0 + 0 + 0 −
                            ' (2 + 1 − 0) = 12.
                            dblDevengado = dblFondoAccionario + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                            dblAusentismos = .Item("DAUS").Total + .Item("DINCAP").Total - .Item("DIASO").Total
                            dblDevengado = .Item("DVIG").Total + dblDevengado - dblAusentismos
                            ' Clamping keeps absences larger than the earned days from producing a
                            ' negative amount.
                            If dblDevengado <= 0 Then
                                dblDevengado = 0
                            End If

                            ' Only the first character of TipoTrabajador decides the weighting.
                            ' "S" selects FondoAhorroSp and any other value selects FondoAhorroCp.
                            If Mid$(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                dblPonderacion = gPARAMS02.FondoAhorroSp
                            Else
                                dblPonderacion = gPARAMS02.FondoAhorroCp
                            End If

                            ' With a daily salary of 500, 12 days and a weighting of 0.13, the
                            ' amount is 500 × 12 × 0.13 = 780.
                            dblCalculo = mTRABAJADOR.SueldoDiario * dblDevengado * dblPonderacion

                            If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                                dblCalculo = 0
                                mCONCEPTOS.Item("42").Cap1 = dblCalculo
                                mCONCEPTOS.Item("42").Cap2 = dblCalculo
                                mCONCEPTOS.Item("42").Cap3 = dblCalculo
                                mCONCEPTOS.Item("42").Total = dblCalculo
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' With the 1000 per-period cap from the earlier example, 780 is kept
                            ' unchanged.
                            If dblCalculo > dblLimiteAnual Then
                                dblCalculo = dblLimiteAnual
                            End If


                            ' With 900 left of the monthly limit, all 780 is exempt and nothing
                            ' taxable reaches PSGR.
                            If dblCalculo > dblTopeMensual Then
                                .Item("42").Exento = dblTopeMensual
                                dblExentoActual = dblTopeMensual
                            Else
                                .Item("42").Exento = dblCalculo
                                dblExentoActual = .Item("42").Exento
                            End If

                        End If
                        ' For computed amounts, Cap1 keeps the earned days that were used. A
                        ' captured Cap1 is left as entered.
                        If Not .Item("42").Capturado Then .Item("42").Cap1 = dblDevengado
                        ' Total is overwritten in both routes. For a captured amount this is the
                        ' Cap1 value, or 0 after a mode "F" reset.
                        .Item("42").Total = dblCalculo
                        ' EX42 is the concept whose monthly accumulation is subtracted from the
                        ' limit above. Copying the exempt amount into it lets later periods in the
                        ' month see a smaller remainder.
                        .Item("EX42").Total = .Item("42").Exento

                        ' Only the taxable remainder, Total minus exempt, is added. Gravado of
                        ' concept 42 is not written on this path.
                        If mPERIODO.TipoNomina <> 6 Then .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                        ' For payroll type 6 the concept and its exempt tracker are zeroed, and
                        ' nothing is added to PSGR.
                        If mPERIODO.TipoNomina = 6 Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                            .Item("42").Exento = 0
                            .Item("42").Gravado = 0
                        End If

                    End With
                End With
            End With

        Catch Err As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if all are zero. An
    ''' uncaptured concept keeps its existing Total. Exento and Gravado are both set to 0, and
    ''' nothing is added to any running total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                            , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("42A")
                If .Capturado Then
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
        Catch Err As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same steps as 41D for concept 43, with a shorter parameter list. Concept 43 is also written
    ''' by `p_43_LiquidacionFondoAhorroTrabajador`, so whichever of the two runs last decides its
    ''' Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With


        Catch Err As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured concept takes the first non-zero Cap1..Cap3, or 0. An uncaptured one takes the
    ''' balance stored under key "54" in `mSALDOS`. With no such balance, the existing Total is
    ''' kept. Exento and Gravado are both zeroed.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try



            With mCONCEPTOS.Item("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' The Nothing check keeps a worker without a "54" balance from raising an
                    ' exception when Saldo is read.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch Err As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Mirrors the routine above for concept 44A, reading its default from the balance under key
    ''' "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch Err As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' An uncaptured concept gets the yearly accumulation of concept 54 minus half of the Total of
    ''' concept 71. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Division binds before subtraction. With 10000 accumulated and 400 in concept
                    ' 71, the result is 10000 − 200 = 9800.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2 ' Ampliando no deducible por ISN

                End If
            End With
        Catch Err As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same formula as concept 43, so both liquidation concepts receive the same default
    ''' amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS.Item("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2 ' Ampliando no deducible por ISN
                End If
            End With
        Catch Err As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Merges concepts 44, 44A and 28 into 44Z, so it must run after whatever sets those three
    ''' Totals. If the concept is captured but all three Cap fields are zero, no branch assigns a
    ''' value and the existing Total of 44Z is kept.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source Totals are zeroed after the merge, whether or not 44Z was captured.
                ' The amounts therefore appear only under 44Z.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With


        Catch Err As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Exits at once in the first period of the month. A captured amount is taken from Cap1.
    ''' Otherwise an amount is computed only in the last period of the month, prorated on the days
    ''' owed this month, capped by a day-based base, and then split into an exempt part under
    ''' concepts 49 and EX49. Nothing is written when the resulting amount is not positive, so
    ''' earlier values of 45, 49 and EX49 remain.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim dblDevengado As Double
        Dim dblDebemos As Double
        Dim dblExentoActual As Double

        Dim dblProporcion As Double
        Dim dblMensualBase As Double
        Dim intFaltante As Double
        Dim dblMensualTope As Double

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If mPERIODO.IsMesInicio Then Exit Function

                        ' Same day concepts as the monthly accumulation below, so this period's
                        ' days can be added to the month's total.
                        dblDevengado = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAA").Total + .Item("SEPVA").Total

                        ' The divisor is 28 for months with 4 sequences and 35 otherwise. The
                        ' yearly amount is spread over those days.
                        If mPERIODO.SecuenciasMes = 4 Then
                            intFaltante = 28
                        Else
                            intFaltante = 35
                        End If
                        dblDebemos = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual
                        dblDebemos += dblDevengado

                        Dim intDiasMes As Double = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                        Dim dblLimiteDiario As Double = CDbl(IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                        Dim intSalarioMinimoDiario As Double = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))



                        ' Base cap: daily value × (15 + DPEND days). With 100 and 0 pending days,
                        ' the cap is 1500.
                        dblMensualBase = dblLimiteDiario * (15 + .Item("DPEND").Total)
                        ' The monthly exempt limit is 30 daily values minus what EX49 has already
                        ' exempted this month, clamped at 0.
                        dblMensualTope = intSalarioMinimoDiario * 30
                        dblMensualTope = dblMensualTope - mANUALES.Item("EX49").AcumuladoMensual
                        dblMensualTope = IIf(dblMensualTope <= 0, 0, dblMensualTope)
                        dblProporcion = 0

                        ' CategoriaFactor "C" selects ValesDespensaCc, and any other value selects
                        ' ValesDespensaSc.
                        Dim dblNO_CATEGORIA As Double = CDbl(IIf(mTRABAJADOR.CategoriaFactor.Trim = "C", gPARAMS02.ValesDespensaCc, gPARAMS02.ValesDespensaSc))

                        If mCONCEPTOS.Item("45").Capturado Then
                            ' A captured Cap1 is used without the base cap. Only its exempt part
                            ' is limited.
                            dblProporcion = mCONCEPTOS.Item("45").Cap1
                            If dblProporcion > dblMensualTope Then
                                dblExentoActual = dblMensualTope
                            Else
                                dblExentoActual = dblProporcion
                            End If
                        Else
                            ' In the computed route the configured amount replaces the monthly
                            ' limit, so the EX49 accumulation no longer reduces it.
                            If mPERIODO.IsMesFin AndAlso dblNO_CATEGORIA > 0 Then
                                dblMensualTope = dblNO_CATEGORIA
                                ' With an amount of 1400, a divisor of 28 and 28 days owed, the
                                ' result is (1400 / 28) × 28 = 1400. The base cap then lowers it
                                ' if needed.
                                dblProporcion = (dblNO_CATEGORIA / intFaltante) * dblDebemos

                                If dblProporcion > dblMensualBase Then dblProporcion = dblMensualBase

                                If dblProporcion > dblMensualTope Then
                                    dblExentoActual = dblMensualTope
                                Else
                                    dblExentoActual = dblProporcion
                                End If

                            End If
                        End If

                        If dblProporcion > 0 Then
                            mCONCEPTOS.Item("45").Total = dblProporcion
                            mCONCEPTOS.Item("49").Total = dblExentoActual
                            mCONCEPTOS.Item("49").Exento = dblExentoActual
                            mCONCEPTOS.Item("EX49").Total = dblExentoActual
                            ' PSGR receives only the taxable part, that is the voucher Total minus
                            ' the exempt amount recorded on concept 49.
                            .Item("PSGR").Total += (.Item("45").Total - .Item("49").Exento)
                        End If
                    End With
                End With
            End With

        Catch Err As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Total is reset to 0 first, so only a captured Cap1 produces an amount. That amount is capped
    ''' at the daily value times the net earned days, added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                              , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mTRABAJADOR
                With mANUALES
                    With mPERIODO
                        With mCONCEPTOS
                            mCONCEPTOS.Item("45A").Total = 0

                            mTRABAJADOR.LoadKardexBasico()

                            Dim dblDiasMensual As Double = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                            Dim dblDevengado As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAA").Total + mCONCEPTOS.Item("SEPVA").Total
                            ' Net earned days subtract absences but add back DIASO. Example: 15 −
                            ' (2 − 0) = 13.
                            dblDevengado -= (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)

                            Dim dblDebemosMensual As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAA").AcumuladoMensual + mANUALES.Item("SEPVA").AcumuladoMensual
                            dblDebemosMensual -= (mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual)

                            Dim dblLimiteDiario As Double = CDbl(IIf(mCONCEPTOS.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                            ' With a daily value of 100 and 13 days the cap is 1300. A captured
                            ' 2000 is cut to 1300, and a negative day count gives a cap of 0.
                            Dim dblTopeMensual As Double = dblLimiteDiario * dblDevengado
                            If dblTopeMensual < 0 Then dblTopeMensual = 0

                            If .Item("45A").Capturado Then
                                .Item("45A").Total = .Item("45A").Cap1
                            End If
                            If mCONCEPTOS.Item("45A").Total > dblTopeMensual Then .Item("45A").Total = dblTopeMensual

                            .Item("PGR1").Total += .Item("45A").Total
                            .Item("45A").Exento = 0
                            .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                        End With
                    End With
                End With
            End With

        Catch Err As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & Err.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs only when Subsidio_Incap is set, and it does not check Capturado. Cap1 counts days paid
    ''' at 40% of the daily salary, Cap2 counts days at full salary, and Cap3 is a direct amount.
    ''' The first non-zero of these wins.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                With mTRABAJADOR


                    If gPARAMS02.Subsidio_Incap Then

                        If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                            ' With a daily salary of 300 and Cap1 = 3, the Total is 300 × 0.4 × 3
                            ' = 360. If all three Cap fields are zero, the existing Total is kept.
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                        ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                            mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                        ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                            mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3

                        End If
                        ' Setting 1 makes the whole Total taxable and setting 2 makes it fully
                        ' exempt. Any other value leaves Exento and Gravado as they were, and the
                        ' amount is never added to PGR1.
                        If gPARAMS02.Subsidio_Incap = 1 Then
                            mCONCEPTOS.Item("46").Exento = 0
                            mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total

                        End If
                        If gPARAMS02.Subsidio_Incap = 2 Then
                            mCONCEPTOS.Item("46").Exento = mCONCEPTOS.Item("46").Total
                            mCONCEPTOS.Item("46").Gravado = 0
                        End If
                    End If

                End With
            End With

        Catch Err As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' No Capturado check is made. The first non-zero of Cap1..Cap3 becomes the Total, and if all
    ''' are zero the existing Total is kept. The amount is fully taxable and is added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If


                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch Err As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-non-zero Cap rule as concept 50, applied to 56B. The Total is fully taxable and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                        , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With

        Catch Err As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Only copies a captured Cap1 into Total. It sets no Exento or Gravado and adds to no running
    ''' total.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & Err.Message)
        End Try

    End Function
    ''' <summary>
    ''' Deduction counterpart of 890Z. A captured Cap1 becomes the Total, and nothing else is
    ''' written.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch Err As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & Err.Message)
        End Try

    End Function
End Class
