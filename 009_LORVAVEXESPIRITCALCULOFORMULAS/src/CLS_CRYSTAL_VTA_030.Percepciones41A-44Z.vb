' Computes a block of payroll concepts, 41A through 44Z, and each method reads and writes entries
' of the shared mCONCEPTOS collection by code. Several methods follow one pattern: a captured
' concept takes its amount from Cap1 (or Cap2/Cap3); otherwise a rule derives the amount, which is
' then added to an accumulator such as PGR1 or PSGR and split into Exento and Gravado. Some
' methods read values that other code has already left in the collection, such as 40B, DAUS,
' DIASO, DVAC, 44, 44A and 28, so the call order matters. p_44Z zeroes 44, 44A and 28, so it has
' to run after their totals are set. Each method catches its own errors and shows them in a
' message box, which can leave the collection partly updated.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS


Partial Public Class CLS_CRYSTAL_VTA_030
    Implements I_FORMULARIO

    ''' <summary>
    ''' Resolves 41A. A captured value uses Cap2 when it is nonzero and Cap1 otherwise, while an
    ''' uncaptured 41A keeps whatever Total it already had. Then, for company "012" at a month-end
    ''' period, a fixed bonus is added based on characters 5 to 7 of the trimmed position key.
    ''' Example: captured Cap1 200, Cap2 0 and position key "ABCD610X" give Mid = "610", so Total =
    ''' 200 + 150 = 350.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR
                Dim mP As CLS_PERIODO = mPERIODO


                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                ' The three bonus groups are tested independently, but their codes don't overlap,
                ' so at most one amount is added. Mid is 1-based, and a key shorter than five
                ' characters yields an empty string that matches no group.
                If mT.ClaveCompania.Trim = "012" And mP.IsMesFin Then

                    If Mid(mT.ClavePuesto.Trim, 5, 3) = "605" Or
                     Mid(mT.ClavePuesto.Trim, 5, 3) = "615" Or
                     Mid(mT.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total = .Item("41A").Total + 100
                    End If

                    If Mid(mT.ClavePuesto.Trim, 5, 3) = "610" Or
                     Mid(mT.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total = .Item("41A").Total + 150
                    End If

                    If Mid(mT.ClavePuesto.Trim, 5, 3) = "612" Or
                     Mid(mT.ClavePuesto.Trim, 5, 3) = "613" Or
                     Mid(mT.ClavePuesto.Trim, 5, 3) = "616" Or
                     Mid(mT.ClavePuesto.Trim, 5, 3) = "601" Or
                     Mid(mT.ClavePuesto.Trim, 5, 3) = "607" Or
                     Mid(mT.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total = .Item("41A").Total + 80
                    End If

                End If

                ' 53E is overwritten, not accumulated, so after this method it mirrors the final
                ' 41A amount, bonus included.
                .Item("53E").Total = .Item("41A").Total


                ' PGR1 is accumulated with += here and in the other premium methods, so calling
                ' this method twice for the same worker adds 41A twice.
                .Item("PGR1").Total += .Item("41A").Total

                ' All of 41A is taxable: Exento is forced to 0, so Gravado equals Total.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 41B takes Cap1 directly. Otherwise, only company "005" with branch "005" gets an
    ''' amount, copied from 40B, and any other worker keeps the existing 41B Total.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else

                    If mT.ClaveCompania.Trim = "005" And mT.ClaveSucursal.Trim = "005" Then
                        ' This reads Cap1 of 40B, not its Total, so a 40B amount written by p_41C
                        ' does not feed into 41B.
                        .Item("41B").Total = .Item("40B").Cap1
                    End If

                End If

                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 41C and mirrors it into 40B. A captured Cap1 is treated as a day count, so Cap1 = 2
    ''' with SueldoDiario 300 gives 600. When uncaptured, one day of salary is paid only to workers
    ''' who match the company, factor, type and department filter, and it is cancelled when the
    ''' absence checks below fail.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mT As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado = True Then

                    .Item("41C").Total = .Item("41C").Cap1 * mT.SueldoDiario

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                Else

                    If mT.ClaveCompania.Trim = "002" And mT.CategoriaFactor = "S" And (mT.TipoTrabajador.Trim = "SNA" Or mT.TipoTrabajador.Trim = "SPA") And (mT.ClaveDepartamento.Trim = "304" Or mT.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mT.SueldoDiario

                        ' Either condition alone cancels the day. Example: DAUS 3 with DIASO 3
                        ' gives 0, and with DIASR 0 the day is kept; DAUS 3 with DIASO 1 leaves 2,
                        ' which zeroes 41C.
                        If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If

                        ' 40B is only written in the captured branch or when the filter matches,
                        ' so for other workers 40B keeps its prior values.
                        .Item("40B").Total = .Item("41C").Total
                        .Item("40B").Exento = 0
                        .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                    End If

                End If

                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 41D, 41E and 43 share one shape: a captured Cap1 becomes Total, and that Total (captured or
    ''' already present) is added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If

                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_41D, applied to 41E.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If

                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 42 and its exempt part EX42. The amount comes from Cap1 when captured; otherwise it
    ''' is effective days × SueldoDiario × a percentage from gPARAMS02 chosen by worker type. On the
    ''' uncaptured path, two caps apply: EXENTO_SMG, prorated over paid days, and EXENTO_45_UMA, a
    ''' limit reduced by the exemption EX42 has already accumulated this month in mANUALES.
    ''' MOD_CALCULO "F" drops vacation days and clears the concept unless it is flagged IsFiniquito.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Dim mP As CLS_PERIODO
        Dim mT As CLS_TRABAJADORc
        Dim mC As CLS_COLLECTION_CONCEPTOS
        Dim mA As CLS_COLLECTION_CONCEPTOS

        Dim EXENTO_SMG As Double
        Dim EXENTO_45_UMA As Double

        Dim salarioExento As Double
        Dim dvig As Double

        Try
            mP = mPERIODO
            mT = mTRABAJADOR
            mC = mCONCEPTOS
            mA = mANUALES

            ' AplicaUma picks the base for the prorated cap, while Exento_UMA picks the base for
            ' the monthly cap, so the two caps can use different daily amounts.
            salarioExento = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim salarioExentoUma As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim vac As Double = mC.Item("DVAC").Total

            ' In mode "F", DVAC days are left out of both the cap proration and the effective day
            ' count.
            If MOD_CALCULO = "F" Then
                vac = 0
            End If

            ' salarioExento × 30 × 10 × 0.13 equals salarioExento × 39, and dividing by 30 gives
            ' 1.3 × salarioExento per paid day. Example: base 100 and 15 paid days give 3900 / 30
            ' × 15 = 1950.
            EXENTO_SMG = salarioExento * 30 * 10 * 0.13
            EXENTO_SMG = EXENTO_SMG / 30 * (mC.Item("DNOM").Total + vac + mC.Item("SEPD").Total + mC.Item("DPEND").Total + mC.Item("DIASO").Total)

            ' Uses the same 39× factor, minus what EX42 has accumulated this month, and the next
            ' step floors the result at zero. Example: base 100 gives 3900, and an accumulation of
            ' 3000 leaves 900.
            EXENTO_45_UMA = salarioExentoUma * 30 * 10 * 0.13
            EXENTO_45_UMA = EXENTO_45_UMA - mA.Item("EX42").AcumuladoMensual

            EXENTO_45_UMA = IIf(EXENTO_45_UMA <= 0, 0, EXENTO_45_UMA)


            Dim dias As Double = mP.Dias

            Dim fondoAhorro As Double

            Dim gmp2 As Double
            Dim gmp3 As Double

            ' In the captured branch, Total is Cap1 (or 0 when Cap1 is 0), and the whole amount
            ' becomes Exento without either cap.
            If mCONCEPTOS.Item("42").Capturado Then

                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    fondoAhorro = mCONCEPTOS.Item("42").Total
                Else
                    fondoAhorro = 0
                    mCONCEPTOS.Item("42").Total = fondoAhorro
                End If

                ' In mode F, a captured 42 not flagged IsFiniquito is wiped, Cap fields included,
                ' and Capturado is cleared, so later readers see it as uncaptured.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    fondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = fondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = fondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = fondoAhorro
                    mCONCEPTOS.Item("42").Total = fondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                mCONCEPTOS.Item("42").Exento = fondoAhorro

            Else
                ' Departments and positions are matched as comma-wrapped tokens: with
                ' NoPagaFondoDepto ",304,1022,", department "304" is found by searching for
                ' ",304,". Leaving here skips every write below, including 42, EX42, PSGR and the
                ' company 001 adjustment, so those keep their prior values.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," + mT.ClaveDepartamento.Trim + ",") <> 0 Then
                    Exit Function
                End If

                If InStr(gPARAMS02.NoPagaFondoPuesto, "," + mT.ClavePuesto.Trim + ",") <> 0 Then
                    Exit Function
                End If

                dvig = mC.Item("DVIG").Total + vac + mC.Item("SEPD").Total + mC.Item("DPEND").Total

                ' The effective day count is DVIG plus vacation, DIASC, DPEND and SEPD, minus DAUS
                ' less DIASO, and it replaces the first dvig value. Example: DVIG 15, no extra
                ' days, DAUS 2 and DIASO 1 give 15 − 1 = 14.
                gmp2 = vac + mC.Item("DIASC").Total + mC.Item("DPEND").Total + mC.Item("SEPD").Total
                gmp3 = mC.Item("DAUS").Total - mC.Item("DIASO").Total

                dvig = mC.Item("DVIG").Total + gmp2 - gmp3

                ' A negative day count is floored to 0, which makes the amount zero.
                If dvig <= 0 Then dvig = 0

                Dim pct As Double

                ' Only the first character of the trimmed TipoTrabajador decides: "S" selects
                ' FondoAhorroSp, and anything else, including an empty type, selects
                ' FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    pct = gPARAMS02.FondoAhorroSp
                Else
                    pct = gPARAMS02.FondoAhorroCp
                End If

                ' Example: SueldoDiario 400, 14 days and pct 0.05 give 280.
                fondoAhorro = mT.SueldoDiario * dvig * pct

                ' From here on, Cap1 holds the day count used, not an amount, while Total holds
                ' the money.
                mC.Item("42").Cap1 = dvig
                mC.Item("42").Total = fondoAhorro

                ''al simular la nomina no tomar en cuenta los conceptos que hayan sido capturados
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    fondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = fondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = fondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = fondoAhorro
                    mCONCEPTOS.Item("42").Total = fondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' The amount itself is capped here, and this capped value later becomes the 42
                ' Total, so EXENTO_SMG limits the payment and not only the exemption. Exento is
                ' then the smaller of that amount and EXENTO_45_UMA. Example: amount 2500,
                ' EXENTO_SMG 1950 and EXENTO_45_UMA 900 give Total 1950 and Exento 900.
                If fondoAhorro > EXENTO_SMG Then fondoAhorro = EXENTO_SMG

                If fondoAhorro > EXENTO_45_UMA Then
                    mC.Item("42").Exento = EXENTO_45_UMA
                Else
                    mC.Item("42").Exento = fondoAhorro
                End If


            End If

            ' Both branches meet here: EX42 copies the exempt part, and PSGR receives only the
            ' taxable difference. In the example, 1950 − 900 adds 1050 to PSGR.
            mC.Item("42").Total = fondoAhorro
            mC.Item("EX42").Total = mC.Item("42").Exento

            mC.Item("PSGR").Total += mC.Item("42").Total - mC.Item("EX42").Total

            ''si la tercer quincena no paga fondo
            If mP.TipoNomina = 6 Then
                ' For TipoNomina 6, the concept and its exemption are zeroed after all of the
                ' steps above have run.
                mC.Item("42").Total = 0
                mC.Item("EX42").Total = 0

                mC.Item("42").Exento = 0
                mC.Item("42").Gravado = 0

            End If

            ' For company 001, gdtDATOsEXTRAS is filtered by worker key, with apostrophes doubled
            ' so the filter expression stays well formed. Only the first matching row's
            ' COMP_EJECUTIVA is read, and a DBNull value or no row counts as False.
            If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                Dim foo() As DataRow
                foo = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" + mTRABAJADOR.Clave.Trim.Replace("'", "''") + "'")
                Dim EsLC As Boolean = False

                If foo.Length > 0 Then
                    EsLC = IIf(Not IsDBNull(foo(0).Item("COMP_EJECUTIVA")), foo(0).Item("COMP_EJECUTIVA"), False)
                End If

                ' When that flag is set and 13 is positive, the final 42 Total is subtracted from
                ' 13, which then becomes fully taxable. For TipoNomina 6 the amount subtracted is
                ' 0.
                If EsLC AndAlso mCONCEPTOS.Item("13").Total > 0 Then

                    mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("13").Exento = 0
                    mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, the first nonzero of Cap1, Cap2 and Cap3 becomes Total, or 0 if all three are
    ''' zero; an uncaptured 42A keeps its Total. Exento and Gravado are both set to 0 in every case,
    ''' and no accumulator is touched.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Takes only three parameters, unlike most methods here, and otherwise follows the p_41D shape
    ''' for concept 43.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If

                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero Cap wins, and Exento and Gravado are left as they were.
    ''' When uncaptured, the saldo 54 balance becomes Total, fully exempt, and is added to EX44; if
    ''' mSALDOS yields Nothing for 54, concept 44 keeps its prior values.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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
                Else 'SI NO SE CAPTURO EL CONCEPTO, POR DEFAULT SE TOMA EL SALDO ACUMULADO
                    If mSALDOS.Item("54") IsNot Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        ' EX44 is accumulated with += and shared with p_44A, so it holds the sum
                        ' of both refunds when both run uncaptured.
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as p_44, using saldo 54A for concept 44A and adding to the same EX44 total.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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
                Else 'SI NO SE CAPTURO EL CONCEPTO, POR DEFAULT SE TOMA EL SALDO ACUMULADO
                    If mSALDOS.Item("54A") IsNot Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0
                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes the same concept 43 as p_43_ValesGasolina_, so whichever runs later sets the 43
    ''' Total. Neither branch touches Exento or Gravado.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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
                    ' Division binds before subtraction. Example: 54 accumulated at 6000 and a 71
                    ' Total of 800 give 6000 − 400 = 5600.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured values follow the same Cap1, Cap2, Cap3 precedence as the employee settlement, and
    ''' Exento and Gravado are left as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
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
                    ' Uses the company accumulation 54A, less half of 71, like the employee settlement.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z when uncaptured. Example: 5600 + 5600 + 300 = 11500. When
    ''' captured with all three Caps at zero, 44Z keeps its existing Total.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

                ' The source Totals are zeroed in both branches, so the combined amount only
                ' remains under 44Z. This must run after p_44, p_44A and whatever sets 28, and
                ' only Totals are cleared: EX44 and the Exento values of 44 and 44A keep their
                ' amounts.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' 44Z is recorded as neither exempt nor taxable.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " + ex.Message)
        End Try
    End Function

End Class
