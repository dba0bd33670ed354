' Computes earning concepts for one worker and period by writing into the shared concept
' collection. Each function takes captured inputs (Capturado, Cap1, Cap2, Cap3), or derives an
' amount from other concepts, worker data and global parameters, and then sets Total, Exento and
' Gravado on its own concept. Several functions also add into running totals held in other
' concepts of the same collection (PGR1, PGR2, PGR3, EXEN). Each call adds again, so running a
' function twice in one calculation counts its amount twice, and functions that read concepts 01,
' 02, 14 or the day counts must run after those are filled. The functions declare no return type
' and return nothing, because all results live in the collection. Each public function catches its
' own exceptions and shows them in a message box without rethrowing, so a failure leaves the
' concept partly updated and the calculation goes on.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_BASEDATOS
Imports LORVAVEX.ESPIRIT.CONCEPTOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_ALMEVEL
    Implements I_FORMULARIO


#Region "!!!!! Percepciones !!!!!"

    ''' <summary>
    ''' Picks the first non-zero of Cap1, Cap2 and Cap3 as Total. When all three are zero, Total
    ''' keeps whatever it held before this call, because nothing resets it here. That Total is added
    ''' to the running PGR1 total, and the whole amount is taxed: Exento is 0 and Gravado equals
    ''' Total.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total


                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-non-zero choice for concept 25. For example, Cap1 0, Cap2 350 and Cap3
    ''' 90 give a Total of 350, which is added in full to PGR1 and fully taxed.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3
                End If
                .Item("PGR1").Total += .Item("25").Total


                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays only in a period whose Categoria is exactly QUINCENAL and which has IsMesFin set. In
    ''' any other period Total is forced to 0, and PGR1, Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Inside this inner With the dot refers to the period, so every concept lookup
                ' below is written out in full through mCONCEPTOS.
                With mPERIODO
                    ' Resetting first ensures that a period failing the check below cannot carry
                    ' over an amount from an earlier calculation.
                    mCONCEPTOS.Item("27").Total = 0
                    If .Categoria = "QUINCENAL" And .IsMesFin = True Then
                        If mCONCEPTOS.Item("27").Cap1 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap1
                        ElseIf mCONCEPTOS.Item("27").Cap2 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap2
                        ElseIf mCONCEPTOS.Item("27").Cap3 <> 0 Then
                            mCONCEPTOS.Item("27").Total = mCONCEPTOS.Item("27").Cap3
                        End If
                        mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("27").Total


                        mCONCEPTOS.Item("27").Exento = 0
                        mCONCEPTOS.Item("27").Gravado = mCONCEPTOS.Item("27").Total - mCONCEPTOS.Item("27").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other fixed concepts, this reads only Cap1, and only when Capturado is set. Total
    ''' is reset to 0 first, so an uncaptured 27B adds 0 to PGR1 and has Gravado 0.
    ''' </summary>
    Public Function p_27B_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                .Item("27B").Total = 0

                If .Item("27B").Capturado = True Then .Item("27B").Total = .Item("27B").Cap1

                .Item("PGR1").Total += .Item("27B").Total


                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_RENTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-non-zero rule feeding PGR1. With Cap1 0, Cap2 0 and Cap3 120 the Total
    ''' is 120. When all three are zero, the earlier Total is kept and added to PGR1 again.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("28").Total


                mCONCEPTOS.Item("28").Exento = 0
                mCONCEPTOS.Item("28").Gravado = mCONCEPTOS.Item("28").Total - mCONCEPTOS.Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mixes the With shorthand with full mCONCEPTOS references, but both point to the same
    ''' collection, so the result follows the same rule as the other fixed concepts.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("29").Total


                mCONCEPTOS.Item("29").Exento = 0
                mCONCEPTOS.Item("29").Gravado = .Item("29").Total - mCONCEPTOS.Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overridable, so a derived formula class can replace this rule. When captured, a non-zero
    ''' Cap1 is multiplied by the daily salary, otherwise Cap2 is used as a ready amount, otherwise
    ''' the Total is 0. When not captured, Cap1 is still multiplied by the daily salary. The exempt
    ''' ceiling comes from the minimum wage less what EX30 has already accumulated this year in
    ''' mANUALES, so earlier payments in the year shrink what remains exempt.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2

                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' Sets the exempt ceiling before this year's usage as minimum wage times 30. For
            ' example, a minimum wage of 100 gives 3000.
            Dim mEX As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            ' Subtracts the exemption already used this year. With 1000 used, the ceiling becomes
            ' 2000.
            mEX -= mANUALES.Item("EX30").AcumuladoAnual

            ' Clamps at 0 so that a ceiling already used up yields no exemption, instead of a
            ' negative Exento that would push Gravado above Total.
            mEX = IIf(mEX < 0, 0, mEX)

            ' Worked case: a Total of 2500 against a ceiling of 2000 takes this branch, giving
            ' EX30 2000, PGR2 plus 500, Exento 2000 and Gravado 500.
            If mCONCEPTOS.Item("30").Total > mEX Then

                mCONCEPTOS.Item("EX30").Total = mEX
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total


                mCONCEPTOS.Item("30").Exento = mEX
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento

            Else


                ' The whole amount fits under the ceiling, so EX30 equals Total, PGR2 grows by 0
                ' and Gravado is 0. For example, a Total of 1500 against a ceiling of 2000 lands
                ' here.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total


                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento


            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, Total is left untouched, and whatever value the concept already holds is
    ''' split into exempt and taxed parts. The exempt limit is 15 times the minimum wage and, unlike
    ''' the aguinaldo rule, it is not reduced by any annual accumulation.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                ' For example, a minimum wage of 100 gives a limit of 1500. A Total of 2000 then
                ' yields EX31 1500, PGR3 plus 500, Exento 1500 and Gravado 500.
                Dim mEX30 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                If .Item("31").Total > mEX30 Then
                    .Item("EX31").Total = mEX30
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEX30
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    ' At or below the limit the whole amount is exempt, and PGR3 grows by 0.
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap3 acts as a direct amount. Otherwise Total is the product Cap1 * Cap2; for example, 10
    ''' and 50.5 give 505, and if either factor is 0 the result is 0. When not captured, the
    ''' previous Total is kept, still added in full to PGR2 and fully taxed.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only Cap1 and Cap2 are considered, and Cap3 is ignored. When captured with both zero, Total
    ''' becomes 0. The amount goes to PGR2 rather than PGR1 and is fully taxed.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
