' Computes payroll perceptions and deductions for a worker and period by reading and writing
' entries of a shared concept collection keyed by codes such as "40", "42", "45" and "51". Each
' routine takes either captured values (Cap1, Cap2, Cap3) or a formula built from the daily wage,
' day counts and gPARAMS02 parameters. It then splits the amount into Exento and Gravado and adds
' to running totals such as PSGR, PGR1, EX44 and EX49. Several routines add with +=, and some read
' totals that others fill: 45A reads 45, d_51x adds onto 51, and the formulas read DVIG, DVAC and
' DPEND. The caller must therefore run them in order and once per calculation. No routine assigns
' a return value, so each returns Nothing; an exception is shown in a MessageBox and the rest of
' that routine is skipped.
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_REEF28
    Implements I_FORMULARIO
    ''' <summary>
    ''' Premium of concept 40 comes from the captured value when there is one, and otherwise from a
    ''' formula on the minimum-wage or UMA base; the whole amount is treated as gravado.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim SalBase As Double
            Dim dblImporte As Double
            Dim SalMin As Double
            ' AplicaUma is compared with the text "SI", and any other value selects
            ' SalarioMinimoDf; IIf evaluates both candidate values before choosing.
            SalMin = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalBase = SalMin
            With mCONCEPTOS("40")
                ' With capture, the first non-zero of Cap1, Cap2 and Cap3 wins, and all three at
                ' zero yields 0, so a captured concept can be forced to zero.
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
                    ' Days paid are the sum of the DVIG, DVAC and DPEND totals, which must already
                    ' be filled. Example: base 100 and 15 days give 100 * 0.2 * 15 = 300.
                    dblImporte = SalBase * 0.2 * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                    ' Both branches halve dblImporte, so with the example above Total is 150 for
                    ' any worker type.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = dblImporte / 2
                    Else
                        .Total = dblImporte / 2
                    End If
                End If
                ' Exento is fixed at zero, so Gravado equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same scheme as p_40_PremioPuntualidad, applied to concept 41 with identical factors and day
    ''' concepts.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim SalBase As Double
            Dim dblImporte As Double
            Dim SalMin As Double
            SalMin = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SalBase = SalMin
            With mCONCEPTOS("41")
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
                    dblImporte = SalBase * 0.2 * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = dblImporte / 2
                    Else
                        .Total = dblImporte / 2
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings-fund contribution of concept 42: caps the computed total, limits the exempt part by
    ''' what EX42 already exempted in the month, and adds the non-exempt part to PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim p As CLS_PERIODO = mPERIODO
                Dim t As CLS_TRABAJADORc = mTRABAJADOR
                Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim ca As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim NumDias As Integer
                Dim EXENTO As Double
                Dim TOTAL As Double
                Dim PrimaXDia As Double
                Dim Prima As Double = 0.0
                ' SalMin (chosen by AplicaUma) drives the ceiling on the total, while SalBase
                ' (chosen by the Exento_UMA flag) drives the exempt ceiling, so the two ceilings
                ' can use different bases.
                Dim SalMin As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SalBase As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim TopeExento As Double
                Dim ExentoYaAcumulado As Double
                ' TOPEs
                Dim GravadoTope As Double = SalMin * 30 * 10 * 0.13  ' porque dice gravado 50 %
                ' Example: SalMin 100 gives 100 * 30 * 10 * 0.13 = 3900, which is halved to 1950
                ' as the ceiling for a computed total.
                GravadoTope = GravadoTope / 2
                TopeExento = SalBase * 30 * 10 * 0.13

                ' The exempt ceiling is reduced by the monthly accumulation of EX42 from the
                ' annual collection and floored at 0. Example: 3900 - 1000 = 2900, while an
                ' accumulation of 4000 leaves 0.
                ExentoYaAcumulado = ca("EX42").AcumuladoMensual
                TopeExento = TopeExento - ExentoYaAcumulado
                TopeExento = IIf(TopeExento <= 0, 0, TopeExento)


                ' p.Dias is kept only on the captured path; the formula path replaces NumDias with
                ' the sum of the day concepts.
                NumDias = p.Dias

                ' The captured path reads Cap1 only and does not apply GravadoTope, so only the
                ' exempt ceiling limits Exento.
                If .Item("42").Capturado Then
                    If .Item("42").Cap1 <> 0 Then
                        TOTAL = .Item("42").Cap1
                    Else
                        TOTAL = 0
                    End If

                    If TOTAL > TopeExento Then
                        cc("42").Exento = TopeExento
                    Else
                        cc("42").Exento = TOTAL
                    End If

                Else
                    NumDias = cc("DVIG").Total + cc("DVAC").Total + cc("DPEND").Total

                    Dim prentori As Double

                    ' The first character of the trimmed TipoTrabajador selects the rate: "S" uses
                    ' FondoAhorroSp, and every other value uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        prentori = gPARAMS02.FondoAhorroSp
                    Else
                        prentori = gPARAMS02.FondoAhorroCp
                    End If

                    ' Example: SueldoDiario 500, 15 days and rate 0.1 give 750. That is below a
                    ' 1950 ceiling, so with 2900 of exempt room Exento is 750 and nothing goes to
                    ' PSGR.
                    TOTAL = t.SueldoDiario * NumDias * prentori

                    If TOTAL > GravadoTope Then
                        TOTAL = GravadoTope
                    End If

                    If TOTAL > TopeExento Then
                        cc("42").Exento = TopeExento
                    Else
                        cc("42").Exento = TOTAL
                    End If
                End If

                ' EX42 receives this period's exempt amount; it is the same concept whose monthly
                ' accumulation reduced TopeExento above.
                cc("42").Total = TOTAL
                cc("EX42").Total = cc("42").Exento

                ' PSGR is accumulated with +=, so it must be reset before the run and this routine
                ' called once per calculation.
                cc("PSGR").Total += cc("42").Total - cc("EX42").Total

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Interest of concept 42A comes only from capture, and without capture Total keeps whatever it
    ''' held. Exento and Gravado are set to zero in both cases.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("42A")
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
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Return of the fund for concept 44 uses the captured value, or else the balance of saldo "54"
    ''' when that entry exists; the whole amount is exempt.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("44")
                ' Unlike p_40, a captured concept with all three caps at zero leaves Total
                ' unchanged instead of zeroing it.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                Else
                    ' A missing "54" saldo leaves Total as it was.
                    If mSALDOS("54") IsNot Nothing Then .Total = mSALDOS("54").Saldo
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                ' EX44 is shared with p_44A_DevolucionFondoAhorroEmpresa and both add to it, so
                ' each call adds its exempt amount again.
                mCONCEPTOS("EX44").Total += .Exento


            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_44 for concept 44A; it also reads saldo "54" and adds into EX44.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                Else
                    If mSALDOS("54") IsNot Nothing Then .Total = mSALDOS("54").Saldo
                End If
                .Exento = .Total
                .Gravado = .Total - .Exento
                mCONCEPTOS("EX44").Total += .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fund settlement for concept 43 uses the captured value, or else the annual accumulation of
    ''' 54 less half of concept 71's total; Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("43")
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
                    ' Division binds before subtraction, so only 71 is halved. Example: 12000 -
                    ' 4000 / 2 = 10000.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same formula as p_43 for concept 43A; both read the same 54 and 71 values, so without
    ''' capture they produce equal totals.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS("43A")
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - mCONCEPTOS("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Grocery vouchers of concept 45 work in four steps. The routine computes an amount, caps it
    ''' at 30 days of the base, limits the exempt part by what EX49 already exempted in the month,
    ''' and adds the gravado part to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                Dim p As CLS_PERIODO = mPERIODO
                Dim t As CLS_TRABAJADORc = mTRABAJADOR
                Dim cc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim ca As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' At the month's starting period the function leaves without writing anything.
                If p.IsMesInicio Then Exit Function

                Dim SalBase As Double
                Dim Porcentaje As Double
                Dim Monto, TopeGravado, TopeExento, Fondo As Double

                Dim NumDias, NumDiasAcumulados, TotalDiasMes As Integer
                NumDias = cc("DVIG").Total + cc("DVAC").Total + cc("DPEND").Total
                ' Days and income accumulated earlier in the month come from mANUALES, so the
                ' month-end formula spans the current and earlier periods together.
                NumDiasAcumulados = ca("DVIG").AcumuladoMensual + ca("DVAC").AcumuladoMensual + ca("DPEND").AcumuladoMensual
                TotalDiasMes = DateTime.DaysInMonth(Year(p.FechaInicial), Month(p.FechaInicial))

                Dim SumaIngMes As Double = ca("01").AcumuladoMensual + ca("05").AcumuladoMensual + ca("20").AcumuladoMensual


                ' When FechaIngreso falls inside the period, the monthly accumulations are
                ' discarded and only this period's values count.
                If (t.FechaIngreso >= p.FechaInicial And t.FechaIngreso <= p.FechaFinal) Then
                    NumDiasAcumulados = 0
                    SumaIngMes = 0.0
                End If

                Dim SalMin As Double
                SalMin = IIf(mCONCEPTOS("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                SalBase = SalMin

                Dim SalMinTope As Double
                SalMinTope = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Example: base 100 gives a gravado ceiling of 3000. With SalMinTope 100 and 1200
                ' already in EX49 this month, the exempt ceiling is 1800. Both ceilings are
                ' rounded by Redondea.
                TopeGravado = SalBase * 30
                TopeGravado = Redondea(TopeGravado)

                TopeExento = SalMinTope * 30

                TopeExento = TopeExento - ca("EX49").AcumuladoMensual
                TopeExento = IIf(TopeExento <= 0, 0, TopeExento)
                TopeExento = Redondea(TopeExento)

                Monto = 0.0#
                ' There are three cases: captured, month end by formula, and any other period.
                ' Without capture and outside month end, vouchers are computed with the Cp
                ' percentage only when ValesDespensaCp is positive.
                If (p.IsMesFin Or cc("45").Capturado) Then

                    If cc("45").Capturado Then
                        ' The captured amount from Cap1 is not limited by TopeGravado; only its
                        ' exempt part is capped.
                        Monto = cc("45").Cap1
                        If Monto > TopeExento Then
                            Fondo = TopeExento
                        Else
                            Fondo = Monto
                        End If

                    Else
                        ' IsMesFin is already true inside this branch. "S" workers get SalBase *
                        ' Porcentaje / 30 per day, "C" workers get a share of concepts 01, 05 and
                        ' 20 plus earlier income, and any other type leaves Monto at 0, so nothing
                        ' is written. Example: 100 * 0.4 / 30 * (20 + 10) = 40.
                        If Mid(t.TipoTrabajador.Trim, 1, 1) = "S" And p.IsMesFin Then
                            Porcentaje = gPARAMS02.ValesDespensaSp
                            Monto = SalBase * Porcentaje / 30 * (NumDias + NumDiasAcumulados)
                        ElseIf Mid(t.TipoTrabajador.Trim, 1, 1) = "C" And p.IsMesFin Then
                            Porcentaje = gPARAMS02.ValesDespensaCp
                            Monto = (cc("01").Total + cc("05").Total + cc("20").Total + SumaIngMes) * Porcentaje
                        End If
                        Monto = Redondea(Monto)
                        If Monto > TopeGravado Then
                            Monto = TopeGravado
                        End If

                        If Monto > TopeExento Then
                            Fondo = TopeExento
                        Else
                            Fondo = Monto
                        End If

                    End If  'cc("45").Capturado

                Else
                    Porcentaje = gPARAMS02.ValesDespensaCp
                    If Porcentaje > 0 Then
                        ' Example: 5000 this period plus 3000 earlier at rate 0.1 gives 800, under
                        ' the 3000 ceiling, and all 800 fits in 1800 of exempt room.
                        Monto = (cc("01").Total + cc("05").Total + cc("20").Total + SumaIngMes) * Porcentaje
                        Monto = Redondea(Monto)
                        If Monto > TopeGravado Then
                            Monto = TopeGravado
                        End If
                        If Monto > TopeExento Then
                            Fondo = TopeExento
                        Else
                            Fondo = Monto
                        End If
                    End If
                End If

                ' With a zero Monto, concept 45 keeps its earlier values and neither EX49 nor PSGR
                ' changes.
                If Monto > 0 Then
                    cc("45").Total = Monto
                    ' EX49 takes this period's exempt vouchers; it is the same concept whose
                    ' monthly accumulation cut TopeExento above.
                    cc("EX49").Total = Fondo


                    cc("45").Exento = Fondo
                    cc("PSGR").Total += cc("45").Total - cc("45").Exento
                End If
            End With
        Catch ex As Exception
            ' The message includes the worker's Clave to locate the failing record.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Complement 45A must run after p_45_ValesDespensa, because it rebuilds concept 49 from 45's
    ''' Total. Its Exento is zero and Gravado equals its total, while the same total is added to
    ''' PGR1, EX49, EXEN and the exempt part of 49.
    ''' </summary>
    Public Function p_45A_COMPLEMENTO_VALES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' Without capture, Total keeps its prior value, and that value is still added to
                ' the totals below.
                If .Item("45A").Capturado Then
                    .Item("45A").Total = .Item("45A").Cap1

                End If
                .Item("PGR1").Total += .Item("45A").Total

                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
                ' 20210219 se dearma el entuerto
                .Item("EX49").Total += .Item("45A").Total
                .Item("EXEN").Total += .Item("45A").Total
                ' The Total of 49 is assigned but its Exento is incremented, so the result depends
                ' on what Exento held before, and a second call adds 45A twice. Example: 45 = 800,
                ' 45A = 200 and a prior Exento of 600 give Total 1000, Exento 800 and Gravado 200.
                .Item("49").Total = .Item("45").Total + .Item("45A").Total
                .Item("49").Exento += .Item("45A").Total
                .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_COMPLEMENTO_VALES : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Incapacity subsidy of concept 46 is active only when Subsidio_Incap is non-zero, and that
    ''' setting also decides the tax split.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim t As CLS_TRABAJADORc = mTRABAJADOR
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    ' Cap1 counts days at 40 % of the daily wage, Cap2 counts days at the full
                    ' wage, and Cap3 is a direct amount. Example: SueldoDiario 500 and Cap1 3 give
                    ' 600. All three at zero leave Total unchanged.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = t.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = t.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Value 1 makes the subsidy fully gravado and 2 makes it fully exempt; any
                    ' other non-zero value leaves Exento and Gravado as they were.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net-wage adjustment of concept 50 takes the first non-zero capture without checking
    ''' Capturado, adds it to PGR1 and treats it as fully gravado.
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
                ' PGR1 is incremented even when no cap is set, adding whatever Total already held,
                ' so each call adds again.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Adjustment perception 890Z copies Cap1 only when captured; nothing is split or accumulated.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Deduction 590Z follows the same rule as 890Z: Cap1 is copied only when captured.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Extra tax on PTU under Reglamento 86 compares the tax on a monthly wage base with and
    ''' without a monthly share of the gravado PTU. It turns the difference into a rate, applies
    ''' that rate to the whole gravado PTU and adds the result to deduction 51.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mImportesRegla113 As New CLS_IMPUESTOS
        Dim mImportesRegla113_SinPTU As New CLS_IMPUESTOS

        Dim mImportesRegla113_IDEAL As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim DifISPT As Double
                Dim PTU_DIARIO, GrabadoIdeal As Double
                Dim DifISPT_Obtenido, TasaObtenida As Double
                Dim NumDiasPeriodo As Integer
                Dim ptum As Double

                Dim SalBaseNormal As Double


                ' The base is SueldoDiario times the number of days in the period's starting
                ' month. Example: 500 * 30 = 15000.
                NumDiasPeriodo = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SalBaseNormal = mTRABAJADOR.SueldoDiario * NumDiasPeriodo
                mImportesRegla113.CalculoReglamento113SinSubsEmp_(SalBaseNormal)

                ' The extra tax applies only when concept 31 carries Reglamento 86; otherwise 0 is
                ' added.
                If .Item("31").Reglamento = 86 Then
                    ptum = .Item("31").Total - .Item("EX31").Total
                    ' Example: gravado PTU of 10000 gives 10000 / 365 * 30.4 ≈ 832.88, so the
                    ' second calculation runs on 15832.88.
                    PTU_DIARIO = ptum / 365 * 30.4
                    GrabadoIdeal = SalBaseNormal + PTU_DIARIO

                    ' para obtener el ISPT con PTU
                    mImportesRegla113_SinPTU.CalculoReglamento113SinSubsEmp_(GrabadoIdeal)
                    ' mImportesRegla113_SinPTU was fed GrabadoIdeal, which includes the PTU share,
                    ' so DifISPT is the extra tax that share causes.
                    DifISPT = mImportesRegla113_SinPTU.ISPT - mImportesRegla113.ISPT
                    If PTU_DIARIO <> 0 Then
                        ' Example: a difference of 150 gives a rate of about 0.18, and 10000 *
                        ' 0.18 ≈ 1801 is the amount added. The zero check avoids dividing when
                        ' there is no gravado PTU.
                        TasaObtenida = DifISPT / PTU_DIARIO
                        DifISPT_Obtenido = ptum * TasaObtenida
                    Else
                        DifISPT_Obtenido = 0
                    End If

                Else

                    DifISPT_Obtenido = 0
                End If
                ' The result is added with +=, so it stacks on what 51 already holds, and calling
                ' twice adds twice.
                .Item("51").Total += DifISPT_Obtenido
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable entry for the table-based tax: the whole computation happens in
    ''' CalculaISRNominaSegunTabla with the same arguments, and this wrapper only reports its
    ''' errors.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function
End Class
