' Computes a set of payroll concepts for one worker and period: concept 30 (aguinaldo), 31 (PTU),
' the 40 and 41 premiums, the savings fund 42, its returns 44 and 44A, and the combined 44Z. Each
' method reads and writes entries of the shared mCONCEPTOS collection, keyed by concept code, and
' takes UMA, minimum-wage and rate settings from the global gPARAMS02. The exempt part of a
' concept goes to its EX entry, and the taxable excess is added into PGR2 or PSGR with +=, so a
' repeated call in the same run adds it again. Call order matters: 44 and 44A add 42's Total, 44
' assigns EX44 before 44A adds to it, and 44Z sums and then zeroes 44, 44A and 28. Each method
' catches its own exception and shows it in a message box, so the collection can be left partly
' updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.LABORAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Partial Public Class CLS_PM_NF
    Implements I_FORMULARIO

#Region "CONCEPTOS"
#Region "NOMINA"

    ''' <summary>
    ''' When captured, a nonzero Cap1 is read as days and multiplied by SueldoDiario, otherwise a
    ''' nonzero Cap2 is taken as the amount, otherwise the total is zero. When not captured, Cap1
    ''' days times the daily wage is used. The exempt cap is 30 days of UMA, or of the minimum wage
    ''' when Exento_UMA is false, less what EX30 has already accumulated this year.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ExentoAguinaldo As Double
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                'validamos el exento con respecto a lo ya cobrado
                ExentoAguinaldo = IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' When the cap equals the year's accumulated exempt amount (compared by their
                ' string forms), nothing is left. Otherwise the accumulated amount is subtracted,
                ' and the next step floors a negative remainder at zero. Example: a UMA of 100
                ' gives a cap of 3000, and with 1000 already accumulated, 2000 remains.
                If CStr(ExentoAguinaldo) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    ExentoAguinaldo = 0
                Else
                    ExentoAguinaldo -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ExentoAguinaldo = IIf(ExentoAguinaldo <= 0, 0, ExentoAguinaldo)
                '****TOTAL ***
                If .Item("30").Total > ExentoAguinaldo Then
                    ' The total is over the remaining cap, so only the cap is exempt and the
                    ' excess is taxable. Continuing the example, a total of 2500 gives EX30 =
                    ' 2000, Gravado = 500, and PGR2 grows by 500.
                    .Item("EX30").Total = ExentoAguinaldo
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = ExentoAguinaldo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' The whole total fits under the cap, so it is fully exempt and PGR2 grows by
                    ' zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception : MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike 30, the captured branch takes the first nonzero of Cap1, Cap2 and Cap3 as an amount.
    ''' When the concept is not captured, Total keeps whatever value it already holds.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim ExentoPTU As Double
            With mCONCEPTOS
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' The exempt cap is 15 days of UMA or of the minimum wage, and it is not reduced
                ' by any annual accumulation, since no annual collection is passed in. Example: a
                ' UMA of 100 gives 1500, so a payment of 2000 splits into 1500 exempt and 500
                ' added to PGR2.
                ExentoPTU = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                '****TOTAL ***
                If .Item("31").Total > ExentoPTU Then
                    .Item("EX31").Total = ExentoPTU
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = ExentoPTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception : MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured amount is used as is (Cap1), with no cap. Otherwise the premium is either a
    ''' per-unit rate times the totals of concepts 01 and 02, or a monthly amount prorated over the
    ''' period days. The result is capped at SB_UMA times the DNOM days, and the whole premium is
    ''' taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SB_UMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Exento As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mTRABAJADOR
                With mPERIODO
                    Dim TOTAL_DIAS_MES As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim DiasTrab As Double = mCONCEPTOS.Item("DNOM").Total
                    Dim ExentoFondoAhorro As Double = SB_UMA * DiasTrab
                    Dim DiasEnfermedad As Double
                    Dim DiasPeriodo As Double

                    With mCONCEPTOS.Item("40")
                        If .Capturado Then
                            .Total = .Cap1
                        Else
                            ' The exclusion list is matched with commas on both sides of the
                            ' worker key, so ",12,45," matches key 12 but not 123. The list must
                            ' start and end with a comma. On a match the method exits before
                            ' Exento and Gravado are set, and concept 40 keeps its prior values.
                            If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                                Exit Function
                            End If
                            ' When PagoVigencia is "NO", absent days (DAUS) are deducted from the
                            ' period days. Otherwise, only valid, separation and pending days are
                            ' added.
                            If gPARAMS02.PagoVigencia = "NO" Then
                                DiasPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                            Else
                                DiasPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            End If

                            DiasEnfermedad = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                            ' Category "C" uses the Cp/Cc pair, and every other category uses
                            ' Sp/Sc. Exactly one of the pair must be positive. If both or neither
                            ' are set, Total is left unchanged.
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                                    .Total = DiasEnfermedad * gPARAMS02.PremioPuntualidadCp
                                ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                                    ' The monthly amount is prorated by calendar days of the month
                                    ' in which the period starts. Example: Cc = 900 in a 30-day
                                    ' month with 15 period days gives 450.
                                    .Total = gPARAMS02.PremioPuntualidadCc / TOTAL_DIAS_MES * DiasPeriodo
                                End If
                            Else
                                If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                                    .Total = DiasEnfermedad * gPARAMS02.PremioPuntualidadSp
                                ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                                    .Total = gPARAMS02.PremioPuntualidadSc / TOTAL_DIAS_MES * DiasPeriodo
                                End If
                            End If
                            ' The cap is SB_UMA times the worked days. Example: 100 × 15 = 1500,
                            ' so a computed 1800 becomes 1500.
                            If .Total >= ExentoFondoAhorro Then
                                .Total = ExentoFondoAhorro
                            End If
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same rules as concept 40, but uses the Trab_p_asis exclusion list and the
    ''' PremioAsistencia rates.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SB_UMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Exento As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            With mTRABAJADOR
                With mPERIODO
                    Dim TOTAL_DIAS_MES As Integer = Date.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                    Dim DiasTrab As Double = mCONCEPTOS.Item("DNOM").Total
                    Dim ExentoFondoAhorro As Double = SB_UMA * DiasTrab
                    Dim DiasEnfermedad As Double
                    Dim DiasPeriodo As Double
                    With mCONCEPTOS.Item("41")
                        If .Capturado Then
                            .Total = .Cap1
                        Else
                            If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                                Exit Function
                            End If
                            If gPARAMS02.PagoVigencia = "NO" Then
                                DiasPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                            Else
                                DiasPeriodo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                            End If

                            DiasEnfermedad = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                                    .Total = DiasEnfermedad * gPARAMS02.PremioAsistenciaCp
                                ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaCc / TOTAL_DIAS_MES * DiasPeriodo
                                End If
                            Else
                                If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                                    .Total = DiasEnfermedad * gPARAMS02.PremioAsistenciaSp
                                ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                                    .Total = gPARAMS02.PremioAsistenciaSc / TOTAL_DIAS_MES * DiasPeriodo
                                End If
                            End If
                            If .Total >= ExentoFondoAhorro Then
                                .Total = ExentoFondoAhorro
                            End If
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' SB_UMA, chosen by AplicaUma, drives a cap proportional to the days paid. Exento, chosen by
    ''' Exento_UMA, drives a monthly cap reduced by what EX42 has accumulated this month. A captured
    ''' amount is checked only against the monthly cap. A computed amount is first limited by the
    ''' proportional cap, then split against the monthly cap. The taxable remainder is added to
    ''' PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try
            Dim SB_UMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim Exento As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim ExentoProporcional As Double
            Dim DiasVacaciones As Double
            Dim DiasPeriodo As Double
            Dim DiasEnfermedad As Double
            Dim DiasIncapacidades As Double
            Dim Importe_fondo As Double
            Dim ExentoFondoAhorro As Double
            Dim Dias As Double
            Dim TOTAL_DIAS_MES As Integer
            DiasEnfermedad = 0

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        ' Vacation days come from DVAC, DVAA and SEPVA. They are dropped when
                        ' MOD_CALCULO is "F", so they count neither toward the proportional cap
                        ' nor toward the fund days.
                        DiasVacaciones = .Item("DVAC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                        TOTAL_DIAS_MES = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        If MOD_CALCULO = "F" Then
                            DiasVacaciones = 0
                        End If

                        ' The base is 13% of ten times a 30.4-day month of SB_UMA, then prorated
                        ' per 30 days over the days paid. Example: SB_UMA = 100 gives 3952, and 15
                        ' days gives 3952 / 30 × 15 = 1976.
                        ExentoProporcional = SB_UMA * 30.4 * 10 * 0.13    'Exento

                        ExentoProporcional = (ExentoProporcional / 30) * (.Item("DNOM").Total + DiasVacaciones + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                        'validamos el exento con respecto a lo ya cobrado
                        ExentoFondoAhorro = (Exento * 30 * 10 * 0.13)

                        ' The monthly cap uses 30 days instead of 30.4. Example: Exento = 100
                        ' gives 3900, and with 1000 already accumulated in EX42 this month, 2900
                        ' remains. The remainder is floored at zero.
                        ExentoFondoAhorro = ExentoFondoAhorro - mANUALES.Item("EX42").AcumuladoMensual
                        ExentoFondoAhorro = IIf(ExentoFondoAhorro <= 0, 0, ExentoFondoAhorro)

                        Dias = mPERIODO.Dias

                        ' The captured amount is taken from Cap1. In mode "F", when the concept is
                        ' not flagged IsFiniquito, the fund is zeroed, all captures are cleared
                        ' and Capturado is turned off, so a later run computes it instead.
                        If mCONCEPTOS.Item("42").Capturado Then
                            mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            Importe_fondo = mCONCEPTOS.Item("42").Total
                            If MOD_CALCULO = "F" And (mCONCEPTOS.Item("42").IsFiniquito = 0) Then
                                Importe_fondo = 0
                                mCONCEPTOS.Item("42").Cap1 = Importe_fondo
                                mCONCEPTOS.Item("42").Cap2 = Importe_fondo
                                mCONCEPTOS.Item("42").Cap3 = Importe_fondo
                                mCONCEPTOS.Item("42").Total = Importe_fondo
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            If Importe_fondo > ExentoFondoAhorro Then
                                .Item("42").Exento = ExentoFondoAhorro
                            Else
                                .Item("42").Exento = Importe_fondo
                            End If

                        Else
                            ' Department and job-position exclusion lists use the same
                            ' comma-delimited match as the premiums. On a match the method exits
                            ' before Total, EX42 and PSGR are written.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            End If
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            DiasPeriodo = mCONCEPTOS.Item("DVIG").Total + DiasVacaciones + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total

                            ' Vacation, DIASC, pending and separation days are added, and absences
                            ' not offset by DIASO are subtracted. Example: DVIG = 15, DAUS = 2,
                            ' DIASO = 0 and the rest zero give 13 days. A negative result is
                            ' floored at zero.
                            DiasEnfermedad = DiasVacaciones + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            DiasIncapacidades = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                            DiasPeriodo = mCONCEPTOS.Item("DVIG").Total + DiasEnfermedad - DiasIncapacidades
                            If DiasPeriodo <= 0 Then
                                DiasPeriodo = 0
                            End If

                            Dim Total_Pagar As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                            ' A worker type starting with "S" uses the Sp/Sc settings, and any
                            ' other type uses Cp/Cc. The per-unit setting multiplies the totals of
                            ' concepts 01 and 02. The monthly setting is prorated by the days
                            ' above. Example: Sc = 600 in a 30-day month with 13 days gives 260.
                            ' If both or neither are set, Importe_fondo stays zero.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                                    Importe_fondo = Total_Pagar * gPARAMS02.FondoAhorroSp
                                ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                                    Importe_fondo = gPARAMS02.FondoAhorroSc / TOTAL_DIAS_MES * DiasPeriodo
                                End If
                            Else
                                If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                                    Importe_fondo = Total_Pagar * gPARAMS02.FondoAhorroCp
                                ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                                    Importe_fondo = gPARAMS02.FondoAhorroCc / TOTAL_DIAS_MES * DiasPeriodo
                                End If
                            End If
                            ' Cap1 keeps the days used, even though the concept is not marked as
                            ' captured.
                            .Item("42").Cap1 = DiasPeriodo
                            .Item("42").Total = Importe_fondo

                            ' The same clearing rule as the captured branch applies, after the
                            ' computed values have been stored.
                            If MOD_CALCULO = "F" And (mCONCEPTOS.Item("42").IsFiniquito = 0) Then
                                Importe_fondo = 0
                                mCONCEPTOS.Item("42").Cap1 = Importe_fondo
                                mCONCEPTOS.Item("42").Cap2 = Importe_fondo
                                mCONCEPTOS.Item("42").Cap3 = Importe_fondo
                                mCONCEPTOS.Item("42").Total = Importe_fondo
                                mCONCEPTOS.Item("42").Capturado = False
                            End If
                            ' The computed amount is first limited by the proportional cap, and
                            ' this limited value is what ends up in Total. Example: 2500 against a
                            ' proportional cap of 1976 becomes 1976. Then, against a remaining
                            ' monthly cap of 2900, all of it is exempt.
                            If Importe_fondo > (ExentoProporcional) Then
                                Importe_fondo = (ExentoProporcional)
                            End If

                            If Importe_fondo > ExentoFondoAhorro Then
                                .Item("42").Exento = ExentoFondoAhorro
                            Else
                                .Item("42").Exento = Importe_fondo
                            End If
                        End If

                        ' Total, EX42 and PSGR are written here for both branches. No Gravado is
                        ' set for 42, and only the taxable excess is added to PSGR.
                        .Item("42").Total = Importe_fondo
                        .Item("EX42").Total = .Item("42").Exento
                        mCONCEPTOS.Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                    End With
                End With
            End With
        Catch ex As Exception : MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero capture and is fully exempt. Otherwise it starts
    ''' from balance 54 when one exists and adds this period's concept 42 total, also fully exempt.
    ''' EX44 is assigned here, so this must run before 44A adds to it.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' When there is no balance 54, Total and Exento are not reset, and the 42
                    ' amount is added to whatever they already hold.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If

                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception : MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This mirrors concept 44, but uses balance 54A. It adds to EX44 instead of replacing it, so
    ''' after both run, EX44 holds the exempt parts of 44 and 44A together.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    ' This adds the same concept 42 total that concept 44 adds.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception : MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero capture. If all captures are zero, Total keeps
    ''' its prior value. Otherwise the total is the sum of concepts 44, 44A and 28, so those must
    ''' already be computed.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                ' After summing, the three components are zeroed so their amounts appear only
                ' under 44Z. Their Exento values and EX44 are not touched. 44Z itself is neither
                ' exempt nor taxable.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception : MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

#End Region
#End Region

End Class
