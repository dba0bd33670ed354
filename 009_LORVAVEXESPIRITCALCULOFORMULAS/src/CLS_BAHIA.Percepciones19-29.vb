' Computes payroll perceptions 19 through 29 for one worker. Each method reads the captured inputs
' (Cap1, Cap2, Cap3, Capturado) of a concept in the shared concept collection and writes that
' concept's Total, Exento and Gravado back into it. Companion entries carry values between
' methods: EX19 and EX21 hold exempt portions, DVAC vacation days, DNOM days paid, EXEN an exempt
' accumulator and PGR1 a taxable accumulator. The proportional vacation premium reads the Totals
' and Cap1 of concepts 20 and 20A, so the vacation methods must run before it. Every method
' returns Nothing and shows any exception in a message box instead of rethrowing it, so values
' written before the failure stay in the collection.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL
Imports LORVAVEX.ZALBENO.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.CALCULO.CORE

Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_BAHIA
    Implements I_FORMULARIO


    ''' <summary>
    ''' Sunday premium for concept 19: days times daily salary times gParams02.PrimaDominical. The
    ''' exempt part is capped at one daily UMA or minimum wage per Sunday, and that exempt amount is
    ''' mirrored into EX19.
    ''' </summary>
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' And does not short-circuit, so all three reads always run. The method does
                    ' nothing unless a Sunday count was entered or the concept is flagged as
                    ' captured.
                    If .Item("19").Cap1 = 0 And .Item("19").Cap2 = 0 And .Item("19").Capturado = False Then Exit Function

                    ' Daily exemption base, taken from UMA or minimum wage according to the
                    ' concept's Exento_UMA flag; the cap grows with the number of Sundays.
                    Dim mSALARIO_MINIMO As Double
                    ' A Cap2 count takes priority over Cap1 and skips the worker-type, department,
                    ' job and rest-day exclusions that the Cap1 path applies.
                    If .Item("19").Cap2 <> 0 Then
                        ' Example: 2 Sundays, daily salary 300 and PrimaDominical 0.25 give a
                        ' Total of 150. With a base of 200 the cap is 400, so the whole 150 is
                        ' exempt.
                        .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gParams02.PrimaDominical
                        mSALARIO_MINIMO = IIf(.Item("19").Exento_UMA, gParams02.UMA_Diario, gParams02.SalarioMinimoDf)

                        ' Only the part above base times Sundays becomes taxable. At 3 Sundays, a
                        ' base of 200 and a Total of 900, Exento is 600 and Gravado is 300.
                        If .Item("19").Total > mSALARIO_MINIMO * CDbl(.Item("19").Cap2) Then
                            .Item("EX19").Total = mSALARIO_MINIMO * CDbl(.Item("19").Cap2)
                            .Item("19").Exento = CDbl(mSALARIO_MINIMO) * CDbl(.Item("19").Cap2)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            ' When the Total fits under the cap, it is all exempt and Gravado ends
                            ' at zero.
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    ' Cap1 path: before computing, each exclusion clears Capturado and leaves the
                    ' concept untouched.
                    ElseIf .Item("19").Cap1 <> 0 Then
                        ' InStr returns a position, and any nonzero position counts as True. The
                        ' code wraps the trimmed worker type in commas, so the configured list
                        ' needs leading and trailing commas, as in ",A,B,", to match its first and
                        ' last entries.
                        If InStr(gParams02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same comma-delimited membership test, against excluded department keys.
                        If InStr(gParams02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same comma-delimited membership test, against excluded job keys.
                        If InStr(gParams02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Workers whose first or second rest day is Sunday get no Sunday premium
                        ' on this path. The text must equal DOMINGO exactly after trimming.
                        If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                            .Item("19").Capturado = False
                            Exit Function
                        End If

                        ' Same formula and cap as the Cap2 branch, with Cap1 as the Sunday count.
                        .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gParams02.PrimaDominical
                        mSALARIO_MINIMO = IIf(.Item("19").Exento_UMA, gParams02.UMA_Diario, gParams02.SalarioMinimoDf)

                        If .Item("19").Total > mSALARIO_MINIMO * CDbl(.Item("19").Cap1) Then
                            .Item("EX19").Total = mSALARIO_MINIMO * CDbl(.Item("19").Cap1)
                            .Item("19").Exento = CDbl(mSALARIO_MINIMO) * CDbl(.Item("19").Cap1)
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        Else
                            .Item("EX19").Total = .Item("19").Total
                            .Item("19").Exento = .Item("19").Total
                            .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation pay for concept 20, days times daily salary, fully taxable. The first nonzero
    ''' capture among Cap1, Cap2 and Cap3 wins. Without any capture, the days come from DVAC.Total.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Only Cap1 days are copied to DVAC.Cap1. Cap2 and Cap3 days are not
                        ' recorded there.
                        .Item("DVAC").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    Else
                        ' If nothing was captured and DVAC.Total is not positive, Total keeps
                        ' whatever value it already held.
                        If .Item("DVAC").Total > 0 Then
                            .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                            'Vacaciones Disfrutadas
                            .Item("20").Cap1 = .Item("DVAC").Total
                        End If
                    End If
                    ' Vacation pay has no exemption, so Gravado always equals Total.
                    .Item("20").Exento = 0
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unused vacation pay for concept 20A, days times daily salary, fully taxable. Captured days
    ''' come from Cap1. Otherwise the days in DVAC.Total are used and written back to Cap1 for the
    ''' premium calculation.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    Else
                        ' Captured with zero days yields zero pay, and DVAC.Cap1 is still
                        ' overwritten, with 0.
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    ' Not captured: a DVAC.Total of zero gives a zero Total, and Cap1 is set to
                    ' that day count. Example: 6 days at 400 gives 2400.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If
                .Item("20A").Exento = 0
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Vacation premium entry point for concept 21. A captured concept is priced here at 25 percent
    ''' of days times daily salary. Otherwise gParams02.TipoPrimaVacacional selects the proportional
    ''' (P), anniversary (A) or captured (C) variant, and any other value leaves concept 21
    ''' unchanged.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                ' The premium exemption cap is 15 days of UMA or minimum wage. Example: a daily
                ' UMA of 100 gives 1500.
                Dim mSALARIO_MINIMO As Double = IIf(.Item("21").Exento_UMA, gParams02.UMA_Diario * 15, gParams02.SalarioMinimoDf * 15)

                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOc As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALESc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                ' Example: 12 days at 400 times 0.25 gives 1200. That is below a 1500 cap, so EX21
                ' and Exento are both 1200 and Gravado is 0. This branch neither tracks the annual
                ' exemption nor adds to EXEN.
                If .Item("21").Capturado Then
                    .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    ' A zero Total skips the exemption split entirely, leaving EX21, Exento and
                    ' Gravado as they were.
                    If .Item("21").Total <> 0 Then
                        'FORZAR A QUE SIEMPRE SE VALIDE EL EXENTO
                        If mSALARIO_MINIMO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mSALARIO_MINIMO
                            .Item("21").Exento = mSALARIO_MINIMO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                ElseIf gParams02.TipoPrimaVacacional = "P" Then
                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADORc, mPERIODOc, mCONCEPTOS, mCONCEPTOSANUALESc)
                ElseIf gParams02.TipoPrimaVacacional = "A" Then
                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADORc, mPERIODOc, mCONCEPTOS, mCONCEPTOSANUALESc)
                ElseIf gParams02.TipoPrimaVacacional = "C" Then
                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADORc, mPERIODOc, mCONCEPTOS, mCONCEPTOSANUALESc)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Proportional vacation premium: 25 percent of the vacation pay from concepts 20 and 20A,
    ''' unless an amount was captured. When annual concepts are supplied, the 15-day exemption cap
    ''' is shared across the fiscal year, using the annual accumulation of EX21. The exempt amount
    ''' is finally added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mEXENTO_ACUMULADO As Double
                Dim mSALARIO_MINIMO As Double = IIf(.Item("21").Exento_UMA, gParams02.UMA_Diario * 15, gParams02.SalarioMinimoDf * 15)

                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOc As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALESc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

                If .Item("21").Capturado Then
                    ' Captured inputs in priority order: Cap1 is days at 25 percent of daily
                    ' salary, Cap2 a fixed amount, Cap3 a percentage of the vacation pay. If all
                    ' are zero, the premium is zero.
                    If .Item("21").Cap1 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then 'POR PORCENTAJE
                        ' Example: concept 20 Total 3000, concept 20A Total 0 and Cap3 30 give
                        ' 3000 times 0.30, which is 900.
                        .Item("21").Total = (CDbl(.Item("20").Total) + CDbl(.Item("20A").Total)) * (CDbl(.Item("21").Cap3) / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Depends on p_20_VACACIONES_ and p_20A_VAC_NO_DISF_ having already set their
                    ' Totals and Cap1. The combined day count is stored in Cap1.
                    .Item("21").Total = (CDbl(.Item("20").Total) + CDbl(.Item("20A").Total)) * 0.25
                    .Item("21").Cap1 = CDbl(.Item("20").Cap1) + CDbl(.Item("20A").Cap1)
                End If

                ' Without annual concepts, the cap applies per period in the Else branch, with no
                ' yearly tracking.
                If mCONCEPTOSANUALESc IsNot Nothing Then
                    Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOSANUALESc.Item("EX21")
                    ' The first period of the fiscal year starts with the full cap. Later periods
                    ' get the cap minus the EX21 already accumulated in the year.
                    If mPERIODOc.IsAnioInicio Then
                        mEXENTO_ACUMULADO = mSALARIO_MINIMO
                    Else
                        ' Text comparison of the two numbers: equal text means the cap is used up,
                        ' so nothing remains.
                        If mSALARIO_MINIMO.ToString = mCONCEPTO.AcumuladoAnual.ToString Then
                            mEXENTO_ACUMULADO = 0
                        Else
                            mEXENTO_ACUMULADO = mSALARIO_MINIMO - mCONCEPTO.AcumuladoAnual
                        End If
                    End If

                    ' Accumulations above the cap would give a negative remainder, so it is
                    ' floored at zero.
                    If mEXENTO_ACUMULADO < 0 Then mEXENTO_ACUMULADO = 0

                    ' Example: a cap of 1500 with 1000 already used leaves 500. A Total of 300
                    ' fits, so all of it is exempt.
                    If mEXENTO_ACUMULADO > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    ElseIf mEXENTO_ACUMULADO > 0 Then
                        .Item("EX21").Total = mEXENTO_ACUMULADO
                        'VA COMO GRAVADO
                        .Item("PGR1").Total += .Item("21").Total - mEXENTO_ACUMULADO
                        .Item("21").Exento = mEXENTO_ACUMULADO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = 0.01
                        .Item("21").Exento = 0.01
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    If .Item("21").Total > mSALARIO_MINIMO Then
                        .Item("EX21").Total = mSALARIO_MINIMO
                        .Item("21").Exento = mSALARIO_MINIMO
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
                ' EXEN accumulates the exempt premium. This runs on every path that does not
                ' throw, including those where EX21 was not rewritten.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Anniversary vacation premium: pays a full year's premium only when the worker's hire
    ''' anniversary falls inside the payment window set by gParams02.Frecuencia_PrimaVac. Days and
    ''' percentage come from the seniority table, falling back to the worker's own values. The
    ''' exemption split follows the same annual-cap rules as the proportional variant, without the
    ''' PGR1 addition.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mDIAS_VACACIONES As Integer = 0
        Dim mPORCENTAJE_PRIMA As Integer = 0


        Try
            With mCONCEPTOS
                Dim mEXENTO_ACUMULADO As Double
                Dim mSALARIO_MINIMO As Double = IIf(.Item("21").Exento_UMA, gParams02.UMA_Diario * 15, gParams02.SalarioMinimoDf * 15)

                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODOc As CLS_PERIODO = mPERIODO
                Dim mCONCEPTOSANUALESc As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES
                Dim mFECHA_INICIO As Date
                Dim mANIOS_LABORADO As Double
                Dim mFECHA_COMPARA As String
                Dim mFECHA_INICIO_PRIMA, mFECHA_FIN_PRIMA As Date
                Dim mPAGA_PRIMA As Boolean = False

                ' An unset FechaIngreso equals the default Date value, so the alta date is used as
                ' the start of service instead.
                mFECHA_INICIO = IIf(mTRABAJADOR.FechaIngreso = #12:00:00 AM#, mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)

                'ajustar año bisiesto
                If mPERIODO.IsBisiesto = False And mFECHA_INICIO.Day.ToString = "29" And mFECHA_INICIO.Month.ToString = "2" Then
                    mFECHA_INICIO = mFECHA_INICIO.AddDays(-1)
                End If

                ' The anniversary in the fiscal year is built as day/month/year text. It is
                ' converted implicitly when compared with Date values below, so it is read with
                ' the current culture's date format.
                mFECHA_COMPARA = mFECHA_INICIO.Day.ToString & "/" & mFECHA_INICIO.Month.ToString & "/" & mPERIODO.Ejercicio.ToString.Trim()

                ' PA: the window is the payroll period itself, and the premium may be paid in any
                ' period.
                If gParams02.Frecuencia_PrimaVac.Trim() = "PA" Then
                    'PAGA PRIMA POR NOMINA
                    mFECHA_INICIO_PRIMA = mPERIODO.FechaInicial
                    mFECHA_FIN_PRIMA = mPERIODO.FechaFinal
                    mPAGA_PRIMA = True
                End If

                ' IM and FM: the window is the whole accumulation month. Payment is allowed only
                ' in the first (IM) or last (FM) period of that month. Any other frequency value
                ' leaves payment disabled.
                If gParams02.Frecuencia_PrimaVac.Trim() = "IM" Or gParams02.Frecuencia_PrimaVac.Trim() = "FM" Then
                    ' Built as day/month/year text and converted to Date by assignment, so this
                    ' also depends on the culture's date format.
                    mFECHA_INICIO_PRIMA = "1/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio
                    mFECHA_FIN_PRIMA = mPERIODO.Dias_Mes & "/" & mPERIODO.MesAcumula & "/" & mPERIODO.Ejercicio

                    If mPERIODO.IsMesInicio = True And gParams02.Frecuencia_PrimaVac.Trim() = "IM" Then
                        mPAGA_PRIMA = True
                    End If

                    If mPERIODO.IsMesFin = True And gParams02.Frecuencia_PrimaVac.Trim() = "FM" Then
                        mPAGA_PRIMA = True
                    End If

                End If


                ' Defaults used when no seniority row matches below.
                mDIAS_VACACIONES = mTRABAJADOR.f_vaca
                mPORCENTAJE_PRIMA = mTRABAJADOR.f_pvaca

                ' Pays only for workers who started before the window opens and whose anniversary
                ' falls between the window start and end, inclusive.
                If mPAGA_PRIMA = True And mFECHA_INICIO < mFECHA_INICIO_PRIMA And mFECHA_INICIO_PRIMA <= mFECHA_COMPARA And mFECHA_FIN_PRIMA >= mFECHA_COMPARA Then

                    ' Seniority is counted up to two months before the period start, in days
                    ' divided by 365. Example: 2126 days gives 5.82, truncated to 5 and then
                    ' raised to 6, the year being completed.
                    mANIOS_LABORADO = DateDiff(DateInterval.Day, mFECHA_INICIO, mPERIODO.FechaInicial.AddMonths(-2)) / 365.0

                    mANIOS_LABORADO = Decimal.Truncate(mANIOS_LABORADO)


                    mANIOS_LABORADO = mANIOS_LABORADO + 1

                    ' Looks up the table row by worker type and seniority. The seniority is
                    ' compared as text, so the antiguedad column must hold whole numbers such as
                    ' 6.
                    Dim drTABLA() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & CStr(mANIOS_LABORADO) & "'")

                    If drTABLA.Length > 0 Then
                        mDIAS_VACACIONES = drTABLA(0).Item("dias_vacaciones")
                        mPORCENTAJE_PRIMA = drTABLA(0).Item("porcentaje_prima")
                    End If
                    ' Example: 12 days at a daily salary of 400 with a 25 percent premium gives
                    ' 1200. Cap1 records the 12 days.
                    .Item("21").Total = mDIAS_VACACIONES * mTRABAJADOR.SueldoDiario * (mPORCENTAJE_PRIMA / 100)
                    .Item("21").Cap1 = mDIAS_VACACIONES
                    If mCONCEPTOSANUALESc IsNot Nothing Then
                        Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOSANUALESc.Item("EX21")
                        ' Same remaining-exemption rule as the proportional variant: the full cap
                        ' in the first period of the year, otherwise the cap less the EX21
                        ' accumulated so far.
                        If mPERIODOc.IsAnioInicio Then
                            mEXENTO_ACUMULADO = mSALARIO_MINIMO
                        Else
                            If mSALARIO_MINIMO.ToString.Trim = mCONCEPTO.AcumuladoAnual.ToString.Trim Then
                                mEXENTO_ACUMULADO = 0
                            Else
                                mEXENTO_ACUMULADO = mSALARIO_MINIMO - mCONCEPTO.AcumuladoAnual
                            End If
                        End If

                        If mEXENTO_ACUMULADO < 0 Then mEXENTO_ACUMULADO = 0

                        If mEXENTO_ACUMULADO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mEXENTO_ACUMULADO > 0 Then
                            .Item("EX21").Total = mEXENTO_ACUMULADO
                            .Item("21").Exento = mEXENTO_ACUMULADO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        ElseIf mEXENTO_ACUMULADO = 0 Then
                            .Item("EX21").Total = 0.01
                            .Item("21").Exento = 0.01
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    Else
                        If .Item("21").Total > mSALARIO_MINIMO Then
                            .Item("EX21").Total = mSALARIO_MINIMO
                            .Item("21").Exento = mSALARIO_MINIMO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs even when the anniversary check failed, adding whatever EX21 already held
                ' to EXEN.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured vacation premium: priced from Cap1 days times daily salary times a Cap2 percentage,
    ''' or taken from a fixed Cap3 amount. EX21 receives the exempt portion under the 15-day cap.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mSALARIO_MINIMO As Double
                mSALARIO_MINIMO = IIf(.Item("21").Exento_UMA, gParams02.UMA_Diario * 15, gParams02.SalarioMinimoDf * 15)

                Dim mTRABAJADORc As CLS_TRABAJADORc = mTRABAJADOR
                If .Item("21").Capturado Then
                    ' Days and percentage must both be nonzero, otherwise the fixed Cap3 amount is
                    ' used. If neither applies, Total keeps its prior value.
                    If .Item("21").Cap1 <> 0 AndAlso .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("21").Cap3
                    End If
                    If .Item("21").Total <> 0 Then
                        If mSALARIO_MINIMO > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = mSALARIO_MINIMO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mSALARIO_MINIMO
                            .Item("21").Exento = mSALARIO_MINIMO
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If
                ' Runs after any branch above, so concept 21 leaves this method with Exento 0 and
                ' Gravado equal to Total. Only EX21 carries the figure set above.
                .Item("21").Exento = 0
                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Productivity bonus, concept 22: the first nonzero of Cap1, Cap2 and Cap3 becomes Total. If
    ''' all are zero, Total keeps its prior value. The bonus is fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Compensation, concept 23: Cap1 is a direct amount. Cap2 is a monthly amount prorated by the
    ''' days paid in DNOM over a 30-day month. Example: 3000 over 30, times 15, gives 1500. Fully
    ''' taxable.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    ' A zero or missing DNOM Total makes the prorated compensation zero.
                    .Item("23").Total = CDbl(.Item("23").Cap2) / 30 * CDbl(.Item("DNOM").Total)
                End If
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Fixed fund, concept 24: the first nonzero capture becomes Total, unchanged if none, and it
    ''' is fully taxable.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Incentive, concept 25: the first nonzero capture becomes Total, unchanged if none, and it is
    ''' fully taxable.
    ''' </summary>
    Public Function p_25_INCENTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("25").Cap1 <> 0 Then
                    .Item("25").Total = .Item("25").Cap1
                ElseIf .Item("25").Cap2 <> 0 Then
                    .Item("25").Total = .Item("25").Cap2
                ElseIf .Item("25").Cap3 <> 0 Then
                    .Item("25").Total = .Item("25").Cap3

                End If
                .Item("25").Exento = 0
                .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_INCENTIVO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Rent support, concept 27: the first nonzero capture becomes Total, unchanged if none, and it
    ''' is fully taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Interest, concept 28: the first nonzero capture becomes Total, unchanged if none, and it is
    ''' fully taxable.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Other perceptions, concept 29: the first nonzero capture becomes Total, unchanged if none,
    ''' and it is fully taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

End Class
End Namespace
