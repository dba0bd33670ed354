' Computes a block of pay concepts for one worker, each stored as a CLS_CONCEPTO keyed by code in
' mCONCEPTOS. A concept marked Capturado takes its amount from the manual fields Cap1, Cap2 or
' Cap3; otherwise the amount is derived from the worker, the period, annual accumulations
' (mANUALES), balances (mSALDOS) or global parameters in gPARAMS02. Several methods also write
' into other concepts: running totals PGR1 and PSGR, mirrors such as 53E, 40B and EX42, and
' deductions from 13. Because of this, call order matters; p_44Z_LIQFAEMPTRAB_, for example, reads
' and then clears 44, 44A and 28. Results are left in the collections, not returned, and each
' method catches its own exceptions, shows them in a message box and keeps whatever it wrote
' before the failure.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
#Region "IMPORTS"
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_TABLAS
#End Region

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept 41A from captured input, adds fixed bonuses for certain position codes, then
    ''' copies the result to 53E and adds it to PGR1.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mTRABAJADOR
            With mPERIODO
                With mCONCEPTOS
                    Try

                        ' When captured, a nonzero Cap2 takes precedence over Cap1. When not
                        ' captured, Total keeps whatever value it held on entry.
                        If .Item("41A").Capturado Then
                            If .Item("41A").Cap2 <> 0 Then
                                .Item("41A").Total = .Item("41A").Cap2
                            Else
                                .Item("41A").Total = .Item("41A").Cap1
                            End If
                        End If

                        ' Bonuses apply only on month-end periods for company key "012". They are
                        ' added to the Total already set, not assigned. Mid takes characters 5 to
                        ' 7 of the trimmed position key, so "ABCD605" yields "605" and adds 100.
                        ' The three code groups share no value, so at most one addition applies
                        ' per call.
                        If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then
                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                                .Item("41A").Total += 100
                            End If

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                                .Item("41A").Total += 150
                            End If

                            If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or
                               Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                                .Item("41A").Total += 80
                            End If
                        End If


                        ' 53E is overwritten with 41A's final amount, bonus included, so it must
                        ' be read after this method runs.
                        .Item("53E").Total = .Item("41A").Total

                        ' PGR1 is accumulated rather than assigned, so calling this method twice
                        ' for the same worker counts 41A twice.
                        .Item("PGR1").Total += .Item("41A").Total

                        ' With Exento forced to 0, Gravado always equals Total.
                        .Item("41A").Exento = 0
                        .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

                    Catch oEX As Exception
                        MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & oEX.Message)
                    End Try
                End With
            End With
        End With
    End Function
    ''' <summary>
    ''' Sets concept 41B from Cap1 when captured; otherwise copies it from another concept for one
    ''' company and branch pair, then adds it to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mTRABAJADOR
            With mCONCEPTOS
                Try

                    If .Item("41B").Capturado Then
                        .Item("41B").Total = .Item("41B").Cap1
                    Else
                        ' This reads 40B.Cap1, the captured field, not the 40B.Total that
                        ' p_41C_PREMIO_ASISTENCIA_CC_ writes. Any other company or branch leaves
                        ' 41B.Total unchanged.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                            .Item("41B").Total = .Item("40B").Cap1
                        End If
                    End If

                    .Item("PGR1").Total += .Item("41B").Total

                    .Item("41B").Exento = 0
                    .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

                Catch oEX As Exception
                    MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & oEX.Message)
                End Try
            End With
        End With
    End Function

    ''' <summary>
    ''' Computes concept 41C as a number of days times the daily wage, mirrors the result into 40B
    ''' with zero exempt, and adds 41C to PGR1.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mTRABAJADOR
            With mCONCEPTOS

                Try

                    If .Item("41C").Capturado Then
                        ' Cap1 is taken as a day count. For example, Cap1 = 2 with SueldoDiario =
                        ' 350 gives 700, which is also copied to 40B.
                        .Item("41C").Total = (.Item("41C").Cap1 * mTRABAJADOR.SueldoDiario)
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                    Else
                        ''******************************************************************************************************************
                        'TRABAJADORES CON CATEGORIA S
                        ''******************************************************************************************************************
                        If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                            (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                            ' This path needs company "002", CategoriaFactor "S", worker type SNA
                            ' or SPA, and department 304 or 1022. It pays one day of wage before
                            ' the checks below.
                            .Item("41C").Total = mTRABAJADOR.SueldoDiario

                            ' The day is withdrawn unless DAUS equals DIASO and DIASR is zero. For
                            ' example, DAUS 15 and DIASO 14 leave a difference of 1, so 41C
                            ' becomes 0.
                            If Not ((.Item("DAUS").Total - .Item("DIASO").Total) = 0) Or .Item("DIASR").Total <> 0 Then
                                .Item("41C").Total = 0
                            End If

                            .Item("40B").Total = .Item("41C").Total
                            .Item("40B").Exento = 0
                            .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                        End If
                    End If
                    ' If neither branch assigned 41C, its prior Total is what gets added to PGR1.
                    .Item("PGR1").Total += .Item("41C").Total

                    .Item("41C").Exento = 0
                    .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

                Catch oEX As Exception
                    MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & oEX.Message)
                End Try
            End With
        End With
    End Function
    ''' <summary>
    ''' Uses Cap1 as the amount when captured; otherwise the existing Total is kept. In both cases
    ''' the amount is added to PGR1 as fully non-exempt.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            Try

                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            Catch oEX As Exception
                MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & oEX.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Same pattern as p_41D_PREMIO_PRODUCTIVIDAD_: Cap1 when captured, otherwise the prior Total,
    ''' added to PGR1 with Exento 0.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        With mCONCEPTOS
            Try

                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            Catch oEX As Exception
                MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & oEX.Message)
            End Try
        End With
    End Function

    ''' <summary>
    ''' Computes concept 42 either from captured input or from paid days times daily wage times a
    ''' rate. It caps the amount by a day-prorated base, splits out an exempt part limited by what
    ''' remains of a monthly exempt allowance, and feeds PSGR, EX42 and, for one company, concept
    ''' 13. MOD_CALCULO "F" changes the day count and can zero the concept.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                               ByVal MOD_CALCULO As String)

        Dim BaseFondoAhorroOLD As Double

        Dim BaseFondoAhorro As Double
        Dim ExentoFondoAhorro As Double
        Dim DiasFondoAhorro As Double
        Dim DiasPagadosFondoAhorro As Double
        Dim ImpFondoAhorro As Double
        Dim DiasPeriodo As Double

        Dim mDAUS As Double = 0
        Dim mDIASO As Double = 0
        Dim ESPECIAL As Double = 0

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS

                            ' The reference daily amount is the UMA when AplicaUma is "SI", and
                            ' the minimum wage otherwise. It sets the proration cap, while
                            ' iExentoFA below sets the exempt cap.
                            BaseFondoAhorroOLD = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI",
                                                      gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim iExentoFA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA,
                                                      gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)


                            DiasFondoAhorro = .Item("DVAC").Total

                            ' In mode "F" the DVAC days are excluded from both the proration base
                            ' and the paid-day count.
                            If MOD_CALCULO = "F" Then DiasFondoAhorro = 0

                            ' The reference is multiplied by 30 × 10 × 0.13, then prorated over
                            ' the listed days. For example, 100 gives 3900, and 15 days give 3900
                            ' / 30 × 15 = 1950.
                            BaseFondoAhorro = BaseFondoAhorroOLD * 30 * 10 * 0.13
                            BaseFondoAhorro = BaseFondoAhorro / 30 * (.Item("DNOM").Total + DiasFondoAhorro + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)

                            ExentoFondoAhorro = iExentoFA * 30 * 10 * 0.13

                            ' The monthly exempt ceiling is reduced by the exempt amount already
                            ' accumulated this month and floored at 0. For example, 3900 minus
                            ' 1000 leaves 2900.
                            ExentoFondoAhorro = ExentoFondoAhorro - mANUALES.Item("EX42").AcumuladoMensual

                            ExentoFondoAhorro = IIf(ExentoFondoAhorro <= 0, 0, ExentoFondoAhorro)

                            DiasPeriodo = mPERIODO.Dias

                            ' A captured amount comes only from Cap1; a Cap1 of zero means 0. The
                            ' whole captured amount becomes Exento, with no check against the
                            ' caps.
                            If mCONCEPTOS.Item("42").Capturado Then
                                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                    ImpFondoAhorro = mCONCEPTOS.Item("42").Total
                                Else
                                    ImpFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Total = 0
                                End If

                                ' In mode "F", a concept with IsFiniquito = 0 is fully cleared,
                                ' including the captured flag, so its final Total becomes 0.
                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                    ImpFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Cap1 = 0
                                    mCONCEPTOS.Item("42").Cap2 = 0
                                    mCONCEPTOS.Item("42").Cap3 = 0
                                    mCONCEPTOS.Item("42").Total = 0
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                .Item("42").Exento = ImpFondoAhorro
                            Else
                                ' The parameter lists are searched for ",key,", so a key matches
                                ' only if the list wraps every entry in commas. For example,
                                ' ",304,1022," matches department 304. Jumping to SALIDA leaves
                                ' concept 42 and every total below untouched.
                                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim() & ",") <> 0 Then
                                    GoTo SALIDA
                                End If

                                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                    GoTo SALIDA
                                End If

                                DiasPagadosFondoAhorro = .Item("DVIG").Total + DiasFondoAhorro + .Item("SEPD").Total + .Item("DPEND").Total

                                mDAUS = DiasFondoAhorro + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total

                                mDIASO = .Item("DAUS").Total - .Item("DIASO").Total

                                ' Paid days = DVIG + (DVAC or 0 in mode "F" + DIASC + DPEND +
                                ' SEPD) − (DAUS − DIASO). A negative result is treated as 0.
                                DiasPagadosFondoAhorro = .Item("DVIG").Total + mDAUS - mDIASO 'Total de DIAS pagados fondo ahorro

                                If DiasPagadosFondoAhorro <= 0 Then DiasPagadosFondoAhorro = 0

                                ' The rate depends only on the first character of the trimmed
                                ' worker type: "S" selects FondoAhorroSp, and anything else
                                ' selects FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    ESPECIAL = gPARAMS02.FondoAhorroSp
                                Else
                                    ESPECIAL = gPARAMS02.FondoAhorroCp
                                End If
                                ' For example, a daily wage of 400 × 15 days × 0.13 gives 780.
                                ImpFondoAhorro = mTRABAJADOR.SueldoDiario * DiasPagadosFondoAhorro * ESPECIAL

                                .Item("42").Cap1 = DiasPagadosFondoAhorro
                                .Item("42").Total = ImpFondoAhorro

                                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = 0 Then
                                    ImpFondoAhorro = 0
                                    mCONCEPTOS.Item("42").Cap1 = 0
                                    mCONCEPTOS.Item("42").Cap2 = 0
                                    mCONCEPTOS.Item("42").Cap3 = 0
                                    mCONCEPTOS.Item("42").Total = 0
                                    mCONCEPTOS.Item("42").Capturado = False
                                End If

                                ' The amount is capped by the prorated base, then the exempt part
                                ' is the smaller of the amount and the remaining monthly ceiling.
                                ' For example, 780 against a base of 1950 and a ceiling of 2900
                                ' leaves 780, all of it exempt.
                                If ImpFondoAhorro > BaseFondoAhorro Then ImpFondoAhorro = BaseFondoAhorro ' BajarExcentoFondoAhorro

                                If ImpFondoAhorro > ExentoFondoAhorro Then
                                    .Item("42").Exento = ExentoFondoAhorro
                                Else
                                    .Item("42").Exento = ImpFondoAhorro
                                End If

                            End If

                            ' This assignment applies to both branches, so a captured Cap1 and a
                            ' computed amount both end up as the final Total.
                            .Item("42").Total = ImpFondoAhorro

                            .Item("EX42").Total = .Item("42").Exento

                            ' PSGR receives only the non-exempt part. It is added before the
                            ' TipoNomina 6 reset below, so that reset does not undo this
                            ' contribution.
                            .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total

                            ' For payroll type 6, concept 42 and EX42 are zeroed after all the
                            ' computation above.
                            If mPERIODO.TipoNomina = 6 Then
                                .Item("42").Total = 0
                                .Item("EX42").Total = 0
                                .Item("42").Exento = 0
                                .Item("42").Gravado = 0
                            End If


                            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                                ' Single quotes in the worker key are doubled so that the
                                ' DataTable.Select filter expression stays a valid string literal.
                                Dim arrayDatosExtras() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                                Dim COMP_EJECUTIVA As Boolean = False
                                If arrayDatosExtras.Length > 0 Then
                                    ' Only the first matching row is used. A DBNull value or a
                                    ' missing row counts as False.
                                    COMP_EJECUTIVA = IIf(IsDBNull(arrayDatosExtras(0).Item("COMP_EJECUTIVA")) = False, arrayDatosExtras(0).Item("COMP_EJECUTIVA"), False)
                                End If
                                If COMP_EJECUTIVA = True Then
                                    ' For flagged workers, concept 13 is reduced by the final
                                    ' amount of 42, and its Exento is reset so that Gravado equals
                                    ' the reduced Total. This step runs only when 13 is positive.
                                    If .Item("13").Total > 0 Then
                                        .Item("13").Total -= .Item("42").Total
                                        .Item("13").Exento = 0
                                        .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                                    End If
                                End If
                            End If

                        End With
                    End With
                End With
            End With

        Catch oEX As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & oEX.Message)
        End Try
