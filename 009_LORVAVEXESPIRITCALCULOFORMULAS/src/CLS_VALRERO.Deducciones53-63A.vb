' Computes the totals of payroll deduction concepts 53 through 63A for one worker and one period.
' Each method reads and writes entries of the shared concept collection mCONCEPTOS by key. Most
' methods let a captured value (Capturado with Cap1, or the first non-zero of Cap1 to Cap3)
' override any computed amount. Several methods read totals that other concepts produce (45, 42,
' PERC, 51, DVIG, DVAC and others), so those must be computed first. Lookup data comes from the
' global tables gdtFALTAS, gdtINCAPACIDADES, gdtDESCUENTOsINFONAVIT and gdtDATOsEXTRAS and from
' the parameters in gPARAMS02. Each method catches its own exceptions and shows a message box, so
' a failing concept keeps whatever Total it had and the run continues.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_VALRERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 53 either takes the captured amount and also writes it into concept 45, or mirrors
    ''' the total of 45. In the non-captured case, 45 must already be computed before this runs.
    ''' </summary>
    Function d_53_VALES_DESPENSA_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 53  VALES DE DESPENSA  
        Try
            With mCONCEPTOS

                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                    ' Overwriting 45 keeps both concepts equal in the captured case; for example,
                    ' Cap1 = 500 makes both totals 500.
                    .Item("45").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If

            End With
        Catch ex As Exception
            ' The exception is swallowed after the message and nothing is returned, so the caller
            ' gets no signal that the concept failed.
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53A takes the captured amount if there is one; otherwise it keeps the Total already
    ''' set. In either case the total is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Function d_53A_CUOTA_SIND_EXTRAORD(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'concepto 53A    CUOTA SINDICAL EXTRAORDINARIA
        Try
            With mCONCEPTOS
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                End If
                ' PGR1 is accumulated with += rather than assigned, so it must be reset before the
                ' calculation pass, and this method must run only once per pass or its amount is
                ' counted twice.
                .Item("PGR1").Total += .Item("53A").Total
                .Item("53A").Exento = 0
                ' With Exento fixed at 0, Gravado always equals Total; for example, a Total of 120
                ' gives a Gravado of 120.
                .Item("53A").Gravado = .Item("53A").Total - .Item("53A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as 53A for concept 53B: captured override, addition to PGR1, and
    ''' the whole amount counted as Gravado.
    ''' </summary>
    Function d_53B_C_SINDICAL_ORDINARIA(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'concepto 53B     CUOTA SIND ORDINARIA
        Try
            With mCONCEPTOS
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                End If
                .Item("PGR1").Total += .Item("53B").Total
                .Item("53B").Exento = 0
                .Item("53B").Gravado = .Item("53B").Total - .Item("53B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_C_SINDICAL_ORDINARIA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured value sets 53C. When nothing is captured, Total is left as it was, and no
    ''' PGR1 accumulation or exempt/taxable split happens here.
    ''' </summary>
    Function d_53C_CUOTASINDPRODEFUNCION(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 53C    CUOTA SINDICAL PROD FUNCION
        Try
            With mCONCEPTOS
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_CUOTASINDPRODEFUNCION : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When concept 54 is captured with a non-zero Cap1, both 54 and 54A take Cap1. A captured Cap1
    ''' of 0 leaves both totals untouched rather than zeroing them. When nothing is captured, both
    ''' copy the total of concept 42, which must be computed beforehand.
    ''' </summary>
    Function d_54_FONDO_AHORRO_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'concepto 54  FONDO DE AHORRO          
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
    ''' Concept 55 uses the captured amount. Otherwise it loads the worker's basic kardex and asks
    ''' CLS_CONCEPTO.CalculaPensionAlimenticia for the amount. It passes the company and worker
    ''' keys, the period's payroll type and key, and the totals of PERC, 51, 51A, 52 and NOGR.
    ''' </summary>
    Function d_55_PENSION_ALIMENTICIA_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 55    PENSION ALIMENTICIA
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Inside this innermost With, .TipoNomina and .Clave resolve to mPERIODO,
                    ' whereas the worker's key is written out in full as mTRABAJADOR.Clave.
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            ' The kardex is loaded only on the non-captured branch, just before
                            ' the calculation call that uses the worker's data.
                            mTRABAJADOR.LoadKardexBasico()
                            ' The six zero arguments are passed as fixed values. PERC, 51, 51A, 52
                            ' and NOGR must already hold this period's totals for the result to
                            ' reflect them.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, .Clave, mCONCEPTOS.Item("PERC").Total, mCONCEPTOS.Item("51").Total, mCONCEPTOS.Item("51A").Total, mCONCEPTOS.Item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.Item("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 55A follows the 53A pattern: captured override, accumulation into PGR1, and Gravado
    ''' equal to Total.
    ''' </summary>
    Function d_55A_PENSION_ALIMENTICIA2(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'concepto 55A    PENSION ALIMENTICIA
        Try
            With mCONCEPTOS
                If .Item("55A").Capturado Then
                    .Item("55A").Total = .Item("55A").Cap1
                End If
                .Item("PGR1").Total += .Item("55A").Total
                .Item("55A").Exento = 0
                .Item("55A").Gravado = .Item("55A").Total - .Item("55A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("d_55A_PENSION_ALIMENTICIA2 : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For concept 56, a captured amount wins, taking the first non-zero of Cap1, Cap2 and Cap3; if
    ''' all three are zero, the total is 0. Otherwise, a worker with Tipo_mov_infonavit = 1 gets 0.
    ''' For TipoCredito 1 to 4, the amount comes from a day count and the credit type: a percentage
    ''' of the integrated salary for types 1 and 4, or a monthly value scaled to the period for
    ''' types 2 and 3. Any other TipoCredito leaves Total unchanged.
    ''' </summary>
    Function d_56_CreditoInfonavit(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            'concepto 56  CREDITO_INFONAVIT

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim vDiasCalculo As Double
            Dim vDiasBimestre As Double
            Dim vDiasMes As Double
            Dim mvarUMApesos As Double
            Dim mvarSueld_Veces_Minimo As Double
            Dim vPorcentajeDeuda As Double = 0
            Dim vDVAC As Double
            'ajuste salarios minimos 01-02-2023
            Dim vSalInfo As Double
            Dim vPorSubsidio As Double
            Dim vDiasLaborados As Double


            With mCONCEPTOS

                With mPERIODO
                    ' vDiasMes is the length of the month in which the period starts; for example,
                    ' 31 when the period starts in a 31-day month.
                    vDiasMes = Date.DaysInMonth(.FechaInicial.Year, .FechaInicial.Month)
                    ' vDiasBimestre is the period's own day count; the non-proportional branch
                    ' uses it to cap the summed days.
                    vDiasBimestre = .Dias

                End With

                mCONCEPTO = .Item("56")

                With mCONCEPTO


                    If .Capturado Then
                        If mCONCEPTO.Cap1 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap1
                        ElseIf mCONCEPTO.Cap2 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap2
                        ElseIf mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If

                    Else 'concepto no capturado
                        If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            mCONCEPTO.Total = 0
                            ' Exit Function leaves the nested With blocks directly, so Total stays
                            ' 0 and no further computation runs for this movement type.
                            Exit Function
                        End If


                        'LOGICA INFONAVIT ANTERIOR
                        'calculo de amortizaciones para credito tipo F:cuota fija a veces salario minimo
                        If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                            'Checar las faltas y dias laborados
                            If mTRABAJADOR.InfonavitProporcional = True Then
                                ' In the proportional case, the day count is the worker's
                                ' DiasCalculoInfonavit plus the total of DFXV. This branch has no
                                ' cap at the period's days, unlike the other branch.
                                vDiasLaborados = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS("DFXV").Total
                                vDiasCalculo = vDiasLaborados
                                'checar faltas

                                Dim mycriterio As String
                                Dim vInciden As Integer
                                Dim advrwFaltas() As DataRow
                                ' The filter counts absences of types F, O, P, R and S from the
                                ' credit start date through the period end. The worker key is
                                ' trimmed, and the dates are formatted dd/MM/yyyy inside the
                                ' DataTable.Select expression.
                                mycriterio = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                advrwFaltas = gdtFALTAS.Select(mycriterio)
                                vInciden = advrwFaltas.Length
                                'checar incapacidades
                                mycriterio = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(mTRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                ' Incapacities of types I, M and T over the same date range are
                                ' added to the same count.
                                advrwFaltas = gdtINCAPACIDADES.Select(mycriterio)
                                vInciden += advrwFaltas.Length

                                ' A negative day count is clamped to 0, so the amount computed
                                ' from it is zero rather than negative.
                                If vDiasCalculo <= 0 Then vDiasCalculo = 0
                            Else
                                ' The non-proportional days sum the totals of DVIG, DVAC, DIASC,
                                ' DPEND, SEPD, DFXV and DIASZ, then cap at the period's days; for
                                ' example, 62 summed days in a 61-day period become 61.
                                vDiasCalculo = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DFXV").Total + mCONCEPTOS("DIASZ").Total
                                vDiasCalculo = IIf(vDiasCalculo > vDiasBimestre, vDiasBimestre, vDiasCalculo)
                            End If
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then 'Porcentaje
                                ' Credits granted on or before the cutoff look up their percentage
                                ' in a salary-range table. Later credits use ValorCredito directly
                                ' as the percentage.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    mvarUMApesos = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' The integrated salary is expressed as a multiple of either
                                    ' the daily UMA or the minimum wage, chosen by the concept's
                                    ' AplicaUma flag; for example, a salary of 500 over a base of
                                    ' 100 gives 5.
                                    mvarSueld_Veces_Minimo = mTRABAJADOR.SueldoIntegrado / mvarUMApesos

                                    ' buscar % de descuento de infonavit
                                    Dim advrECD() As DataRow
                                    ' Selects the row with Rango_inferior strictly below the
                                    ' multiple and Rango_superior at or above it, so a multiple
                                    ' that equals a boundary falls into the lower row.
                                    advrECD = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & mvarSueld_Veces_Minimo & " AND Rango_superior >= " & mvarSueld_Veces_Minimo)
                                    If advrECD.Length > 0 Then

                                        ' A ValorCredito of 20, 25 or 30 picks the matching
                                        ' column; any other value is used as the percentage
                                        ' itself. If no row matched, vPorcentajeDeuda stays 0 and
                                        ' so does the amount.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            vPorcentajeDeuda = advrECD(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            vPorcentajeDeuda = advrECD(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            vPorcentajeDeuda = advrECD(0)("30%")
                                        Else
                                            vPorcentajeDeuda = mTRABAJADOR.ValorCredito
                                        End If
                                    End If
                                Else
                                    vPorcentajeDeuda = mTRABAJADOR.ValorCredito
                                End If

                                ' Worked example: 25 percent, an integrated salary of 400 and 60
                                ' days give 25 × 400 × 60 / 100 = 6000.
                                mCONCEPTO.Total = ((vPorcentajeDeuda * (mTRABAJADOR.SueldoIntegrado * vDiasCalculo) / 100))

                                Dim vBaseCalculo As Double
                                Dim vProcentajeCalculo As Double
                                vBaseCalculo = mTRABAJADOR.SueldoIntegrado
                                vProcentajeCalculo = vPorcentajeDeuda / 100


                            ElseIf mTRABAJADOR.TipoCredito = 2 Then 'VSM ejemplo 3.4           
                                'obtiene un porcentaje del salario minimo
                                vSalInfo = mTRABAJADOR.ValorCredito
                                'el primer bimestre es proporcional
                                If (mTRABAJADOR.FechaIniciaCredito >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaIniciaCredito <= mPERIODO.FechaFinal) Then
                                    ' When the credit starts inside this period, the days run from
                                    ' the start date to the period end. DateDiff counts day
                                    ' boundaries, so a start 10 days before the end gives 10.
                                    vDVAC = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIniciaCredito, mPERIODO.FechaFinal)
                                    vDiasCalculo = vDVAC
                                End If
                                ' ValorCredito is treated as a monthly amount: it is doubled,
                                ' spread over Dias_Bim and multiplied by the days. For example,
                                ' 1000 × 2 / 61 × 61 = 2000, and half of those days gives 1000.
                                mCONCEPTO.Total = vSalInfo * 2 / mPERIODO.Dias_Bim * vDiasCalculo

                                Dim v3 As Double
                                v3 = (mTRABAJADOR.ValorCredito / 30)

                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' A positive FactorSubcidio replaces the daily UMA or minimum wage
                                ' as the multiplier of ValorCredito. When it is 0 or less, the
                                ' AplicaUma flag chooses between those two.
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    vPorSubsidio = gPARAMS02.FactorSubcidio
                                    ' Example: a factor of 100, ValorCredito 3, Dias_Bim 60 and 30
                                    ' days give 100 × 3 × 2 / 60 × 30 = 300.
                                    mCONCEPTO.Total = (vPorSubsidio * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim * vDiasCalculo
                                    Dim v3 As Double
                                    v3 = (vPorSubsidio * mTRABAJADOR.ValorCredito) / 30
                                Else

                                    'ajuste salarios minimos 01-02-2023
                                    vSalInfo = IIf(mCONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                                    ' Same formula as the subsidy branch, with the daily UMA or
                                    ' the minimum wage as the multiplier of ValorCredito.
                                    mCONCEPTO.Total = (vSalInfo * mTRABAJADOR.ValorCredito) * 2 / mPERIODO.Dias_Bim * vDiasCalculo
                                    Dim v3 As Double
                                    v3 = (vSalInfo * mTRABAJADOR.ValorCredito) / 30
                                End If
                            End If
                            If mPERIODO.IsBimestreFin Then

                            End If
                        End If 'infonavit  
                    End If 'if capturado
                End With
            End With

        Catch er As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & er.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 56A ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3. When all
    ''' three are zero, Total keeps whatever value it already had.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 56A  CREDITO_INFONAVIT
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
        Catch er As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56C works the same way as 56A: the first non-zero capture wins, and if all are zero
    ''' the existing Total is kept.
    ''' </summary>
    Function d_56C_ComplementoInfonavit(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'concepto 56C  Complemento Infonavit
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
        Catch er As Exception
            ' The message text names p_56C_ComplementoInfonavit rather than this method's own
            ' name, so search for that text when tracing the error.
            MessageBox.Show("p_56C_ComplementoInfonavit : " & er.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 57A takes the captured amount if there is one and is treated as fully exempt: Exento
    ''' equals Total and Gravado is 0, the reverse of the 53A split.
    ''' </summary>
    Function d_57A_FONACOT2(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
ByVal mSALDOS As CLS_SALDOS_COLLECTION,
ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            'concepto 57A  FONACOT

            With mCONCEPTOS
                If .Item("57A").Capturado Then
                    .Item("57A").Total = .Item("57A").Cap1
                End If
                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0
            End With
        Catch er As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58 is reset to 0 first, so a non-captured worker who fails the category test ends
    ''' with 0. A captured entry uses Cap1, and a Cap1 of 0 stays 0. Otherwise, a qualifying worker
    ''' gets either a per-worker rate applied to a base of wage concepts or a fixed amount from the
    ''' parameters.
    ''' </summary>
    Function d_58_CUOTA_SINDICAL_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) 'los de percepcion

        'concepto 58    CUOTA SINDICAL
        Try
            With mCONCEPTOS
                With mPERIODO
                    mCONCEPTOS.Item("58").Total = 0
                    If mCONCEPTOS.Item("58").Capturado Then
                        If mCONCEPTOS.Item("58").Cap1 <> 0 Then
                            mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                        Else
                            mCONCEPTOS.Item("58").Total = 0
                        End If
                    ElseIf Mid(.Categoria, 1, 1) = "S" AndAlso mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso (mCONCEPTOS.Item("46A").Total + mCONCEPTOS.Item("46B").Total + mCONCEPTOS.Item("46C").Total + mCONCEPTOS.Item("46D").Total = 0) Then
                        If mTRABAJADOR.CuotaSindPuesto <> 0 Then ' Factor sindical sobre puesto de cada trabajador 
                            ' The base sums concepts 01, 02 and 20 plus 02A through 02K; for
                            ' example, a base of 5000 with a CuotaSindPuesto of 0.01 gives 50.
                            Dim BASE_CALCULO As Double = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total + mCONCEPTOS.Item("20").Total
                            BASE_CALCULO += mCONCEPTOS.Item("02A").Total + mCONCEPTOS.Item("02B").Total + mCONCEPTOS.Item("02C").Total
                            BASE_CALCULO += mCONCEPTOS.Item("02D").Total + mCONCEPTOS.Item("02E").Total + mCONCEPTOS.Item("02F").Total
                            BASE_CALCULO += mCONCEPTOS.Item("02G").Total + mCONCEPTOS.Item("02H").Total + mCONCEPTOS.Item("02I").Total
                            BASE_CALCULO += mCONCEPTOS.Item("02J").Total + mCONCEPTOS.Item("02K").Total
                            mCONCEPTOS.Item("58").Total = BASE_CALCULO * mTRABAJADOR.CuotaSindPuesto
                        Else
                            ' A CuotaSindPuesto of 0 falls back to the fixed CuotaSindicalMonto
                            ' parameter for every qualifying worker.
                            mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto   ' Se toma monto fijo 
                        End If
                    End If
                End With
            End With
        Catch er As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58A uses the captured Cap1, where 0 gives 0. Otherwise it charges the
    ''' InscripcionSindical parameter to a worker whose CategoriaFactor is S and whose annual
    ''' accumulated PERC in mANUALES is 0. Any other worker keeps their existing Total.
    ''' </summary>
    Function d_58A_CUOTA_INSCRIP_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)


        'concepto 58A    CUOTA DE INSCRIPCION
        Try
            With mCONCEPTOS

                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES("PERC").AcumuladoAnual = 0 Then
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch er As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58B is reset to 0 and then set only from a captured Cap1, so an uncaptured 58B ends
    ''' at 0.
    ''' </summary>
    Function d_58B_CUOTA_EXTRAORDINARIA_(
    ByVal mTRABAJADOR As CLS_TRABAJADORc,
    ByVal mPERIODO As CLS_PERIODO,
    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try   'concepto 58B    CUOTA EXTRAORDINARIA  
            With mCONCEPTOS
                .Item("58B").Total = 0
                If .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                End If
            End With
        Catch er As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 58C is reset, then takes Cap1 if captured. Otherwise, for a worker whose
    ''' CategoriaFactor is S in a period where IsMesFin is true, it is 2 percent of the daily salary
    ''' times the DVIG plus DVAC days.
    ''' </summary>
    Function d_58C_CUOTA_POR_PORCENTAJE_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try   'concepto 58C   CUOTA_POR_PORCENTAJE
            With mCONCEPTOS
                With mPERIODO
                    With mTRABAJADOR
                        With mANUALES
                            mCONCEPTOS.Item("58C").Total = 0
                            If mCONCEPTOS("58C").Capturado Then
                                mCONCEPTOS.Item("58C").Total = mCONCEPTOS.Item("58C").Cap1
                            ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" AndAlso mPERIODO.IsMesFin Then
                                'Total de dias vig + dias vac por el sueldo diario y por la tarifa vigente
                                Dim Ssting_dias As Double = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total
                                ' Inside With mANUALES, .Item resolves to the annual collection,
                                ' so this reads the monthly accumulation of DVIG from mANUALES,
                                ' not from mCONCEPTOS.
                                Dim vAcuDiasVac As Double = .Item("DVIG").AcumuladoMensual

                                ' Example: a daily salary of 300 with 30 DVIG days and 0 DVAC days
                                ' gives 300 × 30 × 0.02 = 180.
                                mCONCEPTOS.Item("58C").Total = mTRABAJADOR.SueldoDiario * Ssting_dias * (0.02)
                            End If
                        End With
                    End With
                End With
            End With
        Catch er As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 59 uses the captured Cap1. Otherwise it charges the Alimentos rate per proportional
    ''' day, but only when the DescuentoComedor parameter is on and the worker's uso_comedor value
    ''' does not start with N.
    ''' </summary>
    Function d_59_COMEDOREMPLEADOS_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 59  COMEDOR EMPLEADOS

        Dim vSalInfo As Double

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    ' vSalInfo picks the daily UMA or the minimum wage according to the concept's
                    ' AplicaUma flag.
                    vSalInfo = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim vPara_InfoPadPat As String
                    Dim advw_DatosExtras() As DataRow
                    Dim vDiasProp As Integer
                    Dim vDiasMes As Integer

                    vDiasMes = mPERIODO.Dias
                    mCONCEPTOS.Item("59").Total = 0
                    If mCONCEPTOS("59").Capturado Then
                        mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                    Else
                        'verificar si el trabajador tiene uso de comedor

                        vDiasProp = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("DVAC").Total
                        ' The days are capped at the period's days before DPEND is added, so
                        ' pending days can push the count past the period length; for example, in
                        ' a 15-day period, 16 days become 15, plus 2 pending gives 17.
                        vDiasProp = IIf(vDiasProp > vDiasMes, vDiasMes, vDiasProp)
                        vDiasProp += mCONCEPTOS("DPEND").Total
                        ' A negative day count is clamped to 0 so the charge cannot turn into a
                        ' credit.
                        vDiasProp = IIf(vDiasProp < 0, 0, vDiasProp)

                        ' The day count is stored in Cap2 whether or not the discount below
                        ' applies.
                        mCONCEPTOS("59").Cap2 = vDiasProp
                        vPara_InfoPadPat = ""
                        advw_DatosExtras = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim & "'")
                        ' If there is no matching worker row or the field is DBNull, the flag
                        ' stays empty. An empty flag counts as using the dining room, because only
                        ' a leading N opts out.
                        If advw_DatosExtras.Length > 0 Then vPara_InfoPadPat = IIf(Not IsDBNull(advw_DatosExtras(0)("uso_comedor")), advw_DatosExtras(0)("uso_comedor"), "")

                        ' And evaluates both operands. When DescuentoComedor is off, the Total
                        ' stays at the 0 set above.
                        If gPARAMS02.DescuentoComedor And Mid(vPara_InfoPadPat.Trim.ToUpper, 1, 1) <> "N" Then
                            mCONCEPTOS.Item("59").Total = gPARAMS02.Alimentos * vDiasProp
                        End If

                    End If
                End With
            End With
        Catch er As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 60 uses the captured Cap1. Otherwise, for a worker whose FechaIngreso falls inside
    ''' the period, it charges three daily salaries capped at 350; for example, a daily salary of
    ''' 100 gives 300, and 150 gives 350.
    ''' </summary>
    Function d_60_UNIFORME_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 60  UNIFORME

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        If mCONCEPTOS.Item("60").Capturado Then
                            mCONCEPTOS.Item("60").Total = mCONCEPTOS.Item("60").Cap1
                        ElseIf mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                            mCONCEPTOS.Item("60").Total = IIf((mTRABAJADOR.SueldoDiario * 3) < 350.0, (mTRABAJADOR.SueldoDiario * 3), 350)
                        End If
                    End With
                End With
            End With
        Catch er As Exception
            MessageBox.Show("d_60_UNIFORME_ : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 60A is set only from a captured Cap1; when nothing is captured, the existing Total
    ''' is kept.
    ''' </summary>
    Function d_60A_SEGVIDAMONT_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 60A  SEGURO DE VIDA
        Try
            With mCONCEPTOS
                If .Item("60A").Capturado Then
                    .Item("60A").Total = .Item("60A").Cap1
                End If
            End With
        Catch er As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 61 has no Capturado check and is overwritten on every run: Cap1 is a number of days
    ''' at the daily salary and Cap2 is a flat amount. For example, 2 days at 250 plus 100 gives
    ''' 600.
    ''' </summary>
    Function d_61_ANTICIPO_SUELDO_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 61  ANTICIPO DE SUELDO
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = (mTRABAJADOR.SueldoDiario * .Item("61").Cap1) + (.Item("61").Cap2)
                End With
            End With
        Catch er As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & er.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 63A is set only from a captured Cap1; when nothing is captured, the existing Total
    ''' is kept.
    ''' </summary>
    Function d_63A_PRESTAMO_PERSONAL_(
ByVal mTRABAJADOR As CLS_TRABAJADORc,
ByVal mPERIODO As CLS_PERIODO,
ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'concepto 63A  PRESTAMO PERSONAL
        Try
            With mCONCEPTOS
                If .Item("63A").Capturado Then
                    .Item("63A").Total = .Item("63A").Cap1
                End If
            End With
        Catch er As Exception
            MessageBox.Show("d_63A_PRESTAMO_PERSONAL_ : " & er.Message)
        End Try

    End Function

End Class
