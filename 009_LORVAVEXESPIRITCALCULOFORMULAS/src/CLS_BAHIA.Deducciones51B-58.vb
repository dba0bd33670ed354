' Computes the payroll concepts for tax adjustments, social-security (IMSS), food vouchers,
' savings fund, alimony, housing credit (Infonavit) and union dues. Each method stores its result
' in the Total of a concept looked up by code in mCONCEPTOS. A captured amount (Capturado with
' Cap1, Cap2 or Cap3) usually takes priority over the calculated one. Otherwise the value comes
' from worker data, the period, annual accumulators, global parameters (gPARAMS02) and shared data
' tables. Several methods read other concepts' Totals (PGR3, 45, 42, PERC, 51, 52, DVIG and
' others), so those concepts must already be calculated when these methods run.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.MODULO_0

Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO
#Region "PERCEPCIONES "
    ''' <summary>
    ''' Result goes into concept 51C. A captured value takes the first nonzero of Cap1, Cap2 and
    ''' Cap3, or 0 if all are zero. Otherwise it applies the effective tax rate of a full month's
    ''' salary to the PGR3 total.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim DiasMes As Integer
        Dim SueldoMensuall As Double
        Dim PorcentajeMes As Double = 0
        Dim quinta As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim IsptMesCompleto As Double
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

                    ' Uses the number of days in the month where the period starts, so a 31-day
                    ' month scales the daily salary by 31.
                    DiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    SueldoMensuall = mTRABAJADOR.SueldoDiario * DiasMes
                    ' The tax for the monthly salary is read back from quinta.ISPT on the next
                    ' line.
                    quinta.CalculoReglamento113_(SueldoMensuall)
                    ' Worked example: a daily salary of 500 over 30 days gives 15000. If ISPT is
                    ' 1500, the rate is 0.10, and a PGR3 total of 2000 yields 200.
                    PorcentajeMes = quinta.ISPT / SueldoMensuall
                    ' PGR3 must already hold its Total when this runs, or the result is based on a
                    ' stale or zero value.
                    IsptMesCompleto = mCONCEPTOS("PGR3").Total * PorcentajeMes
                    .Total = IsptMesCompleto
                End If
            End With
        Catch ex As Exception
            ' Errors are reported in a message box and not rethrown, so the caller continues with
            ' whatever Total was last written.
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 51D only when it is captured; when it is not, its Total is left untouched.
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
                    ' A nonzero Cap3 forces the Total to 0.01 instead of using Cap1. With Cap3 =
                    ' 0, the Total is Cap1 even when Cap1 is 0.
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

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado. When all three
    ''' are zero, the existing Total of 51B is kept rather than reset to 0.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Credit adjustment for 51C. A captured value uses Cap1, or 0 if Cap1 is zero. Otherwise it
    ''' charges installments from the worker's pending balances for concept 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                ' With no balance collection, the Total of 51C keeps its previous value.
                If Not mSALDOS Is Nothing Then
                    For Each saldo As CLS_SALDOS In mSALDOS
                        If saldo.ClaveConcepto = "51C" Then
                            ' Charges the installment when the balance covers more than it,
                            ' otherwise the whole remaining balance. Saldo 300 with Descuento 100
                            ' adds 100 and leaves 200. Saldo 80 with Descuento 100 gives MontoTemp
                            ' −20, adds 80 and leaves 0. Saldo equal to Descuento adds the full
                            ' amount and leaves 0.
                            Dim MontoTemp As Double = saldo.Saldo - saldo.Descuento
                            ' Total accumulates onto its prior value and over every matching
                            ' balance row. Saldo is overwritten per row, so with several rows only
                            ' the last row's remainder is kept.
                            mCONCEPTOS("51C").Total += IIf(MontoTemp > 0, saldo.Descuento, saldo.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(MontoTemp > 0, MontoTemp, 0)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as 51B: the first nonzero capture wins, and if all captures are zero the
    ''' previous Total of 51E stays.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                       ByVal mPERIODO As CLS_PERIODO,
                                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
#End Region

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Employee IMSS deduction (concept 52). A captured value uses the first nonzero Cap, or 0.
    ''' Otherwise the deduction is 0 for SEMANAL periods and for integrated salaries below the
    ''' threshold. For everyone else it is the sum of five branch contributions, using rates from
    ''' the newest dbPORCIMSS row in effect at the period's end.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Periodo As CLS_PERIODO = mPERIODO
                Dim Concepto As CLS_CONCEPTO
                Dim Trabajador As CLS_TRABAJADORc = mTRABAJADOR
                Dim Anuales As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' The daily reference base is the UMA when the concept's AplicaUma is "SI",
                ' otherwise the minimum wage. It feeds the 3×base excess and the ivst/cvst caps
                ' below.
                Dim UMA As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim SMGDF As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim Dif As Integer
                Dim DiasVac As Integer
                Dim DiasTot As Integer
                Dim DiasDelMes As Integer
                Dim DiasImssDelMes As Integer
                Dim DiasImssDelMesFalta As Integer
                Dim DiasEnfMat As Integer
                Dim DiasPrestDinero As Integer
                Dim DiasInvVida As Integer
                Dim DiasGastosMed As Integer
                Dim DiasCesantia As Integer
                Dim DaysOtr As Integer
                Dim CpMensual As Double
                Dim SueldoDiarioVac_ As Double
                Dim AddPgConfianza As Integer

                'diferencia de dias imss entre mes y este periodo
                'Se calcula en el siguiente renglon, 7 dias de vacaciones 

                DiasImssDelMes = Anuales("DAUS").AcumuladoMensual
                ' Month-to-date IMSS days come from the annual accumulators: DAUS minus the
                ' incapacity-type day concepts DINCAP, DIASM and DIAST.
                DiasImssDelMes = DiasImssDelMes - (Anuales("DINCAP").AcumuladoMensual + Anuales("DIASM").AcumuladoMensual + Anuales("DIAST").AcumuladoMensual)

                If DiasDelMes >= 7 Then
                    DiasImssDelMes = DiasImssDelMes - 7
                Else
                    DiasImssDelMes = 0
                End If

                '--Dias de Falta del Periodo Actual
                DiasImssDelMesFalta = .Item("DAUS").Total
                ' Current-period days use the same rule on this period's totals: DAUS minus
                ' DINCAP, DIASM and DIAST.
                DiasImssDelMesFalta = DiasImssDelMesFalta - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                DiasTot = DiasImssDelMes + DiasImssDelMesFalta

                ' Clamped at 0 so that incapacities larger than DAUS cannot produce a negative day
                ' count.
                DiasTot = IIf(DiasTot < 0, 0, DiasTot)

                ' Sum of the paid-day concepts for the period. It is the base for every branch's
                ' day count below.
                DiasVac = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DPXP").Total
                AddPgConfianza = 0

                '--Pago a Confianza de dias de vacaciones en el ultimo Periodo del Mes
                If DiasMes = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin And Mid(Trabajador.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    AddPgConfianza = 1
                End If

                Concepto = mCONCEPTOS("52")

                ' The first three branches add the current-period DAUS excess to the paid days;
                ' the last two subtract the incapacity days instead. For example, DiasVac 15, DAUS
                ' 2 and DINCAP 1 give 16 days for the first three branches and 14 for gastos
                ' médicos and cesantía.
                DiasEnfMat = DiasVac + DiasImssDelMesFalta
                DiasPrestDinero = DiasVac + DiasImssDelMesFalta
                DiasInvVida = DiasVac + DiasImssDelMesFalta
                DiasGastosMed = DiasVac - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                DiasCesantia = DiasVac - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)

                ' Only a nonzero Cap1 is also added into DNOM's Total. Cap2 and Cap3 set concept
                ' 52 alone.
                If Concepto.Capturado Then
                    'REGISTRO DE CAPTURA
                    If Concepto.Cap1 <> 0 Then
                        Concepto.Total = Concepto.Cap1
                        .Item("DNOM").Total += Concepto.Cap1
                    ElseIf Concepto.Cap2 <> 0 Then
                        Concepto.Total = Concepto.Cap2
                    ElseIf Concepto.Cap3 <> 0 Then
                        Concepto.Total = Concepto.Cap3
                    Else
                        Concepto.Total = 0
                    End If
                Else

                    ' Zeroed before the early exits, so SEMANAL periods and low-salary workers end
                    ' with a 0 deduction.
                    .Item("52").Total = 0
                    If Periodo.Categoria.Trim = "SEMANAL" Then
                        Exit Function
                    End If

                    'NUEVAS REGLAS DE CALCULO 11/02/2016

                    If Trabajador.SueldoIntegrado < (gPARAMS02.SalarioMinimoDf * 1.0452) Then
                        .Item("52").Total = 0
                        Exit Function
                    End If

                    SueldoDiarioVac_ = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365

                    CpMensual = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / DiasVac

                    Dim mSI As Double = Trabajador.SueldoIntegrado

                    ' The date literal is written in month/day/year with invariant culture inside
                    ' # marks. This is the form DataTable.Select expects, so the filter does not
                    ' depend on the machine's regional settings.
                    Dim dr As DataRow()

                    ' Uses the newest rate row dated on or before the period's final date.
                    dr = dbPORCIMSS.Select("FECHA<=#" & Periodo.FechaFinal.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "#", "FECHA DESC")

                    Dim cpt, pdt, crpt, ivt, cvt As Double
                    Dim cvst, ivst As Integer

                    ' If no rate row applies, every rate stays 0 and the computed deduction is 0.
                    ' A DBNull column also becomes 0. cvst and ivst are whole multiples of the
                    ' reference base used as salary caps.
                    If dr.Length > 0 Then
                        With dr(0)
                            cpt = IIf(Not IsDBNull(.Item("cpt")), .Item("cpt"), 0)
                            pdt = IIf(Not IsDBNull(.Item("pdt")), .Item("pdt"), 0)
                            crpt = IIf(Not IsDBNull(.Item("crpt")), .Item("crpt"), 0)
                            ivt = IIf(Not IsDBNull(.Item("ivt")), .Item("ivt"), 0)
                            cvt = IIf(Not IsDBNull(.Item("cvt")), .Item("cvt"), 0)
                            cvst = IIf(Not IsDBNull(.Item("cvst")), .Item("cvst"), 0)
                            ivst = IIf(Not IsDBNull(.Item("ivst")), .Item("ivst"), 0)
                        End With

                    End If


                    Dif = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DIASC").Total + .Item("SEPD").Total + AddPgConfianza + .Item("DPXP").Total
                    DaysOtr = .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total

                    If Periodo.Categoria = "QUINCENAL" And DaysOtr >= 15 Then
                        Dif = Dif - AddPgConfianza
                    End If

                    Dim DiasNoCC As Integer = .Item("DAUS").Total - DaysOtr
                    Dif = IIf(Dif <= 0, 0, Dif)
                    DaysOtr = IIf(DaysOtr <= 0, 0, DaysOtr)
                    DiasNoCC = IIf(DiasNoCC <= 0, 0, DiasNoCC)

                    If Dif < (DaysOtr + DiasNoCC) Then
                        DaysOtr = 0
                    End If

                    'd_52_EnfermedadMaternidadPrestacionesEnDinero
                    Dim DEM As Double
                    Dim x1 As Double

                    ' Enfermedad y maternidad applies only to the salary above three times the
                    ' base. With SI 500, base 100, cpt 0.4 and 16 days: (500−300)×0.004×16 = 12.8.
                    ' A salary under three times the base gives a negative value, which is set to
                    ' 0.
                    DEM = (mSI - (UMA * 3)) * (cpt / 100) * DiasEnfMat

                    If DEM < 0 Then DEM = 0

                    ' Prestaciones en dinero: pdt percent of the full integrated salary per day,
                    ' with no cap.
                    x1 = (mSI * (pdt / 100)) * DiasPrestDinero

                    ' Invalidez y vida: crpt percent of the full integrated salary per day.
                    Dim INVyVida As Double = (mSI * (crpt / 100)) * DiasInvVida


                    Dim GrEsp As Double
                    Dim cvcn As Double


                    ' Gastos médicos: the salary is capped at ivst times the base. With ivst 25
                    ' and base 100, a salary of 3000 is charged on 2500, while a salary of 2000 is
                    ' charged on itself.
                    If Trabajador.SueldoIntegrado >= (ivst * UMA) Then
                        GrEsp = (UMA * ivst) * (ivt / 100) * DiasGastosMed
                    Else
                        GrEsp = (Trabajador.SueldoIntegrado * (ivt / 100)) * DiasGastosMed
                    End If

                    ' Cesantía y vejez uses the same capping rule with cvst and the cvt rate.
                    If Trabajador.SueldoIntegrado >= (cvst * UMA) Then
                        cvcn = (UMA * cvst) * (cvt / 100) * DiasCesantia
                    Else
                        cvcn = (Trabajador.SueldoIntegrado * (cvt / 100)) * DiasCesantia
                    End If


                    If DEM < 0 Then DEM = 0

                    ' The deduction is the sum of the five branches. 52A is zeroed only on this
                    ' calculated path; captured values leave 52A untouched.
                    .Item("52").Total = DEM + x1 + INVyVida + GrEsp + cvcn

                    .Item("52A").Total = 0

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured food-voucher amount also overwrites concept 45, so later readers of 45 see the
    ''' captured value. Otherwise 53 mirrors 45, which must already be calculated.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A captured Cap1 of 0 leaves both 54 and 54A unchanged. Otherwise 54 and 54A both copy
    ''' concept 42, so 42 must be calculated first.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alimony (concept 55). The calculated path loads the worker's basic record first, then passes
    ''' the PERC, 51, 51A, 52 and NOGR totals. Those concepts, including IMSS from d_52_Imss, must
    ''' already be calculated.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Infonavit housing credit (concept 56). A captured value uses the first nonzero Cap, or 0. A
    ''' movement type of 1 forces 0. A worker without AplicaInfonavit keeps the previous Total.
    ''' Otherwise the amount depends on the credit type and the number of days charged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim Prop1 As Double
            Dim Dif As Double
            Dim DSM As Double
            Dim DiasInf As Double
            Dim DiasDelMes As Double
            Dim gdr As DataRow()
            Dim PI As Double = 0
            DiasDelMes = Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
            With mCONCEPTOS("56")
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

                    If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then

                        If mTRABAJADOR.AplicaInfonavit Then


                            ' In proportional mode, the days start from DiasCalculoInfonavit. One
                            ' day is subtracted for each absence row (types F, O, P, R, S) and
                            ' each incapacity row (types I, M, T) for this worker between the
                            ' credit start and the period end. The result is floored at 0.
                            If mTRABAJADOR.InfonavitProporcional Then
                                DiasInf = mTRABAJADOR.DiasCalculoInfonavit
                                'toma en cuenta las faltas e incapacidades sin goce
                                Dim s As String = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                gdr = gdtFALTAS.Select(s)
                                Dim i As Integer = gdr.Length

                                s = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                gdr = gdtINCAPACIDADES.Select(s)
                                i += gdr.Length

                                DiasInf = DiasInf - i

                                If DiasInf <= 0 Then DiasInf = 0
                            Else
                                ' Non-proportional mode charges the period's paid days: DVIG,
                                ' DVAC, DIASC, DPEND and SEPD. DPXP is not included here, unlike
                                ' the IMSS day count.
                                DiasInf = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            End If

                            DSM = mTRABAJADOR.DiasTopeInfonavit
                            ' Types 1 and 4 are percentage credits. For credits granted on or
                            ' before the cutoff date, the percentage comes from the discount
                            ' table. The salary is expressed in multiples of the base and matched
                            ' to the row with Rango_inferior < multiple <= Rango_superior. If no
                            ' row matches, PI stays 0 and the deduction is 0.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                If mTRABAJADOR.FechaOtorgamiento <= New DateTime(1998, 1, 30) Then
                                    'usar las tablas... determinar la cantidad, pero si es menor al porcentaje, usar porcentaje
                                    '--------------------------------------------
                                    Dim SMINF As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    Dim smrec As Double = mTRABAJADOR.SueldoIntegrado
                                    Dim smofm As Double = smrec / SMINF

                                    gdr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & smofm & " AND Rango_superior >= " & smofm)

                                    If gdr.Length > 0 Then
                                        ' Credit values of 20, 25 and 30 select the matching table
                                        ' column. Any other value is used directly as the
                                        ' percentage.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            PI = gdr(0).Item("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            PI = gdr(0).Item("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            PI = gdr(0).Item("30%")
                                        Else
                                            PI = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    PI = mTRABAJADOR.ValorCredito
                                End If


                                ' Percentage of integrated salary times days. PI 20, salary 400
                                ' and 15 days give 20×6000/100 = 1200.
                                .Total = PI * (mTRABAJADOR.SueldoIntegrado * DiasInf) / 100
                                Prop1 = mTRABAJADOR.SueldoIntegrado * DSM * (PI / 100)
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                '16/09/2014
                                'INTERNO: 2484

                                .Total = mTRABAJADOR.ValorCredito / 30 * DiasInf
                                ' Type 2 is a fixed monthly amount charged at ValorCredito/30 per
                                ' day. For example, 900 over 15 days gives 450.
                                Prop1 = mTRABAJADOR.ValorCredito
                                Prop1 = (Prop1 / 30) * DSM
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' Type 3 expresses the credit in multiples of the daily base. The
                                ' monthly amount is base × ValorCredito, prorated over 30 days.
                                ' Prop1 is the amount for DiasTopeInfonavit days.
                                Dim uma As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                .Total = (uma * mTRABAJADOR.ValorCredito) / 30 * DiasInf
                                Prop1 = uma * mTRABAJADOR.ValorCredito
                                Prop1 = (Prop1 / 30) * DSM
                                ' At month end, once the month's DVIG plus SEPD days reach 30, any
                                ' shortfall against Prop1 is added and recorded in Cap3. For
                                ' example, base 100, ValorCredito 9 and DSM 30 give Prop1 900.
                                ' With 440 already accumulated and 450 this period, Dif is 10, so
                                ' the Total becomes 460.
                                If mPERIODO.IsMesFin Then
                                    If ((mANUALES("DVIG").AcumuladoMensual + mANUALES("SEPD").AcumuladoMensual + mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total) >= 30) Then
                                        If .Total > 0 Then
                                            Dif = Prop1 - (mANUALES("56").AcumuladoMensual + .Total)
                                            '30/01/2016 (Todos se estan ajustando)
                                            If Dif > 0 Then .Cap3 = Dif : .Total += Dif
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Else
                        .Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero capture of 56A wins. If all three are zero, the previous Total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Same rule for 56C: the first nonzero Cap becomes the Total, otherwise the previous Total
    ''' remains.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' A captured dues value uses Cap1, or 0. Otherwise the fixed global union-dues amount applies
    ''' only when the worker's CategoriaFactor trims to "S". Other workers keep the previous Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Select Case .Item("58").Capturado
                    Case True
                        If .Item("58").Cap1 <> 0 Then
                            .Item("58").Total = .Item("58").Cap1
                        Else
                            .Item("58").Total = 0
                        End If
                    Case Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                        End If
                End Select
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
#End Region

End Class
