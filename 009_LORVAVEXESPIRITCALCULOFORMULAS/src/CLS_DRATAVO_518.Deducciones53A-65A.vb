' Computes the deduction amounts for one worker in one payroll period by writing Total, and for
' 53A also Exento and Gravado, onto entries of the concept collection, addressed by concept code.
' Most methods share one shape: when a concept is marked Capturado its captured value Cap1 becomes
' Total, and otherwise a computed fallback applies or Total keeps whatever it already held.
' Several fallbacks read totals of other concepts (42, 53, 51, 51B, 51C, 51A, 52, PERC, NOGR, 40,
' 41 and the day counters DNOM, DVAC, DIASC, DPEND, SEPD), so those must already be computed for
' the period before the matching method runs. Shared inputs are the global parameters in gPARAMS02
' and the global tables gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT. An exception
' inside any method is shown in a message box prefixed with the method's label and is not passed
' on to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_DRATAVO_518 : Implements I_FORMULARIO
#Region " Implementación de la Interface I_FORMULARIO "

    ''' <summary>
    ''' Concept 53A: a captured amount is copied from Cap1 to Total, and an uncaptured one keeps its
    ''' previous Total. Exento and Gravado are set to 0 after the branch, so they are zero whether
    ''' or not the amount was captured.
    ''' </summary>
    Public Function d_53A_CUOTA_SIND_EXTRAORD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ''-----------------------------------------------------------------------
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1
                Else
                End If
                ' Runs outside the If, so even a captured value ends with zero Exento and Gravado.
                .Item("53A").Exento = 0
                .Item("53A").Gravado = 0
                ''-----------------------------------------------------------------------
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_CUOTA_SIND_EXTRAORD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 53B: only a captured amount is applied, by copying Cap1 to Total; with no capture
    ''' Total is left as it was, and Exento and Gravado are not touched here.
    ''' </summary>
    Public Function d_53B_CUOTA_SINDICAL_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         )
        Try
            With mCONCEPTOS
                ''-----------------------------------------------------------------------
                If .Item("53B").Capturado Then
                    .Item("53B").Total = .Item("53B").Cap1
                Else
                End If
                ''-----------------------------------------------------------------------
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_53B_CUOTA_SINDICAL_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 53C follows the same capture-only rule: Cap1 becomes Total when Capturado is set,
    ''' otherwise nothing changes.
    ''' </summary>
    Public Function d_53C_SEGURO_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     )
        Try
            With mCONCEPTOS
                ''-----------------------------------------------------------------------
                If .Item("53C").Capturado Then
                    .Item("53C").Total = .Item("53C").Cap1
                Else
                End If
                ''-----------------------------------------------------------------------
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_53C_SEGURO_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 53D takes Cap1 when captured; otherwise it is derived from the current Total of
    ''' concept 53, so 53 must be calculated before this method for the fallback to be meaningful.
    ''' </summary>
    Public Function d_53D_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     )
        Try
            With mCONCEPTOS
                If .Item("53D").Capturado Then
                    .Item("53D").Total = .Item("53D").Cap1
                Else
                    ' Fallback is one thousandth of concept 53, e.g. a 53 total of 12,000 gives
                    ' 12.
                    .Item("53D").Total = .Item("53").Total * 0.001
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53D_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 54 and its companion 54A always receive the same amount: the captured Cap1 or,
    ''' without capture, the Total of concept 42. The inner With mPERIODO makes .TipoNomina refer to
    ''' the period, not to the concept collection.
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    If mCONCEPTOS.Item("54").Capturado Then
                        ' Comparing with Nothing checks against the type's default value, so a
                        ' captured Cap1 equal to that default (zero for a number) leaves both 54
                        ' and 54A unchanged instead of zeroing them.
                        If mCONCEPTOS.Item("54").Cap1 <> Nothing Then
                            mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("54").Cap1
                            mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("54").Cap1
                        End If
                    Else
                        ' Concept 42 must already be computed; its Total is copied into both 54
                        ' and 54A.
                        mCONCEPTOS.Item("54").Total = mCONCEPTOS.Item("42").Total
                        mCONCEPTOS.Item("54A").Total = mCONCEPTOS.Item("42").Total
                        ' The override comes after the copy, so for payroll type 6 both concepts
                        ' end at 0 no matter what 42 holds.
                        If .TipoNomina = 6 Then 'Nomina extraordinaria
                            mCONCEPTOS.Item("54").Total = 0
                            mCONCEPTOS.Item("54A").Total = 0
                        End If
                    End If
                End With
                ''-----------------------------------------------------------------------
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 54D is capture-only: Cap1 becomes Total when Capturado is set, otherwise Total is
    ''' untouched.
    ''' </summary>
    Public Function d_54D_ANTICIPO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                                )
        Try
            With mCONCEPTOS
                ''-----------------------------------------------------------------------
                If .Item("54D").Capturado Then
                    .Item("54D").Total = .Item("54D").Cap1
                Else
                End If
                ''-----------------------------------------------------------------------
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_54D_ANTICIPO_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 55 uses Cap1 when captured; otherwise the worker's kardex is loaded and the amount
    ''' comes from CLS_CONCEPTO.CalculaPensionAlimenticia, fed with the period's perceptions, the
    ''' 51-family totals, concept 52 and NOGR. The three nested With blocks leave only mPERIODO as
    ''' the implicit target, so every leading-dot member below reads from the period.
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        If mCONCEPTOS.Item("55").Capturado Then
                            mCONCEPTOS.Item("55").Total = mCONCEPTOS.Item("55").Cap1
                        Else
                            Dim ISR_SUB As Double
                            ' Adds the three concepts into one figure, e.g. 51 = 500, 51B = 0 and
                            ' 51C = 20 give ISR_SUB = 520.
                            ISR_SUB = mCONCEPTOS.Item("51").Total + mCONCEPTOS.Item("51B").Total + mCONCEPTOS.Item("51C").Total
                            ' Called before the calculation so the worker's basic kardex data is
                            ' loaded first; the result then depends on that load having succeeded.
                            mTRABAJADOR.LoadKardexBasico()
                            ' .TipoNomina is passed as text and .Clave is the period key, not the
                            ' worker's; the six literal zeros fill fixed argument slots, and the
                            ' concept lookups use the collection's default property.
                            mCONCEPTOS.Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, CStr(.TipoNomina), .Clave, mCONCEPTOS("PERC").Total, ISR_SUB, mCONCEPTOS("51A").Total, mCONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS("NOGR").Total)
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 56: a captured entry uses the first of Cap1, Cap2, Cap3 that is not the default
    ''' value, or 0 when all are. Without capture, Tipo_mov_infonavit = 1 zeroes the amount, and
    ''' credit types 1 to 4 are charged from a day count times a rate chosen by type; any other
    ''' credit type leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' TIPO UMA
        Dim dias_mes As Double
        ' Rate applied to the integrated salary for credit types 1 and 4; it starts at 0, so a
        ' table lookup that finds no row yields a Total of 0.
        Dim mVarUma As Double = 0
        Try

            Dim qPeriodo As CLS_PERIODO = mPERIODO
            Dim qCredito As CLS_TRABAJADORc = mTRABAJADOR

            ' Divisor for the monthly fixed-amount case: 30 when CategoriaFactor is "C", otherwise
            ' the real length of the month in which the period starts, e.g. 28 or 31.
            dias_mes = CDbl(IIf(qCredito.CategoriaFactor.Trim = "C", 30, DateTime.DaysInMonth(qPeriodo.FechaInicial.Year, qPeriodo.FechaInicial.Month)))
            ' Extra day added to the normal day count; it becomes 1 only in a 31-day month at
            ' month end, for category "C" workers in a period whose Categoria starts with Q or M,
            ' when PagoConfianza is enabled.
            Dim Q_Dias_SAlario As Integer = 0

            ''PARA PAGO A CONFIANZA
            If DateTime.DaysInMonth(qPeriodo.FechaInicial.Year, qPeriodo.FechaInicial.Month) = 31 And (Mid(mPERIODO.Categoria, 1, 1) = "Q" Or Mid(mPERIODO.Categoria, 1, 1) = "M") And mPERIODO.IsMesFin = True And qCredito.CategoriaFactor = "C" And gPARAMS02.PagoConfianza = True Then
                Q_Dias_SAlario = 1
            End If
            With mCONCEPTOS
                With .Item("56")
                    ' Inside With .Item("56"), the leading-dot members refer to concept 56 itself.
                    If .Capturado Then
                        If .Cap1 <> Nothing Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> Nothing Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> Nothing Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If

                    Else
                        ' The matching Else sets Total to 0 when Tipo_mov_infonavit equals 1.
                        If Not mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then
                                ''"" AFECTAR EN LOS INGRESOS
                                Dim DIAS_LABORADOS As Double
                                Dim Q_IN_FA As Integer
                                ' Proportional mode starts from the worker's DiasCalculoInfonavit
                                ' and subtracts one day for each matching absence row and each
                                ' matching incapacity row dated from the credit start through the
                                ' period's end date.
                                If mTRABAJADOR.InfonavitProporcional Then '''CALCULO PROPORCIONAL
                                    DIAS_LABORADOS = qCredito.DiasCalculoInfonavit
                                    Dim sCadena As String = "(cve146='" & qCredito.Clave.Trim & "') and (fha194>='" & Format(qCredito.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(qPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"
                                    ' Reads the global absences table, filtered by worker key,
                                    ' date range and the absence types F, O, P, R and S; it must
                                    ' be loaded before this runs.
                                    Dim drFA() As DataRow = gdtFALTAS.Select(sCadena)
                                    Q_IN_FA = drFA.Length

                                    sCadena = "(CLAVE_TRABAJADOR='" & qCredito.Clave.Trim & "') and (FECHA>='" & Format(qCredito.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(qPeriodo.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"
                                    ' Incapacities of types I, M and T in the same range are
                                    ' counted the same way and added to the absence count.
                                    drFA = gdtINCAPACIDADES.Select(sCadena)
                                    Q_IN_FA = Q_IN_FA + drFA.Length

                                    ' E.g. 15 base days with 2 absences and 1 incapacity leave 12
                                    ' days; the floor below keeps the count from going negative.
                                    DIAS_LABORADOS = DIAS_LABORADOS - Q_IN_FA
                                    If DIAS_LABORADOS <= 0 Then
                                        DIAS_LABORADOS = 0
                                    End If

                                Else '''CALCULO NORMAL Y EN CRUCE
                                    ' The normal count sums the day concepts, which must already
                                    ' be computed for this period, then adds the optional extra
                                    ' day from Q_Dias_SAlario.
                                    DIAS_LABORADOS = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total _
                                   + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                                    DIAS_LABORADOS = DIAS_LABORADOS + Q_Dias_SAlario
                                End If

                                ' Credit types 1 and 4 charge a percentage of the integrated
                                ' salary. For credits granted on or before the cutoff date in the
                                ' test below, the percentage comes from the discount table; for
                                ' later credits it is ValorCredito itself.
                                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then '' % SALARIO MINIMO ZONA A VSM
                                    Dim SalMin_ As Double
                                    Dim VsmCal As Double
                                    Dim dr() As DataRow
                                    If CDate(qCredito.FechaOtorgamiento) <= CDate("30/1/1998") Then
                                        ' The daily base is UMA_Diario when concept 56 has
                                        ' AplicaUma = "SI", otherwise SalarioMinimoDf.
                                        SalMin_ = CDbl(IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                        ' Salary expressed in multiples of the daily base, e.g.
                                        ' integrated salary 300 over a base of 100 gives 3.
                                        VsmCal = mTRABAJADOR.SueldoIntegrado / SalMin_
                                        ' Picks the table row whose range has a lower bound
                                        ' strictly below VsmCal and an upper bound at or above it,
                                        ' so a value equal to a bound falls in the lower range.
                                        dr = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & VsmCal & " AND Rango_superior >= " & VsmCal)
                                        If dr.Length > 0 Then
                                            ' ValorCredito 20, 25 or 30 selects the matching
                                            ' percentage column of the first matched row; any
                                            ' other value is used directly as the rate.
                                            If qCredito.ValorCredito = 20 Then
                                                mVarUma = CDbl(dr(0)("20%"))
                                            ElseIf qCredito.ValorCredito = 25 Then
                                                mVarUma = CDbl(dr(0)("25%"))
                                            ElseIf qCredito.ValorCredito = 30 Then
                                                mVarUma = CDbl(dr(0)("30%"))
                                            Else
                                                mVarUma = CDbl(mTRABAJADOR.ValorCredito)
                                            End If
                                        End If

                                    Else
                                        mVarUma = mTRABAJADOR.ValorCredito
                                    End If

                                    ' E.g. rate 20, integrated salary 300 and 14 days give 20 ×
                                    ' 4,200 / 100 = 840.
                                    .Total = mVarUma * (mTRABAJADOR.SueldoIntegrado * DIAS_LABORADOS) / 100

                                ElseIf mTRABAJADOR.TipoCredito = 2 Then '' FIJO MENSUAL

                                    ' Credit type 2 spreads a monthly amount per day, e.g. 3,000 /
                                    ' 30 × 15 days = 1,500.
                                    .Total = (mTRABAJADOR.ValorCredito / dias_mes) * DIAS_LABORADOS
                                ElseIf mTRABAJADOR.TipoCredito = 3 Then '' % SALARIO MINIMO ZONA B
                                    ' Credit type 3 multiplies a daily factor by ValorCredito × 2,
                                    ' divides by the period's Dias_Bim and scales by the days; a
                                    ' positive FactorSubcidio is used as the factor ahead of the
                                    ' UMA or minimum-wage base.
                                    If gPARAMS02.FactorSubcidio > 0 Then
                                        Dim dFactor As Object = gPARAMS02.FactorSubcidio
                                        .Total = dFactor * mTRABAJADOR.ValorCredito * 2 / qPeriodo.Dias_Bim * DIAS_LABORADOS
                                    Else
                                        Dim SalMin_ As Double
                                        SalMin_ = CDbl(IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
                                        ' E.g. base 100, ValorCredito 5, Dias_Bim 60 and 15 days
                                        ' give 100 × 5 × 2 / 60 × 15 = 250.
                                        .Total = SalMin_ * mTRABAJADOR.ValorCredito * 2 / qPeriodo.Dias_Bim * DIAS_LABORADOS
                                    End If

                                End If
                            End If
                        Else
                            .Total = 0
                        End If

                    End If
                End With

                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            Exit Function

        End Try


    End Function

    ''' <summary>
    ''' Concept 56B is capture-only: Cap1 becomes Total when Capturado is set, otherwise nothing
    ''' changes.
    ''' </summary>
    Public Function d_56B_REEMBOLSO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        )
        Try
            With mCONCEPTOS
                ''-----------------------------------------------------------------------
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                Else
                End If
                ''-----------------------------------------------------------------------
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_REEMBOLSO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 56A ignores Capturado and takes the first of Cap1, Cap2, Cap3 that is not the
    ''' default value; unlike concept 56, when all three are at the default Total is left as it was
    ''' rather than set to 0.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                    )
        Try
            With mCONCEPTOS
                ''-----------------------------------------------------------------------
                If .Item("56A").Cap1 <> Nothing Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> Nothing Then
                    .Item("56A").Total = .Item("56A").Cap2
                ElseIf .Item("56A").Cap3 <> Nothing Then
                    .Item("56A").Total = .Item("56A").Cap3
                Else
                End If
                ''-----------------------------------------------------------------------
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 56C applies the same first-set-capture rule as 56A, also without checking Capturado
    ''' and leaving Total untouched when no capture is set.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ''-----------------------------------------------------------------------
                If .Item("56C").Cap1 <> Nothing Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> Nothing Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> Nothing Then
                    .Item("56C").Total = .Item("56C").Cap3

                Else
                End If
                ''-----------------------------------------------------------------------
                Exit Function
            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Concept 58 uses Cap1 when captured; otherwise category "S" workers get the fixed
    ''' CuotaSindicalMonto from the global parameters, and every other worker keeps the prior Total.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ''-----------------------------------------------------------------------
                With mTRABAJADOR
                    If mCONCEPTOS.Item("58").Capturado Then
                        mCONCEPTOS.Item("58").Total = mCONCEPTOS.Item("58").Cap1
                    ' Inside With mTRABAJADOR, .CategoriaFactor is the worker's category.
                    ElseIf .CategoriaFactor.Trim = "S" Then

                        mCONCEPTOS.Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    ''-----------------------------------------------------------------------
                    Exit Function
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_ : " & ex.Message)
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Concept 58A applies only to workers of company keys "009" or "012" in category "S", and
    ''' other workers are left untouched. A captured amount wins; otherwise regular periods charge
    ''' half of 69 and the month-end period charges whatever is still missing to reach 69 in the
    ''' month.
    ''' </summary>
    Public Function d_58A_SEGURO_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ''-----------------------------------------------------------------------
                            ''-------------------------------------------
                            '' CAMBIO FECHA DE CAMBIO: 08/12/2009
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then
                                If mCONCEPTOS.Item("58A").Capturado Then
                                    mCONCEPTOS.Item("58A").Total = mCONCEPTOS.Item("58A").Cap1
                                    '' 20190425 bajas 69 50% NO 100%
                                ElseIf mPERIODO.IsMesFin And mANUALES.Item("58A").AcumuladoMensual < 69 Then

                                    ' Month-end top-up from the monthly accumulation in mANUALES,
                                    ' e.g. 34.5 already charged gives 69 − 34.5 = 34.5.
                                    mCONCEPTOS.Item("58A").Total = 69 - mANUALES.Item("58A").AcumuladoMensual
                                ElseIf mPERIODO.IsMesFin Then
                                    ' Once 69 or more has accumulated in the month, nothing more
                                    ' is charged.
                                    mCONCEPTOS.Item("58A").Total = 0
                                Else
                                    ' Fixed half charge of 34.5 for every period that is not month
                                    ' end.
                                    mCONCEPTOS.Item("58A").Total = 69 * (50 / 100)
                                End If
                            End If

                            ''-----------------------------------------------------------------------
                            Exit Function
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_SEGURO_VIDA_CROC_ : " & ex.Message)
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Concept 58B uses the same rule as 58A with a monthly amount of 5: captured Cap1 first, 2.5
    ''' in regular periods, and at month end 5 minus the monthly accumulation, floored at 0 once 5
    ''' is reached.
    ''' </summary>
    Public Function d_58B_OTROS_DESCUENTOS_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mANUALES
                    With mPERIODO
                        With mTRABAJADOR
                            ''-----------------------------------------------------------------------
                            If (.ClaveCompania.Trim = "009" Or .ClaveCompania.Trim = "012") AndAlso .CategoriaFactor.Trim = "S" Then

                                If mCONCEPTOS.Item("58B").Capturado Then
                                    mCONCEPTOS.Item("58B").Total = mCONCEPTOS.Item("58B").Cap1
                                ElseIf mPERIODO.IsMesFin And mANUALES.Item("58B").AcumuladoMensual < 5 Then
                                    ' E.g. 2.5 already accumulated leaves 5 − 2.5 = 2.5 for the
                                    ' month-end period.
                                    mCONCEPTOS.Item("58B").Total = 5 - mANUALES.Item("58B").AcumuladoMensual
                                ElseIf mPERIODO.IsMesFin Then
                                    mCONCEPTOS.Item("58B").Total = 0
                                Else
                                    mCONCEPTOS.Item("58B").Total = 5 * (50 / 100)
                                End If
                            End If
                            ''-----------------------------------------------------------------------
                            Exit Function
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_OTROS_DESCUENTOS_SINDICAL_ : " & ex.Message)
            Exit Function
        End Try

    End Function


    ''' <summary>
    ''' Concept 59 is first reset to 0, so a worker matching no branch always ends at 0 rather than
    ''' keeping an earlier value.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        )
        Try
            With mCONCEPTOS
                .Item("59").Total = 0
                If .Item("59").Capturado Then
                    ' A captured non-zero Cap1 is taken as the amount; otherwise Cap2 is
                    ' multiplied by the global Alimentos value, e.g. 10 × 45 = 450.
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    ElseIf .Item("59").Cap2 <> 0 Then
                        .Item("59").Total = .Item("59").Cap2 * gPARAMS02.Alimentos
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" AndAlso (mTRABAJADOR.TipoTrabajador.Trim = "CEM" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" _
                    Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ") Then

                    ' Uncaptured category "C" workers of types CEM, CJG, CAL or SAJ are charged
                    ' the sum of concepts 40 and 41, which must already be computed.
                    .Item("59").Total = .Item("40").Total + .Item("41").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 60A is reset to 0, then set to Cap1 when captured, or to the global
    ''' SeguroVidaSindicato for category "S" workers whose company key and branch key are both
    ''' "005"; everyone else stays at 0.
    ''' </summary>
    Public Function d_60A_SEGURO_VIDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                        )
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    mCONCEPTOS.Item("60A").Total = 0
                    If mCONCEPTOS.Item("60A").Capturado Then
                        mCONCEPTOS.Item("60A").Total = mCONCEPTOS.Item("60A").Cap1
                    ElseIf .CategoriaFactor.Trim = "S" AndAlso (.ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005") Then
                        mCONCEPTOS.Item("60A").Total = gPARAMS02.SeguroVidaSindicato
                    End If
                End With
                Exit Function
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGURO_VIDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 61 has no capture check: Total is always recalculated as the daily salary times Cap1
    ''' plus Cap2, e.g. 400 × 3 + 100 = 1,300, and is 0 when both captures are zero.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                  )
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    .Item("61").Total = mTRABAJADOR.SueldoDiario * .Item("61").Cap1 + .Item("61").Cap2
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 63 is capture-only: Cap1 becomes Total when Capturado is set, otherwise Total is not
    ''' changed.
    ''' </summary>
    Public Function d_63_PRES_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                  )
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    .Item("63").Total = .Item("63").Cap1
                Else
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_63_PRES_CAJA_AHORRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65 applies the same capture-only rule as 63.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                  )
        Try
            With mCONCEPTOS
                If .Item("65").Capturado Then
                    .Item("65").Total = .Item("65").Cap1
                Else
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65A uses Cap1 when captured; otherwise it charges a fixed 5 to category "S" workers
    ''' of company key "001" whose TipoTrabajador is not "SMA", and leaves every other worker's
    ''' Total unchanged.
    ''' </summary>
    Public Function d_65A_GASTOS_FUNERALES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65A").Capturado Then
                        mCONCEPTOS.Item("65A").Total = mCONCEPTOS.Item("65A").Cap1
                    ' Uses the non-short-circuit And, so all three trimmed comparisons are
                    ' evaluated before the combined test is applied.
                    ElseIf .CategoriaFactor.Trim = "S" And .ClaveCompania.Trim = "001" And .TipoTrabajador.Trim <> "SMA" Then
                        mCONCEPTOS.Item("65A").Total = 5

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_GASTOS_FUNERALES_ : " & ex.Message)
        End Try
    End Function

#End Region


End Class
End Namespace
