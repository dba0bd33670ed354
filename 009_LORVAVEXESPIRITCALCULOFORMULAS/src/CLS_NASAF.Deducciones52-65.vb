' Computes payroll deduction concepts for one worker and one period by reading and writing entries
' in a shared concepts collection keyed by codes such as "52", "56" and "DNOM". Most routines
' follow one pattern: when a concept is marked captured, its total comes from the captured values
' (Cap1, or the first non-zero of Cap1 to Cap3); otherwise it is derived from worker data, period
' dates, the global gPARAMS02 parameters and lookup tables such as dbPORCIMSS or
' gdtDESCUENTOsINFONAVIT. Call order matters because routines read totals written earlier:
' d_52_Imss fills "52" and "52A" and can add to "DNOM", and d_55 reads "52", "51", "51A" to "51C",
' "PERC" and "NOGR". Each routine catches its own exceptions and shows them in a message box, so a
' failure leaves whatever totals were already set.
Option Strict Off
Option Explicit On

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_NASAF
    Implements I_FORMULARIO

#Region "CLASE PARA CALCULOS DE NOMINA... FORMULAS Y CONCEPTOS"


    ''' <summary>
    ''' Computes the IMSS worker contribution into concept "52", and its IV plus CV share into
    ''' "52A". Day counts are built from day-type concepts minus incapacity and absence days, and
    ''' percentage rates come from the most recent dbPORCIMSS row. Each branch is then charged on
    ''' the integrated daily salary, some of them capped at a multiple of the base minimum.
    ''' </summary>
    Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Calculo de IMSS
        Try
            Dim OBJ As CLS_CONCEPTO
            Dim TRABAJADOR As CLS_TRABAJADORc
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS

            Dim VAL_1 As Double
            Dim VAL_2 As Double
            Dim VAL_3 As Double
            Dim VAL_4 As Double
            Dim VAL_5 As Double
            Dim VAL_6 As Integer
            Dim VAL_7 As Integer
            Dim VAL_8 As Double
            Dim VAL_9 As Double
            Dim VAL_10 As Double
            Dim VAL_11 As Double
            Dim VAL_A As Double
            Dim VAL_B As Double
            Dim VAL_C As Double

            Dim SalarioMinimo As Double
            Dim SM_Zona_Libre As Double

            Dim SD As Integer
            Dim FR As DataRow()
            Dim dtrow As DataRow

            Dim DIAS As Integer
            Dim DIAS_IMSS As Integer
            Dim DIAS_CF As Integer
            Dim DIAS_PD As Integer
            Dim DIAS_RT As Integer
            Dim DIAS_IV As Integer
            Dim DIAS_CV As Integer
            Dim ajuste_confianza As Integer = 0
            Dim mFactor As Integer
            Dim CveRiesgoAnterior As Integer

            CONCEPTOS = mCONCEPTOS
            TRABAJADOR = mTRABAJADOR
            ANUALES = mANUALES

            ' Both base amounts become the daily UMA when concept "52" is flagged AplicaUma "SI",
            ' and the minimum wage otherwise. The exemption test further down still compares
            ' against SalarioMinimoDf directly.
            SalarioMinimo = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SM_Zona_Libre = IIf(CONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim NUM_DIAS_MES As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            ' mFactor is an Integer, so the monthly accumulations are rounded on assignment. It
            ' holds the month's worked days less incapacity and absence days, minus 7, and is kept
            ' only when CveRiesgoAnterior is at least 7; otherwise it becomes zero.
            mFactor = ANUALES("DAUS").AcumuladoMensual
            mFactor = mFactor - (ANUALES("DINCAP").AcumuladoMensual + ANUALES("DIASM").AcumuladoMensual + ANUALES("DIAST").AcumuladoMensual)
            If CveRiesgoAnterior >= 7 Then
                mFactor = mFactor - 7
            Else
                mFactor = 0
            End If
            ' DIAS is the current period's worked days less incapacity and absence days. DIAS_IMSS
            ' adds the monthly offset and is clamped so it never goes negative.
            DIAS = CONCEPTOS("DAUS").Total
            DIAS = DIAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIAS_IMSS = mFactor + DIAS
            DIAS_IMSS = IIf(DIAS_IMSS < 0, 0, DIAS_IMSS)

            ' SD, the base day count, is the sum of the DVIG and DPEND totals, truncated into an
            ' Integer.
            SD = CONCEPTOS("DVIG").Total + CONCEPTOS("DPEND").Total
            ajuste_confianza = 0
            ' Adds one day for month-end periods of 31-day months in categories starting with "Q"
            ' or "M", for category-factor "C" workers, when PagoConfianza is on. For example, with
            ' DVIG 15 and DPEND 0, SD becomes 16.
            If NUM_DIAS_MES = 31 And
                        (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                        mPERIODO.IsMesFin And
                        TRABAJADOR.CategoriaFactor = "C" And
                    gPARAMS02.PagoConfianza Then
                ajuste_confianza = 1
            End If
            OBJ = mCONCEPTOS("52")
            SD = SD + ajuste_confianza

            ' The cesantía/fee (CF), in-kind benefit (PD) and risk (RT) bases are SD minus
            ' incapacity and absence days. The IV and CV bases also subtract DIAS. All five are
            ' clamped at zero just below.
            DIAS_CF = SD - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIAS_PD = SD - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIAS_RT = SD - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIAS_IV = SD - DIAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIAS_CV = SD - DIAS - (CONCEPTOS("DINCAP").Total + CONCEPTOS("DIASM").Total + CONCEPTOS("DIAST").Total)
            DIAS_CF = IIf(DIAS_CF < 0, 0, DIAS_CF)
            DIAS_PD = IIf(DIAS_PD < 0, 0, DIAS_PD)
            DIAS_RT = IIf(DIAS_RT < 0, 0, DIAS_RT)
            DIAS_IV = IIf(DIAS_IV < 0, 0, DIAS_IV)
            DIAS_CV = IIf(DIAS_CV < 0, 0, DIAS_CV)

            ' A captured amount takes the first non-zero of Cap1, Cap2 and Cap3. Only the Cap1
            ' path also adds the amount to the "DNOM" total, and "52A" is left untouched here.
            If OBJ.Capturado Then
                If OBJ.Cap1 <> 0 Then
                    OBJ.Total = OBJ.Cap1
                    mCONCEPTOS("DNOM").Total += OBJ.Cap1
                ElseIf OBJ.Cap2 <> 0 Then
                    OBJ.Total = OBJ.Cap2
                ElseIf OBJ.Cap3 <> 0 Then
                    OBJ.Total = OBJ.Cap3
                Else
                    OBJ.Total = 0
                End If
            ElseIf TRABAJADOR.SueldoDiario < gPARAMS02.SalarioMinimoDf * 1.0452 Or Mid(gPARAMS02.Modo_Operacion, 1, 1) = "E" Then
                CONCEPTOS("52").Total = 0
            Else
                VAL_8 = (CONCEPTOS("DVAC").Total * CONCEPTOS("21").Total + CONCEPTOS("30").Total) / 365
                VAL_C = (CONCEPTOS("10").Total + CONCEPTOS("19").Total + CONCEPTOS("18").Total + CONCEPTOS("17").Total + CONCEPTOS("45").Total) / SD
                ' The integrated daily salary is the base for every branch below.
                Dim SD_ As Double = TRABAJADOR.SueldoIntegrado

                ' Picks the rate row with the latest FECHA not after the current clock time, since
                ' rows are sorted descending and the first is taken. If no row matches, every rate
                ' stays 0 and the total comes out 0. Null columns read as 0, and cvst and ivst
                ' land in Integer variables, so they are rounded to whole multipliers.
                FR = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                If FR.Length > 0 Then
                    dtrow = FR(0)
                    VAL_1 = IIf(Not IsDBNull(dtrow("cpt")), dtrow("cpt"), 0)
                    VAL_2 = IIf(Not IsDBNull(dtrow("pdt")), dtrow("pdt"), 0)
                    VAL_3 = IIf(Not IsDBNull(dtrow("crpt")), dtrow("crpt"), 0)
                    VAL_4 = IIf(Not IsDBNull(dtrow("ivt")), dtrow("ivt"), 0)
                    VAL_5 = IIf(Not IsDBNull(dtrow("cvt")), dtrow("cvt"), 0)
                    VAL_6 = IIf(Not IsDBNull(dtrow("cvst")), dtrow("cvst"), 0)
                    VAL_7 = IIf(Not IsDBNull(dtrow("ivst")), dtrow("ivst"), 0)
                End If

                ' The excess fee applies only to salary above three times the base minimum. For
                ' example, with an integrated salary of 500, a minimum of 100, a rate of 0.4 and
                ' 15 days: (500 - 300) × 0.004 × 15 = 12. A salary under the threshold gives a
                ' negative value, which is clamped to 0.
                VAL_A = (SD_ - (SalarioMinimo * 3)) * (VAL_1 / 100) * DIAS_CF
                If VAL_A < 0 Then VAL_A = 0
                ' The PD and RT branches charge the full integrated salary. For example, 500 ×
                ' 0.25% × 15 days = 18.75.
                VAL_9 = SD_ * (VAL_2 / 100) * DIAS_PD
                VAL_B = (SD_ * (VAL_3 / 100)) * DIAS_RT

                ' The IV base is capped at VAL_7 minimums. For example, with VAL_7 = 25 and a
                ' minimum of 100, any integrated salary of 2500 or more is charged as 2500. The CV
                ' branch below applies the same cap using VAL_6 and the cvt rate.
                If TRABAJADOR.SueldoIntegrado >= (VAL_7 * SalarioMinimo) Then
                    VAL_10 = (SalarioMinimo * VAL_7) * (VAL_4 / 100) * DIAS_IV
                Else
                    VAL_10 = (TRABAJADOR.SueldoIntegrado * (VAL_4 / 100)) * DIAS_IV
                End If
                If TRABAJADOR.SueldoIntegrado >= (VAL_6 * SalarioMinimo) Then
                    VAL_11 = (SalarioMinimo * VAL_6) * (VAL_5 / 100) * DIAS_CV
                Else
                    VAL_11 = (TRABAJADOR.SueldoIntegrado * (VAL_5 / 100)) * DIAS_CV
                End If

                If VAL_A < 0 Then VAL_A = 0
                ' The total is the sum of all five branches. "52A" separately stores only the IV
                ' and CV portions.
                CONCEPTOS("52").Total = VAL_A + VAL_9 + VAL_B + VAL_10 + VAL_11
                CONCEPTOS("52A").Total = VAL_10 + VAL_11
            End If
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept "53A" takes Cap1; otherwise its Total is left as it was. Exento and
    ''' Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Note the parameter order: mSALDOS comes before mANUALES here, unlike d_52. The savings-fund
    ''' deduction mirrors concept "42" into both "54" and "54A", and is forced to 0 for TipoNomina
    ''' 6. A captured Cap1 of zero leaves both totals unchanged.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        If mCONCEPTOS.Item("54").Cap1 <> 0 Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If
                    Else
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        If .TipoNomina = 6 Then
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The alimony base is the sum of concepts "51", "51B" and "51C". The worker's kardex is loaded
    ''' before calling CalculaPensionAlimenticia, which also receives the "PERC", "51A", "52" and
    ''' "NOGR" totals plus six zero arguments. Those concepts must therefore already be computed. A
    ''' captured amount replaces the whole calculation with Cap1.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' ================================================ CALCULO PENSION ALIMENTICIA
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            Dim BASE = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            mTRABAJADOR.LoadKardexBasico()
                            mCONCEPTOS.Item("55").Total =
                            CLS_CONCEPTO.CalculaPensionAlimenticia(
                                                            mTRABAJADOR.ClaveCompania,
                                                            mTRABAJADOR.Clave,
                                                            .TipoNomina,
                                                            mPERIODO.Clave,
                                                            mCONCEPTOS.Item("PERC").Total,
                                                            BASE,
                                                            mCONCEPTOS.Item("51A").Total,
                                                            mCONCEPTOS.Item("52").Total,
                                                             0,
                                                             0,
                                                             0,
                                                             0,
                                                             0,
                                                             0,
                                                             mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the Infonavit credit discount into concept "56". Captured values use the first
    ''' non-zero Cap. Uncaptured credits are computed only when Tipo_mov_infonavit is not 1, and
    ''' otherwise zeroed. Credit types 1 to 4 are handled; any other type leaves the total
    ''' unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim OBJ_CONCEPTO As CLS_CONCEPTO
        Dim OBJ_PERIODO As CLS_PERIODO
        Dim OBJ_TRABAJADOR As CLS_TRABAJADORc

        Dim DIAS As Double
        Dim NUM_DIAS_MES As Double
        Dim VSMDF As Double
        Dim COCIENTE As Double
        Dim FR As DataRow()
        Dim PERCENTAGE As Double = 0


        Try
            OBJ_PERIODO = mPERIODO
            OBJ_TRABAJADOR = mTRABAJADOR
            NUM_DIAS_MES = DateTime.DaysInMonth(OBJ_PERIODO.FechaInicial.Year, OBJ_PERIODO.FechaInicial.Month)
            Dim ajuste_confianza As Integer = 0
            ' Same one-day adjustment as in d_52_Imss. It is used only by the non-proportional day
            ' count.
            If NUM_DIAS_MES = 31 And
                        (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And
                        mPERIODO.IsMesFin And
                        OBJ_TRABAJADOR.CategoriaFactor = "C" And
                    gPARAMS02.PagoConfianza Then
                ajuste_confianza = 1
            End If

            With mCONCEPTOS
                OBJ_CONCEPTO = .Item("56")
                If OBJ_CONCEPTO.Capturado Then
                    If OBJ_CONCEPTO.Cap1 <> 0 Then
                        OBJ_CONCEPTO.Total = OBJ_CONCEPTO.Cap1
                    ElseIf OBJ_CONCEPTO.Cap2 <> 0 Then
                        OBJ_CONCEPTO.Total = OBJ_CONCEPTO.Cap2
                    ElseIf OBJ_CONCEPTO.Cap3 <> 0 Then
                        OBJ_CONCEPTO.Total = OBJ_CONCEPTO.Cap3
                    Else
                        OBJ_CONCEPTO.Total = 0
                    End If
                ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    If mTRABAJADOR.TipoCredito = 1 Or
                           mTRABAJADOR.TipoCredito = 2 Or
                           mTRABAJADOR.TipoCredito = 3 Or
                           mTRABAJADOR.TipoCredito = 4 Then
                        ''SI ES PROPORCIONAL LOS DIAS A CONSIDERAR SON LOS ESTABLECIDOS EN EL CATALOGO
                        ''DE TRABAJADORES Y SE DESCUENTAN LAS FALTAS, PERMISOS E INCAPACIDADES
                        If mTRABAJADOR.InfonavitProporcional Then
                            ' For proportional credits, the catalogue day count is reduced by one
                            ' for each absence row (types F, O, P, R, S) and each incapacity row
                            ' (types I, M, T) dated from the credit start to the period end. Each
                            ' row counts as one day. The dates are written into the filter text as
                            ' dd/MM/yyyy.
                            DIAS = mTRABAJADOR.DiasCalculoInfonavit
                            Dim FILTER As String = "(cve146='" & OBJ_TRABAJADOR.Clave.Trim & "') and " &
                                    "(fha194>='" & Format(OBJ_TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and " &
                                    "fha194<='" & Format(OBJ_PERIODO.FechaFinal, "dd/MM/yyyy") & "') and " &
                                    "(tipo IN ('F','O','P','R','S'))"
                            Dim FALTAS() As DataRow
                            FALTAS = gdtFALTAS.Select(FILTER)
                            Dim NumFaltasPermisos As Integer
                            NumFaltasPermisos = FALTAS.Length
                            Dim FILTER_2 As String = "(CLAVE_TRABAJADOR='" & OBJ_TRABAJADOR.Clave.Trim & "') and " &
                                     "(FECHA>='" & Format(OBJ_TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and " &
                                     "FECHA<='" & Format(OBJ_PERIODO.FechaFinal, "dd/MM/yyyy") & "') and " &
                                     "(tipo in ('I','M','T'))"
                            Dim INCAP() As DataRow
                            INCAP = gdtINCAPACIDADES.Select(FILTER_2)
                            NumFaltasPermisos = NumFaltasPermisos + INCAP.Length
                            DIAS = DIAS - NumFaltasPermisos
                            If DIAS <= 0 Then DIAS = 0

                        Else
                            ' Non-proportional credits count paid days from the "DNOM", "DVAC",
                            ' "DIASC", "DPEND" and "SEPD" totals plus the month-end adjustment.
                            DIAS = mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                            DIAS = DIAS + ajuste_confianza
                        End If
                        ' Types 1 and 4 charge a percentage of the integrated salary. Credits
                        ' granted on or before the cutoff date look up the percentage by the ratio
                        ' of integrated salary to base minimum: the lower bound is exclusive and
                        ' the upper bound inclusive. ValorCredito 20, 25 or 30 selects that table
                        ' column; any other value is used as the percentage itself. If no range
                        ' matches, PERCENTAGE stays 0.
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                            ''SI EL OTORGAMIENTO ES DESPUES DEL 30 DE ENERO DE 1998
                            ''EL PORCENTAJE ES FIJO
                            If mTRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                VSMDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                COCIENTE = mTRABAJADOR.SueldoIntegrado / VSMDF
                                FR = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & COCIENTE & " AND Rango_superior >= " & COCIENTE)
                                If FR.Length > 0 Then
                                    If mTRABAJADOR.ValorCredito = 20 Then
                                        PERCENTAGE = FR(0).Item("20%")
                                    ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                        PERCENTAGE = FR(0).Item("25%")
                                    ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                        PERCENTAGE = FR(0).Item("30%")
                                    Else
                                        PERCENTAGE = mTRABAJADOR.ValorCredito
                                    End If
                                End If
                            Else
                                PERCENTAGE = mTRABAJADOR.ValorCredito
                            End If
                            ''Porcentaje del salario integrado
                            .Item("56").Total = PERCENTAGE * (mTRABAJADOR.SueldoIntegrado * DIAS) / 100
                            Dim SI As Double = mTRABAJADOR.SueldoIntegrado
                            Dim DIV As Double = PERCENTAGE / 100
                        ElseIf mTRABAJADOR.TipoCredito = 2 Then
                            ''CUOTA MENSUAL DIVIDIDO ENTRE EL NUMERO DE DIAS DEL MES POR
                            ''LOS DIAS A DESCONTAR (ABSOLUTO)
                            .Item("56").Total = mTRABAJADOR.ValorCredito / NUM_DIAS_MES * DIAS
                            Dim VC As Double = mTRABAJADOR.ValorCredito
                            Dim DV As Double = VC / 30
                        ElseIf mTRABAJADOR.TipoCredito = 3 Then
                            ''((FACTOR O SALARIO MINIMO * VALOR DEL CREDITO * 2)/CANTIDAD DE DIAS DEL BIMESTRE) * DIAS
                            If gPARAMS02.FactorSubcidio > 0 Then
                                Dim f As Double = gPARAMS02.FactorSubcidio
                                .Item("56").Total = ((f * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * DIAS
                                Dim sm As Double = f * mTRABAJADOR.ValorCredito
                                Dim dm As Double = sm / 30
                            Else
                                VSMDF = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                .Item("56").Total = ((VSMDF * mTRABAJADOR.ValorCredito * 2) / mPERIODO.Dias_Bim) * DIAS
                                Dim sm As Double = VSMDF * mTRABAJADOR.ValorCredito
                                Dim dm As Double = sm / 30
                            End If

                        End If
                    End If
                Else
                    .Item("56").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The adjustment takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado.
    ''' When all three are zero, the existing Total is kept.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' The union dues deduction is the captured Cap1, or the fixed CuotaSindicalMonto from the
    ''' parameters.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim SM As Double
                SM = IIf(mCONCEPTOS.Item("58").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                If mCONCEPTOS.Item("58").Capturado Then
                    mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                Else
                    mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is reset to 0 first, so it stays 0 unless captured. Cap1 is an amount, while Cap2
    ''' is a count multiplied by the meal price in Alimentos; for example, 5 × 30 = 150. Cap3 is not
    ''' used.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' ==============================================================
        Try

            With mCONCEPTOS
                Dim SM As Double
                SM = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                mCONCEPTOS.Item("59").Total = 0
                If .Item("59").Capturado Then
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
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The total is reset to 0, then set to Cap1 only when captured.
    ''' </summary>
    Public Function d_60_COSTO_SOCIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60").Total = 0
                If .Item("60").Capturado Then
                    .Item("60").Total = .Item("60").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_COSTO_SOCIAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The life insurance deduction is the captured Cap1, or the union life insurance amount from
    ''' the parameters.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("60A").Total = 0
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                Else
                    .Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The salary advance is always computed, whether or not it is captured: Cap1 days of daily
    ''' wage plus the fixed amount in Cap2. For example, 500 × 2 + 100 = 1100.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim obj_traba As CLS_TRABAJADORc
            Dim obj_conc As CLS_COLLECTION_CONCEPTOS

            obj_traba = mTRABAJADOR
            obj_conc = mCONCEPTOS
            obj_conc.Item("61").Total = obj_traba.SueldoDiario * obj_conc.Item("61").Cap1 + obj_conc.Item("61").Cap2
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured savings-fund loan takes Cap1; otherwise the existing Total is kept.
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
    ''' A captured other-deductions amount takes Cap1; otherwise the existing Total is kept.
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

#End Region

End Class
End Namespace
