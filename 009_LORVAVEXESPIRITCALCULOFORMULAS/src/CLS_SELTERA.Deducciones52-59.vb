' Computes payroll deductions 52 through 59 for CLS_SELTERA. Each method reads and writes Total
' entries, and for 54 also Saldo, in the concept collection the caller passes in. Most methods
' first honour a manual capture (the Capturado flag and the Cap1–Cap3 values). Otherwise they
' calculate from day counters such as DVIG, DPEND, DVAC and DPXP, from other concepts' totals,
' from worker data, and from the globals gPARAMS02, dbPORCIMSS, gdtFALTAS, gdtINCAPACIDADES and
' gdtDESCUENTOsINFONAVIT. Results pass between methods only through the collection, so callers
' must fill the inputs first: 52 needs the day counters, 53 needs 45 and 45A, 54 needs 42, 55
' needs 52 and PERC, and 58 and 58B need 01. Every method catches exceptions, shows the message in
' a message box and returns Nothing, so a failure leaves whatever totals were already written.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_SELTERA
        Implements I_FORMULARIO
        ''' <summary>
        ''' Works out concept 52 from the worker's SueldoIntegrado, the day counters and the newest
        ''' rate row in dbPORCIMSS. The result is the sum of five parts: a fixed quota on the salary
        ''' above three VF units, two percentages of the full salary, and two capped percentages.
        ''' Concepts DVIG, DPEND, DVAC, DPXP and DAUS must already hold their totals.
        ''' </summary>
        Public Function d_52_Imss(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim CONCEPTO As CLS_CONCEPTO
                Dim VF As Double
                Dim ISR_FEEHCOS As Double
                Dim EHCOS, EHCOP As Integer
                Dim BASE As Double

                Dim mBASE_CYV As Double


                Dim FA As Double
                Dim FCC As Double
                Dim DFA As Double
                Dim CUOTA_IMSS1, CUOTA_IMSS2, CUOTA_IMSS3 As Double
                Dim IMSS_82 As Double, IMSS_83 As Double


                CONCEPTOS = mCONCEPTOS
                TRABAJADOR = mTRABAJADOR
                ' VF is the daily unit for the three-VF threshold and for both caps. It is
                ' UMA_Diario when concept 52 is flagged AplicaUma = "SI", otherwise
                ' SalarioMinimoDf.
                VF = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim BASE_ASE As Double = IIf(mCONCEPTOS("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim DiasMes As Int32 = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim DIAS_IMSS_MES As Int32 = CONCEPTOS("DVIG").Total + CONCEPTOS("DPXP").Total

                Dim CONCEPTO_52 As CLS_CONCEPTO
                CONCEPTO_52 = mCONCEPTOS("52")

                ' A captured value takes priority: the first non-zero of Cap1, Cap2 and Cap3
                ' becomes the total, and all zeros give 0. The method then exits, so on this path
                ' 52A keeps whatever it held.
                If CONCEPTO_52.Capturado Then
                    If CONCEPTO_52.Cap1 <> 0 Then
                        CONCEPTO_52.Total = CONCEPTO_52.Cap1
                    Else
                        If CONCEPTO_52.Cap2 <> 0 Then
                            CONCEPTO_52.Total = CONCEPTO_52.Cap2
                        Else
                            If CONCEPTO_52.Cap3 <> 0 Then
                                CONCEPTO_52.Total = CONCEPTO_52.Cap3
                            Else
                                CONCEPTO_52.Total = 0
                            End If
                        End If
                    End If
                    Exit Function
                End If
                ' Workers whose SueldoIntegrado is below 1.0452 minimum wages get no deduction.
                ' For example, with SalarioMinimoDf = 100 the threshold is 104.52, so a
                ' SueldoIntegrado of 104 sets the total to 0 and exits.
                If TRABAJADOR.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452 Then
                    mCONCEPTOS("52").Total = 0
                    Exit Function
                Else
                    BASE_ASE = ((mCONCEPTOS("DVAC").Total * mCONCEPTOS("21").Total) + mCONCEPTOS("30").Total) / 365
                    BASE_ASE += ((mCONCEPTOS("10").Total + mCONCEPTOS("19").Total + mCONCEPTOS("18").Total + mCONCEPTOS("17").Total + mCONCEPTOS("45").Total) / mTRABAJADOR.DiasTrabajados)
                    FA = mTRABAJADOR.SueldoIntegrado
                    ''''Esta Tabla es la que se actualizo '''' dbPORCIMSS
                    Dim dRow() As DataRow

                    ' Rates come from the newest row dated up to the period's final date.
                    dRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                    Dim ROW As DataRow
                    Dim DIAS_FALTAS As Integer = 0
                    Dim DIAS_INASISTENCIAS As Integer = 0
                    Dim _CUOTAFIJA As Double = 0
                    Dim _PERCENT_EXCEDENTE As Double = 0
                    Dim _PERCENT_PRESTACIONES As Double = 0
                    Dim _PERCENT_GUARDERIAS As Double = 0
                    Dim _PERCENT_INVALIDEZ_VEJEZ As Double = 0
                    Dim _CESANTIAS_MAYOR_25 As Integer = 0
                    Dim _CESANTIAS_MENOR_25 As Integer = 0
                    ' When no rate row is dated on or before the period's final date, every rate
                    ' and cap stays 0, so every part below is 0 and the total comes out 0. DBNull
                    ' columns also fall back to 0.
                    If dRow.Length > 0 Then
                        ROW = dRow(0)
                        _CUOTAFIJA = IIf(IsDBNull(ROW("cpt")) = False, ROW("cpt"), 0)
                        _PERCENT_EXCEDENTE = IIf(IsDBNull(ROW("pdt")) = False, ROW("pdt"), 0)
                        _PERCENT_PRESTACIONES = IIf(IsDBNull(ROW("crpt")) = False, ROW("crpt"), 0)
                        _PERCENT_GUARDERIAS = IIf(IsDBNull(ROW("ivt")) = False, ROW("ivt"), 0)
                        _PERCENT_INVALIDEZ_VEJEZ = IIf(IsDBNull(ROW("cvt")) = False, ROW("cvt"), 0)
                        _CESANTIAS_MAYOR_25 = IIf(IsDBNull(ROW("cvst")) = False, ROW("cvst"), 0)
                        _CESANTIAS_MENOR_25 = IIf(IsDBNull(ROW("ivst")) = False, ROW("ivst"), 0)
                    End If

                    ' Contribution days are vigent, pending, vacation and DPXP days. The fixed
                    ' quota and the two full-salary percentages also count absent days (DAUS). The
                    ' two capped parts use DIASCOTIZADOS only.
                    Dim DIASCOTIZADOS As Integer = mCONCEPTOS("DVIG").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPXP").Total
                    Dim DAUSENTES As Integer = mCONCEPTOS("DAUS").Total
                    Dim DINCAPACIDAD As Integer = mCONCEPTOS("DINCAP").Total

                    ''Cuota Fija  
                    BASE = (FA - VF * 3) * (_CUOTAFIJA / 100) * (DIASCOTIZADOS + DAUSENTES)
                    ' The fixed quota charges only the salary above three VF units, so a salary at
                    ' or below 3 VF would give a negative base, which is clamped to zero here.
                    ' Example: FA 500, VF 100, cpt 20 and 15 days give (500 − 300) × 0.20 × 15 =
                    ' 600.
                    If BASE < 0 Then BASE = 0
                    ''Exceso
                    IMSS_82 = FA * (_PERCENT_EXCEDENTE / 100) * (DIASCOTIZADOS + DAUSENTES)
                    'Prestaciones en Dinero sobre salario base de cotizacion
                    IMSS_83 = FA * (_PERCENT_PRESTACIONES / 100) * (DIASCOTIZADOS + DAUSENTES)
                    'Invalidez y vida sobre SBC
                    If TRABAJADOR.SueldoIntegrado >= _CESANTIAS_MENOR_25 * VF Then
                        ' The cap for this part is ivst VF units. A salary at or above the cap is
                        ' charged on the cap, and a lower salary is charged on itself. Example:
                        ' ivst 25 and VF 100 give a cap of 2,500, so a SueldoIntegrado of 3,000 is
                        ' charged as 2,500 × ivt% × days.
                        CUOTA_IMSS2 = VF * _CESANTIAS_MENOR_25 * (_PERCENT_GUARDERIAS / 100) * DIASCOTIZADOS
                    Else
                        ' The salary is below the cap, so the actual SueldoIntegrado is the base.
                        CUOTA_IMSS2 = TRABAJADOR.SueldoIntegrado * (_PERCENT_GUARDERIAS / 100) * DIASCOTIZADOS
                    End If

                    'Cesantia y Vejez sobre SBC
                    ''Siempre se aplica sobre el sueldo integrado sin importar si es menor a 3 VSMG
                    If TRABAJADOR.SueldoIntegrado >= _CESANTIAS_MAYOR_25 * VF Then
                        ' Same capping rule as the previous part, but with cvst as the number of
                        ' VF units and cvt as the percentage.
                        CUOTA_IMSS3 = VF * _CESANTIAS_MAYOR_25 * (_PERCENT_INVALIDEZ_VEJEZ / 100) * DIASCOTIZADOS
                    Else
                        CUOTA_IMSS3 = TRABAJADOR.SueldoIntegrado * (_PERCENT_INVALIDEZ_VEJEZ / 100) * DIASCOTIZADOS
                    End If

                    If BASE < 0 Then BASE = 0
                    ' The parts are summed in currency over the period, because every part was
                    ' already multiplied by its day count.
                    CONCEPTOS("52").Total = BASE + IMSS_82 + IMSS_83 + CUOTA_IMSS2 + CUOTA_IMSS3

                    ' 52A is reset only when 52 was calculated; the capture and low-salary exits
                    ' above leave it untouched.
                    CONCEPTOS("52A").Total = 0
                End If
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_52_IMSS_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 53. A capture with a non-zero Cap1 writes that amount to both 53 and 45, so
        ''' later readers of 45 see the captured figure. A capture whose Cap1 is zero changes
        ''' nothing.
        ''' </summary>
        Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO


                CONCEPTOS = mCONCEPTOS

                With CONCEPTOS
                    If .Item("53").Capturado Then
                        If .Item("53").Cap1 <> 0 Then
                            .Item("53").Total = .Item("53").Cap1
                            .Item("45").Total = .Item("53").Cap1
                        End If
                    Else
                        ' Without a capture, 53 is the sum of 45 and 45A, so both must be computed
                        ' before this runs.
                        .Item("53").Total = .Item("45").Total + .Item("45A").Total
                    End If
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 53B. A capture copies Cap1, even when it is zero. Otherwise the total
        ''' becomes 1 only in a month-closing period and is left untouched in other periods.
        ''' </summary>
        Public Function d_53B_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO


                CONCEPTOS = mCONCEPTOS

                With CONCEPTOS
                    If .Item("53B").Capturado Then
                        .Item("53B").Total = .Item("53B").Cap1
                    Else
                        If mPERIODO.IsMesFin Then
                            .Item("53B").Total = 1
                        End If
                    End If
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_53B_VALES_DESPENSA_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concepts 54 and 54A together with their running balances.
        ''' </summary>
        Public Function d_54_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTOS = mCONCEPTOS

                With CONCEPTOS
                    If .Item("54").Capturado Then
                        ' A capture with a non-zero Cap1 copies it to both 54 and 54A. Either way
                        ' the method exits on a capture, so the Saldo values are not recalculated.
                        If CONCEPTOS("54").Cap1 <> 0 Then
                            CONCEPTOS("54").Total = CONCEPTOS("54").Cap1
                            CONCEPTOS("54A").Total = CONCEPTOS("54").Cap1
                        End If
                        Exit Function
                    Else
                        ' Without a capture, both concepts mirror concept 42, which therefore has
                        ' to be computed first.
                        .Item("54").Total = .Item("42").Total
                        .Item("54A").Total = .Item("42").Total
                        If mANUALES("54") IsNot Nothing Then
                            ' The balance is the annual accumulation plus this period's total,
                            ' minus half of the 54B accumulation; each of 54 and 54A gets its own
                            ' share. Example: accumulated 1,000, period 100 and 54B accumulated
                            ' 400 give 1,000 + 100 − 200 = 900.
                            .Item("54").Saldo = mANUALES("54").AcumuladoAnual + .Item("54").Total - mANUALES("54B").AcumuladoAnual / 2
                            .Item("54A").Saldo = mANUALES("54A").AcumuladoAnual + .Item("54A").Total - mANUALES("54B").AcumuladoAnual / 2
                        Else
                            ' With no annual record for 54, the balance is just this period's
                            ' total.
                            .Item("54").Saldo = .Item("54").Total
                            .Item("54A").Saldo = .Item("54A").Total
                        End If
                    End If
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 55 from Cap1 when captured, otherwise from the shared
        ''' CLS_CONCEPTO.CalculaPensionAlimenticia routine.
        ''' </summary>
        Public Function d_55_PENSION_ALIMENTICIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO

                With mTRABAJADOR
                    CONCEPTOS = mCONCEPTOS
                    With mPERIODO
                        If CONCEPTOS("55").Capturado Then
                            CONCEPTOS("55").Total = CONCEPTOS("55").Cap1
                        Else
                            ' The worker's kardex is loaded before the calculation call, which
                            ' receives the worker's company and key.
                            mTRABAJADOR.LoadKardexBasico()
                            ' TipoNomina here comes from mPERIODO, the innermost With. The routine
                            ' receives the PERC, 51, 51A, 52 and NOGR totals plus six zero
                            ' arguments, so this method must run after all of those concepts.
                            CONCEPTOS("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, .TipoNomina, mPERIODO.Clave, CONCEPTOS("PERC").Total, CONCEPTOS("51").Total, CONCEPTOS("51A").Total, CONCEPTOS("52").Total, 0, 0, 0, 0, 0, 0, CONCEPTOS("NOGR").Total)
                        End If
                    End With
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 56 according to the worker's TipoCredito. Types 1 and 4 charge a percentage
        ''' of salary, type 2 a daily factor, type 3 a fixed quota in VF units, and any other type
        ''' charges only in the period where the credit starts. Workers whose Tipo_mov_infonavit is
        ''' 1 get 0.
        ''' </summary>
        Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
            Try

                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim PERIODO As CLS_PERIODO
                Dim VF As Double
                Dim DIAS As Double
                Dim DIAS_BIM As Double
                Dim CONCEPTO As CLS_CONCEPTO
                Dim JORNADA As Integer

                Dim SUMA_FECHA As Double
                Dim ISR_FEEHCOS As Double
                Dim _COLS As String

                Dim DIAS_MES As Double
                Dim DIAS_PAGAR As Double
                Dim DIAS_INCORPORACION As Double
                Dim IMSS_VALOR As Double

                DIAS_PAGAR = 15 'SE PAGAN 15 DIAS POR DEFECTO


                DIAS = mPERIODO.Dias
                ' DIAS ends as 15 whatever mPERIODO.Dias holds; only the fixed-quota branch
                ' without FactorSubcidio multiplies by it.
                DIAS = 15
                DIAS_MES = DateTime.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                DIAS_INCORPORACION = 0

                Dim INASISTENCIAS As Integer = 0
                Dim INCAPACIDADES As Integer = 0


                TRABAJADOR = mTRABAJADOR
                CONCEPTOS = mCONCEPTOS
                PERIODO = mPERIODO


                Dim DIASBASE_CALCULO_INCORPORACION As Double
                Dim DIAS_VIGENTES As Integer = Math.Round(CONCEPTOS("DVIG").Total, 0)
                Dim DIAS_BASE_ISR As Double = CONCEPTOS("DVIG").Total
                Dim DIAS_FALTAS_VAC As Integer = 0
                Dim ISR_EXENTO As Double = 0
                Dim ISR_GRAVADO As Double = 0

                Dim VALOR_PUNTO As Double
                Dim PORC_DESC_INFONAVIT As Double

                Dim _DIFERENCIA_DIAS As Integer = 0
                Dim _DAYS_INASISTENCIA As Integer = 0
                Dim _DAYS_INCAPACIDADES As Integer = 0
                Dim vDifDiasIncorp As Integer = 0

                Dim SBC As Double = 0
                Dim dRow_DescInfonavit() As DataRow
                Dim VSMG As Double = 0
                Dim NVSMG As Double = 0
                Dim DESC_INFONAVIT As Double = 0

                Dim CUOTIZAR_FA As Boolean = False

                If TRABAJADOR.FechaIniciaCredito >= PERIODO.FechaInicial And TRABAJADOR.FechaIniciaCredito <= PERIODO.FechaFinal Then
                    ' Incorporation days are counted inclusively from the credit start date to the
                    ' period end. A credit starting on the 10th of a period ending on the 15th
                    ' gives 6 days.
                    DIAS_INCORPORACION = DateDiff(DateInterval.Day, TRABAJADOR.FechaIniciaCredito, PERIODO.FechaFinal) + 1
                End If

                With mTRABAJADOR
                    With mPERIODO
                        ' A captured value overrides everything and skips the bimester insurance
                        ' addition below.
                        If CONCEPTOS("56").Capturado Then
                            CONCEPTOS("56").Total = CONCEPTOS("56").Cap1
                            Exit Function
                        End If
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                            ' Each matching absence row of type F, S, P or X between the cut dates
                            ' counts as one day. Incapacity rows are counted the same way on the
                            ' next lines.
                            Dim _where As String = "(cve146='" & TRABAJADOR.Clave & "') and (fha194>='" & Format(.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            _DAYS_INASISTENCIA = gdtFALTAS.Select(_where).Length
                            _where = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            _DAYS_INCAPACIDADES = gdtINCAPACIDADES.Select(_where).Length
                            ' The flag is set when the worker's last movement is A or R and falls
                            ' inside the period.
                            If (TRABAJADOR.UltimoMovimiento = "A" Or TRABAJADOR.UltimoMovimiento = "R") And (TRABAJADOR.FechaUltimoMov >= .FechaInicial And TRABAJADOR.FechaUltimoMov <= .FechaFinal) Then
                                CUOTIZAR_FA = True
                            End If

                            ' For salary-based credits, the deduction is a percentage of
                            ' SueldoIntegrado over the paid days: vigent (rounded), pending,
                            ' vacation and DPXP.
                            If TRABAJADOR.TipoCredito = 1 Or TRABAJADOR.TipoCredito = 4 Then ''por sueldo
                                ' Credits granted on or before the literal cutoff date take their
                                ' percentage from the gdtDESCUENTOsINFONAVIT range table. Later
                                ' credits use ValorCredito directly.
                                If TRABAJADOR.FechaOtorgamiento <= CDate("30/1/1998") Then
                                    VF = IIf(CONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' The salary is expressed in VF units to find its range.
                                    ' Example: SueldoIntegrado 450 and VF 150 give 3, which
                                    ' selects the row with Rango_inferior < 3 and Rango_superior ≥
                                    ' 3.
                                    NVSMG = TRABAJADOR.SueldoIntegrado / VF
                                    dRow_DescInfonavit = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & NVSMG & " AND Rango_superior >= " & NVSMG)
                                    If dRow_DescInfonavit.Length > 0 Then
                                        Dim dColumn As String

                                        ' A ValorCredito of 20, 25 or 30 selects the matching
                                        ' column of the range row. Any other value is itself used
                                        ' as the percentage. If no range row matches,
                                        ' DESC_INFONAVIT stays 0 and the total becomes 0.
                                        If TRABAJADOR.ValorCredito = 20 Then
                                            DESC_INFONAVIT = dRow_DescInfonavit(0)("20%")
                                        ElseIf TRABAJADOR.ValorCredito = 25 Then
                                            DESC_INFONAVIT = dRow_DescInfonavit(0)("25%")
                                        ElseIf TRABAJADOR.ValorCredito = 30 Then
                                            DESC_INFONAVIT = dRow_DescInfonavit(0)("30%")
                                        Else
                                            DESC_INFONAVIT = TRABAJADOR.ValorCredito
                                        End If

                                    End If
                                    ' Example: a 20% rate, salary 300 and 15 paid days give 20 ×
                                    ' (300 × 15) / 100 = 900.
                                    CONCEPTOS("56").Total = DESC_INFONAVIT * (TRABAJADOR.SueldoIntegrado * (DIAS_VIGENTES + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPXP").Total)) / 100

                                Else
                                    CONCEPTOS("56").Total = TRABAJADOR.ValorCredito * (TRABAJADOR.SueldoIntegrado * (DIAS_VIGENTES + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPXP").Total)) / 100
                                End If
                            ElseIf TRABAJADOR.TipoCredito = 2 Then ''por FACTOR
                                ' For factor credits granted before the period starts, the daily
                                ' charge is ValorCredito × 2 / Dias_Bim. The absence and
                                ' incapacity check does not change the formula.
                                If TRABAJADOR.FechaOtorgamiento < .FechaInicial Then
                                    If _DAYS_INASISTENCIA = 0 And _DAYS_INCAPACIDADES = 0 And Not CUOTIZAR_FA Then
                                        ' Example: ValorCredito 1,000 and Dias_Bim 61 give about
                                        ' 32.79 a day, so 15 paid days charge about 491.80.
                                        ISR_FEEHCOS = mTRABAJADOR.ValorCredito * 2 / .Dias_Bim
                                        CONCEPTOS("56").Total = ISR_FEEHCOS * (DIAS_VIGENTES + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPXP").Total)
                                    Else
                                        ISR_FEEHCOS = mTRABAJADOR.ValorCredito * 2 / .Dias_Bim
                                        CONCEPTOS("56").Total = ISR_FEEHCOS * (DIAS_VIGENTES + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPXP").Total)
                                    End If
                                Else
                                    ' A factor credit granted on or after the period start is
                                    ' charged only if the credit start falls inside the period.
                                    ' Otherwise concept 56 keeps its prior total.
                                    If TRABAJADOR.FechaIniciaCredito >= PERIODO.FechaInicial And TRABAJADOR.FechaIniciaCredito <= PERIODO.FechaFinal Then
                                        DIAS_INCORPORACION = DateDiff(DateInterval.Day, TRABAJADOR.FechaIniciaCredito, PERIODO.FechaFinal) + 1
                                        _DAYS_INASISTENCIA = 0
                                        _DAYS_INCAPACIDADES = 0
                                        _where = "(cve146='" & TRABAJADOR.Clave & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                        _DAYS_INASISTENCIA = gdtFALTAS.Select(_where).Length
                                        _where = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                        _DAYS_INCAPACIDADES = gdtINCAPACIDADES.Select(_where).Length
                                        ' Absences and incapacities are recounted from the credit
                                        ' start date rather than the cut start and are subtracted.
                                        ' For example, 6 incorporation days with 1 absence leave 5
                                        ' chargeable days.
                                        DIAS_INCORPORACION -= (_DAYS_INCAPACIDADES + _DAYS_INASISTENCIA)
                                        ISR_FEEHCOS = mTRABAJADOR.ValorCredito * 2 / .Dias_Bim

                                        CONCEPTOS("56").Total = ISR_FEEHCOS * DIAS_INCORPORACION
                                    End If
                                End If

                            ElseIf TRABAJADOR.TipoCredito = 3 Then ''Por Cuota Fija
                                ' Fixed-quota credits are expressed in units. A positive
                                ' FactorSubcidio is the unit value and applies to the paid days.
                                ' Otherwise VF is the unit and the fixed DIAS of 15 is used.
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    VF = gPARAMS02.FactorSubcidio
                                    ISR_FEEHCOS = VF * mTRABAJADOR.ValorCredito * 2 / .Dias_Bim
                                    CONCEPTOS("56").Total = ISR_FEEHCOS * (DIAS_VIGENTES + CONCEPTOS("DPEND").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPXP").Total)
                                Else
                                    VF = IIf(CONCEPTOS("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ISR_FEEHCOS = VF * mTRABAJADOR.ValorCredito * 2 / .Dias_Bim
                                    CONCEPTOS("56").Total = ISR_FEEHCOS * DIAS
                                End If
                            Else
                                ' Every other credit type follows the incorporation rule of the
                                ' factor branch, whatever the grant date.
                                If TRABAJADOR.FechaIniciaCredito >= PERIODO.FechaInicial And TRABAJADOR.FechaIniciaCredito <= PERIODO.FechaFinal Then
                                    DIAS_INCORPORACION = DateDiff(DateInterval.Day, TRABAJADOR.FechaIniciaCredito, PERIODO.FechaFinal) + 1
                                    _DAYS_INASISTENCIA = 0
                                    _DAYS_INCAPACIDADES = 0
                                    _where = "(cve146='" & TRABAJADOR.Clave & "') and (fha194>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fha194<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                                    _DAYS_INASISTENCIA = gdtFALTAS.Select(_where).Length
                                    _where = "(CLAVE_TRABAJADOR = '" & TRABAJADOR.Clave & "') and (fecha>='" & Format(TRABAJADOR.FechaIniciaCredito, "dd/MM/yyyy") & "' and fecha<='" & Format(.FechaCorteFinal, "dd/MM/yyyy") & "')"
                                    _DAYS_INCAPACIDADES = gdtINCAPACIDADES.Select(_where).Length
                                    DIAS_INCORPORACION -= (_DAYS_INCAPACIDADES + _DAYS_INASISTENCIA)
                                    ISR_FEEHCOS = mTRABAJADOR.ValorCredito * 2 / .Dias_Bim

                                    CONCEPTOS("56").Total = ISR_FEEHCOS * DIAS_INCORPORACION
                                End If
                            End If

                            ' In a bimester-closing period, the insurance premium
                            ' PolizaSeguroInfonavit is added once, and only when there is a
                            ' positive deduction to attach it to.
                            If PERIODO.IsBimestreFin Then
                                If CONCEPTOS("56").Total > 0 Then
                                    CONCEPTOS("56").Total += gPARAMS02.PolizaSeguroInfonavit
                                End If
                            End If
                        Else
                            CONCEPTOS("56").Total = 0
                        End If
                    End With
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 56A from the first non-zero of Cap1, Cap2 and Cap3, without checking
        ''' Capturado. When all three are zero, the total is left as it was.
        ''' </summary>
        Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO

                CONCEPTOS = mCONCEPTOS
                If CONCEPTOS("56A").Cap1 <> 0 Then
                    CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap1
                Else
                    If CONCEPTOS("56A").Cap2 <> 0 Then
                        CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap2
                    Else
                        If CONCEPTOS("56A").Cap3 <> 0 Then
                            CONCEPTOS("56A").Total = CONCEPTOS("56A").Cap3
                        End If
                    End If
                End If
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 57 from the captured amounts.
        ''' </summary>
        Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try

                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTOS = mCONCEPTOS
                With CONCEPTOS
                    ' Cap1 wins when it is non-zero or when the concept is flagged as captured, so
                    ' a capture with Cap1 = 0 yields 0. Otherwise the first non-zero of Cap2 and
                    ' Cap3 is used, and if both are zero the total is left as it was.
                    If (Not (.Item("57").Cap1 = 0)) Or .Item("57").Capturado Then
                        .Item("57").Total = .Item("57").Cap1
                    Else
                        If .Item("57").Cap2 <> 0 Then
                            .Item("57").Total = .Item("57").Cap2
                        ElseIf .Item("57").Cap3 <> 0 Then
                            .Item("57").Total = .Item("57").Cap3
                        End If
                    End If
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 58, the union fee.
        ''' </summary>
        Public Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim PERIODO As CLS_PERIODO
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTOS = mCONCEPTOS
                PERIODO = mPERIODO
                ''APLICA PARA MODULO DE ADMIN Y PROCESADOS
                With CONCEPTOS
                    ' A capture uses Cap1, or 0 when Cap1 is zero.
                    If .Item("58").Capturado Then
                        If .Item("58").Cap1 <> 0 Then
                            .Item("58").Total = .Item("58").Cap1
                        Else
                            .Item("58").Total = 0
                        End If
                    Else
                        ' Without a capture, the fee is charged only in a month-closing period. It
                        ' applies to workers whose trimmed CategoriaFactor is "S" and who earned
                        ' something in concept 01. Other workers keep their prior total.
                        If PERIODO.IsMesFin = True Then
                            If mTRABAJADOR.CategoriaFactor.Trim() = "S" And .Item("01").Total > 0 Then
                                .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                            End If
                        End If
                    End If
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 58A, the one-time union registration fee.
        ''' </summary>
        Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTOS = mCONCEPTOS

                With CONCEPTOS
                    If .Item("58A").Capturado Then
                        If .Item("58A").Cap1 <> 0 Then
                            .Item("58A").Total = .Item("58A").Cap1
                        Else
                            .Item("58A").Total = 0
                        End If
                    Else
                        ' The fee applies when all four conditions hold: the worker's category is
                        ' "S", no PERC perceptions have been accumulated this year, the hire date
                        ' is after the cut start, and the last movement is "A". The amount is
                        ' InscripcionSindical.
                        If mTRABAJADOR.CategoriaFactor.Trim() = "S" And mANUALES("PERC").AcumuladoAnual = 0 And mTRABAJADOR.FechaIngreso > mPERIODO.FechaCorteInicial And mTRABAJADOR.UltimoMovimiento = "A" Then
                            .Item("58A").Total = gPARAMS02.InscripcionSindical
                        End If
                    End If

                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 58B.
        ''' </summary>
        Public Function d_58B_CUOTA_EXTRAORDINARIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim CONCEPTO As CLS_CONCEPTO
                CONCEPTOS = mCONCEPTOS
                With CONCEPTOS
                    If .Item("58B").Capturado Then
                        If .Item("58B").Cap1 <> 0 Then
                            .Item("58B").Total = .Item("58B").Cap1
                        Else
                            .Item("58B").Total = 0
                        End If
                    Else
                        ' Without a capture, "S" category workers with a positive concept 01 are
                        ' charged a fixed 2.5 in every period, with no month-end condition.
                        If mTRABAJADOR.CategoriaFactor.Trim() = "S" And .Item("01").Total > 0 Then
                            .Item("58B").Total = 2.5
                        End If
                    End If
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_58B_CUOTA_EXTRAORDINARIA_ : " & ex.Message)
            End Try
        End Function
        ''' <summary>
        ''' Sets concept 59, a daily charge of one fifth of VF.
        ''' </summary>
        Public Function d_59_COMEDOREMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
            Try
                Dim TRABAJADOR As CLS_TRABAJADORc
                Dim CONCEPTOS As CLS_COLLECTION_CONCEPTOS
                Dim PERIODO As CLS_PERIODO
                Dim VF As Double
                Dim DIAS As Integer
                Dim CONCEPTO As CLS_CONCEPTO
                Dim SUMA_FECHA As Double
                CONCEPTOS = mCONCEPTOS
                VF = IIf(CONCEPTOS("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                With CONCEPTOS
                    If .Item("59").Capturado Then
                        If .Item("59").Cap1 <> 0 Then
                            .Item("59").Total = .Item("59").Cap1
                        Else
                            .Item("59").Total = 0
                        End If
                    Else
                        ' Charged days are vigent, vacation and pending days; DPXP is not
                        ' included.
                        DIAS = CONCEPTOS("DVIG").Total + CONCEPTOS("DVAC").Total + CONCEPTOS("DPEND").Total
                        ' Example: VF 100 and 15 days give 100 × 0.2 × 15 = 300.
                        .Item("59").Total = VF * 0.2 * DIAS
                    End If
                End With
            Catch ex As Exception
                System.Windows.Forms.MessageBox.Show("d_59_COMEDOREMPLEADOS_() : " & ex.Message)
            End Try
        End Function

    End Class
End Namespace
