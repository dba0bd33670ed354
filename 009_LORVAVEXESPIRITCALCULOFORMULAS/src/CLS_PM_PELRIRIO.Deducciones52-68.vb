' Computes the payroll deduction concepts from "52" through "68" for one worker and period by
' reading and writing entries in the shared concept collection mCONCEPTOS. Each method first
' checks whether the concept was captured by hand (Capturado), and if so it takes Total from Cap1
' or Cap2. Otherwise it derives Total from other concepts' totals, worker fields, the global
' parameters in MOD_GLOBAL.gPARAMS02 and the lookup tables in MOD_TABLAS. Some methods read totals
' that other methods write, so call order matters: d_55 reads the "52" total and d_66 depends on
' the "56" total. Each method catches its own exceptions and shows them in a message box, so any
' totals assigned before the failure stay in place.
Imports System.Math
Imports MINETRA.ESPIRIT.ENTIDADES_Calculo
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports MINETRA.ESPIRIT
Imports MINETRA.ESPIRIT.VISUALFOX
Imports MINETRA.ESPIRIT.MODULEIO
Imports MINETRA.ESPIRIT.ELECTRONICA
Imports LORVAVEX.ESPIRIT.MOD_DB.CLS_DB


Partial Public Class CLS_PM_PELRIRIO : Implements I_FORMULARIO


