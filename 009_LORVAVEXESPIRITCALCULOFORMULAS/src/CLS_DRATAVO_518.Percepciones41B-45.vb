' Computes the payroll concepts 41B through 45 for one worker in one period, each function reading
' and writing entries of the concepts collection by code. Each function sets Total, and for most
' concepts also Exento and Gravado, and several add the taxable amount to the running totals PGR1
' or PSGR. Where a concept is marked Capturado, the typed-in value (Cap1, or the first nonzero of
' Cap1..Cap3) takes precedence over the computed one. Call order matters: 41B reads 40B, 41C
' overwrites 40B, and 44Z consumes and then zeroes 44, 44A and 28, so it must run after them.
' Errors are caught, shown in a message box and not rethrown, so calculation continues with
' whatever was already written.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_DRATAVO_518
    Implements I_FORMULARIO


#Region "Formulas"

    ''' <summary>
    ''' When 41B is captured, Cap1 is the amount. Otherwise, only for company "005" with branch
    ''' "005", it copies Cap1 of 40B. In any other case Total keeps whatever value it already held.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                          As Object

        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = mCONCEPTOS("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = mCONCEPTOS("40B").Cap1
                End If
                ' Because this is an accumulation, running the formula twice in one calculation
                ' adds 41B to PGR1 twice.
                .Item("PGR1").Total += mCONCEPTOS("41B").Total
                .Item("41B").Exento = 0
                ' No exempt part, so the whole amount is taxable: a Total of 500 gives Gravado
                ' 500.
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With

        Catch ex As Exception
            ' The exception is swallowed after the message, so PGR1 may already include the amount
            ' even if a later step failed.
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes 41C as a number of days of daily salary and mirrors the result into 40B, both fully
    ''' taxable. Only 41C is added to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                            As Object


        '41C     PREMIO ASISTENCIA CC
        '40B     ASISTENCIA PERFECTA

        Try
            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    ' Here Cap1 is a day count, not an amount: Cap1 2 with SueldoDiario 300 gives
                    ' 600.
                    .Item("41C").Total = mCONCEPTOS("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    ' PARA CC
                    .Item("40B").Total = .Item("41C").Total
                    ' 40B gets the same value as 41C, with no exempt part.
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    'Anulamos p/no pago cuando ausencias
                    If ((.Item("DAUS").Total - .Item("DIASO").Total) = 0) = False Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If
                    ' PARA CC
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' Only 41C is accumulated into PGR1; the mirrored 40B value is not added here.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)

        End Try

    End Function

    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                            As Object

        '41D     PREMIO PRODUCTIVIDAD

        Try
            ' 41D has no computed path: when it is not captured, the existing Total is still added
            ' to PGR1 and made fully taxable.
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = mCONCEPTOS("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)

        End Try

    End Function

    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                           As Object

        '41E     PRODUCTIVIDAD VENTAS

        Try
            ' Same pattern as 41D: the captured Cap1 or the existing Total goes to PGR1, all of it
            ' taxable.
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = mCONCEPTOS("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)

        End Try

    End Function


    ''' <summary>
    ''' Computes concept 42 from the days counted for the period, the daily salary and a rate
    ''' parameter. It caps the amount, splits off the part still exempt this month into Exento and
    ''' EX42, and adds the taxable rest to PSGR. With MOD_CALCULO "F", vacation days are left out
    ''' and, unless IsFiniquito is nonzero, the concept is cleared. For company "001" workers
    ''' flagged COMP_EJECUTIVA, the result is also subtracted from concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, _
                                     ByVal MOD_CALCULO As String) _
                                     As Object


        Dim DS_LIMITE_UMA As Double


        Dim EXENTO_UMA As Double

        Dim DiasBaseFondoAhorro As Double

        Dim DIAS_AUS As Double
        Dim DIAS_ASISTIDOS As Double = 0

        Dim MontoDiario As Double
        Dim Cuatrimestres As Double
        Dim DiasTrabajados As Double = 0

        Dim mESTE_PERIODO As CLS_PERIODO

        Try
            mESTE_PERIODO = mPERIODO
            Dim mEMPLEADO As CLS_TRABAJADORc = mTRABAJADOR
            Dim mNOMINA As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            ' The AplicaUma text "SI" selects UMA_Diario; any other value selects SalarioMinimoDf
            ' as the daily base of the cap.
            DS_LIMITE_UMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Exento_UMA is used directly as a boolean here, unlike AplicaUma, which is compared
            ' with "SI".
            EXENTO_UMA = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            DiasBaseFondoAhorro = mNOMINA("DVAC").Total    ''Aqui puede ser Aguinaldo o vacaciones

            If MOD_CALCULO = "F" Then
                DiasBaseFondoAhorro = 0
            End If

            ' Monthly cap is daily base × 30 × 10 × 0.13; a base of 100 gives 3900. The next step
            ' turns it into a per-day figure times the days counted: 3900 / 30 = 130, and with 15
            ' days that gives 1950.
            DS_LIMITE_UMA = DS_LIMITE_UMA * 30 * 10 * 0.13
            DS_LIMITE_UMA = (DS_LIMITE_UMA / 30) * (mNOMINA("DNOM").Total + DiasBaseFondoAhorro + mNOMINA("SEPD").Total + mNOMINA("DPEND").Total + mNOMINA("DIASO").Total)

            ' Exempt room uses the same monthly formula, minus the EX42 already accumulated this
            ' month, and is floored at zero. For example 3900 − 3000 leaves 900, while 3900 − 4000
            ' leaves 0.
            EXENTO_UMA = EXENTO_UMA * 30 * 10 * 0.13
            EXENTO_UMA = EXENTO_UMA - mACUMULADOS("EX42").AcumuladoMensual
            EXENTO_UMA = IIf(EXENTO_UMA <= 0, 0, EXENTO_UMA)

            Dim DIAS_DEL_MES As Integer = mESTE_PERIODO.Dias    ''UNA QUINCENA =15
            With mCONCEPTOS
                ' In the captured path Cap1 is the amount and all of it is recorded as exempt;
                ' neither the cap nor the exempt room is applied.
                If .Item("42").Capturado Then
                    If .Item("42").Cap1 <> 0 Then
                        .Item("42").Total = .Item("42").Cap1
                        MontoDiario = .Item("42").Total
                    Else
                        MontoDiario = 0
                        .Item("42").Total = MontoDiario
                    End If

                    ' When MOD_CALCULO is "F" and IsFiniquito converts to 0, all captures are
                    ' cleared and Capturado is reset. Any later call then goes to the computed
                    ' path.
                    If MOD_CALCULO = "F" And CLng(.Item("42").IsFiniquito) = 0 Then
                        MontoDiario = 0
                        .Item("42").Cap1 = MontoDiario
                        .Item("42").Cap2 = MontoDiario
                        .Item("42").Cap3 = MontoDiario
                        .Item("42").Total = MontoDiario
                        .Item("42").Capturado = False
                    End If
                    mCONCEPTOS("42").Exento = MontoDiario
                Else

                    ' The department is wrapped in commas before searching, so the parameter list
                    ' needs commas at both ends for its first and last entries to match: ",304,"
                    ' matches ",304,1022,". Leaving the function here leaves 42 and PSGR
                    ' untouched.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                        Exit Function
                    End If
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                        Exit Function
                    End If

                    DIAS_AUS = .Item("DVIG").Total + DiasBaseFondoAhorro + .Item("SEPD").Total + .Item("DPEND").Total

                    DIAS_ASISTIDOS = DiasBaseFondoAhorro + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    DiasTrabajados = .Item("DAUS").Total - .Item("DIASO").Total
                    ' Days counted = DVIG + (base days + DIASC + DPEND + SEPD) − (DAUS − DIASO),
                    ' floored at zero. With DVIG 15, DAUS 2 and all others 0, this gives 13.
                    DIAS_AUS = .Item("DVIG").Total + DIAS_ASISTIDOS - DiasTrabajados
                    If DIAS_AUS <= 0 Then
                        DIAS_AUS = 0
                    End If

                    ' The first letter of the trimmed worker type chooses the rate: "S" uses
                    ' FondoAhorroSp, anything else uses FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        Cuatrimestres = gPARAMS02.FondoAhorroSp
                    Else
                        Cuatrimestres = gPARAMS02.FondoAhorroCp
                    End If


                    ' For example, 300 daily salary × 13 days × 0.13 gives 507.
                    MontoDiario = (mEMPLEADO.SueldoDiario * DIAS_AUS * Cuatrimestres)

                    ' Cap1 is filled with the computed day count even though the concept is not
                    ' captured.
                    .Item("42").Cap1 = DIAS_AUS
                    .Item("42").Total = MontoDiario
                    If MOD_CALCULO = "F" And CLng(.Item("42").IsFiniquito) = 0 Then
                        MontoDiario = 0
                        .Item("42").Cap1 = MontoDiario
                        .Item("42").Cap2 = MontoDiario
                        .Item("42").Cap3 = MontoDiario
                        .Item("42").Total = MontoDiario
                        .Item("42").Capturado = False
                    End If

                    ' The cap is applied after Total was set above; Total is overwritten later
                    ' with the capped value.
                    If MontoDiario > DS_LIMITE_UMA Then
                        MontoDiario = DS_LIMITE_UMA
                    End If

                    ' Exempt is the smaller of the capped amount and the remaining monthly exempt
                    ' room.
                    If MontoDiario > EXENTO_UMA Then
                        mCONCEPTOS("42").Exento = EXENTO_UMA
                    Else
                        mCONCEPTOS("42").Exento = MontoDiario
                    End If

                End If

                ' Final Total: the capped amount in the computed path, or the captured amount (or
                ' 0) in the captured path.
                .Item("42").Total = MontoDiario
                ' EX42 mirrors the exempt part so later steps can read it as its own concept.
                .Item("EX42").Total = .Item("42").Exento
                'NO APLICA CUANDO ES LIQ AGUINALDO ENE
                If mESTE_PERIODO.TipoNomina = 6 Then
                    ' For TipoNomina 6, the amount, its exempt part and EX42 are all zeroed, so
                    ' PSGR receives nothing below.
                    mCONCEPTOS("42").Total = 0
                    mCONCEPTOS("EX42").Total = 0
                    mCONCEPTOS("42").Exento = 0
                    mCONCEPTOS("42").Gravado = 0
                End If
                ' PSGR gets only the taxable difference; 42's own Gravado is written only in the
                ' TipoNomina 6 branch.
                .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                ' For company "001", the worker's row is looked up in gdtDATOsEXTRAS, doubling
                ' single quotes so the key is valid inside the Select filter. A DBNull
                ' COMP_EJECUTIVA counts as False.
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                    Dim ROWs_EXT() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim COMP_EJECTIVA As Boolean = False
                    If ROWs_EXT.Length > 0 Then
                        COMP_EJECTIVA = IIf(IsDBNull(ROWs_EXT(0).Item("COMP_EJECUTIVA")) = False, ROWs_EXT(0).Item("COMP_EJECUTIVA"), False)
                    End If
                    If COMP_EJECTIVA = True Then
                        If mNOMINA("13").Total > 0 Then
                            ' Concept 13 is reduced by 42 and made fully taxable: 13 of 5000 with
                            ' 42 of 400 leaves 4600.
                            .Item("13").Total -= mCONCEPTOS("42").Total
                            mCONCEPTOS("13").Exento = 0

                            mCONCEPTOS("13").Gravado = mCONCEPTOS("13").Total - mCONCEPTOS("13").Exento
                        End If
                    End If
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' 42A takes the first nonzero of Cap1, Cap2 and Cap3 when captured, and otherwise keeps its
    ''' Total. Exento and Gravado are both forced to zero, and nothing is added to a running total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                               As Object


        '42A INTERESES FONDO AHORRO.
        '42A.Exento=0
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
    ''' Shorter signature than the other formulas. It writes concept 43, which the fund liquidation
    ''' formula below also writes, so whichever runs last decides 43's Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                  ByVal mPERIODO As CLS_PERIODO,
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                  As Object

        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = mCONCEPTOS("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' When 44 is not captured, it is taken from the balance "54" if that entry exists, treated as
    ''' fully exempt, and added to EX44. In the captured path Exento, Gravado and EX44 are left as
    ''' they were.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                         ByVal mPERIODO As CLS_PERIODO, _
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                                         As Object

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
                    ' Selecting on the Is Nothing result means a missing balance leaves 44
                    ' unchanged.
                    Select Case mSALDOS("54") Is Nothing
                        Case False
                            .Total = mSALDOS("54").Saldo
                            .Exento = .Total
                            .Gravado = 0
                            mCONCEPTOS("EX44").Total += .Total
                    End Select
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Same rules as 44, but using balance "54A". Both add into EX44, so after both run EX44 holds
    ''' their sum on top of any prior value.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                       ByVal mPERIODO As CLS_PERIODO, _
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                                       As Object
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
                    Select Case mSALDOS("54A") Is Nothing
                        Case False
                            .Total = mSALDOS("54A").Saldo
                            .Exento = .Total
                            .Gravado = 0
                            mCONCEPTOS("EX44").Total += .Total
                    End Select
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Uncaptured 43 is the annual accumulation of 54 minus half of 71's Total: 12000 − 2000 / 2 =
    ''' 11000. Exento and Gravado are not set here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                          ByVal mPERIODO As CLS_PERIODO, _
                                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                                          As Object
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
    ''' Captured 43A takes the first nonzero of Cap1, Cap2 and Cap3, or 0 if all are zero. Exento
    ''' and Gravado are left untouched.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                                        As Object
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
                    ' It uses the same formula as the worker liquidation, but on the company
                    ' concept 54A.
                    .Total = mCONCEPTOS("54A").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Consolidates 44, 44A and 28 into 44Z and then zeroes those three, so the amounts appear only
    ''' under 44Z. For example 1000 + 1000 + 200 gives 2200. EX44 is not cleared.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) _
                                      As Object

        Try
            With mCONCEPTOS
                ' If 44Z is captured with all three caps at zero, its previous Total is kept, yet
                ' the source concepts are still zeroed.
                If .Item("44Z").Capturado Then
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
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                ' 44Z carries neither an exempt nor a taxable amount.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)

        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45 either as a percentage of salary or as a prorated fixed parameter,
    ''' depending on CategoriaFactor. It caps the amount, splits off the remaining monthly exempt
    ''' room, and writes 45, 49 and EX49. The taxable part goes to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                       ByVal mPERIODO As CLS_PERIODO, _
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) _
                                       As Object

        ' Declared outside Try so the error message can include the worker key.
        Dim mEMPLEADO As CLS_TRABAJADORc = Nothing

        Try
            Dim mNOMINA As CLS_COLLECTION_CONCEPTOS
            Dim mESTE_PERIODO As CLS_PERIODO = mPERIODO
            mEMPLEADO = mTRABAJADOR
            mNOMINA = mCONCEPTOS
            Dim mACUMULADOS As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim SALARIO_LIMITE As Double
            Dim EXENTO_UMA As Double
            Dim TOPE_VALES As Double
            Dim DIAS_ACUMULADOS As Double

            Dim DIAS_PAGO As Double = mNOMINA("DVIG").Total + mNOMINA("DVAC").Total + mNOMINA("SEPD").Total + mNOMINA("DPEND").Total
            ' Paid days = DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO); 15 − (2 − 0) gives 13.
            DIAS_PAGO -= mNOMINA("DAUS").Total - mNOMINA("DIASO").Total
            ' A worker hired within the period instead gets the days from hire to period end,
            ' inclusive: hired on the 10th with a period ending the 15th gives 6.
            If mEMPLEADO.FechaIngreso >= mESTE_PERIODO.FechaInicial And mEMPLEADO.FechaIngreso <= mESTE_PERIODO.FechaFinal Then
                DIAS_PAGO = DateDiff(DateInterval.Day, mEMPLEADO.FechaIngreso, mESTE_PERIODO.FechaFinal) + 1
            End If

            DIAS_ACUMULADOS = mACUMULADOS("DVIG").AcumuladoMensual + mACUMULADOS("DVAC").AcumuladoMensual + mACUMULADOS("SEPD").AcumuladoMensual + mACUMULADOS("DPEND").AcumuladoMensual
            DIAS_ACUMULADOS -= mACUMULADOS("DAUS").AcumuladoMensual - mACUMULADOS("DIASO").AcumuladoMensual

            Dim DIAS_DEL_MES As Integer = Date.DaysInMonth(Year(mESTE_PERIODO.FechaInicial), Month(mESTE_PERIODO.FechaInicial))

            SALARIO_LIMITE = IIf(mNOMINA("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SALARIO_EXENTO As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Cap = daily base × (15 + DPEND); 100 × 15 gives 1500.
            TOPE_VALES = SALARIO_LIMITE * (15 + mNOMINA("DPEND").Total)
            ' Monthly exempt room = 30 × daily exempt base − EX49 accumulated this month, floored
            ' at zero: 3000 − 1800 leaves 1200.
            EXENTO_UMA = SALARIO_EXENTO * 30
            EXENTO_UMA -= mACUMULADOS("EX49").AcumuladoMensual
            EXENTO_UMA = IIf(EXENTO_UMA <= 0, 0, EXENTO_UMA)

            Dim MontoVales As Double = 0
            Dim Porcentaje As Double
            Dim MontoExento As Double

            With mNOMINA
                ' The captured amount is limited only by the exempt room, not by the cap.
                If .Item("45").Capturado Then
                    If .Item("45").Cap1 <> 0 Then
                        MontoVales = .Item("45").Cap1
                    Else
                        MontoVales = 0
                    End If
                    If MontoVales > EXENTO_UMA Then
                        MontoExento = EXENTO_UMA
                    Else
                        MontoExento = MontoVales
                    End If
                Else
                    ' Category "C" applies a percentage to salary × days. Category "S" treats
                    ' ValesDespensaSc as a monthly amount prorated over 30: 900 / 30 × 13 gives
                    ' 390. Any other category leaves MontoVales at 0.
                    If mEMPLEADO.CategoriaFactor.Trim = "C" Then
                        Porcentaje = gPARAMS02.ValesDespensaCp
                        MontoVales = mEMPLEADO.SueldoDiario * DIAS_PAGO * Porcentaje
                    End If
                    If mEMPLEADO.CategoriaFactor.Trim = "S" Then
                        Porcentaje = gPARAMS02.ValesDespensaSc
                        MontoVales = (Porcentaje / 30) * DIAS_PAGO
                    End If
                    ' The cap comes before the exempt split, so Exento never exceeds the capped
                    ' amount.
                    If MontoVales > TOPE_VALES Then
                        MontoVales = TOPE_VALES
                    End If
                    If MontoVales > EXENTO_UMA Then
                        MontoExento = EXENTO_UMA
                    Else
                        MontoExento = MontoVales
                    End If
                End If

                ' Nothing is written when the amount is zero, so 45, 49 and EX49 keep any previous
                ' values. 49 and EX49 both receive the exempt part.
                If MontoVales > 0 Then
                    .Item("45").Total = MontoVales
                    .Item("45").Exento = MontoExento
                    .Item("49").Total = MontoExento
                    .Item("EX49").Total = MontoExento
                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mEMPLEADO.Clave.Trim & "): " & ex.Message)

        End Try

    End Function



#End Region

End Class
