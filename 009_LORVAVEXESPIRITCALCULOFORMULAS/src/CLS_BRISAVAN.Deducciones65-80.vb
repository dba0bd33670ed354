' Computes the per-period amounts of the deduction concepts keyed 65 through 80 for one worker.
' Each method writes the Total of the matching entry in the concept collection it receives, and
' the 67/67A methods also write Saldo. Most methods take the first nonzero of the captured values
' Cap1, Cap2 and Cap3. A few instead derive the amount from other concepts' totals, the worker's
' credit data, bimester or annual accumulations, or gPARAMS02 parameters. Those few read totals
' that must already be computed: 65 before 65A, 42 before 67/67A, 45 before 68, and PERC, 51, 51A,
' 52 and NOGR before 72. Every method catches its own exceptions, shows them in a MessageBox and
' returns Nothing, and Option Strict Off allows implicit narrowing such as Double totals into
' Integer day counts.
Option Strict Off
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02

Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO


    ''' <summary>
    ''' Charges the bimester amount gPARAMS02.PolizaSeguroInfonavit in installments while concept 65
    ''' is being deducted. A captured value takes priority. Otherwise each period adds
    ''' PolizaSeguroInfonavit / PeriodosBimestre, capped so the charge never takes the bimester
    ''' accumulation past the parameter, and the bimester's last period charges whatever remains.
    ''' Concept 65 must already hold this period's Total.
    ''' </summary>
    Public Function d_65A_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    With mANUALES
                        ' For a captured entry, the first nonzero of Cap1, Cap2 and Cap3 wins.
                        ' When all three are zero, the final Else assigns Cap1, which is then
                        ' zero, so Total becomes 0.
                        If mCONCEPTOS.item("65A").Capturado Then
                            If mCONCEPTOS.item("65A").Cap1 <> 0 Then
                                mCONCEPTOS.item("65A").Total = mCONCEPTOS.item("65A").Cap1
                            ElseIf mCONCEPTOS.item("65A").Cap2 <> 0 Then
                                mCONCEPTOS.item("65A").Total = mCONCEPTOS.item("65A").Cap2
                            ElseIf mCONCEPTOS.item("65A").Cap3 <> 0 Then
                                mCONCEPTOS.item("65A").Total = mCONCEPTOS.item("65A").Cap3
                            Else
                                mCONCEPTOS.item("65A").Total = mCONCEPTOS.item("65A").Cap1
                            End If
                        ElseIf mCONCEPTOS.item("65").Total > 0 And .item("65A").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                            ' At the bimester's closing period the whole remainder is charged,
                            ' absorbing any rounding left by earlier installments; with a
                            ' parameter of 15 and 12.5 accumulated, 2.5 is charged.
                            If mPERIODO.IsBimestreFin Then
                                mCONCEPTOS.item("65A").Total = gPARAMS02.PolizaSeguroInfonavit - .item("65A").AcumuladoBimestral
                            Else
                                ' This is the even share per period of the bimester; a parameter
                                ' of 15 over 4 periods gives 3.75. The / operator is floating
                                ' division, so fractional shares are kept.
                                Dim Prov_INFONAVIT = gPARAMS02.PolizaSeguroInfonavit / mPERIODO.PeriodosBimestre
                                ' The share is charged only if the accumulation stays at or below
                                ' the parameter. With 12 accumulated, 12 + 3.75 = 15.75 exceeds
                                ' 15, so only the remaining 3 is charged.
                                If .item("65A").AcumuladoBimestral + Prov_INFONAVIT <= gPARAMS02.PolizaSeguroInfonavit Then
                                    mCONCEPTOS.item("65A").Total = Prov_INFONAVIT
                                Else
                                    mCONCEPTOS.item("65A").Total = gPARAMS02.PolizaSeguroInfonavit - .item("65A").AcumuladoBimestral
                                End If
                            End If
                        Else
                            ' Reached when 65 is not captured and either concept 65 is not
                            ' positive or the bimester amount is already fully accumulated, so
                            ' nothing is charged.
                            mCONCEPTOS.item("65A").Total = 0

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            ' Errors are only shown to the user. The method then returns normally, and any Total
            ' assigned before the failure stays in the collection.
            MessageBox.Show("d_65A_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 65B only when the concept was captured, taking the first nonzero of Cap1, Cap2 and
    ''' Cap3. When it was not captured, or all three are zero, Total keeps whatever value it already
    ''' had. d_65B_GAFETES_ writes the same 65B entry without the Capturado check.
    ''' </summary>
    Function d_65B_AJUSTE_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("65B").Capturado Then
                    If .item("65B").Cap1 <> 0 Then
                        .item("65B").Total = .item("65B").Cap1
                    ElseIf .item("65B").Cap2 <> 0 Then
                        .item("65B").Total = .item("65B").Cap2
                    ElseIf .item("65B").Cap3 <> 0 Then
                        .item("65B").Total = .item("65B").Cap3
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_AJUSTE_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes concept 65 from the worker's TipoCredito and ValorCredito. Types 1 and 4 apply a
    ''' percentage of the integrated salary, type 2 prorates a 30-day amount over DiasVivirgente,
    ''' and type 3 spreads a bimester amount based on gPARAMS02.SalarioMinimoDf over the bimester's
    ''' days. A captured entry overrides all of this, and any other credit type leaves Total
    ''' unchanged.
    ''' </summary>
    Public Function d_65_CREDITO_INFONAVIT_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim ImporteInfonavit As Double
                        Dim DiasVivirgente As Integer

                        ' Inside With mPERIODO this reads the period's Dias, but the next line
                        ' overwrites it, so only the date difference is kept.
                        DiasVivirgente = .Dias
                        ' Counts the days from the period start to the worker's FechaBaja
                        ' inclusively; a start on the 1st and a FechaBaja on the 10th gives
                        ' DateDiff 9, plus 1 = 10.
                        DiasVivirgente = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mTRABAJADOR.FechaBaja) + 1


                        ' The DAUS and DINCAP day totals are subtracted, so 10 days less 1 and 2
                        ' leaves 7. Because the target is Integer, any fractional result is
                        ' rounded on assignment.
                        DiasVivirgente = DiasVivirgente - mCONCEPTOS.item("DAUS").Total - mCONCEPTOS.item("DINCAP").Total

                        ' DIAS is subtracted here and added back in the type 3 formula, so that
                        ' formula effectively uses the worker's DiasTrabajados plus DPEND.
                        Dim DiasTrabajados As Integer = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.item("DIAS").Total

                        ' A captured 65 uses Cap1 only. Cap2 and Cap3 are ignored, and a zero Cap1
                        ' sets Total to 0.
                        If mCONCEPTOS.item("65").Capturado Then
                            If mCONCEPTOS.item("65").Cap1 <> 0 Then
                                mCONCEPTOS.item("65").Total = mCONCEPTOS.item("65").Cap1
                            Else
                                mCONCEPTOS.item("65").Total = 0
                            End If
                        Else

                            ' ValorCredito is read as a percentage; 20 with an integrated salary
                            ' of 500 and 7 days across DVIG, DPEND and DIAS gives 20 × (500 × 7) /
                            ' 100 = 700.
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                mCONCEPTOS.item("65").Total = mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * (mCONCEPTOS.item("DVIG").Total + mCONCEPTOS.item("DPEND").Total + mCONCEPTOS.item("DIAS").Total)) / 100
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Equivalent to ValorCredito × DiasVivirgente / 30; with 3000 and
                                ' 10 days, 30 / 10 = 3 and 3000 / 3 = 1000. The / operator yields
                                ' a Double even for Integer operands, so zero days gives an
                                ' infinite divisor and a result of 0 rather than an exception.
                                mCONCEPTOS.item("65").Total = mTRABAJADOR.ValorCredito / (30 / DiasVivirgente)
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then

                                ImporteInfonavit = gPARAMS02.SalarioMinimoDf
                                Dim DiasBi As Integer

                                ' DiasBimestre_ receives the period's start date, and its result
                                ' is the divisor that turns the bimester amount into a daily one.
                                DiasBi = DiasBimestre_(mPERIODO.FechaInicial)

                                ' Evaluated left to right as ((SalarioMinimoDf × ValorCredito × 2)
                                ' / DiasBi) × days. With 100, 30 and 61 bimester days, the daily
                                ' amount is 6000 / 61 ≈ 98.36, and 7 days give about 688.52.
                                mCONCEPTOS.item("65").Total = ImporteInfonavit * mTRABAJADOR.ValorCredito * 2 / DiasBi * (DiasTrabajados + mCONCEPTOS.item("DPEND").Total + mCONCEPTOS.item("DIAS").Total)

                            End If
                        End If
                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("d_65_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fills 65B from the first nonzero of Cap1, Cap2 and Cap3 whether or not it was captured, and
    ''' leaves Total unchanged when all three are zero. It shares the 65B entry with
    ''' d_65B_AJUSTE_CREDITO_INFONAVIT_, so if both run, the later one decides the value.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("65B").Cap1 <> 0 Then
                    .item("65B").Total = .item("65B").Cap1
                ElseIf .item("65B").Cap2 <> 0 Then
                    .item("65B").Total = .item("65B").Cap2
                ElseIf .item("65B").Cap3 <> 0 Then
                    .item("65B").Total = .item("65B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cap1 is a number of days priced at the worker's daily salary, while Cap2 and Cap3 are
    ''' amounts taken as they are. When all three are zero, Total is not touched.
    ''' </summary>
    Public Function d_65C_DIAS_PAGADOS_EXE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR

                    If mCONCEPTOS.item("65C").Cap1 <> 0 Then
                        ' Inside With mTRABAJADOR, .SueldoDiario is the worker's, so 3 days at 250
                        ' give 750.
                        mCONCEPTOS.item("65C").Total = mCONCEPTOS.item("65C").Cap1 * .SueldoDiario
                    ElseIf mCONCEPTOS.item("65C").Cap2 <> 0 Then
                        mCONCEPTOS.item("65C").Total = mCONCEPTOS.item("65C").Cap2
                    ElseIf mCONCEPTOS.item("65C").Cap3 <> 0 Then
                        mCONCEPTOS.item("65C").Total = mCONCEPTOS.item("65C").Cap3
                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DIAS_PAGADOS_EXE_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the captured-amount rule to 65D: the first nonzero of Cap1, Cap2 and Cap3 becomes
    ''' Total. When all three are zero, the previous Total is not reset here.
    ''' </summary>
    Public Function d_65D_CLASES_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("65D").Cap1 <> 0 Then
                    .item("65D").Total = .item("65D").Cap1
                ElseIf .item("65D").Cap2 <> 0 Then
                    .item("65D").Total = .item("65D").Cap2
                ElseIf .item("65D").Cap3 <> 0 Then
                    .item("65D").Total = .item("65D").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_65D_CLASES_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture rule to 65G; all-zero captures keep the existing
    ''' Total.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("65G").Cap1 <> 0 Then
                    .item("65G").Total = .item("65G").Cap1
                ElseIf .item("65G").Cap2 <> 0 Then
                    .item("65G").Total = .item("65G").Cap2
                ElseIf .item("65G").Cap3 <> 0 Then
                    .item("65G").Total = .item("65G").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture rule to 65H, with no dependence on other concepts.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("65H").Cap1 <> 0 Then
                    .item("65H").Total = .item("65H").Cap1
                ElseIf .item("65H").Cap2 <> 0 Then
                    .item("65H").Total = .item("65H").Cap2
                ElseIf .item("65H").Cap3 <> 0 Then
                    .item("65H").Total = .item("65H").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture rule to 66A.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("66A").Cap1 <> 0 Then
                    .item("66A").Total = .item("66A").Cap1
                ElseIf .item("66A").Cap2 <> 0 Then
                    .item("66A").Total = .item("66A").Cap2
                ElseIf .item("66A").Cap3 <> 0 Then
                    .item("66A").Total = .item("66A").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture rule to 66B.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("66B").Cap1 <> 0 Then
                    .item("66B").Total = .item("66B").Cap1
                ElseIf .item("66B").Cap2 <> 0 Then
                    .item("66B").Total = .item("66B").Cap2
                ElseIf .item("66B").Cap3 <> 0 Then
                    .item("66B").Total = .item("66B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture rule to 66C.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("66C").Cap1 <> 0 Then
                    .item("66C").Total = .item("66C").Cap1
                ElseIf .item("66C").Cap2 <> 0 Then
                    .item("66C").Total = .item("66C").Cap2
                ElseIf .item("66C").Cap3 <> 0 Then
                    .item("66C").Total = .item("66C").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to the 67 entry, the same entry the two 67 methods
    ''' below fill. Unlike them, it leaves 67A and every Saldo untouched.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("67").Cap1 <> 0 Then
                    .item("67").Total = .item("67").Cap1
                ElseIf .item("67").Cap2 <> 0 Then
                    .item("67").Total = .item("67").Cap2
                ElseIf .item("67").Cap3 <> 0 Then
                    .item("67").Total = .item("67").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Keeps concepts 67 and 67A equal each period and maintains their running balances. A captured
    ''' nonzero Cap1 sets both Totals and leaves the balances alone. Otherwise both copy concept 42,
    ''' which must already be computed, and each Saldo adds that Total to the annual accumulation.
    ''' </summary>
    Public Function d_67_FONDO_AHORRO_EMP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' A captured entry whose Cap1 is zero changes nothing, neither the Totals nor the
                ' balances.
                If .item("67").Capturado Then
                    If .item("67").Cap1 <> 0 Then
                        .item("67").Total = .item("67").Cap1
                        .item("67A").Total = .item("67").Cap1
                    End If
                Else
                    .item("67").Total = .item("42").Total
                    .item("67A").Total = .item("42").Total

                    ' The presence of key 54 in the annual collection decides whether the 67 and
                    ' 67A annual accumulations are read; 1200 accumulated plus this period's 150
                    ' gives a Saldo of 1350. Without key 54, the balance is just this period's
                    ' Total.
                    If mANUALES.item("54") IsNot Nothing Then
                        .item("67").Saldo = mANUALES.item("67").AcumuladoAnual + .item("67").Total
                        .item("67A").Saldo = mANUALES.item("67A").AcumuladoAnual + .item("67A").Total
                    Else
                        .item("67").Saldo = .item("67").Total
                        .item("67A").Saldo = .item("67A").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as d_67_FONDO_AHORRO_EMP_, so calling either one, or both, produces
    ''' identical Totals and balances for 67 and 67A.
    ''' </summary>
    Public Function d_67A_FONDO_AHORRO_TRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("67").Capturado Then
                    If .item("67").Cap1 <> 0 Then
                        .item("67").Total = .item("67").Cap1
                        .item("67A").Total = .item("67").Cap1
                    End If
                Else
                    .item("67").Total = .item("42").Total
                    .item("67A").Total = .item("42").Total

                    ' As in the method above, key 54 in mANUALES gates reading the 67 and 67A
                    ' annual accumulations into Saldo.
                    If mANUALES.item("54") IsNot Nothing Then
                        .item("67").Saldo = mANUALES.item("67").AcumuladoAnual + .item("67").Total
                        .item("67A").Saldo = mANUALES.item("67A").AcumuladoAnual + .item("67A").Total
                    Else
                        .item("67").Saldo = .item("67").Total
                        .item("67A").Saldo = .item("67A").Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a class deriving from CLS_BRISAVAN can replace this rule. A captured nonzero
    ''' Cap1 is written to both 68 and 45. Otherwise 68 copies the already computed 45 Total, and a
    ''' captured zero Cap1 changes neither.
    ''' </summary>
    Overridable Function d_68_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("68").Capturado Then
                    If .item("68").Cap1 <> 0 Then
                        .item("68").Total = .item("68").Cap1
                        ' Overwriting 45 keeps it equal to 68, but totals that read 45 earlier in
                        ' the run do not see this value.
                        .item("45").Total = .item("68").Cap1
                    End If
                Else
                    .item("68").Total = .item("45").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_68_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to the same 68 entry that d_68_VALES_DESPENSA_ fills,
    ''' ignoring Capturado and concept 45.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("68").Cap1 <> 0 Then
                    .item("68").Total = .item("68").Cap1
                ElseIf .item("68").Cap2 <> 0 Then
                    .item("68").Total = .item("68").Cap2
                ElseIf .item("68").Cap3 <> 0 Then
                    .item("68").Total = .item("68").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to 69.
    ''' </summary>
    Public Function d_69_OTROS_DESCUENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("69").Cap1 <> 0 Then
                    .item("69").Total = .item("69").Cap1
                ElseIf .item("69").Cap2 <> 0 Then
                    .item("69").Total = .item("69").Cap2
                ElseIf .item("69").Cap3 <> 0 Then
                    .item("69").Total = .item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTROS_DESCUENTOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Has the same body as d_69_OTROS_DESCUENTOS_ and writes the same 69 entry.
    ''' </summary>
    Public Function d_69_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("69").Cap1 <> 0 Then
                    .item("69").Total = .item("69").Cap1
                ElseIf .item("69").Cap2 <> 0 Then
                    .item("69").Total = .item("69").Cap2
                ElseIf .item("69").Cap3 <> 0 Then
                    .item("69").Total = .item("69").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_69_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Touches 70 only when it was captured: a nonzero Cap1 becomes Total and a zero Cap1 sets it
    ''' to 0. When 70 was not captured, whatever Total it already holds stays.
    ''' </summary>
    Public Function d_70_CxC_EMPLEADOS_(mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .item("70").Capturado Then
                    If .item("70").Cap1 <> 0 Then
                        .item("70").Total = .item("70").Cap1

                    Else
                        .item("70").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_70_CxC_EMPLEADOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 72 through the shared CLS_CONCEPTO.CalculaPensionAlimenticia unless the entry was
    ''' captured. A captured entry uses Cap1 as it is, zero included.
    ''' </summary>
    Public Function d_72_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim P72 = mCONCEPTOS.item("72")
                        If Not mCONCEPTOS.item("72").Capturado() Then
                            ' The worker's kardex is loaded before the calculation each time the
                            ' amount is not captured.
                            mTRABAJADOR.LoadKardexBasico()
                            ' Under the innermost With mPERIODO, .TipoNomina is the period's. The
                            ' totals of PERC, 51, 51A, 52 and NOGR must already be computed, and
                            ' the six literal zeros fill the argument positions between 52 and
                            ' NOGR.
                            mCONCEPTOS.item("72").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, mPERIODO.Clave, mCONCEPTOS.item("PERC").Total,
                                                                                        mCONCEPTOS.item("51").Total, mCONCEPTOS.item("51A").Total, mCONCEPTOS.item("52").Total, 0, 0, 0, 0, 0, 0, mCONCEPTOS.item("NOGR").Total)
                        Else
                            mCONCEPTOS.item("72").Total = mCONCEPTOS.item("72").Cap1
                        End If
                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_72_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to 73.
    ''' </summary>
    Public Function d_73_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("73").Cap1 <> 0 Then
                    .item("73").Total = .item("73").Cap1
                ElseIf .item("73").Cap2 <> 0 Then
                    .item("73").Total = .item("73").Cap2
                ElseIf .item("73").Cap3 <> 0 Then
                    .item("73").Total = .item("73").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_73_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to 74; with no capture, the existing Total stays.
    ''' </summary>
    Public Function d_74_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .item("74").Cap1 <> 0 Then
                    .item("74").Total = .item("74").Cap1
                ElseIf .item("74").Cap2 <> 0 Then
                    .item("74").Total = .item("74").Cap2
                ElseIf .item("74").Cap3 <> 0 Then
                    .item("74").Total = .item("74").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_74_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to 75.
    ''' </summary>
    Public Function d_75_AJUSTE_CRED_SALARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("75").Cap1 <> 0 Then
                    .item("75").Total = .item("75").Cap1
                ElseIf .item("75").Cap2 <> 0 Then
                    .item("75").Total = .item("75").Cap2
                ElseIf .item("75").Cap3 <> 0 Then
                    .item("75").Total = .item("75").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_75_AJUSTE_CRED_SALARIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to 76.
    ''' </summary>
    Public Function d_76_SEGURO_VIDA_ZURICH_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("76").Cap1 <> 0 Then
                    .item("76").Total = .item("76").Cap1
                ElseIf .item("76").Cap2 <> 0 Then
                    .item("76").Total = .item("76").Cap2
                ElseIf .item("76").Cap3 <> 0 Then
                    .item("76").Total = .item("76").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_76_SEGURO_VIDA_ZURICH_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to 77.
    ''' </summary>
    Public Function d_77_GASTOS_FUNERARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("77").Cap1 <> 0 Then
                    .item("77").Total = .item("77").Cap1
                ElseIf .item("77").Cap2 <> 0 Then
                    .item("77").Total = .item("77").Cap2
                ElseIf .item("77").Cap3 <> 0 Then
                    .item("77").Total = .item("77").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_77_GASTOS_FUNERARIOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to 80. Like the other captured-amount concepts, it
    ''' changes nothing when Cap1, Cap2 and Cap3 are all zero, and its Catch reports errors only
    ''' through the MessageBox.
    ''' </summary>
    Public Function d_80_FINIQUITOS_PAGADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .item("80").Cap1 <> 0 Then
                    .item("80").Total = .item("80").Cap1
                ElseIf .item("80").Cap2 <> 0 Then
                    .item("80").Total = .item("80").Cap2
                ElseIf .item("80").Cap3 <> 0 Then
                    .item("80").Total = .item("80").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_80_FINIQUITOS_PAGADOS_() : " & ex.Message)
        End Try
    End Function

End Class