#Region "Deducciones"

    ''' <summary>
    ''' Builds the "52" total from the integrated daily wage and several day counts. The rates come
    ''' from the newest dbPORCIMSS row dated on or before the period end. There are five components:
    ''' one charged only above three base values, two on the full wage, and two capped at a multiple
    ''' of the base. A worker whose daily wage is below the minimum-wage threshold has the whole
    ''' amount moved to "CUOO" instead.
    ''' </summary>
    Public Function d_52_Imss(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim Sdiario As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' cesantia is the base day value used by every threshold and cap below. It is the
                ' daily UMA when concept "52" has AplicaUma = "SI", and the DF minimum wage
                ' parameter otherwise.
                Dim cesantia As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                ' dias is the number of days in the month that contains the period start, for
                ' example 31 for a period starting in January. Only a value of 31 can trigger the
                ' extra day further down.
                Dim dias = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                'este bloque de líneas obedece a informacion capturada en tiempo extra
                Dim r_dias As Integer = mANUALES("DAUS").AcumuladoMensual     '"DIAS AÑO"
                r_dias = r_dias - (mANUALES("DINCAP").AcumuladoMensual + mANUALES("DIASM").AcumuladoMensual + mANUALES("DIAST").AcumuladoMensual)
                Dim dias_especiales As Integer
                If dias_especiales >= 7 Then
                    r_dias = r_dias - 7
                Else
                    r_dias = 0
                End If

                ' dias_completos is this period's "DAUS" total minus the three day concepts
                ' DINCAP, DIASM and DIAST. It is subtracted again in factor_pe and factorr_pe.
                Dim dias_completos As Integer = .Item("DAUS").Total  '"DIAS AÑO" 
                dias_completos = dias_completos - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)
                Dim factores_dias As Integer = r_dias + dias_completos
                factores_dias = IIf(factores_dias < 0, 0, factores_dias)

                ' factor_dias sums six day concepts. It is the common starting point for every
                ' contribution day count below, and it is the divisor of factor.
                Dim factor_dias As Integer = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                Dim DiasEspeciales = 0
                ' Adds one day only when all of these hold: the month has 31 days, the period
                ' category begins with "Q" or "M", the period closes the month, the worker's
                ' CategoriaFactor is "C", and PagoConfianza is on. For example, a monthly January
                ' period for such a worker raises factor_dias from 30 to 31.
                If dias = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR.CategoriaFactor = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                    DiasEspeciales = 1
                End If
                Dim C_Imss As CLS_CONCEPTO = mCONCEPTOS("52")

                'ajuste de formula de neto a bruto
                factor_dias = factor_dias + DiasEspeciales


                ' The first three counts equal factor_dias minus DINCAP, DIASM and DIAST. The two
                ' "pe" counts also subtract dias_completos. For example, factor_dias 15, those
                ' three totals summing to 2, and dias_completos 3 give 13 and 10.
                Dim factor_p As Integer = factor_dias - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)  '"DEDUCIBLES i.p."
                Dim factorr_p As Integer = factor_dias - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) '"DEDUCIBLES"
                Dim factorr_e As Integer = factor_dias - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) '"DEDUCIBLES"
                Dim factor_pe As Integer = factor_dias - dias_completos - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total)  '"DEDUCIBLES e.p."
                Dim factorr_pe As Integer = factor_dias - dias_completos - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total) '"DEDUCIBLES"

                ' Negative day counts are clamped to zero, so a component can never turn negative
                ' through its day multiplier.
                factor_p = IIf(factor_p < 0, 0, factor_p)
                factorr_p = IIf(factorr_p < 0, 0, factorr_p)
                factorr_e = IIf(factorr_e < 0, 0, factorr_e)
                factor_pe = IIf(factor_pe < 0, 0, factor_pe)
                factorr_pe = IIf(factorr_pe < 0, 0, factorr_pe)


                '====================<   donativo     >=================
                If C_Imss.Capturado Then
                    ' A captured amount replaces the whole calculation, and the method returns
                    ' before the rate lookup. "52A" and "CUOO" are left untouched in that case.
                    mCONCEPTOS("52").Total = C_Imss.Cap1
                    Return Nothing
                End If
                '=======================================================================================
                'DADO QUE ES EMPLEADO DE CONFIANZA, RESTRINGIMOS LOS CONCEPTOS DE PRIMAS Y PREMIOS
                '=======================================================================================
                Dim dias_vacaciones As Double = .Item("DVAC").Total + .Item("DVAA").Total + .Item("SEPVA").Total
                Dim prima_dominical As Double = (dias_vacaciones * .Item("21").Total + .Item("30").Total) / 365
                Dim factor = (.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / factor_dias
                ' S is the integrated daily wage. Every component is a per-day amount multiplied
                ' by one of the day counts above.
                Dim S As Double = mTRABAJADOR.SueldoIntegrado
                '=======================================================
                'BUSCA VERSION VIGENTE DE %IMSS
                'BASADO EN FECHA MENOR O IGUAL A FECHA ACTUAL
                'VALIDA PORCENTAJES PROGRAMADOS PARA ENTRAR EN VIGOR EN FUTURO
                '=======================================================
                Dim drs As DataRow() = MOD_TABLAS.dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                Dim dtr As DataRow

                ' drs is sorted by FECHA descending, so drs(0) is the latest rate version in force
                ' by the period's final date. Rows with later dates are excluded by the filter.
                Dim cpt, pdt, crpt, ivt, cvt As Double
                Dim cvst, ivst As Integer

                ' When no row qualifies, every rate and cap stays 0, so all five components, and
                ' therefore the total, come out as 0.
                If drs.Length > 0 Then
                    dtr = drs(0)
                    ' DBNull columns are read as 0. The cap multiples cvst and ivst are held as
                    ' Integer.
                    cpt = IIf(Not IsDBNull(dtr("cpt")), dtr("cpt"), 0)
                    pdt = IIf(Not IsDBNull(dtr("pdt")), dtr("pdt"), 0)
                    crpt = IIf(Not IsDBNull(dtr("crpt")), dtr("crpt"), 0)
                    ivt = IIf(Not IsDBNull(dtr("ivt")), dtr("ivt"), 0)
                    cvt = IIf(Not IsDBNull(dtr("cvt")), dtr("cvt"), 0)
                    cvst = IIf(Not IsDBNull(dtr("cvst")), dtr("cvst"), 0)
                    ivst = IIf(Not IsDBNull(dtr("ivst")), dtr("ivst"), 0)
                End If

                '==============================================

                Dim cp As Double = (S - cesantia * 3) * (cpt / 100) * factor_p  ' a 3 cesantias
                ' cp charges cpt percent only on the part of S above three base values. Example: S
                ' 400, base 100, cpt 1.1 and factor_p 15 give (400-300)*0.011*15 = 16.5. A wage at
                ' or below the threshold gives 0.
                If cp < 0 Then cp = 0
                ' pd and prima_vacacae charge their rates on the full S, over factorr_p and
                ' factorr_e days respectively.
                Dim pd As Double = S * (pdt / 100) * factorr_p                   ' a 103.9%
                Dim prima_vacacae As Double = S * (crpt / 100) * factorr_e
                Dim i_v_p As Double

                ' The wage is capped at ivst base values. Example: base 100, ivst 25 and S 3000
                ' use 2500 instead of 3000 before applying ivt percent and factor_pe.
                If mTRABAJADOR.SueldoIntegrado >= (ivst * cesantia) Then
                    i_v_p = cesantia * ivst * (ivt / 100) * factor_pe
                Else
                    i_v_p = mTRABAJADOR.SueldoIntegrado * (ivt / 100) * factor_pe
                End If

                Dim c_v_p_p As Double
                ' Applies the same cap rule with cvst, cvt and factorr_pe days.
                If mTRABAJADOR.SueldoIntegrado >= (cvst * cesantia) Then ' mes
                    c_v_p_p = cesantia * cvst * (cvt / 100) * factorr_pe
                Else
                    c_v_p_p = mTRABAJADOR.SueldoIntegrado * (cvt / 100) * factorr_pe
                End If

                If cp < 0 Then cp = 0

                .Item("52").Total = cp + pd + prima_vacacae + i_v_p + c_v_p_p
                ' This test uses SueldoDiario, not the integrated wage. With a minimum of 100 the
                ' threshold is 104.52, so a daily wage of 104 zeroes "52" and "52A" and records
                ' the full amount in "CUOO".
                If mTRABAJADOR.SueldoDiario < (MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    mCONCEPTOS("52").Total = 0
                    mCONCEPTOS("52A").Total = 0
                    mCONCEPTOS("CUOO").Total = cp + pd + prima_vacacae + i_v_p + c_v_p_p
                End If

            End With
        Catch ex As Exception
            ' An exception, such as a missing concept key, is only shown to the user. Totals set
            ' before the failure remain.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses a captured Cap1 as the total; without a capture the Total is left as it was. Exento and
    ''' Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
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
    ''' A captured Cap1 goes to both "54" and "54A". Otherwise both copy the "42" total, so "42"
    ''' must already be computed. The mSALDOS parameter comes before mANUALES here, unlike most of
    ''' the other methods.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                ElseIf .Item("54").Capturado Then
                    .Item("54").Total = .Item("54").Cap1
                    .Item("54A").Total = .Item("54").Cap1
                Else

                    .Item("54").Total = .Item("42").Total

                    .Item("54A").Total = .Item("42").Total

                    ' A balance is copied only when mSALDOS has an entry for that key; otherwise
                    ' the existing Saldo is kept.
                    If mSALDOS("54") IsNot Nothing Then
                        .Item("54").Saldo = mSALDOS("54").Saldo
                    End If
                    If mSALDOS("54A") IsNot Nothing Then
                        .Item("54A").Saldo = mSALDOS("54A").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, the amount comes from CLS_CONCEPTO.CalculaPensionAlimenticia. The inputs
    ''' are the "PERC" total, the 51 subsidies, the "52" total, six zero arguments and "NOGR", so
    ''' "52" must already be final.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS("55").Capturado Then
                            mCONCEPTOS("55").Total = mCONCEPTOS("55").Cap1
                        Else
                            ' The "51", "51B" and "51C" totals are merged into one argument, while
                            ' "51A" is passed on its own.
                            Dim Paternidad_subsidio As Double = mCONCEPTOS("51").Total + mCONCEPTOS("51B").Total + mCONCEPTOS("51C").Total
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(
                     mTRABAJADOR.ClaveCompania,
                     mTRABAJADOR.Clave,
                     mPERIODO.TipoNomina, mPERIODO.Clave,
                     mCONCEPTOS("PERC").Total,
                     Paternidad_subsidio,
                     mCONCEPTOS("51A").Total,
                     mCONCEPTOS("52").Total,
                     0, 0, 0, 0, 0, 0,
                     mCONCEPTOS("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The "56" total is a captured Cap1, or 0 when Tipo_mov_infonavit is 1. Otherwise it is
    ''' computed for TipoCredito 1 to 4; any other credit type leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim porcentaje_infonavit As Double = 0
        Try
            With mPERIODO
                With mTRABAJADOR
                    ' Dias_CREDITO is the number of days in the month of the period start. It
                    ' decides the extra day and is the divisor for type 2 credits.
                    Dim Dias_CREDITO As Double = CDbl(System.DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month))
                    Dim dias_infonavit As Double
                    Dim query1 As String
                    Dim drr As DataRow()
                    Dim faltas As Integer

                    Dim DiasEspeciales = 0
                    If Dias_CREDITO = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And mTRABAJADOR.CategoriaFactor = "C" And MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                        DiasEspeciales = 1
                    End If
                    Dim C_Infonavit As CLS_CONCEPTO = mCONCEPTOS("56")

                    If C_Infonavit.Capturado Then
                        C_Infonavit.Total = C_Infonavit.Cap1
                    ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                        ' Type 2 prorates a fixed monthly ValorCredito, for example 900/30*15 =
                        ' 450. Type 3 treats base value times ValorCredito as a monthly amount,
                        ' doubles it, and spreads it over mPERIODO.Dias_Bim days times
                        ' dias_infonavit, for example 100*5*2/60*15 = 250.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            ' Proportional credits start from DiasCalculoInfonavit. One day is
                            ' subtracted per absence row (types F, O, P, R, S) and per incapacity
                            ' row (types I, M, T) dated from FechaIniciaCredito to the period end,
                            ' with a floor of zero. For example, 15 days with 2 absences and 1
                            ' incapacity gives 12.
                            If mTRABAJADOR.InfonavitProporcional Then

                                dias_infonavit = mTRABAJADOR.DiasCalculoInfonavit

                                query1 = "(cve146='" & .Clave.Trim & "') and (fha194>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                drr = MOD_TABLAS.gdtFALTAS.Select(query1)
                                faltas = drr.Length

                                query1 = "(CLAVE_TRABAJADOR='" & .Clave.Trim & "') and (FECHA>='" & Format(.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                drr = MOD_TABLAS.gdtINCAPACIDADES.Select(query1)
                                faltas = faltas + drr.Length

                                dias_infonavit = dias_infonavit - faltas
                                If dias_infonavit <= 0 Then
                                    dias_infonavit = 0
                                End If
                            Else
                                ' Non-proportional credits use seven of this period's day concepts
                                ' plus the possible extra day.
                                dias_infonavit = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAA").Total + mCONCEPTOS.Item("SEPVA").Total
                                dias_infonavit = dias_infonavit + DiasEspeciales
                            End If

                            ' Types 1 and 4 charge a percentage of the integrated wage. Early
                            ' grants take the percentage from gdtDESCUENTOsINFONAVIT: the wage
                            ' band is selected, then the column "20%", "25%" or "30%" chosen by
                            ' ValorCredito. If no band matches, the percentage stays 0 and so does
                            ' Total.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then


                                    Dim ValorUMA As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                    ' The wage is expressed as a multiple of the base value. For
                                    ' example, S 350 with base 100 gives 3.5, which matches the
                                    ' row where Rango_inferior < 3.5 <= Rango_superior.
                                    Dim VECES_UNIDAD_MEDIDA_ACTUALIZACION As Double = mTRABAJADOR.SueldoIntegrado / ValorUMA

                                    Dim DesINF_drs As DataRow() = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VECES_UNIDAD_MEDIDA_ACTUALIZACION & " AND Rango_superior >= " & VECES_UNIDAD_MEDIDA_ACTUALIZACION)
                                    If DesINF_drs.Length > 0 Then
                                        If .ValorCredito = 20.0R Then
                                            porcentaje_infonavit = DesINF_drs(0)("20%")
                                        ElseIf .ValorCredito = 25.0R Then
                                            porcentaje_infonavit = DesINF_drs(0)("25%")
                                        ElseIf .ValorCredito = 30.0R Then
                                            porcentaje_infonavit = DesINF_drs(0)("30%")
                                        Else
                                            porcentaje_infonavit = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    porcentaje_infonavit = mTRABAJADOR.ValorCredito
                                End If
                                ' Example: 20 percent, S 350 and 12 days give 20*350*12/100 = 840.
                                C_Infonavit.Total = porcentaje_infonavit * (mTRABAJADOR.SueldoIntegrado * dias_infonavit) / 100
                                Dim DiarioIMSS As Double = mTRABAJADOR.SueldoIntegrado
                                Dim FACTOR_DESCUENTO As Double = porcentaje_infonavit / 100
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ':::::FIJO EN VSM:::::::::::
                                C_Infonavit.Total = mTRABAJADOR.ValorCredito / Dias_CREDITO * dias_infonavit
                                Dim DiarioIMSS As Double = mTRABAJADOR.ValorCredito / 30
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' VERIFICADO 30/12/2007
                                ':::::FIJO EN % UMA:::::::::::
                                Dim ValorUMA As Double = IIf(mCONCEPTOS("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                                ' CAMBIO 14/05/2010
                                ' 30/11/2010 CAMBIO PARA BASAR PERIODICIDAD EN DIAS DEL BIMESTRE
                                C_Infonavit.Total = (ValorUMA * mTRABAJADOR.ValorCredito) * 2 / (mPERIODO.Dias_Bim) * dias_infonavit
                                Dim DiarioIMSS As Double = ValorUMA * mTRABAJADOR.ValorCredito / 30
                            End If
                        End If
                    Else
                        ' Tipo_mov_infonavit equal to 1 forces the credit to zero, even though the
                        ' credit type fields are set.
                        C_Infonavit.Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured Cap1 sets the total; otherwise it stays as already set.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' A positive CuotaSindicalMonto sets a fixed amount. A positive CuotaSindicalPorcentaje then
    ''' overrides it with days times SueldoDiario times the parameter, without dividing by 100. If
    ''' neither parameter is positive, Total is left unchanged.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS("58").Capturado Then
                        mCONCEPTOS("58").Total = mCONCEPTOS("58").Cap1
                    Else
                        If MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto > 0 Then
                            mCONCEPTOS("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                        End If

                        If MOD_GLOBAL.gPARAMS02.CuotaSindicalPorcentaje > 0 Then
                            ' Days are DVIG plus SEPD minus DAUS. For example, 15 + 0 - 1 = 14,
                            ' and with SueldoDiario 200 and a parameter of 0.02 the result is 56.
                            Dim dias27 As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total - mCONCEPTOS("DAUS").Total
                            mCONCEPTOS("58").Total = dias27 * .SueldoDiario * MOD_GLOBAL.gPARAMS02.CuotaSindicalPorcentaje
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function
    Public Function d_59_COMEDOREMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The reset means an uncaptured period always ends with 0, not with a leftover
                ' value.
                .Item("59").Total = 0 '3/20/2006
                If .Item("59").Capturado Then
                    ' Cap1 is treated as an amount and wins over Cap2. Cap2 is a count multiplied
                    ' by the Alimentos parameter, for example 10*35 = 350.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * MOD_GLOBAL.gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    Public Function d_60A_SEGURO_VIDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' Without a capture, the total is a fixed parameter: SeguroVidaSindicato for
                    ' CategoriaFactor "S", and SeguroVidaConfianza for any other category.
                    mCONCEPTOS("60A").Total = 0
                    If mCONCEPTOS("60A").Capturado Then
                        mCONCEPTOS("60A").Total = mCONCEPTOS("60A").Cap1
                    Else
                        If .CategoriaFactor = "S" Then
                            mCONCEPTOS("60A").Total = MOD_GLOBAL.gPARAMS02.SeguroVidaSindicato
                        Else
                            mCONCEPTOS("60A").Total = MOD_GLOBAL.gPARAMS02.SeguroVidaConfianza
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_61_ANTICIPO_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("61").Capturado Then
                        ' A nonzero Cap1 is read as days of pay, for example 3*250 = 750 with
                        ' SueldoDiario 250. Otherwise Cap2 is read as a plain amount. Without a
                        ' capture the Total is left as it was.
                        If .Item("61").Cap1 <> 0 Then
                            .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1
                        ElseIf .Item("61").Cap2 <> 0 Then
                            .Item("61").Total = .Item("61").Cap2
                        Else
                            .Item("61").Total = 0
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_63_PRES_CAJA_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the total; otherwise it stays as already set.
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function
    Public Function d_65_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    ' Cap1 is turned into days by dividing by SueldoDiario and then multiplied
                    ' back, so the total tracks Cap1.
                    Dim diasc As Double = .Item("65").Cap1 / mTRABAJADOR.SueldoDiario
                    .Item("65").Total = diasc * mTRABAJADOR.SueldoDiario
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    Public Function d_66_SEGURO_VIVIENDA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' The "66" charge applies only when "56" has a nonzero total, so d_56 must
                        ' run first. Without an Infonavit deduction the charge is 0.
                        If mCONCEPTOS("56").Total <> 0 Then
                            If mCONCEPTOS("66").Capturado Then
                                mCONCEPTOS("66").Total = mCONCEPTOS("66").Cap1
                            Else
                                ' The bare .Item here refers to mANUALES, the innermost With. The
                                ' policy is spread evenly across the bimester, for example 30/4 =
                                ' 7.5 per period. The period that closes the bimester takes
                                ' whatever remains, and nothing is charged once the accumulated
                                ' amount reaches the policy.
                                If .Item("66").AcumuladoBimestral < MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit Then
                                    If mPERIODO.IsBimestreFin Then
                                        mCONCEPTOS("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - mANUALES("66").AcumuladoBimestral
                                    Else
                                        mCONCEPTOS("66").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                    End If
                                Else
                                    mCONCEPTOS("66").Total = 0
                                End If
                            End If
                        Else
                            mCONCEPTOS("66").Total = 0
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_68_RESPONSABILIDADES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets the total; otherwise it stays as already set.
                If .Item("68").Capturado Then
                    .Item("68").Total = .Item("68").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_RESPONSABILIDADES_ : " & ex.Message)
        End Try
    End Function


#End Region

End Class
