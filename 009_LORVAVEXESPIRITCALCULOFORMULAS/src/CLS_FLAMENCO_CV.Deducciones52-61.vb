' Payroll deduction rules for one worker in one period, one public method per deduction concept.
' Each method reads and writes entries of the shared concepts collection keyed by code ("52",
' "DIAS", "DPEND" and so on), and some use global parameters (gPARAMS02) and global data tables.
' Results go back into each entry's Total, not through a return value, so the caller must run
' methods whose inputs are other concepts' totals after those totals exist. For example, d_56B
' needs "56", and d_55 needs "51", "51A" and "52". Most methods let a captured amount (Cap1, Cap2
' or Cap3) override the calculation, and every method reports exceptions in a message box instead
' of propagating them.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_FLAMENCO_CV
    Implements I_FORMULARIO


    Public Function d_52_IMSS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

            Dim SalarioMinimoDf As Double
            Dim mDIASTRAB As Double
            Dim musadas As Double

            ' The base daily wage for this concept is the UMA when the concept's AplicaUma flag is
            ' "SI", and the minimum wage otherwise; every cap and threshold below multiplies this
            ' value.
            SalarioMinimoDf = IIf(mCTO("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            '=================================================================
            '    '   52   IMSS 
            '    '   PARA EL CONCEPTO DEL EMSS PRIMERO VERIFICAMOS QUE EL TRABAJADOR NO SEA SALARIO MINIMO
            '    '   PARA ESTO MULTIPLICAMOS X 3 EL SALARIO MINIMO PARA NO PERDER LOS BENEFICIOS
            '=================================================================
            Dim mDIAS_A_COBRAR As Integer

            ' Days to charge depend on whether concept 50 was captured: worked days minus the DIAS
            ' and DPXP totals, or else the DVIG total. For example, 15 worked days with DIAS 2 and
            ' DPXP 1 gives 12.
            If mCTO("50").Capturado = True Then
                mDIAS_A_COBRAR = mTRAB.DiasTrabajados - (mCTO("DIAS").Total + mCTO("DPXP").Total)
            Else
                mDIAS_A_COBRAR = mCTO("DVIG").Total
            End If

            Dim capital_constuitivo As Double
            Dim aguinaldo As Double
            Dim prima_vacacional As Double
            Dim sobre_sueldo As Double
            Dim sobre_sueldo_vacacion As Double
            Dim dias_a_cobrar As Integer
            Dim pct_tabla As Double
            Dim pdt_tabla As Double
            Dim crpt_tabla As Double
            Dim ivt_tabla As Double
            Dim cvt_tabla As Double
            Dim smvt_tabla As Integer
            Dim sdit As Integer

            ' A captured value wins: the first nonzero of Cap1, Cap2, Cap3 becomes the total. If
            ' all three are zero, the Total keeps whatever it held and "52A" is left alone.
            If mCTO("52").Capturado Then
                If mCTO("52").Cap1 <> 0 Then
                    mCTO("52").Total = mCTO("52").Cap1
                Else
                    If mCTO("52").Cap2 <> 0 Then
                        mCTO("52").Total = mCTO("52").Cap2
                    Else
                        If mCTO("52").Cap3 <> 0 Then
                            mCTO("52").Total = mCTO("52").Cap3
                        End If
                    End If
                End If
            Else
                ' Workers earning the minimum wage or less pay nothing here, and the method leaves
                ' before any table lookup.
                If mTRAB.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                    mCTO("52").Total = 0
                    Exit Function
                End If
                mDIASTRAB = (mCTO("DIAS").Total * mCTO("21").Total + mCTO("30").Total) / 365
                musadas = (mCTO("10").Total + mCTO("19").Total + mCTO("18").Total + mCTO("17").Total + mCTO("45").Total) / mTRAB.DiasTrabajados
                Dim salario_integrado_actual As Double
                salario_integrado_actual = mTRAB.SueldoIntegrado

                Dim dr_tablas_imss() As DataRow
                Dim drt As DataRow

                ' Tomamos de la tabla los % marcados por IMSS
                dr_tablas_imss = dbPORCIMSS.Select("FECHA<='" & Now & "'", "FECHA DESC")
                ' If no rate row matches, every rate stays 0 and all five parts of the total below
                ' come out as 0.
                If dr_tablas_imss.Length > 0 Then
                    drt = dr_tablas_imss(0)
                    ' IIf evaluates both arms, so each column is read either way; a DBNull column
                    ' becomes 0. The two cap multipliers (smvt_tabla and sdit) are Integer, so
                    ' fractional column values are rounded when assigned.
                    pct_tabla = IIf(Not IsDBNull(drt("cpt")), drt("cpt"), 0)
                    pdt_tabla = IIf(Not IsDBNull(drt("pdt")), drt("pdt"), 0)
                    crpt_tabla = IIf(Not IsDBNull(drt("crpt")), drt("crpt"), 0)
                    ivt_tabla = IIf(Not IsDBNull(drt("ivt")), drt("ivt"), 0)
                    cvt_tabla = IIf(Not IsDBNull(drt("cvt")), drt("cvt"), 0)
                    smvt_tabla = IIf(Not IsDBNull(drt("cvst")), drt("cvst"), 0)
                    sdit = IIf(Not IsDBNull(drt("ivst")), drt("ivst"), 0)
                End If

                ' DPEND, DIAS and DPXP are added back on top of the base days. In the concept-50
                ' case this cancels the earlier subtraction: 12 + 0 + 2 + 1 = 15, which is worked
                ' days plus pending days.
                dias_a_cobrar = mDIAS_A_COBRAR + mCTO("DPEND").Total + mCTO("DIAS").Total + mCTO("DPXP").Total
                Dim dias_aux As Integer

                dias_aux = mCTO("DAUS").Total
                Dim dias_axp_incapacidad As Int32
                dias_axp_incapacidad = mCTO("DINCAP").Total

                ' Only the part of the integrated wage above three times the base wage is charged
                ' at the pct rate. For example, SDI 400, base 100, rate 1.1, 15 days gives (400 -
                ' 300) * 0.011 * 15 = 16.5. An SDI below 300 would go negative and is clipped to
                ' 0.
                capital_constuitivo = (salario_integrado_actual - (SalarioMinimoDf * 3)) * (pct_tabla / 100) * (dias_a_cobrar + dias_aux)
                If capital_constuitivo < 0 Then
                    capital_constuitivo = 0
                End If

                ' These two parts charge the full integrated wage at their table rates over the
                ' same days, with no cap.
                aguinaldo = salario_integrado_actual * (pdt_tabla / 100) * (dias_a_cobrar + dias_aux)
                prima_vacacional = salario_integrado_actual * (crpt_tabla / 100) * (dias_a_cobrar + dias_aux)
                ' The wage base is capped at sdit times the base wage. With sdit 25 and base 100
                ' the cap is 2500, so an SDI of 3000 is charged as 2500, while an SDI of 2000 is
                ' charged as is. These parts use dias_a_cobrar without the DAUS days.
                If mTRAB.SueldoIntegrado >= sdit * SalarioMinimoDf Then
                    sobre_sueldo = SalarioMinimoDf * sdit * (ivt_tabla / 100) * dias_a_cobrar
                Else
                    sobre_sueldo = mTRAB.SueldoIntegrado * (ivt_tabla / 100) * dias_a_cobrar
                End If

                ' Same cap rule, but using the smvt_tabla multiplier and the cvt rate.
                If mTRAB.SueldoIntegrado >= smvt_tabla * SalarioMinimoDf Then
                    sobre_sueldo_vacacion = SalarioMinimoDf * smvt_tabla * (cvt_tabla / 100) * dias_a_cobrar
                Else
                    sobre_sueldo_vacacion = mTRAB.SueldoIntegrado * (cvt_tabla / 100) * dias_a_cobrar
                End If

                If capital_constuitivo < 0 Then
                    capital_constuitivo = 0
                End If
                ' The deduction is the sum of the five parts, and the companion concept "52A" is
                ' zeroed in this calculated branch.
                mCTO("52").Total = capital_constuitivo + aguinaldo + prima_vacacional + sobre_sueldo + sobre_sueldo_vacacion
                mCTO("52A").Total = 0
                Exit Function
            End If
        Catch ex As Exception
            ' The error is only shown; the caller continues with whatever totals were already
            ' written.
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Handles the pantry-voucher deduction for concept "53", paired with perception "45".
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A nonzero captured Cap1 sets the deduction and also overwrites perception "45", so
            ' both carry the same amount. A captured zero leaves both totals untouched.
            If mCTO("53").Capturado = True Then
                If mCTO("53").Cap1 <> 0 Then
                    mCTO("53").Total = mCTO("53").Cap1
                    'la retencion de la despensa se baja al percepcion
                    mCTO("45").Total = mCTO("53").Cap1
                End If
                Exit Function
            End If
            ' Without a capture the deduction mirrors perception "45", so "45" must already be
            ' calculated.
            mCTO("53").Total = mCTO("45").Total
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as d_53, applied to the "53A" deduction and the "45A" perception.
    ''' </summary>
    Public Function d_53A_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A nonzero Cap1 is copied to both "53A" and "45A"; a captured zero changes neither.
            If mCTO("53A").Capturado = True Then
                If mCTO("53A").Cap1 <> 0 Then
                    mCTO("53A").Total = mCTO("53A").Cap1
                    'la retencion de la despensa se baja al percepcion
                    mCTO("45A").Total = mCTO("53A").Cap1
                End If
                Exit Function
            End If
            mCTO("53A").Total = mCTO("45A").Total
        Catch ex As Exception
            MessageBox.Show("d_53A_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concepts "54" and "54A" together, from a nonzero captured Cap1 or else from the total
    ''' of concept "42".
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' A captured zero exits without touching either total.
            If mCTO("54").Capturado = True Then
                If mCTO("54").Cap1 <> 0 Then
                    mCTO("54").Total = mCTO("54").Cap1
                    mCTO("54A").Total = mCTO("54").Cap1
                End If
                Exit Function
            End If
            ' "42" must be computed before this method runs, or both totals copy a stale value.
            mCTO("54").Total = mCTO("42").Total
            mCTO("54A").Total = mCTO("42").Total
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "55" as Cap1 when captured, even if Cap1 is zero; otherwise it delegates
    ''' the calculation.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            If mCTO("55").Capturado = True Then
                mCTO("55").Total = mCTO("55").Cap1
                Exit Function
            End If
            ' The worker's basic kardex data is loaded before the shared calculation runs.
            mTRAB.LoadKardexBasico()
            ' The calculation receives the totals of PERC, 51, 51A, 52 and NOGR, so those concepts
            ' must already be computed. The six arguments in between are passed as 0.
            mCTO("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRAB.ClaveCompania,
                                                                        mTRAB.Clave, mPER.TipoNomina,
                                                                        mPER.Clave,
                                                                        mCTO("PERC").Total,
                                                                        mCTO("51").Total,
                                                                        mCTO("51A").Total,
                                                                        mCTO("52").Total,
                                                                        0,
                                                                        0,
                                                                        0,
                                                                        0,
                                                                        0,
                                                                        0,
                                                                        mCTO("NOGR").Total)

        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the housing-credit deduction "56" from the worker's credit type and value. Every
    ''' formula charges over dias_a_cobrar + DPEND + DIAS + DPXP days, which is worked days plus
    ''' pending days, because DIAS and DPXP are subtracted first and then added back. A captured
    ''' Cap1 overrides everything, Tipo_mov_infonavit = 1 forces 0, and credit types other than 1 to
    ''' 4 leave the Total unchanged.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Seleccionamos la tabla de gdtINCAPACIDADES y gdtFALTAS para verificar que 
        'tipo de movimiento esta regsitrado
        Dim valor_credito As Double = 0

        Try
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO

            Dim dias_credito As Integer = mPER.Dias

            Dim dias_a_cobrar As Double
            ' This is the number of days in the calendar month where the period starts; a period
            ' that starts in a 30-day month gives 30. It is the divisor for fixed-amount credits.
            Dim dias_periodo As Double = DateTime.DaysInMonth(mPER.FechaInicial.Year, mPER.FechaInicial.Month)

            dias_a_cobrar = mTRAB.DiasTrabajados - (mCTO("DIAS").Total + mCTO("DPXP").Total)
            If mCTO("56").Capturado = True Then
                mCTO("56").Total = mCTO("56").Cap1
            Else
                ' Any Tipo_mov_infonavit value other than 1 goes on to calculate; a value of 1
                ' goes to the else branch and sets the total to 0.
                If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                    Dim filtro As String
                    Dim drs() As DataRow
                    Dim diasfaltas As Integer
                    Dim diasinc As Integer
                    Dim dias_u_movimiento As Boolean

                    ' Counts the worker's absence rows of types F, S, P or X whose date falls
                    ' within the period's cut-off range. Dates are compared as dd/MM/yyyy text.
                    filtro = "(cve146='" & mTRAB.Clave & "') and " &
                             "(fha194>='" & Format(mPER.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPER.FechaCorteFinal, "dd/MM/yyyy") & "') and " &
                             "(tipo='F' or tipo='S' or tipo='P' or tipo='X')"

                    drs = gdtFALTAS.Select(filtro)
                    diasfaltas = drs.Length

                    filtro = "(CLAVE_TRABAJADOR = '" & mTRAB.Clave & "') and " &
                             "(fecha>='" & Format(mPER.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPER.FechaCorteFinal, "dd/MM/yyyy") & "')"

                    ' Each matching incapacity row in the same cut-off range counts as one day.
                    drs = gdtINCAPACIDADES.Select(filtro)
                    diasinc = drs.Length

                    ' True when the last movement is "A" or "R" and its date lies within the
                    ' period.
                    dias_u_movimiento = (mTRAB.UltimoMovimiento = "A" Or mTRAB.UltimoMovimiento = "R") And (mTRAB.FechaUltimoMov >= mPER.FechaInicial And mTRAB.FechaUltimoMov <= mPER.FechaFinal)

                    Dim ValorVSM As Double
                    Dim RANGO As Double

                    ' Types 1 and 4 are percentage credits. Older grants, up to the cut-off date
                    ' in the code, look up their percentage by wage range, and later grants use
                    ' ValorCredito as the percentage directly.
                    If mTRAB.TipoCredito = 1 Or mTRAB.TipoCredito = 4 Then

                        If mTRAB.FechaOtorgamiento <= CDate("30/1/1998") Then
                            ValorVSM = IIf(mCTO("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' RANGO is the integrated wage expressed in base-wage units; for
                            ' example, SDI 400 over base 100 gives 4.
                            RANGO = mTRAB.SueldoIntegrado / ValorVSM

                            Dim drss() As DataRow
                            ' The row matches when Rango_inferior < RANGO <= Rango_superior. With
                            ' no matching row, valor_credito stays 0 and the total becomes 0.
                            drss = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & RANGO & " AND Rango_superior >= " & RANGO)
                            If drss.Length > 0 Then
                                ' A credit value of 20, 25 or 30 picks the table column of that
                                ' name; any other value is used as the percentage itself.
                                If mTRAB.ValorCredito = 20 Then
                                    valor_credito = drss(0).Item("20%")
                                ElseIf mTRAB.ValorCredito = 25 Then
                                    valor_credito = drss(0).Item("25%")
                                ElseIf mTRAB.ValorCredito = 30 Then
                                    valor_credito = drss(0).Item("30%")
                                Else
                                    valor_credito = mTRAB.ValorCredito
                                End If
                            End If
                            ' For example, a table value of 18, SDI 400 and 15 days gives 18 * 400
                            ' * 15 / 100 = 1080.
                            mCTO("56").Total = valor_credito * (mTRAB.SueldoIntegrado * (dias_a_cobrar + mCTO("DPEND").Total + mCTO("DIAS").Total + mCTO("DPXP").Total)) / 100
                        Else
                            mCTO("56").Total = mTRAB.ValorCredito * (mTRAB.SueldoIntegrado * (dias_a_cobrar + mCTO("DPEND").Total + mCTO("DIAS").Total + mCTO("DPXP").Total)) / 100
                        End If
                    ElseIf mTRAB.TipoCredito = 2 Then
                        ' Type 2 is a fixed monthly amount prorated by calendar days. For example,
                        ' 3000 over a 30-day month for 15 days gives 1500.
                        mCTO("56").Total = (mTRAB.ValorCredito / dias_periodo) * (dias_a_cobrar + mCTO("DPEND").Total + mCTO("DIAS").Total + mCTO("DPXP").Total)
                    ElseIf mTRAB.TipoCredito = 3 Then
                        Dim factor_de_sub As Double
                        ' Type 3 charges ValorCredito times a factor, doubled, spread over the
                        ' bimester's days and charged for the days worked. A positive
                        ' FactorSubcidio is the factor; otherwise the base wage is used.
                        If gPARAMS02.FactorSubcidio > 0 Then
                            factor_de_sub = gPARAMS02.FactorSubcidio
                            mCTO("56").Total = factor_de_sub * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (dias_a_cobrar + mCTO("DPEND").Total + mCTO("DIAS").Total + mCTO("DPXP").Total)
                        Else
                            ValorVSM = IIf(mCTO("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim dias_bimestre As Integer = DiasBimestre_(mPER.FechaInicial)
                            ' For example, base 100, ValorCredito 15, Dias_Bim 61 and 15 days
                            ' gives 100 * 15 * 2 / 61 * 15 ≈ 737.70.
                            mCTO("56").Total = (ValorVSM * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim) * (dias_a_cobrar + mCTO("DPEND").Total + mCTO("DIAS").Total + mCTO("DPXP").Total)
                        End If
                    End If
                Else
                    mCTO("56").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the "56A" adjustment only from captured values, checking Cap1, Cap2 and Cap3 in that
    ''' order and ignoring the Capturado flag.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCTO("56A").Cap1 <> 0 Then
                mCTO("56A").Total = mCTO("56A").Cap1
                Exit Function
            Else
                If mCTO("56A").Cap2 <> 0 Then
                    mCTO("56A").Total = mCTO("56A").Cap2
                    Exit Function
                Else
                    ' When all three are zero, the Total keeps its previous value.
                    If mCTO("56A").Cap3 <> 0 Then
                        mCTO("56A").Total = mCTO("56A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the insurance concept "56B" only when "56" is nonzero, so d_56 must run first.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCTO("56").Total <> 0 Then


                ' A captured value uses the first nonzero of Cap1, Cap2, Cap3. When all are zero,
                ' the final fallback assigns Cap1, which is 0.
                If mCTO("56B").Capturado = True Then
                    If mCTO("56B").Cap1 <> 0 Then
                        mCTO("56B").Total = mCTO("56B").Cap1
                    Else
                        If mCTO("56B").Cap2 <> 0 Then
                            mCTO("56B").Total = mCTO("56B").Cap2
                        Else
                            If mCTO("56B").Cap3 <> 0 Then
                                mCTO("56B").Total = mCTO("56B").Cap3
                            Else
                                mCTO("56B").Total = mCTO("56B").Cap1
                            End If
                        End If
                    End If
                Else
                    ' Without a capture the fixed premium from the parameters is charged only in
                    ' the period that starts a bimester; every other period gets 0.
                    If mPER.IsBimestreInicio And mCTO("56").Total <> 0 Then
                        mCTO("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                    Else
                        mCTO("56B").Total = 0
                    End If
                End If
            Else
                mCTO("56B").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Cap1 is used whenever the concept is captured, even if Cap1 is zero, or whenever Cap1 is
    ''' nonzero. Only then are Cap2 and Cap3 tried in order, and if all are zero the Total is
    ''' unchanged.
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCTO("57").Cap1 <> 0 Or mCTO("57").Capturado = True Then
                mCTO("57").Total = mCTO("57").Cap1
            Else
                If mCTO("57").Cap2 <> 0 Then
                    mCTO("57").Total = mCTO("57").Cap2
                Else
                    If mCTO("57").Cap3 <> 0 Then
                        mCTO("57").Total = mCTO("57").Cap3
                    End If
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the union-dues concept "58" from a captured Cap1, with a captured zero giving 0.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If mCTO("58").Capturado = True Then
                If mCTO("58").Cap1 <> 0 Then
                    mCTO("58").Total = mCTO("58").Cap1
                Else
                    mCTO("58").Total = 0
                    Exit Function
                End If
                Exit Function
            End If

            ' Uncaptured workers of type SA or SB (compared after trimming) get the fixed amount
            ' from the parameters; other types keep their Total unchanged.
            If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                mCTO("58").Total = gPARAMS02.CuotaSindicalMonto
            End If


        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the union-enrollment concept "58A", from a captured Cap1 or else from a fixed parameter
    ''' amount for qualifying workers.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCTO("58A").Capturado = True Then
                If mCTO("58A").Cap1 <> 0 Then
                    mCTO("58A").Total = mCTO("58A").Cap1
                Else
                    mCTO("58A").Total = 0
                    Exit Function
                End If
                Exit Function
            End If
            ' Qualifies a new hire: last movement "A" (any case) and type SA or SB, with either
            ' the movement dated inside the period or pending days greater than 0. AndAlso keeps
            ' ToUpper from running on a Nothing value. Inside the last parentheses And binds
            ' tighter than Or, so the two date tests form one condition.
            If mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or mCTO("DPEND").Total > 0) Then
                mCTO("58A").Total = gPARAMS02.InscripcionSindical
            End If

        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the extra union-dues concept "58B" from a captured Cap1, with a captured zero giving 0.
    ''' </summary>
    Public Function d_58B_CUOTA_SIND_EXT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCTO("58B").Capturado = True Then
                If mCTO("58B").Cap1 <> 0 Then
                    mCTO("58B").Total = mCTO("58B").Cap1
                Else
                    mCTO("58B").Total = 0
                    Exit Function
                End If
                Exit Function
            End If
            ' Without a capture, a CategoriaFactor starting with "S" gets the fixed amount; any
            ' other category keeps its Total unchanged.
            If Mid(mTRABAJADOR.CategoriaFactor, 1, 1) = "S" Then
                mCTO("58B").Total = 2.5
            End If
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_SIND_EXT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets the meals deduction "59" from a captured Cap1, or else from the base wage for
    ''' better-paid workers when the cafeteria discount is enabled.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
            Dim PLATEROS As Integer
            Dim ValorVSM As Double
            Dim RANGO As Double = 0

            ValorVSM = IIf(mCTO("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The threshold is 2.4 times the base wage; for example, a base of 100 gives 240.
            RANGO = ValorVSM * 2 * 1.2

            If mCTO("59").Capturado = True Then
                If mCTO("59").Cap1 <> 0 Then
                    mCTO("59").Total = mCTO("59").Cap1
                Else
                    mCTO("59").Total = 0
                    Exit Function
                End If
            Else
                ' Only daily wages strictly above the threshold are charged, and only when the
                ' DescuentoComedor parameter is on; otherwise the Total is unchanged.
                If mTRAB.SueldoDiario > RANGO Then
                    If gPARAMS02.DescuentoComedor Then
                        ' The charge is 20% of the base wage for each of the DVIG + DPEND days.
                        ' For example, 100 * 0.2 * 15 = 300. PLATEROS is an Integer, so fractional
                        ' day totals are rounded.
                        PLATEROS = mCTO("DVIG").Total + mCTO("DPEND").Total
                        mCTO("59").Total = ValorVSM * 0.2 * PLATEROS
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets "60A" from the first nonzero of Cap1, Cap2, Cap3, regardless of Capturado; when all are
    ''' zero the Total is unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCTO("60A").Cap1 <> 0 Then
                mCTO("60A").Total = mCTO("60A").Cap1
                Exit Function
            Else
                If mCTO("60A").Cap2 <> 0 Then
                    mCTO("60A").Total = mCTO("60A").Cap2
                    Exit Function
                Else
                    If mCTO("60A").Cap3 <> 0 Then
                        mCTO("60A").Total = mCTO("60A").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule for "60B"; no calculated fallback exists.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCTO("60B").Cap1 <> 0 Then
                mCTO("60B").Total = mCTO("60B").Cap1
                Exit Function
            Else
                If mCTO("60B").Cap2 <> 0 Then
                    mCTO("60B").Total = mCTO("60B").Cap2
                    Exit Function
                Else
                    If mCTO("60B").Cap3 <> 0 Then
                        mCTO("60B").Total = mCTO("60B").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same first-nonzero capture rule for "61"; when Cap1, Cap2 and Cap3 are all zero the Total
    ''' keeps its prior value.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mCTO As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If mCTO("61").Cap1 <> 0 Then
                mCTO("61").Total = mCTO("61").Cap1
                Exit Function
            Else
                If mCTO("61").Cap2 <> 0 Then
                    mCTO("61").Total = mCTO("61").Cap2
                    Exit Function
                Else
                    If mCTO("61").Cap3 <> 0 Then
                        mCTO("61").Total = mCTO("61").Cap3
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function


End Class
