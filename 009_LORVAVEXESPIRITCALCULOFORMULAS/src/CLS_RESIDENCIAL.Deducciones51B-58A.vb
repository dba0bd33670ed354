' Computes the deduction concepts 51B through 58A of a payroll run for one worker by writing into
' the Total, and for 51C also the Saldo, of entries in the shared mCONCEPTOS collection, keyed by
' concept code. Most methods first honour a captured amount in Cap1 to Cap3; some, when nothing is
' captured, derive a value from the worker, the period, annual accumulators, balances or global
' tables such as gPARAMS02, gdtFALTAS and the IMSS rate table. Several methods read totals that
' other concepts must already hold, such as PGR3, 42, 45 and 52, so the caller's order of calls
' decides the results. Each method catches any exception itself and shows it in a MessageBox
' prefixed with its name, so a failure leaves totals partly updated instead of stopping the run.
Imports MinetraCore.v5._2._5._2
Imports System.Math
Imports System.Data
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.TABLAS02
Imports Procnasa.v5._2._5._2

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sets concept 51C either from the first nonzero captured value or by applying an effective
    ''' tax rate to the PGR3 total. d_51C_AJUSTE_CREDITO_ also writes 51C, so whichever of the two
    ''' runs last decides its Total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Dim _DIAS_MES As Integer
        Dim _INGRESO_MES As Double
        Dim mPGRav As Double = 0
        Dim mImpuestos = New CLS_IMPUESTOS
        Dim mISRETENIDO As Double

        Try
            With mCONCEPTOS("51C")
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
                    ' The monthly income is the daily wage times the calendar days of the month
                    ' the period starts in. For example, a 30-day month and a daily wage of 200
                    ' give 6000.
                    _DIAS_MES = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    _INGRESO_MES = mTRABAJADOR.SueldoDiario * _DIAS_MES

                    mImpuestos.CalculoReglamento113_(_INGRESO_MES)

                    ' The effective rate is the tax computed on that monthly income divided by the
                    ' income itself. For example, an ISPT of 600 on 6000 gives 0.1.
                    mPGRav = mImpuestos.ISPT / _INGRESO_MES

                    ' Applies the rate to whatever PGR3 already holds, so PGR3 must be computed
                    ' before this call. For example, a PGR3 of 1500 at 0.1 gives 150.
                    mISRETENIDO = mCONCEPTOS("PGR3").Total * mPGRav
                    .Total = mISRETENIDO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Acts only when 51D is captured. Otherwise the Total is left as it was.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               mSALDOS As CLS_SALDOS_COLLECTION, _
                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim eC As CLS_CONCEPTO = mCONCEPTOS("51D")
            If eC.Capturado Then
                ' Cap3 works as a switch. When it is 0 the Total is Cap1, for example 500; any
                ' nonzero Cap3 forces the Total to 0.01 whatever Cap1 holds.
                If eC.Cap3 = 0 Then eC.Total = eC.Cap1 Else eC.Total = 0.01
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three
    ''' are zero the Total keeps its previous value.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' A captured 51C uses only Cap1. Otherwise the method draws down each 51C balance, adding to
    ''' the existing Total rather than resetting it.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION)

        Try
            If mCONCEPTOS("51C").Capturado Then
                ' se valida con captura
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' se valida con saldos
                If mSALDOS IsNot Nothing Then
                    ' Every balance row keyed 51C contributes, so several rows add up in Total
                    ' while Saldo ends with the last row's remainder.
                    For Each rSaldo As CLS_SALDOS In mSALDOS
                        If rSaldo.ClaveConcepto = "51C" Then
                            ' The remainder decides whether the full installment fits within the
                            ' balance.
                            Dim rDif As Double = rSaldo.Saldo - rSaldo.Descuento
                            ' With a balance of 1000 and an installment of 300, the Total grows by
                            ' 300 and the Saldo becomes 700. With a balance of 200 and an
                            ' installment of 300, only 200 is taken and the Saldo becomes 0. An
                            ' exact match also takes the balance and leaves 0.
                            mCONCEPTOS("51C").Total += IIf(rDif > 0, rSaldo.Descuento, rSaldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(rDif > 0, rDif, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as 51B, without a Capturado check. When all three captured values
    ''' are zero the Total is unchanged.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(mTRABAJADOR As CLS_TRABAJADORc, _
                                                    mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the worker's IMSS quota (concept 52) from the integrated salary, the DF minimum
    ''' wage, a dated rate table and several day counters that must already be totalled in
    ''' mCONCEPTOS.
    ''' </summary>
    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       mSALDOS As CLS_SALDOS_COLLECTION, _
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim _SALARIO_MINIMO_FD As Double = gPARAMS02.SalarioMinimoDf
                Dim _SALARIO_MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                Dim _DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim AcumDiasPeriodoAnterior As Integer
                Dim _DIAS_PERIODO As Integer
                Dim TotalSaldo As Integer
                AcumDiasPeriodoAnterior = mANUALES("DAUS").AcumuladoMensual
                AcumDiasPeriodoAnterior = AcumDiasPeriodoAnterior - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)


                If _DIAS_PERIODO >= 7 Then
                    AcumDiasPeriodoAnterior = AcumDiasPeriodoAnterior - 7
                Else
                    AcumDiasPeriodoAnterior = 0
                End If

                ' TotalSaldo is the absence days (DAUS) net of the incapacity and leave days
                ' (DINCAP, DIASM, DIAST). It feeds the three day counts built from UNIVERSO below.
                TotalSaldo = .Item("DAUS").Total
                TotalSaldo = TotalSaldo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim salDiaOAntcGralDSumSDO As Integer = AcumDiasPeriodoAnterior + TotalSaldo

                salDiaOAntcGralDSumSDO = IIf(salDiaOAntcGralDSumSDO < 0, 0, salDiaOAntcGralDSumSDO)


                ' UNIVERSO is the sum of the period's day counters, taken as each concept's Total.
                Dim UNIVERSO As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DPXP").Total
                Dim PDV As Integer = 0
                ' PDV adds one day only when all five conditions hold. VB's And does not
                ' short-circuit, so TipoTrabajador is trimmed even when an earlier test fails.
                If _DIAS_MES = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                    PDV = 1
                End If

                Dim c As CLS_CONCEPTO = mCONCEPTOS("52")
                ' DNTSP, DACPerDSumAusP and DPFP share the same formula. For example, UNIVERSO 15,
                ' DAUS 2 and one incapacity day give TotalSaldo 1 and a count of 15 + 1 - 1 = 15.
                Dim DNTSP As Integer = UNIVERSO + TotalSaldo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DACPerDSumAusP As Integer = UNIVERSO + TotalSaldo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DPFP As Integer
                DPFP = UNIVERSO + TotalSaldo - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                ' DWPP and DWPS leave out TotalSaldo. With the same numbers they give 15 - 1 = 14.
                Dim DWPP As Integer = UNIVERSO - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim DWPS As Integer
                DWPS = UNIVERSO - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' A captured quota uses the first nonzero Cap value. Only a Cap1 amount is also
                ' added to the DNOM total.
                If c.Capturado Then
                    If c.Cap1 <> 0 Then
                        c.Total = c.Cap1
                        mCONCEPTOS("DNOM").Total += c.Cap1
                    ElseIf c.Cap2 <> 0 Then
                        c.Total = c.Cap2
                    ElseIf c.Cap3 <> 0 Then
                        c.Total = c.Cap3
                    Else
                        c.Total = 0
                    End If
                Else
                    Dim DNT As Integer
                    Dim SN As Double
                    ''
                    If mTRABAJADOR.SueldoIntegrado < (_SALARIO_MINIMO_FD * 1.0452) Then
                        ' Below 1.0452 times the DF minimum wage no quota is charged. For example,
                        ' a minimum of 100 gives a threshold of 104.52. Exit Function skips the
                        ' 52A reset done at the end.
                        .Item("52").Total = 0
                        Exit Function
                    End If

                    SN = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                    Dim SX As Double = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / UNIVERSO

                    Dim SDO As Double = mTRABAJADOR.SueldoIntegrado
                    Dim dbPORCIMSS As DataRow()
                    Dim drPORCIMSS As DataRow


                    Dim CTE_PATRONAL As Double
                    Dim PRESTACIONES_DINERO As Double
                    Dim GASTOS_MEDICOS_PENSIONADOS As Double
                    Dim INVALIDEZ_VIDA As Double
                    Dim CESANTIA_VEJEZ As Double
                    Dim CESANTIA_VEJEZ_SM As Integer
                    Dim IVCM As Integer


                    ' Picks the most recent rate row whose FECHA is not after the current clock
                    ' time, since the rows are sorted by descending FECHA. The period's own dates
                    ' are not used.
                    dbPORCIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                    ' When no row qualifies every rate stays 0, so each component below is 0 and
                    ' the quota comes out 0.
                    If dbPORCIMSS.Length > 0 Then
                        drPORCIMSS = dbPORCIMSS(0)

                        ' Null rate columns fall back to 0 and drop that component.
                        CTE_PATRONAL = IIf(IsDBNull(drPORCIMSS("cpt")) = False, drPORCIMSS("cpt"), 0)
                        PRESTACIONES_DINERO = IIf(IsDBNull(drPORCIMSS("pdt")) = False, drPORCIMSS("pdt"), 0)
                        GASTOS_MEDICOS_PENSIONADOS = IIf(IsDBNull(drPORCIMSS("crpt")) = False, drPORCIMSS("crpt"), 0)
                        INVALIDEZ_VIDA = IIf(IsDBNull(drPORCIMSS("ivt")) = False, drPORCIMSS("ivt"), 0)
                        CESANTIA_VEJEZ = IIf(IsDBNull(drPORCIMSS("cvt")) = False, drPORCIMSS("cvt"), 0)
                        ' These two values are multiples of the minimum wage that cap the salary
                        ' base for the invalidity and retirement components.
                        CESANTIA_VEJEZ_SM = IIf(IsDBNull(drPORCIMSS("cvst")) = False, drPORCIMSS("cvst"), 0)
                        IVCM = IIf(IsDBNull(drPORCIMSS("ivst")) = False, drPORCIMSS("ivst"), 0)
                    End If


                    DNT = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + PDV + .Item("DPXP").Total
                    Dim DF As Integer = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

                    If mPERIODO.Categoria = "QUINCENAL" And DF >= 15 Then
                        DNT = DNT - PDV
                    End If

                    Dim DAU As Integer = .Item("DAUS").Total - DF


                    DNT = IIf(DNT <= 0, 0, DNT)


                    DF = IIf(DF <= 0, 0, DF) ' validar si es negativo y mandar cero

                    DAU = IIf(DAU <= 0, 0, DAU)

                    If DNT < DF + DAU Then
                        DF = 0
                    End If

                    '' FORMULA DE CUOTAS IMSS IMPORTANTE ''

                    ' RUBRO II CONTRIBUCIONES A CARGO DEL PATRÓN

                    Dim PS As Double
                    ' Only the part of the salary above three minimum wages is charged. For
                    ' example, SDO 500, a minimum of 100, a 1.1% rate and 15 days give (500 - 300)
                    ' * 0.011 * 15 = 33. A salary below the floor yields a negative value that is
                    ' clamped to 0.
                    PS = ((SDO - (3 * _SALARIO_MINIMO_FD)) * (CTE_PATRONAL / 100) * DNTSP)

                    If PS < 0 Then
                        PS = 0
                    End If

                    ' The money benefits and pensioners' medical components apply their rate to
                    ' the full integrated salary per counted day, with no floor or cap.
                    Dim GPM As Double = SDO * (PRESTACIONES_DINERO / 100) * DACPerDSumAusP  ' RUBRO II CONTRIBUCIONES A CARGO DEL PATRÓN

                    Dim ESP As Double = SDO * (GASTOS_MEDICOS_PENSIONADOS / 100) * DPFP ' RUBRO II CONTRIBUCIONES A CARGO DEL PATRÓN

                    Dim SP As Double


                    ' The base is capped at IVCM minimum wages. For example, IVCM 25 and a minimum
                    ' of 100 give a cap of 2500, so an SDO of 3000 is charged on 2500 while an SDO
                    ' of 2000 is charged on 2000.
                    If mTRABAJADOR.SueldoIntegrado >= (IVCM * _SALARIO_MINIMO_FD) Then
                        SP = _SALARIO_MINIMO_FD * IVCM * (INVALIDEZ_VIDA / 100) * DWPP
                    Else
                        SP = mTRABAJADOR.SueldoIntegrado * (INVALIDEZ_VIDA / 100) * DWPP
                    End If

                    Dim INSGRANV_SM As Double

                    ' Same capping rule as above, using the retirement cap and the DWPS day count.
                    If mTRABAJADOR.SueldoIntegrado >= CESANTIA_VEJEZ_SM * _SALARIO_MINIMO_FD Then

                        INSGRANV_SM = _SALARIO_MINIMO_FD * CESANTIA_VEJEZ_SM * (CESANTIA_VEJEZ / 100) * DWPS
                    Else
                        INSGRANV_SM = mTRABAJADOR.SueldoIntegrado * (CESANTIA_VEJEZ / 100) * DWPS
                    End If

                    If PS < 0 Then
                        PS = 0
                    End If

                    ' The quota is the sum of the five components. 52A is zeroed on this derived
                    ' path only.
                    .Item("52").Total = PS + GPM + ESP + SP + INSGRANV_SM
                    .Item("52A").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' After this method, 53 and 45 always hold the same amount. A captured Cap1 overwrites 45,
    ''' which changes what later readers of 45 see.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' A captured 54 with a zero Cap1 leaves both 54 and 54A unchanged. In every other case 54A
    ''' mirrors 54.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               mSALDOS As CLS_SALDOS_COLLECTION, _
                               mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Copies concept 42, so 42 must already be computed.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the captured Cap1 when present. Otherwise the amount is delegated to
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia after loading the worker's basic kardex.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    mTRABAJADOR.LoadKardexBasico()
                    ' Passes the current totals of PERC, 51, 51A, 52 and NOGR, six zero arguments
                    ' in between. The result therefore depends on those concepts, including
                    ' d_52_Imss, having run first.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, _
                            .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, _
                            0, 0, 0, 0, 0, 0, _
                            .Item("NOGR").Total)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Infonavit credit deduction (concept 56) from the credit type, a day count and
    ''' the worker's credit value. diasDeCredito spreads the monthly amounts over 30 days.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, _
                                          mPERIODO As CLS_PERIODO, _
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          mSALDOS As CLS_SALDOS_COLLECTION, _
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Const diasDeCredito As Integer = 30

        Dim dias, sm As Double, factorDelMes As Double
        Dim s As String
        Dim df As Integer
        Dim c As CLS_CONCEPTO
        Dim rFaltas As DataRow()
        Dim credito_vsmdf As Double = 0
        Dim registroInfonavit As DataRow()
        Dim salarioIntegradoRelativo As Double
        Dim sFiltro As String
        Dim descuentoFijo As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR

                    factorDelMes = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                    c = mCONCEPTOS("56")
                    If c.Capturado Then
                        If c.Cap1 <> 0 Then
                            c.Total = c.Cap1
                        ElseIf c.Cap2 <> 0 Then
                            c.Total = c.Cap2
                        ElseIf c.Cap3 <> 0 Then
                            c.Total = c.Cap3
                        Else
                            c.Total = 0
                        End If
                    Else
                        ' A Tipo_mov_infonavit of 1 zeroes the deduction. A credit type outside 1
                        ' to 4 leaves the Total unchanged.
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                If mTRABAJADOR.InfonavitProporcional Then
                                    ' In proportional mode the days start from
                                    ' DiasCalculoInfonavit and lose every absence and incapacity
                                    ' recorded from the credit start date to the period end.
                                    dias = mTRABAJADOR.DiasCalculoInfonavit

                                    s = "(cve146='" & .Clave.Trim() & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    rFaltas = gdtFALTAS.Select(s)
                                    ' Each matching row counts as one day, so duplicate rows for
                                    ' the same date are subtracted twice.
                                    df = rFaltas.Length

                                    s = "(CLAVE_TRABAJADOR='" & .Clave.Trim() & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    rFaltas = gdtINCAPACIDADES.Select(s)
                                    df = df + rFaltas.Length
                                    ' The day count is floored at 0, so heavy absences give a zero
                                    ' deduction, never a negative one.
                                    dias = dias - df
                                    If dias <= 0 Then
                                        dias = 0
                                    End If
                                Else
                                    ' In non-proportional mode the days come from the period's day
                                    ' concepts minus absences. This path has no floor at 0.
                                    dias = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                    dias = dias - mCONCEPTOS("DAUS").Total
                                End If
                                factorDelMes = mTRABAJADOR.DiasTopeInfonavit

                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then  ' porcentaje
                                    ' For credits granted up to a fixed cutoff, the percentage
                                    ' comes from a table ranged by salary in minimum wages. Later
                                    ' credits use ValorCredito as the percentage directly.
                                    If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                        Dim _SALARIO_MINIMO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                                        salarioIntegradoRelativo = mTRABAJADOR.SueldoIntegrado / _SALARIO_MINIMO

                                        ' consultamos la tabla
                                        sFiltro = "Rango_inferior < " & salarioIntegradoRelativo & " AND Rango_superior >= " & salarioIntegradoRelativo
                                        ' Ranges are open below and closed above. A relative
                                        ' salary exactly equal to a Rango_inferior falls into the
                                        ' lower row. With no matching row the percentage stays 0
                                        ' and the deduction is 0.
                                        registroInfonavit = gdtDESCUENTOsINFONAVIT.Select(sFiltro)
                                        If registroInfonavit.Length > 0 Then
                                            ' Values of 20, 25 and 30 select the table column of
                                            ' the same name. Any other value is used as the
                                            ' percentage itself.
                                            If mTRABAJADOR.ValorCredito = 20 Then
                                                credito_vsmdf = registroInfonavit(0)("20%")
                                            ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                                credito_vsmdf = registroInfonavit(0)("25%")
                                            ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                                credito_vsmdf = registroInfonavit(0)("30%")
                                            Else
                                                credito_vsmdf = mTRABAJADOR.ValorCredito
                                            End If
                                        End If
                                    Else
                                        credito_vsmdf = mTRABAJADOR.ValorCredito
                                    End If

                                    ' For example, a percentage of 20, an integrated salary of 400
                                    ' and 15 days give 20 * 400 * 15 / 100 = 1200.
                                    c.Total = credito_vsmdf * (mTRABAJADOR.SueldoIntegrado * dias) / 100

                                    'descuento fijo ordinario
                                    '----------------------------------------------------------------------------------------------------
                                    Dim sdi As Double = mTRABAJADOR.SueldoIntegrado
                                    Dim pcd As Double = credito_vsmdf / 100
                                    '-----------------------------------------------------------------------------------------------------

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then '' factor
                                    ' ValorCredito is a monthly amount spread over 30 days. For
                                    ' example, 900 over 15 days gives 450.
                                    c.Total = mTRABAJADOR.ValorCredito / diasDeCredito * dias
                                    descuentoFijo = mTRABAJADOR.ValorCredito / diasDeCredito
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then '' salarios minimos
                                    sm = gPARAMS02.SalarioMinimoDf
                                    ' ValorCredito is a number of monthly minimum wages. For
                                    ' example, a minimum of 100 and a value of 15 give 1500 / 30 =
                                    ' 50 per day, so 750 for 15 days.
                                    c.Total = sm * mTRABAJADOR.ValorCredito / diasDeCredito * dias
                                    descuentoFijo = sm * mTRABAJADOR.ValorCredito / diasDeCredito
                                End If
                            End If
                        Else
                            c.Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as 51B. When nothing is captured the Total is unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero rule as 51B. When all captured values are zero the Total is unchanged.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               mSALDOS As CLS_SALDOS_COLLECTION, _
                                               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58 uses Cap1 or 0. Otherwise the fixed amount from gPARAMS02 applies only in a
    ''' month-end period to category S workers with a positive 01 total; in all other cases the
    ''' Total is unchanged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' El movimiento complementario aplicará en la última quincena del mes.
                    If mPERIODO.IsMesFin Then

                        ' And does not short-circuit, so concept 01 is looked up even for workers
                        ' outside category S.
                        If mTRABAJADOR.CategoriaFactor.Trim() = "S" And .Item("01").Total > 0 Then

                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 58A uses Cap1 or 0. Otherwise the registration fee is charged by the test below,
    ''' and the Total is unchanged when the test fails.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
    mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    'Si es la primera vez.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                        ' A zero annual PERC accumulation is what marks the worker as new. Any
                        ' earlier perception in the year suppresses the fee.
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
End Class
