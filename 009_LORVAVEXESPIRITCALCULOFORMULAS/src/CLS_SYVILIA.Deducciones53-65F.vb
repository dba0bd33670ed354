' Computes one worker's deduction concepts for a payroll period. Each method writes the Total of
' entries in the shared concept collection, looked up by string key, and the savings method also
' writes Saldo. Most follow one pattern: a captured amount (Cap1, then Cap2, then Cap3) wins, and
' otherwise a formula fills the Total from worker and period data, global parameters in gPARAMS02
' or global DataTables. Several methods read Totals of other concepts (45, 42, PERC, 51, 51A, 52,
' NOGR, DVIG, DPEND), so those concepts must be computed earlier in the run. Every method catches
' any exception and shows it in a message box with its own name, so a failure keeps whatever was
' assigned before it and the run goes on.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO

    '------------------------------------------------------------------
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            ' A captured 53 with a nonzero Cap1 overrides both 53 and 45, so 45 mirrors the
            ' captured amount. A captured 53 with Cap1 = 0 leaves both Totals as they were.
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    ' When 53 is not captured, it copies the Total already held by 45, so 45 has
                    ' to be calculated before this method runs.
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' A captured nonzero Cap1 sets 54 and 54A to the same amount and leaves their
                ' Saldo alone. A capture with Cap1 = 0 changes nothing.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' When 54 is not captured, both 54 and 54A take concept 42's Total, so 42 must
                    ' already be computed.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total

                    ' Saldo is the annual accumulation plus this period's Total. For example,
                    ' AcumuladoAnual 1,200 and Total 100 give 1,300. When mANUALES has no 54
                    ' entry, Saldo is just this period's Total.
                    If mANUALES.Item("54") IsNot Nothing Then
                        .Item("54").Saldo = mANUALES.Item("54").AcumuladoAnual + .Item("54").Total
                        .Item("54A").Saldo = mANUALES.Item("54A").AcumuladoAnual + .Item("54A").Total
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


    '------------------------------------------------------------------
    Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                If .Item("55").Capturado Then
                    ' A capture takes Cap1 exactly as entered, even when it is zero.
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' The worker's kardex is loaded before the shared calculation runs. The amount
                    ' is then derived from company, worker, payroll type and period keys plus the
                    ' Totals of PERC, 51, 51A, 52 and NOGR, with six arguments fixed at zero.
                    ' Those concepts must be calculated first.
                    mTRABAJADOR.LoadKardexBasico()
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, _
                                                                               mTRABAJADOR.Clave, _
                                                                               mPERIODO.TipoNomina, _
                                                                               mPERIODO.Clave, _
                                                                               .Item("PERC").Total, _
                                                                               .Item("51").Total, _
                                                                               .Item("51A").Total, _
                                                                               .Item("52").Total, _
                                                                               0, _
                                                                               0, _
                                                                               0, _
                                                                               0, _
                                                                               0, _
                                                                               0, _
                                                                               .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '------------------------------------------------------------------
        Try

            ' Concept 56 is zeroed here whatever is captured or configured. The capture-aware,
            ' credit-type calculation lives in d_56_CreditoInfonavitAjuste.
            mCONCEPTOS.Item("56").Total = 0
        Catch ex As Exception
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------------------------
    Public Function d_56_CreditoInfonavitAjuste(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        '------------------------------------------------------------------------------------
        Dim I As CLS_CONCEPTO
        Dim mPeri As CLS_PERIODO
        Dim mTRAB As CLS_TRABAJADORc

        Dim salarioMinimo As Double
        Dim DiasInfonavit As Double = 0
        Dim mINFONAVIT As Double
        Dim mDiasMes As Double
        Dim mSueldoIntegrado As Double
        Dim mSensePerc As Double
        Dim dTotalDiasFaltas As Integer
        Dim rwMatches() As DataRow
        Dim sCadena As String
        Dim tasaAplicar As Double = 0
        Dim mPesos As Double

        Try

            mPeri = mPERIODO
            mTRAB = mTRABAJADOR
            mDiasMes = System.DateTime.DaysInMonth(mPeri.FechaInicial.Year, mPeri.FechaInicial.Month)

            mSensePerc = 0
            I = mCONCEPTOS.Item("56")
            'infonavit va por días pagados

            If I.Capturado Then
                ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3. If all three
                ' are zero, the Total is 0.
                If I.Cap1 <> 0 Then
                    I.Total = I.Cap1
                ElseIf I.Cap2 <> 0 Then
                    I.Total = I.Cap2
                ElseIf I.Cap3 <> 0 Then
                    I.Total = I.Cap3
                Else
                    I.Total = 0
                End If
            ElseIf mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                ' An uncaptured concept is forced to zero when Tipo_mov_infonavit is 1, before any
                ' credit data is looked at.
                I.Total = 0

            Else


                ' When AplicaInfonavit is false, none of the branches below run and the existing
                ' Total is left unchanged.
                If mTRABAJADOR.AplicaInfonavit Then
                    'solo para INFONAVIT
                    'DIAS CALCULO
                    If mTRABAJADOR.InfonavitProporcional Then

                        ' Proportional credits start from the worker's DiasCalculoInfonavit. One
                        ' day is then removed for each matching absence row and each matching
                        ' incapacity row.
                        DiasInfonavit = mTRABAJADOR.DiasCalculoInfonavit

                        'esto para quitarle los días de incapacidad al crédito infonavit

                        'INCLUIR FALTAS
                        sCadena = "(cve146='" & mTRAB.Clave.Trim() & "') and " & _
                                  "(fha194>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                  "fha194<='" & Format(mPeri.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo IN ('F','O','P','R','S'))"

                        ' Each gDTFALTAS row for this worker with type F, O, P, R or S counts as
                        ' one day. Only rows dated from FechaIniciaCredito through the period's
                        ' end are counted, and the dates are written into the filter as dd/MM/yyyy
                        ' literals.
                        rwMatches = gdtFALTAS.Select(sCadena)
                        dTotalDiasFaltas = rwMatches.Length

                        'INCLUIR INCAPACIDADES
                        sCadena = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim() & "') and " & _
                                  "(FECHA>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and " & _
                                  "FECHA<='" & Format(mPeri.FechaFinal, "dd/MM/yyyy") & "') and " & _
                                  "(tipo in ('I','M','T'))"

                        ' Incapacity rows of type I, M or T in the same date window are added to
                        ' the count. For example, 15 days minus 2 absence rows minus 1 incapacity
                        ' row leaves 12.
                        rwMatches = gdtINCAPACIDADES.Select(sCadena)
                        dTotalDiasFaltas += rwMatches.Length
                        DiasInfonavit -= dTotalDiasFaltas

                        ' The day count is floored at zero so that many absences cannot make the
                        ' deduction negative. For example, 5 days minus 7 rows gives 0.
                        If DiasInfonavit <= 0 Then
                            DiasInfonavit = 0
                        End If

                    Else
                        'DIAS CALCULO
                        If mPeri.Categoria = "SEMANAL" Then
                            ' Non-proportional credits use fixed day counts: 7 for SEMANAL, 15 for
                            ' QUINCENAL, and the period's own Dias for any other category.
                            DiasInfonavit = 7
                        ElseIf mPeri.Categoria = "QUINCENAL" Then
                            DiasInfonavit = 15
                        Else
                            DiasInfonavit = mPeri.Dias
                        End If
                    End If

                    ' Types 1 and 4 apply a percentage of SueldoIntegrado per day. Type 2 prorates
                    ' ValorCredito over 30 days, so 900 with 15 days gives 450. Type 3 multiplies
                    ' a minimum salary by ValorCredito over 30 days. Any other TipoCredito leaves
                    ' Total unchanged.
                    If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                        'otorgado en veces de salario minimo

                        If mTRAB.FechaOtorgamiento <= CDate("30/1/1998") Then
                            'para trabajadores anteriores al 30 de enero de 1998, se debe caluclar
                            'con el % que dice la tabla en el rango de veces de salario minimo en el momento
                            'del otorgamiento

                            salarioMinimo = GetSalarioMinimo_(mTRAB, mPeri)
                            ' The integrated salary is expressed in multiples of the minimum
                            ' salary to find the matching row in gdtDESCUENTOsINFONAVIT. For
                            ' example, 500 against a minimum of 100 gives 5, and the row whose
                            ' inferior and superior bounds include 5 is chosen.
                            mSueldoIntegrado = mTRAB.SueldoIntegrado / salarioMinimo

                            'buscar el rango y obtener el porcentaje
                            rwMatches = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior <= " & mSueldoIntegrado & " AND Rango_superior >= " & mSueldoIntegrado)
                            ' ValorCredito 20, 25 or 30 picks the rate from the column of that
                            ' name, and any other value is used directly as the rate. If no range
                            ' row matches, tasaAplicar stays 0 and the Total becomes 0.
                            If rwMatches.Length > 0 Then
                                If mTRAB.ValorCredito = 20 Then
                                    tasaAplicar = rwMatches(0).Item("20%")
                                ElseIf mTRAB.ValorCredito = 25 Then
                                    tasaAplicar = rwMatches(0).Item("25%")
                                ElseIf mTRAB.ValorCredito = 30 Then
                                    tasaAplicar = rwMatches(0).Item("30%")
                                Else
                                    tasaAplicar = mTRABAJADOR.ValorCredito
                                End If
                            End If
                        Else
                            ' Credits granted after that date use ValorCredito directly as the
                            ' percentage. With a rate of 20, SueldoIntegrado 400 and 7 days, the
                            ' Total below is 20 × 2,800 / 100 = 560.
                            tasaAplicar = mTRABAJADOR.ValorCredito
                        End If

                        '% DEL SUELDO INTEGRADO * DIAS
                        I.Total = (tasaAplicar * (mTRABAJADOR.SueldoIntegrado * DiasInfonavit)) / 100
                        mPesos = mTRABAJADOR.SueldoIntegrado
                        'porcentaje de aplicacion del credito
                        mINFONAVIT = tasaAplicar / 100
                    ElseIf mTRABAJADOR.TipoCredito = 2 Then
                        '$_ * diasPagados
                        I.Total = (mTRABAJADOR.ValorCredito / 30) * DiasInfonavit
                        mPesos = mTRABAJADOR.ValorCredito / 30
                    ElseIf mTRABAJADOR.TipoCredito = 3 Then
                        'aplicar X SM en pesos
                        salarioMinimo = gPARAMS02.SalarioMinimoDf
                        ' Type 3 reads the minimum salary from gPARAMS02.SalarioMinimoDf rather
                        ' than GetSalarioMinimo_. For example, 100 × 3 / 30 × 15 days = 150.
                        I.Total = salarioMinimo * mTRABAJADOR.ValorCredito / 30 * DiasInfonavit
                        mPesos = salarioMinimo * mTRABAJADOR.ValorCredito / 30
                    End If

                End If 'aplica infonavit

            End If 'si está capturado el concepto

        Catch ex As Exception
            MessageBox.Show("d_56_CreditoInfonavitAjuste : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------

        Try

            ' Capturado is not checked here. The first nonzero of Cap1, Cap2 and Cap3 becomes the
            ' Total, and if all are zero the Total is left as it was.
            With mCONCEPTOS
                'infonavit va por días pagados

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
    '------------------------------------------------------------------
    Public Function d_56B_INFONAVIT_PENDIENTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS

                ' Only a captured 56B is touched, and it takes Cap1 even when that is zero.
                ' Otherwise its Total is kept.
                If .Item("56B").Capturado Then .Item("56B").Total = .Item("56B").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_INFONAVIT_PENDIENTE_ : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_56C_CREDITO_INFONAVIT(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS

                ' Same rule as 56B: when captured, Cap1 is copied as-is, and otherwise the Total
                ' is untouched.
                If .Item("56C").Capturado Then .Item("56C").Total = .Item("56C").Cap1

            End With
        Catch ex As Exception
            MessageBox.Show("d_56C_CREDITO_INFONAVIT : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' Either the capture flag or a nonzero Cap1 makes Cap1 the Total. A capture with
                ' Cap1 = 0 therefore gives 0 even when Cap2 or Cap3 hold values. Otherwise the
                ' first nonzero of Cap2 and Cap3 is used, and with neither the Total is kept.
                If (.Item("57").Cap1 <> 0) Or (.Item("57").Capturado) Then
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
    '------------------------------------------------------------------
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS

                ' A captured 58 takes Cap1, or 0 when Cap1 is zero.
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And gPARAMS02.CuotaSindicalMonto <> 0 Then
                    ' Uncaptured, the flat CuotaSindicalMonto applies only when CategoriaFactor
                    ' trims to "S" and the amount is nonzero. Otherwise the Total is not changed.
                    .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS

                ' A captured 58A takes Cap1 or 0. Uncaptured, the fee is charged only when all of
                ' these hold: the last movement is "A" in any case, TipoTrabajador trims to SA or
                ' SB, and either the last movement date falls within the period inclusive or DPEND
                ' has a positive Total.
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                ElseIf mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso _
                    mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And _
                    (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And _
                    ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or .Item("DPEND").Total > 0) Then
                    .Item("58A").Total = gPARAMS02.InscripcionSindical
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            Dim mINT As Integer 'interno
            Dim salarioMinimo As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
            ' The threshold is twice the minimum salary plus 20%. For example, a minimum of 100
            ' gives 240.
            Dim SueldoMaximo As Double = salarioMinimo * 2 * 1.2

            With mCONCEPTOS
                ' A captured 59 takes Cap1, or 0 when Cap1 is zero.
                If .Item("59").Capturado Then
                    'captura manual
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                ElseIf mTRABAJADOR.SueldoDiario > SueldoMaximo AndAlso _
                    gPARAMS02.DescuentoComedor Then
                    'SI CHECK BOX DE GENERAR DESCUENTO SI ACTIVO
                    mINT = .Item("DVIG").Total + .Item("DPEND").Total
                    ' Days are DVIG plus DPEND, held as an Integer, and each day is charged 20% of
                    ' the minimum salary. For example, a minimum of 100 with 10 days gives 200.
                    ' This branch runs only above the threshold with DescuentoComedor on, and
                    ' otherwise the Total is kept.
                    .Item("59").Total = (salarioMinimo * 0.2) * mINT
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' The first nonzero of Cap1, Cap2 and Cap3 wins without checking Capturado. When
                ' all are zero, the previous Total remains.
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' Same first-nonzero precedence over the three captures, and the Total is kept
                ' when none is set.
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' Cap1, then Cap2, then Cap3 decides the amount, and all zeros leave the Total
                ' alone.
                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' The Total is always overwritten, with Cap1 or 0. Capturado, Cap2 and Cap3 play
                ' no part.
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' Only a captured 64A is set, to Cap1 or 0. An uncaptured one keeps its Total.
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' A captured 65 takes Cap1, or 0 when Cap1 is zero.
                If .Item("65").Capturado Then
                    If .Item("65").Cap1 <> 0 Then
                        .Item("65").Total = .Item("65").Cap1
                    Else
                        .Item("65").Total = 0
                    End If
                Else
                    Dim salarioMinimo As Double = gPARAMS02.SalarioMinimoDf
                    ' A non-blank Referencia charges 20% of the minimum salary for each period
                    ' day. For example, 100 × 0.2 × 15 = 300. A blank Referencia leaves the Total
                    ' unchanged.
                    If mTRABAJADOR.Referencia.Trim <> "" Then
                        .Item("65").Total = salarioMinimo * 0.2 * mPERIODO.Dias
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65_HABITACION_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' As with 64A, the Total is set to Cap1 or 0 only when 65A is captured.
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' The first nonzero capture becomes the Total, and when none is set the Total
                ' stays as it was.
                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' Cap1 is a number of days priced at SueldoDiario, so 3 × 250 = 750. Cap2 and Cap3
                ' are amounts used as entered.
                If .Item("65C").Cap1 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf .Item("65C").Cap2 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap2
                ElseIf .Item("65C").Cap3 <> 0 Then
                    .Item("65C").Total = .Item("65C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' Cap1, Cap2 and Cap3 are tried in order, and the first nonzero one is the
                ' deduction.
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' Same three-capture precedence, and with no nonzero capture the Total is not
                ' modified.
                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function
    '------------------------------------------------------------------
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        '------------------------------------------------------------------
        Try

            With mCONCEPTOS
                ' The first nonzero of the three captures is used, regardless of Capturado.
                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

End Class
