' These routines compute single payroll concepts for one worker and period. They read and write
' entries of a concept collection keyed by code strings, setting Total, Exento and Gravado in
' place. Several perception methods add their taxable part into the PGR1 or PSGR accumulators with
' +=, and d_51_ISPT_ and d_51_ISPT_Proyecta later read those accumulators, so the perceptions must
' run first and only once per calculation. Month-to-date figures come from the mANUALES collection
' through AcumuladoMensual, and parameters come from gPARAMS02. Each method catches its own
' exceptions and shows a message box, so values written before a failure stay in the collection.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.CONSOFT
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CUN_CV : Implements I_FORMULARIO
#Region "Percepciones"


    ''' <summary>
    ''' When 44Z is captured, the first non-zero of Cap1, Cap2 and Cap3 becomes the total, and if
    ''' all three are zero the existing Total is kept. Otherwise 44Z consolidates concepts 44, 44A
    ''' and 28. For example, 100 + 50 + 25 gives 175.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If

                ' The three source concepts are zeroed only after they are summed, so their
                ' amounts are not counted twice. Zeroing them first would make the sum 0.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0

                ' The consolidated amount is neither exempt nor taxable here.
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the voucher amount and splits it into exempt and taxable parts. The exempt part is
    ''' capped by a monthly limit, reduced by what EX49 has already accumulated this month. For
    ''' example, with a daily base of 100 the cap is 3000. If EX49 has accumulated 2000, 1000
    ''' remains, so an amount of 1500 gives 1000 exempt and adds 500 to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim mTRAB As CLS_TRABAJADORc
        Dim Importe As Double
        Dim ImporteExento As Double
        Try
            Dim mCalendario As CLS_PERIODO = mPERIODO
            mTRAB = mTRABAJADOR
            With mCONCEPTOS
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES

                ' The two limits can use different bases. The AplicaUma text flag ("SI") chooses
                ' the base for Lim_Exento, and the Exento_UMA boolean chooses it for
                ' Lim_ExentoCap.
                Dim valeDiaUMA As Double = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim valeDiaCapUMA As Double = IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim Lim_Exento As Double = valeDiaUMA * 30
                Dim Lim_ExentoCap As Double = valeDiaCapUMA * 30

                ' Exemption already taken this month is subtracted, and the remainder is floored
                ' at 0 so a used-up limit cannot produce a negative exemption.
                Lim_ExentoCap = Lim_ExentoCap - mANUAL.Item("EX49").AcumuladoMensual

                Lim_ExentoCap = IIf(Lim_ExentoCap <= 0, 0, Lim_ExentoCap)

                ' A captured amount takes only Cap1 and is limited by the remaining monthly cap,
                ' not by Lim_Exento.
                If .Item("45").Capturado = True Then
                    Importe = .Item("45").Cap1

                    If Importe > Lim_ExentoCap Then
                        ImporteExento = Lim_ExentoCap
                    Else
                        ImporteExento = Importe
                    End If
                Else
                    ' Without a capture, an amount is computed only when the period category
                    ' starts with "S". For other categories Importe stays 0, and nothing is
                    ' written below.
                    If Mid(mCalendario.Categoria, 1, 1) = "S" Then
                        ' The monthly amount chosen by CategoriaFactor is converted to seven days.
                        ' For example, 3000 / 30 * 7 = 700.
                        Importe = IIf(mTRAB.CategoriaFactor.Trim = "S", gPARAMS02.ValesDespensaSc, gPARAMS02.ValesDespensaCc) / 30 * 7
                        ' This full amount is replaced inside the Importe > 0 block below by the
                        ' value capped at Lim_Exento, so the capped figure is what remains.
                        .Item("45").Total = Importe
                        If Importe > Lim_Exento Then Importe = Lim_Exento

                        If Importe > Lim_ExentoCap Then
                            ImporteExento = Lim_ExentoCap
                        Else
                            ImporteExento = Importe
                        End If

                    End If
                End If
                ' When Importe is zero or negative, none of 45, 49, EX49 or PSGR is touched. PSGR
                ' is incremented, so running this twice would add the taxable part twice.
                If Importe > 0 Then
                        .Item("45").Total = Importe
                        .Item("45").Exento = ImporteExento
                        .Item("49").Total = ImporteExento
                        .Item("EX49").Total = ImporteExento
                        .Item("PSGR").Total += .Item("45").Total - .Item("45").Exento
                    End If



            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Prorates a captured monthly amount by the days the worker counts in the period. Which
    ''' company and branch keys are matched decides whether any value is produced. Total is reset to
    ''' 0 first, so keys that match none of the conditions end with 0.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALES_ As CLS_COLLECTION_CONCEPTOS = mANUALES

                .Item("45A").Total = 0
                Dim mCalendario As CLS_PERIODO = mPERIODO
                mTRAB.LoadKardexBasico()

                ' DiasMes is the real length of the month that holds the period start. For
                ' example, a period starting in a 31-day month gives 31.
                Dim DiasMes As Double = System.DateTime.DaysInMonth(Year(mCalendario.FechaInicial), Month(mCalendario.FechaInicial))
                ' Period days are DVIG + DVAC + SEPD + DPEND, minus DAUS, plus DIASO.
                Dim Dias As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                Dias = Dias - .Item("DAUS").Total
                Dias = Dias + .Item("DIASO").Total
                Dim DiasAC As Double = mANUALES_.Item("DVIG").AcumuladoMensual + mANUALES_.Item("DVAC").AcumuladoMensual + _
                                        mANUALES_.Item("SEPD").AcumuladoMensual + mANUALES_.Item("DPEND").AcumuladoMensual
                DiasAC = DiasAC - mANUALES_.Item("DAUS").AcumuladoMensual
                DiasAC = DiasAC + mANUALES_.Item("DIASO").AcumuladoMensual

                ' minimo is the daily UMA or minimum-wage parameter times the period days. It is
                ' used only in the uncaptured branch.
                Dim minimo As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * Dias
                ' Cap1 is treated as a monthly amount. It is divided by 30 when CategoriaFactor is
                ' "C" and by DiasMes otherwise, then multiplied by Dias. For example, Cap1 600
                ' with 15 days gives 300 for "C" and about 290.32 in a 31-day month. Company "006"
                ' prorates only when the factor is "S".
                If .Item("45A").Capturado = True Then
                    If mTRAB.ClaveCompania.Trim = "001" Or mTRAB.ClaveCompania.Trim = "004" Then
                        If mTRAB.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * Dias
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * Dias
                        End If
                    End If
                    If mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim = "005" Then
                        If mTRAB.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * Dias
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * Dias
                        End If
                    End If
                    If mTRAB.ClaveCompania.Trim = "005" And mTRAB.ClaveSucursal.Trim = "012" Then
                        If mTRAB.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * Dias
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * Dias
                        End If
                    End If
                    If mTRAB.ClaveCompania.Trim = "002" Or mTRAB.ClaveCompania.Trim = "003" Then
                        If mTRAB.CategoriaFactor.Trim = "C" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * Dias
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * Dias
                        End If
                    End If
                    If mTRAB.ClaveCompania.Trim = "006" Then
                        If mTRAB.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / DiasMes) * Dias
                        End If
                    End If
                Else
                    ' Without a capture, only company "006" with factor "C" gets a value. That
                    ' value is 10% of the daily salary times the days, capped at minimo. For
                    ' example, a salary of 500 over 7 days gives 350, which stays 350 if minimo is
                    ' 700.
                    If mTRAB.ClaveCompania.Trim = "006" Then
                        If mTRAB.CategoriaFactor.Trim = "C" Then
                            minimo = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * Dias
                            .Item("45A").Total = mTRAB.SueldoDiario * 0.1 * Dias
                            If .Item("45A").Total > minimo Then
                                .Item("45A").Total = minimo
                            End If
                        End If
                    End If
                End If

                ' The whole amount is taxable, and no accumulator is updated here.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs only when the Subsidio_Incap parameter is non-zero. Cap1 is days paid at 40% of the
    ''' daily salary, Cap2 is days paid at the full salary, and Cap3 is a direct amount. For
    ''' example, a salary of 300 with Cap1 = 5 gives 600.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR

                If gPARAMS02.Subsidio_Incap <> 0 Then

                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = mTRAB.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRAB.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' A parameter value of 1 makes the whole amount taxable and 2 makes it exempt.
                    ' Any other non-zero value sets Total but leaves Exento and Gravado as they
                    ' were.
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
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first non-zero capture becomes the total, and if none is set the previous Total is kept.
    ''' That total is still added to PGR1.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' PGR1 is accumulated with +=, so the ISR methods see this amount only if this
                ' method runs before them and runs once.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Follows the same capture pattern as concept 50: the first non-zero of Cap1, Cap2 and Cap3 is
    ''' taken, added to PGR1, and treated as fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If
                .Item("PGR1").Total += .Item("56B").Total
                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured 890Z changes, taking Cap1. No exempt or taxable split or accumulator is
    ''' touched.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("890Z").Capturado = True Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "Deducciones"

    ''' <summary>
    ''' Only a captured 590Z changes, taking Cap1. Otherwise Total is left as it was.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("590Z").Capturado = True Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes deduction 51B for concepts flagged with Reglamento 86. Each flagged amount is
    ''' turned into a monthly slice, PTU / 365 * 30.4. The extra tax that slice adds on top of a
    ''' 30-day salary base gives a rate, and that rate is applied to the whole amount. For example,
    ''' PTU 3650 gives a slice of 304. If the tax rises by 60.8, the rate is 0.2 and the deduction
    ''' is 730.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim ISR113 As New CLS_IMPUESTOS
        Dim ISR113SUM As New CLS_IMPUESTOS
        Dim Nada As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim DiasMes As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim Ingreso As Double
                Dim PTU As Double
                Dim Ingreso1 As Double
                Dim Tar113_1 As Double
                Dim ISRPTU As Double
                Dim TasaRef As Double
                Dim PTUimp As Double
                Dim TotPTU As Double
                ' The base is the daily salary times 30. Its tax, held in ISR113.ISPT, is
                ' subtracted from each combined figure below.
                Ingreso = mTRABAJADOR.SueldoDiario * 30

                PTUimp = 0
                TotPTU = 0

                ISR113.CalculoReglamento113SinSubsEmp_(Ingreso)

                ' A captured 51B takes Cap1, and none of the concept calculations below run.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' The result for 08A is assigned to TotPTU, while the results for 31 and 31A
                    ' are added into PTUimp. The final total is the sum of both.
                    If .Item("08A").Reglamento = 86 Then
                        PTU = .Item("08A").Total
                        Ingreso1 = PTU / 365 * 30.4
                        Tar113_1 = Ingreso + Ingreso1
                        ' The same ISR113SUM object is reused for each concept, and its ISPT is
                        ' read right after each call, so each difference uses that concept's own
                        ' combined income.
                        ISR113SUM.CalculoReglamento113SinSubsEmp_(Tar113_1)
                        ISRPTU = ISR113SUM.ISPT - ISR113.ISPT
                        ' The zero guard avoids dividing by zero when the flagged amount is 0.
                        If Ingreso1 <> 0 Then
                            TasaRef = ISRPTU / Ingreso1
                            TotPTU = PTU * TasaRef
                        Else
                            TotPTU = 0
                        End If
                    Else
                        TotPTU = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For 31, only the part above its exempt counterpart EX31 is used.
                        PTU = .Item("31").Total - .Item("EX31").Total
                        Ingreso1 = PTU / 365 * 30.4
                        Tar113_1 = Ingreso + Ingreso1
                        ISR113SUM.CalculoReglamento113SinSubsEmp_(Tar113_1)
                        ISRPTU = ISR113SUM.ISPT - ISR113.ISPT
                        If Ingreso1 <> 0 Then
                            TasaRef = ISRPTU / Ingreso1
                            PTUimp += PTU * TasaRef
                        Else
                            PTUimp += 0
                        End If
                    Else
                        PTUimp += 0
                    End If

                    If .Item("31A").Reglamento = 86 Then
                        PTU = .Item("31A").Total
                        Ingreso1 = PTU / 365 * 30.4
                        Tar113_1 = Ingreso + Ingreso1
                        ISR113SUM.CalculoReglamento113SinSubsEmp_(Tar113_1)
                        ISRPTU = ISR113SUM.ISPT - ISR113.ISPT
                        If Ingreso1 <> 0 Then
                            TasaRef = ISRPTU / Ingreso1
                            PTUimp += PTU * TasaRef
                        Else
                            PTUimp += 0
                        End If
                    Else
                        PTUimp += 0
                    End If
                    .Item("51B").Total = PTUimp + TotPTU
                    ' A negative result is clamped to 0.
                    If .Item("51B").Total < 0 Then .Item("51B").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla with the same
    ''' arguments. Being Overridable, a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Call MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects monthly taxable income from PGR1 and PSGR and applies the bracket row from
    ''' GetTablaImpuestos113: limit, fixed fee and percent over the limit. It then subtracts the
    ''' fixed amount of the GetTablaImpuestos115 row as a credit. A positive net lands in 51 and a
    ''' negative net in 51A. The method relies on the perception methods having filled PGR1 and PSGR
    ''' first.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS

                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mCalendario As CLS_PERIODO = mPERIODO
                Dim limi, cuota, perce, tasa, Importe, subs, credito, calculo, isrformati, DiasBimes As Double

                ' DiasProyecta is the length of the projected month used for scaling.
                Dim Dias As Double = gPARAMS02.DiasProyecta
                ' Current-period days here include DIASC but not DIASO, unlike the voucher
                ' complement.
                Dim DiasAcum As Double = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                DiasAcum = DiasAcum - .Item("DAUS").Total

                Dim DiasAcumAnterior As Double = mANUAL.Item("DVIG").AcumuladoMensual + mANUAL.Item("SEPD").AcumuladoMensual + mANUAL.Item("DPEND").AcumuladoMensual + _
                                                 mANUAL.Item("DVAC").AcumuladoMensual + mANUAL.Item("DIASC").AcumuladoMensual
                DiasAcumAnterior = DiasAcumAnterior - mANUAL.Item("DAUS").AcumuladoMensual
                Dim perGrav1 As Double = .Item("PGR1").Total
                Dim perGravSub As Double = .Item("PSGR").Total

                ' When combined taxable income is zero or less, IMP1, SUBS and CRED are all set to
                ' 0.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    ' At month end perce is the actual monthly taxable income, accumulated plus
                    ' current. Otherwise the combined amount is divided by DiasAcum plus
                    ' DiasAcumAnterior and multiplied by Dias. A DiasAcum of zero or less gives 0.
                    If mCalendario.IsMesFin = True Then
                        perce = IIf(DiasAcum > 0, mANUAL.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUAL.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        ' For example, 8000 of taxable income over 15 + 15 days with Dias = 30.4
                        ' projects to about 8106.67.
                        perce = IIf(DiasAcum > 0, ((mANUAL.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUAL.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (DiasAcum + DiasAcumAnterior)) * Dias, 0)
                    End If
                    ' A non-zero capture on PGR1 replaces both its total and the projected income,
                    ' taking the first non-zero of Cap1, Cap2 and Cap3.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        perce = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        perce = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        perce = .Item("PGR1").Total
                    End If

                    Dim tTabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(perce)
                    Dim tTabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(perce)
                    Dim tTabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(perce)

                    limi = tTabla113.LimiteInferior
                    cuota = tTabla113.CuotaFija
                    tasa = (tTabla113.Excedente / 100)

                    ' For example, perce 8000, limit 6000, fee 400 and Excedente 20 give 2000 *
                    ' 0.2 + 400 = 800.
                    calculo = (perce - (limi)) * tasa + cuota
                    ' At month end, tax already charged this month is subtracted. Otherwise the
                    ' projected monthly tax is prorated to the days worked, for example 800 / 30.4
                    ' * 15, about 394.74.
                    If mCalendario.IsMesFin = True Then
                        calculo = calculo - mANUAL.Item("IMP1").AcumuladoMensual
                    Else
                        calculo = (calculo / Dias) * DiasAcum
                    End If
                    .Item("IMP1").Total = calculo
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0

                    ' The credit is the fixed amount of the GetTablaImpuestos115 row. At month end
                    ' it is reduced by credit already given and prorated by the period's Dias.
                    ' Otherwise it is prorated by DiasProyecta.
                    credito = tTabla115.CuotaFija
                    If mCalendario.IsMesFin = True Then
                        credito = credito - mANUAL.Item("CRED").AcumuladoMensual
                        credito = (credito / mCalendario.Dias) * DiasAcum
                    Else
                        credito = (credito / Dias) * DiasAcum
                    End If
                    .Item("CRED").Total = credito
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A net of exactly zero writes neither 51 nor 51A, so both keep their earlier
                ' values.
                isrformati = .Item("IMP1").Total - .Item("CRED").Total

                If isrformati > 0 Then
                    .Item("51").Total = isrformati : .Item("51A").Total = 0
                ElseIf isrformati < 0 Then
                    .Item("51").Total = 0 : .Item("51A").Total = isrformati
                End If

                ' The month-end pass runs only when PERC is positive. Its day count subtracts
                ' absences and the absolute value of DINCAP, so incapacity days reduce the count
                ' whether they are stored as positive or negative.
                If mCalendario.IsMesFin = True And .Item("PERC").Total > 0 Then
                    Dim DiasMes As Double = System.DateTime.DaysInMonth(Year(mCalendario.FechaInicial), Month(mCalendario.FechaInicial))
                    Dim DiasAcumFinMes As Double = 0

                    DiasAcumFinMes = DiasAcumFinMes + .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    DiasAcumFinMes = DiasAcumFinMes - (.Item("DAUS").Total + (IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total)))

                    DiasAcumFinMes = DiasAcumFinMes + mANUAL.Item("DVIG").AcumuladoMensual + mANUAL.Item("SEPD").AcumuladoMensual + mANUAL.Item("DPEND").AcumuladoMensual + mANUAL.Item("DVAC").AcumuladoMensual
                    DiasAcumFinMes = DiasAcumFinMes - (mANUAL.Item("DAUS").AcumuladoMensual + (IIf(mANUAL.Item("DINCAP").AcumuladoMensual < 0, mANUAL.Item("DINCAP").AcumuladoMensual * -1, mANUAL.Item("DINCAP").AcumuladoMensual)))

                    ' With refunds enabled and negative tax, 800 receives the tax as a positive
                    ' amount. 51A becomes the negated credit prorated by DiasAcumFinMes over
                    ' DiasMes.
                    If mTRAB.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = ((.Item("CRED").Total / DiasMes) * DiasAcumFinMes) * -1

                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If
                    ElseIf mTRAB.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captured values win over everything computed above. If both 51 and 51A are
                ' captured, 51A is checked last and prevails.
                If .Item("51").Capturado = True Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If
                If .Item("51A").Capturado = True Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's taxable income from the current PGR1 and the sequences left in the
    ''' month. It then takes the month's tax and credit, minus what was already charged, and spreads
    ''' the rest evenly over those sequences. PSGR is not included here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR
            With mCONCEPTOS
                Dim mANUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim mCalendario As CLS_PERIODO = mPERIODO

                Dim perce, Importe, subs As Double
                Dim isrformati As Double
                ' The count includes the current sequence and is never below 1. For example,
                ' sequence 2 of 4 gives 3.
                Dim Proyecta As Integer = (mCalendario.SecuenciasMes - mCalendario.SecuenciaActual) + 1
                If Proyecta <= 0 Then Proyecta = 1

                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    perce = .Item("PGR1").Total
                Else
                    ' For example, a PGR1 of 2000 with 3 sequences left and 2000 accumulated
                    ' projects to 8000.
                    perce = (.Item("PGR1").Total * Proyecta) + mANUAL.Item("PGR1").AcumuladoMensual
                End If

                ' The test uses the PGR1 total, possibly replaced by Cap1, rather than the
                ' projected income.
                If .Item("PGR1").Total > 0 Then
                    Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(perce)
                    Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(perce)
                    Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(perce)
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        Dim limi As Double = Tabla113.LimiteInferior
                        Dim cuota As Double = Tabla113.CuotaFija
                        Dim tasa As Double = (Tabla113.Excedente / 100)
                        Dim calculo As Double = (perce - (limi)) * tasa + cuota
                        ' The month's tax minus tax already accumulated. For example, 800 - 200 =
                        ' 600.
                        .Item("IMP1").Total = calculo - mANUAL.Item("IMP1").AcumuladoMensual
                    End If
                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        Dim credito As Double = Tabla115.CuotaFija
                        .Item("CRED").Total = credito - mANUAL.Item("CRED").AcumuladoMensual
                    End If
                    ' Division by Proyecta also applies to captured IMP1 or CRED. For example, 600
                    ' / 3 charges 200 this sequence.
                    .Item("IMP1").Total = .Item("IMP1").Total / Proyecta
                    .Item("CRED").Total = .Item("CRED").Total / Proyecta
                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                isrformati = .Item("IMP1").Total - .Item("CRED").Total

                If isrformati > 0 Then
                    .Item("51").Total = isrformati : .Item("51A").Total = 0
                ElseIf isrformati < 0 Then
                    .Item("51").Total = 0 : .Item("51A").Total = isrformati
                End If

                ' A captured 51 takes the first non-zero of Cap1 to Cap3 and clears 51A. If all
                ' three captures are zero, the computed 51 stays.
                If .Item("51").Capturado = True Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                ' 51A is checked last, so when both are captured 51A prevails and 51 ends at 0.
                If .Item("51A").Capturado = True Then
                    If .Item("51A").Cap1 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 <> 0 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If
                    .Item("51").Total = 0
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

End Class
