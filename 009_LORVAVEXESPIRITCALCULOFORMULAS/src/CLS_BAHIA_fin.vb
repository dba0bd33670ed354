' Calculates an employee's settlement payroll: each method fills one or more entries of a concept
' collection keyed by code, setting Total, Cap1 and the Exento/Gravado split, and adds taxable
' amounts to the running accumulators PGR1, PGR2 and PGR3. Where an entry is flagged Capturado,
' its captured Cap1, Cap2 or Cap3 value replaces the formula. Rates and limits come from the
' shared gPARAMS02 object. Several methods read totals written by earlier ones, so
' ProcesarCalculoFiniquito fixes the call order: day counts, perceptions, gravado totals, income
' tax, deductions, provisions and the net amount. Each method shows its own exception in a message
' box and returns, while the driver shows and rethrows.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.COMPONENTES.ABSTRACTAS
Imports LORVAVEX.ZALBENO.COMPONENTES.INTERFACES
Imports LORVAVEX.ZALBENO.COMPONENTES.TABLAS
Imports LORVAVEX.ZALBENO.COMPONENTES.MODULOS
Imports LORVAVEX.ZALBENO.CALCULO.FINIQUITOS


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
''' <summary>
''' Extends CLS_BAHIA with settlement versions of the concept calculations. None of its Function
''' members assigns a return value, so each returns Nothing. All results travel through the concept,
''' balance and annual collections passed in.
''' </summary>
Public Class CLS_BAHIA_fin
    Inherits CLS_BAHIA
    Private OPERACION As String
#Region "Métodos"
    ''' <summary>
    ''' Concept 19 is days × SueldoDiario × gPARAMS02.PrimaDominical. It is split into an exempt
    ''' part, capped at one exempt daily figure per day, and a taxable part added to PGR1. Cap2
    ''' takes priority over Cap1, and only the Cap1 path applies the exclusion lists and the
    ''' rest-day check.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Nothing is computed unless a day count was entered or the entry is flagged.
                    ' A flagged entry with both Cap1 and Cap2 at zero passes both branches and
                    ' keeps its existing Total.
                    If .Item("19").Cap1 <> 0 Or .Item("19").Cap2 <> 0 Or .Item("19").Capturado Then
                        ' Cap2 is used without the worker type, department, position or rest-day
                        ' exclusions that the Cap1 branch applies below.
                        If .Item("19").Cap2 <> 0 Then
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            ' Exento_UMA selects the per-day exemption figure: UMA_Diario when
                            ' set, otherwise SalarioMinimoDf.
                            Dim mEXENTOS As Double = IIf(.Item("19").Exento_UMA,
                                                         gPARAMS02.UMA_Diario,
                                                         gPARAMS02.SalarioMinimoDf)
                            ' Example: Cap2 3, SueldoDiario 400 and PrimaDominical 0.25 give a
                            ' Total of 300. With an exempt daily figure of 80 the cap is 240, so
                            ' EX19 is 240, 60 goes to PGR1 and Gravado is 60. A Total at or under
                            ' the cap is all exempt and leaves PGR1 untouched.
                            If .Item("19").Total > mEXENTOS * .Item("19").Cap2 Then
                                .Item("EX19").Total = mEXENTOS * .Item("19").Cap2
                                .Item("PGR1").Total += (.Item("19").Total - (mEXENTOS * .Item("19").Cap2))
                                .Item("19").Exento = mEXENTOS * .Item("19").Cap2
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        ElseIf .Item("19").Cap1 <> 0 Then
                            'VERIFICAR SI EL TIPO DE TRABAJADOR ESTA INCLUIDO PARA NO APLICAR PRIMA DOMINICAL
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, mTRABAJADOR.TipoTrabajador.Trim) <> 0 Then
                                ' An excluded worker has Capturado cleared, and the method returns
                                ' before Total, EX19 or PGR1 is written, so those keep the values
                                ' they already held.
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'VERIFICAR SI ESTA DEPARTAMENTO ESTA INCLUIDO PARA NO APLICAR PRIMA DOMINICAL
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, mTRABAJADOR.ClaveDepartamento.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'VERIFICAR SI ESTA PUESTO ESTA INCLUIDO PARA NO APLICAR PRIMA DOMINICAL
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, mTRABAJADOR.ClavePuesto.Trim) <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If
                            'VERIFICAR SI ALGUN DESCANSO ES DOMINGO PARA NO APLICAR PRIMA DOMINICAL
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            Dim mEXENTOS As Double = IIf(.Item("19").Exento_UMA,
                                                         gPARAMS02.UMA_Diario,
                                                         gPARAMS02.SalarioMinimoDf)
                            ' The exempt/taxable split is the same as in the Cap2 branch, but Cap1
                            ' is the day count that multiplies the exempt daily figure.
                            If .Item("19").Total > mEXENTOS * .Item("19").Cap1 Then
                                .Item("EX19").Total = mEXENTOS * .Item("19").Cap1
                                .Item("PGR1").Total += (.Item("19").Total - (mEXENTOS * .Item("19").Cap1))
                                .Item("19").Exento = mEXENTOS * .Item("19").Cap1
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes overtime concepts 10, 11, 17 and 18. Concepts 10, 17 and 18 share one exemption
    ''' limit of five exempt daily figures, doubled when concept 10's Cap1 is 9 or more. Each later
    ''' concept only gets what the earlier EX totals left of that limit, so the code computes them
    ''' in the order 10, 17, 18. Concept 11 is fully taxable.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Concepts 10, 11 and EX10 are zeroed on every call. Concepts 17, 18, EX17 and
                ' EX18 are not reset here and keep their earlier values when their concept is not
                ' flagged.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0

                ' Concept 10's Cap1 alone sets the multiplier used for the limits of 10, 17 and
                ' 18: a value below 9 gives 1, and 9 or more gives 2.
                Dim mMULTIPLICADOR As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                If .Item("10").Capturado Then
                    ' Cap1 is a count multiplied by an hourly rate, and Cap2 is a ready amount. If
                    ' both are non-zero, neither assignment runs and Total stays at the zero set
                    ' above.
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Example: SueldoDiario 400 and Cap1 6 give 400 / 8 × 2 × 6 = 600.
                        .Item("10").Total = (mTRABAJADOR.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    End If
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    Dim mEXENTOS As Double = IIf(.Item("10").Exento_UMA,
                                                 gPARAMS02.UMA_Diario,
                                                 gPARAMS02.SalarioMinimoDf)
                    ' Example: an exempt daily figure of 100 with multiplier 1 gives a limit of
                    ' 500; with multiplier 2 the limit is 1000.
                    Dim mGravadoHrs As Double = mEXENTOS * 5 * mMULTIPLICADOR
                    ' A worker earning no more than one exempt daily figure has the whole amount
                    ' exempt, and nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= mEXENTOS Then '1xSMDF
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    ' Half of the amount is exempt while that half fits under the limit. Example:
                    ' Total 600 with limit 500 has a half of 300, so EX10 is 300 and 300 goes to
                    ' PGR1. With Total 1200 the half (600) exceeds 500, so the else branch exempts
                    ' 500 and sends 700 to PGR1.
                    ElseIf .Item("10").Total / 2 <= mGravadoHrs Then
                        .Item("EX10").Total = .Item("10").Total / 2
                        .Item("PGR1").Total += .Item("10").Total / 2
                        .Item("10").Exento = .Item("10").Total / 2
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        .Item("EX10").Total = mGravadoHrs
                        .Item("PGR1").Total += .Item("10").Total - mGravadoHrs
                        .Item("10").Exento = mGravadoHrs
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    End If
                End If

                If .Item("11").Capturado Then
                    ' Concept 11 is SueldoDiario / 8 × 3 per unit of Cap1 and is fully taxable:
                    ' its whole Total goes to PGR1 and Exento is 0. Example: 400 / 8 × 3 × 2 =
                    ' 300.
                    .Item("11").Total = (mTRABAJADOR.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If
                '-------------------------------------------------------------------------
                '--------------------HORAS EXTRAS AL DOBLE--------------------------------
                '-------------------------------------------------------------------------
                If .Item("17").Capturado Then
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Unlike concept 10, there is no division by 8 here: Cap1 multiplies twice
                        ' the full daily wage.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    Dim mEXENTOS As Double = IIf(.Item("17").Exento_UMA,
                                                 gPARAMS02.UMA_Diario,
                                                 gPARAMS02.SalarioMinimoDf)
                    Dim GravadoHrs As Double = mEXENTOS * 5 * mMULTIPLICADOR
                    If mTRABAJADOR.SueldoDiario <= mEXENTOS Then '1xSMDF
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    ' EX10 has already used part of the shared limit, so only the remainder is
                    ' available to concept 17. Example: limit 500, EX10 300 and Total 800 give 400
                    ' + 300, which exceeds 500, so EX17 is 200 and 600 goes to PGR1.
                    ElseIf .Item("17").Total / 2 + .Item("EX10").Total <= GravadoHrs Then
                        .Item("EX17").Total = .Item("17").Total / 2
                        .Item("PGR1").Total += .Item("17").Total / 2
                        .Item("17").Exento = .Item("17").Total / 2
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        .Item("EX17").Total = GravadoHrs - .Item("EX10").Total
                        .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                        .Item("17").Exento = GravadoHrs - .Item("EX10").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    End If
                End If

                '-------------------------------------------------------------------------
                '------------------HORAS EXTRAS NOCTURNAS-------------------------------
                '-------------------------------------------------------------------------
                If .Item("18").Capturado Then
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    Dim mEXENTOS As Double = IIf(.Item("18").Exento_UMA,
                                                 gPARAMS02.UMA_Diario,
                                                 gPARAMS02.SalarioMinimoDf)
                    Dim GravadoHrs As Double = mEXENTOS * 5 * mMULTIPLICADOR
                    If mTRABAJADOR.SueldoDiario <= mEXENTOS Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The limit is shared three ways, so what EX10 and EX17 have taken is
                        ' subtracted first. EX17 is read even when concept 17 is not flagged, and
                        ' in that case it adds whatever value it already holds.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= GravadoHrs Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = GravadoHrs - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = GravadoHrs - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' When EX10 and EX17 leave no limit, the subtraction gives zero or less
                        ' and EX18 is raised to 0.01. This happens after Exento, Gravado and the
                        ' PGR1 addition were already set.
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0.01
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 20A pays the vacation days owed at termination. A captured entry uses Cap1 as days ×
    ''' SueldoDiario, or Cap2 as an amount. Otherwise the method pays the pending balance plus the
    ''' share earned since the last anniversary. On both paths the amount is fully taxable and added
    ''' to PGR1, and the resulting days may be passed on to concept 21.
    ''' </summary>
    Public Function p_20A_VacacionesProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        With mTRABAJADOR
            With mCONCEPTOS
                Try
                    If .Item("20A").Capturado Then
                        'Las capturadas, obviamente, no se calculan automáticamente
                        If .Item("20A").Cap1 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ElseIf .Item("20A").Cap2 <> 0 Then
                            .Item("20A").Total = .Item("20A").Cap2
                        Else
                            .Item("20A").Total = 0
                        End If
                        .Item("PGR1").Total += .Item("20A").Total
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    Else
                        'La calcula automáticamente, hay que determinar el total de vacaciones proporcional, tomando en cuenta el saldo y vacac.caidas
                        Dim mSALDO_DIAS_VAC As Double = CLS_TRABAJADORc.GetSaldoDiasVacaciones(mTRABAJADOR.Clave.Trim)
                        Dim mFechaUltimoAniversario As Date = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                        'Si la fecha de baja es menor a la fecha del ultimo aniversario,
                        'quiere decir que esta laborando en su año anterior al ultimo
                        'por lo que cae en vacaciones proporcionales
                        If mTRABAJADOR.FechaBaja < mFechaUltimoAniversario Then
                            ' Moves back one year so the count starts from the anniversary that
                            ' comes before FechaBaja.
                            mFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, mFechaUltimoAniversario)
                        End If
                        ' The + 1 makes both ends inclusive, so a FechaBaja on the anniversary
                        ' itself counts as 1 day.
                        Dim mDIAS_TRABAJADOS_VAC As Integer = DateDiff(DateInterval.Day,
                                                                       mFechaUltimoAniversario,
                                                                       mTRABAJADOR.FechaBaja) + 1
                        ' Example: PrestacionVacaciones 12 gives 12 / 365 per day. 146 days give
                        ' 4.8 days; adding a balance of 2 makes 6.8 days, and × SueldoDiario 400
                        ' gives 2720.
                        Dim mVAC_PROPORC As Double = mTRABAJADOR.PrestacionVacaciones / 365
                        Dim mDIAS_CAIDOS_VAC As Double = mSALDO_DIAS_VAC
                        mDIAS_CAIDOS_VAC += mVAC_PROPORC * mDIAS_TRABAJADOS_VAC
                        Dim mIMP_VAC_CAIDOS As Double = mDIAS_CAIDOS_VAC * mTRABAJADOR.SueldoDiario
                        ''Añadir vacaciones de favor
                        Dim mVACAC_FAVOR As Double = .Item("20A").Total


                        Dim mPRIMA_VAC_CAIDOS As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100
                        ' Cap1 is overwritten with the computed days so that concept 21 can take
                        ' them below.
                        .Item("20A").Cap1 = mDIAS_CAIDOS_VAC
                        .Item("20A").Total = mIMP_VAC_CAIDOS

                        .Item("PGR1").Total += mIMP_VAC_CAIDOS
                        .Item("20A").Exento = 0
                        .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                    End If
                    ' When concept 21 has no days and is not flagged, it takes 20A's Cap1 and is
                    ' flagged Capturado. p_21_PRIMA_VACACIONAL_FIN_ then takes its captured
                    ' branch, so this method must run before it, as ProcesarCalculoFiniquito does.
                    If mCONCEPTOS.Item("21").Cap1 = 0 And Not mCONCEPTOS.Item("21").Capturado Then
                        mCONCEPTOS.Item("21").Cap1 = .Item("20A").Cap1
                        mCONCEPTOS.Item("21").Capturado = True
                    End If
                Catch ex As Exception
                    MessageBox.Show("p_20A_VacacionesProporcion : " & ex.Message)
                End Try
            End With
        End With
    End Function
    ''' <summary>
    ''' Concept 21 has two paths. A flagged entry, including one flagged by
    ''' p_20A_VacacionesProporcion, goes to the captured routine, and an unflagged one goes to the
    ''' proportional routine. Both routines receive the same four collections.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        With mCONCEPTOSANUALES
                            If mCONCEPTOS.Item("21").Capturado Then
                                'Si se captura un valor diferente al 25% de lo normal
                                mCONCEPTOS.Item("21").Cap2 = 25
                                ' Cap2 is set to 25 whatever it held, so the captured routine
                                ' always receives 25 there.
                                p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            Else 'SI VACACIONES SI CAEN O SALDO EN FALSO, SE CALCULA LA PRIMA VACACIONAL
                                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)
                            End If
                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_FIN_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 30 counts days from the start of FechaBaja's year, or from FechaIngreso if later, up
    ''' to FechaBaja. Absences of types F, P, X and S are subtracted, and the result is multiplied
    ''' by PrestacionAguinaldo / 365 and SueldoDiario. The exempt part is capped at 30 exempt daily
    ''' figures, less the EX30 already accumulated this year. The taxable excess goes to PGR2, not
    ''' PGR1.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("30").Capturado Then
                    'Las capturadas, obviamente, no se calculan automáticamente
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' The start of the bonus year comes from the year of FechaBaja, not from the
                    ' system clock. Day and month are both 1, so the string reads the same under any
                    ' culture. If FechaBaja falls before it, the day count becomes zero.
                    Dim mFECHA_INICIAL As Date = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)
                    ' A worker hired during that year starts counting from FechaIngreso.
                    If mTRABAJADOR.FechaIngreso >= mFECHA_INICIAL Then
                        mFECHA_INICIAL = mTRABAJADOR.FechaIngreso
                    End If
                    Dim mFaltasInjusT As Integer = 0
                    Dim mSql_X As String
                    Dim mAusentismos_X As DataTable = mTRABAJADOR.GetAusentismos
                    If Not IsNothing(mAusentismos_X) Then
                        ' DataTable.Select date literals go between # signs in month/day/year
                        ' order, so the dates are formatted MM/dd/yyyy. Each matching row
                        ' subtracts one day.
                        mSql_X = "(fecha_ausentismo>=#" & Format(mFECHA_INICIAL, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('F','P','X','S'))"
                        mFaltasInjusT = mAusentismos_X.Select(mSql_X).Length
                    End If
                    ' Example: a start date 72 days before FechaBaja gives 72; 2 absences leave
                    ' 70, and the inclusive end adds 1 for 71.
                    Dim mDIAS_TRABAJADOS_AGUI As Integer = DateDiff(DateInterval.Day,
                                                                    mFECHA_INICIAL,
                                                                    mTRABAJADOR.FechaBaja)
                    mDIAS_TRABAJADOS_AGUI -= mFaltasInjusT
                    If mTRABAJADOR.FechaBaja >= mFECHA_INICIAL Then mDIAS_TRABAJADOS_AGUI += 1
                    If mTRABAJADOR.FechaBaja < mFECHA_INICIAL Then mDIAS_TRABAJADOS_AGUI = 0
                    ' Example: PrestacionAguinaldo 15 gives 15 / 365 per day, so 73 days give 3
                    ' days, and × SueldoDiario 400 gives 1200. The day count is an Integer, but
                    ' Cap1 stores the fractional days.
                    Dim mAGUI_PROPORC As Double = mTRABAJADOR.PrestacionAguinaldo / 365
                    Dim mDIAS_CAIDOS_AGUI As Integer = mDIAS_TRABAJADOS_AGUI
                    Dim mIMP_AGUI_CAIDOS As Double = mAGUI_PROPORC * mDIAS_CAIDOS_AGUI * mTRABAJADOR.SueldoDiario
                    .Item("30").Cap1 = mAGUI_PROPORC * mDIAS_CAIDOS_AGUI
                    .Item("30").Total = mIMP_AGUI_CAIDOS
                End If

                'Cálculo de exentos y gravados
                Dim mEXENTOS As Double = IIf(.Item("30").Exento_UMA,
                                             gPARAMS02.UMA_Diario * 30,
                                             gPARAMS02.SalarioMinimoDf * 30
                                             )
                '--Saldo anual, La idea es que si en el mes de Enero paso la UMA
                '--de Julio sus Exentos se resetean, si su UMA permanece entonces
                '--Sus Exentos son el saldo de la UMA - El Saldo
                mEXENTOS -= mANUALES.Item("EX30").AcumuladoAnual
                'Me aseguro que solo obtendré positivos
                mEXENTOS = IIf(mEXENTOS < 0, 0, mEXENTOS)
                '-----------------------------
                If .Item("30").Total > mEXENTOS Then
                    ' The cap here is 30 times the daily figure chosen by Exento_UMA, reduced by
                    ' EX30's annual accumulation and floored at 0. Example: a cap of 3000 with
                    ' 1000 already exempt leaves 2000, so a Total of 2500 gives EX30 2000 and
                    ' sends 500 to PGR2.
                    .Item("EX30").Total = mEXENTOS
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTOS
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' Total fits in what remains of the cap, so all of it is exempt and the PGR2
                    ' addition is zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32 handles settlement key F05 apart: it uses the concept's Cap3 as the daily rate
    ''' instead of SueldoDiario and ignores the Capturado flag. For other keys, a captured entry
    ''' uses Cap1 days, or Cap2 or Cap3 as an amount. Otherwise the first non-zero settlement figure
    ''' is used, in the order AntiguedadMonto, IndemnizacionMeses, IndeminizacionDias,
    ''' AntiguedadDias. No exempt or taxable split is made here.
    ''' </summary>
    Public Function p_32_Indemnizacion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("32")

            If mCONCEPTO.Capturado And mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            ElseIf mFINIQUITO.ClaveFiniquito <> "F05" Then
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    ' A fixed amount has Cap1 computed back as days at SueldoDiario. Example:
                    ' 30000 / 500 gives 60 days. If all four figures are zero, the concept is left
                    ' as it was.
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    ' Days come from IndemnizacionMeses at 30 per month. Example: 3 months give 90
                    ' days, × SueldoDiario 500 = 45000.
                    mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario
                End If
            ElseIf mFINIQUITO.ClaveFiniquito = "F05" Then
                ' Example for F05: Cap3 250 with IndeminizacionDias 90 gives a Total of 22500.
                ' With AntiguedadMonto 25000 instead, Cap1 is 25000 / 250 = 100 days.
                If mFINIQUITO.AntiguedadMonto <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadMonto / mCONCEPTO.Cap3
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadMonto
                ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                    mCONCEPTO.Total = mFINIQUITO.IndemnizacionMeses * 30 * mCONCEPTO.Cap3
                ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.IndeminizacionDias
                    mCONCEPTO.Total = mFINIQUITO.IndeminizacionDias * mCONCEPTO.Cap3
                ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                    mCONCEPTO.Cap1 = mFINIQUITO.AntiguedadDias
                    mCONCEPTO.Total = mFINIQUITO.AntiguedadDias * mCONCEPTO.Cap3
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_32_Indemnizacion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32A pays AntiguedadDias days per year of Antiguedad at SueldoDiario, unless a
    ''' captured Cap1 or Cap2 amount is given. On both paths the whole Total is taxable and added to
    ''' PGR3.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_20_DIAS_AÑO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            With mCONCEPTOS
                '------UMA/SA------'
                Dim mSUELDO_EXENTO As Double = IIf(mCONCEPTOS.Item("32A").AplicaUma = "SI",
                                           gPARAMS02.UMA_Diario,
                                           gPARAMS02.SalarioMinimoDf)
                '------------------'
                If mCONCEPTOS.Item("32A").Capturado Then
                    If mCONCEPTOS.Item("32A").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap1
                    ElseIf mCONCEPTOS.Item("32A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32A").Total = mCONCEPTOS.Item("32A").Cap2
                    Else
                        mCONCEPTOS.Item("32A").Total = 0
                    End If
                Else
                    ' The / 365 and × 365 cancel, so Cap1 is AntiguedadDias × Antiguedad. Example:
                    ' 20 days per year with Antiguedad 3 give 60 days, and × SueldoDiario 400
                    ' gives 24000.
                    mCONCEPTOS.Item("32A").Cap1 = (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS.Item("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
                ' PGR3 receives the Total with +=, so each call adds again to whatever PGR3
                ' already holds.
                .Item("PGR3").Total += .Item("32A").Total
                mCONCEPTOS.Item("32A").Exento = 0
                mCONCEPTOS.Item("32A").Gravado = mCONCEPTOS.Item("32A").Total - mCONCEPTOS.Item("32A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32A_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B is set only from a captured Cap1, taken as the amount. When the entry is not
    ''' flagged, its Total is left unchanged.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 33 pays PrimaAntiguedad days per year of Antiguedad at SueldoDiario, capped at twice
    ''' the exempt daily figure. AplicaUma "SI" makes that figure UMA_Diario; any other value makes
    ''' it SalarioMinimoDf. Nothing is added to a PGR accumulator or split into Exento/Gravado here.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            '------UMA/SA------'
            Dim mSUELDO_EXENTO As Double = IIf(mCONCEPTOS.Item("33").AplicaUma = "SI",
                                               gPARAMS02.UMA_Diario,
                                               gPARAMS02.SalarioMinimoDf)
            '------------------'
            If mCONCEPTOS.Item("33").Capturado Then
                If mCONCEPTOS.Item("33").Cap1 <> 0 Then
                    ' Example: an exempt daily figure of 100 caps the rate at 200. SueldoDiario
                    ' 300 exceeds it, so Cap1 12 gives 12 × 200 = 2400; SueldoDiario 150 would
                    ' give 1800.
                    If mTRABAJADOR.SueldoDiario > mSUELDO_EXENTO * 2 Then
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * (mSUELDO_EXENTO * 2)
                    Else
                        mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap1 * mTRABAJADOR.SueldoDiario
                    End If
                ElseIf mCONCEPTOS.Item("33").Cap2 <> 0 Then
                    mCONCEPTOS.Item("33").Total = mCONCEPTOS.Item("33").Cap2
                Else
                    mCONCEPTOS.Item("33").Total = 0
                End If
            Else
                ' Example: the capped rate 200 with PrimaAntiguedad 12 and Antiguedad 5 gives 200
                ' × 12 × 5 = 12000. Cap1 keeps the days per year, 12, not the total days.
                If mTRABAJADOR.SueldoDiario > mSUELDO_EXENTO * 2 Then
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mSUELDO_EXENTO * 2 * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                Else
                    mCONCEPTOS.Item("33").Cap1 = mFINIQUITO.PrimaAntiguedad
                    mCONCEPTOS.Item("33").Total = mTRABAJADOR.SueldoDiario * mFINIQUITO.PrimaAntiguedad * mTRABAJADOR.Antiguedad
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 44 pays out balance 54 plus this run's concept 42 amount, all exempt, and sets EX44.
    ''' p_44A_LiquidacionFondoAhorroEmpresa then adds to EX44, so this method must run first.
    ''' </summary>
    Public Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO = .Item("44")
                If mCONCEPTO.Capturado Then
                    ' Captured values are tried in the order Cap1, Cap2, Cap3, and the first
                    ' non-zero one becomes Total.
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                    mCONCEPTO.Exento = mCONCEPTO.Total
                    ' EX44 is assigned rather than added to, which resets it before p_44A adds
                    ' onto it.
                    .Item("EX44").Total = mCONCEPTO.Exento
                Else
                    'es la resta del mismo rembolso de Fondo
                    If mSALDOS("54") IsNot Nothing Then
                        ' mSALDOS returns Nothing for a missing code, which the check above
                        ' handles. Without a 54 balance, Total and Exento keep their prior values
                        ' and the concept 42 amount is added to them.
                        mCONCEPTO.Total = mSALDOS("54").Saldo
                        mCONCEPTO.Exento = mSALDOS("54").Saldo
                    End If
                    ' Concept 42 must already be computed; ProcesarCalculoFiniquito calls
                    ' p_42_FondoAhorro just before this.
                    mCONCEPTO.Total += .Item("42").Total 'El fondo de ahorro del trabajador lo correcto es ser mas la deducción
                    mCONCEPTO.Exento += .Item("42").Total
                    .Item("EX44").Total = mCONCEPTO.Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 44A mirrors concept 44 but uses balance 54A. It adds its exempt amount onto the EX44
    ''' that p_44 set, so EX44 ends as the sum of both.
    ''' </summary>
    Public Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO = .Item("44A")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                    mCONCEPTO.Exento = mCONCEPTO.Total
                    .Item("EX44").Total += mCONCEPTO.Exento
                Else
                    'es la resta del mismo rembolso de Fondo
                    If mSALDOS("54A") IsNot Nothing Then
                        mCONCEPTO.Total = mSALDOS("54A").Saldo
                        mCONCEPTO.Exento = mSALDOS("54A").Saldo
                    End If
                    ' The same concept 42 Total that p_44 adds is added here as well.
                    mCONCEPTO.Total += .Item("42").Total 'El fondo de ahorro del trabajador lo correcto es ser mas la deducción
                    mCONCEPTO.Exento += .Item("42").Total
                    .Item("EX44").Total += mCONCEPTO.Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 45 runs when the two GetTrabajadorVigente lookups for MesAcumula give a non-zero
    ''' sum. It is SueldoDiario × that sum × a rate chosen by the first letter of TipoTrabajador.
    ''' The result is capped at 30 exempt daily figures and rounded to a whole amount. A captured
    ''' Cap1 replaces the formula but is still capped and rounded.
    ''' </summary>
    Public Function p_45_ValesDespensa_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        'DETERMINAR SI AÚN ESTA VIGENTE, OBTENER LA INCAPACIDAD
                        Dim mAUSENTE_X As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        mAUSENTE_X += CLS_TRABAJADORc.GetTrabajadorVigenteMesActual(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        ' A zero sum skips the whole calculation and leaves concept 45's Total as
                        ' it was.
                        If mAUSENTE_X <> 0 Then
                            '------UMA/SA------'
                            Dim mSUELDO_EXENTO As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA,
                                                       gPARAMS02.UMA_Diario,
                                                       gPARAMS02.SalarioMinimoDf) * 30
                            ' Math.Round with 0 digits rounds halves to the nearest even number,
                            ' so a cap of 3001.5 becomes 3002 and 3000.5 becomes 3000.
                            mSUELDO_EXENTO = Math.Round(mSUELDO_EXENTO, 0)
                            '------------------'
                            Dim mRDR_DESP As Integer = CInt(mAUSENTE_X)
                            Dim mVALES_TOTAL As Double = 0
                            Dim mIMPORTE_DIARIO As Double
                            .Item("45").Total = 0

                            If .Item("45").Capturado Then
                                mVALES_TOTAL = .Item("45").Cap1
                            ElseIf Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                ' A TipoTrabajador starting with "S" uses ValesDespensaSp; any
                                ' other uses ValesDespensaCp. Both act as a fraction of
                                ' SueldoDiario per counted day. Example: SueldoDiario 400, a count
                                ' of 30 and a rate of 0.1 give 1200, which stays 1200 under a cap
                                ' of 3000.
                                mIMPORTE_DIARIO = gPARAMS02.ValesDespensaSp
                                mVALES_TOTAL = mTRABAJADOR.SueldoDiario * mRDR_DESP * mIMPORTE_DIARIO
                            Else
                                mIMPORTE_DIARIO = gPARAMS02.ValesDespensaCp
                                mVALES_TOTAL = mTRABAJADOR.SueldoDiario * mRDR_DESP * mIMPORTE_DIARIO
                            End If
                            If mVALES_TOTAL > mSUELDO_EXENTO Then mVALES_TOTAL = mSUELDO_EXENTO
                            ' Rounding goes by the fraction: above .5 rounds up, and .5 or below
                            ' is truncated. Example: 1234.6 becomes 1235, and 1234.5 becomes 1234.
                            If mVALES_TOTAL - Decimal.Truncate(CDec(mVALES_TOTAL)) > 0.5 Then
                                mVALES_TOTAL = Decimal.Truncate(CDec(mVALES_TOTAL)) + 1
                            Else
                                mVALES_TOTAL = Decimal.Truncate(CDec(mVALES_TOTAL))
                            End If
                            .Item("45").Total = mVALES_TOTAL
                            ' The cap is a whole number and Total was capped before rounding, so
                            ' rounding cannot lift it over the cap. mEXENTOS therefore equals
                            ' Total, and the PGR1 addition below is zero.
                            Dim mEXENTOS As Double = IIf(.Item("45").Total <= mSUELDO_EXENTO, .Item("45").Total, mSUELDO_EXENTO)
                            .Item("EX49").Total = mEXENTOS
                            ' EXEN is added to with +=, so it builds up across calls.
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                            .Item("49").Exento = mEXENTOS
                            .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_FIN (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Y takes a captured Cap1, Cap2 or Cap3, in that order; otherwise it takes the
    ''' balance of code 64.
    ''' </summary>
    Public Function p_49Y_LiquidacionCajaAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO = .Item("49Y")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    'Verificar si tom el concepto 49Y o si ya ha sido cubiertos sus ahorros
                    If mSALDOS("64") IsNot Nothing Then
                        ' When no 64 balance exists, Total is left unchanged.
                        mCONCEPTO.Total = mSALDOS("64").Saldo
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_49Y_LiquidacionCajaAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 49Z has no formula: only a captured value sets Total, and an unflagged entry is left
    ''' unchanged.
    ''' </summary>
    Public Function p_49Z_LiquidacionInteresesCaja(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO = .Item("49Z")
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LiquidacionInteresesCaja : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes monthly income tax into concept 51 or 51A; ProcesarCalculoFiniquito selects it when
    ''' ISPTProyectaPeriodo is 3. The current PGR1 is projected over the remaining sequences of the
    ''' month and added to the month's accumulated PGR1. The tax and credit come from the tables for
    ''' that base, less what IMP1 and CRED already accumulated, and are spread back over the same
    ''' number of sequences. Being Overridable, a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Example: SecuenciasMes 2 and SecuenciaActual 1 give 2 sequences. A current
                    ' sequence past the last would give 0 or less and is forced to 1, so the
                    ' divisions below never divide by zero.
                    Dim mMESESCALCULO As Integer = (mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual) + 1
                    If mMESESCALCULO <= 0 Then mMESESCALCULO = 1
                    Dim mBASE_CALCULO As Double
                    If .Item("PGR1").Capturado Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        mBASE_CALCULO = .Item("PGR1").Total
                    Else
                        ' Example: a PGR1 of 5000 over 2 sequences plus 3000 already accumulated
                        ' gives a base of 13000. A flagged PGR1 uses Cap1 as the full base, with
                        ' no projection or accumulation.
                        mBASE_CALCULO = ((.Item("PGR1").Total * mMESESCALCULO) + mANUALES.Item("PGR1").AcumuladoMensual)
                    End If
                    'ANUALES PROYECTADO
                    Dim mTABLA_IMPUESTOS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBASE_CALCULO)
                    Dim mTABLA_SUBSIDIO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBASE_CALCULO)
                    Dim mTABLA_CREDITO As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBASE_CALCULO)

                    '7.- Impuesto
                    Dim mLIM_INF As Double
                    Dim mCUOT_FIJ As Double
                    Dim mEXED As Double
                    Dim mEXED_MONTO As Double
                    Dim mTOTAL_IMPUESTO As Double

                    '8.- Credito
                    Dim mTOTAL_CREDITO As Double

                    '9.- Impuesto Mensual 
                    Dim mIMPUESTO_MENSUAL As Double

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        ' Tax is (base − LimiteInferior) × Excedente% + CuotaFija, less the IMP1
                        ' already accumulated this month. Example: base 13000, lower limit 10000,
                        ' 20% and a fixed 1000 give 1600; minus 400 accumulated leaves 1200.
                        mLIM_INF = mTABLA_IMPUESTOS.LimiteInferior
                        mCUOT_FIJ = mTABLA_IMPUESTOS.CuotaFija
                        mEXED = mTABLA_IMPUESTOS.Excedente / 100
                        mEXED_MONTO = (mBASE_CALCULO - mLIM_INF) * mEXED
                        mTOTAL_IMPUESTO = mEXED_MONTO + mCUOT_FIJ

                        .Item("IMP1").Total = mTOTAL_IMPUESTO - mANUALES.Item("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ' The credit is the table's CuotaFija for the base, less the CRED already
                        ' accumulated.
                        mTOTAL_CREDITO = mTABLA_CREDITO.CuotaFija
                        .Item("CRED").Total = mTOTAL_CREDITO - mANUALES.Item("CRED").AcumuladoMensual
                    End If
                    ' The net and both parts are divided by the number of sequences. Example: IMP1
                    ' 1200 and CRED 200 over 2 give IMP1 600, CRED 100 and a net of 500.
                    mIMPUESTO_MENSUAL = (.Item("IMP1").Total - .Item("CRED").Total) / mMESESCALCULO
                    .Item("IMP1").Total = .Item("IMP1").Total / mMESESCALCULO
                    .Item("CRED").Total = .Item("CRED").Total / mMESESCALCULO
                    ' A positive net goes to 51; a zero or negative net goes to 51A.
                    If mIMPUESTO_MENSUAL > 0 Then
                        .Item("51").Total = mIMPUESTO_MENSUAL
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = mIMPUESTO_MENSUAL
                    End If
                    ' A non-zero 51A from the step above clears both 51 and 51A. The automatic
                    ' path therefore gives either a positive 51 or nothing, and only a captured
                    ' value can put an amount in 51A.
                    If .Item("51A").Total <> 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                    ' A flagged 51 takes the first non-zero of Cap1, Cap2 and Cap3 and zeroes 51A.
                    ' If all three are zero, its computed Total stays.
                    If .Item("51").Capturado Then
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        .Item("51A").Total = 0
                    End If
                    ' 51A is checked after 51, so when both are flagged, 51A's captured value is
                    ' used and 51 ends at zero.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                        .Item("51").Total = 0
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 53 deducts the same amount concept 45 paid, unless a captured Cap1 is given, so
    ''' p_45_ValesDespensa_FIN must run first.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("53").Capturado Then
                    .Item("53").Total = .Item("53").Cap1
                Else
                    .Item("53").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function
    Public Function d_54B_DevFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            'Rembolso Fondo del trabajador del finiquito total del año
            'este concepto es el que se le DEVUELVE de su aportación al trabajador
            Dim mEXENTOS As Double = mANUALES.Item("54B").AcumuladoAnual
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("54B")
            With mCONCEPTOS
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    If mSALDOS("54") IsNot Nothing Then
                        ' Example: balance 54 of 5000, balance 54A of 4000, concept 42 of 200 and
                        ' 1000 already accumulated give 5000 + 4000 + 400 − 1000 = 8400. A missing
                        ' 54A counts as 0, and a missing 54 leaves Total unchanged.
                        mCONCEPTO.Total = mSALDOS("54").Saldo + If(mSALDOS("54A") IsNot Nothing, mSALDOS("54A").Saldo, 0) + (.Item("42").Total * 2) - mEXENTOS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54B_DevFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' DVIG uses Cap1 when the entry is flagged or Cap1 is non-zero. Otherwise it is DiasTrabajados
    ''' less DVAC, limited to 15 in the settlement month when PagoConfianza is on and the worker
    ''' type is not "SA". DVAC must be computed first, and the result is floored at 0.
    ''' </summary>
    Public Function c_DVIG_DiasTrabajados_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A non-zero Cap1 counts as captured even when the flag is not set.
                    If .Item("DVIG").Cap1 <> 0 Or .Item("DVIG").Capturado Then
                        .Item("DVIG").Total = .Item("DVIG").Cap1
                    Else
                        'Pago de confianza: solo carga los 15 en el mes de finiquito
                        If gPARAMS02.PagoConfianza Then
                            ' Comparison binds tighter than Not in Visual Basic, so the test reads
                            ' as "type is not SA, and the month is the settlement month".
                            If Not mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin Then
                                ' Example: a 30-day period, 20 days worked and DVAC 2 give 15 − 2
                                ' = 13. With 12 days worked, the else branch gives 10.
                                If mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                    .Item("DVIG").Total = 15 - .Item("DVAC").Total
                                Else
                                    .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                                End If
                            Else
                                .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                            End If
                        Else
                            .Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - .Item("DVAC").Total
                        End If
                    End If

                    If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts the absence rows of types F, I, O, P, R, S and PE dated within the period's cut-off
    ''' range and stores the count in DAUS. It subtracts that count from DVIG, which must already
    ''' hold its value, and floors DVIG at 0.
    ''' </summary>
    Public Function c_DAUS_DiasAusentismos_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Debe de hacerse en lógica de validación con el manejo de las fechas en
            'puestos de trabajo, para evitar conflictos con los ausentismos
            With mCONCEPTOS
                With mPERIODO
                    Dim mMES_X As Integer = CInt(.FechaCorteFinal.Month.ToString) - 1
                    Dim mANIO_X As Integer = CInt(.FechaCorteFinal.Year.ToString)
                    If mMES_X <= 0 Then
                        mMES_X = 12
                        mANIO_X -= 1
                    End If
                    Dim mFECHA_Inicial As Date = New Date(mANIO_X, mMES_X, 23)
                    Dim mFECHA_Final As Date = New Date(.FechaCorteFinal.Year, .FechaCorteFinal.Month, 22)
                End With
                With mTRABAJADOR
                    Dim mFALTASINJU As Integer = 0
                    Dim mSql_X As String
                    Dim mAusentismos_X As DataTable = .GetAusentismos
                    If Not IsNothing(mAusentismos_X) Then
                        ' The range runs from FechaCorteInicial to FechaCorteFinal, both ends
                        ' inclusive.
                        mSql_X = "(fecha_ausentismo>=#" & Format(mPERIODO.FechaCorteInicial, "MM/dd/yyyy") & "#) AND " & _
                                "(fecha_ausentismo<=#" & Format(mPERIODO.FechaCorteFinal, "MM/dd/yyyy") & "#) AND " & _
                                "(tipo_ausentismo IN ('F','I','O','P','R','S','PE'))"
                        mFALTASINJU = mAusentismos_X.Select(mSql_X).Length
                    End If

                    'El concepto de dias ausentismos automaticos estara controlado por una forma en el cual se seleccionan las incapacidades
                    'configuradas como ausentismos, tendrá que preguntarse que forma de pago, por proyección o hasta la fecha
                    With mCONCEPTOS
                        ' DAUS is replaced rather than added to, but DVIG is reduced again each
                        ' time the method runs.
                        .Item("DAUS").Total = 0
                        .Item("DAUS").Total = mFALTASINJU
                        .Item("DVIG").Total -= .Item("DAUS").Total
                        If .Item("DVIG").Total < 0 Then .Item("DVIG").Total = 0
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DAUS_DiasAusentismos_FIN: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Net pay TOTA is PERC − DEDU, rounded to a whole amount. The difference goes to REDO and is
    ''' added to DEDU, so PERC − DEDU still equals the rounded TOTA.
    ''' </summary>
    Public Function c_TOTA_NOMINA_EN_EFECTIVO_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("TOTA").Total = .Item("PERC").Total - .Item("DEDU").Total
                ' Math.Round rounds halves to even. Example: 8000.37 becomes 8000 with REDO 0.37;
                ' 8000.62 becomes 8001 with REDO −0.38, which lowers DEDU; 8000.5 becomes 8000
                ' with REDO 0.5.
                Dim mTOTAL_ENTERO As Double = Math.Round(.Item("TOTA").Total, 0)
                Dim mREDONDEO As Double = .Item("TOTA").Total - mTOTAL_ENTERO
                mREDONDEO = Math.Round(mREDONDEO, 2)
                .Item("REDO").Total = mREDONDEO
                .Item("TOTA").Total = mTOTAL_ENTERO
                .Item("DEDU").Total += .Item("REDO").Total
            End With
        Catch ex As Exception
            MessageBox.Show("c_TOTA_NOMINA_EN_EFECTIVO_FIN : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Wraps EXENTOS_INDEMNIZACION_G_ in its own error handler, so a failure there is shown in a
    ''' message and not passed on to the driver.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function


#End Region
    ''' <summary>
    ''' Runs the whole settlement calculation for one worker in a fixed order that later steps
    ''' depend on: day counters, each perception, the gravado totals, tax, deductions, provisions
    ''' and net. mCONCEPTOS carries every result between steps. LiqPrestamos is passed only to
    ''' fnAplicaSaldoSyDeducciones.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try
            ' The day counters run first, ahead of every perception, and c_DVAC_DiasDeVacaciones
            ' runs before c_DVIG_DiasTrabajados.
            c_DIASF_DiasFaltaInjustificada(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASO_DiasPermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASP_DiasPermisoSinSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASR_DiasRetardo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASS_DiasSuspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasDeAusentismos(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASC_DiasPermisoConSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DiasDeDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIASX_DiasDescansoXVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVAC_DiasDeVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DNOM_DiasDeNomina(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02A_FaltaInjust(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02B_IncapEG(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02C_IncapMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02D_IncapRT(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02E_PermisoSolidario(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02F_PermisoSSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02G_Retardos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02H_Suspendido(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_02I_PermisoCSueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_03_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_05_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_06_Destajos(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_07_NivelacionPuesto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_08_DescDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_GRATIFICACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_EVENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16B_PMOMES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_20A runs before p_21 because it may fill concept 21's Cap1 and flag it.
            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_COMPENSACION_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_FONDO_FIJO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_INCENTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept 30 adds its taxable part to PGR2 rather than PGR1.
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concepts 32, 32A, 32B and 33 are all set before c_EXENTOS_INDEMNIZACION_ runs at the
            ' end of this group.
            p_32_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_20_DIAS_AÑO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' p_42_FondoAhorro comes before both fund liquidations, which add concept 42's Total.
            ' p_44 must come before p_44A because it resets EX44.
            p_42_FondoAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_44_LiquidacionFondoAhorroTrabajador(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            p_44A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            ' Concept 45 is set here and copied by d_53_VALES_DESPENSA_FIN later in the deduction
            ' group.
            p_45_ValesDespensa_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_49Z_LiquidacionInteresesCaja(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_49Y_LiquidacionCajaAhorro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_56B_RembolsoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)

            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' ISPTProyectaPeriodo chooses the tax method, with 3 selecting this class's projected
            ' version. Any value other than 1, 2 or 3 leaves tax uncomputed by this block.
            Select Case gPARAMS02.ISPTProyectaPeriodo
                Case 1
                    d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 2
                    d_51_ISPT_Proyecta(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
                Case 3
                    d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            End Select
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_51C_AJUSTE_CREDITO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_53_VALES_DESPENSA_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58_CUOTA_SINDICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_58A_CUOTA_INSCRIP_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_59_COMEDOREMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60A_SEGVIDAMONT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_61_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PERC is computed a second time here, after the tax, deduction and provision steps.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_REDO_REDONDEO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            MessageBox.Show("ProcesarCalculoFiniquito : " & ex.Message)
            ' The individual methods show their errors and continue, but the driver rethrows after
            ' its message, so the caller sees the failure. Throw without an argument keeps the
            ' original stack trace.
            Throw
        End Try
    End Sub
End Class

End Namespace
