' Computes an employee's settlement by overriding and extending the concept formulas of
' CLS_BRISAVAN. ProcesarCalculoFiniquito is the entry point: it moves the period end to the exit
' date and then calls the formulas in a fixed order. Every formula works on one shared concept
' collection addressed by code strings: it reads totals that earlier formulas wrote, such as DVIG,
' DIAS, 20A and 67, and adds into running sums such as PGR1, PGR2, EXEN and PERC. The worker
' object is also shared state: p_33_PRIMA_ANTIGUEDAD_ overwrites its Antiguedad, which
' p_32A_INDEMNIZACION_ reads before that change and c_EX32_EXENTOS_INDEMINZACION_ after it. Wage
' bases, percentages and absence records come from global objects and tables (gPARAMS02,
' gdtFALTAS, gdtINCAPACIDADES, dbTIPOSINTEGRACION), and anniversary-based day counts rely on
' fnUltimoAniversario, which works from today's date.
Imports LORVAVEX.ESPIRIT.CALCULO.INTEGRACION
Imports System.Data

''' <summary>
''' Settlement (finiquito) version of CLS_BRISAVAN. Each method reads and writes entries of the
''' concept collection by code string, setting Total, Exento and Gravado, and adds the taxable part
''' to PGR1 (PGR2 for aguinaldo). The Function members return no value; results live only in the
''' collection.
''' </summary>
Public Class CLS_BRISAVAN_fin
    Inherits LORVAVEX.ESPIRIT.CALCULO.FORMULAS.CLS_BRISAVAN