#End Region
    ''' <summary>
    ''' When captured, the first non-zero Cap wins. Otherwise the premium is a rate applied to the
    ''' combined Totals of concepts 01 and 02, so those must already be computed for this worker and
    ''' period. No PGR running total is updated here.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            Dim SalarioMin As Decimal = gPARAMS02.SalarioMinimoDf

            mCONCEPTO = mCONCEPTOS.Item("40")

            If mCONCEPTO.Capturado = True Then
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


                Dim mBase As Double = mCONCEPTOS.Item("01").Total +
                                      mCONCEPTOS.Item("02").Total

                ' A CategoriaFactor that trims to exactly C uses PremioPuntualidadCp, and every
                ' other value uses PremioPuntualidadSp. For example, 01 = 1500, 02 = 500 and a
                ' rate of 0.1 give 200.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTO.Total = mBase * gPARAMS02.PremioPuntualidadCp
                Else
                    mCONCEPTO.Total = mBase * gPARAMS02.PremioPuntualidadSp
                End If

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Has the same shape as the punctuality premium, with the PremioAsistenciaCp and
    ''' PremioAsistenciaSp rates on the Totals of concepts 01 and 02. Like that premium it leaves
    ''' the PGR totals alone, and the whole amount is taxed.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO
            Dim SalarioMin As Decimal = gPARAMS02.SalarioMinimoDf

            mCONCEPTO = mCONCEPTOS.Item("41")

            If mCONCEPTO.Capturado = True Then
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


                Dim mBase As Double = mCONCEPTOS.Item("01").Total +
                                      mCONCEPTOS.Item("02").Total

                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    mCONCEPTO.Total = mBase * gPARAMS02.PremioAsistenciaCp
                Else
                    mCONCEPTO.Total = mBase * gPARAMS02.PremioAsistenciaSp
                End If

            End If
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Produces the savings fund amount. Captured input takes Cap1 directly; otherwise a day base
    ''' is derived from the day-count concepts and multiplied by a rate chosen from the worker type.
    ''' When MOD_CALCULO is F, the concept is zeroed and marked uncaptured unless it has IsFiniquito
    ''' set. Whatever remains is capped at mEX42, and that capped amount becomes Total, EX42 and
    ''' Exento and is added to EXEN, so Gravado ends at 0 whenever the function reaches its end.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim mEXENTOS As Double = 0
        Dim mGRAVADOS As Double = 0
        Try
            With mPERIODO
                ' Cap before halving is minimum wage * 30.4166 * 10 * 0.13, and the next line
                ' halves it. With a minimum wage of 100 this is 3954.158, then 1977.079.
                Dim mEX42 As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                mEX42 = mEX42 / 2
                Dim mTOTAL As Double = 0
                Dim mBASE_RECUPERACION As Double = 0
                Dim mBASE_DEDUCCION As Double = 0
                Dim mDIAS_COBRADOS As Double = .Dias


                If mCONCEPTOS.Item("42").Capturado = True Then

                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        mTOTAL = mCONCEPTOS.Item("42").Total
                    Else
                        mTOTAL = 0
                        mCONCEPTOS.Item("42").Total = mTOTAL
                    End If


                    ' Zeroing also clears all three Cap fields and Capturado, so anything that
                    ' later reads this concept sees it as uncaptured with no inputs.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mTOTAL = 0
                        mCONCEPTOS("42").Cap1 = mTOTAL
                        mCONCEPTOS("42").Cap2 = mTOTAL
                        mCONCEPTOS("42").Cap3 = mTOTAL
                        mCONCEPTOS("42").Total = mTOTAL
                        mCONCEPTOS("42").Capturado = False
                    End If


                    mCONCEPTOS.Item("42").Exento = mTOTAL
                    mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento


                Else

                    ' A department key that appears as a whole entry in the NoPagaFondoDepto
                    ' list skips the fund. Exiting here leaves concept 42,
                    ' EX42 and EXEN unchanged from their prior values.
                    If EnListaClaves(gPARAMS02.NoPagaFondoDepto, mTRABAJADOR.ClaveDepartamento) Then
                        Exit Function
                    End If

                    If EnListaClaves(gPARAMS02.NoPagaFondoPuesto, mTRABAJADOR.ClavePuesto) Then
                        Exit Function
                    End If


                    mBASE_RECUPERACION = (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total)
                    mBASE_DEDUCCION = (mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DDESC").Total + mCONCEPTOS.Item("SEPD").Total)
                    mDIAS_COBRADOS = mCONCEPTOS.Item("DAUS").Total

                    ' The day base is DNOM plus the deduction days (DVAC, DIASC, DPEND, DDESC,
                    ' SEPD) minus DAUS. For example, DNOM 15, 2 deduction days and DAUS 1 give 16.
                    ' A negative result is clamped to 0.
                    mBASE_RECUPERACION = (mCONCEPTOS.Item("DNOM").Total + mBASE_DEDUCCION) - mDIAS_COBRADOS
                    If mBASE_RECUPERACION <= 0 Then mBASE_RECUPERACION = 0
                    Dim mCOSTEAR As Double = 0
                    ' Only the first character of the trimmed TipoTrabajador matters. S picks
                    ' FondoAhorroSp, and anything else, including an empty value, picks
                    ' FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mCOSTEAR = gPARAMS02.FondoAhorroSp
                    Else
                        mCOSTEAR = gPARAMS02.FondoAhorroCp
                    End If
                    ' Computes daily salary times the day base, plus the amount already in concept
                    ' 14, all times the rate. With salary 200, base 16, concept 14 at 0 and rate
                    ' 0.13, this is 416.
                    mTOTAL = (mTRABAJADOR.SueldoDiario * mBASE_RECUPERACION + mCONCEPTOS.Item("14").Total) * mCOSTEAR

                    ' On this path Cap1 records the day base, not a money amount.
                    mCONCEPTOS.Item("42").Cap1 = mBASE_RECUPERACION
                    mCONCEPTOS.Item("42").Total = mTOTAL

                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mTOTAL = 0
                        mCONCEPTOS("42").Cap1 = mTOTAL
                        mCONCEPTOS("42").Cap2 = mTOTAL
                        mCONCEPTOS("42").Cap3 = mTOTAL
                        mCONCEPTOS("42").Total = mTOTAL
                        mCONCEPTOS("42").Capturado = False
                    End If

                End If

                ' The cap replaces Total, so any excess over mEX42 is dropped rather than taxed.
                ' For example, 2500 against 1977.079 stores 1977.079. The cap also applies to the
                ' captured path.
                If mTOTAL > mEX42 Then mTOTAL = mEX42
                mCONCEPTOS.Item("42").Total = mTOTAL
                mCONCEPTOS.Item("EX42").Total = mTOTAL
                ' EXEN is a running total shared across concepts, so it accumulates correctly only
                ' if this runs once per calculation.
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                mCONCEPTOS.Item("42").Exento = mTOTAL
                mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento


            End With


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero Cap when captured. When not captured, the Total already on the
    ''' concept is kept. Exento and Gravado are both forced to 0 whatever the Total is, and no
    ''' running total is updated.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            mCONCEPTO = mCONCEPTOS.Item("42A")
            If mCONCEPTO.Capturado = True Then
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

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same first-non-zero rule as the other fixed concepts, adds the result to PGR1 and
    ''' taxes it fully. Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador, so
    ''' whichever of the two runs last decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When not captured, the amount comes from the saldo stored under key 54 in mSALDOS. If that
    ''' lookup returns Nothing, the previous Total stays. Exento and Gravado are both set to 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("44")

            If mCONCEPTO.Capturado = True Then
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
                ' The lookup runs twice, once for the Nothing check and once to read Saldo, so a
                ' worker without a balance under this key keeps the old Total instead of raising
                ' an error.
                If mSALDOS.Item("54") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS.Item("54").Saldo
                End If
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the worker refund but reads the balance stored under 54A. Exento and Gravado are
    ''' likewise set to 0, and when the balance is missing the previous Total stays.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("44A")

            If mCONCEPTO.Capturado = True Then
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
                If mSALDOS.Item("54A") IsNot Nothing Then
                    mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                End If
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only Total is set here; Exento, Gravado and the running totals are left unchanged. When
    ''' captured, the first non-zero Cap wins, with 0 when all are zero.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mCONCEPTO As CLS_CONCEPTO

            mCONCEPTO = mCONCEPTOS.Item("43")

            If mCONCEPTO.Capturado = True Then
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
                ' Division binds tighter than subtraction, so this is the annual accumulation of
                ' concept 54 minus half of concept 71's Total. For example, 1000 accumulated and
                ' 200 in 71 give 900.
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2

            End If
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Tells whether mCLAVE equals a whole entry in a list separated by commas, semicolons, spaces,
    ''' pipes or tabs. A Nothing list or key gives False, and empty pieces from repeated separators
    ''' are dropped. Example: the list A01, B02 with key B02 gives True, while key B0 gives False
    ''' because partial matches do not count.
    ''' </summary>
    Private Function EnListaClaves(ByVal mLISTA As String, ByVal mCLAVE As String) As Boolean
        If mLISTA Is Nothing OrElse mCLAVE Is Nothing Then Return False
        Dim mSEPARADORES As Char() = New Char() {","c, ";"c, " "c, "|"c, ControlChars.Tab}
        For Each mITEM As String In mLISTA.Split(mSEPARADORES, StringSplitOptions.RemoveEmptyEntries)
            ' Both sides are trimmed before the exact comparison, so a key with surrounding spaces
            ' in the worker record still matches its list entry.
            If mITEM.Trim = mCLAVE.Trim Then Return True
        Next
        Return False
    End Function


End Class
