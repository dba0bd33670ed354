' Computes the payroll concepts 32A through 44A. These are gratuities, seniority premium,
' punctuality and attendance premiums, and savings fund contributions and settlements. Each method
' reads and writes entries of a concept collection keyed by code strings, using worker, period,
' settlement and balance data plus the global parameters in gPARAMS02. The usual pattern is that a
' manually captured concept takes its total from its capture fields, and otherwise the total is
' derived. Several methods feed shared accumulators (PGR2, PSGR, EX42, EX44), and they read
' concepts such as 01, 05, 20, 06B, SUNE and the day counts, so those must be computed before
' these run. Errors are shown in a message box and the concept keeps whatever was written before
' the failure.
Imports NORVEVO.DAOs.Casting
Imports NORVEVO.DBProvider
Imports NORVEVO.ESPIRIT.DataBase
Imports NORVEVO.ESPIRIT.MOD_GLOBAL

Imports System.Math
Imports System.Convert
Imports NORVEVO.UtilsWinFormStyles

Imports LORVAVEX.ESPIRIT.MODULE_INTERFACE_CREATOR

Imports NORVEVO
Imports NORVEVO.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.PAGOS
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports LORVAVEX.ESPIRIT.CALCULO.AGUINALDO
Imports LORVAVEX.ESPIRIT.CALCULO.PTU
Imports LORVAVEX.ESPIRIT.CALCULO.GRATIFICACION
Imports LORVAVEX.ESPIRIT.CALCULO.ISPT

