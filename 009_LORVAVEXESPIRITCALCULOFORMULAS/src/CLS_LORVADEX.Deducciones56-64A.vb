' Computes the payroll deductions for concepts 56 through 64A for one worker in one period. Each
' result goes into the Total of the matching entry in the period's concept collection, and for
' balance-driven loans into its Saldo as well. In each function a value captured by hand in Cap1,
' Cap2 or Cap3 takes precedence; otherwise the amount comes from worker data, the gPARAMS02
' parameters, the shared tables gdtFALTAS, gdtINCAPACIDADES and gdtDESCUENTOsINFONAVIT, loan
' balances, or other concepts' totals. Several functions read totals that must already be filled:
' 56B needs 56, 59 needs 40, and the day counters DVIG, DPEND, DVAC and DPXP must be set before 56
' and 58. Each function catches its own errors and shows them in a message box, so a failing
' concept keeps whatever Total it had reached.
Imports LORVAVEX.ESPIRIT.CALCULO.FUNCTIONS
Imports LORVAVEX.ESPIRIT.CALCULO.CLASES
Imports System.Data.Odbc
Imports System.Math
Imports System.Windows.Forms
Imports MinetraLogic


Partial Public Class CLS_LORVADEX
    Implements I_FORMULARIO


#Region "Deducciones INFONAVIT & SEGURO VIVIENDA "
#Region "%"
    ''' <summary>
    ''' Works out the INFONAVIT credit discount for the period from the worker's credit type and
    ''' writes it to concept 56. The function's own return value is never set; callers must read
    ''' CONCEPTOS.Item("56").Total instead.
    ''' </summary>
    Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim cm, cmt As Double

            cm = PERIODO.Dias
            cmt = System.DateTime.DaysInMonth(PERIODO.FechaInicial.Year, PERIODO.FechaInicial.Month)
            Dim dh_Capturados As Double
            dh_Capturados = 0
            Dim dh_Capturados_MT As Double

            ' The days come from concept DVIG, rounded with Math.Round's default banker's rounding
            ' (6.5 becomes 6, 7.5 becomes 8). That rounded value is what the formulas below call
            ' Ausencias, not a count of absences.
            dh_Capturados_MT = Math.Round(CONCEPTOS.Item("DVIG").Total, 0)
            dh_Capturados = CONCEPTOS.Item("DVIG").Total
            Dim Ausencias As Integer = dh_Capturados_MT

            Dim acumulado_dias As Double = 0
            Dim rIntegrado As DataRow()

            Dim nDiasFaltas As Integer = 0
            Dim nDiasIncap As Integer = 0

            '----Obtenemos los días faltados
            Dim xSQl As String

            ' This is an inclusive count of days from the credit start to the period end. For a
            ' credit starting on the 10th in a period ending on the 15th, DateDiff gives 5 and the
            ' +1 makes it 6.
            If (TRABAJADOR.FechaIniciaCredito >= PERIODO.FechaInicial And TRABAJADOR.FechaIniciaCredito <= PERIODO.FechaFinal) Then
                acumulado_dias = DateDiff(DateInterval.Day, TRABAJADOR.FechaIniciaCredito, PERIODO.FechaFinal) + 1
            End If


            ' A captured 56 uses Cap1 as is, even when Cap1 is zero. When it is not captured and
            ' Tipo_mov_infonavit is 1, the deduction is forced to 0 by the final Else.
            If CONCEPTOS.Item("56").Capturado = True Then
                CONCEPTOS.Item("56").Total = CONCEPTOS.Item("56").Cap1
            ElseIf mTRABAJADOR.Tipo_mov_infonavit <> 1 Then

                '===================Obtenemos las TOTAL FALTAS=================
                xSQl = "(cve146='" & TRABAJADOR.Clave & "') and (fha194>='" & Format(PERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                ' The counts are taken only by row count, so two records for the same date count
                ' twice.
                nDiasFaltas = gdtFALTAS.Select(xSQl).Length

                '===================Obtenemos las TOTAL INCAPACIDADES=================
                xSQl = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(PERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(PERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                nDiasIncap = gdtINCAPACIDADES.Select(xSQl).Length


                Dim xInconsistencia As Boolean = False
                xInconsistencia = (TRABAJADOR.UltimoMovimiento = "A" Or TRABAJADOR.UltimoMovimiento = "R") And (TRABAJADOR.FechaUltimoMov >= PERIODO.FechaInicial And TRABAJADOR.FechaUltimoMov <= PERIODO.FechaFinal)
                ' For types 1 and 4 the credit value is a percentage applied to integrated salary
                ' times the paid days. Credits granted on or before the fixed date literal first
                ' translate it through the discount table.
                If TRABAJADOR.TipoCredito = 1 Or TRABAJADOR.TipoCredito = 4 Then
                    If TRABAJADOR.FechaOtorgamiento <= #1/30/1998# Then
                        Dim SALARIO_DIARIO As Double
                        ' AplicaUma set to "SI" selects the daily UMA; any other value selects the
                        ' minimum wage. IIf evaluates both parameters either way.
                        SALARIO_DIARIO = IIf(CONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        ' This expresses the integrated salary as a multiple of the chosen daily
                        ' base. For example, 300 over 100 gives 3, which then locates the row in
                        ' the range table.
                        Dim Salario As Double = TRABAJADOR.SueldoIntegrado / SALARIO_DIARIO
                        Dim XCredito As Double = 0.0

                        ' The range table lookup uses an exclusive lower bound and an inclusive
                        ' upper bound, so a salary of exactly 3 falls in the row whose upper bound
                        ' is 3. If no row matches, XCredito stays 0 and the deduction becomes 0.
                        rIntegrado = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & Salario & " AND Rango_superior >= " & Salario)
                        If rIntegrado.Length > 0 Then
                            ' Credit values of 20, 25 and 30 are replaced by the rate in the
                            ' column of that name. Any other value is used directly as the
                            ' percentage, but only when a range row was found.
                            If TRABAJADOR.ValorCredito = 20.0 Then
                                XCredito = rIntegrado(0).Item("20%")
                            ElseIf TRABAJADOR.ValorCredito = 25.0 Then
                                XCredito = rIntegrado(0).Item("25%")
                            ElseIf TRABAJADOR.ValorCredito = 30.0 Then
                                XCredito = rIntegrado(0).Item("30%")
                            Else
                                XCredito = TRABAJADOR.ValorCredito
                            End If
                        End If
                        ' The paid days are DVIG plus DPEND, DVAC and DPXP. With XCredito 20,
                        ' integrated salary 300, DVIG 7 and the others 0, the result is
                        ' 20*(300*7)/100 = 420.
                        CONCEPTOS.Item("56").Total = XCredito * (TRABAJADOR.SueldoIntegrado * (Ausencias + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPXP").Total)) / 100
                    Else
                        CONCEPTOS.Item("56").Total = TRABAJADOR.ValorCredito * (TRABAJADOR.SueldoIntegrado * (Ausencias + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPXP").Total)) / 100
                    End If
                ElseIf TRABAJADOR.TipoCredito = 2 Then
                    ' Type 2 treats ValorCredito as a bimonthly figure that is doubled and spread
                    ' over the bimester's days. Granted before the period starts, it applies to
                    ' all paid days; if neither branch holds, 56 keeps its previous Total.
                    If TRABAJADOR.FechaOtorgamiento < PERIODO.FechaInicial Then
                        Dim XSalario_min, Subsidio_bimestre As Double
                        XSalario_min = mTRABAJADOR.ValorCredito * 2
                        Subsidio_bimestre = XSalario_min / PERIODO.Dias_Bim
                        ' With ValorCredito 1000 and Dias_Bim 60, the daily amount is 2000/60,
                        ' about 33.33. Times 15 paid days, that gives 500.
                        CONCEPTOS.Item("56").Total = Subsidio_bimestre * (Ausencias + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPXP").Total)
                    ElseIf TRABAJADOR.FechaIniciaCredito >= PERIODO.FechaInicial And TRABAJADOR.FechaIniciaCredito <= PERIODO.FechaFinal Then
                        ' For a credit starting inside the period, days run from the credit start
                        ' to the period end. Absences and incapacities are counted again, but only
                        ' from the credit start date, replacing the earlier period-wide counts.
                        acumulado_dias = DateDiff(DateInterval.Day, TRABAJADOR.FechaIniciaCredito, PERIODO.FechaFinal) + 1
                        nDiasFaltas = 0
                        nDiasIncap = 0
                        xSQl = "(cve146='" & TRABAJADOR.Clave & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        nDiasFaltas = gdtFALTAS.Select(xSQl).Length

                        xSQl = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(PERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        nDiasIncap = gdtINCAPACIDADES.Select(xSQl).Length

                        ' Each absence row and each incapacity row removes one day. For example, 6
                        ' days less 1 absence and 0 incapacities leaves 5 days billed at the daily
                        ' rate.
                        acumulado_dias -= 0 + nDiasIncap + nDiasFaltas
                        Dim XSalario_min, Subsidio_bimestre As Double
                        XSalario_min = mTRABAJADOR.ValorCredito * 2
                        Subsidio_bimestre = XSalario_min / PERIODO.Dias_Bim
                        CONCEPTOS.Item("56").Total = Subsidio_bimestre * acumulado_dias
                    End If
                ElseIf TRABAJADOR.TipoCredito = 3 Then

                    ' Type 3 scales the doubled bimonthly value by FactorSubcidio when that
                    ' parameter is positive.
                    If gPARAMS02.FactorSubcidio > 0 Then
                        Dim Factor As Double = gPARAMS02.FactorSubcidio
                        Dim XSalario_min, Subsidio_bimestre As Double

                        XSalario_min = mTRABAJADOR.ValorCredito * 2
                        Subsidio_bimestre = Factor * XSalario_min / PERIODO.Dias_Bim

                        CONCEPTOS.Item("56").Total = Subsidio_bimestre * (Ausencias + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPXP").Total)

                    Else
                        ' With no positive FactorSubcidio, the daily UMA or minimum wage becomes
                        ' the multiplier. For example, ValorCredito 10, base 100 and Dias_Bim 60
                        ' give 10*2*100/60, about 33.33 per paid day.
                        Dim SALARIO_DIARIO As Double
                        SALARIO_DIARIO = IIf(CONCEPTOS.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        Dim Factor As Double = SALARIO_DIARIO
                        Dim XSalario_min, Subsidio_bimestre As Double
                        XSalario_min = mTRABAJADOR.ValorCredito * 2
                        Subsidio_bimestre = Factor * XSalario_min / PERIODO.Dias_Bim

                        CONCEPTOS.Item("56").Total = Subsidio_bimestre * (Ausencias + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total + CONCEPTOS.Item("DPXP").Total)
                    End If
                Else
                    ' Every other credit type is charged only when the credit starts within the
                    ' period, using the same day-count and daily-rate method as type 2's second
                    ' path. Otherwise 56 is left untouched.
                    If TRABAJADOR.FechaIniciaCredito >= PERIODO.FechaInicial And TRABAJADOR.FechaIniciaCredito <= PERIODO.FechaFinal Then
                        acumulado_dias = DateDiff(DateInterval.Day, TRABAJADOR.FechaIniciaCredito, PERIODO.FechaFinal) + 1
                        nDiasFaltas = 0
                        nDiasIncap = 0
                        xSQl = "(cve146='" & TRABAJADOR.Clave & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(PERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                        nDiasFaltas = gdtFALTAS.Select(xSQl).Length

                        xSQl = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(PERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                        nDiasIncap = gdtINCAPACIDADES.Select(xSQl).Length

                        acumulado_dias -= 0 + nDiasIncap + nDiasFaltas
                        Dim X_SalarioMinimo, RBimestre As Double
                        X_SalarioMinimo = mTRABAJADOR.ValorCredito * 2
                        RBimestre = X_SalarioMinimo / PERIODO.Dias_Bim
                        CONCEPTOS.Item("56").Total = RBimestre * acumulado_dias
                    End If
                End If

            Else
                CONCEPTOS.Item("56").Total = 0

            End If
        Catch ex As Exception

            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
        End Try
    End Function
#End Region
#Region "veces smg"
    ''' <summary>
    ''' Sets 56A from the first nonzero of Cap1, Cap2 and Cap3. When all three are zero, the Total
    ''' is not reset and keeps whatever it held before.
    ''' </summary>
    Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("56A").Cap1 <> 0 Then
                CONCEPTOS.Item("56A").Total = CONCEPTOS.Item("56A").Cap1
            ElseIf CONCEPTOS.Item("56A").Cap2 <> 0 Then
                CONCEPTOS.Item("56A").Total = CONCEPTOS.Item("56A").Cap2
            ElseIf CONCEPTOS.Item("56A").Cap3 <> 0 Then
                CONCEPTOS.Item("56A").Total = CONCEPTOS.Item("56A").Cap3
            End If

        Catch ex As Exception

            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "VIVIENDA"
    ''' <summary>
    ''' The housing insurance in 56B is charged only when concept 56 already has a nonzero Total, so
    ''' d_56_CREDITO_INFONAVIT_ must run first for the same worker.
    ''' </summary>
    Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            If CONCEPTOS.Item("56").Total <> 0 Then
                ' A captured 56B takes the first nonzero capture. If all three are zero, the Else
                ' assigns Cap1, which is itself zero.
                If CONCEPTOS.Item("56B").Capturado = True Then
                    If CONCEPTOS.Item("56B").Cap1 <> 0 Then
                        CONCEPTOS.Item("56B").Total = CONCEPTOS.Item("56B").Cap1
                    ElseIf CONCEPTOS.Item("56B").Cap2 <> 0 Then
                        CONCEPTOS.Item("56B").Total = CONCEPTOS.Item("56B").Cap2
                    ElseIf CONCEPTOS.Item("56B").Cap3 <> 0 Then
                        CONCEPTOS.Item("56B").Total = CONCEPTOS.Item("56B").Cap3
                    Else
                        CONCEPTOS.Item("56B").Total = CONCEPTOS.Item("56B").Cap1
                    End If
                Else

                    ' At bimester end, the charge is whatever the yearly PolizaSeguroInfonavit
                    ' premium still lacks after the bimonthly accumulation in ANUALES. For
                    ' example, a premium of 15 with 11.25 accumulated gives 3.75.
                    If PERIODO.IsBimestreFin Then
                        CONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("56B").AcumuladoBimestral
                    Else
                        ' While the accumulation plus 3.25 still fits within the premium, a
                        ' quarter of the premium is charged; with a premium of 15 and nothing
                        ' accumulated, that is 3.75. Past that point, the full premium is charged
                        ' at bimester start and the remainder at other times.
                        If (ANUALES.Item("56B").AcumuladoBimestral + 3.25) <= gPARAMS02.PolizaSeguroInfonavit Then
                            CONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit / 4
                        Else
                            If PERIODO.IsBimestreInicio Then
                                CONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                            Else
                                CONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - ANUALES.Item("56B").AcumuladoBimestral
                            End If
                        End If
                    End If

                End If
            Else
                CONCEPTOS.Item("56B").Total = 0
            End If
        Catch ex As Exception

            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

#Region "Fonacot"
    ''' <summary>
    ''' Loan balances drive the 57 discount unless a value was captured. A captured 57 takes the
    ''' first nonzero capture and exits; if all captures are zero, the Total is left as it was.
    ''' </summary>
    Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim dSaldo As Double

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("57").Capturado Then
                If CONCEPTOS.Item("57").Cap1 <> 0 Then
                    CONCEPTOS.Item("57").Total = CONCEPTOS.Item("57").Cap1
                ElseIf CONCEPTOS.Item("57").Cap2 <> 0 Then
                    CONCEPTOS.Item("57").Total = CONCEPTOS.Item("57").Cap2
                ElseIf CONCEPTOS.Item("57").Cap3 <> 0 Then
                    CONCEPTOS.Item("57").Total = CONCEPTOS.Item("57").Cap3
                End If
                Exit Function
            End If

            ' The Total is reset here so the loop below can add each matching balance's instalment
            ' from zero. With no balance collection, the deduction stays 0.
            CONCEPTOS.Item("57").Total = 0

            If mSALDOS Is Nothing Then Exit Function

            For Each s As CLS_SALDOS In mSALDOS
                If s.ClaveConcepto = "57" Then
                    ' Each matching balance either pays its instalment or clears its remainder.
                    ' Saldo 500 with Descuento 200 adds 200 and leaves 300; Saldo 150 with
                    ' Descuento 200 adds 150 and leaves 0.
                    dSaldo = s.Saldo - s.Descuento
                    CONCEPTOS.Item("57").Total += IIf(dSaldo > 0, s.Descuento, s.Saldo)
                    ' Saldo is overwritten on each matching balance, so with several balances for
                    ' 57 it holds only the last one's remainder while Total holds the sum.
                    CONCEPTOS.Item("57").Saldo = IIf(dSaldo > 0, dSaldo, 0)
                End If
            Next
        Catch ex As Exception

            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Sindicato"
    ''' <summary>
    ''' The union dues in 58 use Cap1 when captured, and 0 if Cap1 is zero. Uncaptured workers whose
    ''' type starts with S pay daily salary times CuotaSindicalMonto times DVIG, DPEND and DVAC
    ''' days; other types keep their previous Total.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("58").Capturado = True Then
                If CONCEPTOS.Item("58").Cap1 <> 0 Then
                    CONCEPTOS.Item("58").Total = CONCEPTOS.Item("58").Cap1
                Else
                    CONCEPTOS.Item("58").Total = 0
                End If
                Exit Function
            End If

            If Mid(TRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                ' For example, a daily salary of 200, CuotaSindicalMonto 0.02 and 7 days give
                ' 200*0.02*7 = 28.
                CONCEPTOS.Item("58").Total = TRABAJADOR.SueldoDiario * gPARAMS02.CuotaSindicalMonto * (CONCEPTOS.Item("DVIG").Total + CONCEPTOS.Item("DPEND").Total + CONCEPTOS.Item("DVAC").Total)
            End If
        Catch ex As Exception

            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The one-time union registration fee in 58A applies to SA or SB workers whose last movement
    ''' is A. That movement must fall within the period, or DPEND must be positive.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("58A").Capturado = True Then
                If CONCEPTOS.Item("58A").Cap1 <> 0 Then
                    CONCEPTOS.Item("58A").Total = CONCEPTOS.Item("58A").Cap1
                Else
                    CONCEPTOS.Item("58A").Total = 0
                End If
                Exit Function
            End If

            ' UltimoMovimiento is checked for Nothing with AndAlso before ToUpper, so a missing
            ' movement simply fails the test. When the test fails, the 58A Total is left
            ' unchanged.
            If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A") And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And ((mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Or (CONCEPTOS.Item("DPEND").Total) > 0) Then
                CONCEPTOS.Item("58A").Total = gPARAMS02.InscripcionSindical
            End If


        Catch ex As Exception

            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The meal deduction in 59 copies concept 40's Total, so 40 must be computed first. A captured
    ''' 59 uses Cap1, or 0 if Cap1 is zero.
    ''' </summary>
    Function d_59_ALIMENTACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim PERIODO As CLS_PERIODO = mPERIODO
            Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("59").Capturado = True Then
                If CONCEPTOS.Item("59").Cap1 <> 0 Then
                    CONCEPTOS.Item("59").Total = CONCEPTOS.Item("59").Cap1
                Else
                    CONCEPTOS.Item("59").Total = 0
                End If
            Else
                CONCEPTOS.Item("59").Total = CONCEPTOS.Item("40").Total
                ' The extra 0.5 is added only when 40 is nonzero; for example, 120 becomes 120.5,
                ' while 0 stays 0.
                If CONCEPTOS.Item("40").Total <> 0 Then
                    CONCEPTOS.Item("59").Total = CONCEPTOS.Item("59").Total + 0.5
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("d_59_ALIMENTACION_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "Otras Deducciones"
    ''' <summary>
    ''' The death-benefit fee in 60 is set only when captured, from the first nonzero capture or 0.
    ''' Uncaptured, it keeps whatever Total it already had.
    ''' </summary>
    Public Overridable Function d_60_CUOTA_POR_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("60").Capturado = True Then
                If CONCEPTOS.Item("60").Cap1 <> 0 Then
                    CONCEPTOS.Item("60").Total = CONCEPTOS.Item("60").Cap1
                ElseIf CONCEPTOS.Item("60").Cap2 <> 0 Then
                    CONCEPTOS.Item("60").Total = CONCEPTOS.Item("60").Cap2
                ElseIf CONCEPTOS.Item("60").Cap3 <> 0 Then
                    CONCEPTOS.Item("60").Total = CONCEPTOS.Item("60").Cap3
                Else
                    CONCEPTOS.Item("60").Total = 0
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("d_60_CUOTA_POR_DEFUNCION_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Sets 60A from the first nonzero capture, with no Capturado check. When all three captures
    ''' are zero, the previous Total is kept.
    ''' </summary>
    Function d_60A_MULTA_SINDICATO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("60A").Cap1 <> 0 Then
                CONCEPTOS.Item("60A").Total = CONCEPTOS.Item("60A").Cap1
            ElseIf CONCEPTOS.Item("60A").Cap2 <> 0 Then
                CONCEPTOS.Item("60A").Total = CONCEPTOS.Item("60A").Cap2
            ElseIf CONCEPTOS.Item("60A").Cap3 <> 0 Then
                CONCEPTOS.Item("60A").Total = CONCEPTOS.Item("60A").Cap3
            End If
        Catch ex As Exception

            MessageBox.Show("d_60A_MULTA_SINDICATO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows the same first-nonzero rule for 60B: with all captures at zero, the Total is not
    ''' touched.
    ''' </summary>
    Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("60B").Cap1 <> 0 Then
                CONCEPTOS.Item("60B").Total = CONCEPTOS.Item("60B").Cap1
            ElseIf CONCEPTOS.Item("60B").Cap2 <> 0 Then
                CONCEPTOS.Item("60B").Total = CONCEPTOS.Item("60B").Cap2
            ElseIf CONCEPTOS.Item("60B").Cap3 <> 0 Then
                CONCEPTOS.Item("60B").Total = CONCEPTOS.Item("60B").Cap3
            End If
        Catch ex As Exception

            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "3 Deducciones no monetarias"
#Region "Pago con cheque"
    ''' <summary>
    ''' Both d_61 functions write concept 61 with the same first-nonzero rule over Cap1, Cap2 and
    ''' Cap3. With all captures at zero, the Total keeps its previous value.
    ''' </summary>
    Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'D_61 () Pago Con cheque
        'Este concepto viene preestablecido en el Alta de los Trabajadores, en ese campo 
        'se pone la cuenta bancaria para el pago con cheque.
        'si se desea cambir el concepto solo para un período se puede poner el otro Banco y no
        'Cuenta.
        '-------------------------------------------------------------

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("61").Cap1 <> 0 Then
                CONCEPTOS.Item("61").Total = CONCEPTOS.Item("61").Cap1
            ElseIf CONCEPTOS.Item("61").Cap2 <> 0 Then
                CONCEPTOS.Item("61").Total = CONCEPTOS.Item("61").Cap2
            ElseIf CONCEPTOS.Item("61").Cap3 <> 0 Then
                CONCEPTOS.Item("61").Total = CONCEPTOS.Item("61").Cap3
            End If
        Catch ex As Exception

            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & ex.Message)
        End Try
    End Function
    Function d_61_PAGO_CON_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'D_61 () Pago Con cheque
        'Este concepto viene preestablecido en el Alta de los Trabajadores, en ese campo 
        'se pone la cuenta bancaria para el pago con cheque.
        'si se desea cambir el concepto solo para un período se puede poner el otro Banco y no
        'Cuenta.
        '-------------------------------------------------------------

        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If CONCEPTOS.Item("61").Cap1 <> 0 Then
                CONCEPTOS.Item("61").Total = CONCEPTOS.Item("61").Cap1
            ElseIf CONCEPTOS.Item("61").Cap2 <> 0 Then
                CONCEPTOS.Item("61").Total = CONCEPTOS.Item("61").Cap2
            ElseIf CONCEPTOS.Item("61").Cap3 <> 0 Then
                CONCEPTOS.Item("61").Total = CONCEPTOS.Item("61").Cap3
            End If

        Catch ex As Exception

            MessageBox.Show("d_61_PAGO_CON_CHEQUE_() : " & ex.Message)
        End Try
    End Function
#End Region
#Region "FONDOS"
    ''' <summary>
    ''' Uses Cap1 for the savings-fund loan in 62 regardless of the Capturado flag, and 0 otherwise.
    ''' The balance collection passed in is not read.
    ''' </summary>
    Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If (CONCEPTOS.Item("62").Cap1 <> 0) Then
                CONCEPTOS.Item("62").Total = CONCEPTOS.Item("62").Cap1
            Else
                CONCEPTOS.Item("62").Total = 0
            End If
        Catch ex As Exception

            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Handles the savings-box loan in 63 like 57: balances are read only when the concept is not
    ''' captured. A captured 63 uses Cap1, or 0 if Cap1 is zero.
    ''' </summary>
    Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim s As CLS_SALDOS
        Dim dSaldo As Double
        Try
            If mCONCEPTOS.Item("63").Capturado = True Then
                If (mCONCEPTOS.Item("63").Cap1 <> 0) Then
                    mCONCEPTOS.Item("63").Total = mCONCEPTOS.Item("63").Cap1
                Else
                    mCONCEPTOS.Item("63").Total = 0
                End If
            Else
                mCONCEPTOS.Item("63").Total = 0
                If mSALDOS Is Nothing Then Exit Function
                For Each s In mSALDOS
                    If s.ClaveConcepto = "63" Then
                        ' As in 57, the instalment is capped by the remaining balance. With
                        ' several balances for 63, Saldo ends with only the last one's remainder.
                        dSaldo = s.Saldo - s.Descuento
                        mCONCEPTOS.Item("63").Total += IIf(dSaldo > 0, s.Descuento, s.Saldo)
                        mCONCEPTOS.Item("63").Saldo = IIf(dSaldo > 0, dSaldo, 0)
                    End If
                Next
            End If
        Catch ex As Exception

            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings box 64 is set only when captured, from Cap1 or 0; uncaptured, it keeps its prior
    ''' Total. The balance and annual collections are not read.
    ''' </summary>
    Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("64").Capturado = True Then
                If (mCONCEPTOS.Item("64").Cap1 <> 0) Then
                    mCONCEPTOS.Item("64").Total = mCONCEPTOS.Item("64").Cap1
                Else
                    mCONCEPTOS.Item("64").Total = 0
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The December savings box 64A uses the same rule: Cap1 or 0 when captured, and untouched
    ''' otherwise.
    ''' </summary>
    Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If CONCEPTOS.Item("64A").Capturado Then
                If CONCEPTOS.Item("64A").Cap1 <> 0 Then
                    CONCEPTOS.Item("64A").Total = CONCEPTOS.Item("64A").Cap1
                Else
                    CONCEPTOS.Item("64A").Total = 0
                End If
            End If
        Catch ex As Exception

            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

End Class
