' Extends CLS_NORBEREX with the formulas a final settlement needs, and runs them through
' ProcesarCalculoFiniquito. Every method reads and writes the same CLS_COLLECTION_CONCEPTOS, keyed
' by concept code; each concept holds captured inputs Cap1..Cap3 plus Total, Exento and Gravado.
' The methods also share the global parameters in gPARAMS02. Data flows in a fixed order: day
' counters come first, then perceptions and their exempt/taxable split, then the perception
' totals, then deductions and tax, then provisions, and finally the net totals. Later steps read
' totals written by earlier ones, so reordering calls changes results. Each method shown catches
' its own exceptions and shows a message box, so a failing formula leaves its concepts partly
' written while the sequence goes on.
Imports ESPIRIT_INVERT
Imports LORVAVEX.ESPIRIT.CALCULO.FINIQUITOS
Imports System.Windows.Forms
''' <summary>
''' Settlement variant of CLS_NORBEREX: adds or overrides the formulas a final settlement needs and
''' runs them in a fixed order.
''' </summary>
Public Class CLS_NORBEREX_fin
    Inherits CLS_NORBEREX


    ''' <summary>
    ''' Prices concepts 10, 11, 17 and 18 from captured hours or amounts, splits each into exempt
    ''' and taxable parts, and adds the taxable parts to PGR1 with +=. For workers above minimum
    ''' wage, 10, 17 and 18 share one exemption cap: 17 checks its half against what EX10 already
    ''' used, and 18 checks against EX10 plus EX17. That is why the blocks must run in this order.
    ''' </summary>
    Public Function p_10_HORAS_EXTRAS_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mCONCEPTOSHrs As CLS_TIEMPoEXTRA_COLLECTION)

        'Fórmulas para el cálculo del Sueldo
        Dim M As CLS_TRABAJADOR

        Try
            ' M is the worker whose SueldoDiario prices every concept below.
            M = mTRABAJADOR
            'Limpieza de Conceptos que se van a Calcular
            With mCONCEPTOS
                ' 10, 11, EX10, EX17 and EX18 are cleared. When not captured, 17 and 18 keep
                ' their previous totals.
                .Item("10").Total = 0
                .Item("11").Total = 0
                'horas extras
                .Item("EX10").Total = 0
                ' The EX totals must start at zero because the cap tests for 17 and 18 add EX10
                ' and EX17. A value left from an earlier run would shrink the exemption still
                ' available.
                .Item("EX17").Total = 0
                .Item("EX18").Total = 0
            End With
            ' The multiplier comes from concept 10's Cap1 even when 10 is not captured, and it is
            ' reused for 17 and 18. Cap1 = 6 gives 1; Cap1 = 10 gives 2, which doubles every cap
            ' below.
            Dim numHRs As Integer = IIf(mCONCEPTOS.Item("10").Cap1 < 9, 1, 2)
            ' Recomputed inside each concept block, because each concept has its own Exento_UMA
            ' flag.
            Dim UMA_exento As Double
            With mCONCEPTOS

                '============= 10: TIEMPO EXTRA ========================
                If .Item("10").Capturado Then
                    'Se multiplica por 2 cap1 que son las horas

                    If (.Item("10").Cap1 <> 0) And (.Item("10").Cap2 = 0) Then .Item("10").Total = (M.SueldoDiario / 8) * 2 * .Item("10").Cap1
                    ' The line above prices hours only (Cap1 set, Cap2 zero) at double the hourly
                    ' rate SueldoDiario/8. For example, SueldoDiario 400 and Cap1 3 give 50 × 2 ×
                    ' 3 = 300. This line takes Cap2 as a direct amount. When both are set or both
                    ' are zero, Total stays at the 0 written by the clearing step.
                    If (.Item("10").Cap1 = 0) And (.Item("10").Cap2 <> 0) Then .Item("10").Total = .Item("10").Cap2
                    ' The cap is five days of the chosen base times numHRs. With a base of 100 and
                    ' numHRs 1, the cap is 500; with numHRs 2, it is 1000.
                    UMA_exento = CDbl(IIf(.Item("10").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * numHRs

                    ' A worker earning no more than the minimum wage has the whole amount exempt,
                    ' so nothing is added to PGR1 and EX10 equals the full total.
                    If M.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX10").Total = .Item("10").Total
                        .Item("10").Exento = .Item("10").Total
                        .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                    Else
                        '===========================Exento PERCEPCIONES POR HRS EXTRA =================================
                        '=============================================================================================
                        'SOLO EXENTA EL 50% DE LAS HRS EXTRAS
                        '=============================================================================================
                        '=============================================================================================
                        'Cuando se pagen HRS. EXTRA, se debe de pagar el total de HRS. EXTRA, ----> (HRS. EXTRA * SU SUELDO DIARIO * 2 )
                        'La condición debe de ser dictada por el Total de 10 
                        If .Item("10").Total / 2 <= UMA_exento Then
                            ' Half is exempt and half is taxable. For example, Total 300 against a
                            ' cap of 500 gives 150 in EX10 and 150 added to PGR1.
                            .Item("EX10").Total = .Item("10").Total / 2
                            .Item("PGR1").Total += .Item("10").Total / 2
                            .Item("10").Exento = .Item("10").Total / 2
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        Else
                            ' The half exceeds the cap, so only the cap is exempt. Total 1400 with
                            ' cap 500 gives half 700 > 500, so Exento is 500 and 900 goes to PGR1.
                            .Item("EX10").Total = UMA_exento
                            .Item("PGR1").Total += (.Item("10").Total - UMA_exento)
                            .Item("10").Exento = UMA_exento
                            .Item("10").Gravado = .Item("10").Total - .Item("10").Exento
                        End If
                    End If
                End If

                ' Concept 11 is priced at three times the hourly rate and is fully taxable.
                ' SueldoDiario 400 and Cap1 2 give 50 × 3 × 2 = 300, all added to PGR1.
                If .Item("11").Capturado Then
                    .Item("11").Total = (M.SueldoDiario / 8) * 3 * .Item("11").Cap1
                    .Item("PGR1").Total += .Item("11").Total
                    .Item("11").Exento = 0
                    .Item("11").Gravado = .Item("11").Total - .Item("11").Exento
                End If

                'CODIGOS NUEVOS 826  -------------> 17y 18  Tiempo Domingo

                If .Item("17").Capturado Then
                    ' Unlike concept 10, concept 17 uses the full daily salary doubled per unit of
                    ' Cap1 rather than an hourly rate. When 17 is not captured, this whole block
                    ' is skipped.
                    If (.Item("17").Cap1 <> 0) And (.Item("17").Cap2 = 0) Then .Item("17").Total = M.SueldoDiario * 2 * .Item("17").Cap1
                    If (.Item("17").Cap1 = 0) And (.Item("17").Cap2 <> 0) Then .Item("17").Total = .Item("17").Cap2
                    ' The cap is rebuilt with 17's own Exento_UMA flag but keeps the numHRs
                    ' derived from concept 10.
                    UMA_exento = CDbl(IIf(.Item("17").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * numHRs

                    If M.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX17").Total = .Item("17").Total
                        .Item("17").Exento = .Item("17").Total
                        .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                    Else
                        ' The cap is shared with concept 10. With cap 500, EX10 150 and a 17 Total
                        ' of 400, the test gives 200 + 150 = 350 ≤ 500, so 200 is exempt.
                        If .Item("17").Total / 2 + .Item("EX10").Total <= UMA_exento Then

                            .Item("EX17").Total = .Item("17").Total / 2
                            .Item("PGR1").Total += .Item("17").Total / 2
                            .Item("17").Exento = .Item("17").Total / 2
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        Else
                            ' Only the unused part of the cap is exempt, and Math.Max keeps it at
                            ' zero or above. With cap 500 and EX10 already 500, a 17 Total of 800
                            ' gets 0 exempt and all 800 goes to PGR1.
                            .Item("EX17").Total = Math.Max(0, UMA_exento - .Item("EX10").Total)
                            .Item("PGR1").Total += .Item("17").Total - .Item("EX17").Total
                            .Item("17").Exento = .Item("EX17").Total
                            .Item("17").Gravado = .Item("17").Total - .Item("17").Exento
                        End If
                    End If


                End If
                '------------------------------------------------------------------------------------------------
                If .Item("18").Capturado Then
                    ' Same pricing rules as concept 17: Cap1 at double daily salary, or Cap2 as a
                    ' direct amount.
                    If (.Item("18").Cap1 <> 0) And (.Item("18").Cap2 = 0) Then .Item("18").Total = M.SueldoDiario * 2 * .Item("18").Cap1
                    If (.Item("18").Cap1 = 0) And (.Item("18").Cap2 <> 0) Then .Item("18").Total = .Item("18").Cap2
                    UMA_exento = CDbl(IIf(.Item("18").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 5 * numHRs

                    If M.SueldoDiario <= gPARAMS02.SalarioMinimoDf Then
                        .Item("EX18").Total = .Item("18").Total
                        .Item("18").Exento = .Item("18").Total
                        .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                    Else
                        ' The cap is now shared by 10, 17 and 18. Half of 18 must fit in what EX10
                        ' and EX17 left.
                        If .Item("18").Total / 2 + .Item("EX10").Total + .Item("EX17").Total <= UMA_exento Then
                            .Item("EX18").Total = .Item("18").Total / 2
                            .Item("PGR1").Total += .Item("18").Total / 2
                            .Item("18").Exento = .Item("18").Total / 2
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        Else
                            ' The remainder of the cap after 10 and 17, floored at zero. The rest
                            ' of 18 goes to PGR1.
                            .Item("EX18").Total = Math.Max(0, UMA_exento - .Item("EX10").Total - .Item("EX17").Total)
                            .Item("PGR1").Total += .Item("18").Total - .Item("EX18").Total
                            .Item("18").Exento = .Item("EX18").Total
                            .Item("18").Gravado = .Item("18").Total - .Item("18").Exento
                        End If
                        'Ajuste del exento para que no quede negativo
                        If .Item("EX18").Total <= 0 Then
                            .Item("EX18").Total = 0
                        End If
                    End If


                End If

            End With


        Catch ex As Exception
            ' After the message the method returns. Concepts already cleared or priced keep
            ' whatever was written before the exception.
            MessageBox.Show("HORAS_EXTRAS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Recomputes concept 17 on its own. In ProcesarCalculoFiniquito it runs after
    ''' p_10_HORAS_EXTRAS_FIN, so its Total, Exento and Gravado replace what that method wrote for
    ''' 17. The PGR1 additions and EX17 from that method stay as they were. This method touches
    ''' neither PGR1 nor EX17.
    ''' </summary>
    Public Function p_17_TiempoExtraFestivoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim K As CLS_CONCEPTO = mCONCEPTOS.Item("17")
            ' AplicaUma = "SI" picks the daily UMA, otherwise the minimum wage. The same base sets
            ' both the cap and the full-exemption threshold below, unlike p_10, which always tests
            ' against the minimum wage.
            Dim UMA As Double = IIf(mCONCEPTOS.Item("17").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UMA_exento As Double
            'Se declara la variable de tiempoextra
            Dim numHRs As Integer = 1
            ' numHRs is fixed at 1, so the cap is always five days of the base. A base of 100
            ' gives 500.
            UMA_exento = UMA * 5 * numHRs
            ' Captured values are used in order Cap1, Cap2, Cap3. Cap1 counts days at double daily
            ' salary; for example, Cap1 2 with SueldoDiario 400 gives 1600. Cap2 or Cap3 is a
            ' direct amount. A concept that is not captured is reset to 0.
            If K.Capturado Then
                If K.Cap1 <> 0 Then
                    K.Total = K.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf K.Cap2 <> 0 Then
                    K.Total = K.Cap2
                ElseIf K.Cap3 <> 0 Then
                    K.Total = K.Cap3
                Else
                    K.Total = 0
                End If
            Else
                K.Total = 0
            End If


            ' Salary at or below the chosen base makes the whole amount exempt.
            If mTRABAJADOR.SueldoDiario <= UMA Then
                K.Exento = K.Total
                K.Gravado = 0
            Else


                ' Otherwise half is exempt, up to the cap. A Total of 1600 gives a half of 800 >
                ' 500, so Exento is 500 and Gravado is 1100.
                If K.Total * 0.5 <= UMA_exento Then
                    K.Exento = K.Total * 0.5
                    K.Gravado = K.Total - K.Exento
                Else
                    K.Exento = UMA_exento
                    K.Gravado = K.Total - K.Exento
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_17_TiempoExtraFestivoTrabajado : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Applies the same rules as p_17 to concept 18. Because it runs after p_10_HORAS_EXTRAS_FIN,
    ''' it replaces that method's split for 18 but leaves its PGR1 addition and EX18 as they were.
    ''' </summary>
    Public Function p_18_DescansoTrabajado(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim K As CLS_CONCEPTO = mCONCEPTOS.Item("18")
            Dim UMA As Double = IIf(mCONCEPTOS.Item("18").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim UMA_exento As Double
            'Se declara la variable de tiempoextra
            Dim numHRs As Integer = 1
            UMA_exento = UMA * 5 * numHRs
            If K.Capturado Then
                If K.Cap1 <> 0 Then
                    K.Total = K.Cap1 * (mTRABAJADOR.SueldoDiario * 2)
                ElseIf K.Cap2 <> 0 Then
                    K.Total = K.Cap2
                ElseIf K.Cap3 <> 0 Then
                    K.Total = K.Cap3
                Else
                    K.Total = 0
                End If
            Else
                K.Total = 0
            End If

            If mTRABAJADOR.SueldoDiario <= UMA Then
                K.Exento = K.Total
                K.Gravado = 0
            Else

                If K.Total * 0.5 <= UMA_exento Then
                    K.Exento = K.Total * 0.5
                    K.Gravado = K.Total - K.Exento
                Else
                    K.Exento = UMA_exento
                    K.Gravado = K.Total - K.Exento
                End If


            End If


        Catch ex As Exception
            MessageBox.Show("p_18_DescansoTrabajado : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Pays the vacation-day balance at the daily salary, fully taxable. The day count comes from
    ''' Cap1 when captured; otherwise, when the settlement pays vacations, it comes from the first
    ''' matching row of gdtVACACIONESSALDOS for the worker.
    ''' </summary>
    Public Function p_20B_LiqSaldoVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                             ByVal mPERIODO As CLS_PERIODO,
                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)
        Try

            With mCONCEPTOS
                ' K holds balance days, J the entitlement and L the duration. They start at 0, so
                ' a missing row, or PagaVac other than "SI", gives a Total of 0.
                Dim K, J As Integer
                Dim r() As DataRow
                K = 0
                J = 0

                Dim L As Integer = 0

                If .Item("20B").Capturado Then
                    ' Only Cap1 is read here. The assignments after the If then store J and L,
                    ' still zero, in Cap2 and Cap3.
                    K = .Item("20B").Cap1
                Else
                    If (mFINIQUITO.PagaVac = "SI") Then
                        ' Single quotes in the key are doubled so the value stays inside the
                        ' quoted literal of the DataTable.Select filter. Only the first returned
                        ' row is used.
                        r = gdtVACACIONESSALDOS.Select("CLAVE_TRABAJADOR = '" & Replace(mFINIQUITO.ClaveTrabajador, "'", "''") & "'")
                        If r.Length > 0 Then
                            ' The row values are converted implicitly to Integer, so a fractional
                            ' value is rounded.
                            K = r(0)("SALDO")
                            J = r(0)("PRESTACION")
                            L = r(0)("DURACION")
                            .Item("20B").Cap1 = K
                            .Item("20B").Cap2 = J
                            .Item("20B").Cap3 = L
                        End If
                    End If
                End If
                .Item("20B").Cap1 = K
                .Item("20B").Cap2 = J
                .Item("20B").Cap3 = L
                ' Balance days times daily salary, with nothing exempt. K = 6 and SueldoDiario 400
                ' give 2400, all of it Gravado.
                .Item("20B").Total = K * mTRABAJADOR.SueldoDiario
                .Item("20B").Exento = 0
                .Item("20B").Gravado = .Item("20B").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_20B_LiqSaldoVacaciones : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Settles the worker's savings fund, all of it exempt. A captured concept uses the first
    ''' nonzero Cap. Otherwise the amount is the balance held under saldo "54" plus concept 42's
    ''' current Total. EX44 is assigned here, while p_44A adds to it with +=, so within a run this
    ''' method must run first or its assignment discards 44A's share.
    ''' </summary>
    Public Overrides Function p_44_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    ' A missing "54" balance counts as zero rather than failing on the Saldo read.
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    Else
                        .Total = 0
                        .Exento = 0
                    End If
                    '------ SOLICITAN DE AHORA EN ADELANTE 2 POR CIENTO 30 ENERO 2012
                    ' LA EMPRESA ESTA PIDIENDO OTRO CONCEPTO PARA PAGAR EL RETIRO HASTA EL 2% DEL SUELDO
                    .Total += mCONCEPTOS.Item("42").Total
                    ' Concept 42 is added to both Total and Exento. A balance of 5000 plus 42 =
                    ' 100 gives 5100, all exempt.
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Company-side counterpart of p_44. It uses saldo "54A" and adds its exempt amount onto EX44
    ''' instead of replacing it.
    ''' </summary>
    Public Overrides Function p_44A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                                 ByVal mPERIODO As CLS_PERIODO,
                                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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
                    .Exento = .Total
                    ' += keeps the worker's share written to EX44 by p_44.
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    Else
                        .Total = 0
                        .Exento = 0
                    End If
                    '------ SOLICITAN DE AHORA EN ADELANTE 2 POR CIENTO 30 ENERO 2012
                    ' LA EMPRESA ESTA PIDIENDO OTRO CONCEPTO PARA PAGAR EL RETIRO HASTA EL 2% DEL SUELDO
                    .Total += mCONCEPTOS.Item("42").Total
                    ' Concept 42's Total is added here as well. When both fund liquidations run
                    ' uncaptured, 42 counts once in each.
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cash pantry allowance. A captured concept takes the first nonzero Cap. Otherwise it is a
    ''' per-day amount times this period's days plus the days already paid this month, and it is
    ''' paid only to branches whose key starts with "25" or "34". Exento is always 0, so the whole
    ''' Total is taxable.
    ''' </summary>
    Public Overrides Function p_45A_DESPENSA_EFECTIVO(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim M As CLS_TRABAJADORc
        Try
            M = mTRABAJADOR
            With mCONCEPTOS
                Dim UMA, UMA_Diario, TOPE As Double
                ' Days of this period (worked, vacation, pending, paid leave), less the worker's
                ' incapacity and absence days.
                Dim DIAS As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total
                DIAS = DIAS - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                UMA = CDbl(IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' The monthly base (daily value × 30) is spread over the real length of the start
                ' month. A base of 100 gives 3000/31 ≈ 96.77 per day in a 31-day month and ≈
                ' 107.14 in a 28-day February.
                UMA = UMA / Date.DaysInMonth(mPERIODO.FechaInicial.Year, mPERIODO.FechaInicial.Month)
                UMA_Diario = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim despen, despen_giv, tope_sm, dias_tot As Double
                If .Item("45A").Capturado Then

                    If .Item("45A").Cap1 <> 0 Then
                        despen = .Item("45A").Cap1
                    ElseIf .Item("45A").Cap2 <> 0 Then
                        despen = .Item("45A").Cap2
                    ElseIf .Item("45A").Cap3 <> 0 Then
                        despen = .Item("45A").Cap3
                    Else
                        despen = 0
                    End If
                    .Item("45A").Total = despen

                Else
                    ' The first letter of TipoTrabajador selects which of the two parameter rates
                    ' multiplies the salary.
                    If Mid(M.TipoTrabajador.Trim, 1, 1) = "S" Then
                        tope_sm = gPARAMS02.ValesDespensaSp
                    Else
                        tope_sm = gPARAMS02.ValesDespensaCp
                    End If

                    ' Month-to-date day counts from earlier payrolls are added to this period's
                    ' days, so the computed amount covers the whole month so far.
                    despen_giv = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                    despen_giv = despen_giv + mANUALES.Item("DAUS").AcumuladoMensual
                    despen_giv = despen_giv + mANUALES.Item("DIASM").AcumuladoMensual
                    despen_giv = despen_giv + mANUALES.Item("DIPE").AcumuladoMensual
                    despen_giv = despen_giv + mANUALES.Item("DIAST").AcumuladoMensual
                    'verifica que no pase del 40% de la UMA
                    If mTRABAJADOR.SueldoDiario * tope_sm > UMA_Diario * 0.4 Then
                        despen = (UMA_Diario * 0.4) * (DIAS + despen_giv) '30 mayo 2018 se agrega + despen_giv
                    Else
                        despen = (mTRABAJADOR.SueldoDiario * (DIAS + despen_giv)) * tope_sm  '30 mayo 2018 se agrega + despen_giv de la anterior nomina
                    End If
                    ' A second limit: the month-scaled base per day times the same days.
                    If despen > UMA * (DIAS + despen_giv) Then '30 mayo 2018 se agrega + despen_giv
                        despen = UMA * (DIAS + despen_giv)
                    End If
                    ' A fraction above 0.5 rounds up, and 0.5 or less is dropped. 123.6 becomes
                    ' 124; 123.5 becomes 123.
                    If despen - CDbl(Decimal.Truncate(despen)) > 0.5 Then
                        despen = CDbl(Decimal.Truncate(despen) + 1)
                    Else
                        despen = CDbl(Decimal.Truncate(despen))
                    End If
                    ' Every other branch prefix gets 0 even though the amount was computed.
                    If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "25" Or Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "34" Then
                        .Item("45A").Total = despen
                    Else
                        .Item("45A").Total = 0
                    End If
                End If
                ' Applies to both the captured and the computed case.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_DESPENSA_EFECTIVO (" + M.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The tax step that ProcesarCalculoFiniquito actually calls. It hands everything, including
    ''' the settlement's AplicaPagoSubs flag, to CalculaISRFiniquitoIncisoC; d_51_Ispt below is not
    ''' called in that sequence.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen_FIN(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal AplicaPagoSubs As Boolean)


        Try
            Call CalculaISRFiniquitoIncisoC(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, AplicaPagoSubs)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen_FIN: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Shadows hides the inherited member only for calls made through this class's type. Calls
    ''' through a CLS_NORBEREX reference reach the base version.
    ''' </summary>
    Public Shadows Function d_51_Ispt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        ' Computes the monthly income tax. The taxable base is this period's PGR1 plus the month's
        ' accumulated PGR1. The tax from table 113 and the subsidy from table 115 are both reduced
        ' by what was already applied this month. A positive net lands in 51 and a negative net in
        ' 51A, followed by month-end refund rules and captured overrides.
        Dim M As CLS_TRABAJADORc
        Try
            M = mTRABAJADOR
            With mCONCEPTOS
                Dim P As CLS_PERIODO = mPERIODO
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
                ' A captured 51 takes the first nonzero Cap. If all three are zero, Total keeps
                ' its previous value.
                If .Item("51").Capturado Then
                    'LES GUSTA EL CAPTURA SIN ANTES MANDAR QUE ME HAGAN EL CALCULO LE CHINGAN A GUSTO
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                Else
                    ' Days of this period. They are used only to project a captured PGR1 to a
                    ' month.
                    Dim DVIG As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("DICG").Total
                    Dim DVIG_AC As Double = A.Item("DVIG").AcumuladoMensual
                    Dim DVAC_AC As Double = A.Item("DVAC").AcumuladoMensual
                    Dim DPEND_AC As Double = A.Item("DPEND").AcumuladoMensual

                    Dim PGR1, PGR1_AC As Double

                    Dim LI, CF, PEX, SOBRE, ISPM As Double
                    Dim CREDITO, CF2, PCRED, CRED, Subsidio As Double

                    ' Month-to-date base. PGR1 6000 in this period plus 4000 accumulated gives
                    ' 10000.
                    PGR1_AC = .Item("PGR1").Total + A.Item("PGR1").AcumuladoMensual

                    ' A captured PGR1 replaces the Total, and the base becomes a 30-day projection
                    ' of it alone, ignoring the accumulated amount. 3000 over 15 days gives
                    ' 3000/15 × 30 = 6000.
                    If .Item("PGR1").Capturado Then
                        If .Item("PGR1").Cap1 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                        ElseIf .Item("PGR1").Cap2 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                        ElseIf .Item("PGR1").Cap3 <> 0 Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                        End If
                        PGR1_AC = .Item("PGR1").Total / DVIG * 30
                    End If
                    ''''''''''''''''''''''''''''''''''''''' CALCULO DEL IMPUESTO '''''''''''''''''''''''''''''''''''''''

                    Dim TI113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGR1_AC)
                    ' All three tables are looked up by the same monthly base.
                    Dim TI114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGR1_AC)
                    Dim TI115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGR1_AC)

                    LI = TI113.LimiteInferior
                    CF = TI113.CuotaFija
                    PEX = TI113.Excedente / 100
                    ' Tax is the excess over the bracket's lower limit times its percentage, plus
                    ' the fixed fee. Base 10000, LI 8000, Excedente 20 and CF 700 give 400 + 700 =
                    ' 1100.
                    SOBRE = (PGR1_AC - LI) * PEX
                    ISPM = SOBRE + CF
                    ''''''''''''''''''''''''''''' IMPUESTO A RESTAR CON REGLAMENTO DE 79 ó 86 '''''''''''''''''''''''''''''
                    .Item("IMP1").Total = ISPM - A.Item("IMP1").AcumuladoMensual

                    'SE DETERMINA EL SUBSIDIO
                    CF2 = TI115.CuotaFija
                    ' The subsidy for the month comes from table 115's fixed fee, minus what
                    ' earlier payrolls of the month already credited. A captured CRED then
                    ' overrides it.
                    .Item("CRED").Total = CF2 - A.Item("CRED").AcumuladoMensual
                    If .Item("CRED").Capturado Then
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                    End If

                    ' Net of tax and subsidy. IMP1 1100 and CRED 200 give 900 to withhold in 51.
                    ' IMP1 100 and CRED 300 give −200, stored as is in 51A.
                    Subsidio = .Item("IMP1").Total - .Item("CRED").Total

                    If Subsidio > 0 Then
                        .Item("51").Total = Subsidio
                        .Item("51A").Total = 0
                    Else
                        .Item("51").Total = 0
                        .Item("51A").Total = Subsidio
                    End If

                    'cuando se está en mes contable; sin importar la quincena se hace el calculo anual
                    If mPERIODO.IsMesFin = True Then
                        ' Calendar length of the period's start month, used to prorate the subsidy
                        ' per day.
                        Dim DiasDelMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                        'Para obtener el Ispt Anual
                        'SOLO SE DEBE DE GENERAR IMPUESTO NEGATIVO SI ES EL CALCULO ANUAL
                        '**FINIQUITO**
                        'SE SUMAN LOS DIAS DE CALCULO DEL PERIODO Y LOS ACUMULADOS DEL MES
                        Dim Acumulados As Double = 0
                        Acumulados += .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total
                        ' The IIf takes the absolute value of DINCAP, so incapacity days reduce
                        ' the count whether stored positive or negative. The next two lines repeat
                        ' this for the month's accumulated values.
                        Acumulados = Acumulados - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                        Acumulados += A.Item("DVIG").AcumuladoMensual + A.Item("DPEND").AcumuladoMensual + A.Item("DVAC").AcumuladoMensual
                        Acumulados = Acumulados - (A.Item("DAUS").AcumuladoMensual + IIf(A.Item("DINCAP").AcumuladoMensual < 0, A.Item("DINCAP").AcumuladoMensual * -1, A.Item("DINCAP").AcumuladoMensual))

                        ' At month end a negative IMP1 becomes a refund in 800, and 51A becomes
                        ' the subsidy prorated by net days, negated. CRED 300, a 31-day month and
                        ' 15 net days give 300/31 × 15 ≈ 145.16, stored as −145.16.
                        If mTRABAJADOR.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                            .Item("800").Total = .Item("IMP1").Total * -1
                            .Item("51").Total = 0
                            .Item("51A").Total = .Item("CRED").Total / DiasDelMes * Acumulados * -1

                            ' With no perceptions, IMP1, CRED and 800 are cleared, while 51A keeps
                            ' its prorated value.
                            If .Item("PERC").Total <= 0 Then
                                .Item("IMP1").Total = 0
                                .Item("CRED").Total = 0
                                .Item("800").Total = 0
                            End If
                        ElseIf mTRABAJADOR.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                            ' Refunds are disabled for this worker, so tax, subsidy and both
                            ' withholding concepts are zeroed.
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("51").Total = 0
                            .Item("51A").Total = 0
                        End If
                    End If

                    'TERMINA ISPT

                    '**FINIQUITO**
                    'Verificamos el Reglamento Anterior
                    If .Item("IMP1").Total < 0 Then
                        ' Any IMP1 still negative is moved to 845 as a positive amount and clears
                        ' 51 and 51A. This also runs after the refund branch above when PERC is
                        ' positive, because that branch leaves IMP1 negative; it then zeroes the
                        ' prorated 51A and records the same amount in 845 as in 800.
                        .Item("845").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If

                    ' A captured 51A is applied last, so it overrides every automatic adjustment
                    ' above.
                    If .Item("51A").Capturado Then
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If

                End If

            End With
        Catch ex As Exception
            ' M is used here to identify the worker in the message.
            MessageBox.Show("d_51_Ispt (" + M.Clave.Trim + "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Housing-insurance deduction. A captured concept takes the first nonzero Cap, or Cap1 (zero)
    ''' when none is set. Otherwise, only for a worker with ValorCredito above zero, it charges the
    ''' part of the bimonthly premium not yet collected: premium 30 with 10 accumulated gives 20,
    ''' and 30 or more accumulated gives 0. With no credit and no capture, Total is left unchanged.
    ''' </summary>
    Public Overrides Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim M As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                Dim A As CLS_COLLECTION_CONCEPTOS = mANUALES
                If .Item("56B").Capturado Then
                    If .Item("56B").Cap1 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap1
                    ElseIf .Item("56B").Cap2 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap2
                    ElseIf .Item("56B").Cap3 <> 0 Then
                        .Item("56B").Total = .Item("56B").Cap3
                    Else
                        .Item("56B").Total = .Item("56B").Cap1
                    End If
                ElseIf M.ValorCredito > 0 Then

                    If A.Item("56B").AcumuladoBimestral < gPARAMS02.PolizaSeguroInfonavit Then
                        .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - A.Item("56B").AcumuladoBimestral
                    Else
                        .Item("56B").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            ' Shows the exception text under this label and returns with 56B as far as it was set.
            MessageBox.Show("d_56B_MANTENIMIENTO_VIVIENDA_ : " + ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Sets the vacation days (DVAC) for the settlement. It runs first in ProcesarCalculoFiniquito
    ''' because later formulas such as p_45A read DVAC.Total. When not captured and the settlement
    ''' does not include payroll, Total is left as it was.
    ''' </summary>
    Public Function c_DVAC_DiasVacaciones(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mFINIQUITO As CLS_FINIQUITO)

        Try
            With mCONCEPTOS.Item("DVAC")
                If .Capturado Then
                    'EN LA NUEVA CAPTURA DE VACACIONES PUEDO INGRESAR LAS QUE SON POR DERECHO
                    'PERO EN EL CASO DE LAS CAPTURADAS LAS ELIMINE PARA CAPTURAR SOLO LAS TOMADAS EN EL MES
                    'aqui no deberia de importar en que rango de fecha corresponde el pago de vacaciones.
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                ElseIf mFINIQUITO.ConsideraNomina Then
                    ' The worker's vacation days, with negative values clamped to 0.
                    .Total = IIf(mTRABAJADOR.DiasVacaciones > 0, mTRABAJADOR.DiasVacaciones, 0)

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("c_DVAC_DiasVacaciones : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the whole settlement on one concept collection. Day counters come first, then
    ''' perceptions, then the PERC, EXEN and PGR1 totals, then deductions and tax. Provisions
    ''' follow, and finally the PERC, DEDU and CHEQ totals. Several calls pass "F" to select
    ''' settlement behaviour in the base formulas.
    ''' </summary>
    Public Sub ProcesarCalculoFiniquito(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mHORAsEXTRAS As CLS_TIEMPoEXTRA_COLLECTION,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mFINIQUITO As CLS_FINIQUITO, ByVal LiqPrestamos As Boolean)
        Try

            ' Day counters must precede the perceptions, because pantry and tax read DVAC, DVIG,
            ' DPEND, DICG and DAUS.
            c_DVAC_DiasVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_DPEND_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DVIG_DiasTrabajados(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DAUS_DiasAusentismo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'DPERMISO SIN GOCE DE SUELDO   correccion de capturas
            c_DIPE_DiasPermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'DPERMISO CON GOCE DE SUELDO   correccion de capturas
            c_DICG_DiasPermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'INCIDENCIAS QUE SON CAPTURADOS FUERA DE ESTE SISTEMA Y SE CUENTAN MANUAL
            c_DDESC_DiasDescanso(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DINC_DiasIncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIMA_DiasIncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DIRT_DiasIncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Base salary formula with the settlement flag.
            p_01_Sueldo(mTRABAJADOR, mPERIODO, mCONCEPTOS, "F")

            p_02_SeptimoDia(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_03_DiasPendientes(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_04_CuartosExtras(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06_Faltas(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'EL PERMISO SIN GOCE DE SUELDO pasa al ISIMM
            p_06A_PermisoSinGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_06B_PermisoConGoce(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_07_IncapacidadGeneral(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_07B_IncapacidadMaternidad(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_07C_IncapacidadRiesgo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '10 TIEMPO EXTRA

            p_10_HORAS_EXTRAS_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mHORAsEXTRAS)


            p_13_TurnosDobles(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_17_TiempoExtraFestivoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_18_DescansoTrabajado(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS)
            p_19_PRIMA_DOMINICAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'Vacaciones, se manda al gross DVAC
            p_20_Vacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            p_20A_VacacionesProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            ' Vacation balance liquidation comes before prima vacacional, which receives the
            ' settlement flag.
            p_20B_LiqSaldoVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            p_21_PRIMA_VACACIONAL_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, "F")

            p_22_AyudaTransporte(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_23_Comisiones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_24_AyudaRenta(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_26_Inscentivo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_27_Bono(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '**FINIQUITO**
            'P30
            p_30_AguinaldoProporcion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO)
            p_31_PTU_PAGO_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_32_GratificacionRetiro(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            '***FINIQUITO**
            p_32A_Indemnizacion(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            'INDEMNIZACION EXENTO 07E
            p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_33_PrimaAntiguedad(mTRABAJADOR, mPERIODO, mCONCEPTOS, mFINIQUITO)
            c_EXENTOS_INDEMNIZACION_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_35_Compensaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_35A_CompensacionesAnterior(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_41_PREMIO_ASISTENCIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Concept 42 is set here. The fund liquidation overrides in this class add 42's Total,
            ' so they see this value only when called afterwards.
            p_42_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_45A_DESPENSA_EFECTIVO(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            p_46A_Becas_Capacitacion(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_50_AJUSTE_SUELDOS_NETOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            p_PSGR_PrevisionSocialGravable(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Applies additional perceptions with the settlement flag, after all the individual
            ' perception formulas.
            fnAplicaPercepciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, "F")
            p_890Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Perception total before the exempt/taxable totals and the tax step. It is computed
            ' again at the end.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            'CALCULO PERC. EXENTAS y GRAVADAS

            c_EXEN_EXENTOS_NOMINA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Taxable-perception total. The overtime formulas above added to PGR1 before this
            ' call.
            c_PGR1_PERCEPCION_GRAVADA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' LiqPrestamos is passed through to control loan liquidation in the deduction step.
            fnAplicaSaldoSyDeducciones(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mSALDOS, mHORAsEXTRAS, LiqPrestamos, "F")

            ' Tax uses the settlement variant, with the subsidy flag taken from the settlement.
            d_51_ISPT_ProyectaSUBSMen_FIN(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, mFINIQUITO.AplicaPagoSubs)

            '''''''''''''''''''109''''''''''''''''''''''''''''''''''
            d_51B_REGLAMENTO_86_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            '''''''''''''''''''120''''''''''''''''''''''''''''''''''
            d_51C_REGLAMENTO_79_(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            'IMSS
            '''''''''''''''''''200''''''''''''''''''''''''''''''''''
            d_52_Imss(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            'DESPENSA
            '''''''''''''''''''210''''''''''''''''''''''''''''''''''
            d_53_ValesDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_53A_DescuentoDespensa(mTRABAJADOR, mPERIODO, mCONCEPTOS)


            d_54_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)
            ' Fund deduction, then fund refund, both with the balances collection.
            d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS, mANUALES)

            d_55_PENSION_ALIMENTICIA_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            'INFONAVIT
            '''''''''''''''''''500''''''''''''''''''''''''''''''''''
            d_56_CreditoInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_56A_AJUSTE_INFONAVIT_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            ' Resolves to this class's override of the housing-insurance deduction.
            d_56B_SEGURO_VIVIENDA_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            d_57_FONACOT_(mTRABAJADOR, mPERIODO, mCONCEPTOS, mSALDOS)
            d_59_ALIMENTOS_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            d_590Z_AJUSTE_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            ' Provisions are calculated after all perceptions and deductions are in place.
            c_PIMSP_ProvisionImss(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PINFP_ProvisionInfonavit(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_AGUI_ProvisionAguinaldo(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PVAC_ProvisionVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_SAR_ProvisionSAR(mTRABAJADOR, mPERIODO, mCONCEPTOS)

            c_PROPV_ProvisionPrimaVacaciones(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_PIMTP_Prov_Imss_Trab_Pat(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)
            c_PIMTPC_Prov_Imss_Trab_Pat_cyv(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES)

            ' Final totals: perceptions again, deductions, then the net pay from both.
            c_PERC_PERCEPCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DEDU_DEDUCCIONES_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_CHEQ_NOMINA_ELECTRONICA2_(mTRABAJADOR, mPERIODO, mCONCEPTOS)
            c_DOS_POR_CIENTO_SN_(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch ex As Exception
            ' This single Try covers every step. An exception reaching here stops the remaining
            ' calls, while the methods shown in this class catch their own exceptions and let the
            ' sequence continue.
            MessageBox.Show("CLS_GARDAZO_fin.ProcesarCalculoFiniquito : " & ex.Message)
        End Try

    End Sub

End Class
