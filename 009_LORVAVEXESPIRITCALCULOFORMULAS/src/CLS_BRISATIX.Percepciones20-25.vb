' Computes the vacation-related perceptions and several fixed-amount perceptions for one worker's
' payroll period. Each method reads and writes concept entries, keyed by code, in the shared
' concept collection. Captured inputs (Cap1 to Cap3) or values left by earlier formulas become a
' Total, which is split into Exento and Gravado, and most methods add the taxable part to the
' running PGR1 accumulator. Vacation days pass between methods through the DVAC entry and the Cap1
' fields of concepts 20 and 20A, so p_20_VACACIONES_ and p_20A_VAC_NO_DISF_ must run before
' p_20C_VACACIONSEPTIMODIA and the proportional premium. p_21_PRIMA_VACACIONAL_ either handles a
' captured premium itself or dispatches on the global TipoPrimaVacacional setting, and every
' premium path caps the exempt part at fifteen daily UMA or minimum wages, less what the year has
' already exempted.
Imports System.Windows.Forms
Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

#Region "PERCEPCIONES"

#Region "Mercado INFONAVIT"

    ''' <summary>
    ''' Pays vacation days taken. A captured day count is paid at SueldoDiario and copied into DVAC;
    ''' without a capture, the days already in DVAC are paid instead. The method returns no value,
    ''' so its results are only the fields it writes into mCONCEPTOS.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any exception is shown in a message box prefixed with the method name, and fields
        ' written before the failure keep their new values while the payroll run continues.
        Try
            With mTRABAJADOR
                ' The inner With makes every .Item below refer to the concept collection rather
                ' than the worker.
                With mCONCEPTOS

                    Dim lDiasVacaciones As Double = 0
                    Dim lSaldo As Double = 0

                    ' A capture of zero days and no amount also clears DVAC, so formulas that read
                    ' DVAC later see no vacation.
                    If .Item("20").Capturado Then
                        If .Item("20").Cap1 = 0 And .Item("20").Cap2 = 0 Then
                            .Item("20").Total = 0
                            .Item("DVAC").Cap1 = 0
                            .Item("DVAC").Total = 0
                        ' Days take precedence over an amount. With Cap1 = 3 and SueldoDiario =
                        ' 500 the total is 1500 and DVAC becomes 3 days, even if Cap2 also holds a
                        ' value.
                        ElseIf .Item("20").Cap1 <> 0 Then
                            .Item("20").Total = .Item("20").Cap1 * mTRABAJADOR.SueldoDiario
                            .Item("DVAC").Cap1 = .Item("20").Cap1
                            .Item("DVAC").Total = .Item("20").Cap1
                        ElseIf Not .Item("20").Cap2 = 0 Then
                            ' A captured amount alone is paid as is and leaves DVAC unchanged, so
                            ' later day-based formulas see no days for it.
                            .Item("20").Total = .Item("20").Cap2
                        End If
                    Else
                        ' Without a capture, the days come from DVAC as left by earlier steps, and
                        ' a zero or negative count clears concept 20.
                        If .Item("DVAC").Total > 0 Then

                            lDiasVacaciones = .Item("DVAC").Total
                            ' Periods whose Categoria starts with S and all other periods get the
                            ' same result here: days times SueldoDiario, with the days stored in
                            ' Cap1 and Cap2 set to zero.
                            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then

                                .Item("20").Total = mTRABAJADOR.SueldoDiario * (lDiasVacaciones)
                                .Item("20").Cap1 = lDiasVacaciones
                                .Item("20").Cap2 = lSaldo
                            Else
                                lSaldo = 0.0
                                .Item("20").Total = mTRABAJADOR.SueldoDiario * (lDiasVacaciones)
                                .Item("20").Cap1 = lDiasVacaciones
                                .Item("20").Cap2 = lSaldo
                            End If
                        Else
                            .Item("20").Total = 0
                            .Item("20").Cap1 = 0
                            .Item("20").Cap2 = 0
                        End If
                    End If
                    '-----------------------------------------------------------
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20").Total
                    '-----------------------------------------------------------
                    .Item("20").Exento = 0
                    ' Vacation pay is treated as fully taxable, so Gravado equals Total, which has
                    ' already been added to PGR1 in full.
                    .Item("20").Gravado = .Item("20").Total - .Item("20").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Pays vacation days not taken. A captured day count is paid at SueldoDiario and added onto
    ''' DVAC, and a capture of zero clears both this concept and DVAC.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("20A").Capturado Then
                    If .Item("20A").Cap1 = 0 Then
                        .Item("20A").Total = 0
                        .Item("DVAC").Cap1 = 0
                        .Item("DVAC").Total = 0
                    ElseIf .Item("20A").Cap1 <> 0 Then
                        .Item("20A").Total = .Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                        ' Adding rather than assigning lets DVAC hold days from both 20 and 20A.
                        ' For example, if 20 has already set DVAC to 3, capturing 2 here gives 5.
                        .Item("DVAC").Total = .Item("DVAC").Total + .Item("20A").Cap1
                    Else
                        .Item("20A").Total = 0
                        .Item("DVAC").Total = .Item("DVAC").Total + .Item("20A").Cap1
                    End If
                Else
                    ' Without a capture, every day currently in DVAC is paid (5 days at 500 gives
                    ' 2500), and that count is recorded in Cap1 for the proportional premium to
                    ' read.
                    .Item("20A").Total = mTRABAJADOR.SueldoDiario * .Item("DVAC").Total
                    .Item("20A").Cap1 = .Item("DVAC").Total
                End If


                '-----------------------------------------------------------
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20A").Total
                '-----------------------------------------------------------
                .Item("20A").Exento = 0
                ' Fully taxable like concept 20, with the whole total already added to PGR1.
                .Item("20A").Gravado = .Item("20A").Total - .Item("20A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Vacation bonus taken directly from the captured Cap1 amount.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                ' Resetting first means an uncaptured run yields zero rather than a Total left
                ' over from a previous calculation.
                .Item("20B").Total = 0


                If .Item("20B").Capturado Then
                    .Item("20B").Total = .Item("20B").Cap1
                End If
                '-----------------------------------------------------------
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("20B").Total
                '-----------------------------------------------------------
                .Item("20B").Exento = 0
                ' The whole bonus has gone into PGR1 and is fully taxable.
                .Item("20B").Gravado = .Item("20B").Total - .Item("20B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Seventh-day pay tied to vacation days, computed only for periods whose Categoria starts with
    ''' S. For any other category the method changes nothing, including PGR1.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS

                If Mid(mPERIODO.Categoria, 1, 1) = "S" Then

                    Dim otrosDias As Double

                    If .Item("20C").Capturado Then
                        ' A captured Cap1 is taken here as an amount, not as a day count.
                        .Item("20C").Total = .Item("20C").Cap1
                    Else
                        ' Reuses the vacation days recorded in 20.Cap1, so p_20_VACACIONES_ must
                        ' run first; for example, 3 days at 500 gives 1500.
                        otrosDias = .Item("20").Cap1
                        .Item("20C").Cap1 = otrosDias
                        .Item("20C").Total = otrosDias * mTRABAJADOR.SueldoDiario
                        ' The same days are added to the SEPD counter, so SEPD also counts them.
                        .Item("SEPD").Total = .Item("SEPD").Total + otrosDias
                    End If
                    '-----------------------------------------------------------
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("20C").Total
                    '-----------------------------------------------------------
                    .Item("20C").Exento = 0
                    .Item("20C").Gravado = .Item("20C").Total - .Item("20C").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Vacation premium, concept 21. A captured entry is computed and split into exempt and taxable
    ''' parts here. Otherwise the global TipoPrimaVacacional picks the proportional (P), anniversary
    ''' (A) or captured-total (C) method, and any other value leaves concept 21 untouched.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)

        Try

            ' These aliases only pass the same objects on to the dispatched methods.
            Dim VarConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VarTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim VarPeriodos As CLS_PERIODO = mPERIODO
            Dim VarConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            With mCONCEPTOS
                If .Item("21").Capturado Then

                    Dim OBJCONCEPTO As CLS_CONCEPTO
                    Dim ImporteNoExento As Double

                    ' Cap1 is a day count, Cap2 an optional percentage and Cap3 a direct amount.
                    ' With neither days nor an amount, the premium is zero. Days without a
                    ' percentage use the worker's f_pvaca (6 days × 500 × 25/100 = 750), and days
                    ' with a Cap2 use Cap2 as the percentage instead.
                    If .Item("21").Cap1 = 0 And .Item("21").Cap3 = 0 Then
                        '-----------------------------------------------------------
                        .Item("21").Total = 0
                    ElseIf Not .Item("21").Cap1 = 0 And .Item("21").Cap2 = 0 Then
                        '-----------------------------------------------------------
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    ElseIf Not .Item("21").Cap1 = 0 Then
                        '-----------------------------------------------------------
                        .Item("21").Total = .Item("21").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21").Cap2 / 100)
                    Else
                        ' This branch is reached only with Cap1 = 0 and a nonzero Cap3, so Cap3 is
                        ' paid as is.
                        .Item("21").Total = .Item("21").Cap3
                    End If

                    ' The exemption ceiling is fifteen times the daily UMA when the concept is
                    ' flagged Exento_UMA, and fifteen times the minimum wage otherwise; a daily
                    ' UMA of 100 gives 1500.
                    Dim UMA_Prima As Double = IIf(.Item("21").Exento_UMA = True, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

                    .Item("EX21").Total = 0

                    ' A zero or negative premium skips the split entirely, leaving Exento and
                    ' Gravado as they were.
                    If .Item("21").Total > 0 Then

                        If Not mCONCEPTOSANUALES Is Nothing Then

                            OBJCONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                            ' At the start of the year the whole ceiling is available. Later
                            ' periods subtract the exempt premium already accumulated in the
                            ' annual EX21 entry.
                            If VarPeriodos.IsAnioInicio Then

                                ImporteNoExento = UMA_Prima
                            Else

                                ' Equality is tested on the string forms of the two numbers, and a
                                ' match means the ceiling is used up.
                                If UMA_Prima.ToString = OBJCONCEPTO.AcumuladoAnual.ToString Then
                                    ImporteNoExento = 0
                                Else
                                    ImporteNoExento = UMA_Prima - OBJCONCEPTO.AcumuladoAnual
                                End If
                            End If

                            ' Accumulated exemptions above the ceiling give a negative remainder,
                            ' which is clamped to zero.
                            If ImporteNoExento < 0 Then ImporteNoExento = 0

                            ' The remaining exemption covers the whole premium, so all of it is
                            ' exempt and nothing is added to PGR1.
                            If ImporteNoExento > .Item("21").Total Then

                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            ElseIf ImporteNoExento > 0 Then

                                ' Partial exemption. With 500 of the ceiling left and a premium of
                                ' 750, Exento is 500, Gravado is 250, and only the 250 goes into
                                ' PGR1.
                                .Item("EX21").Total = ImporteNoExento
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - ImporteNoExento)
                                .Item("21").Exento = ImporteNoExento
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                ' The ceiling is exhausted, so nothing is exempt and Gravado
                                ' equals the whole premium.
                                .Item("EX21").Total = 0
                                .Item("21").Exento = 0
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        Else
                            ' Without annual totals, the ceiling applies to this period alone. A
                            ' premium of 2000 against a ceiling of 1500 gives 1500 exempt and 500
                            ' added to PGR1, while a premium at or below the ceiling is entirely
                            ' exempt.
                            If .Item("21").Total > UMA_Prima And .Item("21").Total > 0 Then

                                .Item("EX21").Total = UMA_Prima
                                .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - UMA_Prima)
                                .Item("21").Total = .Item("21").Total

                                .Item("21").Exento = UMA_Prima
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            Else
                                .Item("EX21").Total = .Item("21").Total
                                .Item("21").Exento = .Item("21").Total
                                .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                            End If
                        End If

                    End If

                ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "P" Then

                    p_21_PRIMA_VACACIONAL_PROPORCIONAL_(VarTrabajador, VarPeriodos, VarConceptos, VarConceptosAnuales)

                ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "A" Then

                    p_21_PRIMA_VACACIONAL_ANIVERSARIO_(VarTrabajador, VarPeriodos, VarConceptos, VarConceptosAnuales)
                ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.TipoPrimaVacacional = "C" Then

                    p_21_PRIMA_VACACIONAL_CAPTURADA_(VarTrabajador, VarPeriodos, VarConceptos, VarConceptosAnuales)
                End If

                '-----------------------------------------------------------
                If .Item("21").Total <> 0 Then
                    ' DPVA takes the day count from Cap1 whenever a premium is nonzero; for
                    ' amount-only premiums Cap1 is zero, so DPVA becomes zero.
                    .Item("DPVA").Total = .Item("21").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Proportional premium on the vacation days of this period: the days in 20.Cap1 plus 20A.Cap1,
    ''' times SueldoDiario, times f_pvaca percent. When no days were recorded, it falls back to a
    ''' percentage of the 20 and 20A amounts. It writes only concept 21 and EX21.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                        ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VarConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VarTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim VarPeriodos As CLS_PERIODO = mPERIODO
            Dim VarConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES


            With mCONCEPTOS
                Dim OBJCONCEPTO As CLS_CONCEPTO
                Dim ImporteNoExento As Double
                Dim ImporteTodo As Double

                ' Same ceiling rule as in p_21_PRIMA_VACACIONAL_: fifteen daily UMA when
                ' Exento_UMA is set, otherwise fifteen daily minimum wages.
                Dim UMA_Prima As Double = IIf(.Item("21").Exento_UMA = True, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

                ' ImporteTodo is the sum of days from 20 and 20A, for example 3 + 2 = 5.
                ImporteTodo = .Item("20").Cap1 + .Item("20A").Cap1

                If ImporteTodo <> 0 Then
                    ' 5 days × 500 × 25/100 = 625. Cap1 to Cap3 are rewritten so the stored
                    ' captures match how the total was derived.
                    .Item("21").Total = ImporteTodo * mTRABAJADOR.SueldoDiario * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = ImporteTodo
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = 0
                Else
                    ' Amount-only vacations: the premium is f_pvaca percent of the combined amount
                    ' (25% of 3000 = 750), that base is saved in Cap3, and Cap1 is set to zero.
                    .Item("21").Total = (.Item("20").Total + .Item("20A").Total) * (mTRABAJADOR.f_pvaca / 100)
                    .Item("21").Cap1 = 0
                    .Item("21").Cap2 = mTRABAJADOR.f_pvaca
                    .Item("21").Cap3 = .Item("20").Total + .Item("20A").Total
                End If

                If Not mCONCEPTOSANUALES Is Nothing Then
                    OBJCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    ' The remaining exemption follows the same rule as the captured branch of
                    ' p_21_PRIMA_VACACIONAL_, but without the string equality test.
                    If VarPeriodos.IsAnioInicio Then
                        ImporteNoExento = UMA_Prima
                    Else
                        ImporteNoExento = UMA_Prima - OBJCONCEPTO.AcumuladoAnual
                    End If
                    If ImporteNoExento < 0 Then ImporteNoExento = 0
                    If ImporteNoExento > .Item("21").Total Then

                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    ElseIf ImporteNoExento > 0 Then

                        ' Partial exemption, where the taxable remainder is recorded only in
                        ' Gravado.
                        .Item("EX21").Total = ImporteNoExento
                        .Item("21").Exento = ImporteNoExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = 0
                        .Item("21").Exento = 0
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual totals, the ceiling applies to this period's premium alone.
                    If .Item("21").Total > UMA_Prima And .Item("21").Total > 0 Then

                        .Item("EX21").Total = UMA_Prima
                        .Item("21").Exento = UMA_Prima
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Anniversary premium. It is paid only in the period whose window contains the worker's
    ''' anniversary in the fiscal year, with days and percentage looked up by seniority. The exempt
    ''' part is then added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VarConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VarTrabajador As CLS_TRABAJADORc = mTRABAJADOR
            Dim VarPeriodos As CLS_PERIODO = mPERIODO
            Dim VarConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            With mCONCEPTOS

                Dim UMA_Prima As Double = IIf(.Item("21").Exento_UMA = True, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

                Dim OBJCONCEPTO As CLS_CONCEPTO
                Dim rowTipos() As DataRow
                Dim dbFechaCalculo As Date
                Dim dbCumpleanos As Double
                Dim iDiasVacaciones As Integer = 0
                Dim iPorcentajePrima As Integer = 0
                Dim ImporteNoExento As Double
                Dim sFechaInicio As String

                Dim bPeriodo As Boolean = False
                Dim PeriodoInicioFirst As Date
                Dim PeriodoFinalFirst As Date

                ' Seniority counts from FechaIngreso, falling back to FechaAlta when FechaIngreso
                ' holds Date.MinValue.
                dbFechaCalculo = IIf(VarTrabajador.FechaIngreso = Date.MinValue, VarTrabajador.FechaAlta, VarTrabajador.FechaIngreso)
                'Aniversario corregir fecha de calculo para años bisiestos
                If VarPeriodos.IsBisiesto = False And dbFechaCalculo.Day.ToString = "29" And dbFechaCalculo.Month.ToString = "2" Then
                    ' Fecha inexistente, cambiada al día 28 de febrero
                    dbFechaCalculo = dbFechaCalculo.AddDays(-1)
                End If

                ' The anniversary in the fiscal year is built day first, so the CDate conversions
                ' below rely on a culture that reads the day before the month. For example, a hire
                ' date of 15/3/2018 in fiscal year 2024 gives 15/3/2024.
                sFechaInicio = dbFechaCalculo.Day.ToString + "/" + dbFechaCalculo.Month.ToString + "/" + VarPeriodos.Ejercicio.ToString.Trim

                ' With PA, the window is the payroll period itself, so every period is checked.
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                    PeriodoInicioFirst = VarPeriodos.FechaInicial
                    PeriodoFinalFirst = VarPeriodos.FechaFinal
                    bPeriodo = True
                End If

                ' With IM or FM, the window is the whole accumulation month, from day 1 to
                ' Dias_Mes of MesAcumula. bPeriodo is set only in the month's first period (IM) or
                ' its last period (FM), so the anniversary is checked only in that period. Any
                ' other frequency leaves bPeriodo false.
                If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then

                    PeriodoInicioFirst = CDate("1/" & VarPeriodos.MesAcumula & "/" & VarPeriodos.Ejercicio)
                    PeriodoFinalFirst = CDate(VarPeriodos.Dias_Mes & "/" & VarPeriodos.MesAcumula & "/" & VarPeriodos.Ejercicio)
                    If VarPeriodos.IsMesInicio And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then bPeriodo = True 'Ini mes-ini mes
                    If VarPeriodos.IsMesFin And LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then bPeriodo = True 'fin mes-fin mes
                End If

                ' The premium is paid only when the window applies, the start date is before the
                ' window and the anniversary falls inside it. Otherwise concept 21 is not written
                ' here.
                If bPeriodo And dbFechaCalculo < PeriodoInicioFirst And PeriodoInicioFirst <= CDate(sFechaInicio) And PeriodoFinalFirst >= CDate(sFechaInicio) Then

                    ' Years of service are counted up to two months before the period start, then
                    ' truncated and incremented. A hire on 15/3/2018 with a period starting
                    ' 1/3/2024 gives about 2117 days / 365 = 5.8, truncated to 5, plus 1 = 6.
                    dbCumpleanos = DateDiff(DateInterval.Day, dbFechaCalculo, VarPeriodos.FechaInicial.AddMonths(-2)) / 365

                    dbCumpleanos = Decimal.Truncate(dbCumpleanos)
                    dbCumpleanos += 1
                    ' Looks up the seniority row for the worker's TipoTrabajador. With no match,
                    ' both days and percentage stay 0 and the premium is zero.
                    rowTipos = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & dbCumpleanos & "'")
                    If rowTipos.Length > 0 Then
                        iDiasVacaciones = rowTipos(0).Item("dias_vacaciones")
                        iPorcentajePrima = rowTipos(0).Item("porcentaje_prima")
                    End If

                    ' For example, 12 days × 500 × 25/100 = 1500. Cap1 keeps the days so the
                    ' caller can set DPVA from it.
                    .Item("21").Total = iDiasVacaciones * VarTrabajador.SueldoDiario * (iPorcentajePrima / 100)
                    .Item("21").Cap1 = iDiasVacaciones

                    If Not mCONCEPTOSANUALES Is Nothing Then
                        OBJCONCEPTO = mCONCEPTOSANUALES.Item("EX21")

                        If VarPeriodos.IsAnioInicio Then
                            ImporteNoExento = UMA_Prima
                        Else
                            ' As in p_21_PRIMA_VACACIONAL_, matching string forms mean the ceiling
                            ' is used up.
                            If UMA_Prima.ToString.Trim = OBJCONCEPTO.AcumuladoAnual.ToString.Trim Then
                                ImporteNoExento = 0
                            Else
                                ImporteNoExento = UMA_Prima - OBJCONCEPTO.AcumuladoAnual
                            End If
                        End If

                        If ImporteNoExento < 0 Then ImporteNoExento = 0

                        If ImporteNoExento > .Item("21").Total Then

                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        ElseIf ImporteNoExento > 0 Then

                            .Item("EX21").Total = ImporteNoExento
                            .Item("21").Exento = ImporteNoExento
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        ElseIf ImporteNoExento = 0 Then

                            .Item("EX21").Total = 0
                            .Item("21").Exento = 0
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento

                        End If
                    Else
                        ' Without annual totals, the excess over the ceiling is added to PGR1, as
                        ' in the captured branch of p_21_PRIMA_VACACIONAL_.
                        If .Item("21").Total > UMA_Prima And .Item("21").Total > 0 Then

                            .Item("EX21").Total = UMA_Prima
                            .Item("PGR1").Total = .Item("PGR1").Total + (.Item("21").Total - UMA_Prima)
                            .Item("21").Exento = UMA_Prima
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        Else
                            .Item("EX21").Total = .Item("21").Total
                            .Item("21").Exento = .Item("21").Total
                            .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                        End If
                    End If
                End If

                ' Runs whether or not the anniversary block ran, adding the current EX21 total to
                ' the EXEN exemption accumulator.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Handles a premium whose Total is already in concept 21 when this runs. It only splits that
    ''' total against the exemption ceiling and adds the exempt part to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim VarConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim VarPeriodos As CLS_PERIODO = mPERIODO
            Dim VarConceptosAnuales As CLS_COLLECTION_CONCEPTOS = mCONCEPTOSANUALES

            With mCONCEPTOS
                Dim OBJCONCEPTO As CLS_CONCEPTO
                Dim ImporteNoExento As Double

                Dim UMA_Prima As Double = IIf(.Item("21").Exento_UMA = True, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

                If Not mCONCEPTOSANUALES Is Nothing Then
                    OBJCONCEPTO = mCONCEPTOSANUALES.Item("EX21")
                    If VarPeriodos.IsAnioInicio Then
                        ImporteNoExento = UMA_Prima
                    Else
                        ImporteNoExento = UMA_Prima - OBJCONCEPTO.AcumuladoAnual
                    End If
                    If ImporteNoExento < 0 Then ImporteNoExento = 0
                    ' The remaining exemption is computed as in the proportional method, clamped
                    ' at zero, and compared with the premium already stored.
                    If ImporteNoExento > .Item("21").Total Then

                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        ' A remaining exemption of zero also lands here, giving Exento = 0 and
                        ' Gravado equal to the whole premium.
                        .Item("EX21").Total = ImporteNoExento
                        .Item("21").Exento = ImporteNoExento
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without annual totals, the ceiling applies to this period's premium alone.
                    If .Item("21").Total > UMA_Prima And .Item("21").Total > 0 Then

                        .Item("EX21").Total = UMA_Prima
                        .Item("21").Exento = UMA_Prima
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' The exempt part of the premium is added to the EXEN accumulator.
                .Item("EXEN").Total = .Item("EXEN").Total + .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Productivity bonus: the first nonzero of Cap1, Cap2 and Cap3 becomes the total. When all
    ''' three are zero, Total is not reassigned and keeps its prior value.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf Not .Item("22").Cap2 = 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf Not .Item("22").Cap3 = 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                '-----------------------------------------------------------
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("22").Total
                '-----------------------------------------------------------
                .Item("22").Exento = 0
                ' Fully taxable, with the whole amount already added to PGR1.
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Compensation: Cap1 is a direct amount. Otherwise Cap2 is prorated as a 30-day amount over
    ''' the DNOM days (3000 / 30 × 15 = 1500), so DNOM must already hold this period's days.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then
                    .Item("23").Total = .Item("23").Cap1
                ElseIf Not .Item("23").Cap2 = 0 Then
                    .Item("23").Total = .Item("23").Cap2 / 30 * .Item("DNOM").Total
                End If
                '-----------------------------------------------------------
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23").Total
                '-----------------------------------------------------------
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Life-insurance perception taken from the captured Cap1 amount, added to PGR1 and fully
    ''' taxable.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("23A").Capturado Then
                    .Item("23A").Total = .Item("23A").Cap1
                End If
                '-----------------------------------------------------------
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("23A").Total
                '-----------------------------------------------------------
                .Item("23A").Exento = 0
                .Item("23A").Gravado = .Item("23A").Total - .Item("23A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed fund: the first nonzero capture becomes the total, which is recorded as neither exempt
    ''' nor taxable and is not added to PGR1.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf Not .Item("24").Cap2 = 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf Not .Item("24").Cap3 = 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("24").Exento = 0
                .Item("24").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unavailable vacations, computed only when captured. Days at SueldoDiario take precedence
    ''' over a Cap2 amount, so 2 days at 500 gives 1000.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("25").Capturado Then

                    If .Item("25").Cap1 <> 0 Then
                        .Item("25").Total = .Item("25").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf Not .Item("25").Cap2 = 0 Then
                        .Item("25").Total = .Item("25").Cap2
                    End If
                    '-----------------------------------------------------------
                    .Item("PGR1").Total = .Item("PGR1").Total + .Item("25").Total
                    '-----------------------------------------------------------
                    .Item("25").Exento = 0
                    ' Within the captured branch the whole amount goes into PGR1 and is taxable.
                    ' An uncaptured concept adds nothing and keeps its Exento and Gravado.
                    .Item("25").Gravado = .Item("25").Total - .Item("25").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " + ex.Message)
        End Try
    End Function


#End Region

#End Region


End Class
