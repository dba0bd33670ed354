' Computes the payroll deductions for concepts 56 through 67A. It writes each result into the
' Total of the matching entry in the concept collection, and in places also into Exento, Gravado
' or Cap2. None of the functions returns a value; all output goes through the collection. Most of
' them follow one pattern: a captured value wins, and otherwise a formula runs on the worker, the
' period, the gPARAMS02 parameters and the shared MOD_TABLAS DataTables. Several formulas read
' other concepts' totals (DVIG, DVAC, SEPD, DPEND, 46A–46D, 01–02K, and 56 for concept 66), so
' those must be calculated first. Each function catches its own exceptions and shows a MessageBox,
' keeping any Total assigned before the failure.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL


Partial Public Class CLS_JALDETRO
    Implements LORVAVEX.ESPIRIT.CALCULO.FORMULAS.I_FORMULARIO

    ''' <summary>
    ''' Sets concept 56's Total from the INFONAVIT credit. The order of tests is: a capture, then a
    ''' movement type of 1, which forces zero, then a formula for credit types 1 to 4. For any other
    ''' credit type, Total keeps the value it came in with. Each formula scales by Dias_Emp, the day
    ''' count worked out in the first inner branch.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO
            Dim mvalorFactor As Double
            Dim mvalorCredito As Double
            Dim mPeriodoINF As Double
            Dim Factor As Double
            Dim mPeriodoActual As CLS_PERIODO
            Dim mTRAB As CLS_TRABAJADORc
            Dim Dias_Mes As Double
            Dim Dias_Emp As Double
            Dim DIAS_LIMITE As Double = 0
            Dim sFILTRO As String
            Dim ngFALTAS() As DataRow
            Dim nINCAPACIDAD() As DataRow
            Dim DIAS_INF_CRED As Integer
            Dim DIAS_POR_INF As Integer
            mPeriodoActual = mPERIODO
            mTRAB = mTRABAJADOR

            Dias_Mes = System.DateTime.DaysInMonth(mPeriodoActual.FechaInicial.Year, mPeriodoActual.FechaInicial.Month)

            mCONCEPTO = mCONCEPTOS.Item("56")

            ' Any category not starting with "Q" is treated as a 7-day period.
            mPeriodoINF = IIf(Mid(mPERIODO.Categoria, 1, 1) = "Q", 15, 7)

            ' A captured amount wins over any calculation. The first nonzero of Cap1, Cap2, Cap3
            ' is used, and all zero gives 0.
            If mCONCEPTO.Capturado Then
                If mCONCEPTO.Cap1 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf mCONCEPTO.Cap2 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf mCONCEPTO.Cap3 <> 0 Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            ElseIf mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                ' This test runs only when nothing is captured, so a captured amount still
                ' overrides a movement type of 1.
                mCONCEPTO.Total = 0

            ElseIf mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 2 Or _
                   mTRABAJADOR.TipoCredito = 3 Or mTRABAJADOR.TipoCredito = 4 Then


                ' Proportional mode starts from the worker's DiasCalculoInfonavit and adds the
                ' DFXV and SEPD totals of this period, so those concepts must be calculated before
                ' this function.
                If mTRABAJADOR.InfonavitProporcional = True Then

                    ' Proportional days are not capped to the period length. Only negatives are
                    ' cut, and that happens below.
                    Dias_Emp = mTRABAJADOR.DiasCalculoInfonavit + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("SEPD").Total

                    ' Builds a DataTable.Select filter for this worker's absences of types F, O,
                    ' P, R and S, from the credit start date to the period's final date. Both
                    ' dates are written as dd/MM/yyyy text inside the filter.
                    sFILTRO = "(cve146='" & mTRAB.Clave.Trim & "') and (fha194>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(mPeriodoActual.FechaFinal, "dd/MM/yyyy") & "') and (tipo IN ('F','O','P','R','S'))"

                    ' Each matching row counts as one absence, so DIAS_INF_CRED is a row count and
                    ' not a sum of any column.
                    ngFALTAS = MOD_TABLAS.gdtFALTAS.Select(sFILTRO)
                    DIAS_INF_CRED = ngFALTAS.Length
                    sFILTRO = "(CLAVE_TRABAJADOR='" & mTRAB.Clave.Trim & "') and (FECHA>='" & Format(mTRAB.FechaIniciaCredito, "dd/MM/yyyy") & "' and FECHA<='" & Format(mPeriodoActual.FechaFinal, "dd/MM/yyyy") & "') and (tipo in ('I','M','T'))"

                    ' Incapacity rows of types I, M and T in the same date range are counted the
                    ' same way and added to the absence count.
                    nINCAPACIDAD = MOD_TABLAS.gdtINCAPACIDADES.Select(sFILTRO)
                    DIAS_POR_INF = DIAS_INF_CRED + nINCAPACIDAD.Length

                    If Dias_Emp <= 0 Then Dias_Emp = 0
                Else
                    ' Non-proportional mode adds seven day concepts of the current period: days in
                    ' force, vacation, DIASC, pending, SEPD, DFXV and DIASZ. Negative entries
                    ' reduce the sum.
                    Dias_Emp = mCONCEPTOS.Item("DVIG").Total + _
                                  mCONCEPTOS.Item("DVAC").Total + _
                                  mCONCEPTOS.Item("DIASC").Total + _
                                  mCONCEPTOS.Item("DPEND").Total + _
                                  mCONCEPTOS.Item("SEPD").Total + _
                                  mCONCEPTOS.Item("DFXV").Total + _
                                  mCONCEPTOS.Item("DIASZ").Total

                    ' In the non-proportional case, days are capped at the nominal period. For
                    ' example, 14 days in force plus 2 vacation days in a "Q" period gives 15.
                    Dias_Emp = IIf(Dias_Emp > mPeriodoINF, mPeriodoINF, Dias_Emp)
                End If
                DIAS_LIMITE = mTRABAJADOR.DiasTopeInfonavit

                ' Types 1 and 4 treat mvalorCredito as a percentage of the integrated salary for
                ' the days counted.
                If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                    ' Credits granted on or before the cutoff in the literal take their percentage
                    ' from the discount table. Later credits use ValorCredito directly.
                    If mTRAB.FechaOtorgamiento <= "30/1/1998" Then
                        mvalorFactor = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' This expresses the integrated salary in units of the daily base. For
                        ' example, 600 / 120 = 5.
                        Factor = (mTRAB.SueldoIntegrado / mvalorFactor)
                        ' consultamos el factor 20%, 25% o 30% que corresponde
                        Dim row() As DataRow = MOD_TABLAS.gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Factor & " AND Rango_superior >= " & Factor)
                        ' If no band matches, mvalorCredito stays at its default of 0, so the
                        ' deduction computed below is 0. The lower bound is exclusive and the
                        ' upper bound inclusive. With bands 4–5 and 5–6, a factor of exactly 5
                        ' falls in the first band.
                        If row.Length > 0 Then
                            ' Only credit values of exactly 20, 25 or 30 are looked up in the
                            ' table columns. Any other value is used directly as the percentage.
                            If mTRAB.ValorCredito = 20 Then
                                ' The column named after the worker's percentage holds the rate
                                ' actually applied for the salary band found. Only the first
                                ' matching row is read.
                                mvalorCredito = row(0)("20%")
                            ElseIf mTRAB.ValorCredito = 25 Then
                                mvalorCredito = row(0)("25%")
                            ElseIf mTRAB.ValorCredito = 30 Then
                                mvalorCredito = row(0)("30%")
                            Else
                                mvalorCredito = mTRABAJADOR.ValorCredito
                            End If

                        End If
                    Else
                        ' For later grants there is no table lookup. A ValorCredito of 25 means 25
                        ' percent.
                        mvalorCredito = mTRABAJADOR.ValorCredito
                    End If

                    ' mvalorCredito is a percentage. With 20, an integrated salary of 500 and 15
                    ' days: 20 × 500 × 15 / 100 = 1500.
                    mCONCEPTO.Total = mvalorCredito * (mTRABAJADOR.SueldoIntegrado * Dias_Emp) / 100

                    Dim anterior As Double = mTRABAJADOR.SueldoIntegrado
                    Dim mvalorCreditoAnterior As Double = mvalorCredito / 100
                ElseIf mTRABAJADOR.TipoCredito = 2 Then
                    Dim mvalorCreditoAPagar As Double
                    Dim nDiasReciproco As Double

                    ' Type 2 takes ValorCredito as an amount. The formulas double it and spread it
                    ' over the Dias_Bim days of the two-month period to get a daily charge.
                    mvalorCreditoAPagar = mTRAB.ValorCredito
                    'verificamos si el trabajador tiene un credito reciproco y esta en el mes de alta en infonavit
                    If mTRAB.FechaIniciaCredito >= mPeriodoActual.FechaInicial And mTRAB.FechaIniciaCredito <= mPeriodoActual.FechaFinal Then
                        ' A credit that starts inside this period is charged only from its start
                        ' date to the period end, both included. A start on day 10 of a period
                        ' ending on day 15 gives 6 days.
                        nDiasReciproco = DateDiff(DateInterval.Day, mTRAB.FechaIniciaCredito, mPeriodoActual.FechaFinal) + 1
                        ' Continuing the example, a value of 1000 with Dias_Bim 61 gives 2000 / 61
                        ' × 6 ≈ 196.72. Dias_Emp is not used in this branch.
                        mvalorCreditoAPagar = ((mvalorCreditoAPagar * 2) / mPeriodoActual.Dias_Bim) * nDiasReciproco
                        mCONCEPTO.Total = mvalorCreditoAPagar
                    Else
                        ' Dias_Bim divides in floating point, so a zero value gives Infinity or NaN
                        ' instead of an exception, and the Catch below never sees it. With value 1000,
                        ' Dias_Bim 61 and 15 days: 2000 / 61 × 15 ≈ 491.80.
                        mCONCEPTO.Total = (((mvalorCreditoAPagar * 2) / mPeriodoActual.Dias_Bim) * Dias_Emp)
                    End If

                    Dim mValorCreditoAnterior2 As Double = mTRAB.ValorCredito / 30

                ElseIf mTRABAJADOR.TipoCredito = 3 Then

                    ' A positive FactorSubcidio replaces the daily UMA or minimum-wage base as the
                    ' multiplier of ValorCredito.
                    If gPARAMS02.FactorSubcidio > 0 Then
                        Dim mfactorSubcidio As Double
                        ' Type 3 counts ValorCredito in multiples of a daily base. The subsidy
                        ' factor takes priority when it is positive.
                        mfactorSubcidio = gPARAMS02.FactorSubcidio

                        ' With factor 100, ValorCredito 20, Dias_Bim 61 and 15 days: 100 × 20 × 2
                        ' / 61 × 15 ≈ 983.61.
                        mCONCEPTO.Total = (((mfactorSubcidio * mTRABAJADOR.ValorCredito) * 2) / mPeriodoActual.Dias_Bim) * Dias_Emp

                        Dim mvalorCreditoBd As Double = (mfactorSubcidio * mTRABAJADOR.ValorCredito) / 30

                    Else
                        ' AplicaUma set to "SI" selects the daily UMA, and any other value selects
                        ' the minimum wage. IIf reads both parameters either way.
                        mvalorFactor = IIf(mCONCEPTO.AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' With a base of 110, ValorCredito 3, Dias_Bim 60 and 15 days: 110 × 3 × 2
                        ' / 60 × 15 = 165.
                        mCONCEPTO.Total = (((mvalorFactor * mTRABAJADOR.ValorCredito) * 2) / mPeriodoActual.Dias_Bim) * Dias_Emp

                        Dim mvalorCreditoAnterior As Double = (mvalorFactor * mTRABAJADOR.ValorCredito) / 30
                    End If

                End If


            End If

        Catch ex As Exception
            ' Errors are shown and swallowed, and the function returns Nothing. Total keeps
            ' whatever was assigned before the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 for 56A without checking Capturado. A
    ''' negative capture is nonzero, so it is used.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If all three captured values are zero, Total is left as it came in; it is not
                ' reset to 0.
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1

                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2

                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same priority of Cap1, Cap2 and Cap3 for 56C. Capturado is not consulted, so
    ''' leftover capture values take effect even when the entry is not marked captured.
    ''' </summary>
    Public Function d_56C_ComplementoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                ' If all three captured values are zero, Total is left unchanged.
                If .Item("56C").Cap1 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap1
                ElseIf .Item("56C").Cap2 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap2
                ElseIf .Item("56C").Cap3 <> 0 Then
                    .Item("56C").Total = .Item("56C").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_56C_ComplementoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' FONACOT amount for 57A. It ends with Exento equal to Total on every path, including when
    ''' Total came in from elsewhere.
    ''' </summary>
    Public Function d_57A_FONACOT2(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS


                ' When captured, Cap1 is taken even if it is zero. When not captured, the incoming
                ' Total is kept.
                If .Item("57A").Capturado = True Then
                    .Item("57A").Total = .Item("57A").Cap1
                End If

                ' The whole amount is booked as exempt and nothing as taxable.
                .Item("57A").Exento = .Item("57A").Total
                .Item("57A").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_57A_FONACOT2 : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Union fee for concept 58. The reset to 0 at the start makes every path end with a value set
    ''' during this run.
    ''' </summary>
    Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO
                mPERIODO_ = mPERIODO
                ' Resetting here means every path that sets nothing ends with 0, not a stale
                ' value.
                .Item("58").Total = 0

                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If

                ElseIf Mid(mPERIODO_.Categoria, 1, 1) = "S" Then


                    ' Uncaptured fees apply only in periods whose category starts with "S", and
                    ' only to workers whose trimmed CategoriaFactor is "S". Every other
                    ' combination keeps the 0 set above.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        ' Any nonzero total among 46A to 46D removes the fee. Totals that add up
                        ' to exactly zero, for example 50 and -50, count as none.
                        If .Item("46A").Total + .Item("46B").Total + .Item("46C").Total + .Item("46D").Total = 0 Then
                            If mTRABAJADOR.CuotaSindPuesto <> 0 Then
                                ' Adds the salary concepts 01, 02, 20 and 02A through 02K. All of
                                ' them must already hold this period's totals.
                                Dim mSUELDOS As Double = .Item("01").Total + .Item("02").Total + .Item("20").Total
                                mSUELDOS = mSUELDOS + .Item("02A").Total + .Item("02B").Total + .Item("02C").Total
                                mSUELDOS = mSUELDOS + .Item("02D").Total + .Item("02E").Total + .Item("02F").Total
                                mSUELDOS = mSUELDOS + .Item("02G").Total + .Item("02H").Total + .Item("02I").Total
                                mSUELDOS = mSUELDOS + .Item("02J").Total + .Item("02K").Total

                                ' CuotaSindPuesto multiplies the salary sum as a fraction. For
                                ' example, 3000 × 0.015 = 45.
                                .Item("58").Total = mSUELDOS * mTRABAJADOR.CuotaSindPuesto
                            Else
                                ' When the worker has no CuotaSindPuesto of their own, the flat
                                ' amount from the global parameters is charged instead of a
                                ' percentage.
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                        End If
                    End If

                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Registration fee for 58A. When it is not captured, it depends on the worker's category and
    ''' the yearly PERC accumulation.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If

                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" And mANUALES.Item("PERC").AcumuladoAnual = 0 Then
                    ' The fee is charged only while the annual PERC accumulation is still zero. If
                    ' no branch applies, Total keeps its incoming value, because nothing here
                    ' resets it.
                    .Item("58A").Total = gPARAMS02.InscripcionSindical

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The extraordinary fee for 58B is simply Cap1 when captured, and a captured Cap1 of zero
    ''' gives zero.
    ''' </summary>
    Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("58B").Total = 0
                ' Reset first, so an uncaptured entry always ends at 0.
                If .Item("58B").Capturado Then
                    .Item("58B").Total = .Item("58B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Percentage fee for 58C. It is either the captured Cap1 or 2 percent of the daily salary
    ''' times this period's days. Workers outside category "S" end at the 0 set first.
    ''' </summary>
    Public Function d_58C_CUOTA_POR_PORCENTAJE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                   ByVal mPERIODO As CLS_PERIODO, _
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mPERIODO_ As CLS_PERIODO
                Dim TOTAL_DVIG As Double
                Dim TOTAL_DVAC As Double
                Dim TOTAL_SEPD As Double
                Dim TOTAL_DPEND As Double

                Dim DVIG_ACUMULADO As Double
                Dim DVAC_ACUMULADO As Double
                Dim SEPD_ACUMULADO As Double

                mPERIODO_ = mPERIODO
                .Item("58C").Total = 0

                If .Item("58C").Capturado Then
                    .Item("58C").Total = .Item("58C").Cap1
                ElseIf mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Only this period's totals for DVIG, DVAC, SEPD and DPEND enter the formula.
                    ' The concepts must be calculated before this function runs.
                    TOTAL_DVIG = .Item("DVIG").Total
                    TOTAL_DVAC = .Item("DVAC").Total
                    TOTAL_SEPD = .Item("SEPD").Total
                    TOTAL_DPEND = .Item("DPEND").Total
                    DVIG_ACUMULADO = mANUALES.Item("DVIG").AcumuladoMensual
                    DVAC_ACUMULADO = mANUALES.Item("DVAC").AcumuladoMensual
                    SEPD_ACUMULADO = mANUALES.Item("SEPD").AcumuladoMensual
                    ' For example, a daily salary of 400 × (13 + 2 + 0 + 0) days × 0.02 = 120.
                    .Item("58C").Total = (mTRABAJADOR.SueldoDiario * (TOTAL_DVIG + TOTAL_DVAC + TOTAL_SEPD + TOTAL_DPEND)) * 0.02
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("d_58C_CUOTA_POR_PORCENTAJE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Canteen charge for 59. It counts the days eaten, stores that count in Cap2, and charges the
    ''' meal price per day when the global switch is on and the worker has not opted out.
    ''' </summary>
    Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mPERIODO_ As CLS_PERIODO
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mcLAVE_BANCO As String
            Dim nCLAVE_BANCO() As DataRow
            Dim mTOTAL_DIAS As Integer
            Dim mTOTAL_PERIODO As Integer
            With mCONCEPTOS

                mPERIODO_ = mPERIODO
                mTRABAJADOR_ = mTRABAJADOR

                Dim mFACTOR As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' The period length is 15 when the category starts with "Q" and 7 otherwise. It is
                ' the cap on counted days.
                mTOTAL_PERIODO = IIf(Mid(mPERIODO_.Categoria, 1, 1) = "Q", 15, 7)

                .Item("59").Total = 0
                ' Captured Cap1 replaces the day-based charge, and a zero Cap1 means no charge.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else
                    ' mTOTAL_DIAS is an Integer, so fractional day totals are rounded on
                    ' assignment, and halves go to the nearest even number.
                    mTOTAL_DIAS = .Item("DVIG").Total + .Item("DIASC").Total + .Item("DIASZ").Total
                    ' The cap applies before DPEND is added, so pending days can push the total
                    ' past the period length. Negative results become 0.
                    mTOTAL_DIAS = IIf(mTOTAL_DIAS > mTOTAL_PERIODO, mTOTAL_PERIODO, mTOTAL_DIAS)

                    mTOTAL_DIAS = mTOTAL_DIAS + mCONCEPTOS.Item("DPEND").Total
                    mTOTAL_DIAS = IIf(mTOTAL_DIAS < 0, 0, mTOTAL_DIAS)

                    ' Cap2 is overwritten with the day count, which replaces any value held there.
                    mCONCEPTOS.Item("59").Cap2 = mTOTAL_DIAS
                    mcLAVE_BANCO = ""
                    ' Looks up the worker's extra-data row by trimmed key. Only the first matching
                    ' row's uso_comedor value is read.
                    nCLAVE_BANCO = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR_.Clave.Trim & "'")
                    ' Without a row, or with a null uso_comedor, the flag is empty. An empty flag
                    ' counts as "not N", so the charge applies.
                    If nCLAVE_BANCO.Length > 0 Then mcLAVE_BANCO = IIf(Not IsDBNull(nCLAVE_BANCO(0).Item("uso_comedor")), nCLAVE_BANCO(0).Item("uso_comedor"), "")
                    ' Both conditions must hold. If DescuentoComedor is off, Total stays at the 0
                    ' set above even though Cap2 was still updated.
                    If gPARAMS02.DescuentoComedor = True And Mid(mcLAVE_BANCO.Trim.ToUpper, 1, 1) <> "N" Then
                        ' For example, Alimentos 30 × 12 days = 360.
                        .Item("59").Total = gPARAMS02.Alimentos * mTOTAL_DIAS
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uniform charge for 60. A capture wins. Otherwise it is charged only when the hire date falls
    ''' between the period's first and last dates, both included. In any other period, Total is not
    ''' touched.
    ''' </summary>
    Public Function d_60_UNIFORME_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc
                Dim mPERIODO_ As CLS_PERIODO
                mTRABAJADOR_ = mTRABAJADOR
                mPERIODO_ = mPERIODO

                If .Item("60").Capturado Then
                    .Item("60").Total = .Item("60").Cap1
                ElseIf mTRABAJADOR_.FechaIngreso >= mPERIODO_.FechaInicial And _
                    mTRABAJADOR_.FechaIngreso <= mPERIODO_.FechaFinal Then
                    ' This is charged only in the period that contains the hire date. It is three
                    ' daily salaries, capped at 350: a daily salary of 100 gives 300, and 150
                    ' gives 350.
                    .Item("60").Total = IIf((mTRABAJADOR_.SueldoDiario * 3) < 350, (mTRABAJADOR_.SueldoDiario * 3), 350)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_UNIFORME_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Life insurance for 60A is copied from Cap1 only when captured. Otherwise the incoming Total
    ''' is kept.
    ''' </summary>
    Public Function d_60A_SEGVIDAMONT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                           ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("60A").Capturado = True Then
                    .Item("60A").Total = .Item("60A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_60A_SEGVIDAMONT_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Salary advance for 61. Cap1 counts days of daily salary and Cap2 is a fixed amount added on
    ''' top.
    ''' </summary>
    Public Function d_61_ANTICIPO_SUELDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mCONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            mTRABAJADOR_ = mTRABAJADOR
            mCONCEPTOS_ = mCONCEPTOS
            ' This is always recalculated from Cap1 days and the Cap2 amount, whether captured or
            ' not. For example, 2 × 300 + 100 = 700.
            mCONCEPTOS_.Item("61").Total = (mTRABAJADOR_.SueldoDiario * mCONCEPTOS_.Item("61").Cap1) + mCONCEPTOS_.Item("61").Cap2


        Catch ex As Exception
            MessageBox.Show("d_61_ANTICIPO_SUELDO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Other deductions for 65 use the first nonzero of Cap1, Cap2 and Cap3, with no Capturado
    ''' check.
    ''' </summary>
    Public Function d_65_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' If all three captured values are zero, Total is left unchanged.
                If .Item("65").Cap1 <> 0 Then
                    .Item("65").Total = .Item("65").Cap1
                ElseIf .Item("65").Cap2 <> 0 Then
                    .Item("65").Total = .Item("65").Cap2
                ElseIf .Item("65").Cap3 <> 0 Then
                    .Item("65").Total = .Item("65").Cap3
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_65_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Dry-cleaning charge for 65A. Cap1 is copied only when captured, and the incoming Total is
    ''' kept otherwise.
    ''' </summary>
    Public Function d_65A_Descuento_Tintoreria_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                 ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("65A").Capturado Then
                    .Item("65A").Total = .Item("65A").Cap1
                End If


            End With

        Catch ex As Exception
            MessageBox.Show("d_65A_Descuento_Tintoreria_ :  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retroactive deduction for 65B, recomputed on every call with no Capturado check, so an entry
    ''' whose captures are all zero ends at 0.
    ''' </summary>
    Public Function d_65B_Retroactivo_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 counts days of daily salary and Cap2 is an amount added on top. For
                ' example, 3 × 200 + 50 = 650.
                .Item("65B").Total = (.Item("65B").Cap1 * mTRABAJADOR.SueldoDiario) + .Item("65B").Cap2
            End With
        Catch ex As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Call charges for 65C. Cap1 is copied only when captured, and Total is not touched otherwise.
    ''' </summary>
    Public Function d_65C_DescuentoLlamadas_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("65C").Capturado Then
                    .Item("65C").Total = .Item("65C").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_65C_DescuentoLlamadas_ : " & ex.Message)
        End Try
    End Function

    Public Function d_65F_ReposicionTarjeta_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                              ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Cap1 is always copied, so an uncaptured entry yields its Cap1 value, normally 0.
                .Item("65F").Total = .Item("65F").Cap1
            End With
        Catch ex As Exception
            MessageBox.Show("d_65F_ReposicionTarjeta_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing insurance for 66. The premium is collected across a two-month period up to the
    ''' PolizaSeguroInfonavit amount, measured against what has already been charged in that period.
    ''' </summary>
    Public Function d_66_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                          ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mTRABAJADOR_ As CLS_TRABAJADORc
            Dim mcONCEPTOS_ As CLS_COLLECTION_CONCEPTOS
            Dim mPERIODO_ As CLS_PERIODO
            Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS

            mTRABAJADOR_ = mTRABAJADOR
            mcONCEPTOS_ = mCONCEPTOS
            mPERIODO_ = mPERIODO
            mANUALES_ = mANUALES

            ' Insurance is charged only when concept 56 already holds a nonzero total, so
            ' d_56_CreditoInfonavit must run before this method in each period.
            If mcONCEPTOS_.Item("56").Total <> 0 Then


                ' Inside the captured branch the first nonzero of Cap1, Cap2 and Cap3 wins.
                If mcONCEPTOS_.Item("66").Capturado Then
                    If mcONCEPTOS_.Item("66").Cap1 <> 0 Then
                        mcONCEPTOS_.Item("66").Total = mcONCEPTOS_.Item("66").Cap1

                    ElseIf mcONCEPTOS_.Item("66").Cap2 <> 0 Then
                        mcONCEPTOS_.Item("66").Total = mcONCEPTOS_.Item("66").Cap2

                    ElseIf mcONCEPTOS_.Item("66").Cap3 <> 0 Then
                        mcONCEPTOS_.Item("66").Total = mcONCEPTOS_.Item("66").Cap3

                    Else
                        ' All three captured values are zero here, so this assigns zero.
                        mcONCEPTOS_.Item("66").Total = mcONCEPTOS_.Item("66").Cap1
                    End If

                ElseIf mANUALES_.Item("66").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                    ' At the end of the two-month period, only the part still owed is charged.
                    ' With a premium of 15 and 5 already charged, this gives 10.
                    If mPERIODO_.IsBimestreFin Then

                        mcONCEPTOS_.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES_.Item("66").AcumuladoBimestral

                    ElseIf mPERIODO_.IsBimestreInicio Then
                        ' At the start of the two-month period, the full premium is charged
                        ' without subtracting the accumulation.
                        mcONCEPTOS_.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit

                    Else
                        ' In the middle periods the charge is again the remainder. With a premium
                        ' of 15 and nothing charged yet, the full 15 is taken here.
                        mcONCEPTOS_.Item("66").Total = gPARAMS02.PolizaSeguroInfonavit - mANUALES_.Item("66").AcumuladoBimestral
                    End If
                Else
                    ' Once the bimonthly accumulation reaches or passes the premium, nothing more
                    ' is charged.
                    mcONCEPTOS_.Item("66").Total = 0
                End If
            Else
                ' A zero in 56 gives a zero here. That includes a 56 left at zero because its
                ' calculation failed or the worker has no credit.
                mcONCEPTOS_.Item("66").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_66_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function

    Public Function d_67A_DEUDORES_DIVERSOS(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Cap1 is always copied, with no check of Capturado.
                .Item("67A").Total = .Item("67A").Cap1

            End With

        Catch ex As Exception
            MessageBox.Show("d_67A_DEUDORES_DIVERSOS : " & ex.Message)
        End Try
    End Function

End Class
