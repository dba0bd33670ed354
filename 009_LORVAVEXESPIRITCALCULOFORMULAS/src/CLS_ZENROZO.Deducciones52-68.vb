' Computes the payroll deductions 52 through 68 for one worker and one period, writing each result
' into the Total of the matching concept in the collection passed in. Every method takes a concept
' that was captured by hand and uses its Cap1 (or Cap2) in place of the formula. Otherwise the
' methods read totals left by earlier concepts, the global parameters in gPARAMS02 and the tables
' in MOD_TABLAS. Order therefore matters: 55 reads 52, 54 reads 42, and 66 reads 56, so those
' sources must be computed first. Each method catches any exception and shows its own name with
' the message in a dialog, leaving totals as they stood.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT

Partial Public Class CLS_ZENROZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes deduction "52" as the sum of five parts, each a rate from the period's dbPORCIMSS
    ''' row times a daily base times a day count. It also writes "52A" with the last two parts
    ''' only. Results go into the concepts; the function itself returns nothing.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' The Try block only reports errors. If an exception is raised partway through, 52 and 52A
        ' keep whatever values they held at that moment.
        Try
            Dim Concepto As CLS_CONCEPTO
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim CONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS
            Dim SueldoDiario As Double
            Dim Cpt_Enfermedad, Pdt_Enfermedad, Cpt_maternidad, cpt_invalidez, Porcentaje_CrFts As Double
            Dim Ivst_invalidez, Cvst_invalidez As Integer

            Dim drTopesIMSS() As DataRow
            Dim drTopIMSSend As DataRow

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            CONCEPTOSANUALES = mANUALES

            ' SueldoDiario is the unit every cap and threshold below is built from. It is the
            ' daily UMA when concept 52 is flagged AplicaUma = "SI", otherwise the daily minimum
            ' wage.
            SueldoDiario = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


            Dim Uma As Double = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            '-- Obtengo los días del mes que se está calculando.
            Dim DiasMesActual As Integer
            ' Month length is taken from the period's start date; a value of 31 is one of the
            ' conditions for the extra day added further down.
            DiasMesActual = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            'DIAS NO COTIZADOS
            Dim DiasAnuales As Integer
            DiasAnuales = CONCEPTOSANUALES("DAUS").AcumuladoMensual
            DiasAnuales = DiasAnuales - (CONCEPTOSANUALES("DINCAP").AcumuladoMensual + CONCEPTOSANUALES("DIASM").AcumuladoMensual + CONCEPTOSANUALES("DIAST").AcumuladoMensual)

            If DiasAnuales >= 7 Then
                DiasAnuales = DiasAnuales - 7
            Else
                DiasAnuales = 0
            End If


            Dim DiasAcum_Mes_Ant As Integer
            ' Absence days recorded in this period (DAUS), less incapacity and the DIASM and DIAST
            ' days, which are already removed separately. For example, DAUS 3 with DINCAP 2 gives
            ' 1. This amount is subtracted again from the two later day counts.
            DiasAcum_Mes_Ant = CONCEPTOS("DAUS").Total
            DiasAcum_Mes_Ant = DiasAcum_Mes_Ant - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            Dim DiasNoCotizados As Integer
            DiasNoCotizados = DiasAnuales + DiasAcum_Mes_Ant
            DiasNoCotizados = IIf(DiasNoCotizados < 0, 0, DiasNoCotizados)

            'DIAS COTIZADOS
            Dim DiasCotizados As Integer

            ' The base day count adds the current-period totals of DVIG, DPEND, DVAC and SEPD.
            DiasCotizados = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("SEPD").Total

            '***afecta el septimo***
            Dim DiasAdicionales As Integer
            DiasAdicionales = 0
            ' The extra day applies only when all of these hold: the month has 31 days, the period
            ' category starts with Q or M, this is the month's last period, the worker's
            ' CategoriaFactor is "C" and the PagoConfianza parameter is on. The same test is
            ' repeated in d_56_CreditoInfonavit.
            If DiasMesActual = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") Then
                If mPERIODO.IsMesFin = True Then
                    If TRABAJADOR.CategoriaFactor = "C" Then
                        If gPARAMS02.PagoConfianza = True Then
                            DiasAdicionales = 1
                        End If
                    End If
                End If
            End If

            Concepto = mCONCEPTOS("52")

            DiasCotizados = DiasCotizados + DiasAdicionales
            Dim DiasCotizadosBimestreCorriente As Integer
            Dim DiasCotizadosBimestreAnterior As Integer
            Dim DiasCotizadosMesCorriente As Integer
            Dim DiasCotizadosMesAnterior As Integer
            Dim DiasCotizadosPeriodoAnterior As Integer
            ' Each of the five parts gets its own day count. The first three subtract the
            ' incapacity, DIASM and DIAST totals. The last two also subtract the period's net
            ' absences. Example: 15 days plus 1 extra, DINCAP 2 and DAUS 3 gives 14 for parts one
            ' to three and 13 for parts four and five.
            DiasCotizadosBimestreCorriente = DiasCotizados - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DiasCotizadosBimestreAnterior = DiasCotizados - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DiasCotizadosMesCorriente = DiasCotizados - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DiasCotizadosMesAnterior = DiasCotizados - DiasAcum_Mes_Ant - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DiasCotizadosPeriodoAnterior = DiasCotizados - DiasAcum_Mes_Ant - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)

            ' Negative day counts are raised to zero so that no part can turn into a credit.
            DiasCotizadosBimestreCorriente = IIf(DiasCotizadosBimestreCorriente < 0, 0, DiasCotizadosBimestreCorriente)
            DiasCotizadosBimestreAnterior = IIf(DiasCotizadosBimestreAnterior < 0, 0, DiasCotizadosBimestreAnterior)
            DiasCotizadosMesCorriente = IIf(DiasCotizadosMesCorriente < 0, 0, DiasCotizadosMesCorriente)
            DiasCotizadosMesAnterior = IIf(DiasCotizadosMesAnterior < 0, 0, DiasCotizadosMesAnterior)
            DiasCotizadosPeriodoAnterior = IIf(DiasCotizadosPeriodoAnterior < 0, 0, DiasCotizadosPeriodoAnterior)

            'capturado ---------
            If Concepto.Capturado = True Then
                Concepto.Total = Concepto.Cap1
                Exit Function
            Else
                'sueldo menor al minimo
                If TRABAJADOR.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    CONCEPTOS("52").Total = 0
                    Exit Function
                End If
            End If

            Dim FactorPrestaciones As Double
            FactorPrestaciones = (CONCEPTOS("DVAC").Total * CONCEPTOS("21").Total + CONCEPTOS("30").Total) / 365

            Dim SueldoCotizable As Double
            SueldoCotizable = CONCEPTOS("10").Total + CONCEPTOS("19").Total + CONCEPTOS("18").Total + CONCEPTOS("17").Total + CONCEPTOS("45").Total

            SueldoCotizable = SueldoCotizable / (DiasCotizados)

            Dim SalarioDiarioIntegrado As Double
            ' All five parts are built on the worker's integrated daily salary, not on the per-day
            ' pay derived from concepts.
            SalarioDiarioIntegrado = TRABAJADOR.SueldoIntegrado

            'obtener porcetajes de cotizacion
            drTopesIMSS = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
            If drTopesIMSS.Length > 0 Then
                drTopIMSSend = drTopesIMSS(0)
                ' A null column counts as a rate of zero. The first five columns are percentages,
                ' divided by 100 below.
                Cpt_Enfermedad = IIf(Not IsDBNull(drTopIMSSend("cpt")), drTopIMSSend("cpt"), 0)
                Pdt_Enfermedad = IIf(Not IsDBNull(drTopIMSSend("pdt")), drTopIMSSend("pdt"), 0)
                Cpt_maternidad = IIf(Not IsDBNull(drTopIMSSend("crpt")), drTopIMSSend("crpt"), 0)
                cpt_invalidez = IIf(Not IsDBNull(drTopIMSSend("ivt")), drTopIMSSend("ivt"), 0)
                Porcentaje_CrFts = IIf(Not IsDBNull(drTopIMSSend("cvt")), drTopIMSSend("cvt"), 0)

                ' These two integer columns are not rates. They are multiples of SueldoDiario that
                ' cap the salary base of parts four and five.
                Ivst_invalidez = IIf(Not IsDBNull(drTopIMSSend("cvst")), drTopIMSSend("cvst"), 0)
                Cvst_invalidez = IIf(Not IsDBNull(drTopIMSSend("ivst")), drTopIMSSend("ivst"), 0)
            End If

            Dim Cpt_enfermedad_val, Pdt_Enfermedad_val, Cpt_maternidad_val, Cpt_invalidez_val, Cpt_riesgo_val As Double

            '*** el sd aqui lo multiplica *****
            Cpt_enfermedad_val = (SalarioDiarioIntegrado - (SueldoDiario * 3)) * (Cpt_Enfermedad / 100) * DiasCotizadosBimestreCorriente
            If Cpt_enfermedad_val < 0 Then
                Cpt_enfermedad_val = 0
            End If
            ' The second and third parts use the full integrated salary, with no floor or cap.
            Pdt_Enfermedad_val = SalarioDiarioIntegrado * (Pdt_Enfermedad / 100) * DiasCotizadosBimestreAnterior
            Cpt_maternidad_val = SalarioDiarioIntegrado * (Cpt_maternidad / 100) * DiasCotizadosMesCorriente
            ' The base is the integrated salary, capped at Cvst_invalidez times SueldoDiario.
            ' Example: multiple 25 and SueldoDiario 100 cap the base at 2500, so an SDI of 400 is
            ' used as is. A multiple of zero makes the cap zero, so the part becomes zero.
            If TRABAJADOR.SueldoIntegrado >= (Cvst_invalidez * SueldoDiario) Then
                Cpt_invalidez_val = (SueldoDiario * Cvst_invalidez) * (cpt_invalidez / 100) * DiasCotizadosMesAnterior
            Else
                'cdo al sd no es mayor el % que cot: invalidez
                Cpt_invalidez_val = TRABAJADOR.SueldoIntegrado * (cpt_invalidez / 100) * DiasCotizadosMesAnterior
            End If

            ' This applies the same capping rule as part four, using the other multiple and the
            ' CrFts percentage.
            If TRABAJADOR.SueldoIntegrado >= (Ivst_invalidez * SueldoDiario) Then
                Cpt_riesgo_val = (SueldoDiario * Ivst_invalidez) * (Porcentaje_CrFts / 100) * DiasCotizadosPeriodoAnterior
            Else
                Cpt_riesgo_val = TRABAJADOR.SueldoIntegrado * (Porcentaje_CrFts / 100) * DiasCotizadosPeriodoAnterior
            End If

            If Cpt_enfermedad_val < 0 Then
                Cpt_enfermedad_val = 0
            End If

            '*** afecta el faltante y la prima
            CONCEPTOS("52").Total = Cpt_enfermedad_val + Pdt_Enfermedad_val + Cpt_maternidad_val + Cpt_invalidez_val + Cpt_riesgo_val

            ' 52A holds only the two capped parts, so it is always part of 52 for the same run.
            CONCEPTOS("52A").Total = Cpt_invalidez_val + Cpt_riesgo_val

        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' If 53A is captured, Cap1 is copied into its Total; otherwise Total is left untouched. Either
    ''' way, its exempt and taxable amounts are zeroed.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado = True Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If

                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0

            End With


        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 54 and 54A always receive the same amount: Cap1 when 54 is captured, otherwise the
    ''' total of concept 42. Concept 42 must therefore be computed before this runs. The parameter
    ''' list puts mSALDOS before mANUALES, unlike its neighbours.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("54").Capturado = True Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1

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
    ''' Unless the value is captured, the amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia.
    ''' It is passed the totals of PERC, 51A, 52 and NOGR, plus a base that sums 51, 51B and 51C, so
    ''' all of these must already be computed.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim mLD_BASE As Double
            Dim PP As CLS_TRABAJADORc = mTRABAJADOR
            Dim CR As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PR As CLS_PERIODO = mPERIODO

            If CR("55").Capturado Then
                CR("55").Total = CR("55").Cap1
            Else
                mLD_BASE = CR("51").Total + CR("51B").Total + CR("51C").Total

                ' The worker's basic kardex is loaded just before the shared calculation receives
                ' the worker's company and key.
                PP.LoadKardexBasico()
                CR("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(PP.ClaveCompania, PP.Clave, PR.TipoNomina, PR.Clave, CR("PERC").Total, mLD_BASE, CR("51A").Total, CR("52").Total, 0, 0, 0, 0, 0, 0, CR("NOGR").Total)
            End If

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets concept 56. A captured value wins first. A worker whose Tipo_mov_infonavit is 1 gets
    ''' zero. Otherwise only the four credit types tested below produce an amount, and any other
    ''' type leaves the Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim TOTAL_DIAS_BIMESTRE As Double
            Dim IntDiasDelMes As Double
            Dim descuentoinfonavit As Double = 0
            Dim vUma As Double
            Dim Tasa As Double
            Dim SBC As Double

            Dim PR As CLS_PERIODO
            Dim PP As CLS_TRABAJADORc

            Dim CR As CLS_CONCEPTO
            PR = mPERIODO
            PP = mTRABAJADOR
            Dim TotalDiasLaborados As Double

            IntDiasDelMes = Date.DaysInMonth(PR.FechaInicial.Year, PR.FechaInicial.Month)

            Dim RegTABLA() As DataRow
            Dim strconsulta As String
            Dim Total_Registros As Integer

            Dim factor As Integer
            factor = 0

            '*** cada afecta 
            If IntDiasDelMes = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") Then
                If mPERIODO.IsMesFin = True Then
                    If PP.CategoriaFactor = "C" Then
                        If gPARAMS02.PagoConfianza = True Then
                            factor = 1
                        End If
                    End If
                End If

            End If

            CR = mCONCEPTOS("56")
            If CR.Capturado Then
                CR.Total = CR.Cap1
            ElseIf mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                CR.Total = 0
            Else

                If mTRABAJADOR.TipoCredito = enumTipoCreditoInfonavit.PorcentajeSBC Or mTRABAJADOR.TipoCredito = enumTipoCreditoInfonavit.VSMensuales Or mTRABAJADOR.TipoCredito = enumTipoCreditoInfonavit.VSCuotaFija Or mTRABAJADOR.TipoCredito = enumTipoCreditoInfonavit.FactorDescuento Then
                    If mTRABAJADOR.InfonavitProporcional = True Then

                        ' In proportional mode, the day count starts from the worker's
                        ' DiasCalculoInfonavit and is reduced below by one day per matching
                        ' absence record.
                        TOTAL_DIAS_BIMESTRE = mTRABAJADOR.DiasCalculoInfonavit

                        ' This counts absence rows of types F, O, P, R or S between the credit
                        ' start date and the period's end date. Single quotes in the worker key
                        ' are doubled so the key stays a valid Select filter literal.
                        strconsulta = "(cve146='" & PP.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(PP.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PR.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                        RegTABLA = MOD_TABLAS.gdtFALTAS.Select(strconsulta)
                        Total_Registros = RegTABLA.Length

                        strconsulta = "(CLAVE_TRABAJADOR='" & PP.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(PP.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(PR.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                        ' Incapacity rows of types I, M or T in the same date range are added to
                        ' the count. The result is clamped at zero, so absences can never make the
                        ' deduction negative.
                        RegTABLA = MOD_TABLAS.gdtINCAPACIDADES.Select(strconsulta)
                        Total_Registros = Total_Registros + RegTABLA.Length

                        TOTAL_DIAS_BIMESTRE = TOTAL_DIAS_BIMESTRE - Total_Registros
                        If TOTAL_DIAS_BIMESTRE <= 0 Then TOTAL_DIAS_BIMESTRE = 0

                    Else
                        ' In non-proportional mode, the day count is the sum of DNOM, DVAC, DIASC,
                        ' DPEND and SEPD plus the extra day.
                        TotalDiasLaborados = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                        TOTAL_DIAS_BIMESTRE = TotalDiasLaborados
                        TOTAL_DIAS_BIMESTRE = TOTAL_DIAS_BIMESTRE + factor

                    End If
                    If mTRABAJADOR.TipoCredito = enumTipoCreditoInfonavit.PorcentajeSBC Or mTRABAJADOR.TipoCredito = enumTipoCreditoInfonavit.FactorDescuento Then
                        ' For credits granted on or before a fixed cutoff, the rate comes from the
                        ' discount table. The row is chosen by the worker's salary measured in UMA
                        ' or minimum-wage units, where the lower bound is exclusive and the upper
                        ' bound inclusive. A credit value of 20, 25 or 30 selects the matching
                        ' column; any other value is used as the percentage itself. If no row
                        ' matches, the rate stays zero.
                        If CDate(PP.FechaOtorgamiento) <= CDate("30/1/1998") Then
                            vUma = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Tasa = mTRABAJADOR.SueldoIntegrado / vUma
                            Dim RegsDesc() As DataRow
                            RegsDesc = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Tasa & " AND Rango_superior >= " & Tasa)
                            If RegsDesc.Length > 0 Then
                                If PP.ValorCredito = 20 Then
                                    descuentoinfonavit = RegsDesc(0)("20%")

                                ElseIf PP.ValorCredito = 25 Then
                                    descuentoinfonavit = RegsDesc(0)("25%")
                                ElseIf PP.ValorCredito = 30 Then
                                    descuentoinfonavit = RegsDesc(0)("30%")
                                Else
                                    descuentoinfonavit = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            descuentoinfonavit = mTRABAJADOR.ValorCredito
                        End If

                        ' The result is the percentage times the integrated salary times the days.
                        ' Example: 20% with SDI 400 over 15 days gives 20 × 6000 / 100 = 1200.
                        CR.Total = (descuentoinfonavit * (mTRABAJADOR.SueldoIntegrado * TOTAL_DIAS_BIMESTRE)) / 100
                        SBC = mTRABAJADOR.SueldoIntegrado
                        Dim Monto As Double
                        Monto = descuentoinfonavit / 100
                    ElseIf mTRABAJADOR.TipoCredito = enumTipoCreditoInfonavit.VSMensuales Then
                        ' The monthly amount is spread over the calendar days of the month.
                        ' Example: 3100 in a 31-day month over 15 days gives 1500.
                        CR.Total = mTRABAJADOR.ValorCredito / IntDiasDelMes * TOTAL_DIAS_BIMESTRE
                        Dim Monto As Double = 0
                        Monto = mTRABAJADOR.ValorCredito / 30

                    ElseIf mTRABAJADOR.TipoCredito = enumTipoCreditoInfonavit.VSCuotaFija Then
                        ' For a fixed quota, ValorCredito is treated as a monthly figure, doubled
                        ' to a bimester, multiplied by a unit value and spread over Dias_Bim. The
                        ' unit value is FactorSubcidio when it is positive, otherwise the daily
                        ' UMA or minimum wage. Example: unit 100, ValorCredito 15, Dias_Bim 60 and
                        ' 15 days gives 100 × 15 × 2 / 60 × 15 = 750.
                        If gPARAMS02.FactorSubcidio > 0 Then
                            Dim FactorSub As Double = gPARAMS02.FactorSubcidio
                            CR.Total = ((FactorSub * mTRABAJADOR.ValorCredito * 2) / PR.Dias_Bim) * TOTAL_DIAS_BIMESTRE
                            Dim Monto As Double
                            Monto = (FactorSub * mTRABAJADOR.ValorCredito) / 30
                        Else
                            Dim UMA1 As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            CR.Total = (UMA1 * mTRABAJADOR.ValorCredito * 2 / PR.Dias_Bim) * TOTAL_DIAS_BIMESTRE
                            Dim Monto As Double
                            Monto = (UMA1 * mTRABAJADOR.ValorCredito) / 30
                        End If
                    End If
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The adjustment is only ever taken from a captured Cap1; when it is not captured, Total is
    ''' left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Capturado Then
                    .Item("56A").Total = .Item("56A").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When not captured, only workers whose trimmed CategoriaFactor is "S" are charged. For anyone
    ''' else, the Total is left unchanged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim TRABAJADOR As CLS_TRABAJADORc

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR

            If CONCEPTOS("58").Capturado Then
                CONCEPTOS("58").Total = CONCEPTOS("58").Cap1
            Else
                If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' The fixed amount is written first. A positive percentage then overwrites it,
                    ' so when both parameters are set, the percentage wins.
                    If gPARAMS02.CuotaSindicalMonto > 0 Then
                        CONCEPTOS("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                        Dim DiasTrabajadosMes As Double
                        ' The percentage is applied as a fraction, with no division by 100.
                        ' Example: DVIG 15, SEPD 0, DAUS 1, SueldoDiario 200 and a parameter of
                        ' 0.02 gives 14 × 200 × 0.02 = 56.
                        DiasTrabajadosMes = CONCEPTOS("DVIG").Total + CONCEPTOS("SEPD").Total - CONCEPTOS("DAUS").Total
                        CONCEPTOS("58").Total = DiasTrabajadosMes * TRABAJADOR.SueldoDiario * gPARAMS02.CuotaSindicalPorcentaje
                    End If
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The Total is reset to zero first, so an uncaptured concept always ends at zero.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("59").Total = 0

                ' A nonzero Cap1 is taken as an amount. Failing that, Cap2 is a count of meals
                ' priced at the Alimentos parameter; for example, 10 meals at 25 gives 250.
                If .Item("59").Capturado = True Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1

                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos

                    Else
                        .Item("59").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Total is reset first. Uncaptured workers get the union life insurance amount when
    ''' CategoriaFactor is exactly "S", and the trust-staff amount for every other category.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PR As CLS_COLLECTION_CONCEPTOS
            Dim PP As CLS_TRABAJADORc

            PR = mCONCEPTOS
            PP = mTRABAJADOR


            PR("60A").Total = 0

            If PR("60A").Capturado = True Then
                PR("60A").Total = PR("60A").Cap1
            Else
                If PP.CategoriaFactor = "S" Then
                    PR("60A").Total = gPARAMS02.SeguroVidaSindicato

                Else
                    PR("60A").Total = gPARAMS02.SeguroVidaConfianza

                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only captured values produce a result; otherwise the Total is left unchanged. A nonzero Cap1
    ''' counts days of daily salary (3 days at 200 gives 600), else Cap2 is an amount, else zero.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PP As CLS_TRABAJADORc
            Dim PR As CLS_COLLECTION_CONCEPTOS

            PP = mTRABAJADOR
            PR = mCONCEPTOS


            If PR("61").Capturado Then
                If PR("61").Cap1 <> 0 Then
                    PR("61").Total = (PP.SueldoDiario * PR("61").Cap1)

                ElseIf PR("61").Cap2 <> 0 Then
                    PR("61").Total = PR("61").Cap2

                Else
                    PR("61").Total = 0
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The amount is only ever taken from a captured Cap1; when it is not captured, the Total keeps
    ''' its prior value.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The amount is only ever taken from a captured Cap1; when it is not captured, the Total keeps
    ''' its prior value.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The housing insurance is charged only while concept 56 has a nonzero total for this period,
    ''' so d_56_CreditoInfonavit must run first.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim PR As CLS_PERIODO
            Dim DCS As CLS_COLLECTION_CONCEPTOS
            Dim DCA As CLS_COLLECTION_CONCEPTOS


            PR = mPERIODO
            DCS = mCONCEPTOS
            DCA = mANUALES

            If DCS("56").Total <> 0 Then

                If DCS("66").Capturado = True Then
                    DCS("66").Total = DCS("66").Cap1
                Else
                    ' The yearly policy amount is spread over the bimester's periods, for example
                    ' 300 over 4 periods gives 75 each. The bimester's last period takes whatever
                    ' remains below the policy, which absorbs rounding or missed periods. Once the
                    ' accumulated amount reaches the policy, the charge drops to zero.
                    If DCA("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        If PR.IsBimestreFin Then
                            DCS("66").Total = gPARAMS02.PolizaSeguroInfonavit - DCA("66").AcumuladoBimestral
                        Else
                            DCS("66").Total = gPARAMS02.PolizaSeguroInfonavit / PR.PeriodosBimestre
                        End If
                    Else
                        DCS("66").Total = 0

                    End If
                End If
            Else
                DCS("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Responsibilities are only ever taken from a captured Cap1; when it is not captured, the
    ''' Total is not modified here.
    ''' </summary>
    Public Function d_68_RESPONSABILIDADES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("68").Capturado = True Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try

    End Function

End Class