#Region "01 SUELDO DIAS_PENDIENTES"
    ''' <summary>
    ''' Pays worked days at the daily wage. A captured Cap1 is a day count that also replaces DVIG,
    ''' so every later step that prorates by DVIG (premiums, savings fund, tax days) sees the
    ''' captured days. A captured Cap2 is a flat amount and leaves DVIG as c_DVIG_DIAS_TRABAJADOR_
    ''' set it. Example: SueldoDiario 500 with Cap1 10 gives DVIG 10 and Total 5000.
    ''' </summary>
    Public Overrides Function p_01_SUELDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("01").Capturado Then
                        If .Item("01").Cap1 <> 0 Then
                            .Item("DVIG").Total = .Item("01").Cap1
                            .Item("01").Total = (mTRABAJADOR.SueldoDiario * .Item("01").Cap1)
                        ElseIf .Item("01").Cap2 <> 0 Then
                            .Item("01").Total = .Item("01").Cap2
                        Else
                            .Item("01").Total = 0
                        End If
                    Else
                        ' Not captured: Cap1 is filled with the DVIG day count, so the concept
                        ' shows the days it paid for, and Total is those days times the daily
                        ' wage; 12 days at 400 gives 4800.
                        .Item("01").Cap1 = .Item("DVIG").Total
                        .Item("01").Total = mTRABAJADOR.SueldoDiario * .Item("DVIG").Total

                    End If

                    ' DETERMINA_ EXENTO Y GRAVADO DEL CONCEPTO
                    .Item("01").Exento = 0
                    ' Salary has no exempt part, so Gravado equals Total and the whole amount goes
                    ' to the taxable sum.
                    .Item("01").Gravado = .Item("01").Total - .Item("01").Exento
                    ' PGR1 is added to, not assigned, so running this method twice on the same
                    ' collection counts the salary twice.
                    .Item("PGR1").Total += .Item("01").Total

                End With
            End With
        Catch ex As Exception


            ' The failure is only shown, so the caller continues with concept 01 in whatever state
            ' it had reached.
            MessageBox.Show("p_01_SUELDO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "10-12 HORAS EXTRAS"
    ''' <summary>
    ''' Splits overtime into exempt and taxable parts. Concepts 10, 17 and 18 share one exempt cap,
    ''' consumed in that order through EX10, EX17 and EX18, so each later concept only gets what the
    ''' earlier ones left. Triple time (11) is fully taxable. Only the taxable parts are added to
    ''' PGR1.
    ''' </summary>
    Public Overrides Function p_10_HORAS_EXTRAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Totals of 10, 11 and EX10 are cleared first because the branches below assign
                ' them only under some capture combinations, and 17 and 18 read EX10 whether or
                ' not 10 was captured.
                .Item("10").Total = 0
                .Item("11").Total = 0
                .Item("EX10").Total = 0
                ' mDobles doubles the cap when concept 10 has 9 or more captured hours in Cap1. It
                ' is taken from concept 10 and reused for 17 and 18.
                Dim mDobles As Integer = IIf(.Item("10").Cap1 < 9, 1, 2)
                Dim mUMA, mLimiteTopeHEx As Double

                If .Item("10").Capturado Then
                    ' Extras al Doble -Horas 
                    If .Item("10").Cap1 <> 0 And .Item("10").Cap2 = 0 Then
                        ' Hours captured without an amount: the hourly rate is the daily wage over
                        ' 8, doubled, so 400 / 8 * 2 * 3 hours = 300. If Cap1 and Cap2 are both
                        ' nonzero, neither branch runs and Total stays 0.
                        .Item("10").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10").Cap1
                    End If

                    ' Horas al Doble    -Importe 
                    If .Item("10").Cap1 = 0 And .Item("10").Cap2 <> 0 Then
                        .Item("10").Total = .Item("10").Cap2
                    End If
                    ' EXENTOS CONCEPTO 
                    mUMA = IIf(.Item("10").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mLimiteTopeHEx = mUMA * 5 * mDobles

                    ' A worker earning at or below the base gets the whole amount exempt, and
                    ' nothing is added to PGR1.
                    If mTRABAJADOR.SueldoDiario <= mUMA Then
                        ' Trabajador percibe sueldo menor al Sueldo minimo  'SE TRATA DE CONSIDERAR EL PAGO DE PTU
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else  ' Sueldo mayor al minimo
                        ' Half of the pay is exempt while that half fits under the cap. Example:
                        ' Total 300 with cap 500 gives EX10 150 and PGR1 +150.
                        If (.Item("10").Total / 2) <= mLimiteTopeHEx Then
                            '-Primera 9 horas Dobles               
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' Exede el tope de 9 horas al doble - caso casi imposible
                            .Item("EX10").Total = mLimiteTopeHEx
                            ' When half exceeds the cap, only the cap is exempt and the rest is
                            ' taxable. Example: Total 1200 with cap 500 gives exempt 500 and PGR1
                            ' +700.
                            .Item("PGR1").Total += .Item("10").Total - mLimiteTopeHEx
                            .Item("10").Exento = mLimiteTopeHEx
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If

                End If

                ' Horas al Triple   
                If .Item("11").Capturado Then
                    ' Triple time uses the same hourly rate tripled, from Cap1 hours only, so 400
                    ' / 8 * 3 * 2 = 300, all of it taxable.
                    .Item("11").Total = mTRABAJADOR.SueldoDiario / 8 * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    ' TIEMPO TRIPLE SE GRAVA AL 100%
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento

                End If

                ' Horas Extras Domingo Dobles 
                If .Item("17").Capturado Then
                    ' Extras al Doble     
                    If .Item("17").Cap1 <> 0 And .Item("17").Cap2 = 0 Then
                        ' Sunday double time multiplies the full daily wage by 2 and by Cap1,
                        ' without the division by 8 used for concept 10. Cap2 is a flat amount
                        ' instead.
                        .Item("17").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("17").Cap1
                    End If

                    ' Horas al Doble    -Importe 
                    If .Item("17").Cap1 = 0 And .Item("17").Cap2 <> 0 Then
                        .Item("17").Total = .Item("17").Cap2
                    End If
                    ' EXENTOS CONCEPTO  
                    mUMA = IIf(.Item("17").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mLimiteTopeHEx = mUMA * 5 * mDobles

                    If mTRABAJADOR.SueldoDiario <= mUMA Then
                        ' Trabajador percibe sueldo menor al Sueldo minimo 
                        ' SE TRATA DE CONSIDERAR EL PAGO DE PTU
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else    ' sueldo mayor al minimo 
                            '-Primera 9     
                        If (.Item("17").Total / 2) + .Item("EX10").Total <= mLimiteTopeHEx Then
                            ' extras menores de 9 Horas Dobles
                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' The exempt part is whatever cap is left after EX10.
                            .Item("EX17").Total = mLimiteTopeHEx - .Item("EX10").Total
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = (mLimiteTopeHEx - .Item("EX10").Total)
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If
                End If

                ' Horas Extras Domingo Triples  
                If .Item("18").Capturado Then
                    ' Extras al Doble     
                    If .Item("18").Cap1 <> 0 And .Item("18").Cap2 = 0 Then
                        ' Concept 18 uses the same doubled-daily-wage formula and the same capture
                        ' rules as concept 17.
                        .Item("18").Total = mTRABAJADOR.SueldoDiario * 2 * .Item("18").Cap1
                    End If

                    ' Horas al Doble    -Importe 
                    If .Item("18").Cap1 = 0 And .Item("18").Cap2 <> 0 Then
                        .Item("18").Total = .Item("18").Cap2
                    End If
                    ' EXENTOS CONCEPTO  
                    mUMA = IIf(.Item("18").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    mLimiteTopeHEx = mUMA * 5 * mDobles
                    If mTRABAJADOR.SueldoDiario <= mUMA Then
                        ' Trabajador percibe sueldo menor al Sueldo minimo TOPE
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else   'sueldo mayor al minimo 
                        '-Primera 9  
                        If (.Item("18").Total / 2) + .Item("EX10").Total + .Item("EX17").Total <= mLimiteTopeHEx Then
                            ' extras menores de 9 Horas Dobles
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            .Item("EX18").Total = mLimiteTopeHEx - .Item("EX10").Total - .Item("EX17").Total
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = mLimiteTopeHEx - .Item("EX10").Total - .Item("EX17").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        ' Only EX18 is raised to 0.01 when the remaining cap is used up; 18.Exento
                        ' and 18.Gravado keep the values computed above.
                        If .Item("EX18").Total <= 0 Then .Item("EX18").Total = 0.01
                    End If
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function
#End Region

#Region "20 VACACIONES"
    ''' <summary>
    ''' Proportional vacation for the part of the year since the last anniversary, stored in 20A. It
    ''' is not an override, and the driver calls it right after the base-class p_20_VACACIONES_, so
    ''' 20A ends with the values set here. p_21_PRIMA_VACACIONAL_PROPORCIONAL_ then bases its
    ''' default amount on 20A.Total.
    ''' </summary>
    Public Function p_20_VACACIONES_prop_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mDIAS_PROPORCIONAL As Integer
            Dim mFechaUltimoAniversario As Date
            Dim mDiasTotalesAntig, mImporteProporcional As Double
            Dim mDIAS_EN_EL_AÑO As Integer

            If mCONCEPTOS.Item("20A").Capturado = True Then
                ' Captured Cap1 is days paid at the daily wage and Cap2 is a flat amount. Vacation
                ' pay has no exempt part, so the full total goes to PGR1. With neither set, only
                ' Total is cleared, and Exento and Gravado keep their earlier values.
                If mCONCEPTOS.Item("20A").Cap1 <> 0 Then
                    mCONCEPTOS.Item("20A").Total = mCONCEPTOS.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario)
                    mCONCEPTOS.Item("20A").Exento = 0
                    mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento
                ElseIf mCONCEPTOS.Item("20A").Cap2 <> 0 Then
                    mCONCEPTOS.Item("20A").Total = mCONCEPTOS.Item("20A").Cap2
                    mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("20A").Cap2
                    mCONCEPTOS.Item("20A").Exento = 0
                    mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento
                Else
                    mCONCEPTOS.Item("20A").Total = 0
                End If
            Else

                ' DIA ULTIMO DE INICIO DE RELACION LABORAL
                mFechaUltimoAniversario = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                'Determinando en caso de que el trabajador causara baja antes del ultimo aniversario
                ' se le restara un año.
                If mTRABAJADOR.FechaBaja < mFechaUltimoAniversario Then
                    ' If the exit comes before that anniversary, the start steps back one year.
                    ' Example: hired 15 Mar 2015, anniversary 15 Mar 2024, exit 10 Feb 2024, so
                    ' the count starts on 15 Mar 2023.
                    mFechaUltimoAniversario = DateAdd(DateInterval.Year, -1, mFechaUltimoAniversario)
                End If
                ' DIAS DE PENDIENTES DESDE EL FALTAN PARA COMPLETAR EL AÑO CUMPLIDO DEL 
                ' INICIO_DE_PRESTACIONES
                mDIAS_PROPORCIONAL = DateDiff(DateInterval.Day, mFechaUltimoAniversario, mTRABAJADOR.FechaBaja) + 1

                ' Determinando CUANTOS DIAS LE CORRESPONDEN al Trabajador del Periodo Proporcional a Calcular. 
                mDIAS_EN_EL_AÑO = IIf(System.DateTime.IsLeapYear(mPERIODO.FechaInicial.Year), 366, 365)

                ' The annual entitlement is prorated by day. With PrestacionVacaciones 12 and a
                ' leap year at period start, 12 / 366 * 333 = 10.918 days. The year length comes
                ' from the period's start year, not the exit year.
                mDiasTotalesAntig = mTRABAJADOR.PrestacionVacaciones / mDIAS_EN_EL_AÑO * mDIAS_PROPORCIONAL

                ' Continuing the example, 10.918 days at a daily wage of 500 gives 5459.02.
                mImporteProporcional = mDiasTotalesAntig * mTRABAJADOR.SueldoDiario

                Dim mVacacionesAnteriores As Double = mCONCEPTOS.Item("20A").Total
                Dim mPrimaVacacionalAnteriores As Double = mTRABAJADOR.PrestacionPrimaVacacional / 100

                ' Cap1 keeps the fractional day count, the same quantity Cap1 holds when captured.
                mCONCEPTOS.Item("20A").Cap1 = mDiasTotalesAntig
                mCONCEPTOS.Item("20A").Total = mImporteProporcional
                ' The proportional amount is fully taxable and goes to PGR1 in full.
                mCONCEPTOS.Item("PGR1").Total += mImporteProporcional
                mCONCEPTOS.Item("20A").Exento = 0
                mCONCEPTOS.Item("20A").Gravado = mCONCEPTOS.Item("20A").Total - mCONCEPTOS.Item("20A").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_20_VACACIONES_prop_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "21 PRIMA VACACIONAL PROPORCIONAL"
    ''' <summary>
    ''' Vacation premium with an annual exempt cap of 15 minimum wages. The percentage comes from
    ''' the seniority table row for the worker type and the seniority year in progress. The default
    ''' amount is that percentage of 20A, so this must run after the proportional vacation. When the
    ''' annual collection is given, exempt amounts already paid this year (accumulated EX21) reduce
    ''' the cap.
    ''' </summary>
    Public Overrides Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                Dim mConcepPTU = mCONCEPTOSANUALES
                Dim mTRABAJADOR1 = mTRABAJADOR
                Dim mPERIODO1 = mPERIODO
                Dim mCONCEPTOS1 = mCONCEPTOSANUALES
                Dim mCONCEPTOAUX As CLS_CONCEPTO
                Dim mLimiteExePTU As Double
                Dim mDatosTrab2 As Data.DataRow()
                Dim mPRIMA_VAC As Integer = 0
                ' BUSCANDO EN LA TABLA DE ANTIGÜEDADES LA PRIMA VACACIONAL A APLICAR AL TRABAJADOR
                Dim mFechaBaseAntig As Date = IIf(mTRABAJADOR1.FechaIngreso = #12:00:00 AM#, mTRABAJADOR1.FechaAlta, mTRABAJADOR1.FechaIngreso)
                Dim mDiasEnElAño As Integer = IIf(System.DateTime.IsLeapYear(mPERIODO.FechaInicial.Year), 366, 365)

                ' Seniority is measured in years up to the day before the period start and rounded
                ' to the nearest year, not truncated: 1000 days / 365 = 2.74 becomes 3. The
                ' truncate that follows leaves that integer unchanged.
                Dim mAntiguedad As Integer = Math.Round(DateDiff(DateInterval.Day, mFechaBaseAntig, mPERIODO1.FechaInicial.AddDays(-1)) / mDiasEnElAño)
                mAntiguedad = Decimal.Truncate(mAntiguedad)

                ' Adding 1 selects the row for the year in progress, so seniority 3 looks up
                ' antiguedad 4.
                mAntiguedad += 1
                ' DataTable.Select filter with both values embedded as quoted text. If no row
                ' matches, mPRIMA_VAC stays 0 and every percentage-based amount below is 0.
                mDatosTrab2 = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR1.TipoTrabajador.Trim() & "' AND antiguedad = '" & mAntiguedad & "'")

                If mDatosTrab2.Length > 0 Then
                    Dim mDIAS_VAC As Integer = CInt(mDatosTrab2(0)("dias_vacaciones"))
                    mPRIMA_VAC = CInt(mDatosTrab2(0)("porcentaje_prima"))
                End If

                ' The cap is 15 minimum wages from the base-class wage lookup for this worker and
                ' period, e.g. 100 * 15 = 1500.
                Dim mLimiteExePTU15 As Double = GetSalarioMinimo_(mTRABAJADOR1, mPERIODO1) * 15

                If .Item("21").Capturado = True Then
                    If .Item("21").Cap1 <> 0 Then
                        ' Captured Cap1 is days at the daily wage times the table percentage, Cap2
                        ' is a flat amount, and Cap3 is a percentage applied to vacation 20A.
                        .Item("21").Total = (.Item("21").Cap1 * mTRABAJADOR1.SueldoDiario * mPRIMA_VAC / 100)
                    ElseIf .Item("21").Cap2 <> 0 Then
                        .Item("21").Total = .Item("21").Cap2
                    ElseIf .Item("21").Cap3 <> 0 Then
                        .Item("21").Total = .Item("20A").Total * (.Item("21").Cap3 / 100)
                    Else
                        .Item("21").Total = 0
                    End If
                Else
                    ' Default: the table percentage of the vacation total. Example: 20A of 5459.02
                    ' at 25 gives 1364.76.
                    .Item("21").Total = .Item("20A").Total * mPRIMA_VAC / 100
                End If

                If mCONCEPTOS1 IsNot Nothing Then
                    mCONCEPTOAUX = mCONCEPTOS1("EX21")

                    ' In the first period of the year nothing has accumulated, so the full cap
                    ' applies; otherwise the accumulated EX21 is subtracted. Example: 1500 - 1000
                    ' leaves 500.
                    If mPERIODO1.IsAnioInicio Then
                        mLimiteExePTU = mLimiteExePTU15
                    Else
                        mLimiteExePTU = mLimiteExePTU15 - mCONCEPTOAUX.AcumuladoAnual
                    End If

                    ' A cap already used up by earlier payments is clamped to 0, which makes the
                    ' whole premium taxable.
                    If mLimiteExePTU < 0 Then mLimiteExePTU = 0

                    ' If Total is under the remaining cap, all of it is exempt and nothing goes to
                    ' PGR1. Otherwise only the remaining cap is exempt: Total 1364.76 with 500
                    ' left gives EX21 500 and PGR1 +864.76.
                    If mLimiteExePTU > .Item("21").Total Then
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = mLimiteExePTU
                        .Item("PGR1").Total += (.Item("21").Total - mLimiteExePTU)
                        .Item("21").Exento = mLimiteExePTU
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                Else
                    ' Without an annual collection, the full 15-wage cap is applied against this
                    ' payment alone.
                    If .Item("21").Total > mLimiteExePTU15 Then
                        .Item("EX21").Total = mLimiteExePTU15
                        .Item("PGR1").Total += (.Item("21").Total - mLimiteExePTU15)
                        .Item("21").Exento = mLimiteExePTU15
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    Else
                        .Item("EX21").Total = .Item("21").Total
                        .Item("21").Exento = .Item("21").Total
                        .Item("21").Gravado = .Item("21").Total - .Item("21").Exento
                    End If
                End If

                ' EXEN is added to, so each call adds the exempt premium once more.
                .Item("EXEN").Total += .Item("EX21").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & ex.Message)
        End Try

    End Function
#End Region

#Region "30 AGUINALDO"
    ''' <summary>
    ''' Year-end bonus proportional to days since the start of the exit's calendar year, or since
    ''' hiring if later, up to FechaBaja, less absences. The taxable part goes to PGR2, not PGR1.
    ''' </summary>
    Public Overrides Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mFechaIngresoAnual As Date
            Dim mDiasDelAño As Integer
            Dim mITERACIONES As Integer
            Dim mPRESTACION_VAC As Double
            Dim mIMPORTE_CONCEPTO As Double
            Dim mLimiteExePTU_ As Double
            Dim dtAUSENTISMOS As DataTable
            Dim mCriterio_ausentismos As String
            Dim mAUSENTISMOS_ As Integer
            ' Captured Cap1 is days at the daily wage and Cap2 is a flat amount. The annual exempt
            ' split below still applies to captured totals.
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then ' se captura ANUAL
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If


            Else

                ' The year comes from the exit date. Day and month are both 01, so the parse does
                ' not depend on date order.
                mFechaIngresoAnual = CDate("01/01/" & mTRABAJADOR.FechaBaja.Year.ToString)

                ' Counting starts at the later of 1 January of the exit year and the hire date.
                If mTRABAJADOR.FechaIngreso >= mFechaIngresoAnual Then
                    mFechaIngresoAnual = mTRABAJADOR.FechaIngreso
                End If
                ' mAUSENTISMOS_ stays 0 when the worker returns no absence table, so no days are
                ' deducted.
                dtAUSENTISMOS = mTRABAJADOR.GetAusentismos()

                If dtAUSENTISMOS IsNot Nothing Then
                    ' DataTable expressions read #...# date literals in month/day/year order,
                    ' hence MM/dd/yyyy. Rows of types F, P, X and S inside the span are counted,
                    ' one day per row.
                    mCriterio_ausentismos = "(fecha_ausentismo>=#" & Format(mFechaIngresoAnual, "MM/dd/yyyy") & "#) AND (fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND (tipo_ausentismo IN ('F','P','X','S'))"

                    mAUSENTISMOS_ = dtAUSENTISMOS.Select(mCriterio_ausentismos).Length
                End If

                ' dias_del_año
                mDiasDelAño = DateDiff(DateInterval.Day, mFechaIngresoAnual, mTRABAJADOR.FechaBaja)
                ' menos ausentismos 
                mDiasDelAño -= mAUSENTISMOS_
                ' Mas el dia de ingreso 
                If mTRABAJADOR.FechaBaja >= mFechaIngresoAnual Then
                    mDiasDelAño += 1
                Else
                    ' An exit date earlier than the start date gives 0 days rather than a negative
                    ' count.
                    mDiasDelAño = 0
                End If
                ' Dividiendo los dias del año entre los dias del año
                mITERACIONES = IIf(System.DateTime.IsLeapYear(mPERIODO.FechaInicial.Year), 366, 365)

                ' Daily accrual in days: PrestacionAguinaldo 15 over 366 is about 0.041 per day.
                ' The year length comes from the period start year.
                mPRESTACION_VAC = mTRABAJADOR.PrestacionAguinaldo / mITERACIONES
                ' Multipliacndo la tasa por el  Numero de Dias para integrar el Aguinaldo 
                Dim mCalculoDias = mDiasDelAño
                ' Example: 15 / 366 * 179 = 7.336 days, times a daily wage of 500, gives 3668.03.
                mIMPORTE_CONCEPTO = mPRESTACION_VAC * mCalculoDias * mTRABAJADOR.SueldoDiario

                ' Cap1 stores the accrued day count, the same quantity Cap1 holds when captured.
                mCONCEPTOS.Item("30").Cap1 = mPRESTACION_VAC * mCalculoDias
                mCONCEPTOS.Item("30").Total = mIMPORTE_CONCEPTO

            End If

            ' EXENTO ANUAL PARA EL CONCEPTO  
            mLimiteExePTU_ = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

            ' The cap is 30 minimum wages, less the exempt aguinaldo already accumulated this year
            ' (EX30), floored at 0; 3000 - 0 = 3000. mANUALES is used without the Nothing check
            ' p_21 has, so a Nothing collection ends in the Catch after 30.Total has been set.
            mLimiteExePTU_ -= mANUALES.Item("EX30").AcumuladoAnual
            mLimiteExePTU_ = IIf(mLimiteExePTU_ < 0, 0, mLimiteExePTU_)

            ' Above the cap, only the cap is exempt: 3668.03 against 3000 gives EX30 3000 and PGR2
            ' +668.03. This taxable part goes to PGR2, not PGR1, and d_51x_REGLAMENTO_86_ later
            ' reads it through 30 and EX30.
            If mCONCEPTOS.Item("30").Total > mLimiteExePTU_ Then
                mCONCEPTOS.Item("EX30").Total = mLimiteExePTU_
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mLimiteExePTU_
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' Within the cap the whole amount is exempt, and PGR2 grows by 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "32 INDEMNIZACION 90 DIAS"
    ''' <summary>
    ''' Computes the indemnity amount only. There is no exempt split and no PGR1 entry here, because
    ''' c_EX32_EXENTOS_INDEMINZACION_ later splits the sum of 32, 32A and 33. Captured Cap1 is days
    ''' at the daily wage. Otherwise the settlement record is read in the order amount, months,
    ''' days, and the first nonzero field wins.
    ''' </summary>
    Public Function p_32_INDEMNIZACION_90DIAS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("32").Capturado Then
                        If .Item("32").Cap1 <> 0 Then
                            .Item("32").Total = (.Item("32").Cap1 * mTRABAJADOR.SueldoDiario)
                        Else
                            .Item("32").Total = 0
                        End If
                    Else
                        ' When the settlement amount, months and days are all 0, no branch runs
                        ' and 32 keeps its previous Cap1 and Total.
                        If mFINIQUITO.IndemnizacionMonto <> 0 Then
                            ' Cap1 is derived back as days: 45000 / 500 = 90.
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMonto / mTRABAJADOR.SueldoDiario
                            .Item("32").Total = mFINIQUITO.IndemnizacionMonto
                        ElseIf mFINIQUITO.IndemnizacionMeses <> 0 Then

                            ' Months count as 30 days each: 3 months at 500 gives Cap1 90 and
                            ' Total 45000.
                            .Item("32").Cap1 = mFINIQUITO.IndemnizacionMeses * 30
                            .Item("32").Total = mFINIQUITO.IndemnizacionMeses * 30 * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.IndeminizacionDias <> 0 Then
                            .Item("32").Cap1 = mFINIQUITO.IndeminizacionDias
                            .Item("32").Total = mFINIQUITO.IndeminizacionDias * mTRABAJADOR.SueldoDiario
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_32_INDEMNIZACION_90DIAS_ : " & ex.Message)
        End Try


    End Function
#End Region
#Region "32A INDEMNIZACION"
    ''' <summary>
    ''' Same capture rules and priority as concept 32, driven by the settlement's Antiguedad fields,
    ''' and also left without an exempt split. It runs before p_33_PRIMA_ANTIGUEDAD_ in the driver,
    ''' so mTRABAJADOR.Antiguedad here is still the value the worker was loaded with.
    ''' </summary>
    Public Function p_32A_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    If .Item("32A").Capturado Then
                        If .Item("32A").Cap1 <> 0 Then
                            .Item("32A").Total = (.Item("32A").Cap1 * mTRABAJADOR.SueldoDiario)
                        Else
                            .Item("32A").Total = 0
                        End If
                    Else
                        If mFINIQUITO.AntiguedadMonto <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadMonto / mTRABAJADOR.SueldoDiario
                            .Item("32A").Total = mFINIQUITO.AntiguedadMonto
                        ElseIf mFINIQUITO.AntiguedadMeses <> 0 Then

                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadMeses * 30
                            .Item("32A").Total = mFINIQUITO.AntiguedadMeses * 30 * mTRABAJADOR.SueldoDiario

                        ElseIf mFINIQUITO.AntiguedadDias <> 0 Then
                            .Item("32A").Cap1 = mFINIQUITO.AntiguedadDias
                            ' The day count is multiplied by the daily wage and by Antiguedad: 20
                            ' days * 500 * 3.0 = 30000, while Cap1 records only the 20 days.
                            .Item("32A").Total = mFINIQUITO.AntiguedadDias * mTRABAJADOR.SueldoDiario * mTRABAJADOR.Antiguedad
                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_32A_INDEMNIZACION_ : " & ex.Message)
        End Try


    End Function
#End Region

#Region "EXENTOS_INDEMINZACION_()"
    ''' <summary>
    ''' Shared exempt cap for concepts 32, 32A and 33: 90 minimum wages per year of seniority. It
    ''' runs after p_33_PRIMA_ANTIGUEDAD_, so Antiguedad already includes the fraction that method
    ''' added.
    ''' </summary>
    Public Function c_EX32_EXENTOS_INDEMINZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)
        With mTRABAJADOR
            Dim mANTIGUEDAD As Integer, mDiasExeIND As Double
            With mCONCEPTOS
                ' Math.Round uses banker's rounding by default, so 4.5 years becomes 4 and 5.5
                ' becomes 6. Zero or negative seniority is raised to 1 year.
                mANTIGUEDAD = Math.Round(mTRABAJADOR.Antiguedad, 0)
                mANTIGUEDAD = IIf(mANTIGUEDAD <= 0, 1, mANTIGUEDAD)
                ' Example: minimum wage 100 * 90 * 5 years = 45000.
                mDiasExeIND = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 90 * mANTIGUEDAD

                ' Only the split is inside this Try. An exception from the cap computation above
                ' leaves the method and reaches the driver's Catch, which shows it and rethrows.
                Try
                    Dim mSUMA_PGR3 As Double
                    ' Adds the three concepts. Each must already be computed, which the driver
                    ' ensures by calling this after all three.
                    mSUMA_PGR3 = mCONCEPTOS.Item("32").Total + mCONCEPTOS.Item("32A").Total + mCONCEPTOS.Item("33").Total
                    ' Over the cap, EX32 holds the cap and the whole taxable excess goes to
                    ' concept 32's Gravado, not spread over 32A and 33. Example: a sum of 60000
                    ' with cap 45000 gives Gravado 15000.
                    If mSUMA_PGR3 > mDiasExeIND Then
                        mCONCEPTOS.Item("EX32").Total = mDiasExeIND
                        mCONCEPTOS.Item("EX32").Exento = mDiasExeIND
                        mCONCEPTOS.Item("32").Gravado = mSUMA_PGR3 - mDiasExeIND
                    Else
                        ' Within the cap everything is exempt and 32.Gravado is 0.
                        mCONCEPTOS.Item("EX32").Total = mSUMA_PGR3
                        mCONCEPTOS.Item("EX32").Exento = mSUMA_PGR3
                        mCONCEPTOS.Item("32").Gravado = 0
                    End If
                Catch ex As Exception
                    MessageBox.Show("SUMA_PGR3_ : " & ex.Message)
                End Try

            End With
        End With
    End Function
#End Region

#Region "33 PRIMA ANTIGUEDAD"
    ''' <summary>
    ''' Seniority premium, computed after first recalculating the worker's seniority up to the exit
    ''' date. The recalculated Antiguedad is written back to the worker object and used both here
    ''' and by c_EX32_EXENTOS_INDEMINZACION_ later in the driver. The daily base is capped at twice
    ''' the minimum wage.
    ''' </summary>
    Public Function p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO)

        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mPrestacionPorAntiguedad As Double
                    ' Keeps whole years only; the fraction is rebuilt below from the last
                    ' anniversary to the exit date.
                    Dim mAntiguedadanterior As Double = System.Convert.ToDouble(Decimal.Truncate(mTRABAJADOR.Antiguedad))

                    Dim mDias As Double
                    Dim mFECHA_ANIVERSARIO = fnUltimoAniversario(mTRABAJADOR.FechaIngreso)
                    ' fnUltimoAniversario is relative to today, so it moves back a year when the
                    ' exit falls before it.
                    If mFINIQUITO.FechaBaja.Date < mFECHA_ANIVERSARIO.Date Then
                        mFECHA_ANIVERSARIO = DateAdd(DateInterval.Year, -1, mFECHA_ANIVERSARIO)
                    End If

                    ' If hired before that anniversary, days count from the anniversary; otherwise
                    ' no year has been completed since hiring and days count from the hire date.
                    ' Both counts include the exit day.
                    If mTRABAJADOR.FechaIngreso.Date < mFECHA_ANIVERSARIO.Date Then
                        mDias = DateDiff(DateInterval.Day, mFECHA_ANIVERSARIO.Date, mFINIQUITO.FechaBaja.Date) + 1
                    Else
                        mDias = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso.Date, mFINIQUITO.FechaBaja.Date) + 1
                    End If

                    ' Converts the days to a fraction of the exit year's length: 120 days / 365 =
                    ' 0.3288.
                    mDias /= IIf(DateTime.IsLeapYear(mFINIQUITO.FechaBaja.Year), 366, 365)

                    ' Example: a stored Antiguedad of 5.7 truncates to 5, giving 5.3288.
                    ' Antiguedad is overwritten, so a second call truncates the already updated
                    ' value.
                    mTRABAJADOR.Antiguedad = mAntiguedadanterior + mDias

                    If .Item("33").Capturado Then
                        If .Item("33").Cap1 <> 0 Then
                            ' The daily base is capped at twice the minimum wage: minimum 100 and
                            ' wage 500 give a base of 200, and the total is Cap1 days * 200.
                            If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then
                                .Item("33").Total = (.Item("33").Cap1 * (mSalarioMinimo * 2))
                            Else
                                .Item("33").Total = (.Item("33").Cap1 * mTRABAJADOR.SueldoDiario)
                            End If
                        Else
                            .Item("33").Total = 0

                        End If
                    Else
                        'si se no se capturo el concepto se toma de informacion salarial 
                        If mFINIQUITO.PrimaAntiguedad = 0 And mTRABAJADOR.Antiguedad >= 15 Then
                            mPrestacionPorAntiguedad = 12
                        Else
                            mPrestacionPorAntiguedad = mFINIQUITO.PrimaAntiguedad
                        End If


                        If mTRABAJADOR.SueldoDiario > (mSalarioMinimo * 2) Then

                            .Item("33").Cap1 = mPrestacionPorAntiguedad
                            ' Example: base 200 * 12 days * 15.33 years = 36792. Cap1 records the
                            ' days per year, not the total days.
                            .Item("33").Total = (mSalarioMinimo * 2) * mPrestacionPorAntiguedad * mTRABAJADOR.Antiguedad

                        Else

                            .Item("33").Cap1 = mPrestacionPorAntiguedad
                            .Item("33").Total = mTRABAJADOR.SueldoDiario * mPrestacionPorAntiguedad * mTRABAJADOR.Antiguedad

                        End If

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO_fin.p_33_PRIMA_ANTIGUEDAD_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "40 PREMIO PUNTUALIDAD"
    ''' <summary>
    ''' Punctuality premium. A captured Cap1 is paid as is. Otherwise the amount depends on worker
    ''' type: C types use a parameter percentage of SalarioMinimoDf, SA and SB types a fixed factor
    ''' of it, and SBA, SBD, SBE and SBG are prorated from absence and incapacity counts between the
    ''' period's cut-off dates. The result is prorated by days and added, fully taxable, to PGR1 and
    ''' PERC.
    ''' </summary>
    Public Overrides Function p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS
                    Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mSalarioMinimoFrontera As Double = gPARAMS02.SalarioMinimoDf
                    Dim mImporte As Double
                    Dim mFALTAS_FP As Integer = 0
                    Dim mFALTAS_P As Integer = 0
                    Dim mINCAPACIDADES As Integer = 0
                    Dim mCriterio As String
                    Dim mDiasTransc As Integer = 0
                    Dim mPorcenAplicar As Double

                    If .Item("40").Capturado Then
                        .Item("40").Total = .Item("40").Cap1
                        .Item("PGR1").Total += .Item("40").Total
                        .Item("PERC").Total += .Item("40").Total
                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
                    Else
                        ' Sets the factor for each worker type; types not listed keep 0.
                        Select Case mTRABAJADOR.TipoTrabajador.Trim
                            Case "SA", "SAA", "SAB"
                                mPorcenAplicar = 0.1

                            Case "SB", "SBB", "SBF"
                                mPorcenAplicar = 0

                            Case "SBA", "SBG"
                                mPorcenAplicar = 7.5

                            Case "SBD", "SBE"
                                mPorcenAplicar = 15
                        End Select

                        ' Only these four types count absences: F and S rows, P rows, and
                        ' incapacity rows between the cut-off dates. The dates are embedded as
                        ' dd/MM/yyyy text.
                        If mTRABAJADOR.TipoTrabajador.Trim = "SBA" Or mTRABAJADOR.TipoTrabajador.Trim = "SBD" Or mTRABAJADOR.TipoTrabajador.Trim = "SBE" Or mTRABAJADOR.TipoTrabajador.Trim = "SBG" Then

                            mCriterio = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                            mFALTAS_FP = gdtFALTAS.Select(mCriterio).Length

                            mCriterio = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='P')"
                            mFALTAS_P = gdtFALTAS.Select(mCriterio).Length

                            mCriterio = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            mINCAPACIDADES = gdtINCAPACIDADES.Select(mCriterio).Length

                            'cuando es reingreso cuenta los días desde la fecha de reingreso 
                            If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                                mDiasTransc = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, CDate(mTRABAJADOR.FechaBaja.Day & "/" & mTRABAJADOR.FechaBaja.Month & "/" & mTRABAJADOR.FechaBaja.Year)) + 1
                            Else
                                mDiasTransc = DateDiff(DateInterval.DayOfYear, mPERIODO.FechaInicial, CDate(mTRABAJADOR.FechaBaja.Day & "/" & mTRABAJADOR.FechaBaja.Month & "/" & mTRABAJADOR.FechaBaja.Year)) + 1
                            End If
                        End If

                        Select Case mTRABAJADOR.TipoTrabajador.Trim
                            Case "CA", "CB", "CC", "CE"
                                ' Example: SalarioMinimoDf 100 * PremioPuntualidadCp 0.1 * 30 / 2
                                ' = 150 for the half-month.
                                .Item("40").Total = mSalarioMinimoFrontera * gPARAMS02.PremioPuntualidadCp * 30 / 2

                            Case "CD"
                                .Item("40").Total = 0

                            Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                                .Item("40").Total = mSalarioMinimoFrontera * mPorcenAplicar * 30 / 2

                            ' Any F or S absence removes the premium, while P absences and
                            ' incapacities only reduce the paid days.
                            Case "SBA", "SBD", "SBE", "SBG"
                                ' CON FALTAS EL TRABAJADOR PIERDE EL PREMIO
                                If mFALTAS_FP > 0 Then
                                    .Item("40").Total = 0

                                Else
                                    If mFALTAS_P > 0 Or mINCAPACIDADES > 0 Then
                                        If mDiasTransc = 0 Then
                                            mDiasTransc = 15
                                        End If
                                        ' Daily share of the half amount times days less absences.
                                        ' Example: minimum 100 and factor 7.5 give 375, divided by
                                        ' 15 period days gives 25, times (10 - 2) gives 200. A day
                                        ' count of 0 is first replaced by 15.
                                        .Item("40").Total = ((mSalarioMinimo * mPorcenAplicar / 2) / mPERIODO.Dias) * (mDiasTransc - (mFALTAS_P + mINCAPACIDADES))
                                    Else
                                        If mDiasTransc = 0 Then
                                            ' With no absences and no day count, the full half
                                            ' amount is paid.
                                            .Item("40").Total = (mSalarioMinimo * mPorcenAplicar / 2)
                                        Else
                                            .Item("40").Total = ((mSalarioMinimo * mPorcenAplicar / 2) / mPERIODO.Dias) * (mDiasTransc)
                                        End If
                                    End If
                                End If
                        End Select

                        ' C types and the SA and SB group are prorated by paid days (DVIG + DIAS +
                        ' DPEND) over period days: 150 / 15 * 10 = 100.
                        If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "C" Then
                            .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                        Else
                            Select Case mTRABAJADOR.TipoTrabajador.Trim
                                Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                                    .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                                Case "SBA", "SBD", "SBE", "SBG"
                                    ' The four absence-based types are prorated again only when
                                    ' every count, including the day count, is 0.
                                    If mFALTAS_FP = 0 And mFALTAS_P = 0 And mINCAPACIDADES = 0 And mDiasTransc = 0 Then
                                        .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                                    End If
                            End Select
                        End If

                        ' No worked days means no premium, whatever the branches above computed.
                        If mTRABAJADOR.DiasTrabajados <= 0 Then
                            .Item("40").Total = 0
                        End If

                        ' The premium is fully taxable and feeds both PGR1 and PERC.
                        .Item("PGR1").Total += .Item("40").Total
                        .Item("PERC").Total += .Item("40").Total
                        .Item("40").Exento = 0
                        .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "41 PREMIO ASISTENCIA"
    ''' <summary>
    ''' Attendance premium with the same structure as p_40_PREMIO_PUNTUALIDAD_, using
    ''' PremioAsistenciaCp for C types. It differs in its capture rule and in the day count on
    ''' rehire.
    ''' </summary>
    Public Overrides Function p_41_PREMIO_ASISTENCIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mSalarioMinimo As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                    Dim mSalarioMinimoFrontera As Double = gPARAMS02.SalarioMinimoDf
                    Dim mImporte As Double
                    Dim mFALTAS_FP As Integer = 0
                    Dim mFALTAS_P As Integer = 0
                    Dim mINCAPACIDADES As Integer = 0
                    Dim mCriterio As String
                    Dim mDiasTransc As Integer = 0
                    Dim mPorcenAplicar As Double

                    ' If Capturado is set or Cap1 is nonzero, Cap1 is paid, even when Cap1 is 0
                    ' and Cap2 holds a value. Cap2 and then Cap3 are used only for an uncaptured
                    ' concept with Cap1 at 0.
                    If .Item("41").Cap1 <> 0 Or .Item("41").Capturado Then
                        .Item("41").Total = .Item("41").Cap1
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total

                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    Else

                        Select Case mTRABAJADOR.TipoTrabajador.Trim
                            Case "SA", "SAA", "SAB"
                                mPorcenAplicar = 0.1
                            Case "SB", "SBB", "SBF"
                                mPorcenAplicar = 0
                            Case "SBA", "SBG"
                                mPorcenAplicar = 7.5
                            Case "SBD", "SBE"
                                mPorcenAplicar = 15
                        End Select

                        If mTRABAJADOR.TipoTrabajador.Trim = "SBA" Or mTRABAJADOR.TipoTrabajador.Trim = "SBD" Or mTRABAJADOR.TipoTrabajador.Trim = "SBE" Or mTRABAJADOR.TipoTrabajador.Trim = "SBG" Then
                            mCriterio = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                            mFALTAS_FP = gdtFALTAS.Select(mCriterio).Length

                            mCriterio = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='P')"
                            mFALTAS_P = gdtFALTAS.Select(mCriterio).Length

                            mCriterio = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            mINCAPACIDADES = gdtINCAPACIDADES.Select(mCriterio).Length

                            'cuando es reingreso cuenta los días desde la fecha de reingreso 
                            If (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal) Then
                                ' Unlike p_40, a hire or rehire inside the period counts to the
                                ' period end, not the exit date. The other case still counts from
                                ' the period start to the exit date.
                                mDiasTransc = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaUltimoMov, mPERIODO.FechaFinal) + 1
                            Else
                                mDiasTransc = DateDiff(DateInterval.DayOfYear, mPERIODO.FechaInicial, CDate(mTRABAJADOR.FechaBaja.Day & "/" & mTRABAJADOR.FechaBaja.Month & "/" & mTRABAJADOR.FechaBaja.Year)) + 1
                            End If
                        End If

                        Select Case mTRABAJADOR.TipoTrabajador.Trim
                            Case "CA", "CB", "CC", "CE"
                                ' Example: SalarioMinimoDf 100 * PremioAsistenciaCp 0.1 * 30 / 2 =
                                ' 150.
                                .Item("41").Total = mSalarioMinimoFrontera * gPARAMS02.PremioAsistenciaCp * 30 / 2
                            Case "CD"
                                .Item("41").Total = 0
                            Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                                .Item("41").Total = mSalarioMinimoFrontera * mPorcenAplicar * 30 / 2
                            Case "SBA", "SBD", "SBE", "SBG"
                                ' con faltas pierde el premio 
                                If mFALTAS_FP > 0 Then
                                    .Item("41").Total = 0
                                Else
                                    If mFALTAS_P > 0 Or mINCAPACIDADES > 0 Then
                                        If mDiasTransc = 0 Then
                                            mDiasTransc = 15
                                        End If
                                        ' Example: minimum 100 and factor 15 give 750, divided by
                                        ' 15 days gives 50 per day, times (12 - 1) gives 550.
                                        .Item("41").Total = ((mSalarioMinimo * mPorcenAplicar / 2) / mPERIODO.Dias) * (mDiasTransc - (mFALTAS_P + mINCAPACIDADES))
                                    Else
                                        If mDiasTransc = 0 Then
                                            .Item("41").Total = (mSalarioMinimo * mPorcenAplicar / 2)
                                        Else
                                            .Item("41").Total = ((mSalarioMinimo * mPorcenAplicar / 2) / mPERIODO.Dias) * (mDiasTransc)
                                        End If
                                    End If
                                End If
                        End Select

                        ' Applies the same proration by paid days as the punctuality premium.
                        If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "C" Then
                            .Item("41").Total = .Item("41").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                        Else
                            Select Case mTRABAJADOR.TipoTrabajador.Trim
                                Case "SA", "SAA", "SAB", "SB", "SBB", "SBF"
                                    .Item("41").Total = .Item("41").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                                Case "SBA", "SBD", "SBE", "SBG"
                                    If mFALTAS_FP = 0 And mFALTAS_P = 0 And mINCAPACIDADES = 0 And mDiasTransc = 0 Then
                                        .Item("41").Total = .Item("41").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total)
                                    End If
                            End Select
                        End If
                        ' No worked days means no premium.
                        If mTRABAJADOR.DiasTrabajados <= 0 Then
                            .Item("41").Total = 0
                        End If
                        .Item("PGR1").Total += .Item("41").Total
                        .Item("PERC").Total += .Item("41").Total
                        .Item("41").Exento = 0
                        .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
#End Region

#Region "42_FONDO_AHORRO_"
    ''' <summary>
    ''' Savings-fund contribution. The percentage is FondoAhorroSp for the listed S types and
    ''' FondoAhorroCp for every other type. A half-month limit decides whether the fund follows
    ''' salary paid (01) or the limit prorated by DVIG; then parts from concepts 05 and 14 are
    ''' added. The result goes to 42, 67A and 67, fully exempt, and into EXEN;
    ''' d_71_DEVOLUCION_FONDO_AHORRO_ later doubles 67.
    ''' </summary>
    Public Overrides Function p_42_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mDVIAS, _DVIG As Integer
            Dim mLimiteFAH, mImpFondo_, mPorcentajeAplicable, mImporteReconocimiento_, mImporteApoyoOtrosConc As Double

            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        ' Limit: minimum wage * 30.4166 * 10 * 0.13, halved. A minimum of 100
                        ' gives 3954.16 / 2 = 1977.08.
                        mLimiteFAH = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                        mLimiteFAH /= 2
                        Dim Dias As Integer = mPERIODO.Dias
                        Dim DiasVigentes As Integer = CInt(.Item("DVIG").Total)
                        ' BUSCANDO EL PROCENTAJE QUE LE CORRESPONDE AL TRABAJADOR 

                        If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SAA" Or mTRABAJADOR.TipoTrabajador.Trim = "SAB" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Or mTRABAJADOR.TipoTrabajador.Trim = "SBA" Or mTRABAJADOR.TipoTrabajador.Trim = "SBB" _
                            Or mTRABAJADOR.TipoTrabajador.Trim = "SBC" Or mTRABAJADOR.TipoTrabajador.Trim = "SBD" Or mTRABAJADOR.TipoTrabajador.Trim = "SBE" Or mTRABAJADOR.TipoTrabajador.Trim = "SBF" Or mTRABAJADOR.TipoTrabajador.Trim = "SBG" Then
                            mPorcentajeAplicable = gPARAMS02.FondoAhorroSp
                        Else
                            mPorcentajeAplicable = gPARAMS02.FondoAhorroCp
                        End If

                        ' Test amount for the whole period: wage 500 * 15 days * 0.13 = 975, which
                        ' is under 1977.08.
                        mImpFondo_ = mTRABAJADOR.SueldoDiario * Dias * mPorcentajeAplicable

                        If mImpFondo_ <= mLimiteFAH Then
                            ' Under the limit, the fund is the percentage of salary actually paid:
                            ' 5000 * 0.13 = 650. Over it, the fund is the limit per day of a
                            ' 15-day half times DVIG.
                            mImpFondo_ = .Item("01").Total * mPorcentajeAplicable
                        Else
                            mImpFondo_ = mLimiteFAH / 15 * DiasVigentes
                        End If

                        ' Adds the percentage of concept 05. When that exceeds the limit, it
                        ' becomes the limit per period day times the days concept 05 represents
                        ' (05.Total / daily wage).
                        If .Item("05").Total >= 0 Then
                            mImporteApoyoOtrosConc = CDbl(.Item("05").Total * mPorcentajeAplicable)
                            If mImporteApoyoOtrosConc > mLimiteFAH Then
                                mImporteApoyoOtrosConc = (mLimiteFAH / Dias) * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                            End If
                        End If

                        ' Concept 14 adds the same percentage, with no limit.
                        If .Item("14").Total <> 0 Then mImporteReconocimiento_ = .Item("14").Total * mPorcentajeAplicable

                        mImpFondo_ += mImporteApoyoOtrosConc
                        mImpFondo_ += mImporteReconocimiento_

                        ' Worker type CE gets no fund, and 67, 67A and EXEN are left untouched in
                        ' that case.
                        If mTRABAJADOR.TipoTrabajador.Trim = "CE" Then
                            .Item("42").Total = 0
                            .Item("EX42").Total = 0
                        Else
                            ' Nothing goes to PGR1, since the whole amount is exempt.
                            .Item("42").Total = mImpFondo_
                            .Item("67A").Total = mImpFondo_
                            .Item("67").Total = mImpFondo_
                            .Item("EX42").Total = mImpFondo_
                            .Item("EXEN").Total += .Item("EX42").Total
                            .Item("42").Exento = mImpFondo_
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        End If

                    End With
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "45 DESPENSA"
    ''' <summary>
    ''' Grocery vouchers: a per-type multiple of the minimum wage, a percentage of salary, or a
    ''' per-day share for CB. The amount is capped at 15.2 minimum wages, prorated by days in the
    ''' month for S types, and rounded to whole units. It is then split into an exempt part (EX49)
    ''' and a taxable part (PGR1) and copied to 68.
    ''' </summary>
    Public Overrides Function p_45_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim mDVIAS, mDiasVigentes As Integer
            Dim mLimiteFAH, mImpFondo_, mPorcentajeAplicable, mImporteApoyoPIS, mApoyoOtrosConceptos As Double
            Dim mLimiteVales, mPorcApoyoVales, mSueldoDespensa, mSueldo_0_15, mSueldo_15_30, mSueldo_Nuevosi As Double
            Dim mSalarioMinimo As Double
            Dim mPorc_DES_15SAL As Double = 11.58
            Dim mPorc_DES_30SAL As Double = 12.13
            Dim mPorc_DES_DESCADO As Double = 12.13
            Dim mPorc_DES_DESCADOJI As Double = 12.13
            Dim mPorc_DES_DESCADOSI As Double = 12.13
            Dim mPorc_DES_LAVSECARCP As Double = 13.23

            Dim mPorc_DES_FALTAS_GA As Double = 14.33
            Dim mPorc_DES_FALTAS_ES As Double = 14.33
            Dim mPorc_DES_FALTAS_VU As Double = 14.33
            Dim mPorc_DES_FALTAS_SU As Double = 14.33
            Dim mDiasQuincena As Integer


            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        Dim DiasVigentes As Integer = CInt(.Item("DVIG").Total)

                        mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)
                        ' The monthly cap is rounded to a whole number: 100 * 15.2 = 1520.
                        mLimiteVales = mSalarioMinimo * 15.2
                        mLimiteVales = Math.Round(mLimiteVales, 0)


                        ' APOYO DE VALES
                        If .Item("45").Capturado Then
                            ' A captured Cap1 is used as is and skips the type rules, the cap and
                            ' the month proration; only the rounding and the exempt split apply.
                            If .Item("45").Cap1 <> 0 Then
                                mSueldoDespensa = .Item("45").Cap1
                            Else
                                mSueldoDespensa = 0
                            End If
                        Else

                            ' SA only gets a multiple in a month-end period. In any other period
                            ' SA stays at 0, because SA is also excluded from the percentage rule
                            ' below.
                            If (mTRABAJADOR.TipoTrabajador.Trim = "SA" And mPERIODO.IsMesFin) Then

                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_30SAL

                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SAA" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_FALTAS_GA
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SAB" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_DESCADO
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_15SAL
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBA" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_DESCADOJI
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBB" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_DESCADOSI
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBD" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_LAVSECARCP
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBE" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_FALTAS_ES
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBF" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_FALTAS_VU
                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "SBG" Then
                                mSueldoDespensa = mSalarioMinimo * mPorc_DES_FALTAS_SU
                            End If

                            If mTRABAJADOR.TipoTrabajador.Trim = "CE" Then
                                mSueldoDespensa = 0
                            End If

                            ' Types outside the S list, CB and CE use ValesDespensaCp of the
                            ' salary paid (01). mPorcApoyoVales is only set in this branch, so for
                            ' every other type the concept-05 part below is 0.
                            If mTRABAJADOR.TipoTrabajador.Trim <> "SA" And mTRABAJADOR.TipoTrabajador.Trim <> "SAA" And mTRABAJADOR.TipoTrabajador.Trim <> "SAB" And mTRABAJADOR.TipoTrabajador.Trim <> "SB" And mTRABAJADOR.TipoTrabajador.Trim <> "SBA" _
                            And mTRABAJADOR.TipoTrabajador.Trim <> "SBB" And mTRABAJADOR.TipoTrabajador.Trim <> "SBD" And mTRABAJADOR.TipoTrabajador.Trim <> "SBE" And mTRABAJADOR.TipoTrabajador.Trim <> "SBF" And mTRABAJADOR.TipoTrabajador.Trim <> "SBG" And mTRABAJADOR.TipoTrabajador.Trim <> "CB" And mTRABAJADOR.TipoTrabajador.Trim <> "CE" Then

                                ' BUSCANDO EL PROCENTAJE QUE LE CORRESPONDE AL TRABAJADOR 

                                mPorcApoyoVales = gPARAMS02.ValesDespensaCp
                                mSueldoDespensa = .Item("01").Total * mPorcApoyoVales


                            ElseIf mTRABAJADOR.TipoTrabajador.Trim = "CB" Then
                                ' CB gets the cap per day of a 15-day half times DVIG, e.g. 1520 /
                                ' 15 * 10 = 1013.33.
                                mSueldoDespensa = (mLimiteVales / 15) * DiasVigentes
                            End If

                            ' Every computed amount is cut back to the cap.
                            If mSueldoDespensa > mLimiteVales Then
                                mSueldoDespensa = mLimiteVales
                            End If

                            If .Item("05").Total >= 0 Then
                                mApoyoOtrosConceptos = CDbl(.Item("05").Total * mPorcApoyoVales)
                                If mApoyoOtrosConceptos > mLimiteVales Then
                                    ' A concept-05 part over the cap is replaced by the cap per
                                    ' DVIG day times the days concept 05 represents.
                                    mApoyoOtrosConceptos = (mLimiteVales / DiasVigentes) * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                                End If
                            End If

                            mSueldoDespensa += mApoyoOtrosConceptos


                            ' S types are prorated by the days from the 1st of the period's month
                            ' (or from the hire date if hired during the period) to the period
                            ' end, over the days in that month. Example: SB at 100 * 11.58 = 1158
                            ' for days 1 to 15 of a 30-day month gives 579.
                            If Mid(mTRABAJADOR.TipoTrabajador, 1, 1) = "S" Then
                                If mTRABAJADOR.FechaIngreso.Date < mPERIODO.FechaInicial.Date Then
                                    mDiasQuincena = DateDiff(DateInterval.DayOfYear, New Date(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month, 1), mPERIODO.FechaFinal) + 1
                                Else
                                    mDiasQuincena = DateDiff(DateInterval.DayOfYear, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                                End If
                                mSueldoDespensa = mSueldoDespensa / Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month) * mDiasQuincena
                            End If
                        End If


                        ' REDONDEANDO MONTO DE DESPENSA
                        If (mSueldoDespensa - Decimal.Truncate(mSueldoDespensa)) > 0.5 Then
                            mSueldoDespensa = Decimal.Add(Decimal.Truncate(mSueldoDespensa), Decimal.One)
                        Else
                            mSueldoDespensa = Decimal.Truncate(mSueldoDespensa)
                        End If


                        ' Concept 68 gets the same value; d_68_VALES_DESPENSA_ can override both
                        ' from a capture.
                        .Item("45").Total = mSueldoDespensa
                        .Item("68").Total = mSueldoDespensa

                        ' EXENTOS DE LA CANASTA ALIMENTARIA 
                        mLimiteVales = (mSalarioMinimo * 30.4 / 2)

                        ' Exempt limit: 100 × 30.4 / 2 = 1520. Only the excess goes to PGR1, and
                        ' the split is recorded on concept 45.
                        Dim mValesExentosCanasta As Double = IIf(.Item("45").Total <= mLimiteVales, .Item("45").Total, mLimiteVales)
                        ' EX49, not an EX45 entry, holds the voucher exemption that EXEN and PGR1
                        ' are derived from: 1800 against 1520 gives 1520 exempt and 280 taxable.
                        .Item("EX49").Total = mValesExentosCanasta

                        .Item("EXEN").Total += .Item("EX49").Total
                        .Item("PGR1").Total += .Item("45").Total - .Item("EX49").Total
                        .Item("45").Exento = mValesExentosCanasta
                        .Item("45").Gravado = .Item("45").Total - .Item("45").Exento


                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function
