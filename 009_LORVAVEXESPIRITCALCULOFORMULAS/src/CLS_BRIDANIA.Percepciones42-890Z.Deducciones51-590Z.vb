' Computes payroll concept amounts for one worker and one period. Results are written straight
' into the shared concept collection passed in: the Total, Exento, Gravado and capture fields of
' keys such as "42", "45", "51" and "PSGR". The savings-fund and voucher methods add their taxable
' remainder to "PSGR", and the net-salary adjustment adds to "PGR1", which both income-tax methods
' read as their base, so "50" must run before them. Some methods also read another's results: "53"
' copies "45", and "44Z" sums and then clears "44", "44A" and "28". Each method catches its own
' exceptions, shows them in a message box and keeps any writes already made.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.DATOS.ORM_ESPIRIT


Partial Public Class CLS_BRIDANIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Savings-fund contribution under "42". The amount is either the captured Cap1 or is derived
    ''' from daily salary, counted days and a factor chosen by worker type. It is then split into an
    ''' exempt part against an annual exempt limit, which is reduced by what "EX42" has already
    ''' accumulated. In calculation mode "F", vacation days are left out of the counts, and the
    ''' concept is zeroed unless it is flagged IsFiniquito. mSALDOS and mTIEMPoEXTRA are not read.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)

        'PARA EL 2009 EL LIMITE DEL FONDO AHORRO ES DE : 
        'Hasta a razon del 13% del salario minimo 54.47 x 0.13 = 708.11
        'Adicionalmente, a razón del 3% del salario o, en su caso del saldo restante, de la percepción individual más alta del trabajador.
        'PARA EL 2010 EL LIMITE DEL FONDO AHORRO ES DE : 
        'Hasta a razon del 13% del salario minimo 59.82 x 0.13 = 770.17

        Dim mFondoAhorroSp_Cp As Double
        ' Running contribution amount; it is what gets written to "42" at the end.
        Dim mTOT_42_EMP As Double
        ' Daily base (UMA or minimum wage) and the cap derived from it, prorated to this period's
        ' counted days.
        Dim mMontoFaSalarioMinimo, mMontoFaReditoSalarioMinimo As Double
        ' Same pair for the exempt limit. Its base is chosen by a separate flag, and the limit is
        ' reduced by the accumulated exempt amount rather than prorated.
        Dim mMontoFaSalarioMinimoExento, mMontoFaReditoSalarioMinimoExento As Double
        Dim mVacaVigente As Double
        Dim mDiasAusentismo As Double = 0
        Dim mDiasRestar_VacAusentismoViejo As Double = 0

        Try
            With mPERIODO
                With mTRABAJADOR
                    ' Inside these nested With blocks a leading dot resolves to mCONCEPTOS, the
                    ' innermost one.
                    With mCONCEPTOS


                        '================ CALCULO DE SALARIO MINIMO ===============
                        mMontoFaSalarioMinimo = IIf(mCONCEPTOS("42").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                        ' Exento_UMA is read as a Boolean, so the cap base and the exempt base can
                        ' differ for the same concept.
                        mMontoFaSalarioMinimoExento = IIf(mCONCEPTOS("42").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)


                        Dim mDiasVacGravado As Double = 0
                        ' Vacation days from "DVAC" count toward both the cap and the computed
                        ' days, except in mode "F", where they are set to zero.
                        mDiasVacGravado = mCONCEPTOS("DVAC").Total
                        If MOD_CALCULO = "F" Then
                            mDiasVacGravado = 0
                        End If

                        ' Period cap: base × 30 × 10 × 0.13, then divided by 30 and multiplied by
                        ' the counted days. Example: base 100 gives 3,900; divided by 30 that is
                        ' 130 per day; with 15 "DNOM" days and the other counts at zero, the cap
                        ' is 1,950.
                        mMontoFaReditoSalarioMinimo = (mMontoFaSalarioMinimo * 30 * 10) * 0.13
                        mMontoFaReditoSalarioMinimo = ((mMontoFaReditoSalarioMinimo / 30) * _
                                            (mCONCEPTOS("DNOM").Total + mDiasVacGravado + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total))

                        ' Exempt limit: the same base × 300 × 0.13 formula, not prorated by days,
                        ' minus the accumulated "EX42" and floored at zero. Example: base 100
                        ' gives 3,900; with 3,000 accumulated, 900 remains exempt.
                        mMontoFaReditoSalarioMinimoExento = (mMontoFaSalarioMinimoExento * 30 * 10) * 0.13
                        mMontoFaReditoSalarioMinimoExento = mMontoFaReditoSalarioMinimoExento - (mANUALES("EX42").AcumuladoMensual)
                        mMontoFaReditoSalarioMinimoExento = IIf(mMontoFaReditoSalarioMinimoExento <= 0, 0, mMontoFaReditoSalarioMinimoExento)

                        Dim mVDias As Double
                        mVDias = mPERIODO.Dias

                        '##########################################################################################################
                        '================================= CALCULO DEL FONDO DE AHORRO  =================================
                        '##########################################################################################################

                        If mCONCEPTOS("42").Capturado Then
                            ' A captured amount is taken from Cap1 as it is; unlike the computed
                            ' branch, it is not limited by the period cap, only split against the
                            ' exempt limit.
                            mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            mTOT_42_EMP = mCONCEPTOS("42").Total

                            If mTOT_42_EMP > mMontoFaReditoSalarioMinimoExento Then
                                .Item("42").Exento = mMontoFaReditoSalarioMinimoExento
                            Else
                                .Item("42").Exento = mTOT_42_EMP
                            End If

                            ' In mode "F", a captured contribution is wiped, including its capture
                            ' fields and flag, unless the concept is marked IsFiniquito. The final
                            ' writes then put zero in "42" and "EX42" and add nothing to "PSGR".
                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                mTOT_42_EMP = 0
                                mCONCEPTOS("42").Cap1 = mTOT_42_EMP
                                mCONCEPTOS("42").Cap2 = mTOT_42_EMP
                                mCONCEPTOS("42").Cap3 = mTOT_42_EMP
                                mCONCEPTOS("42").Total = mTOT_42_EMP
                                mCONCEPTOS("42").Capturado = False
                                .Item("42").Exento = mTOT_42_EMP
                            End If
                        Else
                            'DEPARTAMENTOS Y PUESTOS QUE NO RECIBEN FONDO DE AHORRO
                            If InStr(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                Exit Function
                            End If
                            If InStr(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                Exit Function
                            End If

                            mVacaVigente = mCONCEPTOS("DVIG").Total + mDiasVacGravado + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                            ' Days added back: vacation (when counted), "DIASC", "DPEND" and
                            ' "SEPD".
                            mDiasAusentismo = mDiasVacGravado + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total
                            ' Net absences: "DAUS" minus "DIASO"; this is subtracted from the day
                            ' count.
                            mDiasRestar_VacAusentismoViejo = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                            ' Contributory days = "DVIG" + added days − net absences. Example:
                            ' "DVIG" 15 and "DAUS" 2, with everything else at zero, gives 13.
                            mVacaVigente = mCONCEPTOS("DVIG").Total + mDiasAusentismo - mDiasRestar_VacAusentismoViejo
                            If mVacaVigente <= 0 Then
                                mVacaVigente = 0
                            End If

                            ' Only the first character of the trimmed worker type is checked: "S"
                            ' selects FondoAhorroSp, and anything else, an empty type included,
                            ' selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mFondoAhorroSp_Cp = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                            Else
                                mFondoAhorroSp_Cp = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                            End If

                            ' Amount = daily salary × contributory days × factor. Example: 500 ×
                            ' 13 × 0.1 = 650. Note that Cap1 records the day count, not the
                            ' amount.
                            mTOT_42_EMP = mTRABAJADOR.SueldoDiario * mVacaVigente * mFondoAhorroSp_Cp
                            mCONCEPTOS("42").Cap1 = mVacaVigente

                            If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                                mTOT_42_EMP = 0
                                mCONCEPTOS("42").Cap1 = mTOT_42_EMP
                                mCONCEPTOS("42").Cap2 = mTOT_42_EMP
                                mCONCEPTOS("42").Cap3 = mTOT_42_EMP
                                mCONCEPTOS("42").Total = mTOT_42_EMP
                                mCONCEPTOS("42").Capturado = False
                            End If

                            ' The amount is capped to the period limit and then split: anything
                            ' above the remaining exempt amount stays taxable. Example: an amount
                            ' of 650 with a cap of 1,950 and 900 exempt remaining gives 650 exempt
                            ' and nothing taxable.
                            If (mTOT_42_EMP > mMontoFaReditoSalarioMinimo) Then
                                mTOT_42_EMP = mMontoFaReditoSalarioMinimo
                            End If
                            If mTOT_42_EMP > mMontoFaReditoSalarioMinimoExento Then
                                .Item("42").Exento = mMontoFaReditoSalarioMinimoExento
                            Else
                                .Item("42").Exento = mTOT_42_EMP
                            End If
                        End If
                        '##########################################################################################################
                        '================================= CALCULO DEL FONDO DE AHORRO  =================================
                        '##########################################################################################################

                        .Item("42").Total = mTOT_42_EMP
                        ' "EX42" mirrors the exempt part; its annual accumulation is the same
                        ' value that lowers the exempt limit above.
                        .Item("EX42").Total = .Item("42").Exento
                        ' Only the taxable remainder is added to "PSGR". Because of the +=,
                        ' running this method twice in one calculation adds it twice.
                        .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)

                    End With
                End With
            End With

        Catch ex As Exception
            ' Any exception is only displayed; the remaining steps are skipped, writes already
            ' made stay, and the function returns no value either way.
            System.Windows.Forms.MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Employee savings-fund refund under "44". With a capture, the first nonzero of Cap1, Cap2 and
    ''' Cap3 is used, or zero if all three are zero. Otherwise the saved balance "54" is used, and
    ''' if that balance is missing, Total keeps its previous value.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Cuando hay un cambio de patron, los trabajadores recuperan su fondo de ahorro.
        'Para que no pueda hacer su retiro, es requisito que tenga todas sus prestaciones pagadas. La siguiente regla debe aplicar:
        'La suma de las claves 16, 17, 20, 23, 28, 34, 35, S2, PGNP (el saldo de las nominas posteriores a cambio de patron pagado en el FINIQ), 1Z, 30, 2Z, 44 y 1A, debe ser diferente de cero.

        Try
            With mCONCEPTOS
                With .Item("44")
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
                        If mSALDOS.Item("54") IsNot Nothing Then
                            .Total = mSALDOS.Item("54").Saldo
                        End If
                    End If
                    ' Exento and Gravado are forced to zero on every path, so the refund is
                    ' neither exempt nor taxable here.
                    .Exento = 0
                    .Gravado = 0
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same rule as the "44" refund, applied to the employer part: key "44A", fed from the saved
    ''' balance "54A".
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        'Cuando hay un cambio de patron, los trabajadores recuperan su fondo de ahorro.
        'Para que no pueda hacer su retiro, es requisito que tenga todas sus prestaciones pagadas. La siguiente regla debe aplicar:
        'La suma de las claves 16, 17, 20, 23, 28, 34, 35, S2, PGNP (el saldo de las nominas posteriores a cambio de patron pagado en el FINIQ), 1Z, 30, 2Z, 44 y 1A, debe ser diferente de cero.

        Try
            With mCONCEPTOS
                With .Item("44A")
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
                        If mSALDOS.Item("54A") IsNot Nothing Then
                            .Total = mSALDOS.Item("54A").Saldo
                        End If
                    End If

                    .Exento = 0
                    .Gravado = 0
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Consolidates the refund keys into "44Z". With a capture, the first nonzero of Cap1, Cap2 and
    ''' Cap3 is used; otherwise "44Z" is the sum of "44", "44A" and "28". The three source totals
    ''' are zeroed on both paths, so this must run after the "44" and "44A" methods, and the refund
    ''' is not counted twice. With a capture, their computed amounts are dropped rather than added.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Devolucion de Fondo de Ahorro
        'Clave del Padre: 44Z
        'Clave de Ley: PC45
        'Tipo de gravado: modificado 07-02-2025, ya no se grava en ISR

        'Si estamos en un finiquito, habra que pasar el total de estas claves a la clave 44Z.
        ' 44 clave de calculo
        ' 44A clave de calculo
        ' 28

        Try
            With mCONCEPTOS
                With .Item("44Z")
                    ' If all three captures are zero, Total keeps whatever it already held; the
                    ' "44" and "44A" methods set zero in that case.
                    If .Capturado Then
                        If .Cap1 <> 0 Then
                            .Total = .Cap1
                        ElseIf .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        End If

                    Else
                        .Total = mCONCEPTOS.Item("44").Total + mCONCEPTOS.Item("44A").Total + mCONCEPTOS.Item("28").Total
                    End If

                    ' Because these are zeroed on both paths, a second call without a capture
                    ' leaves "44Z" at zero.
                    mCONCEPTOS.Item("44").Total = 0
                    mCONCEPTOS.Item("44A").Total = 0
                    mCONCEPTOS.Item("28").Total = 0

                    .Exento = 0
                    .Gravado = 0
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Grocery-voucher amount under "45", with its exempt part in "49" and "EX49". A captured Cap1
    ''' is used as it is. Otherwise, only workers with CategoriaFactor "S" get daily salary ×
    ''' counted days × ValesDespensaSp, capped at base × (15 + "DPEND"). The exempt part is that
    ''' amount limited to base × 30 minus what "EX49" has already accumulated. Other workers without
    ''' a capture get zero on all four keys.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
       ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' mTOT_49_EMP holds the remaining exempt room for "49", not an amount paid.
        Dim mTOT_49_EMP, MontoSalarioMinimoDf, mMontoSalarioMinimoExento As Double

        'AUDITADO 13 /DIC /2021
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        Dim mDiasVigentesCalculo As Double
                        Dim mDiasVigentesAcumulados As Double
                        ' Counted days: "DVIG" + "DVAC" + "SEPD" + "DPEND" minus net absences
                        ' ("DAUS" − "DIASO"). Vacation is included here in every mode.
                        mDiasVigentesCalculo = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                        mDiasVigentesCalculo = mDiasVigentesCalculo - (.Item("DAUS").Total - .Item("DIASO").Total)
                        ' When the hire date falls inside the period, the count becomes the
                        ' calendar days from hire to period end, inclusive. Example: hired on the
                        ' 10th, period ending on the 15th, gives 6.
                        If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                            mDiasVigentesCalculo = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                        End If


                        mDiasVigentesAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + _
                                                  mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual

                        mDiasVigentesAcumulados = mDiasVigentesAcumulados - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)

                        Dim mDiasDelMes As Integer
                        mDiasDelMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        MontoSalarioMinimoDf = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                        mMontoSalarioMinimoExento = IIf(mCONCEPTOS("45").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                        Dim mValesDespensa As Double
                        ' Upper bound for the voucher. Example: base 100 and "DPEND" 0 give 1,500.
                        mValesDespensa = (MontoSalarioMinimoDf * (15 + .Item("DPEND").Total))

                        ' Exempt room: base × 30 minus accumulated "EX49", floored at zero.
                        ' Example: base 100 with 2,000 accumulated leaves 1,000.
                        mTOT_49_EMP = mMontoSalarioMinimoExento * 30
                        mTOT_49_EMP = mTOT_49_EMP - mANUALES.Item("EX49").AcumuladoMensual
                        mTOT_49_EMP = IIf(mTOT_49_EMP <= 0, 0, mTOT_49_EMP)

                        Dim mDespensaSp As Double
                        Dim mMontoVales As Double

                        mDespensaSp = 0
                        mMontoVales = 0
                        ' A captured Cap1 skips both the category test and the 15-day bound; only
                        ' the exempt split applies.
                        If .Item("45").Capturado = True Then
                            mDespensaSp = .Item("45").Cap1
                            If mDespensaSp > mTOT_49_EMP Then
                                mMontoVales = mTOT_49_EMP
                            Else
                                mMontoVales = mDespensaSp
                            End If
                        Else
                            If mTRABAJADOR.CategoriaFactor.Trim = "S" Then

                                mDespensaSp = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                                ' Example: salary 400 × 15 days × factor 0.1 = 600. That is under
                                ' the 1,500 bound, and all 600 is exempt if 1,000 of room remains.
                                mDespensaSp = (mTRABAJADOR.SueldoDiario * mDiasVigentesCalculo) * mDespensaSp

                                If mDespensaSp > mValesDespensa Then
                                    mDespensaSp = mValesDespensa
                                End If

                                If mDespensaSp > mTOT_49_EMP Then
                                    mMontoVales = mTOT_49_EMP
                                Else
                                    mMontoVales = mDespensaSp
                                End If
                            End If
                        End If

                        ' "45" holds the full voucher, while "49" and "EX49" hold only its exempt
                        ' part.
                        mCONCEPTOS.Item("45").Total = mDespensaSp
                        mCONCEPTOS.Item("49").Total = mMontoVales
                        mCONCEPTOS.Item("49").Exento = mMontoVales
                        mCONCEPTOS.Item("EX49").Total = mMontoVales

                        ' The taxable remainder ("45" minus the exempt part of "49") is added to
                        ' "PSGR". Example: 600 − 600 adds nothing.
                        .Item("PSGR").Total += (.Item("45").Total - .Item("49").Exento)

                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Incapacity subsidy under "46", computed only when Subsidio_Incap is nonzero. Cap1 counts
    ''' days paid at 40% of daily salary, Cap2 counts days at full salary, and Cap3 is a fixed
    ''' amount; the first nonzero wins, and Capturado is not checked. A setting of 1 makes the whole
    ''' amount taxable and 2 makes it all exempt. Any other nonzero setting sets Total but leaves
    ''' Exento and Gravado untouched.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'Subsidio por Incapacidad
        'Clave del Padre: 46
        'Clave de Ley: P#53
        'Tipo de gravado: segun el parametro Subsidio_Incap (1 = Gravado, 2 = Exento)

        Try
            With mCONCEPTOS

                If gPARAMS02.Subsidio_Incap <> 0 Then

                    If .Item("46").Cap1 <> 0 Then
                        ' Example: salary 500 with Cap1 of 3 gives 500 × 0.4 × 3 = 600.
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ' If all three captures are zero, Total keeps its previous value.
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If

                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Manual perception adjustment "890Z": when captured, Total becomes Cap1; otherwise Total is
    ''' left untouched.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'AJUSTE CAPTURADO
        'NO TOCAR 07-07-06 03-07-07 SEP08 
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Deduction counterpart for "590Z", following the same rule.
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'AJUSTE CAPTURADO
        'NO TOCAR 07-07-06 03-07-07 SEP08 
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Net-salary adjustment "50". The first nonzero of Cap1, Cap2 and Cap3 becomes Total without
    ''' checking Capturado; if all three are zero, Total keeps its previous value. The total is
    ''' added to "PGR1", the base read by the income-tax methods, so this must run before them and
    ''' only once per calculation. The whole amount is taxable.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'AJUSTE DE SUELDOS NETOS
        'Clave del Padre: 50
        'Clave de Ley: P#50

        Try
            With mCONCEPTOS
                With .Item("50")
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                    mCONCEPTOS.Item("PGR1").Total += .Total
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Deduction "53" mirrors the vouchers: a capture writes Cap1 to both "53" and "45", and
    ''' otherwise "53" copies the total of "45", so it must run after the voucher method.
    ''' Overwriting "45" here does not recompute "49", "EX49" or "PSGR".
    ''' </summary>
    Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        'VALES DE DESPENSA
        'Clave del Padre: 53
        'Clave de Ley: D#53

        Try
            With mCONCEPTOS
                With .Item("53")
                    If .Capturado Then
                        .Total = .Cap1
                        mCONCEPTOS.Item("45").Total = .Cap1
                    Else
                        .Total = mCONCEPTOS.Item("45").Total
                    End If
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Income-tax withholding. A taxable base is built from "PGR1" and looked up in the tax tables
    ''' to get the tax ("IMP1") and the credit ("CRED"). Their difference goes to "51" when positive
    ''' and to "51A" when negative. On the month-closing period, the base is the accumulated "PGR1"
    ''' plus this period's, and tax already withheld is subtracted. On other periods, the base is
    ''' projected from a per-day rate to DiasProyecta days and the tax is prorated back to this
    ''' period's days. Captures override the computed values at each stage.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'DESCUENTOS POR ISR

        Dim mDiasVacas, mDiasVacasAcumulados As Double
        Dim mDiasProyeccionISR As Double
        Dim LimiteInferior, CuotaFija, Excedente, ISRGenerado, IsrASubsidiar As Double

        Dim mTablaImp113, mTablaImp114, mTablaImp115 As CLS_TABLAS_IMPUESTOS
        Dim Percepciones As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        'NUEVA MANERA DE HACER LOS CALCULOS DE ISR (REVISADO 23-ENERO-2019)
                        mDiasProyeccionISR = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.DiasProyecta

                        'CALCULO DE DIAS VIGENTES DEL PERIODO

                        mDiasVacas = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total - .Item("DAUS").Total


                        mDiasVacasAcumulados = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + _
                        mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual - mANUALES.Item("DAUS").AcumuladoMensual


                        'SI LAS PERCEPCIONES NO SON MAYORES A CERO, TODO EL PROCESO COMPLETO NO DEBE REALIZARSE
                        If (.Item("PGR1").Total > 0) Then

                            If mPERIODO.IsMesFin = True Then
                                ' Month-close base: accumulated plus current "PGR1", or zero when
                                ' the period has no counted days.
                                Percepciones = IIf(mDiasVacas > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total, 0)
                            Else
                                ' Projected base: (accumulated + current "PGR1") ÷ (accumulated
                                ' days + current days) × DiasProyecta. Example: 10,000 over 30
                                ' days, projected to 30.4, gives about 10,133.33.
                                Percepciones = IIf(mDiasVacas > 0, ((mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total) / (mDiasVacasAcumulados + mDiasVacas) * mDiasProyeccionISR), 0)
                            End If

                            ' A nonzero capture on "PGR1" replaces both the period total and the
                            ' base, and that base is used directly, without the projection above.
                            If .Item("PGR1").Cap1 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap1
                                Percepciones = .Item("PGR1").Total
                            ElseIf .Item("PGR1").Cap2 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap2
                                Percepciones = .Item("PGR1").Total
                            ElseIf .Item("PGR1").Cap3 <> 0 Then
                                .Item("PGR1").Total = .Item("PGR1").Cap3
                                Percepciones = .Item("PGR1").Total
                            End If

                            'TABLAS DE LA 113, 114 Y 115
                            mTablaImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Percepciones)
                            mTablaImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Percepciones)
                            mTablaImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Percepciones)


                            'Limite inferior, cuota fija, excedente
                            LimiteInferior = mTablaImp113.LimiteInferior
                            ' Bracket tax = (base − lower limit) × rate + fixed fee, where
                            ' Excedente is stored as a percentage. Example: base 10,000, lower
                            ' limit 8,000, rate 20 and fee 1,000 give 400 + 1,000 = 1,400.
                            CuotaFija = mTablaImp113.CuotaFija
                            Excedente = mTablaImp113.Excedente / 100

                            ISRGenerado = ((Percepciones - LimiteInferior) * Excedente) + CuotaFija

                            ' At month close, the accumulated "IMP1" is subtracted; otherwise the
                            ' monthly tax is scaled to this period. Example: 1,400 ÷ 30.4 × 15 ≈
                            ' 690.79.
                            If mPERIODO.IsMesFin = True Then
                                ISRGenerado = ISRGenerado - mANUALES.Item("IMP1").AcumuladoMensual
                            Else
                                ISRGenerado = (ISRGenerado / mDiasProyeccionISR * mDiasVacas)
                            End If

                            .Item("IMP1").Total = ISRGenerado

                            ' A captured "IMP1" is applied after the computation, replacing it.
                            If .Item("IMP1").Capturado = True Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            End If

                            ' "SUBS" is reset on every run and not computed here.
                            .Item("SUBS").Total = 0

                            'ISR A SUBSIDIAR
                            If mPERIODO.IsMesFin = True Then
                                ' Month-close credit: the table-115 fixed amount minus accumulated
                                ' "CRED", prorated by counted days over the period's Dias.
                                ' Example: 400 − 200, with 15 of 15 days, gives 200.
                                IsrASubsidiar = mTablaImp115.CuotaFija
                                IsrASubsidiar = IsrASubsidiar - mANUALES.Item("CRED").AcumuladoMensual
                                IsrASubsidiar = IsrASubsidiar / mPERIODO.Dias * mDiasVacas
                            Else
                                ' Otherwise the credit is the table amount ÷ DiasProyecta ×
                                ' counted days. Example: 400 ÷ 30.4 × 15 ≈ 197.37.
                                IsrASubsidiar = mTablaImp115.CuotaFija
                                IsrASubsidiar = IsrASubsidiar / mDiasProyeccionISR * mDiasVacas
                            End If

                            .Item("CRED").Total = IsrASubsidiar

                            If .Item("CRED").Capturado = True Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            End If
                        Else
                            .Item("IMP1").Total = 0
                            .Item("SUBS").Total = 0
                            .Item("CRED").Total = 0
                        End If

                        Dim mISR As Double


                        ' A positive net goes to "51" as a deduction, and a negative net goes to
                        ' "51A" with its sign kept. An exact zero writes neither, so their
                        ' previous totals remain.
                        mISR = .Item("IMP1").Total - .Item("CRED").Total
                        If mISR > 0 Then
                            .Item("51").Total = mISR
                            .Item("51A").Total = 0
                        ElseIf mISR < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = mISR
                        End If

                        ' Captures win: a captured "51" clears "51A". If both are captured, "51A"
                        ' is applied last and prevails.
                        If .Item("51").Capturado = True Then
                            .Item("51").Total = .Item("51").Cap1
                            .Item("51A").Total = 0
                        End If
                        If .Item("51A").Capturado = True Then
                            .Item("51").Total = 0
                            .Item("51A").Total = .Item("51A").Cap1
                        End If
                    End With
                End With
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Alternative withholding that projects this period's "PGR1" over the periods remaining in the
    ''' month. Base = current "PGR1" × remaining periods + accumulated "PGR1". The monthly tax and
    ''' credit are reduced by what was already withheld and credited, then divided by the remaining
    ''' periods to get this period's share. It uses period sequence counts rather than day counts,
    ''' and captures on "51" and "51A" take the first nonzero of Cap1, Cap2 and Cap3.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        'DESCUENTOS POR ISR, PROYECTANDO LAS SECUENCIAS RESTANTES DEL MES

        Dim LimiteInferior, CuotaFija, Excedente, ISRGenerado, IsrASubsidiar As Double

        Dim Secuencia As Integer
        Dim mTablaImp113, mTablaImp114, mTablaImp115 As CLS_TABLAS_IMPUESTOS
        Dim Percepciones As Double

        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS

                        ' Remaining periods, including the current one. Example: 4 periods in the
                        ' month with the 3rd current gives 2. The value is forced to at least 1
                        ' before it is used as a divisor below.
                        Secuencia = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1

                        If Secuencia <= 0 Then Secuencia = 1

                        ' A captured "PGR1" is taken as the full monthly base, without multiplying
                        ' it or adding the accumulation.
                        If .Item("PGR1").Capturado = True Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            Percepciones = .Item("PGR1").Total

                        Else
                            ' Example: "PGR1" 5,000 with 2 periods remaining and 10,000
                            ' accumulated gives a base of 20,000.
                            Percepciones = (.Item("PGR1").Total * Secuencia) + (mANUALES.Item("PGR1").AcumuladoMensual)
                        End If

                        ' This tests "PGR1" after any capture; zero or negative zeroes "IMP1",
                        ' "CRED" and "SUBS".
                        If .Item("PGR1").Total > 0 Then

                            'TABLAS DE LA 113, 114 Y 115
                            mTablaImp113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(Percepciones)
                            mTablaImp114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(Percepciones)
                            mTablaImp115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(Percepciones)

                            ' A captured "IMP1" is still divided by the remaining periods below,
                            ' so it acts as the amount left for the month, not a per-period
                            ' figure.
                            If .Item("IMP1").Capturado = True Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            Else


                                'Limite inferior, cuota fija, excedente
                                LimiteInferior = mTablaImp113.LimiteInferior
                                CuotaFija = mTablaImp113.CuotaFija
                                Excedente = mTablaImp113.Excedente / 100

                                ' Same bracket formula as the day-based method: (base − lower
                                ' limit) × rate ÷ 100 + fixed fee.
                                ISRGenerado = ((Percepciones - LimiteInferior) * Excedente) + CuotaFija


                                'ISR GENERADO TOTAL MENOS ACUMULADO
                                ISRGenerado = ISRGenerado - mANUALES.Item("IMP1").AcumuladoMensual

                                ' Example: a monthly tax of 3,000 with 1,000 already withheld
                                ' leaves 2,000 for the remaining periods.
                                .Item("IMP1").Total = ISRGenerado

                            End If

                            'Credito al Salario
                            If .Item("CRED").Capturado = True Then
                                .Item("CRED").Total = .Item("CRED").Cap1
                            Else

                                'ISR A SUBSIDIAR
                                IsrASubsidiar = mTablaImp115.CuotaFija

                                'SUBSIDIO TOTAL MENOS ACUMULADO
                                IsrASubsidiar = IsrASubsidiar - mANUALES.Item("CRED").AcumuladoMensual

                                ' Credit remaining for the month: the table-115 fixed amount minus
                                ' accumulated "CRED"; a captured "CRED" is also divided below.
                                .Item("CRED").Total = IsrASubsidiar

                            End If
                            ' Both remaining amounts are spread evenly. Example: 2,000 tax with 2
                            ' periods left withholds 1,000 this period.
                            .Item("IMP1").Total = .Item("IMP1").Total / Secuencia
                            .Item("CRED").Total = .Item("CRED").Total / Secuencia

                        Else
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("SUBS").Total = 0
                        End If

                        Dim mISR As Double

                        ' Same split as the day-based method: a positive net goes to "51", a
                        ' negative one to "51A", and zero writes neither.
                        mISR = .Item("IMP1").Total - .Item("CRED").Total
                        If mISR > 0 Then
                            .Item("51").Total = mISR
                            .Item("51A").Total = 0
                        ElseIf mISR < 0 Then
                            .Item("51").Total = 0
                            .Item("51A").Total = mISR
                        End If


                        ' If all three captures are zero, "51" keeps its computed total, but "51A"
                        ' is still cleared.
                        If .Item("51").Capturado = True Then
                            If .Item("51").Cap1 <> 0 Then
                                .Item("51").Total = .Item("51").Cap1
                            ElseIf .Item("51").Cap2 <> 0 Then
                                .Item("51").Total = .Item("51").Cap2
                            ElseIf .Item("51").Cap3 <> 0 Then
                                .Item("51").Total = .Item("51").Cap3
                            End If
                            .Item("51A").Total = 0
                        End If

                        ' Applied last, so a captured "51A" overrides a captured "51" and clears
                        ' it.
                        If .Item("51A").Capturado = True Then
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
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

End Class
