' Computes a run of payroll concepts for one worker and period, each writing its Total and then
' splitting it into Exento and Gravado on the shared concept collection. When Capturado is set,
' most methods take the first nonzero of Cap1, Cap2 and Cap3. Otherwise they use a formula built
' from the worker's SueldoDiario, GetSalarioMinimo_, rates in gPARAMS02 or the day concepts DVIG,
' DVAC, DIASC and DAUS. Exempt or taxable remainders are added with += into the running totals
' PGR1, PGR2, PGR3 and EXEN, so those collect amounts from several methods in one pass. Order
' matters: the day concepts must already hold their totals, p_41_PremioAsistencia clears concept
' 40 after p_40_PremioPuntualidad, and p_44Z_LIQFAEMPTRAB_ sums and then clears 44, 44A and 28.
' Each method catches its own exceptions, shows them in a message box and returns Nothing, so
' results travel only through the mutated collections.
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL



Partial Public Class CLS_WELMEDEX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Overridable, so a derived formula class can replace it. A captured Cap1 is a count of days
    ''' multiplied by SueldoDiario, while a captured Cap2 is a flat amount. When the concept is not
    ''' captured, the same Cap1 × SueldoDiario rule is applied to whatever Cap1 already holds.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            If mCONCEPTOS.Item("30").Capturado = True Then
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


            Dim mEXENTO As Double
            ' The exempt ceiling is 30 times the value from GetSalarioMinimo_, reduced by what
            ' EX30 has already accumulated this year and floored at zero. Example: 100 × 30 =
            ' 3000, minus 1000 accumulated, leaves 2000 still exempt.
            mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
            mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
            mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)

            ' Only the part above the ceiling is taxable and added to PGR2. Example: a Total of
            ' 2500 with a ceiling of 2000 gives EX30 2000, PGR2 += 500 and Gravado 500. A Total of
            ' 1500 would be fully exempt and add 0 to PGR2.
            If mCONCEPTOS.Item("30").Total > mEXENTO Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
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
    ''' Fifteen times GetSalarioMinimo_ is exempt and the excess goes to PGR3. Unlike p_30, there is
    ''' no annual accumulation, so the full 15-day ceiling applies on every call.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            'p31. PAGO PTU 
            'Los primeros 15 dias de salario minimo se consideran exentos
            'Si el total devengado es mayor que el exento,  la diferencia se suma al concepto PGR3.
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        'Aplicar los calculos correspondientes
                        'Tomar en cuenta si hay captura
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
                        ' When the concept is not captured, Total is not recomputed and keeps the
                        ' value it already holds. Example: with 100 from GetSalarioMinimo_ the
                        ' ceiling is 1500. A Total of 2000 gives EX31 1500 and PGR3 += 500, while
                        ' a Total of 1200 stays fully exempt.
                        Dim mEXENTO As Double
                        mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("31").Total > mEXENTO Then
                            .Item("EX31").Total = mEXENTO
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = mEXENTO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A nonzero Cap3 is taken as the final amount; otherwise the amount is Cap1 × Cap2, e.g. 5 ×
    ''' 200 = 1000. Uncaptured totals are left as they are.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            With mCONCEPTOS
                'Toma en cuenta las capturas todas las veces que se solicita
                If .Item("31A").Capturado = True Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If

                ' The whole amount is taxable: it is added in full to PGR2 and Exento is fixed at
                ' 0.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1, else Cap2, else 0, and uncaptured totals pass through
    ''' unchanged. The whole amount is then added to PGR2 as fully taxable.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                '**Este concepto es manual, pero puede incluir capturas para cada uno de los trabajadores**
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

    ''' <summary>
    ''' When the concept is captured, the first nonzero Cap is used and the absence check below is
    ''' skipped. Otherwise the bonus is a share of pay for the days in the period and is cancelled
    ''' by absences.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                mSALDOS As CLS_SALDOS_COLLECTION, _
                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
                    With mCONCEPTOS.Item("40")
                        If .Capturado = True Then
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
                            Dim mFilter As String
                            Dim mRESULT() As DataRow

                            'agregando retardos
                            mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            mRESULT = gdtFALTAS.Select(mFilter)
                            Dim mRETARDOS As Double = mRESULT.Length
                            'agregando faltas
                            mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','S'))"
                            mRESULT = gdtFALTAS.Select(mFilter)
                            Dim mFALTAS As Integer = mRESULT.Length
                            'agregando suspensiones
                            Dim mDiasPago As Double

                            ' The pay base is SueldoDiario × (DVIG + DVAC + DIASC − DAUS), e.g.
                            ' 200 × (15 + 0 + 0 − 1) = 2800. CategoriaFactor C then takes
                            ' PremioPuntualidadCp as the multiplier and any other value takes
                            ' PremioPuntualidadSp; with a rate of 0.1 this gives 280.
                            mDiasPago = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mCONCEPTOS.Item("DAUS").Total)
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Total = mDiasPago * gPARAMS02.PremioPuntualidadCp
                            Else
                                .Total = mDiasPago * gPARAMS02.PremioPuntualidadSp
                            End If

                            Dim mFACTOR As Double
                            mFACTOR = mRETARDOS / 3


                            ' Three or more in the DIASR concept, or any F or S row in the period,
                            ' zeroes the bonus. Whatever remains is fully taxable.
                            If mCONCEPTOS.Item("DIASR").Total >= 3 Or mFALTAS > 0 Then
                                .Total = 0
                            End If
                        End If
                        .Exento = 0
                        .Gravado = .Total - .Exento
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same calculation as p_40_PremioPuntualidad with the PremioAsistencia rates, but here the
    ''' cancellation test sits outside the capture branch, so it also applies to captured amounts.
    ''' mRetardos and mFALTAS are declared before Try, so they keep their default 0 when the capture
    ''' branch skips the queries. A captured amount can then be cleared only by DIASR.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                mSALDOS As CLS_SALDOS_COLLECTION, _
                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mRetardos As Double
        Dim mFALTAS As Integer
        Try
            With mPERIODO
                With mTRABAJADOR
                    Dim mSalarioMinimo As Double = gPARAMS02.SalarioMinimoDf
                    With mCONCEPTOS.Item("41")
                        If .Capturado = True Then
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
                            Dim mFilter As String
                            Dim mRESULT() As DataRow

                            'agregando retardos
                            mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo ='R')"
                            mRESULT = gdtFALTAS.Select(mFilter)
                            mRetardos = mRESULT.Length
                            'agregando faltas
                            mFilter = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','S'))"
                            mRESULT = gdtFALTAS.Select(mFilter)
                            mFALTAS = mRESULT.Length
                            'agregando suspensiones
                            Dim mDiasPago As Double

                            mDiasPago = mTRABAJADOR.SueldoDiario * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mCONCEPTOS.Item("DAUS").Total)
                            If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                .Total = mDiasPago * gPARAMS02.PremioAsistenciaCp
                            Else
                                .Total = mDiasPago * gPARAMS02.PremioAsistenciaSp
                            End If

                        End If

                        Dim mFACTOR As Double
                        mFACTOR = mRetardos / 4


                        ' The threshold here is four DIASR instead of three. Concept 40's Total is
                        ' cleared too, so this must run after p_40_PremioPuntualidad, or that
                        ' method would write its bonus back.
                        If mCONCEPTOS.Item("DIASR").Total >= 4 Or mFALTAS > 0 Then
                            .Total = 0
                            mCONCEPTOS.Item("40").Total = 0
                        End If

                        .Exento = 0
                        .Gravado = .Total - .Exento

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' MOD_CALCULO "F" marks a run in which concept 42 keeps an amount only if it is flagged
    ''' IsFiniquito. Otherwise its amount and all three captures are reset to 0, and Capturado is
    ''' cleared on the concept itself.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
               mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
               mSALDOS As CLS_SALDOS_COLLECTION, _
               mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        Try

            'p42. FONDO DE AHORRO TRABAJADOR
            'Para las nuevas altas,  los dias van en proporcion a los dias trabajados en la nomina.
            'Si la cantidad sobre pasa el tope,  se toma la cantidad tope.

            'SE PARTE ENTRE 2 PORQUE ESTA DEDUCCION ES QUINCENAL 
            Dim mCantidadTope As Double
            Dim mDiasCalculo As Double
            Dim mCantidad As Double
            Dim mPorcentaje As Double
            Dim mNumeroDias As Double = 0
            ' The per-call ceiling is GetSalarioMinimo_ × 30.4166 × 10 × 0.13, then halved. For
            ' example, 100 gives 3954.158 and then 1977.079.
            mCantidadTope = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
            mCantidadTope = mCantidadTope / 2 ' SE PARTE ENTRE 2 SEGUN LAS INSTRUCCIONES
            mNumeroDias = mPERIODO.Dias
            With mCONCEPTOS.Item("42")
                If .Capturado = True Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                        mCantidad = .Total
                    Else
                        mCantidad = 0
                        .Total = mCantidad
                    End If
                    If MOD_CALCULO = "F" And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                        mCantidad = 0
                        .Cap1 = mCantidad
                        .Cap2 = mCantidad
                        .Cap3 = mCantidad
                        .Total = mCantidad
                        .Capturado = False
                    End If
                    ' In the captured branch Exento is set from the amount before the ceiling is
                    ' applied; the common tail below overwrites it with the capped value.
                    mCONCEPTOS.Item("42").Exento = mCantidad
                    mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                Else
                    mDiasCalculo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                    Dim mDIAS50 As Double = mCONCEPTOS.Item("DVAC").Total
                    Dim mDIASC As Double = mCONCEPTOS.Item("DIASC").Total
                    Dim mDPEND As Double = mCONCEPTOS.Item("DPEND").Total
                    Dim mDDESC As Double = mCONCEPTOS.Item("DDESC").Total
                    Dim mSEPD As Double = mCONCEPTOS.Item("SEPD").Total
                    Dim mDIASAUS2 As Double = mCONCEPTOS.Item("DAUS").Total




                    ' Days are DVIG + DVAC + DIASC − DAUS, floored at 0 so the amount cannot turn
                    ' negative when absences exceed the paid days.
                    mDiasCalculo = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total - mDIASAUS2
                    If mDiasCalculo <= 0 Then
                        mDiasCalculo = 0 'ESTO ES PARA ASEGURAR QUE NO SALGA NEGATIVO EL RESULTADO
                    End If
                    ' The first letter of TipoTrabajador chooses the rate: S takes FondoAhorroSp
                    ' and anything else takes FondoAhorroCp. Example: SueldoDiario 300 × 15 days ×
                    ' 0.13 = 585.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcentaje = gPARAMS02.FondoAhorroSp
                    Else
                        mPorcentaje = gPARAMS02.FondoAhorroCp
                    End If
                    mCantidad = mTRABAJADOR.SueldoDiario * mDiasCalculo * mPorcentaje


                    ' Cap1 keeps the day count that was used. Total holds the uncapped amount
                    ' until the ceiling is applied below.
                    mCONCEPTOS.Item("42").Cap1 = mDiasCalculo
                    .Total = mCantidad 'SE USA PARA OPERAR MAS ADELANTE

                    If MOD_CALCULO = "F" And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                        mCantidad = 0
                        .Cap1 = mCantidad
                        .Cap2 = mCantidad
                        .Cap3 = mCantidad
                        .Total = mCantidad
                        .Capturado = False
                    End If

                End If
                ' The capped amount becomes Total, EX42 and Exento at once, so the concept is
                ' fully exempt with Gravado 0, and EX42 is added into EXEN. With the figures
                ' above, 585 stays below 1977.079 and is kept.
                If mCantidad > mCantidadTope Then
                    mCantidad = mCantidadTope
                End If
                mCONCEPTOS.Item("42").Total = mCantidad
                mCONCEPTOS.Item("EX42").Total = mCantidad
                mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                mCONCEPTOS.Item("42").Exento = mCantidad
                mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only captured values are applied; uncaptured totals pass through unchanged. Exento and
    ''' Gravado are both forced to 0, so this amount is counted in neither column.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
  mANUALES As CLS_COLLECTION_CONCEPTOS, _
              mSALDOS As CLS_SALDOS_COLLECTION, _
              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            With mCONCEPTOS.Item("42A")
                If .Capturado = True Then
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
    ''' There is no Capturado test: the first nonzero of Cap1, Cap2 and Cap3 replaces Total, and if
    ''' all are zero the existing Total is kept. The full amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_43_ValesGasolina_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try


            'p43. VALES DE GASOLINA
            'Se toman completo como conceptos "PGR1"

            With mCONCEPTOS
                'Aplicar los calculos correspondientes
                'SE toman en cuenta las capturas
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
    ''' Without a capture, the amount is the Saldo of the 54 entry in mSALDOS; when that entry is
    ''' Nothing, Total is left as it was. Exento and Gravado stay at 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              mSALDOS As CLS_SALDOS_COLLECTION, _
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            'p44. DEVOLUCION FONDO DE AHORRO TRABAJADOR
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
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
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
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
    ''' Mirrors p_44_DevolucionFondoAhorroTrabajador, but reads the 54A balance instead of 54 and
    ''' writes concept 44A.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             mSALDOS As CLS_SALDOS_COLLECTION, _
                                             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            'p44A. DEVOLUCION FONDO DE AHORRO EMPRESA
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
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
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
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
    ''' Writes concept 43, the same key p_43_ValesGasolina_ uses, so whichever runs later decides
    ''' its Total. Uncaptured, Total is the annual accumulation of 54 minus half the period Total of
    ''' 71, e.g. 6000 − 1000 / 2 = 5500. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
 mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, _
             mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            'p43. LIQUIDACION FONDO DE AHORRO TRABAJADOR

            'CONCEPTO = CONC54-CONC71/2
            With mCONCEPTOS.Item("43")
                If .Capturado = True Then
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
                    'Se considera la parte de la deduccion del trabajador 
                    'antes aparecia solo la cantidad de la empresa. 09-nov-2016
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same formula as p_43_LiquidacionFondoAhorroTrabajador, stored in 43A. Both read 54 and 71,
    ''' so they give the same uncaptured amount.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                              mSALDOS As CLS_SALDOS_COLLECTION, _
                                              mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try


            'p43A. LIQUIDACION FONDO DE AHORRO EMPRESA

            'CONCEPTO = CONC54-CONC71/2
            With mCONCEPTOS.Item("43A")
                If .Capturado = True Then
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
    ''' Uncaptured, 44Z is the sum of the 44, 44A and 28 Totals, e.g. 5000 + 5000 + 300 = 10300, so
    ''' those three must already be computed. A capture with all Caps zero leaves 44Z unchanged.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try

            'p44Z. LIQ.FACTOR EMPRESA-TRAB


            With mCONCEPTOS
                'Aplicar los calculos correspondientes
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three source Totals are cleared in every case, including when 44Z was
                ' captured, so after this call the amount appears only under 44Z.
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
    ''' A capture takes Cap1, or 0 if Cap1 is zero. Otherwise CategoriaFactor S takes
    ''' ValesDespensaSp and any other value takes ValesDespensaCp, multiplied by SueldoDiario and
    ''' the day count. The category test here is on S, while the premium methods test for C.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, _
                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, _
                mSALDOS As CLS_SALDOS_COLLECTION, _
                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try

            'p45. VALES DE DESPENSA

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' Days are DVIG + DVAC + DIASC − DAUS stored in an Integer, so a
                        ' fractional result is rounded to the nearest whole number, with halves
                        ' going to the even one.
                        Dim mDIASCALCULAR As Integer = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DIASC").Total _
                            - .Item("DAUS").Total
                        Dim mCantidad As Double
                        Dim mTope As Double
                        Dim mPorcentaje As Double
                        Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        mTope = mSalarioMinimo * 15.2
                        mTope = Math.Round(mTope, 0)
                        If .Item("45").Capturado = True Then
                            If .Item("45").Cap1 <> 0 Then
                                mCantidad = .Item("45").Cap1
                            Else
                                mCantidad = 0
                            End If
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                mPorcentaje = gPARAMS02.ValesDespensaSp
                            Else
                                mPorcentaje = gPARAMS02.ValesDespensaCp
                            End If
                            mCantidad = mTRABAJADOR.SueldoDiario * mDIASCALCULAR * mPorcentaje
                        End If
                        ' The amount is rounded to whole units, and only fractions strictly above
                        ' .5 go up: 450.51 becomes 451, while 450.5 and 450.3 become 450.
                        Dim mDecimales As Double = mCantidad
                        mDecimales = mDecimales - Decimal.Truncate(mDecimales)
                        If mDecimales > 0.5 Then
                            mCantidad = Decimal.Truncate(mCantidad) + 1
                        Else
                            mCantidad = Decimal.Truncate(mCantidad)
                        End If
                        .Item("45").Total = mCantidad
                        ' The exempt ceiling is GetSalarioMinimo_ times the day count, and the
                        ' exempt part is the smaller of Total and that ceiling. Example: 100 × 15
                        ' = 1500, so an amount of 1800 gives EX49 1500 added to EXEN and 300 added
                        ' to PGR1.
                        mTope = mSalarioMinimo * mDIASCALCULAR
                        Dim mEXENTO As Double = IIf(.Item("45").Total <= mTope, .Item("45").Total, mTope)

                        .Item("EX49").Total = mEXENTO
                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                        .Item("45").Exento = mEXENTO
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento

                    End With
                End With
            End With

        Catch EX As Exception
            ' The message includes the worker's Clave to show which record failed.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & EX.Message)

        End Try

    End Function

End Class