#End Region

#Region "51 ISR"
    ''' <summary>
    ''' Income tax on the monthly taxable base. A captured 51 takes the first nonzero of Cap1, Cap2
    ''' and Cap3 and mirrors it into IMP1. Otherwise PGR1, as accumulated by the perception
    ''' formulas, is looked up in the tax table; a positive result becomes 51 and a negative one
    ''' becomes a refund amount in 800. PGR2, the taxable aguinaldo, is not part of this base.
    ''' </summary>
    Public Overrides Function d_51_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mTRABAJADOR
                With mCONCEPTOS
                    Dim mDVIG_Q As Double = 0 'el total de dias del periodo
                    Dim mDvigPer As Double
                    Dim Break As Integer
                    If .Item("51").Capturado = True Then
                        ' LIBERACION DE DEPOSITOS EEUU PARA PENDIENTES 
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                        ' With all three Cap values at 0, 51 keeps its previous Total and IMP1
                        ' copies it.
                        .Item("IMP1").Total = .Item("51").Total
                    Else
                        ' Paid days of the period: worked, vacation and pending days. They are
                        ' used only to scale a captured PGR1.
                        mDvigPer = .Item("DVIG").Total + .Item("DIAS").Total + .Item("DPEND").Total



                        'ACUMULADOS_PERIODOS_ANTERIORES 
                        Dim mSumDIAS_PER_ANT As Double = mANUALES.Item("DVIG").AcumuladoMensual
                        Dim mSumDIAS_PER_ANT_PEND As Double = mANUALES.Item("DPEND").AcumuladoMensual
                        Dim mSumDIAS_PER_ANT_DESCANSO As Double = mANUALES.Item("DIAS").AcumuladoMensual

                        Dim mLimiteInferior_MENSUAL As Double

                        ' Both branches take PGR1 as it stands, so an uncaptured base is not
                        ' scaled to a month.
                        If mPERIODO.IsMesInicio Then
                            mLimiteInferior_MENSUAL = .Item("PGR1").Total
                        Else
                            mLimiteInferior_MENSUAL = .Item("PGR1").Total
                        End If

                        ' SE PERMITE LA CAPTURA DE PERCEPCIONES  -TOTAL GREAVADO   
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mLimiteInferior_MENSUAL = (.Item("PGR1").Total / mDvigPer) * 30.4166
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            mLimiteInferior_MENSUAL = (.Item("PGR1").Total / mDvigPer) * 30.4166
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            mLimiteInferior_MENSUAL = (.Item("PGR1").Total / mDvigPer) * 30.4166
                        End If

                        Dim mFI As CLS_TABLAS_IMPUESTOS

                        ' Fetches the table row for the base; its lower limit, fixed fee and
                        ' percentage drive the tax.
                        mFI = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mLimiteInferior_MENSUAL)


                        Dim mLimiteInferior As Double
                        Dim mCuotaFija As Double
                        Dim mPorcentaje As Double
                        With mFI
                            mLimiteInferior = .LimiteInferior
                            mCuotaFija = .CuotaFija
                            mPorcentaje = .Excedente / 100
                        End With

                        ' Tax is (base - lower limit) * rate + fixed fee. For a row with lower
                        ' limit 10000, fee 1000 and rate 20: 2166.64 * 0.2 + 1000 = 1433.33.
                        Dim mExcedente_MENSUAL As Double = (mLimiteInferior_MENSUAL - mLimiteInferior) * mPorcentaje
                        Dim mImpuestoDeterminadoMENSUAL As Double = mExcedente_MENSUAL + mCuotaFija

                        ' Recibiendo el monto del impuesto determinado
                        If mPERIODO.IsMesInicio Then
                            .Item("IMP1").Total = mImpuestoDeterminadoMENSUAL
                        Else
                            .Item("IMP1").Total = mImpuestoDeterminadoMENSUAL
                        End If

                        Dim mImporteIMP As Double = (.Item("IMP1").Total)


                        ' SUBSIDIOS
                        If mImporteIMP > 0 Then
                            .Item("51").Total = mImporteIMP
                            .Item("51A").Total = 0
                        Else
                            .Item("51").Total = 0
                            .Item("51A").Total = mImporteIMP
                        End If

                        ' A negative result ends as its positive amount in 800, and 51 and 51A are
                        ' both cleared; -120 gives 800 = 120.
                        If .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If

                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