Partial Public Class CLS_PELDADOR
    Implements I_FORMULARIO

    'CALCULO DE GRATIFICACIO 2% (Cuando se le da al final de año o por liquidación)
    Public Function p_32A_Gratificacion20(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        ' Captured values are tried in order: Cap1 is a number of days paid at the daily salary,
        ' while Cap2 and Cap3 are taken as amounts; if all three are zero the total is zero.
        Try
            With mCONCEPTOS("32A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Derived case: Cap1 becomes AntiguedadDias/365 times Antiguedad*365, and the
                    ' total is that figure times the daily salary. For example, 730 days and
                    ' Antiguedad 2 give 2 * 730 = 1460, and a salary of 200 gives 292000.
                    mCONCEPTOS("32A").Cap1 = mFINIQUITO.AntiguedadDias / 365 * (mTRABAJADOR.Antiguedad * 365)
                    mCONCEPTOS("32A").Total = mTRABAJADOR.SueldoDiario * (mFINIQUITO.AntiguedadDias / 365) * (mTRABAJADOR.Antiguedad * 365)
                End If
            End With
        Catch ex As Exception
            ' On an exception the message is shown and the concept keeps any partial values
            ' already written.
            MessageBox.Show("p_32A_Gratificacion20 : " & ex.Message)
        End Try
    End Function

    'CALCULO DE GRATIFICACIO TOTAL DE RETIRO (La mísma que se da por el Sat)
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Only a captured 32B is touched here, and its total is always Cap1 with no fallback to
        ' Cap2 or Cap3; an uncaptured 32B keeps its previous total.
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    'Calculo prima de Antiguedad de Trabajadores por Retiro Fiscal
    Public Function p_33_PrimaAntiguedad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try
            ' The daily cap base is the UMA when the concept's AplicaUma is "SI", otherwise the
            ' minimum wage; the salary used below is limited to twice this base.
            Dim lngCuota As Double = IIf(mCONCEPTOS("33").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS("33")

                If .Capturado Then
                    If .Cap1 <> 0 Then
                        ' With a base of 100 and a salary of 250, the salary exceeds the 200 cap,
                        ' so the total is Cap1 * 200 instead of Cap1 * 250.
                        If mTRABAJADOR.SueldoDiario > lngCuota * 2 Then
                            .Total = .Cap1 * (lngCuota * 2)
                        Else
                            .Total = .Cap1 * mTRABAJADOR.SueldoDiario
                        End If
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If
                Else
                    ' Derived case: the total is min(salary, 2 * base) times the settlement's
                    ' PrimaAntiguedad times Antiguedad, and Cap1 records PrimaAntiguedad in both
                    ' branches. For example, salary 150, base 100, PrimaAntiguedad 12 and
                    ' Antiguedad 3 give 150 * 12 * 3 = 5400.
                    If mTRABAJADOR.SueldoDiario > lngCuota * 2 Then
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = ((lngCuota * 2) * (mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad)
                    Else
                        .Cap1 = mFINIQUITO.PrimaAntiguedad
                        .Total = (mTRABAJADOR.SueldoDiario * (mFINIQUITO.PrimaAntiguedad) * mTRABAJADOR.Antiguedad)
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_33_PrimaAntiguedad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured precedence here is Cap1, then Cap2, then zero; Cap3 is ignored. Unlike
    ''' p_32B_GRATIF_RETIRO_FIN_, this method also feeds PGR2 and sets the tax split.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS("32B").Capturado Then
                    If mCONCEPTOS("32B").Cap1 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1
                    ElseIf mCONCEPTOS("32B").Cap2 <> 0 Then
                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2
                    Else
                        mCONCEPTOS("32B").Total = 0
                    End If
                End If
                ' Uses += rather than assignment, so PGR2 collects the 32B total on top of
                ' whatever it already holds, whether or not 32B was captured.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS("32B").Exento = 0
                ' With Exento forced to zero, the whole 32B total is taxable.
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Builds two amounts before choosing a total: the days counted from six day-count concepts,
    ''' and a base of concepts 01+05+20+06B minus the salary for those days. For example, salary
    ''' 200, one counted day and concepts summing to 3000 give a base of 2800.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lngCuota As Double, dblDiasTrab As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    'Dias Laborados
                    dblDiasTrab = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIASS").Total

                    'Sueldo Ganado
                    Dim TotalNomina As Double, lngSueldoGanado As Double = .SueldoDiario * dblDiasTrab

                    'Sueldo Base en el periodo
                    TotalNomina = (mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total + mCONCEPTOS("06B").Total)
                    TotalNomina -= lngSueldoGanado

                    ' A captured 40 takes Cap1 directly and skips every eligibility rule below.
                    If mCONCEPTOS("40").Capturado Then
                        mCONCEPTOS("40").Total = mCONCEPTOS("40").Cap1
                    Else
                        ' Trab_p_punt is a comma-delimited list of worker keys. Wrapping the key
                        ' in commas matches whole entries only, so key "12" does not match an
                        ' entry "123". Exiting here skips the Exento/Gravado update, leaving
                        ' concept 40 as it was.
                        If InStr(gPARAMS02.Trab_p_punt, "," & .Clave.Trim & ",") <> 0 Then
                            Exit Function
                        Else
                            'Cuando Trabajador no falta
                            If mCONCEPTOS("SUNE").Total > 0 Then
                                ' Payroll types "4" and "5" never get the derived premium, nor do
                                ' salaries at or below the minimum wage.
                                If (.ClaveTipoNomina.Trim <> "4" And .ClaveTipoNomina.Trim <> "5") Then
                                    If .SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                                        lngCuota = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        'Porcentaje variable
                                        If .CategoriaFactor = "C" Then
                                            ' For category "C", a non-zero fixed amount Cc wins
                                            ' over the rate Cp. If both are zero, or any condition
                                            ' above fails, Total is not reset and keeps its prior
                                            ' value.
                                            If gPARAMS02.PremioPuntualidadCc <> 0 Then 'Suma
                                                mCONCEPTOS("40").Total = gPARAMS02.PremioPuntualidadCc
                                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                                ' The rate applies to the base built above, e.g.
                                                ' 2800 * 0.1 = 280.
                                                mCONCEPTOS("40").Total = (TotalNomina) * gPARAMS02.PremioPuntualidadCp
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The premium is always fully taxable, whether captured or derived.
                    mCONCEPTOS("40").Exento = 0
                    mCONCEPTOS("40").Gravado = mCONCEPTOS("40").Total - mCONCEPTOS("40").Exento
                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

    '40A DIAS SENCILLO - TOTAL DE DIAS DEL PERIODO > (FALTAS,INCACITADO Y PENDIENTES)
    Public Function p_40A_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Here TotalNomina is a day count, not money: days from DVIG+DICG+DVAC+DPEND minus the
        ' DAUS+DIPE+DIASS days. For example, 15 and 1 give 14 days.
        Dim lngCuota As Double, dblDiasTrab As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    dblDiasTrab = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIASS").Total
                    Dim TotalNomina As Double = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total) - dblDiasTrab
                    'Sueldo Ganado
                    Dim lngSueldoGanado As Double = .SueldoDiario * dblDiasTrab

                    'Sueldo Base en el periodo
                    If mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("06B").Total > 0 Then
                    End If

                    ' A captured 40A takes Cap1 directly.
                    If mCONCEPTOS("40A").Capturado Then
                        mCONCEPTOS("40A").Total = mCONCEPTOS("40A").Cap1
                    Else
                        ' Same whole-entry match against the punctuality exclusion list as p_40; a
                        ' listed worker exits without touching 40A.
                        If InStr(gPARAMS02.Trab_p_punt, "," & .Clave.Trim & ",") <> 0 Then
                            Exit Function
                        Else
                            '0204A/Pediatría No Médicos
                            '0204D/Imagen No Medicos
                            '0202,0203/Medico Gineco
                            '0204C/Anestesia No Médico
                            '1103,1104 Médico Transitorios Suplencias
                            '0319B,0319C Piso Alto Pensión Hombres y Mujeres
                            '0204B/Urgencias No Médicos
                            If .CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0203,0204C,1103,1104,0319B,0319C,0204B,", "," & .ClavePuesto.Trim & ",") > 0 Then
                                ' Only category "S" workers whose position key is in the fixed
                                ' list qualify. The fixed amount Sc is prorated over the period's
                                ' days, e.g. Sc 300, 15 period days and 14 counted days give 300 /
                                ' 15 * 14 = 280.
                                mCONCEPTOS("40A").Total = (gPARAMS02.PremioPuntualidadSc / mPERIODO.Dias) * TotalNomina
                            End If
                            ' Checked after the proration so it overrides it: any DAUS or DIASS
                            ' days forfeit the whole premium, even though those days were already
                            ' subtracted above.
                            If mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIASS").Total > 0 Then
                                mCONCEPTOS("40A").Total = 0
                            End If
                        End If
                    End If

                    ' Fully taxable in every branch.
                    mCONCEPTOS("40A").Exento = 0
                    mCONCEPTOS("40A").Gravado = mCONCEPTOS("40A").Total - mCONCEPTOS("40A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40A_PREMIO_PUNTUALIDAD_: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_40_PREMIO_PUNTUALIDAD_ step by step, but for attendance: it uses the Trab_p_asis
    ''' exclusion list and the PremioAsistenciaCc/Cp parameters. The base is 01+05+20+06B minus the
    ''' salary for the six counted day concepts.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim lngCuota As Double, dblDiasTrab As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    'Dias Laborados
                    dblDiasTrab = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIAST").Total + mCONCEPTOS("DINCAP").Total + mCONCEPTOS("DIASM").Total + mCONCEPTOS("DIASS").Total

                    'Sueldo Ganado
                    Dim TotalNomina As Double, lngSueldoGanado As Double = .SueldoDiario * dblDiasTrab

                    'Sueldo Base en el periodo
                    TotalNomina = (mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("20").Total + mCONCEPTOS("06B").Total)
                    TotalNomina -= lngSueldoGanado

                    If mCONCEPTOS("41").Capturado Then
                        mCONCEPTOS("41").Total = mCONCEPTOS("41").Cap1
                    Else
                        ' A listed worker exits before the tax split, leaving concept 41
                        ' unchanged.
                        If InStr(gPARAMS02.Trab_p_asis, "," & .Clave.Trim & ",") <> 0 Then
                            Exit Function
                        Else
                            'Cuando Trabajador no falta
                            If mCONCEPTOS("SUNE").Total > 0 Then
                                If (.ClaveTipoNomina.Trim <> "4" And .ClaveTipoNomina.Trim <> "5") Then
                                    If .SueldoDiario > gPARAMS02.SalarioMinimoDf Then
                                        lngCuota = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                        'Porcentaje variable
                                        If .CategoriaFactor = "C" Then
                                            If gPARAMS02.PremioAsistenciaCc <> 0 Then 'Suma
                                                mCONCEPTOS("41").Total = gPARAMS02.PremioAsistenciaCc
                                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                                ' The rate is applied to the base, e.g. a base of
                                                ' 2800 at 0.05 gives 140. If both Cc and Cp are
                                                ' zero, Total keeps its previous value.
                                                mCONCEPTOS("41").Total = (TotalNomina) * gPARAMS02.PremioAsistenciaCp
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Fully taxable.
                    mCONCEPTOS("41").Exento = 0
                    mCONCEPTOS("41").Gravado = mCONCEPTOS("41").Total - mCONCEPTOS("41").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try

    End Function

    '41A DIAS SENCILLO - TOTAL DE DIAS DEL PERIODO > (FALTAS,INCACITADO Y PENDIENTES)
    Public Function p_41A_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Mirrors p_40A_PREMIO_PUNTUALIDAD_ for attendance: the day-count base and the position
        ' list are the same, and Sc comes from PremioAsistenciaSc.
        Dim lngCuota As Double, dblDiasTrab As Double
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    dblDiasTrab = mCONCEPTOS("DAUS").Total + mCONCEPTOS("DIPE").Total + mCONCEPTOS("DIASS").Total
                    Dim TotalNomina As Double = (mCONCEPTOS("DVIG").Total + mCONCEPTOS("DICG").Total + mCONCEPTOS("DVAC").Total + mCONCEPTOS("DPEND").Total) - dblDiasTrab
                    'Sueldo Ganado
                    Dim lngSueldoGanado As Double = .SueldoDiario * dblDiasTrab

                    'Sueldo Base en el periodo
                    If mCONCEPTOS("01").Total + mCONCEPTOS("05").Total + mCONCEPTOS("06B").Total > 0 Then
                    End If

                    If mCONCEPTOS("41A").Capturado Then
                        mCONCEPTOS("41A").Total = mCONCEPTOS("41A").Cap1
                    Else
                        ' Listed in Trab_p_asis means no derived premium and no change to concept
                        ' 41A.
                        If InStr(gPARAMS02.Trab_p_asis, "," & .Clave.Trim & ",") <> 0 Then
                            Exit Function
                        Else
                            '0204A/Pediatría No Médicos
                            '0204D/Imagen No Medicos
                            '0202,0203/Medico Gineco
                            '0204C/Anestesia No Médico
                            '1103,1104 Médico Transitorios Suplencias
                            '0319B,0319C Piso Alto Pensión Hombres y Mujeres
                            '0204B/Urgencias No Médicos
                            If .CategoriaFactor = "S" And InStr(",0319F,0204A,0204D,0202,0203,0204C,1103,1104,0319B,0319C,0204B,", "," & .ClavePuesto.Trim & ",") > 0 Then
                                ' Prorated like 40A, e.g. Sc 300, 15 period days and 14 counted
                                ' days give 280. Unlike 40A, there is no later check that zeroes
                                ' the premium when DAUS or DIASS days exist; those days only
                                ' reduce the count.
                                mCONCEPTOS("41A").Total = (gPARAMS02.PremioAsistenciaSc / mPERIODO.Dias) * TotalNomina
                            End If
                        End If
                    End If

                    ' Fully taxable.
                    mCONCEPTOS("41A").Exento = 0
                    mCONCEPTOS("41A").Gravado = mCONCEPTOS("41A").Total - mCONCEPTOS("41A").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_: " & ex.Message)
        End Try
    End Function

    '42. FONDO DE AHORRO
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the savings fund contribution (42) along with its exempt part and its taxable
        ' remainder. Exempt room is tracked against the year's accumulated EX42 in mANUALES.
        Dim dblExz As Double, dblINT As Double, dblComparativo42 As Double
        Try
            Dim lngCuota As Double
            With mTRABAJADOR
                With mCONCEPTOS
                    ' Two bases are chosen separately: lngCuota, from AplicaUma = "SI", limits the
                    ' contribution, and lngCuota2, from the Exento_UMA flag, limits the exempt
                    ' amount.
                    lngCuota = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim lngCuota2 As Double = IIf(mCONCEPTOS("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    Dim dblDias As Double = mPERIODO.Dias
                    Dim dblGanados As Double = 0
                    ' dblGanados is zero, so dblDGA is just the DVIG+DVAC+DICG days.
                    Dim dblDGA As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total - dblGanados
                    Dim TotalNomina As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total
                    ' The contribution cap is 13% of ten 30-day bases, prorated by days. A base of
                    ' 100 gives 3900, and 3900 / 30 * 15 days = 1950.
                    dblINT = lngCuota * 30 * 10 * 0.13
                    dblINT = dblINT / 30 * dblDGA

                    ' Remaining exempt room is the same 13% figure on lngCuota2 minus the
                    ' accumulated EX42, clamped at zero. For example, 3900 - 3000 = 900, while
                    ' 3900 - 4200 gives 0.
                    dblExz = (lngCuota2 * 30 * 10 * 0.13) - mANUALES("EX42").AcumuladoMensual
                    If dblExz <= 0 Then
                        dblExz = 0
                    Else
                        dblExz = dblExz
                    End If

                    Dim lngTotal As Double
                    Dim dblFA As Double
                    ' A captured 42 uses Cap1 without the contribution cap; only its exempt part
                    ' is limited to the remaining room.
                    If mCONCEPTOS("42").Capturado Then
                        lngTotal = mCONCEPTOS("42").Cap1
                        If lngTotal > dblExz Then
                            mCONCEPTOS("42").Exento = dblExz
                        Else
                            mCONCEPTOS("42").Exento = lngTotal
                        End If
                    Else
                        ' Workers whose department or position key appears in the no-fund lists
                        ' exit here, leaving 42, EX42 and PSGR untouched.
                        If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        ' The first character "S" of TipoTrabajador selects the FondoAhorroSp
                        ' rate; any other value selects FondoAhorroCp.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            dblFA = gPARAMS02.FondoAhorroSp
                        Else
                            dblFA = gPARAMS02.FondoAhorroCp
                        End If

                        ' The rate applies to concepts 01+14+20+06B. For example, 3000 at 0.13
                        ' gives 390.
                        lngTotal = ((mCONCEPTOS("01").Total + mCONCEPTOS("14").Total + mCONCEPTOS("20").Total + mCONCEPTOS("06B").Total) - dblGanados) * dblFA

                        ' Concept 05 adds at the same rate when it is non-negative; a negative 05
                        ' adds nothing, since dblComparativo42 stays zero.
                        If mCONCEPTOS("05").Total >= 0 Then
                            dblComparativo42 = (mCONCEPTOS("05").Total * dblFA)
                        End If
                        lngTotal += dblComparativo42

                        'Entra directo al 13% , se eliminan los porcentajes
                        If lngTotal > dblINT Then lngTotal = dblINT

                        ' Exempt is the smaller of the contribution and the remaining room, e.g.
                        ' min(1200, 900) = 900.
                        If lngTotal > dblExz Then
                            mCONCEPTOS("42").Exento = dblExz
                        Else
                            mCONCEPTOS("42").Exento = lngTotal
                        End If
                    End If
                    ' EX42 receives this period's exempt part, and PSGR accumulates only the
                    ' taxable remainder, e.g. 1200 - 900 adds 300.
                    mCONCEPTOS("42").Total = lngTotal
                    mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                    mCONCEPTOS("PSGR").Total += mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total 'Se resta la parte Exenta (DEVOLUCION)
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the fund interest from captured values (Cap1, then Cap2, then Cap3, else zero); an
    ''' uncaptured 42A keeps its previous total.
    ''' </summary>
    Public Function p_42A_INT_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("42A").Capturado Then
                    If .Item("42A").Cap1 <> 0 Then
                        .Item("42A").Total = .Item("42A").Cap1
                    ElseIf .Item("42A").Cap2 <> 0 Then
                        .Item("42A").Total = .Item("42A").Cap2
                    ElseIf .Item("42A").Cap3 <> 0 Then
                        .Item("42A").Total = .Item("42A").Cap3
                    Else
                        .Item("42A").Total = 0
                    End If
                End If
                ' Assigns rather than adds, so when this runs after p_42_FONDO_AHORRO_ it replaces
                ' the exempt amount that method stored in EX42.
                .Item("EX42").Total = .Item("42A").Total
                ' The interest is treated as fully exempt, with nothing taxable.
                .Item("42A").Exento = .Item("42A").Total
                .Item("42A").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_INT_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    '43
    Public Function p_43_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Computes concept 43, a savings fund amount that is fully taxable, limited to half of the
        ' 13% ten-base figure.
        Dim lngCuota As Double, dblFA As Double, dblINT As Double
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    lngCuota = IIf(mCONCEPTOS("43").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    Dim lngCuota2 As Double = IIf(mCONCEPTOS("43").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    ' With a base of 100 the cap is 100 * 30 * 10 * 0.13 / 2 = 1950, and unlike
                    ' p_42 it is not prorated by days.
                    dblFA = lngCuota * 30 * 10 * 0.13
                    dblFA = dblFA / 2
                    dblINT = lngCuota2 * 30 * 10 * 0.13
                    If dblINT <= 0 Then
                        dblINT = 0
                    End If

                    Dim dblDias As Double = mPERIODO.Dias
                    Dim dblDiasTrab As Double = .Item("DAUS").Total + .Item("DIPE").Total + .Item("DIAST").Total + .Item("DINCAP").Total + .Item("DIASM").Total + .Item("DIASS").Total
                    Dim dblGanados As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total
                    Dim TotalNomina As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DICG").Total
                    ' Among the day figures, only the six counted day concepts feed the total,
                    ' through this earned salary.
                    Dim dblSueldoGanado As Double = mTRABAJADOR.SueldoDiario * dblDiasTrab
                    Dim lngTotal As Double
                    Dim lngTF As Double
                    ' A captured 43 takes Cap1 without the cap.
                    If mCONCEPTOS("43").Capturado Then
                        lngTotal = mCONCEPTOS("43").Cap1
                    Else
                        ' Exclusion from either the punctuality list or the attendance list, or
                        ' from the no-fund department or position lists, exits with 43 unchanged.
                        If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then Exit Function

                        If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then
                            Exit Function
                        End If
                        If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        'Si no gana Sueldo Quincenal su Fondo de Ahorro es cero
                        If mCONCEPTOS("SUNE").Total > 0 Then
                            ' Both branches give 0.13, so every worker type contributes at 13%.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                lngTF = 0.13
                            Else
                                lngTF = 0.13
                            End If
                            ' The base is 01+14+20+06B minus the earned salary for counted days,
                            ' e.g. (3000 - 200) * 0.13 = 364, plus 13% of a non-negative 05, then
                            ' capped. If SUNE is not positive, lngTotal stays at its default of
                            ' zero.
                            lngTotal = ((mCONCEPTOS("01").Total + mCONCEPTOS("14").Total + mCONCEPTOS("20").Total + mCONCEPTOS("06B").Total) - dblSueldoGanado) * lngTF
                            If mCONCEPTOS("05").Total >= 0 Then
                                lngTotal += (mCONCEPTOS("05").Total * lngTF)
                            End If

                            'Entra directo al 13% , se eliminan los porcentajes
                            If lngTotal > dblFA Then lngTotal = dblFA
                        End If
                    End If

                    ' Written even when SUNE blocked the calculation, so 43 becomes zero in that
                    ' case; the whole amount is taxable.
                    mCONCEPTOS("43").Total = lngTotal
                    mCONCEPTOS("43").Exento = 0
                    mCONCEPTOS("43").Gravado = mCONCEPTOS("43").Total - mCONCEPTOS("43").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Worker's side of the fund settlement. Captured values take precedence; otherwise the balance
    ''' under key "54" is used when present. With neither, Total keeps its previous value.
    ''' </summary>
    Public Overridable Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'Parte Trabajador
        Try
            With mCONCEPTOS
                If mCONCEPTOS("44").Capturado Then
                    If mCONCEPTOS("44").Cap1 <> 0 Then
                        mCONCEPTOS("44").Total = mCONCEPTOS("44").Cap1
                    ElseIf mCONCEPTOS("44").Cap2 <> 0 Then
                        mCONCEPTOS("44").Total = mCONCEPTOS("44").Cap2
                    ElseIf mCONCEPTOS("44").Cap3 <> 0 Then
                        mCONCEPTOS("44").Total = mCONCEPTOS("44").Cap3
                    Else
                        mCONCEPTOS("44").Total = 0
                    End If
                ElseIf mSALDOS("54") IsNot Nothing Then
                    mCONCEPTOS("44").Total = mSALDOS("54").Saldo
                End If

                ' The settlement is fully exempt, so Gravado is always zero.
                mCONCEPTOS("44").Exento = mCONCEPTOS("44").Total
                mCONCEPTOS("44").Gravado = mCONCEPTOS("44").Total - mCONCEPTOS("44").Exento

                ' Assigns EX44, while p_44A_LiquidacionFondoAhorroEmpresa adds to it, so this
                ' method must run first for EX44 to hold both exempt parts.
                mCONCEPTOS("EX44").Total = mCONCEPTOS("44").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function

    'PARTE EMPRESA
    Public Overridable Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Company's side, built the same way from captures or from the balance under key "54A".
        Try
            With mCONCEPTOS
                If mCONCEPTOS("44A").Capturado Then
                    If mCONCEPTOS("44A").Cap1 <> 0 Then
                        mCONCEPTOS("44A").Total = mCONCEPTOS("44A").Cap1
                    ElseIf mCONCEPTOS("44A").Cap2 <> 0 Then
                        mCONCEPTOS("44A").Total = mCONCEPTOS("44A").Cap2
                    ElseIf mCONCEPTOS("44A").Cap3 <> 0 Then
                        mCONCEPTOS("44A").Total = mCONCEPTOS("44A").Cap3
                    Else
                        mCONCEPTOS("44A").Total = 0
                    End If
                ElseIf mSALDOS("54A") IsNot Nothing Then
                    mCONCEPTOS("44A").Total = mSALDOS("54A").Saldo
                End If

                ' Fully exempt, with nothing taxable.
                mCONCEPTOS("44A").Exento = mCONCEPTOS("44A").Total
                mCONCEPTOS("44A").Gravado = mCONCEPTOS("44A").Total - mCONCEPTOS("44A").Exento

                ' Adds to the EX44 value set by p_44_LiquidacionFondoAhorroTrabajador, e.g. 5000 +
                ' 5000 gives 10000.
                mCONCEPTOS("EX44").Total += mCONCEPTOS("44A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function


End Class
