' Computes one worker's payroll concepts 41A through 44Z for one period, writing Total, Exento and
' Gravado into the shared concept collection. Many functions also feed other concepts:
' accumulators such as PGR1 and PSGR, mirror concepts such as 53E, 40B, EX42 and 13, or totals
' they clear afterwards. Call order therefore matters. 44Z reads 44, 44A and 28 and then zeroes
' them, and p_42 reads day counters such as DVAC, DNOM, DVIG and DAUS that must already be filled.
' Each function catches its own exceptions and shows them in a message box. No function returns a
' value, so each yields Nothing.
Imports System.Data.OleDb
Imports System.Math
Imports ESPIRIT.CALCULO.IDSE
Imports CONTPAQ
Imports compac
Imports System.Security.Cryptography
Imports ESPIRIT.NOMINA.FORMULAS
Imports System.Windows.Forms
Partial Public Class CLS_CRYSTAL_SFO_504
    Implements I_FORMULARIO


    ''' <summary>
    ''' Fills 41A from captured input, adds month-end bonuses for some job codes of company 012,
    ''' mirrors the result into 53E and accumulates it into PGR1.
    ''' </summary>
    Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                ' A captured 41A takes Cap2 when it is nonzero and falls back to Cap1. An
                ' uncaptured 41A keeps whatever Total it already had, and any bonus below is added
                ' on top of that.
                If (.Item("41A").Capturado) Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                With mTRABAJADOR
                    If .ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then
                        ' The job code is the three characters starting at position 5 of the
                        ' trimmed ClavePuesto. For example "ABCD610X" gives "610", which adds 150.
                        ' A key shorter than five characters gives an empty string and matches no
                        ' group. The groups do not overlap, so at most one bonus applies.
                        If Mid(.ClavePuesto.Trim, 5, 3) = "605" Or
                                Mid(.ClavePuesto.Trim, 5, 3) = "615" Or
                                Mid(.ClavePuesto.Trim, 5, 3) = "623" Then
                            mCONCEPTOS.Item("41A").Total += 100
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "610" Or
                                Mid(.ClavePuesto.Trim, 5, 3) = "628" Then
                            mCONCEPTOS.Item("41A").Total += 150
                        End If
                        If Mid(.ClavePuesto.Trim, 5, 3) = "612" Or
                               Mid(.ClavePuesto.Trim, 5, 3) = "613" Or
                               Mid(.ClavePuesto.Trim, 5, 3) = "616" Or
                               Mid(.ClavePuesto.Trim, 5, 3) = "601" Or
                               Mid(.ClavePuesto.Trim, 5, 3) = "607" Or
                               Mid(.ClavePuesto.Trim, 5, 3) = "608" Then
                            mCONCEPTOS.Item("41A").Total += 80
                        End If

                    End If
                End With
                ' 53E is overwritten with the full 41A total, bonus included, while PGR1 is
                ' accumulated with +=. Running this function twice in one calculation would
                ' therefore count 41A twice in PGR1.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

                ' Nothing is exempt, so the whole 41A total is taxable.
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 41B uses Cap1. Otherwise only company 005 at branch 005 copies 40B's captured
    ''' Cap1, and every other worker keeps the prior Total. The result is then accumulated into PGR1
    ''' as fully taxable.
    ''' </summary>
    Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                         ByVal mPERIODO As CLS_PERIODO,
                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        'ASISTENCIA PERFECTA
        'Aplica a las 5 compañías 
        Try

            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                Else
                    'LORVAVEX CAPURA EL MONTO MANUALMENTE
                    With mTRABAJADOR
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "005" Then
                            mCONCEPTOS.Item("41B").Total = mCONCEPTOS.Item("40B").Cap1
                        End If
                    End With
                End If
                .Item("PGR1").Total += .Item("41B").Total

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes 41C either from a captured multiplier of the daily salary or from an eligibility
    ''' rule for company 002. In both branches the amount is mirrored into 40B. When neither branch
    ''' applies, 40B is left untouched and 41C keeps its prior Total.
    ''' </summary>
    Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If (.Item("41C").Capturado) Then
                    ' Cap1 multiplies the daily salary. For example, Cap1 = 2 with SueldoDiario =
                    ' 300 gives 600.
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And
                    (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And
                    (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    'Para personal en NO se aplica la regla ver memorando NM-008 02/10/2017
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    ' The full day's salary is kept only when DAUS equals DIASO and DIASR is zero.
                    ' For example, DAUS 3, DIASO 3 and DIASR 0 pays one SueldoDiario, while DAUS 2
                    ' and DIASO 0 pays 0.
                    If .Item("DAUS").Total - .Item("DIASO").Total <> 0 Or .Item("DIASR").Total <> 0 Then
                        .Item("41C").Total = 0
                    End If
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If
                ' This addition happens on every path, so PGR1 also receives a 41C Total that was
                ' carried over unchanged.
                .Item("PGR1").Total += .Item("41C").Total

                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 41D takes Cap1, and an uncaptured one keeps its prior Total. Either way the
    ''' amount is added to PGR1 and is fully taxable.
    ''' </summary>
    Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total

                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 41D: captured Cap1 or the prior Total, accumulated into PGR1 and fully
    ''' taxable.
    ''' </summary>
    Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total

                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes the savings-fund amount for concept 42 and splits out its exempt part. The taxable
    ''' remainder is added to PSGR and the exempt part is mirrored into EX42. MOD_CALCULO "F" drops
    ''' DVAC from the day counts and zeroes the fund unless the concept is flagged IsFiniquito.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String) As Object

        Dim PeriodoTrabajado As Double
        Dim FactorCalculo As Double

        Dim FondoMensual As Double
        Dim SueldoMensual As Double
        Dim Fondo As Double
        Dim SueldoNormal As Double
        Dim VacacionNomina As Double
        Dim FondoCalculo As Double

        Dim Faltas As Double
        Dim Descansos As Double
        Dim PorcentajeFondo As Double

        Dim VacacionGozadas As Double
        Dim VacacionDerecho As Double
        Dim VacacionPendiente As Double
        Dim VacacionMonto As Double

        Dim ExentoMensual As Double
        Dim ExentoBimestral As Double
        Dim DiasPeriodo As Double
        Dim FondoParaCalculo As Double
        Dim SalarioMinimo As Double
        Dim UMA As Double

        Dim DIASO As Double
        Dim DIASE As Double
        Dim DIASR As Double
        Dim AUSENTISMO As Double
        Dim FondoAhorroAux As Double
        Dim DiasVigentes As Double
        Dim DiasCausados As Double
        Dim DiasDisfrutados As Double

        Try

            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS

                        'PUEDE PAGAR EN SP O CP SI TIENE 100% O 70%
                        'Sueldo Minimo EXENTO PARA FA SI O NO

                        UMA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        SalarioMinimo = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        VacacionNomina = mCONCEPTOS.Item("DVAC").Total
                        If MOD_CALCULO = "F" Then
                            VacacionNomina = 0
                        End If

                        ' The cap is 30 × 10 × 0.13 = 39 times the base. For example, a base of
                        ' 100 gives 3900 per month.
                        ExentoMensual = UMA * 30 * 10 * 0.13

                        ExentoBimestral = ExentoMensual
                        ' The monthly cap is prorated to the days paid in this run. With a base of
                        ' 100 that is 130 per day, so 15 days give 1950.
                        ExentoMensual = ExentoMensual / 30 * (.Item("DNOM").Total _
                                        + VacacionNomina _
                                        + .Item("SEPD").Total _
                                        + .Item("DPEND").Total _
                                        + .Item("DIASO").Total)


                        ' The second cap starts at 39 times SalarioMinimo. It is reduced by the
                        ' EX42 already accumulated this month and floored at zero. For example,
                        ' 3900 minus 2500 accumulated leaves 1400.
                        ExentoBimestral = SalarioMinimo * 30 * 10 * 0.13
                        ExentoBimestral = ExentoBimestral - mANUALES.Item("EX42").AcumuladoMensual
                        ExentoBimestral = IIf(ExentoBimestral <= 0, 0, ExentoBimestral)

                        DiasPeriodo = mPERIODO.Dias


                        ' A captured fund uses Cap1 as is, and the whole captured amount is
                        ' treated as exempt. Neither cap is applied in this branch.
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 = 0 Then
                                Fondo = 0
                                mCONCEPTOS.Item("42").Total = Fondo
                            Else
                                .Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                Fondo = mCONCEPTOS.Item("42").Total
                            End If
                            ' In mode F without IsFiniquito, the captured inputs are cleared and
                            ' Capturado is reset. The fund then ends the run at zero.
                            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                Fondo = 0
                                mCONCEPTOS.Item("42").Cap1 = Fondo
                                mCONCEPTOS.Item("42").Cap2 = Fondo
                                mCONCEPTOS.Item("42").Cap3 = Fondo
                                mCONCEPTOS.Item("42").Total = Fondo
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            .Item("42").Exento = Fondo

                        Else

                            ' The exclusion lists are searched for the key wrapped in commas, so
                            ' "30" does not match "304". An entry only matches if the list itself
                            ' has a comma before and after it, as in ",304,1022,". Leaving here
                            ' skips every later step, including EX42, PSGR and the company 001
                            ' adjustment.
                            If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                            If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                            DiasVigentes = .Item("DVIG").Total + VacacionNomina _
                                    + .Item("SEPD").Total _
                                    + .Item("DPEND").Total

                            ' Effective days are DVIG plus vacation, DIASC, DPEND and SEPD days,
                            ' minus the absence days (DAUS less DIASO). For example, DVIG 15 with
                            ' DAUS 2 and everything else 0 gives 13 days.
                            DiasCausados = VacacionNomina + .Item("DIASC").Total _
                                    + .Item("DPEND").Total _
                                    + .Item("SEPD").Total

                            DiasDisfrutados = .Item("DAUS").Total _
                                    - .Item("DIASO").Total
                            DiasVigentes = .Item("DVIG").Total + DiasCausados - DiasDisfrutados

                            ' The count is clamped so that heavy absence cannot produce a negative
                            ' contribution.
                            If DiasVigentes <= 0 Then
                                DiasVigentes = 0
                            End If

                            ' A worker type starting with "S" uses the FondoAhorroSp rate, and
                            ' every other type uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PorcentajeFondo = gPARAMS02.FondoAhorroSp
                            Else
                                PorcentajeFondo = gPARAMS02.FondoAhorroCp
                            End If
                            ' For example, SueldoDiario 300 × 13 days × a rate of 0.1 gives a fund
                            ' of 390.
                            Fondo = mTRABAJADOR.SueldoDiario * DiasVigentes * PorcentajeFondo

                            ' Cap1 records the day count that the computed fund was based on.
                            mCONCEPTOS.Item("42").Cap1 = DiasVigentes
                            .Item("42").Total = Fondo

                            If MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito Then
                                Fondo = 0
                                mCONCEPTOS.Item("42").Cap1 = Fondo
                                mCONCEPTOS.Item("42").Cap2 = Fondo
                                mCONCEPTOS.Item("42").Cap3 = Fondo
                                mCONCEPTOS.Item("42").Total = Fondo
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' Fondo itself is reduced to the prorated monthly cap. The exempt part
                            ' is then the smaller of that and the remaining second cap. For
                            ' example, with Fondo 390, a monthly cap of 1950 and a second cap of
                            ' 1400, Exento is 390; with a second cap of 200, Exento is 200.
                            If Fondo > ExentoMensual Then Fondo = ExentoMensual
                            If Fondo > ExentoBimestral Then
                                .Item("42").Exento = ExentoBimestral
                            Else
                                .Item("42").Exento = Fondo
                            End If

                        End If

                    End With
                End With
                With mCONCEPTOS
                    ' The concept total is rewritten from the local Fondo. At this point Fondo
                    ' reflects the mode F zeroing and, in the computed branch, the monthly cap.
                    .Item("42").Total = Fondo

                    ' EX42 carries the exempt part, and only the taxable difference is added to
                    ' PSGR.
                    .Item("EX42").Total = .Item("42").Exento
                    .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                End With
                ' This runs after PSGR was already increased, so that amount is taken back out of
                ' PSGR before the concept is zeroed.
                If mPERIODO.TipoNomina = 6 Then
                    mCONCEPTOS.Item("PSGR").Total -= (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                    mCONCEPTOS.Item("42").Total = 0
                    mCONCEPTOS.Item("EX42").Total = 0
                    mCONCEPTOS.Item("42").Exento = 0
                    mCONCEPTOS.Item("42").Gravado = 0
                End If
                ' For company 001, the worker's extra-data row decides whether the fund is
                ' deducted from concept 13. Quotes in the key are doubled so the DataTable.Select
                ' filter stays valid. Only the first matching row is read, and a DBNull
                ' COMP_EJECUTIVA counts as False.
                If mTRABAJADOR.ClaveCompania.Trim = "001" Then
                    Dim RowsExtras() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    Dim es_ejecutiva As Boolean = False
                    If RowsExtras.Length > 0 Then
                        es_ejecutiva = IIf(Not IsDBNull(RowsExtras(0).Item("COMP_EJECUTIVA")), RowsExtras(0).Item("COMP_EJECUTIVA"), False)
                    End If

                    If es_ejecutiva Then
                        ' The check looks only at whether 13 is positive before the deduction. For
                        ' example, 13 = 5000 and 42 = 390 leaves 4610. After the deduction, 13 is
                        ' made fully taxable.
                        If mCONCEPTOS.Item("13").Total > 0 Then
                            mCONCEPTOS.Item("13").Total -= mCONCEPTOS.Item("42").Total
                            mCONCEPTOS.Item("13").Exento = 0
                            mCONCEPTOS.Item("13").Gravado = mCONCEPTOS.Item("13").Total - mCONCEPTOS.Item("13").Exento
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 42A takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all three are zero.
    ''' An uncaptured 42A keeps its prior Total. Exento and Gravado are both forced to zero, and
    ''' nothing is added to any accumulator.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim DiasDescanso As Integer

        Try
            With mCONCEPTOS.Item("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same captured-Cap1 pattern as 41D and adds the amount to PGR1 as fully taxable.
    ''' p_43_LiquidacionFondoAhorroTrabajador also writes concept 43's Total, so whichever runs
    ''' later decides the value.
    ''' </summary>
    Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                 ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object


        Try
            With mCONCEPTOS
                If .Item("43").Capturado Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total

                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 44 takes the first nonzero of Cap1, Cap2 and Cap3. Otherwise it takes the balance
    ''' of saldo 54 when that entry exists, and keeps its prior Total when it does not. Exento and
    ''' Gravado are set to zero.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                 ByVal mPERIODO As CLS_PERIODO,
                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44")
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
                ElseIf Not mSALDOS.Item("54") Is Nothing Then
                    .Total = mSALDOS.Item("54").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Mirrors p_44 for concept 44A, drawing on saldo 54A instead of 54.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44A")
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
                ElseIf Not mSALDOS.Item("54A") Is Nothing Then
                    .Total = mSALDOS.Item("54A").Saldo
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 43 takes the first nonzero of Cap1, Cap2 and Cap3, or 0. Otherwise it is concept
    ''' 54's annual accumulation minus half of 71's Total; the division binds first, so 10000 and
    ''' 800 give 9600. Exento and Gravado are left as they were.
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object


        Try
            With mCONCEPTOS.Item("43")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as p_43_LiquidacionFondoAhorroTrabajador but written to 43A. The uncaptured value
    ''' is also derived from concept 54's annual accumulation less half of 71.
    ''' </summary>
    Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                   ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("43A")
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
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combines 44, 44A and 28 into 44Z, so those three must be computed before this runs. A
    ''' captured 44Z takes the first nonzero capture. If all three captures are zero, it keeps its
    ''' prior Total rather than resetting to 0.
    ''' </summary>
    Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
             ByVal mPERIODO As CLS_PERIODO,
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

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

                    ' For example, 44 = 3000, 44A = 3000 and 28 = 150 give a 44Z of 6150.
                    .Item("44Z").Total = .Item("44").Total _
                                        + .Item("44A").Total _
                                        + .Item("28").Total
                End If


                ' The source totals are cleared on both paths so that the amount is reported only
                ' once, under 44Z. A captured 44Z therefore also discards whatever 44, 44A and 28
                ' held.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function
End Class
