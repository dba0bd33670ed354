' Computes payroll amounts for one worker and one period by reading and writing entries of a
' shared concept collection, each entry keyed by a code string. The income methods set their own
' concept's Total and add its taxable part to the "PGR1" accumulator, with exempt parts going to
' "EXEN". The tax methods then read "PGR1" to fill "IMP1", "CRED" or "SUPE" and a net result in
' "51", "51A" or "51S". The accumulators use +=, so income methods must run before the tax
' methods, and only once per calculation. A value captured in Cap1, Cap2 or Cap3 usually overrides
' the computed one. Errors are shown in a message box and leave the collection partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_LORVEZA : Implements I_FORMULARIO


#Region "Percepciones"
    ''' <summary>
    ''' Applies only when concept 44C is captured: the first non-zero of Cap1, Cap2 and Cap3 becomes
    ''' Total, and 0 if all three are zero. A concept that is not captured keeps its existing Total,
    ''' and nothing is added to PGR1 or EXEN here.
    ''' </summary>
    Public Function p_44C_LiquidacionEjercicioAntFondoEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("44C")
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
            End With


        Catch ex As Exception
            MessageBox.Show("p_44C_LiquidacionEjercicioAntFondoEmpresa : " & ex.Message)
        End Try
    End Function

#End Region


#Region "Despensa"
    ''' <summary>
    ''' Works out concept 45 as a per-day amount times the counted days. It caps the amount at 15
    ''' daily minimum wages, rounds it to whole units, and splits it into an exempt part (EX49,
    ''' EXEN) and a taxable part (PGR1).
    ''' </summary>
    Public Overridable Function p_45_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim trabajador As CLS_TRABAJADORc
        Try
            Dim PERIODO As CLS_PERIODO = mPERIODO
            trabajador = mTRABAJADOR

            Dim Conceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Day count used as the multiplier below, taken from the totals of DVIG, DVAC and
            ' DPEND plus the first capture of 05A. For example, 10 + 3 + 2 + 0 gives 15 days.
            Dim VSUIDO As Double = Conceptos("DVIG").Total + Conceptos("DVAC").Total + Conceptos("DPEND").Total + Conceptos("05A").Cap1

            Dim VSMD As Double = GetSalarioMinimo_(trabajador, PERIODO)
            ' Monthly ceiling of 15 daily minimums. Math.Round with no mode rounds a midpoint to
            ' even, so a daily minimum of 100.3 gives 1504.5, which becomes 1504.
            Dim VSMMS As Double = VSMD * 15
            VSMMS = Math.Round(VSMMS, 0)

            Dim VALORA_26 As Double
            Dim VALORB_26 As Double

            Dim VSMDPVC As Double = GetSalarioMinimo_(trabajador, PERIODO)


            ' Branch order decides the rule. A captured 45 wins and uses only Cap1, ignoring Cap2
            ' and Cap3. Otherwise a worker type whose first character is "S" takes the per-day
            ' rates below, and every other type takes the factor branch.
            If Conceptos("45").Capturado Then
                If Conceptos("45").Cap1 <> 0 Then
                    VALORA_26 = Conceptos("45").Cap1
                Else
                    VALORA_26 = 0
                End If


            ElseIf Mid(trabajador.TipoTrabajador.Trim, 1, 1) = "S" Then

                Dim VPDVFSC As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaSc
                Dim VDMTP As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                VALORA_26 = (VPDVFSC / 30) * VSUIDO

                ' These two tests cover both sides of the minimum, so the daily wage picks the
                ' per-day rate. With 15 days, a wage at or below the minimum gives 12.4666… × 15 =
                ' 187, and a wage above it gives 9.4 × 15 = 141.
                If mTRABAJADOR.SueldoDiario <= VSMDPVC Then
                    VALORA_26 = 12.466666666666667 * VSUIDO
                End If

                If mTRABAJADOR.SueldoDiario > VSMDPVC Then
                    VALORA_26 = 9.4 * VSUIDO
                End If


                ' Position codes in this list replace the wage-based rate, giving 12.8666… × 15 =
                ' 193 for 15 days. The list shares no code with the one below, so their order does
                ' not matter.
                If trabajador.ClavePuesto.Trim = "131" Or trabajador.ClavePuesto.Trim = "133" Or trabajador.ClavePuesto.Trim = "141" Or trabajador.ClavePuesto.Trim = "180" Or
                   trabajador.ClavePuesto.Trim = "185" Or trabajador.ClavePuesto.Trim = "205" Or trabajador.ClavePuesto.Trim = "209" Or trabajador.ClavePuesto.Trim = "232" Or trabajador.ClavePuesto.Trim = "236" Then
                    VALORA_26 = 12.866666666666667 * VSUIDO
                End If


                ' Positions in this second list get 16.4666… per day, which is 247 for 15 days.
                If trabajador.ClavePuesto.Trim = "130" Or trabajador.ClavePuesto.Trim = "142" Or trabajador.ClavePuesto.Trim = "146" Or trabajador.ClavePuesto.Trim = "179" Or trabajador.ClavePuesto.Trim = "181" Or trabajador.ClavePuesto.Trim = "196" Or
                   trabajador.ClavePuesto.Trim = "206" Or trabajador.ClavePuesto.Trim = "213" Or trabajador.ClavePuesto.Trim = "233" Or trabajador.ClavePuesto.Trim = "240" Then
                    VALORA_26 = 16.466666666666665 * VSUIDO
                End If

            Else

                Dim VPDVFCP As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                Dim VDMTP As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim VFALDESCAN As Double = Conceptos("DPEND").Total / VDMTP
                ' Workers whose type does not start with "S" get the totals of 01, 20 and 05A
                ' multiplied by the ValesDespensaCp parameter, unless their position code matches
                ' the test below.
                VALORA_26 = (Conceptos("01").Total + Conceptos("20").Total + Conceptos("05A").Total) * VPDVFCP

                ' Positions 117 and 229 switch to a per-day rate of 16.6666…, which is 250 for 15
                ' days.
                If trabajador.ClavePuesto.Trim = "117" Or trabajador.ClavePuesto.Trim = "229" Then
                    VALORA_26 = 16.666666666666668 * VSUIDO

                End If

            End If


            ' The ceiling applies to every branch, including a captured value. For example, 1600
            ' against a ceiling of 1504 becomes 1504.
            If VALORA_26 > VSMMS Then
                VALORA_26 = VSMMS
            End If


            ' Only a fraction strictly above one half rounds up; everything else is truncated by
            ' Fix. So 187.51 becomes 188, and 187.5 becomes 187.
            If VALORA_26 - Fix(CDec(VALORA_26)) > 0.5 Then
                VALORA_26 = Fix(CDec(VALORA_26)) + 1
            Else
                VALORA_26 = Fix(CDec(VALORA_26))

            End If

            Conceptos("45").Total = VALORA_26

            ' The exempt limit is one daily minimum per counted day.
            VALORB_26 = CDbl(VSMD) * CDbl(VSUIDO)

            ' The exempt part is the smaller of the total and the limit. For example, a total of
            ' 300 with a minimum of 100 and 2 days gives a limit of 200, so 200 is exempt and 100
            ' is added to PGR1.
            VALORA_26 = IIf(Conceptos("45").Total <= VALORB_26, Conceptos("45").Total, VALORB_26)

            Conceptos("EX49").Total = VALORA_26

            ' These += lines add again on every call, so a repeated run on the same collection
            ' counts the amount twice in EXEN and PGR1.
            Conceptos("EXEN").Total += Conceptos("EX49").Total
            Conceptos("PGR1").Total += Conceptos("45").Total - Conceptos("EX49").Total

            Conceptos("45").Exento = VALORA_26
            Conceptos("45").Gravado = Conceptos("45").Total - Conceptos("45").Exento

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region


#Region "Subsidio por Incapasidad"
    ''' <summary>
    ''' Cap1 is read as a number of days paid at 40% of the daily wage. For example, a wage of 200
    ''' and 5 days give 200 × 0.4 × 5 = 400. Cap2 and Cap3 are taken as amounts as they stand.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If

                ' Everything is taxable. If all captures are zero, the Total already held is still
                ' added to PGR1.
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Ajuste a Sueldos Netos"
    ''' <summary>
    ''' Same capture order as concept 46, but every capture is a direct amount. The whole amount is
    ''' taxable and is added to PGR1, even when no capture is set and the old Total stays in place.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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


        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
#End Region


#Region "Reglamento Art. 86 PTU"

    ''' <summary>
    ''' Extra tax on the taxable part of concept 31 when its Reglamento is 86. The taxable amount is
    ''' spread into a monthly share and the tax on salary plus share is compared with the tax on
    ''' salary alone. The difference over the share gives a rate, which is applied to the whole
    ''' taxable amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mImpuestomes As New CLS_IMPUESTOS
        Dim mImpuestoFut As New CLS_IMPUESTOS
        Dim mImpuestoReal As New CLS_IMPUESTOS

        Try

            With mCONCEPTOS
                Dim pMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Monthly salary is the daily wage times the real number of days in the period's
                ' starting month.
                Dim SueldoMensual As Double = mTRABAJADOR.SueldoDiario * pMes
                mImpuestomes.CalculoReglamento113_(SueldoMensual)

                Dim SueldoFuturo As Double
                Dim IsptFuturo As Double
                Dim ImpuestoARR As Double

                If .Item("31").Reglamento = 86 Then
                    SueldoFuturo = .Item("31").Total - .Item("EX31").Total
                    ' For example, 3650 taxable gives 3650 / 365 × 30.4 = 304 as the monthly
                    ' share.
                    IsptFuturo = SueldoFuturo / 365 * 30.4

                    Dim subsidiomes As Double


                    mImpuestoFut.CalculoReglamento113_(SueldoMensual + IsptFuturo)

                    ' If the tax rises by 30.4 for that share of 304, the rate is 0.1, and
                    ' ImpuestoARR becomes 3650 × 0.1 = 365.
                    subsidiomes = mImpuestoFut.ISPT - mImpuestomes.ISPT

                    ' A zero share, meaning nothing taxable in 31, would divide by zero, so the
                    ' result is set to 0 instead.
                    If IsptFuturo <> 0 Then
                        Dim PorcentajeFuturo As Double = (subsidiomes / IsptFuturo)
                        ImpuestoARR = SueldoFuturo * PorcentajeFuturo
                    Else
                        ImpuestoARR = 0
                    End If

                Else
                    ImpuestoARR = 0

                End If

                ' This adds to concept 51 rather than replacing it. A later run of a method that
                ' assigns 51 would therefore discard this amount.
                .Item("51").Total += ImpuestoARR
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "ISPT usando tabla SEGUN TABLA"

    ''' <summary>
    ''' Looks up tax and credit for PGR1 in the period's named table and nets them. A positive net
    ''' goes to 51, and a negative net goes to 51A as a negative number. With PGR1 at zero or below,
    ''' both lookups are skipped and IMP1 and CRED become 0.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '51A Reducido Imss

        Dim trabajador As CLS_TRABAJADORc
        Try


            trabajador = mTRABAJADOR


            With mCONCEPTOS

                Dim ValorGravable As Double = .Item("PGR1").Total

                Dim valorIspt As Double = 0
                Dim ValorCredito As Double = 0

                If ValorGravable > 0 Then

                    valorIspt = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim(), ValorGravable)


                    ValorCredito = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim(), ValorGravable)


                End If

                .Item("IMP1").Total = valorIspt
                .Item("CRED").Total = ValorCredito
                ' For example, IMP1 500 and CRED 600 give −100, so 51 is 0 and 51A is −100. A net
                ' of exactly 0 matches neither branch and leaves 51 and 51A as they were.
                Dim ValorIsptCred As Double = .Item("IMP1").Total - .Item("CRED").Total

                If ValorIsptCred > 0 Then
                    .Item("51").Total = ValorIsptCred
                    .Item("51A").Total = 0
                ElseIf ValorIsptCred < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ValorIsptCred
                End If


                ' A captured 51 clears 51A, and a captured 51A clears 51. Since 51A is checked
                ' second, it wins when both are captured. If all captures are zero, the cleared
                ' concept is 0 and the captured one keeps its computed value.
                If .Item("51").Capturado Then
                    .Item("51A").Total = 0
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & trabajador.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region


#Region "ISPT usando calculo propio (false)"

    ''' <summary>
    ''' Computes tax with its own table arithmetic. Taxable income is turned into a daily rate and
    ''' projected to a 30.4166-day month. The month's tax is read from table 113 and the SUPE amount
    ''' from table 115, and both are brought back to the days worked. Outside the first period of a
    ''' month, the days and amounts already accumulated this month are included, and what was
    ''' already charged is subtracted.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '51A Reducido Imss

        Dim trabajador As CLS_TRABAJADORc
        Try


            trabajador = mTRABAJADOR


            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO
                Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' VSUIDO is the days in this period, counted as in concept 45. VSUIDOACUMUL is the
                ' days already accumulated this month.
                Dim VSUIDO As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("05A").Cap1

                Dim VSUIDOACUMUL As Double = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual


                Dim PGR1ACTUAL As Double

                If PERIODO.IsMesInicio Then

                    If VSUIDO > 0 Then
                        ' For example, PGR1 of 1500 over 15 days is 100 a day, which projects to
                        ' 3041.66.
                        PGR1ACTUAL = ((.Item("PGR1").Total / VSUIDO) * 30.4166)

                    Else
                        PGR1ACTUAL = 0

                    End If
                Else


                    ' Later periods of the month project the combined income over the combined
                    ' days, so the rate reflects the whole month so far.
                    PGR1ACTUAL = .Item("PGR1").Total + ANUALES.Item("PGR1").AcumuladoMensual

                    ' Nothing for a Double is 0, so this is a zero test that guards the division.
                    If (VSUIDO + VSUIDOACUMUL) <> Nothing Then
                        PGR1ACTUAL = PGR1ACTUAL / (VSUIDO + VSUIDOACUMUL)
                        PGR1ACTUAL = PGR1ACTUAL * 30.4166
                    Else
                        PGR1ACTUAL = 0

                    End If

                End If


                'CAPTURAR ISPT SOLO MES
                If .Item("PGR1").Cap1 <> 0 Then
                    ' A captured PGR1 replaces the total, and the projection then uses only this
                    ' period's days, even in a later period of the month.
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PGR1ACTUAL = If(VSUIDO <> 0, ((.Item("PGR1").Total / VSUIDO) * 30.4166), 0)
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    PGR1ACTUAL = If(VSUIDO <> 0, ((.Item("PGR1").Total / VSUIDO) * 30.4166), 0)
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    PGR1ACTUAL = If(VSUIDO <> 0, ((.Item("PGR1").Total / VSUIDO) * 30.4166), 0)
                End If


                Dim X_GETTABLAIMPUESTOS113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1ACTUAL)
                Dim X_GETTABLAIMPUESTOS114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1ACTUAL)
                Dim X_GETTABLAIMPUESTOS115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1ACTUAL)


                Dim VLI_113 As Double = (X_GETTABLAIMPUESTOS113.LimiteInferior)
                Dim VCF_113 As Double = (X_GETTABLAIMPUESTOS113.CuotaFija)
                ' Excedente is a percentage, so it is divided by 100 to give a rate.
                Dim VP_113 As Double = (X_GETTABLAIMPUESTOS113.Excedente) / 100

                Dim VRISPT As Double
                VRISPT = PGR1ACTUAL - VLI_113

                ' Tax is the excess over the lower limit times the rate, plus the fixed fee. For
                ' example, 3041.66 with limit 2700, rate 10% and fee 150 gives 341.66 × 0.10 + 150
                ' = 184.17 for the month, or about 6.055 a day.
                Dim VBM112_113 As Double = VRISPT * VP_113 + VCF_113
                Dim VBM30_4166 As Double = VBM112_113 / 30.4166

                If PERIODO.IsMesInicio Then
                    .Item("IMP1").Total = VBM30_4166 * VSUIDO
                Else
                    ' In a later period, the tax for all days of the month so far minus the IMP1
                    ' already accumulated leaves only the difference for this period. The
                    ' difference can be negative, which is handled further down.
                    .Item("IMP1").Total = (VBM30_4166 * (VSUIDO + VSUIDOACUMUL)) - ANUALES.Item("IMP1").AcumuladoMensual

                End If

                ' SUPE uses only the fixed fee from table 115 for the same projected income,
                ' prorated by days the same way as IMP1.
                Dim VCF_112 As Double = X_GETTABLAIMPUESTOS115.CuotaFija

                Dim VBM30_4166_112 As Double = VCF_112 / 30.4166
                If PERIODO.IsMesInicio Then
                    .Item("SUPE").Total = VBM30_4166_112 * VSUIDO
                Else
                    .Item("SUPE").Total = (VBM30_4166_112 * (VSUIDO + VSUIDOACUMUL)) - ANUALES.Item("SUPE").AcumuladoMensual

                End If

                'SE CAPTURA MES NO MAS
                If .Item("SUPE").Cap1 <> 0 Then
                    ' A captured SUPE replaces the prorated amount before the net is taken.
                    .Item("SUPE").Total = .Item("SUPE").Cap1

                ElseIf .Item("SUPE").Cap2 <> 0 Then
                    .Item("SUPE").Total = .Item("SUPE").Cap2

                ElseIf .Item("SUPE").Cap3 <> 0 Then
                    .Item("SUPE").Total = .Item("SUPE").Cap3

                End If


                ' The net subtracts whatever SUBS holds at this point and the SUPE amount from the
                ' tax. A positive net goes to 51, while zero or a negative net goes to 51S.
                Dim VBM30_416633 As Double = (.Item("IMP1").Total) - (.Item("SUBS").Total + .Item("SUPE").Total)

                If VBM30_416633 > 0 Then
                    .Item("51").Total = VBM30_416633
                    .Item("51S").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51S").Total = VBM30_416633

                End If

                ' A negative tax, which can come from a later-period difference, is moved to 800
                ' as a positive amount, and 51 and 51A are zeroed. 51S keeps the net set above.
                If .Item("IMP1").Total < 0 Then
                    .Item("800").Total = .Item("IMP1").Total * (-1)
                    .Item("51").Total = 0
                    .Item("51A").Total = 0
                End If

                ' When 51 is captured, the last branch means that all-zero captures force 51 to 0.
                ' The same applies to 51S below.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    ElseIf .Item("51").Cap1 = 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    End If
                End If

                If .Item("51S").Capturado Then
                    If .Item("51S").Cap1 <> 0 Then
                        .Item("51S").Total = .Item("51S").Cap1
                    ElseIf .Item("51S").Cap2 <> 0 Then
                        .Item("51S").Total = .Item("51S").Cap2
                    ElseIf .Item("51S").Cap3 <> 0 Then
                        .Item("51S").Total = .Item("51S").Cap3
                    ElseIf .Item("51S").Cap1 = 0 Then
                        .Item("51S").Total = .Item("51S").Cap1
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & trabajador.Clave.Trim & "): " & ex.Message)

        End Try


    End Function
#End Region
#Region "Reglamento Art. 86 Ajuste anual"

    ''' <summary>
    ''' Extra tax on concepts 30 and 21 when their Reglamento is 86, using a fixed 30 days for the
    ''' monthly salary and for the spread. For example, 7300 taxable gives 7300 / 365 × 30 = 600.
    ''' Both results are summed into 51B by assignment, so this replaces any earlier 51B value.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim mImpuestomes As New CLS_IMPUESTOS
        Dim mImpuestoFut As New CLS_IMPUESTOS
        Dim mImpuestoReal As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS

                Dim MesesAguinaldo As Integer = 30

                Dim SueldoMensual As Double = mTRABAJADOR.SueldoDiario * MesesAguinaldo
                mImpuestomes.CalculoReglamento113_(SueldoMensual)

                Dim SueldoFuturo As Double
                Dim IsptFuturo As Double
                Dim ImpuestoARR As Double
                Dim SueldoFuturoFal As Double
                Dim IsptFuturoFal As Double
                Dim ImpuestoARRFal As Double
                Dim subsidiomes As Double
                Dim PorcentajeFuturo As Double

                If .Item("30").Reglamento = 86 Then
                    ' For concept 30, a captured 51B, or failing that a captured 51D, supplies the
                    ' amount from Cap1 directly and skips the spread calculation.
                    If .Item("51B").Capturado Then
                        ImpuestoARR = .Item("51B").Cap1
                    ElseIf .Item("51D").Capturado Then
                        ImpuestoARR = .Item("51D").Cap1
                    Else

                        SueldoFuturo = .Item("30").Total - .Item("EX30").Total
                        IsptFuturo = SueldoFuturo / 365 * MesesAguinaldo

                        mImpuestoFut.CalculoReglamento113_(SueldoMensual + IsptFuturo)

                        subsidiomes = mImpuestoFut.ISPT - mImpuestomes.ISPT

                        If IsptFuturo <> 0 Then
                            PorcentajeFuturo = (subsidiomes / IsptFuturo)
                            ImpuestoARR = SueldoFuturo * PorcentajeFuturo
                        Else
                            ImpuestoARR = 0
                        End If
                    End If
                Else
                    ImpuestoARR = 0

                End If


                ' Concept 21 is handled the same way from its own taxable part, but always by
                ' calculation, with no capture check.
                If .Item("21").Reglamento = 86 Then

                    SueldoFuturoFal = .Item("21").Total - .Item("EX21").Total
                    IsptFuturoFal = SueldoFuturoFal / 365 * MesesAguinaldo

                    mImpuestoReal.CalculoReglamento113_(SueldoMensual + IsptFuturoFal)

                    subsidiomes = mImpuestoReal.ISPT - mImpuestomes.ISPT

                    If IsptFuturoFal <> 0 Then
                        PorcentajeFuturo = (subsidiomes / IsptFuturoFal)
                        ImpuestoARRFal = SueldoFuturoFal * PorcentajeFuturo
                    Else
                        ImpuestoARRFal = 0
                    End If

                Else
                    ImpuestoARRFal = 0

                End If


                .Item("51B").Total = ImpuestoARR + ImpuestoARRFal
                ' In a period that is IsEspecial but not IsEspecial2, only the 51B result remains,
                ' and 51A, 51, IMP1 and CRED are cleared.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "Aguinaldo"

    ''' <summary>
    ''' Applies only when 51D is captured. A zero Cap3 copies Cap1 into Total, and any other Cap3
    ''' sets Total to 0.01.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap3 = 0 Then
                        .Total = .Cap1
                    Else
                        .Total = 0.01
                    End If
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Reglamento Art. 79"

    ''' <summary>
    ''' Finds the tax rate on a month of the worker's daily wage and applies it to the PGR3 total,
    ''' assigning the result to 51C. For example, a monthly salary of 6000 with tax 600 gives 10%,
    ''' so PGR3 of 2000 gives 200. Any earlier 51C total is replaced.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Dim pMes As Integer
        Dim sdmensual As Double
        Dim porcenImp As Double = 0
        Dim impuesto As Double


        Dim mImpuesto As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                pMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                sdmensual = mTRABAJADOR.SueldoDiario * pMes
                mImpuesto.CalculoReglamento113_(sdmensual)

                porcenImp = (mImpuesto.ISPT / sdmensual)

                impuesto = .Item("PGR3").Total * porcenImp
                .Item("51C").Total = impuesto
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AJUSTE A ISPT"
    ''' <summary>
    ''' Copies the first non-zero capture into 51B. With no capture set, 51B keeps whatever
    ''' d_51x_REGLAMENTO_86_ wrote. Otherwise this replaces it, so the order of the two calls
    ''' decides the result.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AJUSTE A CREDITO DISMINUIDO EN ISPT"

    ''' <summary>
    ''' A captured 51C takes Cap1, or 0 when Cap1 is zero. Without a capture, each 51C balance
    ''' charges its Descuento when that leaves something owing, and the remainder is added to Saldo.
    ''' Otherwise the whole balance is charged.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim mSaldo As CLS_SALDOS
        Dim mRestaTemp As Double
        Try

            If mCONCEPTOS("51C").Capturado Then

                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If

            ElseIf mSALDOS IsNot Nothing Then
                For Each mSaldo In mSALDOS
                    If mSaldo.ClaveConcepto = "51C" Then

                        ' For example, Saldo 500 and Descuento 200 add 200 to Total and 300 to
                        ' Saldo. Saldo 150 and Descuento 200 add 150 to Total and nothing to
                        ' Saldo.
                        mRestaTemp = mSaldo.Saldo - mSaldo.Descuento

                        ' Amounts and remainders from several 51C balances add up. When
                        ' mSALDOS is Nothing, 51C is left as is.
                        mCONCEPTOS("51C").Total += IIf(mRestaTemp > 0, mSaldo.Descuento, mSaldo.Saldo)
                        mCONCEPTOS("51C").Saldo += IIf(mRestaTemp > 0, mRestaTemp, 0)
                    End If
                Next
            End If


        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
#End Region


End Class
