' Computes payroll perception concepts 30 to 46 for one worker and one period by writing into the
' shared concept collection mCONCEPTOS, keyed by concept code. Most methods set Total from the
' first nonzero captured value (Cap1, then Cap2, then Cap3) or from a formula, then split it into
' Exento and Gravado. Some also add into running totals (PGR1, PGR2, PGR3, EXEN), which other
' methods here feed too. Exempt limits are multiples of GetSalarioMinimo_. Call order matters:
' p_44Z reads and then zeroes 44, 44A and 28, while p_42 and p_45 read day concepts and concept
' 14, which must already hold their values.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Partial Public Class CLS_VALMEVEL
    Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, Cap1 is a day count multiplied by SueldoDiario, Cap2 is a direct amount, and
    ''' zero is used when both are empty. When not captured, Cap1 times SueldoDiario always applies,
    ''' so Cap1 = 15 with a SueldoDiario of 200 gives 3000.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Any failure, such as a missing concept key, is shown in a message box. Assignments
        ' already made before the failure stay in the collection, and the function returns
        ' Nothing.
        Try
            If mCONCEPTOS.Item("30").Capturado Then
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

            ' The yearly exempt limit is 30 times the minimum wage for this worker and period. A
            ' wage of 100 gives 3000.
            Dim mExento As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)

            ' CON EL SALARIO MINIMODF CALCULADO Y DEFINIDO, 
            ' AHORA CHECAR CUANTO DE DICHO ANUAL YA FUE PAGADO
            ' PARA SABER CUANTO SOBRARA DE EXENTO

            mExento = mExento - mANUALES.Item("EX30").AcumuladoAnual

            ' If earlier payments this year already used more than the limit, the remainder is
            ' clamped to zero, so the whole amount becomes taxable instead of going negative.
            mExento = IIf(mExento < 0, 0, mExento)

            ' Example: Total 5000 with 1200 of exemption left gives EX30 = 1200, PGR2 += 3800,
            ' Exento = 1200 and Gravado = 3800.
            If mCONCEPTOS.Item("30").Total > mExento Then
                mCONCEPTOS.Item("EX30").Total = mExento
                ' PGR2 is accumulated with +=, and p_31A and p_32B also add to it. Calling this
                ' method twice in one calculation adds the taxable part twice.
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole amount fits in the remaining exemption, so the PGR2 increment below is
                ' zero and Gravado ends at zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only a captured concept gets a new Total, taken from the first nonzero Cap. Otherwise Total
    ''' keeps the value it already had. The exempt limit is not reduced by annual accumulations,
    ''' because no annual collection is passed in.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Capturado Then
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
                ' A wage of 100 gives a limit of 1500. A Total of 2000 then yields EX31 = 1500,
                ' PGR3 += 500, Exento = 1500 and Gravado = 500.
                Dim mEXENTO As Double = (GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Fully taxable concept: the whole Total is added to PGR2, and Exento is zero.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    ' This is one single-line If spread over two lines by the continuation, so the
                    ' Else belongs to it. Cap3 wins when nonzero; otherwise Cap1 times Cap2 is
                    ' used, so Cap1 = 4 and Cap2 = 250 give 1000.
                    If .Item("31A").Cap3 <> 0 Then .Item("31A").Total = .Item("31A").Cap3 _
                    Else .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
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
    ''' Cap1 has priority over Cap2 and Cap3 is ignored. A concept that is not captured keeps its
    ''' existing Total, which is still added in full to PGR2 as taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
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

    ''' <summary>
    ''' A captured concept takes the first nonzero Cap. If it is not captured, only the worker with
    ''' branch key "003" and position key "005" gets Cap1; every other worker keeps the existing
    ''' Total. The result is fully taxable and is not added to any PGR total.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MONTODIAS As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS.Item("40")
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
                    ' And does not short-circuit, so both keys are trimmed. A Nothing key in
                    ' either one throws, and the exception is reported by the Catch below.
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then .Total = .Cap1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rules as p_40_PremioPuntualidad, applied to concept 41, including the branch and
    ''' position keys for the uncaptured case.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim MONTODIAS As Double = gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS.Item("41")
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
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then .Total = .Cap1
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept uses only Cap1. Otherwise the fund is computed from payable days and
    ''' salary. Both paths are zeroed in a settlement run when the concept is not flagged
    ''' IsFiniquito. The final amount is capped and treated as entirely exempt, and it is added to
    ''' EXEN.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                              ByVal MOD_CALCULO As String)
        Try
            Dim mDiasAus As Double = 0
            Dim mDiasPeriodo As Double = 0
            With mPERIODO
                ' The limit is the minimum wage × 30.4166 × 10 × 0.13, halved on the next line. A
                ' wage of 100 gives 3041.66 × 10 × 0.13 = 3954.158, which halves to 1977.079.
                Dim MontoExento As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                MontoExento = MontoExento / 2
                Dim DiasPeriodo As Integer = .Dias

                Dim mFondo As Double

                ' Cap2 and Cap3 are never consulted here. A zero Cap1 makes the captured fund
                ' zero.
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        mFondo = mCONCEPTOS.Item("42").Total
                    Else
                        mFondo = 0
                        mCONCEPTOS.Item("42").Total = mFondo
                    End If

                    ' When MOD_CALCULO is "F" and the concept is not marked IsFiniquito, all
                    ' captures are cleared and Capturado is reset. The concept therefore
                    ' contributes nothing to this run and is recomputed as uncaptured next time.
                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        mFondo = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondo
                        mCONCEPTOS.Item("42").Cap2 = mFondo
                        mCONCEPTOS.Item("42").Cap3 = mFondo
                        mCONCEPTOS.Item("42").Total = mFondo
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    mCONCEPTOS.Item("42").Exento = mFondo
                    mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                Else
                    Dim mDiasTotales As Double = mCONCEPTOS.Item("DVIG").Total + _
                                                 mCONCEPTOS.Item("DVAC").Total + _
                                                 mCONCEPTOS.Item("SEPD").Total

                    ' Vacation and SEPD days are counted here, alongside the other day concepts,
                    ' to build the base that DNOM is added to.
                    Dim mDiasDescontados As Double = mCONCEPTOS.Item("DVAC").Total + _
                                                     mCONCEPTOS.Item("DIASC").Total + _
                                                     mCONCEPTOS.Item("DPEND").Total + _
                                                     mCONCEPTOS.Item("DDESC").Total + _
                                                     mCONCEPTOS.Item("SEPD").Total

                    mDiasAus = mCONCEPTOS.Item("DAUS").Total

                    ' Example: DNOM 12 and DVAC 3, with the other day concepts at 0 and DAUS 1,
                    ' give 12 + 3 − 1 = 14 days. A negative result is floored to zero on the next
                    ' line.
                    mDiasPeriodo = mCONCEPTOS.Item("DNOM").Total + mDiasDescontados - mDiasAus

                    If mDiasPeriodo <= 0 Then mDiasPeriodo = 0

                    Dim factor As Double
                    ' A trimmed TipoTrabajador starting with "S" selects FondoAhorroSp. Any other
                    ' value, including an empty string, selects FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then : factor = gPARAMS02.FondoAhorroSp : Else : factor = gPARAMS02.FondoAhorroCp : End If

                    ' Example: SueldoDiario 200, 14 days, concept 14 at 500 and a factor of 0.1
                    ' give (2800 + 500) × 0.1 = 330.
                    mFondo = ((mTRABAJADOR.SueldoDiario * mDiasPeriodo) + mCONCEPTOS.Item("14").Total) * factor

                    ' Cap1 is overwritten with the day count, not the amount, so later readers of
                    ' Cap1 see days.
                    mCONCEPTOS.Item("42").Cap1 = mDiasPeriodo
                    mCONCEPTOS.Item("42").Total = mFondo

                    If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                        mFondo = 0
                        mCONCEPTOS.Item("42").Cap1 = mFondo
                        mCONCEPTOS.Item("42").Cap2 = mFondo
                        mCONCEPTOS.Item("42").Cap3 = mFondo
                        mCONCEPTOS.Item("42").Total = mFondo
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                End If
                ' The cap applies to captured and computed amounts alike. An amount of 2500
                ' against the 1977.079 limit above becomes 1977.079, and Total is overwritten with
                ' the capped figure.
                If mFondo > MontoExento Then mFondo = MontoExento

                mCONCEPTOS.Item("42").Total = mFondo
                mCONCEPTOS.Item("EX42").Total = mFondo
                ' EXEN is a running total that p_45_ValesDespensa also adds to. Because Total
                ' equals the exempt amount, Gravado always ends at zero.
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                mCONCEPTOS.Item("42").Exento = mFondo
                mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
   
    ''' <summary>
    ''' A captured concept takes the first nonzero Cap; otherwise Total is kept. Exento and Gravado
    ''' are both forced to zero, and no running total is touched.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("42A")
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
    ''' Capturado is not checked, and the three Caps are tried in order. If all three are zero,
    ''' Total keeps its prior value, which is still added in full to PGR1 as taxable.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then .Item("43").Total = .Item("43").Cap1 _
                Else If .Item("43").Cap2 <> 0 Then .Item("43").Total = .Item("43").Cap2 _
                Else If .Item("43").Cap3 <> 0 Then .Item("43").Total = .Item("43").Cap3
                mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero Cap. Otherwise Total comes from the Saldo of
    ''' balance "54" when the lookup yields an object; when it does not, Total is left as it was.
    ''' Exento and Gravado are zeroed.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44")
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
                    If IsNothing(mSALDOS.Item("54")) = False Then .Total = mSALDOS.Item("54").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    
    ''' <summary>
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador, but reads balance "54A" for concept 44A.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("44A")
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
                    If IsNothing(mSALDOS.Item("54A")) = False Then .Total = mSALDOS.Item("54A").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes concept 43, the same key p_43_ValesGasolina_ uses, so the later call decides its
    ''' Total. When not captured, the result is the annual accumulation of 54 minus half of concept
    ''' 71: 6000 − 800 / 2 = 5600. Exento and Gravado are left unchanged.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same formula, also based on 54 and 71, but stores it in concept 43A. Exento and
    ''' Gravado are not set.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS.Item("43A")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Run this after p_44 and p_44A. When not captured, the method sums their totals with concept
    ''' 28, for example 3000 + 3000 + 150 = 6150.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    ' This is a single-line If chain joined by continuations. If all three Caps
                    ' are zero, the captured 44Z keeps its prior Total.
                    If .Item("44Z").Cap1 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap1 _
                    Else If .Item("44Z").Cap2 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap2 _
                    Else If .Item("44Z").Cap3 <> 0 Then .Item("44Z").Total = .Item("44Z").Cap3
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' The source totals are zeroed in both branches, so their amounts appear only
                ' under 44Z, even when 44Z was captured by hand.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Both branches cap the exempt part at round(minimum wage × 30). The exempt amount goes to
    ''' EX49 and EXEN, and any excess goes to PGR1 as taxable. A captured concept uses Cap1
    ''' directly; otherwise the amount is computed only on the first sequence of payroll types 1 and
    ''' 2, and is zero elsewhere.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("45").Capturado = True Then
                        Dim TOPE_SM_ As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30

                        ' Math.Round with zero digits rounds halves to the nearest even number. A
                        ' wage of 100.456 gives 3013.68, which rounds to 3014.
                        TOPE_SM_ = Math.Round(TOPE_SM_, 0)

                        ' A captured Cap1 above the limit is not reduced. For example, Cap1 3500
                        ' against a 3014 limit gives Exento 3014, and 486 goes to PGR1 and
                        ' Gravado.
                        .Item("45").Total = .Item("45").Cap1
                        Dim mEXENTO As Double = IIf(.Item("45").Total <= TOPE_SM_, .Item("45").Total, TOPE_SM_)
                        .Item("EX49").Total = mEXENTO
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                        .Item("45").Exento = mEXENTO
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                    Else
                        ' Assigning the Double sum to an Integer rounds halves to even, so 14.5
                        ' days becomes 14.
                        Dim DiasPeriodo As Integer = .Item("DVIG").Total + .Item("DVAC").Total

                        Dim TOPE_SM_ As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30

                        TOPE_SM_ = Math.Round(TOPE_SM_, 0)

                        Dim mMontoVales As Double = 0

                        ' Total is reset first, so outside the qualifying payroll type and
                        ' sequence the vouchers end at zero.
                        .Item("45").Total = 0
                        If (mPERIODO.TipoNomina = 1 And mPERIODO.SecuenciaActual = 1) Or (mPERIODO.TipoNomina = 2 And mPERIODO.SecuenciaActual = 1) Then
                            If .Item("45").Capturado Then
                                mMontoVales = .Item("45").Cap1
                            Else
                                Dim factor As Double = 0
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then : factor = gPARAMS02.ValesDespensaSp : Else : factor = gPARAMS02.ValesDespensaCp : End If
                                ' Example: SueldoDiario 200, 15 days, concept 14 at 0 and a factor
                                ' of 0.1 give 300.
                                mMontoVales = ((mTRABAJADOR.SueldoDiario * DiasPeriodo) + mCONCEPTOS.Item("14").Total) * factor
                            End If
                        End If

                        If mMontoVales > TOPE_SM_ Then mMontoVales = TOPE_SM_

                        ' Rounds up only when the fraction is strictly above 0.5: 300.5 becomes
                        ' 300 and 300.51 becomes 301. The cap is applied first and is a whole
                        ' number, so the result never exceeds it.
                        If (mMontoVales - Decimal.Truncate(CDec(mMontoVales))) > 0.5 Then
                            mMontoVales = Decimal.Truncate(CDec(mMontoVales)) + 1
                        Else
                            mMontoVales = Decimal.Truncate(CDec(mMontoVales))
                        End If

                        .Item("45").Total = mMontoVales
                        ' The amount is already at or below the limit here, so all of it is exempt
                        ' and the PGR1 increment is zero.
                        Dim mEXENTO As Double = IIf(.Item("45").Total <= TOPE_SM_, .Item("45").Total, TOPE_SM_)
                        .Item("EX49").Total = mEXENTO
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += (.Item("45").Total - .Item("EX49").Total)
                        .Item("45").Exento = mEXENTO
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            ' The error text includes the worker key to identify which worker failed.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked. Cap1 is a day count paid at 40% of SueldoDiario: 200 × 0.4 × 3 =
    ''' 240. Cap2 is a day count at the full rate, and Cap3 is a direct amount. With all three at
    ''' zero, the prior Total is kept, and it is added in full to PGR1 as taxable.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                              ByVal mPERIODO As CLS_PERIODO, _
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                    ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                    ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                        mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("46").Total
                    mCONCEPTOS.Item("46").Exento = 0
                    mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total - mCONCEPTOS.Item("46").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

End Class