#End Region

#Region "51B REGLAMENTO"
    ''' <summary>
    ''' Extra tax for aguinaldo (30) and vacation premium (21) when their Reglamento is 86. For
    ''' each, the taxable part is spread to a month and added to a 30-day salary base, and the tax
    ''' increase this causes gives a rate that is applied to the whole taxable part. Both results
    ''' are summed into 51B; the driver runs this after d_51_ISPT_.
    ''' </summary>
    Public Overrides Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Three separate tax objects keep the base result apart from the two raised bases. They
        ' are created before the Try.
        Dim mSysImp1 = New CLS_IMPUESTOS
        Dim mSysImp2 = New CLS_IMPUESTOS
        Dim mSysImp3 = New CLS_IMPUESTOS
        Try


            Dim mCOLCONC = mCONCEPTOS
            Dim mDIAS_MENSUALES = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            Dim mIMP_REGLAMENTO
            Dim mISR_TRAB

            Dim mDIAS400X As Double
            Dim mSueldoImpCOMI400X As Double
            Dim mISPT400X As Double
            Dim mISR_SUELDO As Double
            Dim mPorcImpuesto As Double
            Dim mImporteACargo As Double

            Dim mDIAS400 As Double
            Dim mSueldoImpCOMI400 As Double
            Dim mISPT400 As Double
            Dim mISR_COMISIONES As Double
            Dim mPorcImpuesto87 As Double
            Dim mImporteACargo87 As Double

            Dim mDiasSueldo As Double
            Dim mSueldoMes As Double

            ' CALCULANDO CON 30 DIAS PARA OBTENER TABLA MENSUAL DEL IMPUESTO 
            mDiasSueldo = mTRABAJADOR.SueldoDiario * 30

            ' OBTENER TABLA MENSUAL DE IMPUESTOS 
            mSysImp1.CalculoReglamento113_(mDiasSueldo)

            ' EXENTO msalariominimo anuaL 15 dias  - ptu15    -Aplica \a liq quincenal
            If mCOLCONC.Item("30").Reglamento = 86 Then
                ' Calculo reglamentario O SDI para PTU a Devengos no Exentos del Sueldo 

                Dim mDevengosNoExe = mCOLCONC.Item("30").Total - mCOLCONC.Item("EX30").Total

                ' OBTENER DIAS O A SUMAR PTU A SDI
                mDIAS400X = (mDevengosNoExe / 365) * 30.4

                ' SUMANDO LOS DIAS A SDI 
                mSueldoImpCOMI400X = mDiasSueldo + mDIAS400X

                ' EXENTO msalariominimo anuaL 15 dias  - ptu15    -Aplica \a liq quincenal
                mSysImp2.CalculoReglamento113_(mSueldoImpCOMI400X)

                ' difertencia 
                mISPT400X = mSysImp2.ISPT - mSysImp1.ISPT

                ' OBTENER EL % QUE LE CORRESPONDE 
                If mDIAS400X <> 0 Then
                    ' The extra tax per unit of the monthly share becomes the rate. Example:
                    ' taxable 668.03 gives 668.03 / 365 * 30.4 = 55.64; if the tax grows by 11.87,
                    ' the rate is 0.2133 and the charge is 668.03 * 0.2133 = 142.52.
                    mISR_SUELDO = mISPT400X / mDIAS400X
                    mImporteACargo = (mDevengosNoExe * mISR_SUELDO)
                Else
                    ' With no taxable part there is no added share, and this branch avoids
                    ' dividing by 0.
                    mImporteACargo = 0
                End If

            Else
                mImporteACargo = 0
            End If


            ' Same steps for the vacation premium, reading 21 and EX21 as left by
            ' p_21_PRIMA_VACACIONAL_PROPORCIONAL_.
            If mCOLCONC.Item("21").Reglamento = 86 Then

                ' Calculo reglamentario O SDI para PP a Devengos no Exentos del Sueldo 

                Dim mDevengosNoExe = mCOLCONC.Item("21").Total - mCOLCONC.Item("EX21").Total

                ' OBTENER DIAS O A SUMAR PTU A SDI
                mDIAS400 = (mDevengosNoExe / 365) * 30.4

                ' SUMANDO LOS DIAS A SDI 
                mSueldoImpCOMI400 = mDiasSueldo + mDIAS400

                ' EXENTO msalariominimo anuaL 15 dias  - ptu15    -Aplica \a liq quincenal
                mSysImp3.CalculoReglamento113_(mSueldoImpCOMI400)

                ' difertencia 
                mISPT400 = mSysImp3.ISPT - mSysImp1.ISPT

                ' OBTENER EL % QUE LE CORRESPONDE 
                If mDIAS400 <> 0 Then
                    mISR_COMISIONES = mISPT400 / mDIAS400
                    mImporteACargo87 = (mDevengosNoExe * mISR_COMISIONES)
                Else
                    mImporteACargo87 = 0

                End If
            Else
                mImporteACargo87 = 0
            End If

            ' A concept whose Reglamento is not 86 contributes 0 to the sum.
            mCOLCONC.Item("51B").Total = mImporteACargo + mImporteACargo87

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "51B REGLAMENTO PTU"
    ''' <summary>
    ''' Tax 51C on PGR3 at the worker's average monthly rate. The monthly salary uses the days in
    ''' the period's starting month, and its table tax divided by that salary gives the rate.
    ''' Example: 500 * 30 = 15000 with tax 2000 gives a rate of 0.1333, so PGR3 of 10000 gives 51C
    ''' of 1333.33.
    ''' </summary>
    Public Overrides Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mIMPUESTONUEVO As Double = 0
        Dim mSysImp1 = New CLS_IMPUESTOS
        Try


            Dim mCOLCONC = mCONCEPTOS
            ' Obteniendo el total de dias dle periodo
            Dim mDIAS_MENSUALES As Integer = System.DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
            ' Determinando el sueldo mensual del trabajador
            Dim mSueldoMENSUALPTU As Double = mTRABAJADOR.SueldoDiario * mDIAS_MENSUALES

            Dim mIMP_ANUAL_PTU As Double

            mSysImp1.CalculoReglamento113_(mSueldoMENSUALPTU)
            ' Obteniendo la tasa de impuesto anual aplicable a la SDI  
            mIMPUESTONUEVO = mSysImp1.ISPT / mSueldoMENSUALPTU

            ' CALCULO DEL IMPUESTO ANUAL DEL TRABAJADOR 
            mIMP_ANUAL_PTU = mCOLCONC.Item("PGR3").Total * mIMPUESTONUEVO

            ' RECALCULANDO GRAVADO ANUAL 
            mCOLCONC.Item("51C").Total = mIMP_ANUAL_PTU

        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "68 DESPENSA DEL MES"
    ''' <summary>
    ''' Monthly vouchers (68) follow concept 45. A captured nonzero Cap1 sets both 68 and 45, but
    ''' the exempt split that p_45_VALES_DESPENSA_ wrote is not recomputed. A captured Cap1 of 0
    ''' leaves 68 as it was.
    ''' </summary>
    Public Overrides Function d_68_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                If .Item("68").Capturado Then
                    If .Item("68").Cap1 <> 0 Then
                        .Item("68").Total = .Item("68").Cap1
                        .Item("45").Total = .Item("68").Cap1
                    End If
                Else
                    .Item("68").Total = .Item("45").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_68_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
#End Region


#Region "71 DEVOLUCION DEL FONDO"
    ''' <summary>
    ''' Savings-fund return, stored as a negative amount. The capture rule is the same as in p_41:
    ''' Capturado or a nonzero Cap1 pays Cap1. By default the return is twice the year's accumulated
    ''' 67 plus the accumulated 71, plus twice the current 67 written by p_42_FONDO_AHORRO_.
    ''' </summary>
    Public Function d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mACUMULADOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                If .Item("71").Cap1 <> 0 Or .Item("71").Capturado Then
                    .Item("71").Total = .Item("71").Cap1
                ElseIf .Item("71").Cap2 <> 0 Then
                    .Item("71").Total = .Item("71").Cap2
                ElseIf .Item("71").Cap3 <> 0 Then
                    .Item("71").Total = .Item("71").Cap3
                Else
                    ' TOTAL DE FONDO A CUBRIR
                    ' SE PAGA IMPORTE DE FONDO DE AHORRO DEL TRABAJADOR A LA FECHA NOS-FAH
                    .Item("71").Total = ((mACUMULADOS.Item("67").AcumuladoAnual * 2) + mACUMULADOS.Item("71").AcumuladoAnual)
                    ' Example: accumulated 67 of 3000, accumulated 71 of 0 and current 67 of 650
                    ' give 6000 + 1300 = 7300.
                    .Item("71").Total += (.Item("67").Total * 2)
                End If

                ' Any positive total is negated, so the example becomes -7300; a value that is
                ' already 0 or negative is kept.
                If .Item("71").Total > 0 Then
                    .Item("71").Total = .Item("71").Total * -1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_71_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
