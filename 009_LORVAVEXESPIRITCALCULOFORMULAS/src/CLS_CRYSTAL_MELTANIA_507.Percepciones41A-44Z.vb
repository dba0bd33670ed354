' Computes a block of payroll perception concepts for one worker and one period by reading and
' writing entries of the shared concept collection, each keyed by a short code. Most functions
' follow one pattern: a captured entry (Capturado with Cap1, Cap2, Cap3) overrides any rule;
' otherwise a rule based on worker keys, day counters or saldos fills Total; then Exento and
' Gravado are set and the amount may be added to an accumulator such as PGR1 or PSGR. Several
' functions read totals that other concepts write (40B, 54, 71, 44, 44A, 28), so the caller must
' run them after those inputs are ready. Each function catches its own errors and shows them in a
' message box, so values written before the error stay in place.
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_MELTANIA_507
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

#Region "SECCION 4"


    ''' <summary>
    ''' Sets 41A from its captured values and adds fixed amounts by position key for company "012"
    ''' at month end. It then copies the result into 53E, adds it to PGR1 and leaves it fully taxed.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    ' A nonzero Cap2 wins over Cap1. For example, Cap1=200 and Cap2=250 give 250,
                    ' while Cap2=0 falls back to Cap1.
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If

                End If

                'Orden de asistencia perfecta 4740 512
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                    ' The bonus is chosen by characters 5 to 7 of the trimmed position key. The
                    ' three code sets do not overlap, so at most one bonus applies. For example, a
                    ' key whose 5th to 7th characters are "615" adds 100. A key shorter than five
                    ' characters makes Mid return an empty string, so no bonus applies. The bonus
                    ' is added to Total as it stands, which is the incoming Total when 41A is not
                    ' captured.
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


                ' 53E is overwritten, but PGR1 is incremented, so this function must run only once
                ' per calculation or PGR1 counts 41A twice.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Sets 41B from Cap1 when captured. Otherwise it copies 40B's Cap1, but only for company "005"
    ''' with branch "005"; any other worker keeps the incoming Total. The result is added to PGR1
    ''' and is fully taxed.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                        ' This reads 40B's captured Cap1, not its Total, so it does not depend on
                        ' 40B having been calculated first.
                        .Item("41B").Total = .Item("40B").cap1
                    End If
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes 41C either from captured days or from a one-day rule, and in both paths mirrors the
    ''' result into 40B as a fully taxed amount. In the captured path Cap1 is a day count times the
    ''' daily salary; for example, Cap1=2 and SueldoDiario=350 give 700.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                Else
                    ' The rule path applies only when all of these hold: company "002",
                    ' CategoriaFactor "S", worker type SNA or SPA, and department 304 or 1022.
                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                       (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                        .Item("41C").Total = mTRABAJADOR.SueldoDiario
                        ' The one-day amount is cancelled when DAUS minus DIASO is nonzero or when
                        ' DIASR is nonzero. For example, DAUS=3 and DIASO=3 with DIASR=0 keeps it,
                        ' while DAUS=3 and DIASO=1 leaves 2 and sets it to zero.
                        If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                            .Item("41C").Total = 0
                        End If

                        ' 40B is replaced here, so any value 40B held before is lost for workers
                        ' matching the rule. Workers outside the rule leave 40B untouched.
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
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Takes 41D from Cap1 when captured and otherwise keeps the incoming Total. It adds the result
    ''' to PGR1 with no exempt part.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works the same way as 41D for concept 41E: Cap1 when captured, the incoming Total otherwise,
    ''' added to PGR1 and fully taxed.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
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
    ''' Computes the savings-fund amount 42 and its exempt part, which is bounded by a per-period
    ''' cap and by the annual exemption still unused. It then posts the taxed remainder to PSGR and,
    ''' for company "001" executives, deducts the fund from concept 13.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                     MOD_CALCULO As String)

        Try

            With mCONCEPTOS
                ' AplicaUma "SI" selects UMA_Diario, otherwise SalarioMinimoDf. Exento_UMA makes
                ' the same choice for the annual exemption base, so the two caps can use different
                ' bases.
                Dim UMA As Double = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim UMA_ExentoFA As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mDiasFondoAhorro As Double = 0
                Dim mDiasDifeFa As Double = 0
                Dim mPorcenFa As Double = 0
                Dim mDiasImss As Double = 0
                Dim mDiasIncapacidad As Double = 0
                Dim mDifeOFa As Double

                mDiasFondoAhorro = .Item("DVAC").Total
                ' When MOD_CALCULO is "F", vacation days (DVAC) are left out of both the
                ' per-period cap and the day counts below.
                If MOD_CALCULO = "F" Then mDiasFondoAhorro = 0
                ' The per-period cap is the base times 1.3 per day over the counted days. For
                ' example, base 100 and 15 DNOM days with the other counters at zero give
                ' 100*30*10*0.13/30*15 = 1950.
                Dim mExentoIdealAnual As Double = (UMA * 30 * 10 * 0.13) / 30 * (.Item("DNOM").Total + mDiasFondoAhorro + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DIASO").Total)
                Dim ExentoFondoAhorro As Double = (UMA_ExentoFA * 30 * 10 * 0.13)
                ' The annual exemption is the base times 39, minus the EX42 already accumulated in
                ' mANUALES, floored at zero. For example, base 100 gives 3900, and with 3500
                ' accumulated 400 remains.
                ExentoFondoAhorro = ExentoFondoAhorro - mANUALES.Item("EX42").AcumuladoMensual
                ExentoFondoAhorro = IIf(ExentoFondoAhorro <= 0, 0, ExentoFondoAhorro)
                Dim Dias As Integer = mPERIODO.Dias

                ' In the captured path a nonzero Cap1 becomes Total. The whole amount is treated
                ' as exempt, and the jump to Termina skips both caps.
                If mCONCEPTOS("42").Capturado Then
                    If mCONCEPTOS("42").Cap1 <> 0 Then
                        mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                        mDifeOFa = mCONCEPTOS("42").Total
                    Else
                        mDifeOFa = 0
                        mCONCEPTOS("42").Total = mDifeOFa
                    End If

                    ' In mode "F", a concept not flagged IsFiniquito has all its captures cleared
                    ' and Capturado reset, so it pays zero.
                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mDifeOFa = 0
                        mCONCEPTOS("42").Cap1 = mDifeOFa
                        mCONCEPTOS("42").Cap2 = mDifeOFa
                        mCONCEPTOS("42").Cap3 = mDifeOFa
                        mCONCEPTOS("42").Total = mDifeOFa
                        mCONCEPTOS("42").Capturado = False
                    End If

                    .Item("42").Exento = mDifeOFa
                    GoTo Termina

                Else
                    'El trabajador asigna la no percepcion del fondo de ahorro
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                    ' A listed department or position ends the function before anything is
                    ' written, so 42, EX42 and PSGR keep their incoming values. The lists are
                    ' matched with the key wrapped in commas, so "12" does not match inside
                    ' ",112,", and a key at either end of a list matches only if the list itself
                    ' begins and ends with a comma.
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                    mDiasDifeFa = .Item("DVIG").Total + mDiasFondoAhorro + .Item("SEPD").Total + .Item("DPEND").Total

                    ' The IMSS days are the vacation days (unless in mode "F") plus DIASC, DPEND
                    ' and SEPD.
                    mDiasImss = mDiasFondoAhorro + .Item("DIASC").Total + .Item("DPEND").Total + .Item("SEPD").Total
                    ' The incapacity days are the absences DAUS minus the DIASO days.
                    mDiasIncapacidad = .Item("DAUS").Total - .Item("DIASO").Total

                    ' The contribution days are DVIG plus the IMSS days minus the incapacity days,
                    ' floored at zero just below. For example, DVIG=15 and DAUS=2 with the other
                    ' counters at zero give 13.
                    mDiasDifeFa = .Item("DVIG").Total + mDiasImss - mDiasIncapacidad

                    If mDiasDifeFa <= 0 Then mDiasDifeFa = 0


                    'Porcentaje dependiendo de su tipo de trabajador Obrero - Empleado
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcenFa = gPARAMS02.FondoAhorroSp
                    Else
                        mPorcenFa = gPARAMS02.FondoAhorroCp
                    End If


                    ' For example, SueldoDiario=400, 13 days and a rate of 0.05 give 260.
                    mDifeOFa = (mTRABAJADOR.SueldoDiario * mDiasDifeFa) * mPorcenFa

                    ' Cap1 records the day count used, but Capturado stays false, so the entry is
                    ' still not treated as captured.
                    .Item("42").Cap1 = mDiasDifeFa
                    .Item("42").Total = mDifeOFa

                    If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                        mDifeOFa = 0
                        mCONCEPTOS("42").Cap1 = mDifeOFa
                        mCONCEPTOS("42").Cap2 = mDifeOFa
                        mCONCEPTOS("42").Cap3 = mDifeOFa
                        mCONCEPTOS("42").Total = mDifeOFa
                        mCONCEPTOS("42").Capturado = False
                    End If
                End If

                ' This cap lowers the amount itself, not only the exempt part, because Total is
                ' rewritten from mDifeOFa at Termina. For example, a computed 2000 against a cap
                ' of 1950 becomes 1950.
                If mDifeOFa > mExentoIdealAnual Then mDifeOFa = mExentoIdealAnual

                ' Exento is the smaller of the amount and the remaining annual exemption. For
                ' example, an amount of 1950 with 400 remaining gives Exento 400, and the other
                ' 1550 goes to PSGR.
                If mDifeOFa > ExentoFondoAhorro Then
                    .Item("42").Exento = ExentoFondoAhorro
                Else
                    .Item("42").Exento = mDifeOFa
                End If


' Both paths meet here. In the captured path Exento already equals the amount, so nothing reaches
' PSGR.
Termina:
                .Item("42").Total = mDifeOFa

                .Item("EX42").Total = .Item("42").Exento
                ' PSGR receives only the taxed remainder, and EX42 mirrors the exempt part so it
                ' can accumulate in the annuals.
                .Item("PSGR").Total += .Item("42").Total - .Item("EX42").Total
                ' For payroll type 6, concept 42 is zeroed after PSGR has already been
                ' incremented, so PSGR keeps that taxed part.
                If mPERIODO.TipoNomina = 6 Then
                    .Item("42").Total = 0
                    .Item("EX42").Total = 0
                    .Item("42").Exento = 0
                    .Item("42").Gravado = 0
                End If


                'Habitacion
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then

                    ' Apostrophes in the worker key are doubled so that the DataTable filter
                    ' expression stays valid.
                    Dim rowsEjecutivas() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim mEjecutiva As Boolean = False
                    If rowsEjecutivas.Length > 0 Then
                        ' Only the first matching row is read, and a DBNull flag counts as not
                        ' executive.
                        mEjecutiva = IIf(IsDBNull(rowsEjecutivas(0).Item("COMP_EJECUTIVA")) = False, rowsEjecutivas(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    If mEjecutiva = True Then
                        ' For executives with a positive concept 13, the fund total is deducted
                        ' from 13, which then becomes fully taxed. For example, 13=5000 and 42=300
                        ' leave 4700.
                        If .Item("13").Total > 0 Then
                            .Item("13").Total = .Item("13").Total - .Item("42").Total
                            .Item("13").Exento = 0
                            .Item("13").Gravado = .Item("13").Total - .Item("13").Exento
                        End If
                    End If

                End If


            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 42A takes the first nonzero of Cap1, Cap2 and Cap3, or zero if all are zero;
    ''' otherwise Total stays as it came in. Exento and Gravado are both zeroed, and nothing is
    ''' added to any accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Takes concept 43 from Cap1 when captured, adds it to PGR1 and taxes it fully.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43, so whichever of the two runs
    ''' later decides its Total.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'RESERVADA DE DONDE SEA QUE PROVENGA
            With mCONCEPTOS

                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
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
    ''' A captured 44 takes the first nonzero cap, or zero if all are zero. Otherwise its Total
    ''' comes from saldo "54" when the collection yields one, and stays unchanged when it yields
    ''' Nothing.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    If mSALDOS("54") IsNot Nothing Then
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
    ''' Works like 44, but for concept 44A, reading saldo "54A" when nothing is captured.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

                    If mSALDOS("54A") IsNot Nothing Then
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
    ''' A captured 43 takes the first nonzero cap, or zero. Otherwise its Total is 54's
    ''' AcumuladoAnual minus half of 71's Total; for example, 10000 and 600 give 9700. Exento and
    ''' Gravado are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Applies the same rule to 43A, with the same inputs, concepts 54 and 71, so uncaptured 43 and
    ''' 43A come out equal.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Folds 44, 44A and 28 into 44Z and then zeroes those three in every path, so their amounts
    ''' are not counted separately. For example, 1200, 1200 and 300 give 2700. A captured 44Z whose
    ''' caps are all zero keeps its incoming Total.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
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


#End Region

#End Region

End Class
