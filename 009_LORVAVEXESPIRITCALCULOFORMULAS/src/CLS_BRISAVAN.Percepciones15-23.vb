' Computes payroll perception concepts "15" through "23" for one worker and period. Each method
' reads the inputs stored on a concept in mCONCEPTOS (Cap1, Cap2, Cap3 and the Capturado flag) and
' writes that concept's Total, Exento and Gravado back. Most methods add the whole Total to the
' running "PGR1" total. The Sunday premium and vacation premium methods instead split Total into
' an exempt part, capped by a minimum-wage or UMA based ceiling, and a taxable part.
' p_21_PRIMA_VACACIONAL_ picks one of three premium variants from gPARAMS02.TipoPrimaVacacional,
' and two of those variants read the totals of "20" and "20A", so the vacation methods must run
' first on the same collection. Every method catches exceptions and shows them in a message box
' instead of raising them to the caller.
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.UTILIDADES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_BRISAVAN
    Implements I_FORMULARIO
    'DEV_00009
    Public Function p_15_TURNOS_DOBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                       ByVal mPERIODO As CLS_PERIODO,
                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Double shift pay is Cap1 shifts at twice the daily salary: Cap1 = 3 and SueldoDiario =
        ' 400 give a Total of 3 * 800 = 2400.
        Try

            With mCONCEPTOS
                ' When the concept is flagged as captured, a zero Cap1 forces Total to 0. When it
                ' is not flagged, the same formula runs anyway, and a zero Cap1 again yields 0.
                If .Item("15").Capturado Then
                    If .Item("15").Cap1 <> 0 Then
                        .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                    Else
                        .Item("15").Total = 0
                    End If
                Else
                    .Item("15").Total = .Item("15").Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                End If
                ' PGR1 is only ever increased, so calling this method twice on the same collection
                ' counts the concept twice. The whole Total is taxable, because Exento is fixed at
                ' zero below.
                .Item("PGR1").Total += .Item("15").Total

                'Calculamos Sueldos Exentos
                .Item("15").Exento = 0.0

                'Sueldos Gravados
                .Item("15").Gravado = .Item("15").Total - .Item("15").Exento

            End With
        Catch ex As Exception
            ' The error is shown and swallowed, so the caller continues with whatever fields were
            ' already written before the failure.
            MessageBox.Show("p_15_TURNOS_DOBLES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_16_COMPENSACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero capture wins, in the order Cap1, Cap2, Cap3, and each is
                ' taken as a ready amount. If all three are zero, Total keeps the value it already
                ' had, and that value is still added to PGR1.
                If .Item("16").Cap1 <> 0 Then
                    .Item("16").Total = .Item("16").Cap1
                ElseIf .Item("16").Cap2 <> 0 Then
                    .Item("16").Total = .Item("16").Cap2
                ElseIf .Item("16").Cap3 <> 0 Then
                    .Item("16").Total = .Item("16").Cap3
                End If
                .Item("PGR1").Total += .Item("16").Total

                'Calculamos Sueldos Exentos
                .Item("16").Exento = 0.0

                'Sueldos Gravados
                .Item("16").Gravado = .Item("16").Total - .Item("16").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_16_COMPENSACIONES_() : " & ex.Message)
        End Try

    End Function

    Public Function p_16A_COMPENSACION_POR_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Cap1 is a number of days paid at the daily salary, while Cap2 and Cap3 are
                    ' ready amounts: Cap1 = 20 at SueldoDiario = 350 gives 7000. With no capture,
                    ' the earlier Total is reused and added to PGR1.
                    If .Item("16A").Cap1 <> 0 Then
                        .Item("16A").Total = .Item("16A").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("16A").Cap2 <> 0 Then
                        .Item("16A").Total = .Item("16A").Cap2
                    ElseIf .Item("16A").Cap3 <> 0 Then
                        .Item("16A").Total = .Item("16A").Cap3
                    End If
                    .Item("PGR1").Total += .Item("16A").Total

                    'Calculamos Sueldos Exentos
                    .Item("16A").Exento = 0.0

                    'Sueldos Gravados
                    .Item("16A").Gravado = .Item("16A").Total - .Item("16A").Exento
                End With


            End With
        Catch ex As Exception
            MessageBox.Show("p_16A_COMPENSACION_POR_RETIRO_() : " & ex.Message)
        End Try

    End Function
    Public Function p_19_PRIMA_DOMINICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                               ByVal mPERIODO As CLS_PERIODO,
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mSueldoMinimoE As Double
            With mTRABAJADOR
                With mCONCEPTOS

                    ' Not binds looser than =, so each test reads Not (Cap = 0). The block runs
                    ' when either capture is non-zero or the concept is flagged as captured; a
                    ' flagged concept with both captures at zero sets nothing.
                    If Not .Item("19").Cap1 = 0 Or Not .Item("19").Cap2 = 0 Or .Item("19").Capturado Then
                        ' Cap2 takes priority over Cap1 and skips the worker-type, department,
                        ' position and rest-day exclusions that apply only to the Cap1 path.
                        If .Item("19").Cap2 <> 0 Then
                            ' Total is Sundays times daily salary times the premium factor: Cap2 =
                            ' 2, SueldoDiario = 500 and a factor of 0.25 give 250.
                            .Item("19").Total = .Item("19").Cap2 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical

                            ' The exempt ceiling per Sunday is the daily UMA when the concept's
                            ' Exento_UMA flag is set, otherwise the minimum wage parameter. IIf
                            ' returns Object, which is why the result goes through CDbl.
                            mSueldoMinimoE = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                            ' Continuing the example with a daily base of 100, the ceiling is 100
                            ' * 2 = 200, so 250 splits into 200 exempt and 50 taxable. EX19 is
                            ' assigned rather than accumulated, and this method adds nothing to
                            ' PGR1.
                            If .Item("19").Total > (mSueldoMinimoE * .Item("19").Cap2) Then
                                .Item("EX19").Total = (mSueldoMinimoE * .Item("19").Cap2)
                                .Item("19").Exento = (mSueldoMinimoE * .Item("19").Cap2)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If


                        ' Each exclusion list is searched for the trimmed code wrapped in commas.
                        ' The first and last entries of a list therefore match only if the list
                        ' itself starts and ends with a comma. A match clears Capturado and leaves
                        ' the method without touching Total, Exento or Gravado.
                        ElseIf .Item("19").Cap1 <> 0 Then
                            'Solo para tipo de trabajador
                            If InStr(gPARAMS02.NoPagaPrimaDominicalTT, "," & mTRABAJADOR.TipoTrabajador.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            'solo para depto clave
                            If InStr(gPARAMS02.NoPagaPrimaDominicalDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False

                                Exit Function
                            End If
                            ' The position code is checked with the same comma-wrapped lookup as
                            ' the worker type and department lists.
                            If InStr(gPARAMS02.NoPagaPrimaDominicalPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                                .Item("19").Capturado = False

                                Exit Function
                            End If

                            ' Workers with Sunday in either rest-day field are excluded in the
                            ' same way: Capturado is cleared and the concept's amounts are left as
                            ' they were.
                            If mTRABAJADOR.Descanso1.Trim = "DOMINGO" Or mTRABAJADOR.Descanso2.Trim = "DOMINGO" Then
                                .Item("19").Capturado = False
                                Exit Function
                            End If

                            ' The Cap1 path uses the same formula and per-Sunday ceiling as the
                            ' Cap2 path, with Cap1 as the Sunday count.
                            .Item("19").Total = .Item("19").Cap1 * mTRABAJADOR.SueldoDiario * gPARAMS02.PrimaDominical


                            mSueldoMinimoE = CDbl(IIf(.Item("19").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                            If .Item("19").Total > (mSueldoMinimoE * .Item("19").Cap1) Then
                                .Item("EX19").Total = (mSueldoMinimoE * .Item("19").Cap1)
                                .Item("19").Exento = (mSueldoMinimoE * .Item("19").Cap1)
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            Else
                                .Item("EX19").Total = .Item("19").Total
                                .Item("19").Exento = .Item("19").Total
                                .Item("19").Gravado = .Item("19").Total - .Item("19").Exento
                            End If

                        End If


                    End If

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_19_PRIMA_DOMINICAL_: " & ex.Message)
        End Try
    End Function


    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Cap1, Cap2 and Cap3 are all days paid at the daily salary, tried in that order, and only
        ' Cap1 is copied to DIAS.Cap1. With no capture the method falls back to DIAS.Total days;
        ' if that is not positive either, Total keeps its previous value.
        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("20").Cap1 <> 0 Then
                        .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20").Cap1
                    ElseIf .Item("20").Cap2 <> 0 Then
                        .Item("20").Total = .Item("20").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20").Cap3 <> 0 Then
                        .Item("20").Total = .Item("20").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DIAS").Total > 0 Then
                        .Item("20").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                    End If
                    ' Vacation pay is wholly taxable. This Total is also what the vacation premium
                    ' variants read from "20".
                    .Item("PGR1").Total += .Item("20").Total

                    'Calculamos Sueldos Exentos
                    .Item("20").Exento = 0.0

                    'Sueldos Gravados
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & ex.Message)
        End Try
    End Function

    Public Function p_20A_VACACIONES_POR_FINIQUITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                    ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    ' Same rules as p_20_VACACIONES_, applied to concept "20A". p_20A_VAC_NO_DISF_
                    ' also writes "20A" and adds it to PGR1, so the amount is counted once only if
                    ' just one of the two runs in a calculation.
                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    ElseIf .Item("20A").Cap2 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap2 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("20A").Cap3 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap3 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("DIAS").Total > 0 Then
                        .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                    End If
                    .Item("PGR1").Total += .Item("20A").Total

                    'Calculamos Sueldos Exentos
                    .Item("20A").Exento = 0.0

                    'Sueldos Gravados
                    .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VACACIONES_POR_FINIQUITO_: " & ex.Message)
        End Try
    End Function

    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' Only Cap1 is read. A captured concept pays Cap1 days (zero gives 0) and copies
                ' Cap1 into DIAS.Cap1 in both cases. An uncaptured concept pays DIAS.Total days: 6
                ' days at 300 give 1800.
                If .Item("20A").Capturado Then

                    If .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DIAS").Cap1 = .Item("20A").Cap1
                    End If
                Else
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DIAS").Total
                End If
                .Item("PGR1").Total += .Item("20A").Total

                'Calculamos Sueldos Exentos
                .Item("20A").Exento = 0.0

                'Sueldos Gravados
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & ex.Message)
        End Try
    End Function
    'DEV_00014
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)


        Try

            With mCONCEPTOS

                ' The variant is chosen by matching the parameter to "P", "A" or "C". Any other
                ' value computes nothing and leaves concept "21" untouched.
                If gPARAMS02.TipoPrimaVacacional = "P" Then

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then

                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mCONCEPTOSANUALES)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & ex.Message)
        End Try

    End Function
    Public Overridable Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mEX21 As CLS_CONCEPTO

        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    Dim diasVacaciones As Integer
                    Dim pvacacionales As Integer = 0
                    Dim mAntiguedadAnios As Integer
                    ' A FechaIngreso equal to the default Date value, which is what CDate(Nothing)
                    ' yields, is treated as missing, and FechaAlta becomes the start of seniority.
                    Dim mFechaEmpiezaAcumular As Date = IIf(mTRABAJADOR.FechaIngreso = CDate(Nothing), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    ' Seniority is the number of full years worked up to the day before the
                    ' period starts, plus 1. A start late in year Y with a period starting early
                    ' in year Y+8 gives 7 + 1 = 8, because fewer than eight full years have
                    ' passed.
                    mAntiguedadAnios = AniosCumplidos(mFechaEmpiezaAcumular, mPERIODO.FechaInicial.AddDays(-1)) + 1

                    ' Single quotes in the worker type are doubled so the DataTable filter string
                    ' stays well formed. The first matching row supplies the vacation days and the
                    ' premium percentage.
                    Dim z() As System.Data.DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' " & "AND antiguedad = '" & mAntiguedadAnios & "'")

                    ' With no matching row, pvacacionales stays 0, so the uncaptured Total becomes
                    ' 0. Both values are stored in Integers, so a fractional column value is
                    ' rounded.
                    If z.Length > 0 Then

                        diasVacaciones = z(0).Item("dias_vacaciones")
                        pvacacionales = z(0).Item("porcentaje_prima")

                    End If

                    ' The yearly exemption ceiling for the premium is 15 daily minimum wages: a
                    ' minimum of 200 gives 3000.
                    Dim mSueldoMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                    ' Captured: Cap1 is days at the table percentage, Cap2 an amount, Cap3 a
                    ' percentage of the vacation totals, and all zero gives 0. Uncaptured: the
                    ' table percentage applies to "20" plus "20A", so 6000 at 25 gives 1500. Both
                    ' vacation concepts must already be computed.
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * pvacacionales / 100
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                        Else
                            .Item("21").Total = 0
                        End If
                    Else
                        .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * pvacacionales / 100
                    End If

                    Dim mAcumuladoExento21 As Double

                    ' With annual data, the exemption left this year is the ceiling minus the EX21
                    ' already accumulated. The first period of the year uses the full ceiling
                    ' instead. The result is floored at 0.
                    If mCONCEPTOSANUALES IsNot Nothing Then

                        mEX21 = mCONCEPTOSANUALES.Item("EX21")

                        If mPERIODO.IsAnioInicio Then
                            mAcumuladoExento21 = mSueldoMinimo
                        Else
                            mAcumuladoExento21 = mSueldoMinimo - mEX21.AcumuladoAnual
                        End If

                        If mAcumuladoExento21 < 0 Then mAcumuladoExento21 = 0

                        ' Continuing the example, a 3000 ceiling less 2000 accumulated leaves
                        ' 1000, so a Total of 1500 gives 1000 exempt and 500 taxable, and only the
                        ' 500 is added to PGR1. A Total equal to the remaining exemption takes the
                        ' Else branch with the same split, and a fully exempt premium adds nothing
                        ' to PGR1.
                        If mAcumuladoExento21 > .Item("21").Total Then
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = mAcumuladoExento21
                            .Item("PGR1").Total += (.Item("21").Total - mAcumuladoExento21)

                            'Sueldos Exentos
                            .Item("21").Exento = mAcumuladoExento21
                            'Sueldos Gravados
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    Else

                        ' Without annual data, the whole 15-minimum-wage ceiling is compared
                        ' against this period's Total alone, with no earlier exemptions
                        ' subtracted.
                        If .Item("21").Total > mSueldoMinimo Then

                            .Item("EX21").Total = mSueldoMinimo
                            .Item("PGR1").Total += (.Item("21").Total - mSueldoMinimo)

                            'Sueldos Exentos
                            .Item("21").Exento = mSueldoMinimo

                            'Sueldos Gravados
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If

                    End If
                    ' EXEN accumulates the exempt part on every call, so it too counts correctly
                    ' only when the method runs once per calculation.
                    .Item("EXEN").Total += .Item("EX21").Total

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try
    End Function

    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mEX21 As CLS_CONCEPTO
        Dim Ant_ As Double
        Dim DIAS_VACACIONES As Integer = 0
        Dim PORCENTAJE_PRIMA As Integer = 0

        Try

            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mSueldoMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                    Dim mFechaEmpiezaAcumular As Date = IIf(mTRABAJADOR.FechaIngreso = CDate(Nothing), mTRABAJADOR.FechaAlta, mTRABAJADOR.FechaIngreso)
                    ' Captured amounts are computed in this branch without any exempt split:
                    ' Exento, Gravado, EX21, PGR1 and EXEN keep their previous values.
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            ' PORCENTAJE_PRIMA is looked up here with the same seniority rule as
                            ' the non-captured branch.
                            Ant_ = Decimal.Truncate(CDec(DateDiff(DateInterval.Day, mFechaEmpiezaAcumular, mPERIODO.FechaInicial.AddMonths(-2)) / 365)) + 1
                            Dim zc() As System.Data.DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' " & "AND antiguedad = '" & Ant_ & "'")
                            If zc.Length > 0 Then PORCENTAJE_PRIMA = zc(0).Item("porcentaje_prima")
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * PORCENTAJE_PRIMA / 100
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (.Item("21").Cap3 / 100)
                        Else
                            .Item("21").Total = 0
                        End If
                    Else
                        'Calculamos el fin de aniversario
                        Dim mAniversario As Date = mFechaEmpiezaAcumular.AddYears(mPERIODO.FechaInicial.Year - mFechaEmpiezaAcumular.Year)
                        ' The anniversary is the start date moved into the period's year, or into
                        ' the next year if that date falls before the period begins. AddYears
                        ' turns a February 29 start into February 28 in non-leap years.
                        If mAniversario < mPERIODO.FechaInicial Then mAniversario = mFechaEmpiezaAcumular.AddYears(mPERIODO.FechaInicial.Year - mFechaEmpiezaAcumular.Year + 1)
                        ' The premium is paid only in the period whose date range contains the
                        ' anniversary, and only if the start date is before the period. Other
                        ' periods leave Total unchanged.
                        If mFechaEmpiezaAcumular < mPERIODO.FechaInicial And mPERIODO.FechaInicial <= mAniversario And mPERIODO.FechaFinal >= mAniversario Then
                            ' Seniority counts 365-day blocks up to two months before the period
                            ' start, truncated, plus one. A start 3222 days before that point
                            ' gives 8.83, then 8, then 9.
                            Ant_ = DateDiff(DateInterval.Day, mFechaEmpiezaAcumular, mPERIODO.FechaInicial.AddMonths(-2)) / 365
                            Ant_ = Decimal.Truncate(CDec(Ant_))
                            Ant_ += 1
                            Dim z() As System.Data.DataRow = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' " & "AND antiguedad = '" & Ant_ & "'")

                            If z.Length > 0 Then

                                DIAS_VACACIONES = z(0).Item("dias_vacaciones")
                                PORCENTAJE_PRIMA = z(0).Item("porcentaje_prima")

                            End If
                            ' The premium is the table's vacation days at the daily salary times
                            ' its percentage: 12 days at 400 and 25 percent give 1200. With no
                            ' table row, both are 0 and Total is 0.
                            .Item("21").Total = DIAS_VACACIONES * mTRABAJADOR.SueldoDiario * (PORCENTAJE_PRIMA / 100)
                            Dim mAcumuladoExento21 As Double
                            ' The exemption split follows the same rules as in
                            ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_, with the same 15-minimum-wage
                            ' ceiling.
                            If mCONCEPTOSANUALES IsNot Nothing Then

                                mEX21 = mCONCEPTOSANUALES.Item("EX21")

                                If mPERIODO.IsAnioInicio Then
                                    mAcumuladoExento21 = mSueldoMinimo
                                Else
                                    mAcumuladoExento21 = mSueldoMinimo - mEX21.AcumuladoAnual
                                End If

                                If mAcumuladoExento21 < 0 Then mAcumuladoExento21 = 0

                                If mAcumuladoExento21 > .Item("21").Total Then
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = mAcumuladoExento21
                                    .Item("PGR1").Total += (.Item("21").Total - mAcumuladoExento21)

                                    'Sueldos Exentos
                                    .Item("21").Exento = mAcumuladoExento21
                                    'Sueldos Gravados
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            Else

                                If .Item("21").Total > mSueldoMinimo Then

                                    .Item("EX21").Total = mSueldoMinimo
                                    .Item("PGR1").Total += (.Item("21").Total - mSueldoMinimo)

                                    'Sueldos Exentos
                                    .Item("21").Exento = mSueldoMinimo

                                    'Sueldos Gravados
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                Else
                                    .Item("EX21").Total = .Item("21").Total
                                    .Item("21").Exento = .Item("21").Total
                                    .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                                End If

                            End If
                        End If
                        ' This line runs on every uncaptured call, including periods outside the
                        ' anniversary window, where it adds whatever EX21.Total already holds.
                        .Item("EXEN").Total += .Item("EX21").Total
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & ex.Message)
        End Try

    End Function

    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mEX21 As CLS_CONCEPTO

        Try


            With mTRABAJADOR

                With mCONCEPTOS
                    Dim mSueldoMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15

                    ' Only a captured concept is processed; an uncaptured one leaves every field
                    ' as it was. Cap1 and Cap3 are days paid at a fixed 25 percent of the daily
                    ' salary, and Cap2 is an amount: 10 days at 400 give 1000. If all three are
                    ' zero, the previous Total still goes through the exemption split.
                    If .Item("21").Capturado Then
                        If .Item("21").Cap1 <> 0 Then
                            .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * 0.25
                        ElseIf .Item("21").Cap2 <> 0 Then
                            .Item("21").Total = .Item("21").Cap2
                        ElseIf .Item("21").Cap3 <> 0 Then
                            .Item("21").Total = .Item("21").Cap3 * mTRABAJADOR.SueldoDiario * 0.25
                        End If

                        Dim mAcumuladoExento21 As Double

                        ' The remaining exemption, the PGR1 increase for the taxable part and the
                        ' EXEN update all follow the proportional variant.
                        If mCONCEPTOSANUALES IsNot Nothing Then

                            mEX21 = mCONCEPTOSANUALES.Item("EX21")

                            If mPERIODO.IsAnioInicio Then
                                mAcumuladoExento21 = mSueldoMinimo
                            Else
                                mAcumuladoExento21 = mSueldoMinimo - mEX21.AcumuladoAnual
                            End If

                            If mAcumuladoExento21 < 0 Then mAcumuladoExento21 = 0

                            If mAcumuladoExento21 > .Item("21").Total Then
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = mAcumuladoExento21
                                .Item("PGR1").Total += (.Item("21").Total - mAcumuladoExento21)

                                'Sueldos Exentos
                                .Item("21").Exento = mAcumuladoExento21
                                'Sueldos Gravados
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        Else

                            If .Item("21").Total > mSueldoMinimo Then

                                .Item("EX21").Total = mSueldoMinimo
                                .Item("PGR1").Total += (.Item("21").Total - mSueldoMinimo)

                                'Sueldos Exentos
                                .Item("21").Exento = mSueldoMinimo

                                'Sueldos Gravados
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If

                        End If
                        .Item("EXEN").Total += .Item("EX21").Total
                    End If
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    Public Function p_22_RECONOCIMIENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first non-zero of Cap1, Cap2 and Cap3 is taken as the amount, and all zero
                ' keeps the previous Total. The amount is fully taxable and added to PGR1.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0.0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22__RECONOCIMIENTOS_() : " & ex.Message)
        End Try
    End Function

    Public Function p_23_AYUDA_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Uses the same capture priority as p_22_RECONOCIMIENTOS_. Food aid is added to
                ' PGR1 in full and carries no exempt part.
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then
                    .Item("23").Total = .Item("23").Cap2
                ElseIf .Item("23").Cap3 <> 0 Then
                    .Item("23").Total = .Item("23").Cap3
                End If
                .Item("PGR1").Total += .Item("23").Total

                'Calculamos Sueldos Exentos
                .Item("23").Exento = 0.0

                'Sueldos Gravados
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_23_AYUDA_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function
End Class