' This label is reached both by normal completion and by the two exclusion jumps in
' p_42_FondoAhorro.
SALIDA:
    End Function

    ''' <summary>
    ''' Sets concept 42A from the first nonzero of Cap1, Cap2 and Cap3, or 0, when captured.
    ''' Otherwise Total stays as it was. Exento and Gravado are always zeroed.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try
            'Intereses fondo de ahorro 
            mCONCEPTO = mCONCEPTOS.Item("42A")

            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0

        Catch oEX As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & oEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 for concept 43 when captured, adds it to PGR1, and marks it non-exempt.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so whichever runs later
    ''' decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch oEX As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & oEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 44 from the first nonzero captured field, or 0. When not captured, it takes the
    ''' balance of entry "54" from mSALDOS.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO

        Try

            mCONCEPTO = mCONCEPTOS.Item("44")

            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                ' If mSALDOS has no "54" entry, Total keeps its prior value. In every case Exento
                ' and Gravado end at 0.
                If mSALDOS.Item("54") Is Nothing = False Then
                    mCONCEPTO.Total = mSALDOS.Item("54").Saldo
                End If
            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0

        Catch oEX As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & oEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rules as p_44_DevolucionFondoAhorroTrabajador, applied to concept 44A with the balance
    ''' of mSALDOS entry "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            mCONCEPTO = mCONCEPTOS.Item("44A")
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                If mSALDOS.Item("54A") Is Nothing = False Then
                    mCONCEPTO.Total = mSALDOS.Item("54A").Saldo
                End If

            End If

            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = 0
        Catch oEX As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & oEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 43 from the first nonzero captured field, or 0. When not captured, it derives
    ''' the amount from 54's annual accumulation and half of 71's Total. Exento and Gravado are not
    ''' touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            'Devolución de aportación del trabajador 
            mCONCEPTO = mCONCEPTOS.Item("43")

            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                ' For example, AcumuladoAnual 6000 and 71 Total 1000 give 6000 − 500 = 5500.
                ' Concept 71 must already be computed for this value to hold.
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch oEX As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & oEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets concept 43A with the same captured-field precedence as the other liquidation methods.
    ''' The uncaptured formula reads the same 54 and 71 values as
    ''' p_43_LiquidacionFondoAhorroTrabajador.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mCONCEPTO As CLS_CONCEPTO
        Try
            'Devolución de aportación del patrón 
            mCONCEPTO = mCONCEPTOS.Item("43A")
            If mCONCEPTO.Capturado = True Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                Else
                    If mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    Else
                        If mCONCEPTO.Cap3 <> 0 Then
                            mCONCEPTO.Total = mCONCEPTO.Cap3
                        Else
                            mCONCEPTO.Total = 0
                        End If
                    End If
                End If
            Else
                mCONCEPTO.Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
            End If
        Catch oEX As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & oEX.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z, then clears those three. It must therefore run after
    ''' p_44_DevolucionFondoAhorroTrabajador and p_44A_DevolucionFondoAhorroEmpresa, and any later
    ''' reader of 44, 44A or 28 sees 0.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS

                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    Else
                        If .Item("44Z").Cap2 <> 0 Then
                            .Item("44Z").Total = .Item("44Z").Cap2
                        Else
                            ' If all three captured fields are zero, 44Z keeps its prior Total
                            ' instead of being set to 0.
                            If .Item("44Z").Cap3 <> 0 Then
                                .Item("44Z").Total = .Item("44Z").Cap3
                            End If
                        End If
                    End If
                Else
                    ' For example, 44 = 5000, 44A = 5000 and 28 = 300 give 10300.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source concepts are cleared even when 44Z was captured, so their computed
                ' amounts are dropped in that case.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch oEX As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & oEX.Message)
        End Try
    End Function

End Class
End Namespace
