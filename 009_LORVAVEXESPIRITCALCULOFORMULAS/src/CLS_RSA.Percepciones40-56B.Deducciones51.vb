' Computes per-worker payroll concepts 40 through 56B and the tax deductions 51, 51A and 51B, each
' method reading and writing entries of the keyed concept collection it receives. Most methods
' follow one pattern: when a concept is marked Capturado, the first non-zero of Cap1, Cap2 and
' Cap3 becomes its Total. Otherwise the amount is derived from gPARAMS02 parameters, worker
' fields, period flags or other concepts, and Exento and Gravado are then set from that Total.
' Several methods add into the shared "PGR1" and "EXEN" totals with +=, and d_51_ISPT_SegunTabla
' taxes whatever "PGR1" holds when it runs, so those additions must happen before it, and each
' must run only once per calculation or its amount is counted again. Every method catches its own
' exceptions and only shows a message box, so the caller carries on with whatever values were
' already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCIONES

Partial Public Class CLS_RSA
    Implements I_FORMULARIO

    ''' <summary>
    ''' For a captured concept the first non-zero capture wins, e.g. Cap1 = 0 and Cap2 = 150 give
    ''' Total 150, and all three zero give 0; uncaptured, the parameter amount is applied only while
    ''' concept "DAUS" totals zero.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sueldoM As Double = gPARAMS02.SalarioMinimoDf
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
                    ' When "DAUS" is non-zero, Total is not touched and keeps whatever value it
                    ' already held.
                    If mCONCEPTOS.Item("DAUS").Total = 0 Then
                        ' Category "C", after trimming spaces, takes the PremioPuntualidadCc
                        ' amount; any other category, including a blank one, takes
                        ' PremioPuntualidadSc.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        Else
                            .Total = gPARAMS02.PremioPuntualidadSc
                        End If
                    End If
                End If
                ' There is no exempt part, so the whole Total is reported as Gravado.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            ' The error is shown and swallowed; nothing is rethrown to the caller.
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same capture rule as concept 40; uncaptured, Total changes only for the trimmed
    ''' branch key "003" combined with position key "005", which copies Cap1, and every other worker
    ''' keeps the prior Total.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sueldoM As Double = gPARAMS02.SalarioMinimoDf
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
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept 42 reads only Cap1 and leaves Exento and Gravado as they were.
    ''' Uncaptured, it computes the amount from the daily salary and a day count, caps it, and books
    ''' it as fully exempt through "EX42" and "EXEN".
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            Else
                                mCONCEPTOS.Item("42").Total = 0
                            End If
                        Else
                            ' Half-month cap taken from the minimum wage: a minimum wage of 100
                            ' gives 100 × 30.4166 × 10 × 0.13 = 3954.158, halved to 1977.079.
                            Dim limite As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                            limite = limite / 2  ' Quincenal
                            Dim días As Double = mPERIODO.Dias
                            ' The day count is the sum of the "DVIG", "DVAC" and "SEPD" totals,
                            ' e.g. 13 + 2 + 0 = 15.
                            Dim días_ As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                            Dim díasVac As Double = mCONCEPTOS.Item("DVAC").Total
                            Dim díasC As Double = mCONCEPTOS.Item("DIASC").Total
                            Dim díasPend As Double = mCONCEPTOS.Item("DPEND").Total
                            Dim díasDesc As Double = mCONCEPTOS.Item("DDESC").Total
                            Dim díasSep As Double = mCONCEPTOS.Item("SEPD").Total
                            Dim díasAus As Double = mCONCEPTOS.Item("DAUS").Total
                            ' A negative sum is clamped to zero, which keeps the computed amount
                            ' from going negative.
                            If días_ <= 0 Then días_ = 0
                            Dim FA As Double = 0
                            Dim FA_limite_porc As Double
                            ' Only the first letter of the trimmed worker type decides: "S"
                            ' selects FondoAhorroSp, and anything else, including an empty type,
                            ' selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                FA_limite_porc = gPARAMS02.FondoAhorroSp
                            Else
                                FA_limite_porc = gPARAMS02.FondoAhorroCp
                            End If
                            ' E.g. SueldoDiario 500 × 15 days × 0.1 = 750, below the 1977.079 cap
                            ' from the example above, so it stands; 500 × 15 × 0.3 = 2250 would be
                            ' cut to 1977.079.
                            FA = mTRABAJADOR.SueldoDiario * días_ * FA_limite_porc
                            If FA > limite Then FA = limite
                            ' Cap1 is overwritten with the day count, so the concept record shows
                            ' the days used rather than a captured amount.
                            mCONCEPTOS.Item("42").Cap1 = días_
                            mCONCEPTOS.Item("42").Total = FA
                            mCONCEPTOS.Item("EX42").Total = FA
                            ' += adds to the running exempt total, so calling this twice in one
                            ' calculation adds the amount twice.
                            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                            ' Exento equals Total, so Gravado always comes out 0 on this path.
                            mCONCEPTOS.Item("42").Exento = FA
                            mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Captured values follow the first-non-zero rule; uncaptured, Total is left as it was. Exento
    ''' and Gravado are both forced to 0 whatever Total holds.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' There is no Capturado check: the first non-zero capture wins, and with all three zero Total
    ''' keeps its previous value, which is still added to "PGR1".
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
                ' This feeds the base that d_51_ISPT_SegunTabla later taxes.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uncaptured, Total is filled only in a period flagged IsFondoAhorro, from the annual
    ''' accumulation of concept "54" in mANUALES; in other periods Total is unchanged.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ElseIf mPERIODO.IsFondoAhorro Then
                    .Total = mANUALES.Item("54").AcumuladoAnual
                End If
                ' Both parts are forced to 0, so this amount adds nothing to exempt or taxable
                ' figures here.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors p_44 for concept "44A", taking the annual accumulation of "54A" from mANUALES in a
    ''' period flagged IsFondoAhorro.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                ElseIf mPERIODO.IsFondoAhorro Then
                    .Total = mANUALES.Item("54A").AcumuladoAnual
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes concept "43", the same key p_43_ValesGasolina_ writes, so whichever runs later sets
    ''' its Total. Uncaptured, Total is the AcumuladoAnual of "54" in mCONCEPTOS less half the Total
    ''' of "71", e.g. 6000 − 800 / 2 = 5600; Exento and Gravado are not set.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Same rule for "43A", using the AcumuladoAnual of "54A" less half of "71".
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Nothing is written unless the worker's previous-month value from
    ''' GetTrabajadorVigenteMesAnterior is non-zero; that value, as whole days, drives the amount,
    ''' which is capped at 30 days of minimum wage and booked as exempt up to that cap.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        ' PROCEDIMIENTO
                        ' 2. Mas los vales de despensa por 30 dias de salario minimo
                        Dim vemOld As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                        If vemOld <> 0 Then
                            ' CInt rounds halves to even, so 14.5 becomes 14 and 15.5 becomes 16.
                            Dim dAus As Integer = CInt(vemOld)
                            Dim SalarioBase As Double = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                            ' Math.Round also rounds halves to even: 3000.5 gives 3000 and 3001.5
                            ' gives 3002.
                            SalarioBase = Math.Round(SalarioBase) ' Se transforma a pesos quitando decimales
                            Dim vales As Double = 0
                            ' Total is reset before the checks, so outside the first sequence of
                            ' payroll types 1 and 2 vales stays 0 and the concept ends at 0.
                            mCONCEPTOS.Item("45").Total = 0
                            If (mPERIODO.TipoNomina = 1 And mPERIODO.SecuenciaActual = 1) Or (mPERIODO.TipoNomina = 2 And mPERIODO.SecuenciaActual = 1) Then
                                ' A captured value is read from Cap1 only.
                                If mCONCEPTOS.Item("45").Capturado Then
                                    vales = mCONCEPTOS.Item("45").Cap1
                                Else
                                    Dim Porcentaje As Double
                                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                        Porcentaje = gPARAMS02.ValesDespensaSp
                                        ' E.g. SueldoDiario 400 × 30 days × 0.1 = 1200.
                                        vales = mTRABAJADOR.SueldoDiario * dAus * Porcentaje
                                    Else
                                        Porcentaje = gPARAMS02.ValesDespensaCp
                                        vales = mTRABAJADOR.SueldoDiario * dAus * Porcentaje
                                    End If

                                End If
                            End If
                            ' With a minimum wage of 100, SalarioBase is 3000, so 3500 becomes
                            ' 3000.
                            If vales > SalarioBase Then vales = SalarioBase
                            ' Fractions above one half round up and exactly one half rounds down:
                            ' 812.6 gives 813, 812.5 gives 812.
                            If vales - Math.Truncate(CDec(vales)) > 0.5 Then
                                vales = Math.Truncate(CDec(vales)) + 1
                            Else
                                vales = Math.Truncate(CDec(vales))
                            End If
                            mCONCEPTOS.Item("45").Total = vales
                            ' vales is already at most SalarioBase, a whole number, and this
                            ' rounding cannot lift a value past a whole bound, so the exempt part
                            ' equals Total, "PGR1" receives 0 and Gravado is 0.
                            Dim ValesExentos As Double = IIf(mCONCEPTOS.Item("45").Total <= SalarioBase, mCONCEPTOS.Item("45").Total, SalarioBase)
                            .Item("EX49").Total = ValesExentos
                            .Item("EXEN").Total += .Item("EX49").Total
                            .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                            .Item("45").Exento = ValesExentos
                            .Item("45").Gravado = .Item("45").Total - .Item("45").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            ' The message includes the worker key, so a failing worker can be identified.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Without a Capturado check, the first non-zero capture picks the method: Cap1 gives
    ''' SueldoDiario × 0.4 × Cap1 (300 × 0.4 × 3 = 360), Cap2 gives SueldoDiario × Cap2 (300 × 5 =
    ''' 1500), Cap3 is taken as is, and all zero leaves Total unchanged.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("46").Cap1 <> 0 Then ' INDICA EN PORCENTAJE A PAGAR
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * mCONCEPTOS.Item("46").Cap1
                    ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then ' INDICA EN DÍAS A PAGAR
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * mCONCEPTOS.Item("46").Cap2
                    ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then  ' INDICA EN MONTO A PAGAR
                        mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                    End If
                    ' The full amount joins the base that d_51_ISPT_SegunTabla taxes.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("46").Total
                    mCONCEPTOS.Item("46").Exento = 0
                    mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total - mCONCEPTOS.Item("46").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ' ESTE CONCEPTO ES MANUAL AUTOMÁTICO NOMINA 1
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The first non-zero capture becomes Total, with no Capturado check; the resulting Total,
        ' or the previous one if all captures are zero, is added in full to "PGR1" and is fully
        ' taxable.
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ' ESTE CONCEPTO ES MANUAL AUTOMÁTICO NOMINA 2
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Follows the same rule as concept 50: the first non-zero capture, or the previous Total,
        ' is added in full to "PGR1" and is fully taxable.
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ' ESTE CONCEPTO DEBE CALCULASRLO SOLO LA PRIMER CORRIDA DEL PROCESO DE SEGUNDA NOMINA EN PERIODO DE PTU
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' The monthly base salary is taxed alone and again with a monthly share of the taxable PTU
        ' added; the extra tax, as a fraction of that share, is applied to the whole taxable
        ' amount and stored in "51B".
        Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
        Dim SueldoDiario As Double
        Dim ISPT As Double
        Dim ISPT30 As Double
        Dim ISPT30_ As Double
        Dim TotalPTU As Double
        Dim ISPT86 As Double
        Dim ReglamentoCuarentaYCinco_1 As New CLS_IMPUESTOS
        Dim ReglamentoCuarentaYCinco_2 As New CLS_IMPUESTOS
        Dim ReglamentoSetentaySeis As New CLS_IMPUESTOS
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        mCONCEPTOS_ = mCONCEPTOS
                        ' Days of the period's starting month, e.g. 31 for January and 28 or 29
                        ' for February.
                        Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                        ' From here the variable SueldoDiario holds the monthly base: 200 × 31 =
                        ' 6200.
                        SueldoDiario = mTRABAJADOR.SueldoDiario * DiasMes ' Salario base
                        ReglamentoCuarentaYCinco_1.CalculoReglamento113SinSubsEmp_(SueldoDiario)
                        If .Item("31").Reglamento = 86 Then
                            ' Only the non-exempt part is used, e.g. 8000 − 700 = 7300.
                            TotalPTU = (.Item("31").Total - .Item("EX31").Total)
                            ' E.g. 7300 / 365 × 30.4 = 608.
                            ISPT30 = ((TotalPTU / 365) * 30.4) ' ISPT por proporcional al periodo de la ptu, 365 días entre 30.4 días promedio por mes
                            ISPT30_ = SueldoDiario + ISPT30
                            ReglamentoCuarentaYCinco_2.CalculoReglamento113SinSubsEmp_(ISPT30_)
                            ' The difference between the two table results is the extra tax caused
                            ' by adding 608 to the base.
                            ISPT = ReglamentoCuarentaYCinco_2.ISPT - ReglamentoCuarentaYCinco_1.ISPT
                            ' ISPT86 = ISPT cubierto por la empresa
                            If ISPT30 <> 0 Then
                                ' Reached only when ISPT30 is non-zero, which avoids dividing by
                                ' zero when the taxable amount is 0; e.g. an extra tax of 60.8
                                ' gives 60.8 / 608 × 7300 = 730, the same 10% share applied to all
                                ' 7300.
                                ISPT86 = (ISPT / ISPT30 * TotalPTU) ' MISMO PORCENTAJE, SOBRE ISPT DE REMUNERACIONES EN PROYECCIÓN CALCULO DE ISPT DE PTU
                            Else
                                ISPT86 = 0
                            End If
                        Else
                            ISPT86 = 0
                        End If
                        ' The result goes only to "51B"; nothing is added to "51" or "PGR1" here.
                        .Item("51B").Total = ISPT86
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The "PGR1" total is taxed with the period's Tabla_Ispt; the net after subsidy goes to "51"
    ''' when positive, or to "51A" as a negative number, and captured values on either concept then
    ''' override it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim PGR1 As Double = .Item("PGR1").Total
                    Dim ISPT As Double = 0
                    Dim Subsidio As Double = 0
                    Dim PorPagar As Double
                    ' A zero or negative base skips both table lookups, leaving tax and subsidy at
                    ' 0.
                    If PGR1 > 0 Then
                        ISPT = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                        Subsidio = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, PGR1)
                    End If
                    .Item("IMP1").Total = ISPT
                    .Item("CRED").Total = Subsidio
                    ' E.g. tax 500 and subsidy 120 give 380 in "51"; tax 100 and subsidy 150 give
                    ' −50 in "51A".
                    PorPagar = (.Item("IMP1").Total - .Item("CRED").Total)
                    ' A difference of exactly 0 writes neither concept, so both keep their
                    ' previous totals.
                    If PorPagar > 0 Then
                        .Item("51").Total = PorPagar
                        .Item("51A").Total = 0
                    ElseIf PorPagar < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = PorPagar
                    End If
                    ' A captured "51" zeroes "51A"; if all its captures are zero, "51" keeps the
                    ' computed value.
                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If
                    ' This check runs last, so when both are captured "51A" wins and "51" ends at
                    ' 0.
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
