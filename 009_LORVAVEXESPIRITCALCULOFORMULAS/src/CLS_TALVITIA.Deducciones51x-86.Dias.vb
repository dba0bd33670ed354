' Fills in payroll concept entries in a CLS_COLLECTION_CONCEPTOS for one worker and one period,
' with each method handling one concept code. In every method, a concept whose Capturado flag is
' set takes its captured Cap1 as Total and nothing is computed. Otherwise, two methods derive tax
' amounts through CLS_IMPUESTOS, and the day-count methods count rows in global DataTables
' filtered by worker key, a date window and a type code, under gPARAMS02 settings. The tax methods
' read the Totals of 08A, 31, EX31, 31A and PGR3, so those concepts must be computed before them.
' Every method catches any exception and shows it in a message box prefixed with its own name, so
' a failure leaves the concept partly or wholly unchanged and the caller continues.
Imports LORVAVEX.ESPIRIT.MOD_NOMINA_PERMANENTE_DEFINICIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 84 is only ever set from captured input: when Capturado is true, Total takes Cap1;
    ''' when it is false, Total keeps whatever value it already had. The worker and period arguments
    ''' are not read.
    ''' </summary>
    Public Function d_84_DUPLICADO_GAFETE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("84").Capturado = True Then
                    .Item("84").Total = .Item("84").Cap1
                End If
            End With

        Catch ex As Exception
            ' Any failure while reading or writing concept 84 is shown in a dialog and not
            ' rethrown, so the calculation run carries on with whatever value Total held.
            MessageBox.Show("d_84_DUPLICADO_GAFETE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-only rule as concept 84, applied to code 85; nothing is derived when the flag
    ''' is off.
    ''' </summary>
    Public Function d_85_ReposicionTarjetaVales_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("85").Capturado = True Then
                    .Item("85").Total = .Item("85").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_85_ReposicionTarjetaVales_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same captured-only rule, applied to code 86.
    ''' </summary>
    Public Function d_86_ReposicionTarjetaNomina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("86").Capturado = True Then
                    .Item("86").Total = .Item("86").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_86_ReposicionTarjetaNomina_ : " & ex.Message)
        End Try

    End Function

   
    ''' <summary>
    ''' Sets concept 51B to the tax attributed to lump amounts in 08A, in 31 net of EX31, and in
    ''' 31A, each counted only when its Reglamento is 86. Each amount becomes a monthly share
    ''' (amount / 365 * 30.4), which is added to a 30-day salary base. The tax on that sum, minus
    ''' the tax on the base alone, gives the extra tax, and extra tax / share gives an average rate
    ''' that is applied to the whole amount. Example: amount 3650 gives share 304; if the extra tax
    ''' is 30.4, the rate is 0.1 and the tax is 365.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Despite its name, this holds a 30-day amount once it is set below, and it is the common
        ' base for every marginal calculation in this method.
        Dim SueldoDiario As Double
        Dim PagoBase As Double
        Dim MasPercepciones As Double
        Dim ISPTTOTALpercep As Double, ISPTTOTALperiodo As Double, tasapromedio As Double, ISPTGENERADOporPTU As Double, isptToTal As Double
        Dim percepcionacumulada As Double = 0
        Dim percepcionacumuladabeneficio As Double = 0
        ' impuestocalculado holds the tax on the base alone and is computed once.
        ' impuestocalculadoperiodos is recalculated for each concept, so its ISPT is read right
        ' after each call, before the next calculation replaces it.
        Dim impuestocalculado As New CLS_IMPUESTOS
        Dim impuestocalculadoperiodos As New CLS_IMPUESTOS
        Dim impuestocalculadogenerado As New CLS_IMPUESTOS

        Try


            With mCONCEPTOS

                Dim DiasdelPeriodo As Integer
                DiasdelPeriodo = 0
                DiasdelPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' The base always uses a fixed 30 days, whatever the actual month length; a daily
                ' salary of 500 gives 15000.
                SueldoDiario = mTRABAJADOR.SueldoDiario * 30

                PagoBase = 0
                ISPTTOTALpercep = 0
                ISPTTOTALperiodo = 0
                ' The tax on the base alone is subtracted in every branch below, which isolates
                ' the tax caused by the added share.
                impuestocalculado.CalculoReglamento113SinSubsEmp_(SueldoDiario)


                ' A captured 51B bypasses every derivation below, and the base tax computed above
                ' goes unused.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    ' The 08A result goes into its own variable, while 31 and 31A share a running
                    ' sum; the two are added together when 51B is set.
                    If .Item("08A").Reglamento = 86 Then

                        percepcionacumuladabeneficio = .Item("08A").Total

                        ' The share is scaled from a yearly amount to one month with this ratio;
                        ' an 08A total of 7300 gives 7300 / 365 * 30.4 = 608.
                        PagoBase = percepcionacumuladabeneficio / 365 * 30.4
                        MasPercepciones = SueldoDiario + PagoBase

                        impuestocalculadoperiodos.CalculoReglamento113SinSubsEmp_(MasPercepciones)
                        isptToTal = impuestocalculadoperiodos.ISPT - impuestocalculado.ISPT

                        ' For Double, a zero share would make the division return NaN or infinity
                        ' instead of raising an error, so a zero 08A total yields a tax of 0.
                        If PagoBase <> 0 Then
                            tasapromedio = isptToTal / PagoBase
                            ISPTGENERADOporPTU = percepcionacumuladabeneficio * tasapromedio
                        Else
                            ISPTGENERADOporPTU = 0
                        End If
                    Else
                        ISPTGENERADOporPTU = 0
                    End If

                    ' Only the part of 31 above EX31 is taxed. If EX31 is larger, the share is
                    ' negative and so can be this term; only the combined 51B is floored at zero.
                    If .Item("31").Reglamento = 86 Then
                        percepcionacumulada = (.Item("31").Total - .Item("EX31").Total)
                        PagoBase = percepcionacumulada / 365 * 30.4
                        MasPercepciones = SueldoDiario + PagoBase

                        ' The same base and the same base tax are reused, so each concept's rate
                        ' is computed on its own against the salary alone and is not stacked on
                        ' the 08A share.
                        impuestocalculadoperiodos.CalculoReglamento113SinSubsEmp_(MasPercepciones)
                        isptToTal = impuestocalculadoperiodos.ISPT - impuestocalculado.ISPT

                        If PagoBase <> 0 Then
                            tasapromedio = isptToTal / PagoBase
                            ' The rate is applied to the whole net amount, not to the monthly
                            ' share; for example, a net of 7300 at a rate of 0.12 adds 876.
                            ISPTTOTALperiodo = ISPTTOTALperiodo + ((percepcionacumulada) * tasapromedio)
                        Else
                            ISPTTOTALperiodo = ISPTTOTALperiodo + (0)
                        End If
                    Else
                        ISPTTOTALperiodo = ISPTTOTALperiodo + (0)
                    End If

                    ' 31A is taken whole, with no exempt part subtracted, and it goes through the
                    ' same share-and-rate steps as 31.
                    If .Item("31A").Reglamento = 86 Then
                        percepcionacumulada = .Item("31A").Total
                        PagoBase = percepcionacumulada / 365 * 30.4
                        MasPercepciones = SueldoDiario + PagoBase

                        impuestocalculadoperiodos.CalculoReglamento113SinSubsEmp_(MasPercepciones)
                        isptToTal = impuestocalculadoperiodos.ISPT - impuestocalculado.ISPT

                        If PagoBase <> 0 Then
                            tasapromedio = isptToTal / PagoBase
                            ISPTTOTALperiodo = ISPTTOTALperiodo + ((percepcionacumulada) * tasapromedio)
                        Else
                            ISPTTOTALperiodo = ISPTTOTALperiodo + (0)
                        End If
                    Else
                        ISPTTOTALperiodo = ISPTTOTALperiodo + (0)
                    End If

                    ' The 51B total is the sum of the 31 and 31A running amount plus the separate
                    ' 08A amount; a concept that is not under Reglamento 86 contributes 0.
                    .Item("51B").Total = ISPTTOTALperiodo + ISPTGENERADOporPTU

                    ' A negative combined result, for example from a net 31 below zero, is floored
                    ' to 0 so the deduction never goes negative.
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If

                End If
            End With

        Catch ex As Exception
            ' A failure part-way through leaves 51B with whatever value it had before this call,
            ' because the total is only assigned near the end.
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets concept 51C to the PGR3 total times the effective tax rate of one month of salary,
    ''' where the month is that of the period start date. Unlike 51B, it uses the average rate of
    ''' the whole salary, not a marginal rate, and it uses CalculoReglamento113_ rather than the
    ''' SinSubsEmp variant. Example: a daily salary of 400 in a 31-day month gives 12400; if ISPT is
    ''' 1240, the rate is 0.1, so a PGR3 of 5000 gives 500. The saldos argument is not read.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim C As CLS_CONCEPTO
        Dim SueldoDiario As Double
        Dim DiasdelPeriodo As Integer
        Dim impuestocalculado As New CLS_IMPUESTOS
        Dim tasaperiodo As Double = 0
        Dim Total As Double
        Try

            With mCONCEPTOS
                C = .Item("51C")
                ' When 51C is captured, the method leaves right after copying Cap1, so nothing
                ' below runs.
                If C.Capturado = True Then
                    C.Total = C.Cap1
                    Exit Function
                End If

                ' The actual month length of FechaInicial (28 to 31) sets the base, unlike the
                ' fixed 30 used for 51B.
                DiasdelPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SueldoDiario = mTRABAJADOR.SueldoDiario * DiasdelPeriodo
                impuestocalculado.CalculoReglamento113_(SueldoDiario)
                ' A zero salary makes this a division by zero on Doubles, which gives NaN or
                ' infinity rather than an exception, so the catch is not reached and that value
                ' flows into 51C.
                tasaperiodo = impuestocalculado.ISPT / SueldoDiario
                ' PGR3 must already hold its total for this period, because its current Total is
                ' read as-is.
                Total = .Item("PGR3").Total * tasaperiodo

                C.Total = Total
            End With

        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' DAGU is set only from captured input; when it is not captured, it keeps its existing Total.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DAGU").Capturado = True Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' DPTU follows the same captured-only rule as DAGU.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("DPTU").Capturado = True Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try

    End Function

#Region " CONCEPTOS DIAS DEL PERIODO "


    ''' <summary>
    ''' Counts the worker's gdtFALTAS rows of tipo 'F' within a date window and stores the count in
    ''' DIASF. The count runs only when PagoVigencia is "NO"; for any other value, an uncaptured
    ''' DIASF is left unchanged. The window is the cut-off range when TipoCorteAusentismo is "A",
    ''' and the period range otherwise. If the worker's last movement date falls inside the window,
    ''' the window starts at that date, which drops earlier rows.
    ''' </summary>
    Public Overridable Function c_DIASF_DiasFaltaInjustificada(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0

                        ' A captured value wins over the count, and the filter below is never run.
                        If mCONCEPTOS.Item("DIASF").Capturado = True Then
                            mCONCEPTOS.Item("DIASF").Total = mCONCEPTOS.Item("DIASF").Cap1
                        Else
                            '-No Buscar Si No Se Paga Vigencia 
                            If gPARAMS02.PagoVigencia = "NO" Then

                                '-Dias de AUSENTISMO del EMPLEADO a Descontar
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    ' With cut-off mode "A", the window comes from the period's
                                    ' FechaCorteInicial and FechaCorteFinal, which may differ from
                                    ' the pay dates.
                                    fhaI = .FechaCorteInicial
                                    fhaF = .FechaCorteFinal
                                Else
                                    fhaI = .FechaInicial
                                    fhaF = .FechaFinal
                                End If

                                'buscar fecha de movimiento para ver si cae dentro del periodo
                                If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                    'ajustar la cali
                                    fhaI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The filter text is built from the trimmed worker key and the two
                                ' window dates in dd/MM/yyyy form, matched against the cve146,
                                ' fha194 and tipo columns. Each matching row counts once, so two
                                ' rows for the same day count twice.
                                X = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fhaI, "dd/MM/yyyy") & "' and fha194<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='F')"
                                ' DataTable.Select returns the matching rows, and their number is
                                ' the day count.
                                Cont_Faltas = gdtFALTAS.Select(X).Length

                                ' For payroll type "1", the count is capped at 6; for example, 8
                                ' matching rows give 6. Other payroll types are not capped.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont_Faltas > 6 Then
                                    Cont_Faltas = 6
                                End If

                                ' The count is written to Cap1 as well as Total, but Capturado is
                                ' not changed, so the next run recounts instead of treating this
                                ' as captured input.
                                mCONCEPTOS.Item("DIASF").Cap1 = Cont_Faltas
                                mCONCEPTOS.Item("DIASF").Total = Cont_Faltas

                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASF_DiasFaltaInjustificada : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Counts paternity-type rows for DPXP. Unlike the other day counts, it runs whatever the
    ''' PagoVigencia setting, reads gdtAUSENTISMOSc instead of gdtFALTAS, matches tipo 'PP', and
    ''' applies no cap of 6. The window rules follow TipoCorteAusentismo and the last-movement
    ''' adjustment, as in DIASF.
    ''' </summary>
    Public Overridable Function c_DPXP_DiasPermisoPaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0
                        If mCONCEPTOS.Item("DPXP").Capturado = True Then
                            mCONCEPTOS.Item("DPXP").Total = mCONCEPTOS.Item("DPXP").Cap1
                        Else
                            '-Dias de AUSENTISMO del EMPLEADO a Descontar
                            If gPARAMS02.TipoCorteAusentismo = "A" Then
                                fhaI = .FechaCorteInicial
                                fhaF = .FechaCorteFinal
                            Else
                                fhaI = .FechaInicial
                                fhaF = .FechaFinal
                            End If

                            'buscar fecha de movimiento para ver si cae dentro del periodo
                            If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                'ajustar la cali
                                fhaI = mTRABAJADOR.FechaUltimoMov
                            End If

                            ' Same column names as the gdtFALTAS filters, but queried against
                            ' gdtAUSENTISMOSc with the two-letter type 'PP'.
                            X = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fhaI, "dd/MM/yyyy") & "' and fha194<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='PP')"
                            Cont_Faltas = gdtAUSENTISMOSc.Select(X).Length

                            ' Cap1 and Total both receive the uncapped count.
                            mCONCEPTOS.Item("DPXP").Cap1 = Cont_Faltas
                            mCONCEPTOS.Item("DPXP").Total = Cont_Faltas

                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DPXP_DiasPermisoPaternidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Counts gdtINCAPACIDADES rows with tipo 'I' and clasificacion 'E' into DINCAP, only when
    ''' PagoVigencia is "NO". The window follows TipoCorteIncapacidades, not the absence setting, so
    ''' incapacity and absence counts can use different date ranges in the same run.
    ''' </summary>
    Public Overridable Function c_DINCAP_DiasIncapacidadEG(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0
                        If mCONCEPTOS.Item("DINCAP").Capturado = True Then
                            mCONCEPTOS.Item("DINCAP").Total = mCONCEPTOS.Item("DINCAP").Cap1
                        Else
                            '-Si No se Va a Pagar Buscar Los Ausentismos
                            If gPARAMS02.PagoVigencia = "NO" Then

                                '-Dias de INCAPACIDAD del EMPLEADO a Descontar
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    ' Cut-off mode "A" for incapacities selects the period's
                                    ' cut-off dates; any other value selects the pay dates.
                                    fhaI = .FechaCorteInicial
                                    fhaF = .FechaCorteFinal
                                Else
                                    fhaI = .FechaInicial
                                    fhaF = .FechaFinal
                                End If

                                'buscar fecha de movimiento para ver si cae dentro del periodo
                                If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                    'ajustar la cali
                                    fhaI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' This table uses the CLAVE_TRABAJADOR and FECHA columns instead
                                ' of cve146 and fha194, and it filters on clasificacion as well as
                                ' tipo.
                                X = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fhaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'E')"
                                Cont_Faltas = gdtINCAPACIDADES.Select(X).Length

                                ' The same cap of 6 for payroll type "1" applies to incapacity
                                ' days.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont_Faltas > 6 Then
                                    Cont_Faltas = 6
                                End If
                                mCONCEPTOS.Item("DINCAP").Cap1 = Cont_Faltas

                                mCONCEPTOS.Item("DINCAP").Total = Cont_Faltas

                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DINCAP_DiasIncapacidadEG : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as DINCAP but for clasificacion 'M', stored in DIASM; the same window setting, movement
    ''' adjustment and cap of 6 apply.
    ''' </summary>
    Public Overridable Function c_DIASM_DiasIncapacidadMaternidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0
                        If mCONCEPTOS.Item("DIASM").Capturado = True Then
                            mCONCEPTOS.Item("DIASM").Total = mCONCEPTOS.Item("DIASM").Cap1
                        Else
                            '-Si No se Va a Pagar Buscar Los Ausentismos
                            If gPARAMS02.PagoVigencia = "NO" Then

                                '-Dias de INCAPACIDAD del EMPLEADO a Descontar
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fhaI = .FechaCorteInicial
                                    fhaF = .FechaCorteFinal
                                Else
                                    fhaI = .FechaInicial
                                    fhaF = .FechaFinal
                                End If

                                'buscar fecha de movimiento para ver si cae dentro del periodo
                                If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                    'ajustar la cali
                                    fhaI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only the clasificacion value differs from the DINCAP filter, so
                                ' each incapacity row is counted by at most one of DINCAP, DIASM
                                ' and DIAST.
                                X = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fhaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'M')"
                                Cont_Faltas = gdtINCAPACIDADES.Select(X).Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont_Faltas > 6 Then
                                    Cont_Faltas = 6
                                End If
                                mCONCEPTOS.Item("DIASM").Cap1 = Cont_Faltas

                                mCONCEPTOS.Item("DIASM").Total = Cont_Faltas

                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASM_DiasIncapacidadMaternidad: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same as DINCAP but for clasificacion 'T', stored in DIAST.
    ''' </summary>
    Public Overridable Function c_DIAST_DiasIncapacidadRT(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0
                        If mCONCEPTOS.Item("DIAST").Capturado = True Then
                            mCONCEPTOS.Item("DIAST").Total = mCONCEPTOS.Item("DIAST").Cap1
                        Else
                            '-Si No se Va a Pagar Buscar Los Ausentismos
                            If gPARAMS02.PagoVigencia = "NO" Then

                                '-Dias de INCAPACIDAD del EMPLEADO a Descontar
                                If gPARAMS02.TipoCorteIncapacidades = "A" Then
                                    fhaI = .FechaCorteInicial
                                    fhaF = .FechaCorteFinal
                                Else
                                    fhaI = .FechaInicial
                                    fhaF = .FechaFinal
                                End If

                                'buscar fecha de movimiento para ver si cae dentro del periodo
                                If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                    'ajustar la cali
                                    fhaI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Rows with tipo 'I' whose clasificacion is not E, M or T are not
                                ' counted by any of the three incapacity methods.
                                X = "(CLAVE_TRABAJADOR='" & mTRABAJADOR.Clave.Trim & "') and (FECHA>='" & Format(fhaI, "dd/MM/yyyy") & "' and FECHA<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='I') and (clasificacion = 'T')"
                                Cont_Faltas = gdtINCAPACIDADES.Select(X).Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont_Faltas > 6 Then
                                    Cont_Faltas = 6
                                End If
                                mCONCEPTOS.Item("DIAST").Cap1 = Cont_Faltas

                                mCONCEPTOS.Item("DIAST").Total = Cont_Faltas

                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIAST_DiasIncapacidadRT: " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'O' into DIASO, with the same gate, window, movement
    ''' adjustment and cap of 6 as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASO_DiasPermisoSolidario(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0
                        If mCONCEPTOS.Item("DIASO").Capturado = True Then
                            mCONCEPTOS.Item("DIASO").Total = mCONCEPTOS.Item("DIASO").Cap1
                        Else
                            '-No Buscar Si No Se Paga Vigencia 
                            If gPARAMS02.PagoVigencia = "NO" Then

                                '-Dias de AUSENTISMO del EMPLEADO a Descontar
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fhaI = .FechaCorteInicial
                                    fhaF = .FechaCorteFinal
                                Else
                                    fhaI = .FechaInicial
                                    fhaF = .FechaFinal
                                End If

                                'buscar fecha de movimiento para ver si cae dentro del periodo
                                If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                    'ajustar la cali
                                    fhaI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' Only the tipo letter separates this count from the other
                                ' gdtFALTAS counts, so each row adds to exactly one of DIASF,
                                ' DIASO, DIASP, DIASR or DIASS when its tipo is one of those
                                ' letters.
                                X = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fhaI, "dd/MM/yyyy") & "' and fha194<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='O')"
                                Cont_Faltas = gdtFALTAS.Select(X).Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont_Faltas > 6 Then
                                    Cont_Faltas = 6
                                End If

                                mCONCEPTOS.Item("DIASO").Cap1 = Cont_Faltas
                                mCONCEPTOS.Item("DIASO").Total = Cont_Faltas

                            End If
                        End If

                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("c_DIASO_DiasPermisoSolidario : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'P' into DIASP under the same rules as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASP_DiasPermisoSinSueldo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0
                        If mCONCEPTOS.Item("DIASP").Capturado = True Then
                            mCONCEPTOS.Item("DIASP").Total = mCONCEPTOS.Item("DIASP").Cap1
                        Else
                            '-No Buscar Si No Se Paga Vigencia 
                            If gPARAMS02.PagoVigencia = "NO" Then

                                '-Dias de AUSENTISMO del EMPLEADO a Descontar
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fhaI = .FechaCorteInicial
                                    fhaF = .FechaCorteFinal
                                Else
                                    fhaI = .FechaInicial
                                    fhaF = .FechaFinal
                                End If

                                'buscar fecha de movimiento para ver si cae dentro del periodo
                                If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                    'ajustar la cali
                                    fhaI = mTRABAJADOR.FechaUltimoMov
                                End If

                                ' The window here may have been shortened to start at the last
                                ' movement date, so rows before that date are not counted.
                                X = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fhaI, "dd/MM/yyyy") & "' and fha194<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='P')"
                                Cont_Faltas = gdtFALTAS.Select(X).Length

                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont_Faltas > 6 Then
                                    Cont_Faltas = 6
                                End If
                                mCONCEPTOS.Item("DIASP").Cap1 = Cont_Faltas

                                mCONCEPTOS.Item("DIASP").Total = Cont_Faltas

                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASP_DiasPermisoSinSueldo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'R' into DIASR under the same rules, including the cap of 6
    ''' for payroll type "1".
    ''' </summary>
    Public Overridable Function c_DIASR_DiasRetardo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0
                        If mCONCEPTOS.Item("DIASR").Capturado = True Then
                            mCONCEPTOS.Item("DIASR").Total = mCONCEPTOS.Item("DIASR").Cap1
                        Else
                            '-No Buscar Si No Se Paga Vigencia 
                            If gPARAMS02.PagoVigencia = "NO" Then

                                '-Dias de AUSENTISMO del EMPLEADO a Descontar
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fhaI = .FechaCorteInicial
                                    fhaF = .FechaCorteFinal
                                Else
                                    fhaI = .FechaInicial
                                    fhaF = .FechaFinal
                                End If

                                'buscar fecha de movimiento para ver si cae dentro del periodo
                                If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                    'ajustar la cali
                                    fhaI = mTRABAJADOR.FechaUltimoMov
                                End If

                                X = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fhaI, "dd/MM/yyyy") & "' and fha194<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='R')"
                                Cont_Faltas = gdtFALTAS.Select(X).Length

                                ' The cap applies to each concept on its own, so a type "1" worker
                                ' can reach 6 here and 6 in each of the other counts.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont_Faltas > 6 Then
                                    Cont_Faltas = 6
                                End If

                                mCONCEPTOS.Item("DIASR").Cap1 = Cont_Faltas

                                mCONCEPTOS.Item("DIASR").Total = Cont_Faltas

                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASR_DiasRetardo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Counts gdtFALTAS rows of tipo 'S' into DIASS under the same gate, window and cap as DIASF.
    ''' </summary>
    Public Overridable Function c_DIASS_DiasSuspendido(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim X As String
        Dim fhaI, fhaF As Date
        Dim Cont_Faltas As Integer
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Cont_Faltas = 0
                        If mCONCEPTOS.Item("DIASS").Capturado = True Then
                            mCONCEPTOS.Item("DIASS").Total = mCONCEPTOS.Item("DIASS").Cap1
                        Else
                            '-No Buscar Si No Se Paga Vigencia 
                            If gPARAMS02.PagoVigencia = "NO" Then

                                '-Dias de AUSENTISMO del EMPLEADO a Descontar
                                If gPARAMS02.TipoCorteAusentismo = "A" Then
                                    fhaI = .FechaCorteInicial
                                    fhaF = .FechaCorteFinal
                                Else
                                    fhaI = .FechaInicial
                                    fhaF = .FechaFinal
                                End If

                                'buscar fecha de movimiento para ver si cae dentro del periodo
                                If mTRABAJADOR.FechaUltimoMov >= fhaI And mTRABAJADOR.FechaUltimoMov <= fhaF Then
                                    'ajustar la cali
                                    fhaI = mTRABAJADOR.FechaUltimoMov
                                End If

                                X = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(fhaI, "dd/MM/yyyy") & "' and fha194<='" & Format(fhaF, "dd/MM/yyyy") & "') and (tipo ='S')"
                                Cont_Faltas = gdtFALTAS.Select(X).Length

                                ' When PagoVigencia is not "NO", this step is never reached, and
                                ' DIASS keeps its prior Cap1 and Total.
                                If mTRABAJADOR.ClaveTipoNomina.Trim = "1" And Cont_Faltas > 6 Then
                                    Cont_Faltas = 6
                                End If
                                mCONCEPTOS.Item("DIASS").Cap1 = Cont_Faltas

                                mCONCEPTOS.Item("DIASS").Total = Cont_Faltas

                            End If
                        End If

                    End With
                End With
            End With


        Catch ex As Exception
            MessageBox.Show("c_DIASS_DiasSuspendido : " & ex.Message)
        End Try
    End Function

#End Region

End Class
