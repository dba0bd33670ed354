' Computes the totals of payroll deduction concepts 51C through 57 for one worker and period,
' writing results into the concept collection the caller passes in. Most routines first check
' whether the concept was captured by hand and, if so, take a capture value as the Total.
' Otherwise they apply a formula over other concepts' totals (day counts such as DVIG, DVAC, DAUS
' and totals like PERC, 42, 45, 52), worker attributes, global parameters and global lookup
' tables. Several routines read totals that other concepts produce, so the caller must have
' computed those first. Each routine catches its own exceptions and shows them in a message box,
' keeping any totals already written before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO
Imports CapaNegocio

Partial Public Class CLS_ALDEVIA
    Implements I_FORMULARIO

    '--------------------------------------------------------------------------------------------------------------------------------------
    '51C A JUSTE AL CREDITO 
    Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        ' With capture, Total becomes Cap1, or 0 when Cap1 is 0. Without capture, each balance
        ' record for 51C deducts at most what is still owed. Example: Saldo 500, Descuento 200
        ' gives wSaldo 300, so Total grows by 200 and Saldo becomes 300. Saldo 150, Descuento 200
        ' gives wSaldo -50, so Total grows by the remaining 150 and Saldo becomes 0.
        Try


            Dim wSaldo As Double

            If mCONCEPTOS("51C").Capturado Then
                'Tiene Captura ________________________________________________________________
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                'Sin Captura __________________________________________________________________
                If mSALDOS IsNot Nothing Then
                    ' When no balance collection is passed, the uncaptured Total is left exactly
                    ' as it was on entry.
                    For Each sld As CLS_SALDOS In mSALDOS
                        If sld.ClaveConcepto = "51C" Then
                            wSaldo = sld.Saldo - sld.Descuento
                            ' Total accumulates with += over every matching record and starts from
                            ' its value on entry, while Saldo on the next line is overwritten, so
                            ' only the last matching record's remainder is kept.
                            mCONCEPTOS("51C").Total += IIf(wSaldo > 0, sld.Descuento, sld.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(wSaldo > 0, wSaldo, 0)
                        End If
                    Next

                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    '--------------------------------------------------------------------------------------------------------------------------------------
    'clave 52 Imss
    Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc,
                        mPERIODO As CLS_PERIODO,
                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        mANUALES As CLS_COLLECTION_CONCEPTOS,
                        mSALDOS As CLS_SALDOS_COLLECTION,
                        mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Without capture, concept 52 is zero when the integrated salary is below 1.0452 times the
        ' base amount. Otherwise it is the sum of five components priced from the newest rate row.
        ' With capture, the first non-zero of Cap1, Cap2 and Cap3 is used.
        Try


            Dim con As CLS_CONCEPTO
            Dim tb As DataRow()

            Dim dias_laborados_trabajador As Integer
            Dim patronal_x_primas As Double
            Dim numero_de_dias As Integer
            Dim diario_integrado As Double

            Dim dias_laborados_mas_extras As Double
            Dim Ausentismo_situacion_laboral As Integer

            Dim iUma As Double
            Dim iSmg As Double

            Dim dias_incapacidad_riesgo_trabajo As Integer

            Dim sincappatr, incapacidad_trabajad_primas, invival, cesantia_invalidez_primas As Double

            Dim dataRow_Tablas_Porcimss As DataRow

            Dim PorcITA, PorcITAT, PorcITASTAT, PorcITASCVT As Double
            Dim NumVECESsmgITA, NumVECESsmgITASCVT As Integer
            Dim FactorINVVida As Double

            '--------------------------------------------------------------------------------------------------------------------------------------
            '   formula
            iSmg = IIf(mCONCEPTOS("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            ' The base amount is UMA_Diario when concept 52 has AplicaUma = "SI", else
            ' SalarioMinimoDf. It scales the threshold below and the caps on the last two
            ' components.
            iUma = IIf(mCONCEPTOS("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            '---TOTAL DE DIAS LABORADOS TRABAJADOR-------
            dias_laborados_trabajador = mCONCEPTOS("DVIG").Total

            con = mCONCEPTOS("52")
            '---------------------------------------------------------------------------------------
            If con.Capturado Then
                'Con Captura *************************************************************************
                If con.Cap1 <> 0 Then

                    con.Total = con.Cap1
                    ' Only a Cap1 capture also raises DVIG's total. Routines that later read DVIG,
                    ' such as 54 and 56 here, see the larger day count.
                    mCONCEPTOS("DVIG").Total += con.Cap1
                ElseIf con.Cap2 <> 0 Then
                    con.Total = con.Cap2
                ElseIf con.Cap3 <> 0 Then
                    con.Total = con.Cap3
                Else
                    con.Total = 0
                End If
            Else
                'Sin Captura *************************************************************************
                If mTRABAJADOR.SueldoIntegrado < (CDbl(iSmg) * 1.0452) Then
                    ' Example: with a base of 100 the threshold is 104.52, so an integrated salary
                    ' of 104 gives a total of 0.
                    mCONCEPTOS("52").Total = 0
                Else

                    '-----------VARIABLES DE TASAS A L OS TRABAJADORES--------------
                    Dim uma_smg As Double = (mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total + mCONCEPTOS("30").Total) / 365

                    dias_laborados_mas_extras = (mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / mTRABAJADOR.DiasTrabajados

                    diario_integrado = mTRABAJADOR.SueldoIntegrado

                    ' Rows dated on or before now are sorted newest first, so tb(0) is the rate
                    ' row in force. If no row matches, every rate and multiple stays 0, and every
                    ' component, and therefore the total, comes out 0.
                    tb = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")

                    If tb.Length > 0 Then
                        ' Each value falls back to 0 when its column is DBNull. The columns map as
                        ' cpt to PorcITA, pdt to PorcITAT, crpt to PorcITASTAT, ivt to
                        ' PorcITASCVT, cvt to FactorINVVida, cvst to NumVECESsmgITA and ivst to
                        ' NumVECESsmgITASCVT.
                        dataRow_Tablas_Porcimss = tb(0)
                        '----------PORCENTAJES--------------
                        PorcITA = IIf(IsDBNull(dataRow_Tablas_Porcimss("cpt")) = False, dataRow_Tablas_Porcimss("cpt"), 0)
                        PorcITAT = IIf(IsDBNull(dataRow_Tablas_Porcimss("pdt")) = False, dataRow_Tablas_Porcimss("pdt"), 0)
                        PorcITASTAT = IIf(IsDBNull(dataRow_Tablas_Porcimss("crpt")) = False, dataRow_Tablas_Porcimss("crpt"), 0)
                        PorcITASCVT = IIf(IsDBNull(dataRow_Tablas_Porcimss("ivt")) = False, dataRow_Tablas_Porcimss("ivt"), 0)
                        FactorINVVida = IIf(IsDBNull(dataRow_Tablas_Porcimss("cvt")) = False, dataRow_Tablas_Porcimss("cvt"), 0)
                        NumVECESsmgITA = IIf(IsDBNull(dataRow_Tablas_Porcimss("cvst")) = False, dataRow_Tablas_Porcimss("cvst"), 0)
                        NumVECESsmgITASCVT = IIf(IsDBNull(dataRow_Tablas_Porcimss("ivst")) = False, dataRow_Tablas_Porcimss("ivst"), 0)
                    End If


                    '----------COTIZACION PATRONAL--------------
                    numero_de_dias = (dias_laborados_trabajador + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total)
                    ' The day count sums DVIG as read before any capture, DPEND, DVAC and DPXP.
                    ' The DAUS absence days are added only for the first three components, not for
                    ' the two capped ones below.
                    Ausentismo_situacion_laboral = mCONCEPTOS("DAUS").Total
                    dias_incapacidad_riesgo_trabajo = mCONCEPTOS("DINCAP").Total

                    ' Only the part of the integrated salary above three times the base is
                    ' charged. Example: salary 500, base 100, PorcITA 0.4, 15 days, no absences
                    ' gives (500 - 300) * 0.004 * 15 = 12. A salary below three times the base
                    ' makes this negative, and the next check clamps it to 0.
                    patronal_x_primas = (diario_integrado - (iSmg * 3)) * (PorcITA / 100) * (numero_de_dias + Ausentismo_situacion_laboral)

                    If patronal_x_primas < 0 Then
                        patronal_x_primas = 0
                    End If

                    '----------COTIZACION TRABAJADOR--------------

                    sincappatr = diario_integrado * (PorcITAT / 100) * (numero_de_dias + Ausentismo_situacion_laboral)

                    ' This component and the previous one charge the whole integrated salary with
                    ' no cap, each at its own percentage over days plus absences.
                    incapacidad_trabajad_primas = diario_integrado * (PorcITASTAT / 100) * (numero_de_dias + Ausentismo_situacion_laboral)

                    ' The salary is capped at NumVECESsmgITASCVT times the base. Example: multiple
                    ' 25, base 100, salary 3000 uses 2500, so with PorcITASCVT 0.625 and 15 days
                    ' the component is 2500 * 0.00625 * 15 = 234.375.
                    If mTRABAJADOR.SueldoIntegrado >= (NumVECESsmgITASCVT * iSmg) Then
                        invival = (iSmg * NumVECESsmgITASCVT) * (PorcITASCVT / 100) * numero_de_dias
                    Else
                        invival = mTRABAJADOR.SueldoIntegrado * (PorcITASCVT / 100) * numero_de_dias
                    End If

                    ' This uses the same cap pattern with NumVECESsmgITA and FactorINVVida. When
                    ' the multiple is 0 (DBNull or no rate row), the cap is 0, any salary reaches
                    ' it, and the component is 0.
                    If mTRABAJADOR.SueldoIntegrado >= (NumVECESsmgITA * iSmg) Then
                        cesantia_invalidez_primas = (iSmg * NumVECESsmgITA) * (FactorINVVida / 100) * numero_de_dias
                    Else

                        cesantia_invalidez_primas = mTRABAJADOR.SueldoIntegrado * (FactorINVVida / 100) * numero_de_dias
                    End If

                    If patronal_x_primas < 0 Then
                        patronal_x_primas = 0
                    End If
                    ' 52A is reset to 0 only on this computed path. A captured 52 or a salary
                    ' under the threshold leaves 52A untouched.
                    mCONCEPTOS("52").Total = patronal_x_primas + sincappatr + incapacidad_trabajad_primas + invival + cesantia_invalidez_primas
                    mCONCEPTOS("52A").Total = 0
                End If
            End If


        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try


    End Function

    '--------------------------------------------------------------------------------------------------------------------------------------

    '--------------------------------------------------------------------------------------------------------------------------------------
    'clave 53 Vales_Despensa
    Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc,
                               mPERIODO As CLS_PERIODO,
                               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '                            name='53' title='VALES DE DESPENSA' formula='(p1+p2+p3)*0' preview='N' isr='N' subsidio="N" imss='N' comment='No gravable' 

        Try
            ' A captured non-zero Cap1 overwrites both 53 and 45, so concept 45's own result is
            ' replaced. A capture with Cap1 of 0 leaves both totals unchanged. Without capture, 53
            ' mirrors 45, so 45 must already be computed.
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try


    End Function
    '--------------------------------------------------------------------------------------------------------------------------------------
    'clave 54 FONDO_AHORRO_"
    Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                mPERIODO As CLS_PERIODO,
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                mSALDOS As CLS_SALDOS_COLLECTION,
                                mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' A captured non-zero Cap1 goes into both 54 and 54A. Without capture, 54 mirrors concept
        ' 42, and 54A is 0.13 times the daily salary times the days, limited by a cap. Both
        ' balances then add the annual accumulation when one exists.
        Try
            Dim tope As Double
            Dim dias As Integer
            Dim valor As Double

            With mCONCEPTOS
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Example: with a base of 100 the cap is 100 * 30.4166 * 10 * 0.13 = 3954.158,
                    ' which is halved to 1977.079.
                    tope = CDbl(IIf(.Item("54").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 30.4166 * 10 * 0.13
                    tope /= 2
                    dias = mPERIODO.Dias
                    ' The days are DVIG + DVAC + SEPD. Storing the sum in an Integer rounds a
                    ' fractional sum to the nearest whole number, with halves going to the even
                    ' one.
                    dias = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total)
                    ' Example: daily salary 200 over 15 days gives 390, below the 1977.079 cap
                    ' from a base of 100, so 390 is kept.
                    valor = (mTRABAJADOR.SueldoDiario * dias) * 0.13
                    If valor > tope Then valor = tope

                    ' Concept 42 must be computed before this routine, since its total is copied
                    ' without further checks.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = valor

                    ' Only 54's annual entry is checked for Nothing. When it exists, 54A's annual
                    ' entry is read directly. With no annual entry, each balance is just the
                    ' current total.
                    If mANUALES("54") IsNot Nothing Then
                        .Item("54").Saldo = mANUALES("54").AcumuladoAnual + .Item("54").Total
                        .Item("54A").Saldo = mANUALES("54A").AcumuladoAnual + .Item("54A").Total
                    Else
                        .Item("54").Saldo = .Item("54").Total
                        .Item("54A").Saldo = .Item("54A").Total
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function
    '--------------------------------------------------------------------------------------------------------------------------------------
    'clave 55 PENSION_ALIMENTICIA_
    Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' With capture, Total becomes Cap1 even when it is 0. Without capture, a pension applies
        ' only when it starts on or before the period's final date. TipoPension 1 takes
        ' ValorPension percent of a base, and TipoPension 2 takes ValorPension as a fixed amount.
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("55").Capturado Then
                        .Item("55").Total = .Item("55").Cap1
                    Else
                        'Descontar Pensión alimenticia :
                        Dim wImporte As Double
                        If mTRABAJADOR.FechaInicioPension <= mPERIODO.FechaFinal Then
                            If mTRABAJADOR.TipoPension = 1 Then '% del Neto

                                If mTRABAJADOR.TratamientoPension = 0 Then 'Calcular sobre el neto 
                                    ' 51A is subtracted from PERC. Example: PERC 5000, 51A 300,
                                    ' ValorPension 20 gives (5000 - 300) * 20 / 100 = 940.
                                    wImporte = ((mCONCEPTOS("PERC").Total + (mCONCEPTOS("51A").Total * -1)) * mTRABAJADOR.ValorPension) / 100
                                Else ' Calcular Percepciones que causan ISR 
                                    ' This base also removes 52, 51 and 51B, so those concepts
                                    ' must be computed before 55. Example: PERC 5000, 52 150, 51
                                    ' 400, 51B 0, 51A 300 at 20 gives 4150 * 0.2 = 830.
                                    wImporte = ((mCONCEPTOS("PERC").Total - mCONCEPTOS("52").Total - mCONCEPTOS("51").Total - mCONCEPTOS("51B").Total + (mCONCEPTOS("51A").Total * -1)) * mTRABAJADOR.ValorPension) / 100
                                End If

                            ElseIf mTRABAJADOR.TipoPension = 2 Then 'Importe fijo
                                wImporte = mTRABAJADOR.ValorPension
                            End If
                        End If

                        ' wImporte starts at 0 on each call. A pension starting after the period,
                        ' or a TipoPension other than 1 or 2, therefore sets the total to 0.
                        .Item("55").Total = wImporte

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try


    End Function
    '--------------------------------------------------------------------------------------------------------------------------------------
    '56 INFONAVIT (FORZADO EN EL RECIBO) METODO EXISTENTE______________________________________________________________________
    Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' With capture, the first non-zero of Cap1, Cap2 and Cap3 is used. Without capture,
        ' Tipo_mov_infonavit 1 zeroes the total. Credit types 1 to 4 set the SEVI insurance
        ' charge, work out the days to charge, price the credit by type and add SEVI. Any other
        ' credit type leaves the total unchanged.
        Try


            Dim Divisor As Double
            Dim Dias_Cotizar As Double
            Dim porcentaje As Double = 0


            Dim DiasMes As Double
            Dim uma As Double
            Dim limite_ricn As Double


            Dim con As CLS_CONCEPTO
            Dim tb As DataRow()

            With mPERIODO
                DiasMes = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
            End With

            con = mCONCEPTOS("56")

            ' Inside this block, dotted members such as .TipoCredito and .FechaOtorgamiento refer
            ' to the worker.
            With mTRABAJADOR

                If con.Capturado Then
                    'Tiene Captura ________________________________________________________________
                    If con.Cap1 <> 0 Then
                        con.Total = con.Cap1
                    ElseIf con.Cap2 <> 0 Then
                        con.Total = con.Cap2
                    ElseIf con.Cap3 <> 0 Then
                        con.Total = con.Cap3
                    Else
                        con.Total = 0
                    End If
                Else

                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        'Sin Captura __________
                        If (.TipoCredito = 1 Or .TipoCredito = 2 Or .TipoCredito = 3 Or .TipoCredito = 4) Then
                            ' While the bimonthly SEVI accumulation is below the policy amount, an
                            ' end-of-bimester or end-of-month period charges the shortfall, and a
                            ' bimester-start period charges the full amount. Example: policy 15
                            ' and accumulation 10 at month end gives 5. The end checks come first,
                            ' so a period flagged both ways charges the shortfall. A period with
                            ' none of these flags leaves SEVI's total as it was.
                            If mANUALES("SEVI").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                                If mPERIODO.IsBimestreFin Or mPERIODO.IsMesFin Then
                                    mCONCEPTOS("SEVI").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES("SEVI").AcumuladoBimestral
                                ElseIf mPERIODO.IsBimestreInicio Then
                                    mCONCEPTOS("SEVI").Total = gPARAMS02.PolizaSeguroInfonavit
                                End If
                            Else
                                mCONCEPTOS("SEVI").Total = 0
                            End If

                            ' In the proportional case, the days start from DiasCalculoInfonavit.
                            ' One day is subtracted for each absence row of type F, O, P, R or S
                            ' and each incapacity row of type I, M or T, from the credit start
                            ' date to the period end, and the result is clamped at 0. Otherwise
                            ' the days are DVIG + DVAC + DPEND + SEPD - DAUS, with no clamp.
                            If mTRABAJADOR.InfonavitProporcional Then
                                'Verificar Dias de Incapacidad e Inasistencias
                                Dias_Cotizar = mTRABAJADOR.DiasCalculoInfonavit
                                '---Faltas------------------------------------------------
                                Dim Dias_I As Integer
                                ' Single quotes in the worker key are doubled so that the key
                                ' stays inside the quoted filter literal. Dates enter the filter
                                ' as dd/MM/yyyy text.
                                Dim sFILTER As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(CDate(mTRABAJADOR.FechaIniciaCredito), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(mPERIODO.FechaFinal), "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                Dim tbI As DataRow() = gdtFALTAS.Select(sFILTER)
                                Dias_I = tbI.Length
                                '---Incapacidades---------------------------------------
                                sFILTER = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(CDate(mTRABAJADOR.FechaIniciaCredito), "dd/MM/yyyy") & "' and FECHA<='" & Format(CDate(mPERIODO.FechaFinal), "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                tbI = gdtINCAPACIDADES.Select(sFILTER)
                                Dias_I += tbI.Length
                                '-------------Descuento por dias Incapacidad y faltas-------------------------------------------
                                Dias_Cotizar = Dias_Cotizar - Dias_I
                                If Dias_Cotizar <= 0 Then Dias_Cotizar = 0
                            Else
                                Dias_Cotizar = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                Dias_Cotizar = Dias_Cotizar - mCONCEPTOS("DAUS").Total
                            End If

                            Divisor = mTRABAJADOR.DiasTopeInfonavit

                            If .TipoCredito = 1 Or .TipoCredito = 4 Then  '% del salario
                                ' Credits granted on or before the cutoff take their percentage
                                ' from the discount table. Later credits use ValorCredito
                                ' directly. Example: percentage 20, integrated salary 300 and 15
                                ' days give 20 * 300 * 15 / 100 = 900.
                                If (.FechaOtorgamiento <= "30/1/1998") Then
                                    'apartir de la tabla
                                    uma = IIf(mCONCEPTOS("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                    limite_ricn = (mTRABAJADOR.SueldoIntegrado / uma)

                                    ' The row is found by salary divided by the base. The lower
                                    ' bound is exclusive and the upper inclusive, so a ratio of
                                    ' 3.5 matches a row spanning 3 to 4. ValorCredito 20, 25 or 30
                                    ' selects the matching column, and any other value is used as
                                    ' the percentage itself. With no matching row, porcentaje
                                    ' stays 0, and only SEVI is charged.
                                    tb = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & limite_ricn & " AND Rango_superior >= " & limite_ricn)
                                    If tb.Length > 0 Then
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            porcentaje = tb(0).Item("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            porcentaje = tb(0).Item("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            porcentaje = tb(0).Item("30%")
                                        Else
                                            porcentaje = mTRABAJADOR.ValorCredito
                                        End If

                                    End If
                                Else
                                    porcentaje = mTRABAJADOR.ValorCredito
                                End If
                                'diferido
                                con.Total = ((porcentaje * (mTRABAJADOR.SueldoIntegrado * Dias_Cotizar)) / 100)


                                Dim f1 As Double = mTRABAJADOR.SueldoIntegrado
                                Dim f2 As Double = porcentaje / 100


                            ' Example: ValorCredito 1200 divided by 30 and charged for 15 days
                            ' gives 600.
                            ElseIf .TipoCredito = 2 Then  'Cuota Fija
                                'diferido
                                con.Total = (mTRABAJADOR.ValorCredito / 30) * Dias_Cotizar

                                Dim f1 As Double = (mTRABAJADOR.ValorCredito / 30)

                            ' Example: base 100, ValorCredito 15 and 15 days give 100 * 15 / 30 *
                            ' 15 = 750.
                            ElseIf .TipoCredito = 3 Then  'VSMM
                                uma = IIf(mCONCEPTOS("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                'diferido
                                con.Total = (uma * mTRABAJADOR.ValorCredito / 30) * Dias_Cotizar
                                Dim f1 As Double = uma * mTRABAJADOR.ValorCredito / 30

                            End If
                            ' SEVI is added for all four credit types, while SEVI keeps its own
                            ' total as well.
                            con.Total += mCONCEPTOS("SEVI").Total
                        End If
                    Else
                        ' Movement type 1 zeroes concept 56 but leaves SEVI's total untouched.
                        con.Total = 0
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)

        End Try


    End Function
    ''' <summary>
    ''' Writes concept 56 like d_56_CreditoInfonavit, with these differences. It is gated by
    ''' AplicaInfonavit instead of the credit type, and it adds no SEVI charge. Non-proportional
    ''' days come from the period category rather than day concepts. The discount table lookup uses
    ''' an inclusive lower bound. When AplicaInfonavit is False, or the credit type is outside 1 to
    ''' 4, the total is left unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavitAjuste(mTRABAJADOR As CLS_TRABAJADORc,
                                   mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION,
                                   mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            Dim Dias_Cotizar As Double
            Dim porcentaje As Double = 0


            Dim DiasMes As Double
            Dim uma As Double
            Dim limite_ricn As Double


            Dim con As CLS_CONCEPTO
            Dim tb As DataRow()

            With mPERIODO
                DiasMes = DateTime.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
            End With

            Dim trabajador As CLS_TRABAJADORc
            trabajador = mTRABAJADOR

            con = mCONCEPTOS("56")

            With mTRABAJADOR

                If con.Capturado Then
                    'Tiene Captura ________________________________________________________________
                    If con.Cap1 <> 0 Then
                        con.Total = con.Cap1
                    ElseIf con.Cap2 <> 0 Then
                        con.Total = con.Cap2
                    ElseIf con.Cap3 <> 0 Then
                        con.Total = con.Cap3
                    Else
                        con.Total = 0
                    End If
                Else
                    If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        ' Inside this block, the local trabajador refers to the same worker object
                        ' as mTRABAJADOR, and the two are used interchangeably.
                        If mTRABAJADOR.AplicaInfonavit Then
                            'Verificar Dias de Incapacidad e Inasistencias
                            If mTRABAJADOR.InfonavitProporcional Then
                                Dias_Cotizar = mTRABAJADOR.DiasCalculoInfonavit
                                '---Faltas------------------------------------------------
                                Dim Dias_I As Integer
                                Dim sFILTER As String = "(cve146='" & trabajador.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(CDate(trabajador.FechaIniciaCredito), "dd/MM/yyyy") & "' and fha194<='" & Format(CDate(mPERIODO.FechaFinal), "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                Dim tbI As DataRow() = gdtFALTAS.Select(sFILTER)
                                Dias_I = 0
                                '---Incapacidades---------------------------------------
                                sFILTER = "(CLAVE_TRABAJADOR='" & trabajador.Clave.Trim.Replace("'", "''") & "') and (FECHA>='" & Format(CDate(trabajador.FechaIniciaCredito), "dd/MM/yyyy") & "' and FECHA<='" & Format(CDate(mPERIODO.FechaFinal), "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                tbI = gdtINCAPACIDADES.Select(sFILTER)
                                Dias_I = 0
                                '-------------Descuento por dias Incapacidad y faltas-------------------------------------------
                                Dias_Cotizar = Dias_Cotizar - Dias_I
                                ' The charged days can't fall below 0, even when
                                ' DiasCalculoInfonavit is negative.
                                If Dias_Cotizar <= 0 Then Dias_Cotizar = 0
                            Else
                                ' SEMANAL charges 7 days and QUINCENAL 15. Any other category
                                ' charges the period's own Dias.
                                If mPERIODO.Categoria = "SEMANAL" Then
                                    Dias_Cotizar = 7
                                ElseIf mPERIODO.Categoria = "QUINCENAL" Then
                                    Dias_Cotizar = 15
                                Else
                                    Dias_Cotizar = mPERIODO.Dias
                                End If
                            End If

                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then  '% del salario
                                If (trabajador.FechaOtorgamiento <= "30/1/1998") Then
                                    'apartir de la tabla
                                    uma = IIf(mCONCEPTOS("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                    limite_ricn = trabajador.SueldoIntegrado / uma

                                    ' Both bounds are inclusive here, so a ratio of exactly 3
                                    ' matches a row ending at 3 as well as one starting at 3. In
                                    ' that case tb(0) takes whichever comes first in table order.
                                    tb = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & limite_ricn & " AND Rango_superior >= " & limite_ricn)
                                    If tb.Length > 0 Then
                                        If trabajador.ValorCredito = 20 Then
                                            porcentaje = tb(0).Item("20%")
                                        ElseIf trabajador.ValorCredito = 25 Then
                                            porcentaje = tb(0).Item("25%")
                                        ElseIf trabajador.ValorCredito = 30 Then
                                            porcentaje = tb(0).Item("30%")
                                        Else
                                            porcentaje = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    porcentaje = mTRABAJADOR.ValorCredito
                                End If
                                'diferido
                                con.Total = ((porcentaje * (mTRABAJADOR.SueldoIntegrado * Dias_Cotizar)) / 100)

                                Dim f1 As Double = mTRABAJADOR.SueldoIntegrado
                                Dim f2 As Double = porcentaje / 100

                            ElseIf mTRABAJADOR.TipoCredito = 2 Then  'Cuota Fija
                                'diferido
                                con.Total = (mTRABAJADOR.ValorCredito / 30) * Dias_Cotizar

                                Dim f1 As Double = (mTRABAJADOR.ValorCredito / 30)

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then  'VSMM
                                uma = IIf(mCONCEPTOS("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                'diferido
                                con.Total = (uma * mTRABAJADOR.ValorCredito / 30) * Dias_Cotizar
                                Dim f1 As Double = uma * mTRABAJADOR.ValorCredito / 30

                            End If
                        End If
                    Else
                        con.Total = 0
                    End If


                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Concept 56A ignores the Capturado flag and takes the first non-zero of Cap1, Cap2 and Cap3.
    ''' When all three are 0, the existing total is kept.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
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

    '--------------------------------------------------------------------------------------------------------------------------------------
    'clave 56B Infonavit_Pendiente
    Function d_56B_INFONAVIT_PENDIENTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured 56B is set, and it takes Cap1 even when that is 0. An uncaptured 56B
        ' keeps its existing total.
        Try
            With mCONCEPTOS
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------------------------------------------------------------------------------------
    'clave 56C CREDITO_INFONAVIT
    Function d_56C_CREDITO_INFONAVIT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' This follows the 56B pattern: only a capture sets 56C, taking Cap1 as is.
        Try
            With mCONCEPTOS
                If .Item("56C").Capturado Then
                    .Item("56C").Total = .Item("56C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try

    End Function

    '--------------------------------------------------------------------------------------------------------------------------------------
    'clave 57 FONACOT"
    Function d_57_FONACOT_(mTRABAJADOR As CLS_TRABAJADORc,
                           mPERIODO As CLS_PERIODO,
                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Cap1 wins when it is non-zero or when the concept is captured, so a capture with Cap1 of
        ' 0 zeroes the total. Otherwise Cap2, then Cap3, are tried. When all are 0 and there is no
        ' capture, the total is unchanged.
        Try
            With mCONCEPTOS
                If .Item("57").Cap1 <> 0 Or .Item("57").Capturado Then
                    .Item("57").Total = .Item("57").Cap1
                ElseIf .Item("57").Cap2 <> 0 Then
                    .Item("57").Total = .Item("57").Cap2
                ElseIf .Item("57").Cap3 <> 0 Then
                    .Item("57").Total = .Item("57").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try


    End Function

    '--------------------------------------------------------------------------------------------------------------------------------------

End Class
