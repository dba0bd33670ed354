' Computes payroll concept amounts for one worker and one period. Each routine reads and writes
' entries of a concept collection keyed by code, using the fields Total, Cap1 to Cap3, Capturado,
' Exento and Gravado. The annual collection supplies amounts accumulated so far, and gPARAMS02
' supplies rates and switches. A common pattern lets a captured value, usually the first nonzero
' of Cap1, Cap2, Cap3, replace the computed Total. Routines 45, 50 and 56B add to the taxable
' bases PSGR and PGR1, which d_51_ISPT_ reads, so they must run before it for their amounts to be
' taxed. Every routine catches its own exception, shows it in a message box and returns Nothing,
' possibly leaving the collection partly updated.
Option Explicit On
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MODELO
Imports LORVAVEX.ESPIRIT.LOGICA_NEGOCIOS

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

    ''' <summary>
    ''' Folds 44, 44A and 28 into 44Z. If 44Z is captured, it takes the first nonzero of Cap1, Cap2,
    ''' Cap3; when all three are zero it keeps its previous Total. Otherwise 44Z is the sum of the
    ''' three source totals. The source totals are then zeroed, and 44Z is left with no exempt or
    ''' taxed split.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
                    ' Example: 44 = 100, 44A = 50 and 28 = 25 give 44Z = 175.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                'LA 44, 44A Y 28 DEBEN DE LLEVAR CERO
                .Item("44").Total = 0
                ' The zeroing runs in both branches, so when 44Z was captured the amounts in 44,
                ' 44A and 28 are discarded rather than added to it.
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' Exento and Gravado are both set to 0 whatever Total ends up being.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch EX As Exception
            ' An exception shows its message and ends the routine, so some of the writes above may
            ' already have happened.
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the amount for concept 45 and its exempt part. The exempt part is capped by what
    ''' remains of a 30-day exemption after the EX49 amount already accumulated in mANUALES. When
    ''' the result is positive, the routine writes 45, 49 and EX49 and adds the non-exempt remainder
    ''' to PSGR. The collections mSALDOS and mTIEMPoEXTRA are accepted but not read.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cPERIODO As CLS_PERIODO

        Dim cCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim cANUALES As CLS_COLLECTION_CONCEPTOS

        Dim DiasTrabajados As Double
        Dim DiasAcumulado As Double
        Dim DIASOBT As Double
        Dim DiasMes As Double
        Dim UMA_Diario As Double
        Dim ExentoUma As Double
        Dim cTOPEX45 As Double
        Dim cEXENTO49 As Double

        Dim cEX49 As Double
        Dim cTotal As Double
        Dim cMinPsgr As Double

        Try

            cPERIODO = mPERIODO
            cTRABAJADOR = mTRABAJADOR
            cCONCEPTOS = mCONCEPTOS
            cANUALES = mANUALES

            DiasTrabajados = 0
            DIASOBT = 0
            DiasAcumulado = 0
            DiasMes = 0
            UMA_Diario = 0.0#
            ExentoUma = 0.0#
            cTOPEX45 = 0.0#
            cEXENTO49 = 0.0#
            cTotal = 0.0#
            cEX49 = 0.0#

            'Dias trabajados 
            DIASOBT = 0
            ' Days worked in the period are DVIG + DVAC + SEPD + DPEND minus (DAUS - DIASO).
            DiasTrabajados += cCONCEPTOS("DVIG").Total
            DiasTrabajados += cCONCEPTOS("DVAC").Total
            DiasTrabajados += cCONCEPTOS("SEPD").Total
            DiasTrabajados += cCONCEPTOS("DPEND").Total
            DIASOBT = cCONCEPTOS("DAUS").Total
            DIASOBT = DIASOBT - cCONCEPTOS("DIASO").Total
            ' Example: DVIG 15, DAUS 2 and DIASO 1 give DIASOBT = 1, so DiasTrabajados = 14.
            DiasTrabajados -= DIASOBT

            'Si la fecha de ingreso del trabajador esta en medio de la quincena a calcular 
            'los dias se cuentan desde el ingreso hasta el fin del periodo, incluyendo ambos dias
            If cTRABAJADOR.FechaIngreso >= cPERIODO.FechaInicial And cTRABAJADOR.FechaIngreso <= cPERIODO.FechaFinal Then
                ' When the hire date falls inside the period, this replaces the concept-based
                ' count entirely, and absences are ignored. Example: hired on the 10th with the
                ' period ending on the 15th gives DateDiff 5 + 1 = 6 days.
                DiasTrabajados = DateDiff(DateInterval.Day, cTRABAJADOR.FechaIngreso, cPERIODO.FechaFinal) + 1
            End If

            '-----------------
            'Dias acumulados en el año
            DiasAcumulado = 0

            DiasAcumulado += cANUALES("DVIG").AcumuladoMensual
            DiasAcumulado += cANUALES("DVAC").AcumuladoMensual
            DiasAcumulado += cANUALES("SEPD").AcumuladoMensual
            DiasAcumulado += cANUALES("DPEND").AcumuladoMensual
            ' In the annual count DAUS is subtracted and DIASO is added, following the same signs
            ' as the period formula above.
            DiasAcumulado -= cANUALES("DAUS").AcumuladoMensual
            DiasAcumulado += cANUALES("DIASO").AcumuladoMensual

            'Decidir si es sueldo minimo o UMA 
            DiasMes = System.DateTime.DaysInMonth(Year(cPERIODO.FechaInicial), _
                                                   Month(cPERIODO.FechaInicial))

            ' AplicaUma is compared as the text "SI". Any other value selects the minimum wage
            ' rate as the daily rate for the cap.
            UMA_Diario = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", _
                            gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Exento_UMA is used directly as the IIf condition. It picks the daily rate that the
            ' 30-day exemption is built from.
            ExentoUma = IIf(mCONCEPTOS.Item("45").Exento_UMA, _
                            gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'Calculo del Tope
            '-----------
            cTOPEX45 = (UMA_Diario * (15 + cCONCEPTOS("DPEND").Total))

            'Calculo del Tope de 30 dias
            cEXENTO49 = (ExentoUma * 30)

            'Validacion de lo exento acumulado
            cEXENTO49 = cEXENTO49 - cANUALES("EX49").AcumuladoMensual
            ' The cap computed above is UMA_Diario × (15 + DPEND). The remaining exemption is 30 ×
            ' ExentoUma minus the accumulated EX49, floored at 0. Example: a rate of 100 gives
            ' 3000; with 2500 accumulated, 500 remains; with 3200 accumulated, 0 remains.
            cEXENTO49 = IIf(cEXENTO49 <= 0, 0, cEXENTO49)

            'depende del tipo de nomina
            cTotal = 0
            ' For a captured 45, only Cap1 counts; Cap2 and Cap3 are ignored. The captured amount
            ' is not limited by cTOPEX45, and its exempt part is the smaller of the amount and the
            ' remaining exemption.
            If cCONCEPTOS("45").Capturado Then
                'si lo capturó el usuario
                If cCONCEPTOS("45").Cap1 <> 0 Then
                    cTotal = cCONCEPTOS("45").Cap1
                Else
                    cTotal = 0
                End If

                If cTotal > cEXENTO49 Then
                    cEX49 = cEXENTO49
                Else
                    cEX49 = cTotal
                End If
            Else
                'si no lo capturó el usuario se aplica la regla de los vales de despensa
                'según la actividad o factor del trabajador
                If cTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    ' Only workers whose trimmed CategoriaFactor is "S" get a computed amount. Any
                    ' other category leaves cTotal at 0, and nothing is written below.
                    cMinPsgr = gPARAMS02.ValesDespensaSp
                    ' Example: a daily wage of 200, 14 days and ValesDespensaSp of 0.1 give 280.
                    ' With UMA_Diario 100 and DPEND 0 the cap is 1500, so 280 stands.
                    cTotal = (cTRABAJADOR.SueldoDiario * DiasTrabajados) * cMinPsgr

                    If cTotal > cTOPEX45 Then
                        cTotal = cTOPEX45
                    End If

                    ' The exempt part is the smaller of the amount and the remaining exemption.
                    ' Example: an amount of 600 with 500 remaining gives cEX49 = 500.
                    If cTotal > cEXENTO49 Then
                        cEX49 = cEXENTO49
                    Else
                        cEX49 = cTotal
                    End If
                End If
            End If

            'Si hay total se asigna
            If cTotal > 0 Then
                ' Nothing is written when cTotal is 0 or less, so 45, 49, EX49 and PSGR keep
                ' whatever they held before.
                cCONCEPTOS("45").Total = cTotal
                cCONCEPTOS("45").Exento = cEX49

                cCONCEPTOS("49").Total = cEX49
                cCONCEPTOS("EX49").Total = cEX49

                ' PSGR accumulates with +=, so each run adds the non-exempt part again. Example:
                ' 600 total with 500 exempt adds 100, while 280 fully exempt adds 0.
                cCONCEPTOS("PSGR").Total += cCONCEPTOS("45").Total - cCONCEPTOS("45").Exento

            End If

        Catch EX As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & cTRABAJADOR.Clave.Trim & "): " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 45A from the period's days worked. The amount is Cap1 when captured,
    ''' otherwise 10% of the daily wage times the days. It is then capped at the daily rate (UMA or
    ''' minimum wage, chosen by AplicaUma) times the same days, and the whole amount is taxed.
    ''' Annual days are summed but take no part in the result.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim DiasTrabajados As Double
        Dim cDiasMensual As Double
        Dim cDiasMes As Double
        Dim ExentoUma As Double

        Try

            With mCONCEPTOS

                ' Total is reset first, so a failure further down leaves 45A at 0 rather than at a
                ' stale amount.
                .Item("45A").Total = 0

                ' The kardex is loaded before SueldoDiario is read in the uncaptured branch below.
                mTRABAJADOR.LoadKardexBasico()

                cDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial),
                                                       Month(mPERIODO.FechaInicial))

                DiasTrabajados = .Item("DVIG").Total + .Item("DVAC").Total _
                                    + .Item("SEPD").Total + .Item("DPEND").Total

                ' The subtraction uses the same formula as in p_45_ValesDespensa: DAUS minus
                ' DIASO. Example: 15 days, DAUS 2 and DIASO 1 leave 14.
                DiasTrabajados = DiasTrabajados - (.Item("DAUS").Total - .Item("DIASO").Total)

                '____________________________________________________________________________________
                'Acumulados mensuales
                '____________________________________________________________________________________

                cDiasMensual = mANUALES("DVIG").AcumuladoMensual _
                                    + mANUALES("DVAC").AcumuladoMensual _
                                    + mANUALES("SEPD").AcumuladoMensual _
                                    + mANUALES("DPEND").AcumuladoMensual

                cDiasMensual = cDiasMensual - (mANUALES("DAUS").AcumuladoMensual _
                                                + mANUALES("DIASO").AcumuladoMensual)


                ' Example: a daily rate of 100 over 14 days gives a cap of 1400.
                ExentoUma = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasTrabajados

                If mCONCEPTOS("45A").Capturado Then
                    .Item("45A").Total = mCONCEPTOS("45A").Cap1
                Else
                    ' Example: a daily wage of 200 over 14 days gives 200 × 14 × 0.1 = 280, which
                    ' is below the cap.
                    .Item("45A").Total = mTRABAJADOR.SueldoDiario * DiasTrabajados * 0.1
                End If

                ' The cap applies to captured amounts too, so a Cap1 of 2000 with a 1400 cap ends
                ' as 1400.
                If .Item("45A").Total > ExentoUma Then
                    .Item("45A").Total = ExentoUma
                End If

                ' Exento is forced to 0, so Gravado always equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes concept 46, but only when gPARAMS02.Subsidio_Incap is nonzero. Otherwise 46 is left
    ''' untouched. The first nonzero capture sets Total: Cap1 counts days paid at 40% of the daily
    ''' wage, Cap2 counts days at the full wage, and Cap3 is taken as an amount.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If gPARAMS02.Subsidio_Incap <> 0 Then
                    If .Item("46").Cap1 <> 0 Then
                        ' Example: a daily wage of 300 with Cap1 = 3 gives 300 × 0.4 × 3 = 360.
                        ' With no nonzero capture, Total keeps its previous value.
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If


                    ' Setting 1 makes the whole amount taxed, and setting 2 makes it all exempt.
                    ' Any other nonzero setting leaves Exento and Gravado unchanged.
                    If gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If
                    If gPARAMS02.Subsidio_Incap = 2 Then
                        .Item("46").Exento = .Item("46").Total
                        .Item("46").Gravado = 0
                    End If
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 50 from the first nonzero of Cap1, Cap2, Cap3; with none, the previous Total
    ''' stays. The amount is added to PGR1 and is fully taxed. This must run before d_51_ISPT_ or
    ''' d_51_ISPT_Proyecta for the amount to reach their tax base.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' PGR1 accumulates with +=, so running this twice, or running it with a leftover
                ' Total, adds the amount again.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With

        Catch EX As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 56B by the same rule as p_50_AJUSTE_SUELDOS_NETOS_: the first nonzero capture,
    ''' otherwise the previous Total. The amount is added to PGR1 and is fully taxed. The last three
    ''' parameters are not read.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Try

            With mCONCEPTOS
                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' This addition feeds the PGR1 base used by the ISR routines further down in the
                ' class.
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento
            End With

        Catch EX As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' When 890Z is captured, Total becomes Cap1, even if Cap1 is 0. Otherwise Total is left as it
    ''' is.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' When 590Z is captured, Total becomes Cap1, even if Cap1 is 0. Otherwise Total is left as it
    ''' is.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try

            With mCONCEPTOS
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With

        Catch EX As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes 51B, the tax attributed to amounts under 08A, 31 and 31A whose Reglamento is 86.
    ''' For each such amount, a monthly share (amount / 365 × 30.4) is added to a 30-day base
    ''' salary, and the tax difference with and without it becomes a rate. That rate is then applied
    ''' to the full amount. A captured 51B replaces all of this with Cap1.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        'ESTE SE CALCULA POR PERIODO DE DIAS TRABAJADOS EN EL EJERCICIO
        'PTU .Item("08A").Total 
        'LIQ FAL DE ANT %. .Item("31").Total 

        Dim cGravDprop As Double
        Dim cGravDExc As Double

        Dim DiasMes As Double

        Dim PtuDppPp As Double
        Dim PtuExPp As Double

        Dim MontoProyectado As Double
        Dim IsrPtu As Double
        Dim PorIsr As Double

        Dim cISRIncAguin As CLS_IMPUESTOS
        Dim cISRSinAguin As CLS_IMPUESTOS

        ' Holds 30 times SueldoDiario (set below). Every tax difference is measured against this
        ' base.
        Dim SalarioDiarioBase As Double

        Dim _155 As Double
        Dim _156 As Double

        ' A separate object keeps the tax of the base salary. The other object is recalculated for
        ' each amount, so its ISPT always reflects the most recent projection.
        cISRIncAguin = New CLS_IMPUESTOS
        cISRSinAguin = New CLS_IMPUESTOS

        Dim cISR31V46 As CLS_IMPUESTOS

        cISR31V46 = New CLS_IMPUESTOS


        Try

            With mCONCEPTOS

                '----------------------------------------------------------------------
                DiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial),
                                                       Month(mPERIODO.FechaInicial))
                '----------------------------------------------------------------------
                'Espacio para el calculo directo del ISR Art 113 (sin subsidio)

                SalarioDiarioBase = mTRABAJADOR.SueldoDiario * 30

                ' _155 collects the result for 08A, and _156 collects the results for 31 and 31A.
                ' Both start at 0 so that skipped concepts add nothing.
                _155 = 0
                _156 = 0

                'ISR del salario base, sin la PTU
                '----------------------------------------------------------------
                cISRSinAguin.CalculoReglamento113SinSubsEmp_(SalarioDiarioBase)

                ' A captured 51B skips every calculation, including the floor at zero.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    'EXCENTAS
                    If .Item("08A").Reglamento = 86 Then

                        PtuExPp = .Item("08A").Total
                        ' Example: 08A = 3650 gives 3650 / 365 × 30.4 = 304 as the monthly share
                        ' added to the base.
                        cGravDExc = PtuExPp / 365 * 30.4

                        MontoProyectado = SalarioDiarioBase + cGravDExc
                        cISRIncAguin.CalculoReglamento113SinSubsEmp_(MontoProyectado)

                        ' The difference between the two ISPT values is the tax caused by the
                        ' added monthly share alone.
                        IsrPtu = cISRIncAguin.ISPT - cISRSinAguin.ISPT

                        If cGravDExc <> 0 Then
                            ' Example: if the tax rose by 30 on a share of 304, the rate is about
                            ' 0.0987, and applying it to the full 3650 gives about 360. The check
                            ' above avoids dividing by zero when the share is 0.
                            PorIsr = IsrPtu / cGravDExc
                            _155 = PtuExPp * PorIsr
                        Else
                            _155 = 0
                        End If

                    Else
                        _155 = 0
                    End If

                    'GRAVADAS

                    If .Item("31").Reglamento = 86 Then

                        ' Only the non-exempt part of 31, its Total minus EX31, is projected and
                        ' taxed.
                        PtuDppPp = .Item("31").Total - .Item("EX31").Total
                        cGravDprop = PtuDppPp / 365 * 30.4

                        MontoProyectado = SalarioDiarioBase + cGravDprop
                        ' cISRIncAguin is reused here, which overwrites the ISPT from the 08A
                        ' step. That earlier value is no longer needed by this point.
                        cISRIncAguin.CalculoReglamento113SinSubsEmp_(MontoProyectado)

                        'Se espera el ISR que corresponde a todo a PTU gravado
                        IsrPtu = cISRIncAguin.ISPT - cISRSinAguin.ISPT

                        If cGravDprop <> 0 Then
                            PorIsr = IsrPtu / cGravDprop
                            _156 = _156 + PtuDppPp * PorIsr
                        Else
                            _156 += 0
                        End If

                    Else
                        _156 += 0
                    End If

                    'TRABAJADOS ANTERIOR
                    If .Item("31A").Reglamento = 86 Then
                        ' 31A is taken whole, with no exempt part subtracted.
                        PtuDppPp = .Item("31A").Total
                        cGravDprop = PtuDppPp / 365 * 30.4

                        MontoProyectado = SalarioDiarioBase + cGravDprop
                        cISRIncAguin.CalculoReglamento113SinSubsEmp_(MontoProyectado)

                        IsrPtu = cISRIncAguin.ISPT - cISRSinAguin.ISPT

                        If cGravDprop <> 0 Then
                            PorIsr = IsrPtu / cGravDprop
                            ' The result is added to _156, so the amounts from 31 and 31A are
                            ' summed.
                            _156 = _156 + PtuDppPp * PorIsr
                        Else
                            _156 += 0
                        End If

                    Else
                        _156 += 0
                    End If

                    '----------------------------------------------------------------------
                    'Debe de tener su propia columna de impuestos, 
                    'el impuesto obtenido debe sumarse con el de la parte gravada
                    .Item("51B").Total = _156 + _155

                    ' A negative sum, which can arise from a negative amount or a negative tax
                    ' difference, is floored at 0.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

            End With

        Catch EX As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the period tax entirely to MOD_FUNCIONES.CalculaISRNominaSegunTabla. The method is
    ''' Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)

        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes period ISR from a monthly base built from PGR1 + PSGR, counting both the
    ''' accumulated and the current amounts. Tax comes from the table 113 row and credit from the
    ''' table 115 row for that base. At month end, accumulated amounts are subtracted; otherwise
    ''' results are prorated by days worked over DiasProyecta. The net IMP1 - CRED goes to 51 when
    ''' positive or to 51A as a negative value. A month-end refund adjustment and captured 51 or 51A
    ''' then override the result.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                      ByVal mPERIODO As CLS_PERIODO,
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO
        Dim cANUALES As CLS_COLLECTION_CONCEPTOS

        Dim cLimiteInferior As Double
        Dim cCuotaFija As Double
        Dim cExcedente As Double

        Dim cISRMensual As Double
        Dim cISR As Double

        Dim cCredito As Double
        Dim cPgUsado As Double

        Dim DiasProyecta As Double
        Dim DiasTrab As Double
        Dim DiasAcum As Double

        Try

            cTRABAJADOR = mTRABAJADOR
            cCONCTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            cANUALES = mANUALES


            ' DiasProyecta is the number of days a partial period is projected to, and back from.
            DiasProyecta = gPARAMS02.DiasProyecta

            '_____________________________________________________________________________________
            'DIAS TRABAJADOS PARA CALCULAR EL IMPUESTO
            '_____________________________________________________________________________________
            DiasTrab = cCONCTOS("DVIG").Total _
                        + cCONCTOS("SEPD").Total _
                        + cCONCTOS("DPEND").Total _
                        + cCONCTOS("DVAC").Total _
                        + cCONCTOS("DIASC").Total

            ' This count includes DIASC, and unlike p_45 it does not offset DAUS with DIASO.
            ' Example: DVIG 15 and DAUS 1 give 14.
            DiasTrab = DiasTrab - cCONCTOS("DAUS").Total
            DiasAcum = cANUALES("DVIG").AcumuladoMensual _
                        + cANUALES("SEPD").AcumuladoMensual _
                        + cANUALES("DPEND").AcumuladoMensual _
                        + cANUALES("DVAC").AcumuladoMensual _
                        + cANUALES("DIASC").AcumuladoMensual
            DiasAcum = DiasAcum - cANUALES("DAUS").AcumuladoMensual
            '_____________________________________________________________________________________

            If cCONCTOS("PGR1").Total + cCONCTOS("PSGR").Total > 0 Then

                If cPERIODO.IsMesFin Then
                    ' At month end, the base is the full accumulated + current taxable amount with
                    ' no scaling. When DiasTrab is 0, the base is 0.
                    cPgUsado = IIf(DiasTrab > 0, (cANUALES("PGR1").AcumuladoMensual + cCONCTOS("PGR1").Total + cANUALES("PSGR").AcumuladoMensual + cCONCTOS("PSGR").Total), 0)
                Else
                    ' Example: 5000 current PGR1, nothing accumulated, DiasTrab 15 and
                    ' DiasProyecta 30.4 give 5000 / 15 × 30.4 ≈ 10133.33.
                    cPgUsado = IIf(DiasTrab > 0, (cANUALES("PGR1").AcumuladoMensual + cCONCTOS("PGR1").Total + cANUALES("PSGR").AcumuladoMensual + cCONCTOS("PSGR").Total) / DiasTrab * DiasProyecta, 0)
                End If

                ' A captured PGR1 replaces both its Total and the base, with no scaling. This only
                ' happens when the current PGR1 + PSGR was already positive.
                If cCONCTOS("PGR1").Cap1 <> 0 Then
                    cCONCTOS("PGR1").Total = cCONCTOS("PGR1").Cap1
                    cPgUsado = cCONCTOS("PGR1").Total

                ElseIf cCONCTOS("PGR1").Cap2 <> 0 Then
                    cCONCTOS("PGR1").Total = cCONCTOS("PGR1").Cap2
                    cPgUsado = cCONCTOS("PGR1").Total

                ElseIf cCONCTOS("PGR1").Cap3 <> 0 Then
                    cCONCTOS("PGR1").Total = cCONCTOS("PGR1").Cap3
                    cPgUsado = cCONCTOS("PGR1").Total

                End If

                Dim oTablaImpuestos113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(cPgUsado)
                Dim oTablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(cPgUsado)
                Dim oTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(cPgUsado)  'Se obtiene nueva para credito

                ' Excedente is stored as a percentage, which is why it is divided by 100.
                cLimiteInferior = oTablaImpuestos113.LimiteInferior
                cCuotaFija = oTablaImpuestos113.CuotaFija
                cExcedente = oTablaImpuestos113.Excedente / 100

                ' Example: a base of 10133.33 with a row of limit 10000, 20% and fixed fee 1000
                ' gives 133.33 × 0.20 + 1000 ≈ 1026.67.
                cISRMensual = (cPgUsado - cLimiteInferior) * cExcedente + cCuotaFija
                'Si es fin de mes, mensual y movimiento a lo que lleve el año
                If cPERIODO.IsMesFin Then
                    ' At month end, tax already accumulated in IMP1 is subtracted, so this period
                    ' carries only the remainder. The result can go negative.
                    cISRMensual -= cANUALES("IMP1").AcumuladoMensual
                Else
                    'Si no es fin de mes, se busca el mensual segun esta
                    'trabajando
                    cISRMensual = cISRMensual / DiasProyecta * DiasTrab
                End If

                ' Off month end, the tax was scaled by DiasTrab / DiasProyecta, e.g. 1026.67 /
                ' 30.4 × 15 ≈ 506.58. A captured IMP1 then replaces this value with Cap1.
                cCONCTOS("IMP1").Total = cISRMensual

                If cCONCTOS("IMP1").Capturado Then
                    cCONCTOS("IMP1").Total = cCONCTOS("IMP1").Cap1
                End If

                ' SUBS is always reset here and never given a computed value.
                cCONCTOS("SUBS").Total = 0

                ' The credit is the fixed fee of the table 115 row selected by the same base.
                cCredito = oTablaImpuestos115.CuotaFija

                If cPERIODO.IsMesFin Then
                    'solo se le restan lo acumulado si es fin de mes y movimiento a lo que lleve el año
                    cCredito -= cANUALES("CRED").AcumuladoMensual
                    ' At month end, the accumulated CRED is subtracted first, and the remainder is
                    ' prorated by the period's Dias.
                    cCredito = cCredito / cPERIODO.Dias * DiasTrab
                Else
                    'Si no es fin de mes, se busca el mensual segun esta
                    'trabajando
                    cCredito = cCredito / DiasProyecta * DiasTrab
                End If

                cCONCTOS("CRED").Total = cCredito

                ' A captured CRED replaces the computed credit before the net is taken.
                If cCONCTOS("CRED").Capturado Then
                    cCONCTOS("CRED").Total = cCONCTOS("CRED").Cap1
                End If

            Else
                ' With no positive taxable base, tax and credit are cleared.
                cCONCTOS("IMP1").Total = 0
                cCONCTOS("SUBS").Total = 0
                cCONCTOS("CRED").Total = 0
            End If

            ' When IMP1 equals CRED, including both being 0, neither branch runs, and 51 and 51A
            ' keep whatever they held before.
            cISR = cCONCTOS("IMP1").Total - cCONCTOS("CRED").Total

            If cISR > 0 Then
                cCONCTOS("51").Total = cISR
                cCONCTOS("51A").Total = 0
            ElseIf cISR < 0 Then
                cCONCTOS("51").Total = 0
                ' 51A is stored as a negative number: the amount of credit that exceeds the tax.
                cCONCTOS("51A").Total = cISR
            End If

            'DEVOLUCION

            If cPERIODO.IsMesFin And cCONCTOS("PERC").Total > 0 Then

                'Obtencion de numero de dias que tiene el mes actual
                Dim TotalDias As Integer = System.DateTime.DaysInMonth(Year(cPERIODO.FechaInicial), _
                                                       Month(cPERIODO.FechaInicial))

                '---------------------------------------------------------------------
                'CALCULO DE DIAS TRABAJADOS EN MES DEL ISR
                '-------------------------------------------------------------------
                'Esto es solo cuando se trata de pago de mes !!!!!!!!!!!!

                Dim Diasfoa As Double
                ' Diasfoa is used only in the refund path below. It counts days for the whole
                ' month so far, combining current and accumulated amounts.
                Diasfoa = 0

                Diasfoa += cCONCTOS("DVIG").Total
                Diasfoa += cCONCTOS("SEPD").Total
                Diasfoa += cCONCTOS("DPEND").Total
                Diasfoa += cCONCTOS("DVAC").Total

                ' DINCAP is subtracted as an absolute value whichever sign it is stored with.
                ' Example: DVIG 15, DAUS 1 and DINCAP -2 give 12 before the accumulated days are
                ' added.
                Diasfoa = Diasfoa - (cCONCTOS("DAUS").Total + IIf(cCONCTOS("DINCAP").Total < 0, cCONCTOS("DINCAP").Total * -1, cCONCTOS("DINCAP").Total))

                ' Adding the accumulated days extends the count from this period to the month to
                ' date.
                Diasfoa += cANUALES("DVIG").AcumuladoMensual
                Diasfoa += cANUALES("SEPD").AcumuladoMensual
                Diasfoa += cANUALES("DPEND").AcumuladoMensual
                Diasfoa += cANUALES("DVAC").AcumuladoMensual

                Diasfoa = Diasfoa - (cANUALES("DAUS").AcumuladoMensual + IIf(cANUALES("DINCAP").AcumuladoMensual < 0, cANUALES("DINCAP").AcumuladoMensual * -1, cANUALES("DINCAP").AcumuladoMensual))


                'SI EL SISTEMA ESTA CONFIGURADO PARA CALCULAR LA DEVOLUCION DEL DEL ISR SOBRE EL SUBSIDIO
                If cTRABAJADOR.Aplica_Dev_ISR And cCONCTOS("IMP1").Total < 0 Then

                    'IMPUESTO
                    cCONCTOS("800").Total = cCONCTOS("IMP1").Total * -1
                    ' When the worker has Aplica_Dev_ISR set and IMP1 is negative, 800 has already
                    ' received IMP1 as a positive amount. 51 is cleared, and 51A becomes the
                    ' credit prorated by Diasfoa over the month's days, as a negative value.
                    ' Example: CRED 300, 30 days in the month and Diasfoa 30 give 51A = -300.
                    cCONCTOS("51").Total = 0

                    'Resulta en dev de isr la parte que esta a credito
                    'disponible contra el que se esta a subsidio
                    'ISR SUBSIDIO AL EMPLEO
                    cCONCTOS("51A").Total = cCONCTOS("CRED").Total / TotalDias * Diasfoa * -1

                    If cCONCTOS("PERC").Total <= 0 Then
                        cCONCTOS("IMP1").Total = 0
                        cCONCTOS("CRED").Total = 0
                        cCONCTOS("800").Total = 0
                    End If
                ElseIf Not cTRABAJADOR.Aplica_Dev_ISR And cCONCTOS("IMP1").Total < 0 Then

                    'IMPUESTO,CRED,ISR SUBSIDIO AL EMPLEO
                    cCONCTOS("IMP1").Total = 0
                    ' Without Aplica_Dev_ISR, a negative month-end IMP1 clears tax, credit, 51 and
                    ' 51A together.
                    cCONCTOS("CRED").Total = 0
                    cCONCTOS("51").Total = 0
                    cCONCTOS("51A").Total = 0

                End If

            End If

            ' Captures are applied last, so they override every computed and refund value. Only
            ' Cap1 is used here.
            If cCONCTOS("51").Capturado Then
                cCONCTOS("51").Total = cCONCTOS("51").Cap1
                cCONCTOS("51A").Total = 0
            End If

            ' This check runs after the one for 51, so when both are captured, 51A wins and 51
            ' ends at 0.
            If cCONCTOS("51A").Capturado Then
                cCONCTOS("51").Total = 0
                cCONCTOS("51A").Total = cCONCTOS("51A").Cap1
            End If

        Catch EX As Exception
            MessageBox.Show("d_51_ISR_ (" & cTRABAJADOR.Clave.Trim & "): " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Spreads the month's tax over the payroll sequences still left in the month. The base is the
    ''' current PGR1 times the remaining sequences plus the accumulated PGR1, or Cap1 when PGR1 is
    ''' captured. Tax and credit for that base, each minus its accumulated amount, are divided by
    ''' the remaining sequences. The net goes to 51 or 51A, and captures override it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Dim cTRABAJADOR As CLS_TRABAJADORc
        Dim cCONCTOS As CLS_COLLECTION_CONCEPTOS
        Dim cPERIODO As CLS_PERIODO
        Dim cANUALES As CLS_COLLECTION_CONCEPTOS

        Dim cLimiteInferior As Double
        Dim cCuotaFija As Double
        Dim cExcedente As Double

        Dim cISRMensual As Double
        Dim cISR As Double

        Dim cCredito As Double
        Dim cPgUsado As Double
        ''''
        Dim dtLimite As CLS_TABLAS_IMPUESTOS
        Dim dtSubsidio As CLS_TABLAS_IMPUESTOS
        Dim dtCredito As CLS_TABLAS_IMPUESTOS
        ''''
        Dim cDiasXProyectar As Integer

        Try

            cTRABAJADOR = mTRABAJADOR
            cCONCTOS = mCONCEPTOS
            cPERIODO = mPERIODO
            cANUALES = mANUALES


            ' Example: 4 sequences in the month with the current one being 2 gives 4 - 2 + 1 = 3
            ' sequences, this one included.
            cDiasXProyectar = cPERIODO.SecuenciasMes - cPERIODO.SecuenciaActual + 1

            ' The minimum is 1, which keeps the divisions further down from using zero or a
            ' negative count.
            If cDiasXProyectar <= 0 Then
                cDiasXProyectar = 1
            End If

            'PGR1 Fecha De Inicio De Relacion Laboral Posterior Al Primer Dia De Semana
            '_____________________________________________________________________________________
            If cCONCTOS("PGR1").Capturado Then
                cCONCTOS("PGR1").Total = cCONCTOS("PGR1").Cap1
                cPgUsado = cCONCTOS("PGR1").Total
            Else
                ' Example: PGR1 2000 with 3 sequences left and 2000 accumulated gives a projected
                ' monthly base of 8000.
                cPgUsado = cCONCTOS("PGR1").Total * cDiasXProyectar + cANUALES("PGR1").AcumuladoMensual
            End If
            '_____________________________________________________________________________________

            If cCONCTOS("PGR1").Total > 0 Then
                ''''
                dtLimite = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(cPgUsado)
                dtSubsidio = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(cPgUsado)
                dtCredito = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(cPgUsado)
                ''''''''''''''''''''''''
                'IMP1 Impuesto Sobre La Renta Mensual Con Tarifa Provisional
                '_____________________________________________________________________________________

                If cCONCTOS("IMP1").Capturado Then
                    cCONCTOS("IMP1").Total = cCONCTOS("IMP1").Cap1

                Else
                    cLimiteInferior = dtLimite.LimiteInferior
                    cCuotaFija = dtLimite.CuotaFija
                    cExcedente = dtLimite.Excedente / 100

                    cISRMensual = (cPgUsado - cLimiteInferior) * cExcedente + cCuotaFija

                    ' Example: a tax of 1200 on the 8000 base minus 400 already accumulated in
                    ' IMP1 leaves 800 for the rest of the month.
                    cCONCTOS("IMP1").Total = cISRMensual - cANUALES("IMP1").AcumuladoMensual
                End If
                '_____________________________________________________________________________________

                'CRED Crédito Al Salario Mensual *Calculo Anual
                '_____________________________________________________________________________________
                If cCONCTOS("CRED").Capturado Then
                    cCONCTOS("CRED").Total = cCONCTOS("CRED").Cap1
                Else
                    cCredito = dtCredito.CuotaFija
                    ' The credit is the fixed fee of the table 115 row minus the credit already
                    ' accumulated in CRED.
                    cCONCTOS("CRED").Total = cCredito - cANUALES("CRED").AcumuladoMensual
                End If
                '_____________________________________________________________________________________

                'Proyectado
                cCONCTOS("IMP1").Total = cCONCTOS("IMP1").Total / cDiasXProyectar
                ' Both values, captured ones included, are divided by the remaining sequences.
                ' Example: 800 over 3 gives about 266.67, and a captured Cap1 of 900 becomes 300.
                cCONCTOS("CRED").Total = cCONCTOS("CRED").Total / cDiasXProyectar
            Else
                ' A base of 0 or less, including a captured Cap1 of 0, clears tax, credit and
                ' SUBS.
                cCONCTOS("IMP1").Total = 0
                cCONCTOS("CRED").Total = 0
                cCONCTOS("SUBS").Total = 0
            End If

            ' As in d_51_ISPT_, a net of exactly 0 leaves 51 and 51A with their previous values.
            cISR = cCONCTOS("IMP1").Total - cCONCTOS("CRED").Total
            If cISR > 0 Then
                cCONCTOS("51").Total = cISR
                cCONCTOS("51A").Total = 0
            ElseIf cISR < 0 Then
                cCONCTOS("51").Total = 0
                cCONCTOS("51A").Total = cISR
            End If

            ' A captured 51 takes the first nonzero of Cap1, Cap2, Cap3. If all three are 0, the
            ' computed 51 stays, but 51A is still cleared.
            If cCONCTOS("51").Capturado Then
                If cCONCTOS("51").Cap1 <> 0 Then
                    cCONCTOS("51").Total = cCONCTOS("51").Cap1
                ElseIf cCONCTOS("51").Cap2 <> 0 Then
                    cCONCTOS("51").Total = cCONCTOS("51").Cap2
                ElseIf cCONCTOS("51").Cap3 <> 0 Then
                    cCONCTOS("51").Total = cCONCTOS("51").Cap3
                End If
                cCONCTOS("51A").Total = 0
            End If

            ' This check runs after the one for 51, so if both are captured, 51A takes its capture
            ' and 51 ends at 0.
            If cCONCTOS("51A").Capturado Then
                If cCONCTOS("51A").Cap1 <> 0 Then
                    cCONCTOS("51A").Total = cCONCTOS("51A").Cap1
                ElseIf cCONCTOS("51A").Cap2 <> 0 Then
                    cCONCTOS("51A").Total = cCONCTOS("51A").Cap2
                ElseIf cCONCTOS("51A").Cap3 <> 0 Then
                    cCONCTOS("51A").Total = cCONCTOS("51A").Cap3
                End If
                cCONCTOS("51").Total = 0
            End If

        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & cTRABAJADOR.Clave.Trim & "): " & EX.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing Operacion through
    ''' unchanged. The method is Overridable, so a derived class can replace the calculation.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String) As Object

        Try
            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch EX As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & EX.Message)
        End Try

    End Function


End Class
