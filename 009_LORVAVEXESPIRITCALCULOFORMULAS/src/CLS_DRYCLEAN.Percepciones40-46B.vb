' Computes a set of payroll perception concepts for one worker and period by reading and updating
' entries in a shared concept collection keyed by code. Most methods follow one pattern. A
' manually captured concept takes the first non-zero of Cap1, Cap2 and Cap3; otherwise the amount
' is derived from worker pay, day-count concepts, balances or other concepts; then Exento and
' Gravado are set. Several methods add into the running totals PGR1 and EXEN, so each must run
' once per calculation. Order matters: 44Z consumes and zeroes 44, 44A and 28, and 46B reads the
' Total that 46A writes into it.
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_DRYCLEAN
    Implements I_FORMULARIO


    ''' <summary>
    ''' When captured, Total takes the first non-zero of Cap1, Cap2, Cap3, or 0 if all are zero.
    ''' When not captured, only workers with branch "003" and position "005" get Cap1 as Total.
    ''' Every other worker keeps whatever Total the concept already held.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim gBASEPJ As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("40")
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
                ' Nothing is exempt, so the full Total becomes Gravado.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1 only, and Cap2 and Cap3 are ignored. An uncaptured concept
    ''' keeps its existing Total.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("40A").Capturado Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If
                ' The add into PGR1 runs whether or not the concept is captured, so calling this
                ' twice in one calculation counts the amount twice.
                .Item("PGR1").Total += .Item("40A").Total

                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as concept 40, applied to concept 41: the first non-zero capture is used, or Cap1
    ''' only for branch "003" with position "005". The amount is fully taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim gBASEPJ As Double = MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
            With mCONCEPTOS("41")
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
    ''' MOD_CALCULO = "F" zeroes the concept unless it is flagged IsFiniquito. Both the captured and
    ''' the computed amounts are capped at DEDUCCION_PERMITIDA, and whatever remains is recorded as
    ''' fully exempt through EX42 and EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Try

            With mPERIODO : With mTRABAJADOR : With mCONCEPTOS

                    Dim ACUM_FONDO_AHORRO As Double
                    Dim DEDUCCION_PERMITIDA, DIVISOR As Double

                    Dim dias_aus As Double = 0
                    Dim dias_aus_pag As Double = 0
                    ' The ceiling is half of minimum wage × 30.4166 × 10 × 0.13. Example: with
                    ' GetSalarioMinimo_ returning 100, the steps give 3041.66, then 30416.6, then
                    ' 3954.158, and halved 1977.079.
                    DEDUCCION_PERMITIDA = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                    DEDUCCION_PERMITIDA /= 2
                    Dim DIAS_PERIODO = mPERIODO.Dias

                    ' The captured path reads only Cap1. ACUM_FONDO_AHORRO mirrors Total so the
                    ' cap below applies to captured amounts as well.
                    If .Item("42").Capturado Then
                        If .Item("42").Cap1 <> 0 Then
                            .Item("42").Total = .Item("42").Cap1
                            ACUM_FONDO_AHORRO = .Item("42").Total
                        Else
                            ACUM_FONDO_AHORRO = 0
                            .Item("42").Total = ACUM_FONDO_AHORRO
                        End If
                        ' Under "F", a concept not flagged IsFiniquito is zeroed in every field.
                        ' Capturado is cleared, so the next calculation goes through the computed
                        ' branch.
                        If MOD_CALCULO = "F" And Not .Item("42").IsFiniquito Then
                            ACUM_FONDO_AHORRO = 0
                            .Item("42").Cap1 = ACUM_FONDO_AHORRO
                            .Item("42").Cap2 = ACUM_FONDO_AHORRO
                            .Item("42").Cap3 = ACUM_FONDO_AHORRO
                            .Item("42").Total = ACUM_FONDO_AHORRO
                            .Item("42").Capturado = False 'camibios 4 enero 2022 para que recalcule el fah sin importa que tenga capturado un importe

                        End If

                        .Item("42").Exento = ACUM_FONDO_AHORRO
                        .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                    Else


                        Dim DIAS_PAGO_FONDO_AHORRO As Double
                        DIAS_PAGO_FONDO_AHORRO = .Item("DVIG").Total _
                                                                                        + .Item("DVAC").Total _
                                                                                        + .Item("SEPD").Total _
                                                                                        + .Item("DFXV").Total


                        ' The days counted as absences are added back to the nominal days, and the
                        ' paid absences in DAUS are taken out.
                        dias_aus = .Item("DVAC").Total + _
                                                                 .Item("DIASC").Total + _
                                                                 .Item("DPEND").Total + _
                                                                 .Item("DDESC").Total + _
                                                                 .Item("SEPD").Total
                        dias_aus_pag = .Item("DAUS").Total
                        ' Example: DNOM 15, DVAC 2, DDESC 1, the other absence concepts 0 and DAUS
                        ' 1 give 15 + 3 - 1 = 17 days.
                        DIAS_PAGO_FONDO_AHORRO = .Item("DNOM").Total + dias_aus - dias_aus_pag

                        ' A negative day count is clamped to 0, but concept 14 is still added in
                        ' the formula below.
                        If DIAS_PAGO_FONDO_AHORRO <= 0 Then
                            DIAS_PAGO_FONDO_AHORRO = 0

                        End If
                        ' The first character of TipoTrabajador picks the rate. "S" uses
                        ' FondoAhorroSp; anything else, including a blank type where Mid returns
                        ' an empty string, uses FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            DIVISOR = MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                        Else
                            DIVISOR = MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                        End If

                        ' Example: SueldoDiario 200, 17 days, concept 14 Total 100 and DIVISOR
                        ' 0.13 give (3400 + 100) × 0.13 = 455. The parameter is a multiplier here
                        ' despite its name.
                        ACUM_FONDO_AHORRO = ((mTRABAJADOR.SueldoDiario * DIAS_PAGO_FONDO_AHORRO) + .Item("14").Total) * DIVISOR
                        ' On this branch Cap1 holds the day count, not a money amount, while Total
                        ' holds the money.
                        .Item("42").Cap1 = DIAS_PAGO_FONDO_AHORRO
                        .Item("42").Total = ACUM_FONDO_AHORRO

                        If MOD_CALCULO = "F" And Not .Item("42").IsFiniquito Then
                            ACUM_FONDO_AHORRO = 0
                            .Item("42").Cap1 = ACUM_FONDO_AHORRO
                            .Item("42").Cap2 = ACUM_FONDO_AHORRO
                            .Item("42").Cap3 = ACUM_FONDO_AHORRO
                            .Item("42").Total = ACUM_FONDO_AHORRO
                            .Item("42").Capturado = False 'camibios 4 enero 2022 para que recalcule el fah sin importa que tenga capturado un importe

                        End If

                    End If
                    ' The cap applies to both branches. Example: a computed 455 against a ceiling
                    ' of 1977.079 stays 455; a captured 2500 becomes 1977.079.
                    If ACUM_FONDO_AHORRO > DEDUCCION_PERMITIDA Then
                        ACUM_FONDO_AHORRO = DEDUCCION_PERMITIDA
                    End If
                    .Item("42").Total = ACUM_FONDO_AHORRO
                    ' EX42 is overwritten, but EXEN is a running sum across concepts and grows
                    ' with each call.
                    .Item("EX42").Total = ACUM_FONDO_AHORRO
                    .Item("EXEN").Total += .Item("EX42").Total

                    ' Exento equals Total, so Gravado always ends at 0 for this concept.
                    .Item("42").Exento = ACUM_FONDO_AHORRO
                    .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                End With : End With : End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first non-zero capture, or 0 if all are zero. An uncaptured
    ''' concept keeps its Total. Exento and Gravado are both forced to 0 whatever the Total is.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Capturado is not checked: the first non-zero of Cap1, Cap2 and Cap3 wins. If all are zero,
    ''' the existing Total is kept. This method writes the same concept 43 as
    ''' p_43_LiquidacionFondoAhorroTrabajador, so whichever runs last sets its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos)
        Try

            With mCONCEPTOS

                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                ' The add into PGR1 happens even when the Total was carried over unchanged.
                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' An uncaptured concept takes the Saldo of balance "54". A captured one takes the first
    ''' non-zero capture, or 0 if all are zero. Exento and Gravado are both 0.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' When the lookup yields Nothing, the Total is left as it was instead of
                    ' failing on .Saldo.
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
    ''' Mirrors concept 44 but reads balance "54A" for the uncaptured amount. Exento and Gravado are
    ''' both 0.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' An uncaptured concept takes concept 54's AcumuladoAnual minus half of concept 71's Total.
    ''' Exento and Gravado are not touched here, so they keep earlier values.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' Example: AcumuladoAnual 5000 and a concept 71 Total of 600 give 5000 - 300 =
                    ' 4700.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Like concept 43, this method leaves Exento and Gravado unchanged and reads the current Total
    ''' of concept 71, so 71 must already be computed.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    ' This uses the same formula as the worker settlement, from concept 54A and
                    ' half of 71.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)

                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first non-zero capture; if all three are zero, the existing
    ''' Total stays. An uncaptured concept sums 44, 44A and 28.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos)
        Try

            With mCONCEPTOS
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Example: 44 = 1000, 44A = 1000 and 28 = 50 give 2050.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source concepts are zeroed on both branches so their amounts appear only
                ' under 44Z. A second uncaptured run would then sum zeros and give 0.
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
    ''' Each branch caps the exempt part at minimum wage × 30, rounded to a whole number. The exempt
    ''' part goes to EX49, EXEN and concept 49, and only the excess over the cap goes to PGR1.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mPERIODO : With mTRABAJADOR : With mCONCEPTOS
                    Dim DIAS_PAGO_FDESPENSA As Integer
                    Dim FACTOR_DESPENSA, DEDUCCION_PERMITIDA As Double

                    Dim vigenteMA = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(mTRABAJADOR.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)


                    If .Item("45").Capturado Then
                        ' Example: a minimum wage of 100 gives a ceiling of 3000. Math.Round then
                        ' drops any cents to a whole amount.
                        DEDUCCION_PERMITIDA = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30

                        DEDUCCION_PERMITIDA = Math.Round(DEDUCCION_PERMITIDA, 0)

                        ' The captured path reads only Cap1.
                        .Item("45").Total = .Item("45").Cap1
                        'deducción de vales de despensa
                        Dim gravado_despensa_desde As Double = IIf(.Item("45").Total <= DEDUCCION_PERMITIDA, .Item("45").Total, DEDUCCION_PERMITIDA)

                        ' The exempt amount is the lower of Total and the ceiling. Example: Total
                        ' 3500 with a ceiling of 3000 gives EX49 3000, and PGR1 grows by 500.
                        .Item("EX49").Total = gravado_despensa_desde
                        .Item("EXEN").Total += .Item("EX49").Total

                        .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total

                        ' The exempt figure is written to concept 49, not 45. Its Gravado uses
                        ' concept 49's own Total.
                        .Item("49").Exento = gravado_despensa_desde
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento

                    Else

                        ' The sum of Double totals is stored in an Integer, so VB rounds
                        ' fractional days to the nearest whole number, with ties to even.
                        DIAS_PAGO_FDESPENSA = .Item("DVIG").Total + _
                                                                   .Item("DVAC").Total + _
                                                                   .Item("DFXV").Total
                        DEDUCCION_PERMITIDA = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                        DEDUCCION_PERMITIDA = Math.Round(DEDUCCION_PERMITIDA, 0)

                        ' Total starts at 0, so outside the first sequence of an "S" or "Q"
                        ' category the result is 0.
                        FACTOR_DESPENSA = 0
                        .Item("45").Total = 0
                        ' Only the first sequence of a period whose category starts with "S" or
                        ' "Q" produces a voucher amount.
                        If (Mid(mPERIODO.Categoria, 1, 1) = "S" And mPERIODO.SecuenciaActual = 1) Or (Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.SecuenciaActual = 1) Then
                            'calcular
                            If .Item("45").Capturado = True Then
                                FACTOR_DESPENSA = .Item("45").Cap1
                            Else
                                Dim FactorDespensax As Double = 0
                                ' "S" as the first character of TipoTrabajador selects
                                ' ValesDespensaSp; anything else selects ValesDespensaCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    FactorDespensax = MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                                Else
                                    FactorDespensax = MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                                End If
                                ' Example: SueldoDiario 200, 15 days, concept 14 Total 100 and a
                                ' factor of 0.1 give (3000 + 100) × 0.1 = 310.
                                FACTOR_DESPENSA = ((mTRABAJADOR.SueldoDiario * DIAS_PAGO_FDESPENSA) + .Item("14").Total) * FactorDespensax
                            End If
                        End If
                        If FACTOR_DESPENSA > DEDUCCION_PERMITIDA Then FACTOR_DESPENSA = DEDUCCION_PERMITIDA
                        ' Rounding goes up only when the fraction is above one half, so 310.5
                        ' becomes 310 and 310.51 becomes 311. Decimal.Truncate works on the value
                        ' after conversion to Decimal.
                        If (FACTOR_DESPENSA - Decimal.Truncate(FACTOR_DESPENSA) > 0.5) Then
                            FACTOR_DESPENSA = Decimal.Truncate(FACTOR_DESPENSA) + 1
                        Else
                            FACTOR_DESPENSA = Decimal.Truncate(FACTOR_DESPENSA)
                        End If

                        .Item("45").Total = FACTOR_DESPENSA

                        'deducción de vales de despensa
                        Dim gravado_despensa_desde As Double = IIf(.Item("45").Total <= DEDUCCION_PERMITIDA, .Item("45").Total, DEDUCCION_PERMITIDA)

                        ' The ceiling is a whole number and the amount was clamped before
                        ' rounding, so Total never exceeds it here. EX49 therefore equals Total
                        ' and PGR1 grows by 0 on this branch.
                        .Item("EX49").Total = gravado_despensa_desde
                        .Item("EXEN").Total += .Item("EX49").Total

                        .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total

                        .Item("49").Exento = gravado_despensa_desde
                        .Item("49").Gravado = .Item("49").Total - .Item("49").Exento
                    End If

                End With : End With : End With
        Catch ex As Exception
            ' The worker key is included so a failure in a batch can be traced to one worker.
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Capturado is not checked. Cap1 is days paid at 40% of SueldoDiario, Cap2 is days at the full
    ''' SueldoDiario, and Cap3 is a direct amount. Example: SueldoDiario 200 and Cap1 = 3 give 240.
    ''' If all three are zero, the Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos)
        Try

            With mCONCEPTOS : With mTRABAJADOR

                    If mCONCEPTOS.Item("46").Cap1 <> 0 Then
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * 0.4 * (mCONCEPTOS.Item("46").Cap1)
                    ElseIf mCONCEPTOS.Item("46").Cap2 <> 0 Then
                        mCONCEPTOS.Item("46").Total = .SueldoDiario * (mCONCEPTOS.Item("46").Cap2)
                    ElseIf mCONCEPTOS.Item("46").Cap3 <> 0 Then
                        mCONCEPTOS.Item("46").Total = mCONCEPTOS.Item("46").Cap3
                    End If
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("46").Total

                    mCONCEPTOS.Item("46").Exento = 0
                    mCONCEPTOS.Item("46").Gravado = mCONCEPTOS.Item("46").Total - mCONCEPTOS.Item("46").Exento
                End With : End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1, and 46B, 46C and 46D are left as they were. Otherwise the
    ''' worker's first incapacity row is split into four concepts: 40% illness into 46A, 60% illness
    ''' into 46B, work risk into 46C and maternity into 46D. All four are 0 when no row matches.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS : With mTRABAJADOR
                    If mCONCEPTOS.Item("46A").Capturado Then
                        mCONCEPTOS.Item("46A").Total = mCONCEPTOS.Item("46A").Cap1
                    Else
                        Dim filtro As String
                        ' Single quotes in the key are doubled so the DataTable.Select expression
                        ' stays a valid string literal.
                        filtro = "(CLAVE_TRABAJADOR = '" & Replace(mTRABAJADOR.Clave.Trim, "'", "''") & "')"

                        Dim drw_aus() As DataRow
                        Dim duracion_incap As Integer

                        Dim tipo_incap As String
                        Dim clasificacion_incap As String

                        Dim sub_enfermedad_al_40 As Double = 0 'pago por enfermedad del 40%
                        Dim sub_enfermedad_al_60 As Double = 0 'pago por enfermedad del 60% ' gastos medicos
                        Dim sub_rt As Double = 0
                        Dim sub_maternidad As Double = 0

                        ' Only the first matching row is used; any other incapacity rows for the
                        ' worker are ignored.
                        drw_aus = gdtINCAPACIDADESANTI.Select(filtro)
                        If drw_aus.Length > 0 Then
                            With drw_aus(0)
                                ' Fields are converted implicitly. A null column makes the
                                ' conversion throw, which the Catch below reports.
                                duracion_incap = .Item("duracion")
                                tipo_incap = .Item("tipo")
                                clasificacion_incap = .Item("clasificacion")
                            End With

                            ' For "EG" with a classification starting with "2", three days are
                            ' removed from any duration above 3. Example: 7 days becomes 4, while
                            ' 3 days stays 3.
                            If tipo_incap.Trim = "EG" Then
                                If Mid(clasificacion_incap, 1, 1) = "2" Then
                                    If duracion_incap > 3 Then
                                        duracion_incap = duracion_incap - 3
                                    End If
                                End If
                            End If

                            ' For these TipoFactor codes, "EG" pays SueldoDiario at both 40% and
                            ' 60%. Example: SueldoDiario 200 over 4 days gives 320 into 46A and
                            ' 480 into 46B. For other workers, "EG" pays only 60% of
                            ' SueldoIntegrado.
                            If Array.IndexOf(New String() {"CB", "CC", "CD", "CE", "SA"}, mTRABAJADOR.TipoFactor.Trim) >= 0 Then 'trabajadores sindicalizados
                                If tipo_incap.Trim = "EG" Then
                                    'SALARIO DIARIO
                                    sub_enfermedad_al_40 = mTRABAJADOR.SueldoDiario * duracion_incap * 0.4
                                    sub_enfermedad_al_60 = mTRABAJADOR.SueldoDiario * duracion_incap * 0.6
                                    sub_rt = 0
                                    sub_maternidad = 0
                                Else
                                    ' "AT" and "RT" pay the full SueldoIntegrado for each day into
                                    ' the work-risk amount.
                                    If tipo_incap.Trim = "AT" Or tipo_incap.Trim = "RT" Then 'RT riesgo del trabajo
                                        sub_enfermedad_al_40 = 0
                                        sub_enfermedad_al_60 = 0
                                        sub_rt = mTRABAJADOR.SueldoIntegrado * duracion_incap
                                        sub_maternidad = 0
                                    End If
                                    'SUELDO INTEGRADO

                                    If tipo_incap.Trim = "POS" Or tipo_incap.Trim = "ENL" Or tipo_incap.Trim = "PRE" Or tipo_incap.Trim = "MAT" Then
                                        ' "POS", "ENL", "PRE" and "MAT" pay the full
                                        ' SueldoIntegrado for each day into the maternity amount.
                                        ' Any other type code leaves all four amounts at 0.
                                        sub_enfermedad_al_40 = 0
                                        sub_enfermedad_al_60 = 0
                                        sub_rt = 0
                                        sub_maternidad = mTRABAJADOR.SueldoIntegrado * duracion_incap
                                    End If
                                End If
                            Else 'empleados
                                If tipo_incap.Trim = "EG" Then
                                    sub_enfermedad_al_40 = 0
                                    sub_enfermedad_al_60 = mTRABAJADOR.SueldoIntegrado * duracion_incap * 0.6
                                    sub_rt = 0
                                    sub_maternidad = 0
                                Else
                                    If tipo_incap.Trim = "AT" Or tipo_incap.Trim = "RT" Then
                                        sub_enfermedad_al_40 = 0
                                        sub_enfermedad_al_60 = 0
                                        sub_rt = mTRABAJADOR.SueldoIntegrado * duracion_incap
                                        sub_maternidad = 0
                                    End If

                                    If tipo_incap.Trim = "POS" Or tipo_incap.Trim = "ENL" Or tipo_incap.Trim = "PRE" Or tipo_incap.Trim = "MAT" Then
                                        sub_enfermedad_al_40 = 0
                                        sub_enfermedad_al_60 = 0
                                        sub_rt = 0
                                        sub_maternidad = mTRABAJADOR.SueldoIntegrado * duracion_incap
                                    End If
                                End If
                            End If
                        End If

                        ' All four concepts are overwritten on this branch, so a 46B value set
                        ' before this call is replaced.
                        mCONCEPTOS.Item("46A").Total = sub_enfermedad_al_40
                        mCONCEPTOS.Item("46B").Total = sub_enfermedad_al_60
                        mCONCEPTOS.Item("46C").Total = sub_rt
                        mCONCEPTOS.Item("46D").Total = sub_maternidad
                    End If

                    ' Only 46A is added to PGR1 here; 46B is added by p_46B_INCAPACIDAD_AL_60,
                    ' which must run after this method.
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("46A").Total

                    mCONCEPTOS.Item("46A").Exento = 0
                    mCONCEPTOS.Item("46A").Gravado = mCONCEPTOS.Item("46A").Total - mCONCEPTOS.Item("46A").Exento
                End With : End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept replaces, with Cap1, the Total that p_46A_INCAPACIDAD_AL_40 wrote.
    ''' Otherwise that earlier Total is kept, added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As Cls_Collection_conceptos, ByVal mANUALES As Cls_Collection_conceptos, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("46B").Capturado Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If

                .Item("PGR1").Total += .Item("46B").Total

                .Item("46B").Exento = 0
                .Item("46B").Gravado = .Item("46B").Total - .Item("46B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function

End Class
