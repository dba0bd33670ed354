' Computes payroll concepts for one worker and period. These are the perceptions 45, 45A, 46, 50,
' 56B and 890Z and the deductions 590Z, 51B and 51. Each method reads day counts and captured
' values from the current concept collection, plus month accumulations from the annual collection,
' and writes totals, exempt and taxable parts back into the same current collection. PGR1 and PSGR
' act as shared running taxable sums: 45, 50 and 56B add into them and d_51_ISPT_ reads them, so
' those methods must run before the tax step. Every method catches its own exceptions and shows a
' message box without rethrowing, so values written before the error stay in place.
Imports LORVAVEX.ESPIRIT
Imports Procnasa
Imports System.Windows.Forms

Partial Public Class CLS_DRATEREL
    Implements I_FORMULARIO

#Region "Montos Exentos"
    ''' <summary>
    ''' Inside the nested With blocks, .Item resolves to mCONCEPTOS, the innermost one, while month
    ''' accumulations are read through mANUALES explicitly. mSALDOS and mTIEMPoEXTRA are not read
    ''' here.
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mANUALES
                        With mCONCEPTOS
                            Dim mTOTAL_DIAS As Double
                            Dim mTOTAL_DIAS_A As Double
                            Dim mTOTAL_DIAS_G As Double

                            ' Current-period days are the sum of the DVIG, DVAC, SEPD and DPEND
                            ' totals.
                            mTOTAL_DIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                            '-Restando por los dias AUSENTISMO
                            mTOTAL_DIAS -= .Item("DAUS").Total - .Item("DIASO").Total

                            'VALIDA LA FECHA DE INGRESO DEL TRABAJADOR
                            If (mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial) And (mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal) Then
                                ' A worker hired inside the period gets days counted from the hire
                                ' date through the period end, inclusive. This replaces the sum
                                ' above, absences included. For example, hired on the 10th with a
                                ' period ending on the 15th gives 6.
                                mTOTAL_DIAS = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            End If

                            'RESULTADO DE ANTES
                            mTOTAL_DIAS_A = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual

                            '-Restando por los dias AUSENTISMO +
                            mTOTAL_DIAS_A -= mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual

                            'TOTAL CON RESULTADO ANTERIOR
                            mTOTAL_DIAS_G = mTOTAL_DIAS + mTOTAL_DIAS_A

                            Dim mDIAS As Integer
                            Dim mUMA_VSM As Double
                            Dim mFACTOR_VALE As Double
                            Dim mCONCEPTO As Double
                            Dim mGRAVADO As Double
                            Dim mEXENTO As Double
                            Dim mINGRESO_EXENTO As Double

                            ' mDIAS is the number of days in the calendar month of the period
                            ' start, for example 31 for a January period. It is used below as the
                            ' divisor for fixed monthly amounts.
                            mDIAS = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                            ' The income cap uses UMA_Diario when concept 45 has AplicaUma "SI",
                            ' otherwise SalarioMinimoDf. The exempt ceiling selects between the
                            ' same two values through the Exento_UMA flag instead.
                            mUMA_VSM = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            mFACTOR_VALE = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' The cap on a calculated amount is the daily value times 15 plus the
                            ' current DPEND total. For example, a daily value of 100 with DPEND 1
                            ' gives 1600. It is applied only in the non-captured branch.
                            mINGRESO_EXENTO = mUMA_VSM * (15 + mCONCEPTOS.Item("DPEND").Total)
                            ' The monthly exempt ceiling is the factor times 30. For example, a
                            ' factor of 100 gives 3000.
                            mEXENTO = mFACTOR_VALE * 30

                            ' Subtracting what EX49 has already accumulated this month spreads the
                            ' ceiling across periods. For example, 3000 minus 1200 already exempt
                            ' leaves 1800. A result at or below zero becomes 0.
                            mEXENTO -= mANUALES.Item("EX49").AcumuladoMensual

                            mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)

                            mCONCEPTO = 0

                            ' A captured value takes Cap1 as is and is not limited by the income
                            ' cap. A zero Cap1 leaves mCONCEPTO at 0, so nothing is written at the
                            ' end.
                            If .Item("45").Capturado = True Then
                                'TIENE CONCEPTO CAPTURADO
                                If .Item("45").Cap1 <> 0 Then
                                    mCONCEPTO = .Item("45").Cap1
                                Else
                                    mCONCEPTO = 0
                                End If

                                'Valor del Concepto menor al exento [s]
                                '________________________________________
                                If mCONCEPTO > mEXENTO Then
                                    ' mGRAVADO holds the smaller of the amount and the remaining
                                    ' ceiling. It is stored below as the exempt part.
                                    mGRAVADO = mEXENTO
                                Else
                                    mGRAVADO = mCONCEPTO
                                End If

                            Else

                                'FACTOR DE CADA COMPANIA
                                '*****************************

                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    'Resto de las compañias

                                    If mTRABAJADOR.ClaveCompania.Trim <> "009" And _
                                    mTRABAJADOR.ClaveCompania.Trim <> "012" And mTRABAJADOR.ClaveCompania.Trim <> "002" And _
                                    mTRABAJADOR.ClaveCompania.Trim <> "003" And mTRABAJADOR.ClaveCompania.Trim <> "006" Then

                                        ' When CategoriaFactor is "S", companies other than the
                                        ' five listed use daily salary times days times
                                        ' ValesDespensaSp. Each later block matches a distinct
                                        ' company key, TipoFactor or month-end flag, so any
                                        ' unmatched combination for those five leaves 0.
                                        mFACTOR_VALE = gPARAMS02.ValesDespensaSp
                                        mCONCEPTO = (mTRABAJADOR.SueldoDiario * mTOTAL_DIAS * mFACTOR_VALE)
                                    End If

                                    ' For 009 with SPB, the fixed 135 is prorated over the
                                    ' calendar month. For example, 15 days in a 30-day month gives
                                    ' 67.5. SNB does the same with 350, giving 175.
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" And _
                                    mTRABAJADOR.TipoFactor.Trim = "SPB" Then
                                        'Total por Sueldos de Obra
                                        mCONCEPTO = ((135 / mDIAS) * mTOTAL_DIAS)
                                    End If

                                    If mTRABAJADOR.ClaveCompania.Trim = "009" And _
                                    mTRABAJADOR.TipoFactor.Trim = "SNB" Then
                                        'Total por Sueldos de Obra
                                        mCONCEPTO = ((350 / mDIAS) * mTOTAL_DIAS)
                                    End If

                                    ' For 012, ValesDespensaSc is divided by the period's days and
                                    ' multiplied by current days plus DIASO. For example, 1000
                                    ' with a 15-day period and 14+1 days gives 1000.
                                    If mTRABAJADOR.ClaveCompania.Trim = "012" Then
                                        '-SUC ZACA-
                                        mCONCEPTO = (gPARAMS02.ValesDespensaSc / mPERIODO.Dias) * (mTOTAL_DIAS + mCONCEPTOS.Item("DIASO").Total)
                                    End If

                                    'COMPANIA 006
                                    If mTRABAJADOR.ClaveCompania.Trim = "006" And mPERIODO.IsMesFin = True Then
                                        ' On month end, this pays the fixed monthly amount minus
                                        ' what 45 has already paid, spread over current plus
                                        ' accumulated days. The DIASO days are paid at the same
                                        ' daily rate.
                                        mCONCEPTO = ((250 - mANUALES.Item("45").AcumuladoMensual) / mDIAS * (mTOTAL_DIAS_G + mCONCEPTOS.Item("DIASO").Total + mANUALES.Item("DIASO").AcumuladoMensual))
                                    End If

                                    'COMPANIA 002
                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin = True And mTRABAJADOR.TipoFactor.Trim = "SPA" And mTOTAL_DIAS_G >= 21 Then
                                        ' For 002, a fixed amount is paid only at month end and
                                        ' only when mTOTAL_DIAS_G is high enough. mTOTAL_DIAS_G is
                                        ' current days plus the same day sum taken from the month
                                        ' accumulations. SPA needs 21 or more and SNA needs more
                                        ' than 21; fewer days leave 0.
                                        mCONCEPTO = 440
                                    End If

                                    If mTRABAJADOR.ClaveCompania.Trim = "002" And mPERIODO.IsMesFin = True And mTRABAJADOR.TipoFactor.Trim = "SNA" And mTOTAL_DIAS_G > 21 Then
                                        mCONCEPTO = 470
                                    End If

                                    If mTRABAJADOR.ClaveCompania.Trim = "003" And mPERIODO.IsMesFin = True Then
                                        ' For 003 at month end, 530 is prorated over the month.
                                        ' For example, 20 days in a 30-day month gives 353.33.
                                        mCONCEPTO = (530 / mDIAS) * mTOTAL_DIAS_G
                                    End If
                                Else

                                    ' Outside category "S", every company except 009 uses
                                    ' ValesDespensaCp and includes DIASO days. For example, salary
                                    ' 400 with 14+1 days and factor 0.1 gives 600.
                                    If mTRABAJADOR.ClaveCompania.Trim <> "009" Then
                                        mFACTOR_VALE = gPARAMS02.ValesDespensaCp
                                        mCONCEPTO = (mTRABAJADOR.SueldoDiario * (mTOTAL_DIAS + mCONCEPTOS.Item("DIASO").Total) * mFACTOR_VALE)
                                    End If

                                    ' For 009, the amount is 8% of daily salary per day, with
                                    ' DIASO not counted. For example, 500 × 0.08 × 15 gives 600.
                                    If mTRABAJADOR.ClaveCompania.Trim = "009" Then
                                        'Total por Sueldos de Obra
                                        mCONCEPTO = mTRABAJADOR.SueldoDiario * 0.08 * mTOTAL_DIAS
                                    End If
                                End If

                                If mCONCEPTO > mINGRESO_EXENTO Then
                                    'el total del calculo SILO EXENTO
                                    mCONCEPTO = mINGRESO_EXENTO
                                End If

                                'Valor del calculo menor al exento [S]
                                '________________________________________
                                If mCONCEPTO > mEXENTO Then
                                    ' This is the same split as the captured branch. For example,
                                    ' an amount of 2000 against a ceiling of 1800 gives Exento
                                    ' 1800, and PSGR gains 200.
                                    mGRAVADO = mEXENTO
                                Else
                                    mGRAVADO = mCONCEPTO
                                End If

                            End If


                            ' Only a positive amount is written. Zero leaves 45, 49 and EX49 with
                            ' their prior values and PSGR unchanged.
                            If mCONCEPTO > 0 Then
                                .Item("45").Total = mCONCEPTO
                                .Item("45").Exento = mGRAVADO

                                ' 49 and EX49 both receive the exempt part. EX49 is the concept
                                ' whose month accumulation reduces the exempt ceiling above.
                                .Item("49").Total = mGRAVADO
                                .Item("EX49").Total = mGRAVADO

                                'PERCEPCIONES GRAVADAS
                                .Item("PSGR").Total += ((.Item("45").Total) - (.Item("45").Exento))
                            End If

                        End With
                    End With
                End With
            End With
        Catch oError As Exception
            ' The error message includes the worker's Clave, and the payroll run continues with
            ' whatever was already written.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & oError.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 45A as a captured monthly amount prorated by worked days for specific company and
    ''' branch keys. For company 006 in category C without a capture, it is 10% of salary per day,
    ''' capped. The whole result is taxable.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mANUALES
                    With mCONCEPTOS
                        ' The total is reset first, so unmatched company, branch or category
                        ' combinations end at zero rather than keeping an earlier value.
                        .Item("45A").Total = 0
                        Dim mTOTAL_DIAS As Double
                        Dim mTOTAL_DIAS_A As Double
                        Dim mDIAS As Double
                        Dim mSALDO As Double


                        mTRABAJADOR.LoadKardexBasico()

                        mDIAS = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                        mTOTAL_DIAS = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total

                        '-Restando por los dias AUSENTISMO
                        mTOTAL_DIAS -= .Item("DAUS").Total
                        ' Unlike concept 45, DIASO is added directly and the hire date is not
                        ' checked.
                        mTOTAL_DIAS += .Item("DIASO").Total

                        'RESULTADO DE ANTES
                        mTOTAL_DIAS_A = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual

                        '-Restando por los dias AUSENTISMO +
                        mTOTAL_DIAS_A -= mANUALES.Item("DAUS").AcumuladoMensual
                        mTOTAL_DIAS_A += mANUALES.Item("DIASO").AcumuladoMensual

                        ' mSALDO is the daily value times days, with the daily value chosen by
                        ' 45A's AplicaUma.
                        mSALDO = (IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mTOTAL_DIAS

                        If .Item("45A").Capturado = True Then

                            ' Companies 001 and 004, company 005 with branches 005 or 012, and
                            ' companies 002 and 003 all share one rule. Category C divides Cap1 by
                            ' 30, while others divide by the real month length. For example, Cap1
                            ' 600 over 15 days gives 300 for C, or 290.32 in a 31-day month
                            ' otherwise.
                            If mTRABAJADOR.ClaveCompania.Trim = "001" Or mTRABAJADOR.ClaveCompania.Trim = "004" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("45A").Total = ((.Item("45A").Cap1 / 30) * mTOTAL_DIAS)
                                Else
                                    .Item("45A").Total = ((.Item("45A").Cap1 / mDIAS) * mTOTAL_DIAS)
                                End If
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("45A").Total = ((.Item("45A").Cap1 / 30) * mTOTAL_DIAS)
                                Else
                                    .Item("45A").Total = ((.Item("45A").Cap1 / mDIAS) * mTOTAL_DIAS)
                                End If
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("45A").Total = ((.Item("45A").Cap1 / 30) * mTOTAL_DIAS)
                                Else
                                    .Item("45A").Total = ((.Item("45A").Cap1 / mDIAS) * mTOTAL_DIAS)
                                End If
                            End If

                            If mTRABAJADOR.ClaveCompania.Trim = "002" Or mTRABAJADOR.ClaveCompania.Trim = "003" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    .Item("45A").Total = ((.Item("45A").Cap1 / 30) * mTOTAL_DIAS)
                                Else
                                    .Item("45A").Total = ((.Item("45A").Cap1 / mDIAS) * mTOTAL_DIAS)
                                End If
                            End If

                            ' For 006, a captured amount is used only in category S and is
                            ' prorated by month days. Other categories stay at 0.
                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                                    .Item("45A").Total = ((.Item("45A").Cap1) / mDIAS) * mTOTAL_DIAS
                                End If
                            End If

                        Else
                            ' Without a capture, only 006 in category C gets a value. For example,
                            ' salary 500 over 10 days gives 500, which is kept because it is below
                            ' a cap of 1000 at a daily value of 100.
                            If mTRABAJADOR.ClaveCompania.Trim = "006" Then
                                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                                    mSALDO = (IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mTOTAL_DIAS
                                    .Item("45A").Total = (mTRABAJADOR.SueldoDiario * 0.1) * mTOTAL_DIAS

                                    If .Item("45A").Total > mSALDO Then
                                        .Item("45A").Total = mSALDO
                                    End If
                                End If
                            End If
                        End If

                        ' 45A is fully taxable, so Gravado equals Total. It is not added to PSGR
                        ' or PGR1 here.
                        .Item("45A").Exento = 0
                        .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

                    End With
                End With
            End With
        Catch oError As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & oError.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Sets concept 46 from the first nonzero capture, then marks it all taxable or all exempt
    ''' according to gPARAMS02.Subsidio_Incap.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    ' A Subsidio_Incap of zero leaves 46 untouched.
                    If gPARAMS02.Subsidio_Incap <> 0 Then 'SUBSIDIO INCAPACIDAD
                        ' Cap1 is days paid at 40% of daily salary; for example, salary 300 for 5
                        ' days gives 600. Cap2 is days at full salary and Cap3 is a fixed amount.
                        ' If all three are zero, the prior Total is kept.
                        If .Item("46").Cap1 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                        ElseIf .Item("46").Cap2 <> 0 Then
                            .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                        ElseIf .Item("46").Cap3 <> 0 Then
                            .Item("46").Total = .Item("46").Cap3
                        End If

                        ' Mode 1 makes the total taxable and mode 2 makes it exempt. Any other
                        ' nonzero mode computes Total but leaves the split as it was. 46 is not
                        ' added to PGR1.
                        If gPARAMS02.Subsidio_Incap = 1 Then .Item("46").Exento = 0 : .Item("46").Gravado = .Item("46").Total
                        If gPARAMS02.Subsidio_Incap = 2 Then .Item("46").Exento = .Item("46").Total : .Item("46").Gravado = 0
                    End If
                End With
            End With
        Catch oError As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & oError.Message())
        End Try
    End Function

    '****************************************************************************************************************************************************
    '****************************************************************************************************************************************************
    '50-Ajuste de sueldos netos
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Total takes the first nonzero of Cap1, Cap2 or Cap3. If none is set, the prior Total
        ' stays.
        Try
            With mCONCEPTOS
                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' PGR1 gains Total even without a capture, so each call in a run adds again. The
                ' tax step reads PGR1 and must come after this.
                .Item("PGR1").Total += .Item("50").Total

                ' Concept 50 is fully taxable.
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With

        Catch oError As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & oError.Message)
        End Try
    End Function
    '****************************************************************************************************************************************************
    '****************************************************************************************************************************************************
    '56B-Rembolso Infonavit
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Concept 56B uses the same pattern as 50: the first nonzero capture becomes Total.
        Try
            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' As with 50, Total is added to PGR1 on every call, including a prior value when
                ' nothing is captured.
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With
        Catch oError As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & oError.Message)
        End Try
    End Function
    '****************************************************************************************************************************************************
    '****************************************************************************************************************************************************
    '890Z-AJUSTE 
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' A captured 890Z takes Cap1; otherwise Total is untouched. No exempt or taxable split is
        ' set, and PGR1 is not changed.
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch oError As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & oError.Message)
        End Try
    End Function
    '****************************************************************************************************************************************************
    '****************************************************************************************************************************************************
    '590Z-AJUSTE POR REDONDEO-EXCEDENTE ISPT PTU PENDIENTE DE APLICAR
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Deduction 590Z works the same way: Cap1 when captured, otherwise nothing is written.
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch oError As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & oError.Message)
        End Try
    End Function

    '****************************************************************************************************************************************************
    '****************************************************************************************************************************************************
    '51B-Reglamento 8/6 PTU
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Computes deduction 51B as the extra tax caused by amounts in 08A, 31 and 31A marked
        ' Reglamento 86. It uses an average-rate method against a baseline monthly salary; a
        ' captured value replaces the calculation.
        Dim mDIAS As Integer
        Dim mSALARIO_MENSUAL As Double
        Dim mSALARIO_PTU As Double
        Dim mTASA_PROMEDIO As Double
        Dim mISPT_PTU As Double
        Dim mISPT_PTU_NOVII As Double
        Dim mISPT_PTU_VII As Double
        Dim mISPT_PTU_TOTAL As Double

        Dim ISPT_SIN_PTU As New CLS_IMPUESTOS
        Dim ISPT_PTU As New CLS_IMPUESTOS
        Dim ISPT_S_PTU As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS

                mDIAS = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                ' The monthly salary is always daily salary times 30, whatever the month length.
                ' The baseline tax is computed once on this value.
                mSALARIO_MENSUAL = (mTRABAJADOR.SueldoDiario * 30)

                mISPT_PTU_NOVII = 0
                mISPT_PTU_VII = 0

                ISPT_SIN_PTU.CalculoReglamento113SinSubsEmp_(mSALARIO_MENSUAL)

                'Calculando el ISPT 
                '**************************************************************************************
                If .Item("51B").Capturado = True Then
                    ' A captured 51B takes Cap1 and skips all three calculations.
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        mISPT_PTU = .Item("08A").Total
                        ' The amount's monthly share is amount / 365 × 30.4; for example, 3650
                        ' gives 304. The tax on salary plus that share, minus the baseline tax, is
                        ' the extra tax.
                        mTASA_PROMEDIO = (mISPT_PTU / 365) * 30.4
                        mSALARIO_PTU = (mSALARIO_MENSUAL) + (mTASA_PROMEDIO)

                        ISPT_PTU.CalculoReglamento113SinSubsEmp_(mSALARIO_PTU)
                        mISPT_PTU_TOTAL = (ISPT_PTU.ISPT - ISPT_SIN_PTU.ISPT)

                        If mTASA_PROMEDIO <> 0 Then
                            ' Dividing the extra tax by the share gives a rate, which is then
                            ' applied to the full amount. For example, an extra tax of 30.4 on a
                            ' share of 304 gives a rate of 0.1, and 3650 × 0.1 = 365.
                            mTASA_PROMEDIO = mISPT_PTU_TOTAL / mTASA_PROMEDIO
                            mISPT_PTU_NOVII = (mISPT_PTU * mTASA_PROMEDIO)
                        Else
                            mISPT_PTU_NOVII = 0
                        End If

                    Else
                        mISPT_PTU_NOVII = 0
                    End If


                    If .Item("31").Reglamento = 86 Then
                        ' For 31, only the non-exempt part, Total minus EX31, is used.
                        mISPT_PTU = (.Item("31").Total - .Item("EX31").Total)

                        mTASA_PROMEDIO = (mISPT_PTU / 365) * 30.4
                        mSALARIO_PTU = (mSALARIO_MENSUAL) + (mTASA_PROMEDIO)

                        ' The same ISPT_PTU object is reused; its ISPT is read right after each
                        ' calculation call.
                        ISPT_PTU.CalculoReglamento113SinSubsEmp_(mSALARIO_PTU)
                        mISPT_PTU_TOTAL = (ISPT_PTU.ISPT - ISPT_SIN_PTU.ISPT)

                        If mTASA_PROMEDIO <> 0 Then
                            mTASA_PROMEDIO = mISPT_PTU_TOTAL / mTASA_PROMEDIO
                            mISPT_PTU_VII += (mISPT_PTU * mTASA_PROMEDIO)
                        Else
                            mISPT_PTU_VII += 0
                        End If
                    Else
                        mISPT_PTU_VII += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        ' 31A uses its full Total.
                        mISPT_PTU = .Item("31A").Total

                        mTASA_PROMEDIO = (mISPT_PTU / 365) * 30.4
                        mSALARIO_PTU = (mSALARIO_MENSUAL) + (mTASA_PROMEDIO)

                        ISPT_PTU.CalculoReglamento113SinSubsEmp_(mSALARIO_PTU)
                        mISPT_PTU_TOTAL = (ISPT_PTU.ISPT - ISPT_SIN_PTU.ISPT)

                        If mTASA_PROMEDIO <> 0 Then
                            mTASA_PROMEDIO = mISPT_PTU_TOTAL / mTASA_PROMEDIO
                            mISPT_PTU_VII += (mISPT_PTU * mTASA_PROMEDIO)
                        Else
                            mISPT_PTU_VII += 0
                        End If
                    Else
                        mISPT_PTU_VII += 0
                    End If

                    ' The 08A result is kept separately from the 31 and 31A sum. The combined
                    ' total is floored at zero.
                    .Item("51B").Total = mISPT_PTU_VII + mISPT_PTU_NOVII
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0

                End If

            End With
        Catch oError As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & oError.Message)
        End Try

    End Function
    '****************************************************************************************************************************************************
    '****************************************************************************************************************************************************
    '51-ISPT SEGUN TABLA
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Delegates the whole tax calculation to MOD_FUNCIONES; the method is Overridable, so a
        ' derived class can replace it.
        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch oError As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & oError.Message)
        End Try
    End Function


    ''' <summary>
    ''' Computes the tax IMP1 from table 113 and the credit CRED from table 115 on projected or
    ''' month-to-date taxable income, then nets them into 51 (positive) or 51A (negative). A
    ''' month-end true-up can pay a refund into 800, and captured values override each stage.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mANUALES
                        With mCONCEPTOS

                            ' DiasProyecta is the base used to project a partial period to a month
                            ' and to prorate back.
                            Dim mDIAS_DEL_MES As Double = gPARAMS02.DiasProyecta

                            Dim mTOTAL_DIAS As Double
                            Dim mTOTAL_ANTERIOR As Double
                            Dim mGRAVABLE As Double
                            Dim mLIMITE_INFERIOR As Double
                            Dim mCUOTA_FIJA As Double
                            Dim mTASA As Double
                            Dim mIMPUESTO As Double
                            Dim mCREDITO As Double
                            Dim mTOTAL As Double

                            'Calculando el ISPT 
                            '************************************
                            mTOTAL_DIAS = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                            ' Days include DIASC, unlike the voucher concepts, and DAUS is
                            ' subtracted. DIASO is not counted.
                            mTOTAL_DIAS -= .Item("DAUS").Total

                            mTOTAL_ANTERIOR = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual
                            mTOTAL_ANTERIOR -= mANUALES.Item("DAUS").AcumuladoMensual

                            ' With no taxable perceptions, IMP1, SUBS and CRED are all zeroed.
                            If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then

                                If mPERIODO.IsMesFin = True Then
                                    ' At month end, the month's accumulated plus current PGR1 and
                                    ' PSGR are taxed directly. Zero or negative days give 0.
                                    mGRAVABLE = IIf(mTOTAL_DIAS > 0, mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0) 'DIRECTO
                                Else
                                    ' Other periods project to a month. For example, 7500 over 15
                                    ' days × 30.4 gives 15200.
                                    mGRAVABLE = IIf(mTOTAL_DIAS > 0, (mANUALES.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALES.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / mTOTAL_DIAS * mDIAS_DEL_MES, 0)
                                End If

                                ' A captured PGR1 replaces both the Total and the taxable base,
                                ' skipping the projection.
                                If .Item("PGR1").Cap1 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap1
                                    mGRAVABLE = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap2 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap2
                                    mGRAVABLE = .Item("PGR1").Total
                                ElseIf .Item("PGR1").Cap3 <> 0 Then
                                    .Item("PGR1").Total = .Item("PGR1").Cap3
                                    mGRAVABLE = .Item("PGR1").Total
                                End If


                                '-Obtener la Tabla
                                Dim mTablaImpProy As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mGRAVABLE)
                                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mGRAVABLE)
                                Dim mTablaCreAjus As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mGRAVABLE)

                                mLIMITE_INFERIOR = mTablaImpProy.LimiteInferior    'PROYECTADO 
                                mCUOTA_FIJA = mTablaImpProy.CuotaFija
                                mTASA = mTablaImpProy.Excedente / 100
                                ' Excedente is a percent. For example, 15200 with a limit of
                                ' 10000, 20% and a fee of 500 gives 1540.
                                mIMPUESTO = ((mGRAVABLE - mLIMITE_INFERIOR) * mTASA) + mCUOTA_FIJA

                                '-Final de Mes*
                                '-------------------*
                                If mPERIODO.IsMesFin = True Then
                                    ' At month end, tax already accumulated this month is
                                    ' subtracted. Otherwise the monthly tax is prorated; for
                                    ' example, 1540 / 30.4 × 15 ≈ 759.87.
                                    mIMPUESTO -= mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    mIMPUESTO = (mIMPUESTO / mDIAS_DEL_MES) * mTOTAL_DIAS
                                End If


                                .Item("IMP1").Total = mIMPUESTO
                                ' A captured IMP1 overrides the computed tax.
                                If .Item("IMP1").Capturado = True Then
                                    .Item("IMP1").Total = .Item("IMP1").Cap1
                                End If

                                .Item("SUBS").Total = 0

                                mCREDITO = mTablaCreAjus.CuotaFija

                                '-Final de Mes               *
                                '-------------------*
                                If mPERIODO.IsMesFin = True Then
                                    'DETERMINANDO EL DIA FINAL CON QUE SE ORDENA EL CALCULO SEGUN TRABAJADOR CON INGRESO PARCIAL EN EL MES
                                    'Y PARA OBTENER EL CREDITO AL SALARIO REAL
                                    mCREDITO -= mANUALES.Item("CRED").AcumuladoMensual

                                    ' At month end, the remaining credit is scaled by days over
                                    ' the period's days. Other periods scale by DiasProyecta, like
                                    ' the tax.
                                    mCREDITO = (mCREDITO / mPERIODO.Dias) * mTOTAL_DIAS
                                Else
                                    mCREDITO = (mCREDITO / mDIAS_DEL_MES) * mTOTAL_DIAS
                                End If


                                .Item("CRED").Total = mCREDITO
                                If .Item("CRED").Capturado = True Then
                                    .Item("CRED").Total = .Item("CRED").Cap1
                                End If


                            Else
                                .Item("IMP1").Total = 0
                                .Item("SUBS").Total = 0
                                .Item("CRED").Total = 0

                            End If

                            ' A positive net goes to 51 and a negative net goes to 51A as a
                            ' negative value. Exactly zero leaves both untouched.
                            mTOTAL = (.Item("IMP1").Total - .Item("CRED").Total)

                            If mTOTAL > 0 Then
                                .Item("51").Total = mTOTAL
                                .Item("51A").Total = 0
                            ElseIf mTOTAL < 0 Then
                                .Item("51").Total = 0
                                .Item("51A").Total = mTOTAL
                            End If

                            ' The month-end adjustment runs only when PERC is positive.
                            If mPERIODO.IsMesFin = True And .Item("PERC").Total > 0 Then

                                Dim mCUENTA_DIAS_MES As Integer
                                ' mCUENTA_DIAS_MES is the calendar-month length used to prorate
                                ' the credit in the refund case.
                                mCUENTA_DIAS_MES = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))

                                Dim mDIAS_TOTAL As Double = 0
                                mDIAS_TOTAL += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                                ' DINCAP is subtracted as an absolute value, so its sign in the
                                ' collection does not matter.
                                mDIAS_TOTAL -= .Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)
                                mDIAS_TOTAL += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                                mDIAS_TOTAL -= mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual)


                                ' In the refund case, 800 receives the positive of a negative
                                ' IMP1; for example, -120 gives 120. 51 is cleared, and 51A
                                ' becomes the negative credit prorated by month days, so a credit
                                ' of 300 over a full 31-day month gives -300.
                                If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                                    'DEVOLVACION DE ISR SOLO FINAL DE MES

                                    .Item("800").Total = .Item("IMP1").Total * -1
                                    .Item("51").Total = 0

                                    '*********************************************************************************************
                                    .Item("51A").Total = ((.Item("CRED").Total / mCUENTA_DIAS_MES) * mDIAS_TOTAL) * -1
                                    '*********************************************************************************************

                                    If .Item("PERC").Total <= 0 Then

                                        .Item("IMP1").Total = 0
                                        .Item("CRED").Total = 0
                                        .Item("800").Total = 0

                                    End If

                                ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then

                                    ' Without the refund flag, a negative IMP1 clears the tax, the
                                    ' credit, 51 and 51A.
                                    .Item("IMP1").Total = 0
                                    .Item("CRED").Total = 0
                                    .Item("51").Total = 0
                                    .Item("51A").Total = 0

                                End If

                            End If


                            ' Captured 51 and 51A override everything above. 51A is checked last,
                            ' so it wins if both are captured.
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
            End With
        Catch oError As Exception
            ' The error message includes the worker's Clave; no rethrow happens, so partial totals
            ' remain.
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & oError.Message)
        End Try
    End Function

End Class
