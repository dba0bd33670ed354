' Computes the payroll concepts coded 43 to 50B for one worker by reading and writing entries of
' the concept collection, keyed by code strings. Each routine sets a concept's Total and usually
' its Exento and Gravado split. Several routines also add into shared running entries: PGR1, PSGR,
' EX46 and EX49. The order of calls matters: p_44Z_LIQFAEMPTRAB_ consumes and zeroes the totals of
' 44, 44A and 28, and p_46A_INCAPACIDAD_AL_40 fills the totals of 46B, 46C and 46D that their own
' routines then classify as exempt. Every routine catches its own exceptions and shows them in a
' message box instead of passing them to the caller.
Option Explicit On

Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CADENAS
Imports LORVAVEX.ESPIRIT.MOD_TYPES

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

    ''' <summary>
    ''' Returns no value; the result is written into concept 44. A captured entry takes the first
    ''' nonzero of Cap1, Cap2 and Cap3, or zero if all three are zero. Otherwise the Saldo of
    ''' balance 54 is used. Exento and Gravado are forced to zero in both cases, so this amount
    ''' never enters the exempt/taxable split.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador( _
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                         )
        Try
            With mCONCEPTOS
                If .Item("44").Capturado Then
                    If .Item("44").Cap1 <> 0 Then
                        .Item("44").Total = .Item("44").Cap1
                    ElseIf .Item("44").Cap2 <> 0 Then
                        .Item("44").Total = .Item("44").Cap2
                    ElseIf .Item("44").Cap3 <> 0 Then
                        .Item("44").Total = .Item("44").Cap3
                    Else
                        .Item("44").Total = 0
                    End If
                Else
                    ' If balance 54 is absent, Total keeps whatever value it already held rather
                    ' than being reset to zero.
                    If mSALDOS("54") IsNot Nothing Then
                        .Item("44").Total = mSALDOS("54").Saldo
                    End If
                End If
                .Item("44").Exento = 0
                .Item("44").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same steps as p_44_DevolucionFondoAhorroTrabajador, applied to concept 44A and fed from
    ''' balance 54A. When 54A is absent, Total is left unchanged, and Exento and Gravado are always
    ''' zeroed.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa( _
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                         )
        Try
            With mCONCEPTOS
                If .Item("44A").Capturado Then
                    If .Item("44A").Cap1 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap1
                    ElseIf .Item("44A").Cap2 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap2
                    ElseIf .Item("44A").Cap3 <> 0 Then
                        .Item("44A").Total = .Item("44A").Cap3
                    Else
                        .Item("44A").Total = 0
                    End If
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Item("44A").Total = mSALDOS("54A").Saldo
                    End If
                End If
                .Item("44A").Exento = 0
                .Item("44A").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Picks the first nonzero captured amount, as the 44 routines do. Unlike them, it leaves
    ''' Exento and Gravado untouched.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador( _
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                         )
        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    If .Item("43").Cap1 <> 0 Then
                        .Item("43").Total = .Item("43").Cap1
                    ElseIf .Item("43").Cap2 <> 0 Then
                        .Item("43").Total = .Item("43").Cap2
                    ElseIf .Item("43").Cap3 <> 0 Then
                        .Item("43").Total = .Item("43").Cap3
                    Else
                        .Item("43").Total = 0
                    End If
                Else
                    ' Uncaptured value is the annual accumulation of concept 54 less half of the
                    ' current Total of concept 71. For example, 10,000 minus 800/2 gives 9,600.
                    ' Concept 71 must already be computed for the current pass, or its old Total
                    ' is used.
                    .Item("43").Total = .Item("54").AcumuladoAnual - (.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Identical logic to p_43_LiquidacionFondoAhorroTrabajador, but the result goes to concept
    ''' 43A.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa( _
                                         ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                         )
        Try
            With mCONCEPTOS
                If .Item("43A").Capturado Then
                    If .Item("43A").Cap1 <> 0 Then
                        .Item("43A").Total = .Item("43A").Cap1
                    ElseIf .Item("43A").Cap2 <> 0 Then
                        .Item("43A").Total = .Item("43A").Cap2
                    ElseIf .Item("43A").Cap3 <> 0 Then
                        .Item("43A").Total = .Item("43A").Cap3
                    Else
                        .Item("43A").Total = 0
                    End If
                Else
                    ' Reads the same concepts 54 and 71 as the 43 routine, so 43 and 43A receive
                    ' the same figure when neither is captured.
                    .Item("43A").Total = .Item("54").AcumuladoAnual - (.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes only three parameters. Consolidates 44, 44A and 28 into 44Z, so it has to run after
    ''' those three are computed. For example, 1,200 plus 1,200 plus 300 gives 2,700. A captured
    ''' entry with all Cap fields zero has no Else branch here, so 44Z's previous Total survives.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_( _
                                           ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                           )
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
                    ' Running this a second time in one pass sums totals that were already zeroed,
                    ' and 44Z would become zero.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The source totals are cleared in both the captured and computed paths, so each
                ' amount is paid only through 44Z and not also through its own concept.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' As with 44 and 44A, the consolidated amount carries no exempt or taxable
                ' portion.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the amount for concept 45 and its exempt part from two limits. The first is a
    ''' monthly cap prorated by the payable days. The second is a legal cap reduced by what concept
    ''' EX49 has already accumulated this month. The taxable remainder is added to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION _
                                )

        Dim NUM_DIAS As Integer
        Dim BASE As Double
        Dim EXENTO As Double

        Dim APORTACION_DIAS As Double
        Dim APORTACION_CP As Double

        Dim EXENTO_LEY As Double
        Dim EXENTO_MENSUAL As Double
        Dim UMA As Double
        Dim SMGDF As Double

        Try

            With mCONCEPTOS
                ' Uses the number of days in the calendar month of the period start, from 28 to
                ' 31, as the divisor for every proration below.
                NUM_DIAS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' BASE is the count of payable days, built by adding the day-count concepts for
                ' the period.
                BASE = (.Item("DNOM").Total _
                        + .Item("DVAC").Total _
                        + .Item("DFXV").Total _
                        + .Item("DPEND").Total _
                        + .Item("DIASC").Total _
                        + .Item("DIASZ").Total _
                        + .Item("SEPD").Total)

                ' Only workers whose type does not start with "S" have DINCAP, DIASM and DIAST
                ' deducted. An empty type yields "", so the deduction also applies to them.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" Then BASE = (BASE - (.Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIAST").Total))

                ' These six deductions apply to every worker type. If BASE ends at zero or below,
                ' the computed contribution is not positive and nothing is written at the end.
                BASE = BASE - .Item("DIASF").Total
                BASE = BASE - .Item("DIASJ").Total
                BASE = BASE - .Item("DIASP").Total
                BASE = BASE - .Item("DIASR").Total
                BASE = BASE - .Item("DIASS").Total
                BASE = BASE - .Item("DIASX").Total

                ' Selects between UMA_Diario and SalarioMinimoDf using the AplicaUma text "SI".
                ' The SMGDF value for the legal cap is chosen the same way, but from the
                ' Exento_UMA flag.
                UMA = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                'smgdf
                SMGDF = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Converts the daily value to a monthly one with a 30.4-day factor, then prorates
                ' it by payable days. For example, a daily value of 100 with 15 payable days in a
                ' 30-day month gives 3,040 / 30 × 15 = 1,520.
                EXENTO_MENSUAL = UMA * 30.4

                EXENTO_MENSUAL = EXENTO_MENSUAL / (NUM_DIAS) * BASE

                ' The legal cap is also daily × 30.4, but it is not prorated by days.
                EXENTO_LEY = SMGDF * 30.4

                ' Subtracts the exempt amount already accumulated this month for EX49. For
                ' example, 3,040 minus 1,000 leaves 2,040.
                EXENTO_LEY = EXENTO_LEY - mANUALES.Item("EX49").AcumuladoMensual

                ' Floors the cap at zero once the month's accumulation exceeds it. For example,
                ' 3,040 minus 3,500 becomes 0 rather than a negative exemption.
                EXENTO_LEY = IIf(EXENTO_LEY <= 0, 0, EXENTO_LEY)

                ' A captured Cap1 is used as entered. It is limited only by the legal cap for the
                ' exempt part; the prorated monthly cap is not applied on this path.
                If .Item("45").Capturado Then

                    APORTACION_CP = .Item("45").Cap1

                    If APORTACION_CP > EXENTO_LEY Then
                        EXENTO = EXENTO_LEY
                    Else
                        EXENTO = APORTACION_CP
                    End If

                Else

                    ' Resets Total and records the payable-day count in Cap3, so the days behind
                    ' the computed amount remain visible on the concept.
                    APORTACION_CP = 0
                    .Item("45").Total = 0
                    .Item("45").Cap3 = BASE

                    APORTACION_DIAS = 0
                    ' For "S" workers, a fixed amount is prorated by payable days: ValesDespensaSc
                    ' / NUM_DIAS × BASE. Other workers get SueldoDiario × BASE multiplied by
                    ' ValesDespensaCp. For example, 500 × 15 × 0.1 gives 750.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        APORTACION_DIAS = gPARAMS02.ValesDespensaSc
                        APORTACION_CP = (APORTACION_DIAS / NUM_DIAS) * BASE
                    Else
                        APORTACION_DIAS = gPARAMS02.ValesDespensaCp
                        APORTACION_CP = (mTRABAJADOR.SueldoDiario * BASE) * APORTACION_DIAS
                    End If

                    ' On the computed path the payment itself, not just its exempt part, is
                    ' limited by the prorated monthly cap.
                    If APORTACION_CP > EXENTO_MENSUAL Then
                        APORTACION_CP = EXENTO_MENSUAL
                    End If

                    ' The exempt part is the smaller of the contribution and the remaining legal
                    ' cap.
                    If APORTACION_CP > EXENTO_LEY Then
                        EXENTO = EXENTO_LEY
                    Else
                        EXENTO = APORTACION_CP
                    End If

                End If

                ' When the contribution is zero or negative, no totals are written and PSGR is
                ' untouched. Concept 45 then keeps the zero set above, or its prior value if it
                ' was captured.
                If APORTACION_CP > 0 Then
                    .Item("45").Total = APORTACION_CP
                    ' EX49 is assigned, not added to, so only this call's exemption is stored.
                    ' EX49's monthly accumulation is also what reduces the legal cap above.
                    .Item("EX49").Total = EXENTO

                    .Item("45").Exento = EXENTO

                    ' Adds only the taxable remainder to PSGR. For example, a Total of 1,520 with
                    ' 1,000 exempt adds 520. Because it accumulates, a second call in one pass
                    ' adds again.
                    .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A Subsidio_Incap value of 0 disables the concept entirely and leaves every field as it was.
    ''' Cap1 is a number of days paid at 40% of the daily wage; for example, 500 × 0.4 × 3 = 600.
    ''' Cap2 is days at the full daily wage, and Cap3 is a direct amount. If all three are zero,
    ''' Total keeps its earlier value.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_( _
                                ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                ByVal mPERIODO As CLS_PERIODO, _
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                )
        Try
            With mCONCEPTOS

                If gPARAMS02.Subsidio_Incap = 0 Then
                    Exit Function
                End If

                If .Item("46").Cap1 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If

                ' Mode 1 makes the whole subsidy taxable and mode 2 makes it wholly exempt. Any
                ' other nonzero mode computes Total but leaves Exento and Gravado unchanged.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    .Item("46").Exento = 0
                    .Item("46").Gravado = .Item("46").Total
                End If
                If gPARAMS02.Subsidio_Incap = 2 Then
                    .Item("46").Exento = .Item("46").Total
                    .Item("46").Gravado = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured entry sets only 46A from Cap1 and leaves 46B, 46C and 46D untouched. Otherwise it
    ''' derives all four buckets from the worker's incapacity record.
    ''' </summary>
    Public Function p_46A_INCAPACIDAD_AL_40(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("46A").Capturado Then
                    .Item("46A").Total = .Item("46A").Cap1
                Else
                    ' Single quotes in the worker key are doubled so the key stays a valid string
                    ' literal in the DataTable.Select filter expression.
                    Dim FILTER As String = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "')"
                    Dim rows() As DataRow = gdtINCAPACIDADESANTI.Select(FILTER)

                    Dim DURACION As Integer
                    Dim TIPO As String
                    Dim CLASIFICACION As String
                    Dim INCAPACIDAD_40 As Double
                    Dim INCAPACIDAD_60 As Double
                    Dim INCAPACIDAD_85 As Double
                    Dim INCAPACIDAD_100 As Double


                    ' Only the first matching row is used, and any further rows for the worker are
                    ' ignored. With no match, all four locals keep their default of zero, and the
                    ' four totals are written as zero.
                    If rows.Length > 0 Then

                        With rows(0)
                            ' A DBNull in duracion, tipo or clasificacion makes CType throw.
                            ' Control then goes to the message box, and none of the totals,
                            ' exemptions or EX46 are updated.
                            DURACION = CType(.Item("duracion"), Integer)
                            TIPO = CType(.Item("tipo"), String)
                            CLASIFICACION = CType(.Item("clasificacion"), String)

                            INCAPACIDAD_40 = 0
                            INCAPACIDAD_60 = 0
                            INCAPACIDAD_85 = 0
                            INCAPACIDAD_100 = 0

                            ' For type EG with a classification starting with "2", the first three
                            ' days are removed when the duration exceeds three. For example, 7
                            ' days become 4. Durations of three days or fewer are kept unchanged.
                            If TIPO.Trim = "EG" AndAlso Mid(CLASIFICACION, 1, 1) = "2" AndAlso DURACION > 3 Then
                                DURACION = DURACION - 3
                            End If

                            ' InStr returns a position, and any nonzero position counts as True,
                            ' so TipoFactor matches whenever it occurs as a substring of the list.
                            ' An empty TipoFactor gives position 1 and also takes this branch.
                            If InStr("CB,CC,CD,CE,SA", CType(mTRABAJADOR.TipoFactor.Trim, String)) Then
                                If TIPO.Trim = "EG" Then
                                    ' In this branch EG is split into two buckets based on the
                                    ' daily wage. For example, a daily wage of 400 over 4 days
                                    ' gives 640 at 40% and 960 at 60%.
                                    INCAPACIDAD_40 = mTRABAJADOR.SueldoDiario * DURACION * 0.4
                                    INCAPACIDAD_60 = mTRABAJADOR.SueldoDiario * DURACION * 0.6
                                    INCAPACIDAD_85 = 0
                                    INCAPACIDAD_100 = 0
                                Else
                                    ' AT and RT fill only the 85 bucket, and POS, ENL, PRE and MAT
                                    ' fill only the 100 bucket. In both cases the amount is the
                                    ' integrated wage times the days. Any other type leaves all
                                    ' four buckets at zero.
                                    If TIPO.Trim = "AT" Or TIPO.Trim = "RT" Then
                                        INCAPACIDAD_40 = 0
                                        INCAPACIDAD_60 = 0
                                        INCAPACIDAD_85 = mTRABAJADOR.SueldoIntegrado * DURACION
                                        INCAPACIDAD_100 = 0
                                    End If
                                    If TIPO.Trim = "POS" Or TIPO.Trim = "ENL" Or TIPO.Trim = "PRE" Or TIPO.Trim = "MAT" Then
                                        INCAPACIDAD_40 = 0
                                        INCAPACIDAD_60 = 0
                                        INCAPACIDAD_85 = 0
                                        INCAPACIDAD_100 = mTRABAJADOR.SueldoIntegrado * DURACION
                                    End If
                                End If
                            Else
                                ' Outside the listed factor types, EG gets only the 60 bucket,
                                ' based on the integrated rather than the daily wage. For example,
                                ' 450 × 4 × 0.6 = 1,080.
                                If TIPO.Trim = "EG" Then
                                    INCAPACIDAD_40 = 0
                                    INCAPACIDAD_60 = mTRABAJADOR.SueldoIntegrado * DURACION * 0.6
                                    INCAPACIDAD_85 = 0
                                    INCAPACIDAD_100 = 0
                                Else
                                    If TIPO.Trim = "AT" Or TIPO.Trim = "RT" Then
                                        INCAPACIDAD_40 = 0
                                        INCAPACIDAD_60 = 0
                                        INCAPACIDAD_85 = mTRABAJADOR.SueldoIntegrado * DURACION
                                        INCAPACIDAD_100 = 0
                                    End If
                                    If TIPO.Trim = "POS" Or TIPO.Trim = "ENL" Or TIPO.Trim = "PRE" Or TIPO.Trim = "MAT" Then
                                        INCAPACIDAD_40 = 0
                                        INCAPACIDAD_60 = 0
                                        INCAPACIDAD_85 = 0
                                        INCAPACIDAD_100 = mTRABAJADOR.SueldoIntegrado * DURACION
                                    End If
                                End If
                            End If

                        End With

                    End If


                    ' These totals are later read by the 46B, 46C and 46D routines, so this
                    ' routine must run before them.
                    .Item("46A").Total = INCAPACIDAD_40
                    .Item("46B").Total = INCAPACIDAD_60
                    .Item("46C").Total = INCAPACIDAD_85
                    .Item("46D").Total = INCAPACIDAD_100

                End If

                ' The whole 46A amount is exempt and is added into the running EX46 total.
                .Item("46A").Exento = .Item("46A").Total
                .Item("46A").Gravado = 0

                .Item("EX46").Total += .Item("46A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46A_INCAPACIDAD_AL_40 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 overrides the value left by p_46A_INCAPACIDAD_AL_40; otherwise that value is
    ''' kept. The whole amount is then treated as exempt.
    ''' </summary>
    Public Function p_46B_INCAPACIDAD_AL_60(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("46B").Capturado Then
                    .Item("46B").Total = .Item("46B").Cap1
                End If

                .Item("46B").Exento = .Item("46B").Total
                .Item("46B").Gravado = 0

                ' EX46 accumulates with +=, so calling any of the 46A–46E routines twice in one
                ' pass counts its amount twice.
                .Item("EX46").Total += .Item("46B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46B_INCAPACIDAD_AL_60 : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the 46B routine, for the 46C bucket filled by p_46A_INCAPACIDAD_AL_40.
    ''' </summary>
    Public Function p_46C_INC_R_TRABAJO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("46C").Capturado Then
                    .Item("46C").Total = .Item("46C").Cap1
                End If

                .Item("46C").Exento = .Item("46C").Total
                .Item("46C").Gravado = 0

                .Item("EX46").Total += .Item("46C").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46C_INC_R_TRABAJO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the 46B routine, for the 46D bucket filled by p_46A_INCAPACIDAD_AL_40.
    ''' </summary>
    Public Function p_46D_INC_MATERNIDAD(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("46D").Capturado Then
                    .Item("46D").Total = .Item("46D").Cap1
                End If

                .Item("46D").Exento = .Item("46D").Total
                .Item("46D").Gravado = 0

                .Item("EX46").Total += .Item("46D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46D_INC_MATERNIDAD : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the 46B routine. Concept 46E gets a new Total only from capture and
    ''' otherwise keeps whatever value it already held.
    ''' </summary>
    Public Function p_46E_INC_IMSS_60_N(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("46E").Capturado Then
                    .Item("46E").Total = .Item("46E").Cap1
                End If

                .Item("46E").Exento = .Item("46E").Total
                .Item("46E").Gravado = 0

                .Item("EX46").Total += .Item("46E").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_46E_INC_IMSS_60_N : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concepts 47, 48, 49Y, 49Z and 50B share one pattern: a captured Cap1 sets Total, the whole
    ''' Total is added to PGR1, and the amount is fully taxable.
    ''' </summary>
    Public Function p_47_REMBOLSO_GAS_MEDI(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("47").Capturado Then
                    .Item("47").Total = .Item("47").Cap1
                End If

                ' PGR1 takes the full Total because no exempt part is ever computed for this
                ' concept.
                .Item("PGR1").Total += .Item("47").Total

                .Item("47").Exento = 0
                .Item("47").Gravado = .Item("47").Total - .Item("47").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_47_REMBOLSO_GAS_MEDI : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same fully taxable PGR1 pattern as p_47_REMBOLSO_GAS_MEDI, for concept 48.
    ''' </summary>
    Public Function p_48_INDEM_X_RIESGO_ENFE(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("48").Capturado Then
                    .Item("48").Total = .Item("48").Cap1
                End If

                .Item("PGR1").Total += .Item("48").Total

                .Item("48").Exento = 0
                .Item("48").Gravado = .Item("48").Total - .Item("48").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_48_INDEM_X_RIESGO_ENFE : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same fully taxable PGR1 pattern as p_47_REMBOLSO_GAS_MEDI, for concept 49Y.
    ''' </summary>
    Public Function p_49Y_LIQ_CAJA_AHORRO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("49Y").Capturado Then
                    .Item("49Y").Total = .Item("49Y").Cap1
                End If

                .Item("PGR1").Total += .Item("49Y").Total

                .Item("49Y").Exento = 0
                .Item("49Y").Gravado = .Item("49Y").Total - .Item("49Y").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Y_LIQ_CAJA_AHORRO : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same fully taxable PGR1 pattern as p_47_REMBOLSO_GAS_MEDI, for concept 49Z.
    ''' </summary>
    Public Function p_49Z_LIQ_INTERESES_CAJA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("49Z").Capturado Then
                    .Item("49Z").Total = .Item("49Z").Cap1
                End If

                .Item("PGR1").Total += .Item("49Z").Total

                .Item("49Z").Exento = 0
                .Item("49Z").Gravado = .Item("49Z").Total - .Item("49Z").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_49Z_LIQ_INTERESES_CAJA : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores the Capturado flag and takes the first nonzero of Cap1, Cap2 and Cap3. If all three
    ''' are zero, the existing Total is kept and still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Same fully taxable PGR1 pattern as p_47_REMBOLSO_GAS_MEDI, for concept 50B.
    ''' </summary>
    Public Function p_50B_AJUSTE_ISPT_INVERTIDO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("50B").Capturado Then
                    .Item("50B").Total = .Item("50B").Cap1
                End If

                .Item("PGR1").Total += .Item("50B").Total

                .Item("50B").Exento = 0
                .Item("50B").Gravado = .Item("50B").Total - .Item("50B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50B_AJUSTE_ISPT_INVERTIDO : " & ex.Message)
        End Try
    End Function

End Class