#End Region

#Region "CONCEPTOS_CONTROL_SISTEMA"

#Region "CONCEPTO DE CONTROL DIAS TRABAJADOR"
    ''' <summary>
    ''' Days worked in the period (DVIG), net of the vacation days in DIAS, so
    ''' c_DIAS_DIAS_VACACIONES_ must run first. A capture takes the first nonzero Cap value. With
    ''' PagoConfianza on, C types in a month-end period are normalised to a 15-day half.
    ''' </summary>
    Public Overrides Function c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            Dim _Dia, DiasCorridos As Integer
            Dim mDiasMes As Integer = 0
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        With .Item("DVIG")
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
                                If gPARAMS02.PagoConfianza Then

                                    If (mTRABAJADOR.TipoTrabajador.Trim = "CA" Or mTRABAJADOR.TipoTrabajador.Trim = "CB" Or mTRABAJADOR.TipoTrabajador.Trim = "CC" Or mTRABAJADOR.TipoTrabajador.Trim = "CD" Or mTRABAJADOR.TipoTrabajador.Trim = "CE") And mPERIODO.IsMesFin Then
                                        'CON total de dias del mes (Para comprobar ajuste de los dias)
                                        If (mPERIODO.Dias = 13 And mTRABAJADOR.DiasTrabajados = 13) Or (mPERIODO.Dias = 14 And mTRABAJADOR.DiasTrabajados = 14) Then
                                            mCONCEPTOS.Item("DVIG").Total = 15 - mCONCEPTOS.Item("DIAS").Total
                                        ElseIf mPERIODO.Dias >= 15 And mTRABAJADOR.DiasTrabajados > 15 Then
                                            mCONCEPTOS.Item("DVIG").Total = 15 - mCONCEPTOS.Item("DIAS").Total
                                        ElseIf mPERIODO.Dias <> 15 And mTRABAJADOR.DiasTrabajados > 0 Then
                                            ' Other partial counts are shifted by the gap to 15,
                                            ' each less DIAS: a 16-day period with 10 worked gives
                                            ' 10 - 1 = 9, and a 14-day period with 12 worked gives
                                            ' 13.
                                            mDiasMes = 15 - mPERIODO.Dias
                                            mCONCEPTOS.Item("DVIG").Total = (mTRABAJADOR.DiasTrabajados + mDiasMes) - mCONCEPTOS.Item("DIAS").Total
                                        Else
                                            ' Remaining cases, such as 15 worked in a 15-day
                                            ' period or no worked days at all, use DiasTrabajados
                                            ' less DIAS.
                                            mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DIAS").Total
                                        End If
                                    Else
                                        mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DIAS").Total
                                    End If

                                Else
                                    ' se toman dias  de la la hoja del trabajador
                                    mCONCEPTOS.Item("DVIG").Total = mTRABAJADOR.DiasTrabajados - mCONCEPTOS.Item("DIAS").Total
                                End If
                            End If

                        End With
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("c_DVIG_DIAS_TRABAJADOR_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "EXENTOS_INDEMINZACION_()"
    ''' <summary>
    ''' Delegates to EXENTOS_INDEMNIZACION_G_ and shows any exception it raises instead of passing
    ''' it on.
    ''' </summary>
    Public Function c_EXENTOS_INDEMNIZACION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            EXENTOS_INDEMNIZACION_G_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("c_EXENTOS_INDEMNIZACION_ : " & ex.Message)
        End Try
    End Function
#End Region
#End Region

    ''' <summary>
    ''' Returns the most recent anniversary before now, built from the hire date's day and month:
    ''' this year's date if today is at least a whole day past it, otherwise the previous year's. 29
    ''' February becomes 28 February in a non-leap year. The result depends on the system clock, not
    ''' on the settlement, so callers step back a year when the exit is earlier.
    ''' </summary>
    Private Function fnUltimoAniversario(FechaIngreso As Date) As Date

        Dim NuevoAnio As String
        Dim DiaAniversario As Integer
        Dim Mes As Date
        Dim Dia As Date

        Dim mMesAniversario As Integer = FechaIngreso.Month
        Dim mDiaAniversario As Integer = FechaIngreso.Day

        If mMesAniversario = 2 And mDiaAniversario = 29 Then
            If Not DateTime.IsLeapYear(Date.Now.Year) Then
                DiaAniversario = mDiaAniversario - 1
                ' The date is built as day/month/year text and parsed by Convert.ToDateTime under
                ' the current culture, so it is read correctly only where the culture puts the day
                ' first.
                NuevoAnio = DiaAniversario & "/" & mMesAniversario & "/" & Date.Now.Year.ToString()
            Else
                DiaAniversario = mDiaAniversario
                NuevoAnio = DiaAniversario & "/" & mMesAniversario & "/" & Date.Now.Year.ToString()
            End If
        Else
            DiaAniversario = mDiaAniversario
            NuevoAnio = mDiaAniversario & "/" & mMesAniversario & "/" & Date.Now.Year.ToString()
        End If

        Mes = Convert.ToDateTime(NuevoAnio)

        ' DateDiff in days truncates the span to whole days, so on the anniversary itself it gives
        ' 0 and the previous year is used. Example: hired 29 Feb 2016, today 10 Jan 2024: 29 Feb
        ' 2024 is still ahead, so the result is 28 Feb 2023.
        If DateDiff(DateInterval.Day, Mes, Date.Now) > 0 Then
            fnUltimoAniversario = Mes
        Else
            If mMesAniversario = 2 And mDiaAniversario = 29 Then
                If Not DateTime.IsLeapYear(Date.Now.Year - 1) Then
                    DiaAniversario = mDiaAniversario - 1
                    NuevoAnio = DiaAniversario & "/" & mMesAniversario & "/" & Date.Now.Year - 1
                Else
                    DiaAniversario = mDiaAniversario
                    NuevoAnio = DiaAniversario & "/" & mMesAniversario & "/" & Date.Now.Year - 1
                End If

            Else
                DiaAniversario = mDiaAniversario
                NuevoAnio = mDiaAniversario & "/" & mMesAniversario & "/" & Date.Now.Year - 1
            End If

            Dia = Convert.ToDateTime(NuevoAnio)
            fnUltimoAniversario = Dia
        End If

    End Function


#Region "FINIQUITOS"
    ''' <summary>
    ''' Runs a settlement in a fixed order, and later steps read totals written by earlier ones.
    ''' Each step catches its own exceptions and only shows a message box. A failing step therefore
    ''' does not stop the run: later steps go on with that concept partly set or holding its
    ''' previous values. An error that d_52_IMSS_ passes on is shown and passed on to the caller.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS, mFINIQUITO As FINIQUITOS.CLS_FINIQUITO, LiqPrestamos As Boolean)

        Try


            ' PERCEPCIONES
            mPERIODO.FechaFinal = mFINIQUITO.FechaBaja
            ' FechaFinal was set to the exit date just above, so every formula below reads the
            ' exit date as the period end. DIAS is computed first because c_DVIG_DIAS_TRABAJADOR_
            ' subtracts it.
            c_DIAS_DIAS_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_DVIG_DIAS_TRABAJADOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DIAS_AUSENTISMO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DDESC_DIAS_DESCANSO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINCAP_DIAS_INCAPACIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Salary runs after the day counters; a captured salary Cap1 then replaces DVIG for
            ' every step that follows.
            p_01_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_03_COMISIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_BONO_COEJ_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_05_DIAS_PENDIENTES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_10_HORAS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)
            p_12_CUARTOS_EXTRAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_13_INCENTIVOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_14_RETROACTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_15_TURNOS_DOBLES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16_COMPENSACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_16A_COMPENSACION_POR_RETIRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_20_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' The proportional vacation overwrites 20A after the base-class vacation formula, and
            ' the premium right after it reads 20A.
            p_20_VACACIONES_prop_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_21_PRIMA_VACACIONAL_PROPORCIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_22_RECONOCIMIENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_AYUDA_TRANSPORTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_25_GARANTIA_COMPENSAT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_AYUDA_RENTA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_30_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Both indemnities run before p_33, which rewrites Antiguedad, so 32A uses the
            ' seniority the worker was loaded with.
            p_32_INDEMNIZACION_90DIAS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_32A_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_33_PRIMA_ANTIGUEDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_45_VALES_DESPENSA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_46_SUBSIDIO_POR_INCAP_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' The exempt split needs 32, 32A and 33 complete and the seniority as updated by p_33.
            c_EX32_EXENTOS_INDEMINZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Runs after every perception formula has added to PGR1 and EXEN.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' PROCESOS PARA VER SI EXISTE SALDO FAVORABLE EN IMPUESTOS O A FAVOR DEL TRABAJADOR
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")


            ' DEDUCCIONES
            d_51_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)      'mSaldos del impuesto
            ' Reads 30 with EX30 and 21 with EX21 as left by p_30 and p_21 earlier in this run.
            d_51x_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)   'PTU > SDI  - ESTO DEBE SER PRIMERO AQUI 
            d_51xx_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_52_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_53_CUOTA_SINDICAL_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_54_COMEDOR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_55_ANTICIPO_SUELDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_60_PRESTAMO_CAJA_CHICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_61_SEG_VIDA_CONFI_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_62_CAJA_DE_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            d_63_PRESTAMO_CAJA_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_64_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_65_CREDITO_INFONAVIT_F_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_65A_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_65B_AJUSTE_CREDITO_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_69_OTRAS_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            d_70_CxC_EMPLEADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)

            ' The fund return reads 67 as written by p_42_FONDO_AHORRO_ earlier in this run.
            d_71_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            d_72_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_73_TARJETA_SALUD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_74_AJUSTE_ISPT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_75_AJUSTE_CRED_SALARIO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_76_SEGURO_VIDA_ZURICH_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_77_GASTOS_FUNERARIOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_80_FINIQUITOS_PAGADOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' c_PERC_PERCEPCIONES_ is called a second time here, after every deduction formula has
            ' run.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            c_CHEQ_NOMINA_ELECTRONICA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_TOTA_NOMINA_EN_EFECTIVO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' APARTADOS 
            mPERIODO.Dias = DateDiff(DateInterval.Day, mPERIODO.FechaInicial, mFINIQUITO.FechaBaja) + 1

            ' mPERIODO.Dias was just reset to the inclusive count from period start to exit (1 to
            ' 10 June gives 10). The provisions use that count, while the formulas above used the
            ' earlier value.
            c_PIMSP_PROVISION_IMSS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_PROVISION_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PROAG_PROVISION_AGUINALDO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROPV_PROVISION_PRIMA_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PROVAC_PROVISION_VACACIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_SAR_PROVISION_SAR_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception

            MessageBox.Show("CLS_FLAMENCO_fin.ProcesarCalculoFiniquito : " & ex.Message)
            ' Throw without an argument rethrows the same exception, with its stack trace, after
            ' the message has been shown.
            Throw
        End Try
    End Sub
#End Region
End Class
