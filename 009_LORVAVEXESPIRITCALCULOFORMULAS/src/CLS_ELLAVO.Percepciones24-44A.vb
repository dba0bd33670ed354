' Computes payroll perception concepts for one worker and period by writing Total, Exento and
' Gravado onto entries of a concept collection keyed by string codes. Most methods take a captured
' amount from the first nonzero of Cap1, Cap2 and Cap3. Others derive it from the worker's daily
' salary, period day counts, balances or annual accumulations, then split it into exempt and
' taxable parts. Taxable parts are added into the shared accumulator entries PGR1, PGR2 or PGR3,
' and the fondo ahorro exempt part into EXEN; since these are only ever added to, each method
' should run once per calculation or its share is counted twice. Several methods read entries such
' as DVIG, DNOM, 14, 54 and 71, which must already hold their values, so those must be computed
' first. Each method catches its own errors and shows them in a message box, keeping any fields it
' had already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports MinetraLogic.MOD_FUNCIONES
Imports Zalbeno_INVERT
Imports LORVAVEX.ZALBENO.CALCULO.CLS_MOVIMIENTOS
Imports MinetraLogic
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_ELLAVO
    Implements I_FORMULARIO 'Aquí es donde la clase "implementa" nuestra interfaz
    ''' <summary>
    ''' Takes the first nonzero captured value. When Cap1, Cap2 and Cap3 are all zero, Total keeps
    ''' whatever it held before, because it is not reset here. The whole amount is taxable and goes
    ''' into PGR1; for example Cap1 0 and Cap2 800 give Total 800, Gravado 800 and PGR1 up by 800.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("24").Cap1 <> 0 Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap1
                ElseIf mCONCEPTOS("24").Cap2 <> 0 Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap2
                ElseIf mCONCEPTOS("24").Cap3 <> 0 Then
                    mCONCEPTOS("24").Total = mCONCEPTOS("24").Cap3

                End If
                ' The accumulator is increased rather than set, so calling this twice in one run
                ' adds the concept twice.
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("24").Total
                mCONCEPTOS("24").Exento = 0
                mCONCEPTOS("24").Gravado = mCONCEPTOS("24").Total - mCONCEPTOS("24").Exento
            End With


        Catch ex As Exception
            ' The message names the method so the failing concept can be identified; fields
            ' assigned before the exception keep their values and the calculation is not stopped.
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Applies the same rule as concept 24 to entry 25: first nonzero capture wins, the amount is
    ''' fully taxable, and it is added to PGR1.
    ''' </summary>
    Public Function p_25_INCENTIVO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("25").Cap1 <> 0 Then
                    mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap1
                ElseIf mCONCEPTOS("25").Cap2 <> 0 Then
                    mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap2
                ElseIf mCONCEPTOS("25").Cap3 <> 0 Then
                    mCONCEPTOS("25").Total = mCONCEPTOS("25").Cap3

                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("25").Total
                mCONCEPTOS("25").Exento = 0
                mCONCEPTOS("25").Gravado = mCONCEPTOS("25").Total - mCONCEPTOS("25").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Pays only when the period category is QUINCENAL and IsMesFin is set. Any other period leaves
    ''' Total at 0, adds nothing to PGR1, and does not touch Exento or Gravado.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mPERIODO
                    ' Resetting first makes periods that fail the condition below report 0 instead
                    ' of a leftover amount.
                    mCONCEPTOS("27").Total = 0

                    ' And, not AndAlso, is used here, so IsMesFin is read even when the category
                    ' does not match.
                    If .Categoria = "QUINCENAL" And .IsMesFin Then
                        If mCONCEPTOS("27").Cap1 <> 0 Then
                            mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap1
                        ElseIf mCONCEPTOS("27").Cap2 <> 0 Then
                            mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap2
                        ElseIf mCONCEPTOS("27").Cap3 <> 0 Then
                            mCONCEPTOS("27").Total = mCONCEPTOS("27").Cap3

                        End If
                        mCONCEPTOS("PGR1").Total += mCONCEPTOS("27").Total
                        mCONCEPTOS("27").Exento = 0
                        mCONCEPTOS("27").Gravado = mCONCEPTOS("27").Total - mCONCEPTOS("27").Exento
                    End If

                End With
            End With


        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Resets Total, then uses Cap1 only when Capturado is set; Cap2 and Cap3 are ignored. A
    ''' non-captured entry therefore ends at 0 and still adds 0 to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                mCONCEPTOS("27B").Total = 0

                If mCONCEPTOS("27B").Capturado Then
                    mCONCEPTOS("27B").Total = mCONCEPTOS("27B").Cap1

                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("27B").Total
                mCONCEPTOS("27B").Exento = 0
                mCONCEPTOS("27B").Gravado = mCONCEPTOS("27B").Total - mCONCEPTOS("27B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' Applies the same first-nonzero capture rule to entry 28; when all captures are zero, Total
    ''' is left unchanged and still added to PGR1.
    ''' </summary>
    Public Function p_28_INTERESES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("28").Cap1 <> 0 Then
                    mCONCEPTOS("28").Total = mCONCEPTOS("28").Cap1
                ElseIf mCONCEPTOS("28").Cap2 <> 0 Then
                    mCONCEPTOS("28").Total = mCONCEPTOS("28").Cap2
                ElseIf mCONCEPTOS("28").Cap3 <> 0 Then
                    mCONCEPTOS("28").Total = mCONCEPTOS("28").Cap3

                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("28").Total
                mCONCEPTOS("28").Exento = 0
                mCONCEPTOS("28").Gravado = mCONCEPTOS("28").Total - mCONCEPTOS("28").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture rule to entry 29, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("29").Cap1 <> 0 Then
                    mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap1
                ElseIf mCONCEPTOS("29").Cap2 <> 0 Then
                    mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap2
                ElseIf mCONCEPTOS("29").Cap3 <> 0 Then
                    mCONCEPTOS("29").Total = mCONCEPTOS("29").Cap3

                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("29").Total
                mCONCEPTOS("29").Exento = 0
                mCONCEPTOS("29").Gravado = mCONCEPTOS("29").Total - mCONCEPTOS("29").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Derives the aguinaldo from days times SueldoDiario or a direct amount. It then exempts it up
    ''' to a yearly allowance that shrinks by what EX30 has already accumulated in mANUALES, and
    ''' sends only the excess to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Despite its name, this holds the remaining exempt allowance, not a taxable amount.
        Dim TotalGravar As Double
        Try
            ' When captured, Cap1 is a day count multiplied by SueldoDiario, Cap2 is a direct
            ' amount, and both zero give 0. When not captured, Cap1 times SueldoDiario is always
            ' used, so a zero Cap1 gives 0.
            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2

                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else

                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The allowance is 30 times the GetSalarioMinimo_ value minus the exempt amount EX30
            ' has accumulated this year. It is floored at 0, so an exhausted allowance exempts
            ' nothing; for example a value of 200 gives 6000, and with 1000 already exempt the
            ' allowance is 5000.
            TotalGravar = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            TotalGravar = TotalGravar - (CDbl(mANUALES("EX30").AcumuladoAnual))
            TotalGravar = IIf(TotalGravar < 0, 0, TotalGravar)
            ' Continuing the example, a Total of 7000 exceeds 5000, so EX30 and Exento become
            ' 5000, Gravado 2000, and PGR2 grows by 2000. A Total of 4000 falls to the Else
            ' branch: fully exempt, Gravado 0, PGR2 grows by 0.
            If mCONCEPTOS("30").Total > TotalGravar Then
                mCONCEPTOS("EX30").Total = TotalGravar
                mCONCEPTOS("PGR2").Total += (CDbl(mCONCEPTOS("30").Total) - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = TotalGravar
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += (CDbl(mCONCEPTOS("30").Total) - mCONCEPTOS("EX30").Total)
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento

            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Splits the PTU payment like the aguinaldo, but the exempt limit is 15 times the
    ''' GetSalarioMinimo_ value with no annual offset, and the taxable part goes to PGR3. When not
    ''' Capturado, Total keeps its prior value and is still split.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim Exento As Double
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        If mCONCEPTOS("31").Capturado Then
                            If mCONCEPTOS("31").Cap1 <> 0 Then
                                mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap1
                            ElseIf mCONCEPTOS("31").Cap2 <> 0 Then
                                mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap2
                            ElseIf mCONCEPTOS("31").Cap3 <> 0 Then
                                mCONCEPTOS("31").Total = mCONCEPTOS("31").Cap3
                            Else
                                mCONCEPTOS("31").Total = 0
                            End If

                        End If

                        ' For example, a value of 200 gives a limit of 3000. A Total of 3500 makes
                        ' EX31 and Exento 3000, Gravado 500 and PGR3 up by 500, while a Total of
                        ' 2500 is fully exempt.
                        Exento = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If mCONCEPTOS("31").Total > Exento Then
                            mCONCEPTOS("EX31").Total = Exento
                            mCONCEPTOS("PGR3").Total += (CDbl(mCONCEPTOS("31").Total) - mCONCEPTOS("EX31").Total)
                            mCONCEPTOS("31").Exento = Exento
                            mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
                        Else
                            mCONCEPTOS("EX31").Total = mCONCEPTOS("31").Total
                            mCONCEPTOS("PGR3").Total += (CDbl(mCONCEPTOS("31").Total) - mCONCEPTOS("EX31").Total)
                            mCONCEPTOS("31").Exento = mCONCEPTOS("31").Total
                            mCONCEPTOS("31").Gravado = mCONCEPTOS("31").Total - mCONCEPTOS("31").Exento
                        End If


                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap3 overrides; otherwise Total is Cap1 times Cap2, for example 10
    ''' and 250 give 2500. The amount is fully taxable and goes into PGR2. When not captured, the
    ''' existing Total is still added.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("31A").Capturado Then
                    If mCONCEPTOS("31A").Cap3 <> 0 Then
                        mCONCEPTOS("31A").Total = mCONCEPTOS("31A").Cap3

                    Else
                        mCONCEPTOS("31A").Total = mCONCEPTOS("31A").Cap1 * mCONCEPTOS("31A").Cap2
                    End If
                End If
                mCONCEPTOS("PGR2").Total += CDbl(mCONCEPTOS("31A").Total)
                mCONCEPTOS("31A").Exento = 0
                mCONCEPTOS("31A").Gravado = mCONCEPTOS("31A").Total - mCONCEPTOS("31A").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' When captured, uses Cap1, else Cap2, else 0; Cap3 is not consulted. The result is fully
    ''' taxable and added to PGR2, including a prior Total when the entry is not captured.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2

                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                mCONCEPTOS("PGR2").Total += CDbl(mCONCEPTOS("32B").Total)
                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' When captured, uses Cap1 as the amount. Otherwise it computes SueldoDiario times a rate from
    ''' gPARAMS02 times the DVIG day count, which must already be set; for example 300 × 0.1 × 15
    ''' gives 450. The amount is fully taxable, but no PGR accumulator is updated.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("40")

                If .Capturado Then
                    .Total = .Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadCp * mCONCEPTOS("DVIG").Total
                Else
                    .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioPuntualidadSp * mCONCEPTOS("DVIG").Total
                End If
                .Exento = 0

                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same scheme as the punctuality premium, using the PremioAsistenciaCp or PremioAsistenciaSp
    ''' rate with DVIG; fully taxable and not added to any PGR accumulator.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim SalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("41")

                If .Capturado Then
                    .Total = .Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaCp * mCONCEPTOS("DVIG").Total
                Else
                    .Total = mTRABAJADOR.SueldoDiario * gPARAMS02.PremioAsistenciaSp * mCONCEPTOS("DVIG").Total
                End If
                .Exento = 0

                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception

            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings fund contribution from a capture or from days and salary. Workers whose
    ''' department or position is listed are skipped, and the contribution is zeroed in finiquito
    ''' mode unless the entry is flagged IsFiniquito. The result is capped at an exempt ceiling and
    ''' recorded as fully exempt in EX42 and EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Dim FondoAhorro_ As Double
        Dim Otros_ As Double = 0
        Dim Inca_ As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        'PAGAR FONDO AHORRO
                        Dim LimiteExFondoAhorro_ As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                        ' The ceiling is halved after scaling; for example a GetSalarioMinimo_
                        ' value of 200 gives 200 × 30.4166 × 10 × 0.13 = 7908.316, halved to
                        ' 3954.158.
                        LimiteExFondoAhorro_ = LimiteExFondoAhorro_ / 2

                        Dim SueldoT_ As Double
                        Dim FactorAportFondo_ As Double

                        Dim Dias_ = mPERIODO.Dias

                        ' On the captured path, Cap1 is taken as the amount and a zero Cap1 yields
                        ' 0.
                        If mCONCEPTOS("42").Capturado Then
                            If mCONCEPTOS("42").Cap1 <> 0 Then
                                'Se capturo
                                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                                FondoAhorro_ = mCONCEPTOS("42").Total
                            Else
                                FondoAhorro_ = 0
                                mCONCEPTOS("42").Total = FondoAhorro_
                            End If
                            ' In MOD_CALCULO "F", an entry not flagged IsFiniquito has all
                            ' captures and its Total zeroed, and Capturado is cleared on the entry
                            ' itself.
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                FondoAhorro_ = 0
                                mCONCEPTOS("42").Cap1 = FondoAhorro_
                                mCONCEPTOS("42").Cap2 = FondoAhorro_
                                mCONCEPTOS("42").Cap3 = FondoAhorro_
                                mCONCEPTOS("42").Total = FondoAhorro_
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' This Exento is overwritten after the ceiling is applied below.
                            mCONCEPTOS("42").Exento = FondoAhorro_
                            mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
                        Else

                            ' The key must match a whole list item; an empty key never matches.
                            ' Leaving here skips the ceiling and the EXEN total, and concept 42
                            ' is set to 0.
                            If mTRABAJADOR.ClaveDepartamento.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoDepto, " ", "") & ",", "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                                mCONCEPTOS("42").Total = 0
                                mCONCEPTOS("42").Exento = 0
                                mCONCEPTOS("42").Gravado = 0
                                Exit Function
                            End If
                            ' The position list is matched as whole items: "P1, P2" becomes
                            ' ",P1,P2,", and key P2 is searched as ",P2,", so P20 does not match.
                            ' InStr returns a position, and any nonzero result counts as true.
                            If mTRABAJADOR.ClavePuesto.Trim <> "" AndAlso InStr("," & Replace(gPARAMS02.NoPagaFondoPuesto, " ", "") & ",", "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                                mCONCEPTOS("42").Total = 0
                                mCONCEPTOS("42").Exento = 0
                                mCONCEPTOS("42").Gravado = 0
                                Exit Function
                            End If

                            SueldoT_ = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("SEPD").Total
                            Otros_ = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DDESC").Total + mCONCEPTOS("SEPD").Total
                            Inca_ = mCONCEPTOS("DAUS").Total
                            ' The day basis is DNOM plus the day entries gathered in Otros_ minus
                            ' DAUS, floored at 0 on the next line. For example DNOM 15, DVAC 2 and
                            ' DAUS 3, with the others at 0, give 14.
                            SueldoT_ = mCONCEPTOS("DNOM").Total + Otros_ - Inca_

                            If SueldoT_ <= 0 Then SueldoT_ = 0
                            ' A trimmed TipoTrabajador starting with "S" selects FondoAhorroSp;
                            ' anything else, including an empty value, selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                FactorAportFondo_ = gPARAMS02.FondoAhorroSp
                            Else
                                FactorAportFondo_ = gPARAMS02.FondoAhorroCp
                            End If
                            ' Example: SueldoDiario 300, 14 days, concept 14 Total 500 and factor
                            ' 0.13 give (4200 + 500) × 0.13 = 611. Cap1 then records the day basis
                            ' on the entry.
                            FondoAhorro_ = ((mTRABAJADOR.SueldoDiario * SueldoT_) + mCONCEPTOS("14").Total) * FactorAportFondo_
                            mCONCEPTOS("42").Cap1 = SueldoT_
                            mCONCEPTOS("42").Total = FondoAhorro_

                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = 0 Then
                                FondoAhorro_ = 0
                                mCONCEPTOS("42").Cap1 = FondoAhorro_
                                mCONCEPTOS("42").Cap2 = FondoAhorro_
                                mCONCEPTOS("42").Cap3 = FondoAhorro_
                                mCONCEPTOS("42").Total = FondoAhorro_
                                mCONCEPTOS("42").Capturado = False
                            End If

                        End If


                        ' The ceiling applies to captured and computed amounts alike; with a
                        ' ceiling of 3954.158, a captured 5000 becomes 3954.158. Total and Exento
                        ' both take the capped value, so Gravado is always 0 and the amount above
                        ' the ceiling is not carried anywhere.
                        If FondoAhorro_ > LimiteExFondoAhorro_ Then
                            FondoAhorro_ = LimiteExFondoAhorro_
                        End If

                        mCONCEPTOS("42").Total = FondoAhorro_
                        mCONCEPTOS("EX42").Total = FondoAhorro_
                        ' EXEN is accumulated, so every exempt concept feeding it must add exactly
                        ' once per run.
                        mCONCEPTOS("EXEN").Total += mCONCEPTOS("EX42").Total

                        mCONCEPTOS("42").Exento = FondoAhorro_
                        mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' When captured, takes the first nonzero capture or 0; when not captured, Total stays as it
    ''' was. Exento and Gravado are forced to 0 and no accumulator is updated.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the first-nonzero capture rule to entry 43, fully taxable and added to PGR1.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes entry 43, so the method run later
    ''' determines its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("43").Cap1 <> 0 Then
                    mCONCEPTOS("43").Total = mCONCEPTOS("43").Cap1
                ElseIf mCONCEPTOS("43").Cap2 <> 0 Then
                    mCONCEPTOS("43").Total = mCONCEPTOS("43").Cap2
                ElseIf mCONCEPTOS("43").Cap3 <> 0 Then
                    mCONCEPTOS("43").Total = mCONCEPTOS("43").Cap3

                End If
                mCONCEPTOS("PGR1").Total += mCONCEPTOS("43").Total
                mCONCEPTOS("43").Exento = 0
                mCONCEPTOS("43").Gravado = mCONCEPTOS("43").Total - mCONCEPTOS("43").Exento
            End With


        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' When captured, takes the first nonzero capture or 0. Otherwise it copies the balance of
    ''' saldo 54, and leaves Total unchanged when that balance is Nothing. Exento and Gravado are
    ''' set to 0, with no accumulator updated.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then


                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Without this check, reading Saldo from a missing balance would raise an
                    ' exception and show the error message instead of leaving Total as it was.
                    If Not mSALDOS("54") Is Nothing Then

                        .Total = mSALDOS("54").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as the worker refund but reads saldo 54A. Total is unchanged when that balance is
    ''' Nothing, and Exento and Gravado are forced to 0.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes entry 43, the same entry used by p_43_ValesGasolina_. When not captured, Total is the
    ''' annual accumulation of concept 54 minus half of concept 71's Total; for example 10000 and
    ''' 2000 give 9000. Exento and Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as the worker liquidation but writes entry 43A from concept 54A's annual accumulation
    ''' minus half of concept 71's Total; Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS("43A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

End Class

End Namespace
