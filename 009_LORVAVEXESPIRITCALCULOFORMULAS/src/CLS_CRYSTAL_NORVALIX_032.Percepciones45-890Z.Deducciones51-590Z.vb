' Computes payroll concepts for one worker and one period by reading and writing entries of a
' concept collection keyed by code strings, such as "45", "PGR1" or "IMP1". Each method takes a
' captured amount (Capturado, Cap1 to Cap3) or builds one from day counts, daily salary and the
' parameters in MOD_GLOBAL.gPARAMS02, then sets Total and, for some concepts, Exento and Gravado.
' The collection is shared state. p_45_ValesDespensa adds to "PSGR", and p_50 and p_56B add to
' "PGR1". d_51_ISPT_ and d_51_ISPT_Proyecta read those totals as their tax base, so the adding
' methods must run first for the base to include them. Tax brackets come from CLS_TABLAS_IMPUESTOS
' lookups keyed by the base amount. Each method catches its own exceptions and shows them in a
' message box, so a failure can leave some totals already written.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_NORVALIX_032
    Implements I_FORMULARIO

    ''' <summary>
    ''' Sets concept "45" from Cap1 when captured, or else from a formula. It splits the amount into
    ''' an exempt part limited by a monthly cap and copies that exempt part to "49" and "EX49". The
    ''' taxable excess is added into "PSGR".
    ''' </summary>
    Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mTRABAJADORc As CLS_TRABAJADORc
                Dim mPERIODOd As CLS_PERIODO

                mPERIODOd = mPERIODO
                mTRABAJADORc = mTRABAJADOR
                mCONCEPTOS = mCONCEPTOS

                Dim m45 As Double
                Dim salmin As Double
                Dim topeExc As Double
                Dim vDiasTot As Double
                Dim vDiaMes As Double
                Dim InsCp As Double
                Dim cotFijaCP As Double
                Dim vExced As Double
                Dim DiasMesAfil As Double
                Dim ValesDespensaCp As Double

                ' Period day count is DVIG + DVAC + SEPD + DPEND − DAUS + DIASO. For example, 15 +
                ' 0 + 0 + 0 − 2 + 1 = 14.
                vDiasTot = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                vDiasTot = vDiasTot - .Item("DAUS").Total

                'Incapacidades + OTRa incidencia menos ausentismo y proporsionar
                vDiasTot = vDiasTot + .Item("DIASO").Total
                '************************* FINIQUITOS
                If mTRABAJADORc.FechaIngreso >= mPERIODOd.FechaInicial And mTRABAJADORc.FechaIngreso <= mPERIODOd.FechaFinal Then
                    ' When the hire date falls inside the period, the count is replaced outright
                    ' by the inclusive days from hire to period end, so absences no longer reduce
                    ' it. For example, hired on day 10 of a period ending on day 15 gives 15 − 10
                    ' + 1 = 6.
                    vDiasTot = DateDiff(DateInterval.Day, mTRABAJADORc.FechaIngreso, mPERIODOd.FechaFinal) + 1
                End If

                ' Uses the same day formula as above, but with the month-to-date accumulated
                ' values from mANUALES.
                DiasMesAfil = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)
                DiasMesAfil = DiasMesAfil - mANUALES.Item("DAUS").AcumuladoMensual

                'Incapacidades + OTRa incidencia menos ausentismo y proporsionar
                DiasMesAfil = DiasMesAfil + mANUALES.Item("DIASO").AcumuladoMensual

                ' Calendar days in the month where the period starts (28 to 31). The fixed monthly
                ' amounts below are prorated against this figure.
                vDiaMes = Date.DaysInMonth(DateAndTime.Year(mPERIODOd.FechaInicial), DateAndTime.Month(mPERIODOd.FechaInicial))

                ' Daily base for the ceiling. It depends on the concept's AplicaUma text being
                ' exactly "SI".
                salmin = IIf(.Item("45").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' Daily base for the exemption cap. It is chosen by the separate Exento_UMA flag,
                ' so the ceiling and the exempt cap can use different bases.
                topeExc = IIf(mCONCEPTOS("45").Exento_UMA = True, MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                ' Ceiling on the formula amount: daily base × (15 + DPEND days). For example, 100
                ' × (15 + 2) = 1700.
                InsCp = salmin * (15 + .Item("DPEND").Total)
                cotFijaCP = topeExc * 30
                ' Remaining monthly exemption is 30 daily bases minus what "EX49" has already
                ' exempted this month, floored at zero. For example, 3000 − 1200 = 1800, and 3000
                ' − 3500 gives 0.
                cotFijaCP = cotFijaCP - mANUALES.Item("EX49").AcumuladoMensual
                cotFijaCP = IIf(cotFijaCP <= 0, 0, cotFijaCP)

                m45 = 0

                ' vales
                If .Item("45").Capturado = True Then
                    ' The captured path reads only Cap1 and never applies the InsCp ceiling. A
                    ' zero Cap1 leaves the amount at zero, so nothing is written later.
                    If .Item("45").Cap1 <> 0 Then
                        m45 = .Item("45").Cap1
                    Else
                        m45 = 0
                    End If

                    ' vales exentos con tope de cuotas
                    If m45 > cotFijaCP Then
                        ' Exempt part is the smaller of the amount and the remaining monthly
                        ' exemption.
                        vExced = cotFijaCP
                    Else
                        vExced = m45
                    End If

                Else
                    ' Workers with CategoriaFactor "S" get a fixed monthly amount picked by
                    ' company key and TipoFactor. A combination that matches neither test stays at
                    ' zero.
                    If mTRABAJADORc.CategoriaFactor.Trim = "S" Then

                        If mTRABAJADORc.ClaveCompania.Trim = "002" _
                            And mTRABAJADORc.TipoFactor.Trim = "SPA" Then
                            m45 = 580
                        End If

                        If mTRABAJADORc.ClaveCompania.Trim = "002" _
                        And mTRABAJADORc.TipoFactor.Trim = "SNA" Then
                            m45 = 625

                        End If

                        ' Prorates the monthly amount by days worked. For example, 580 / 30 × 14 ≈
                        ' 270.67.
                        m45 = (m45 / vDiaMes) * vDiasTot
                    Else
                        ValesDespensaCp = MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                        ' Other categories get daily salary × days × the global rate. For example,
                        ' 300 × 14 × 0.1 = 420.
                        m45 = (mTRABAJADORc.SueldoDiario * vDiasTot) * ValesDespensaCp
                    End If

                    ' Only the formula path is clamped to InsCp.
                    If m45 > InsCp Then
                        m45 = InsCp
                    End If

                    If m45 > cotFijaCP Then
                        vExced = cotFijaCP
                    Else
                        vExced = m45
                    End If
                End If

                ' Writes only a positive amount. A zero or negative amount leaves 45, 49, EX49 and
                ' PSGR as they were. Because PSGR is incremented, running this twice on the same
                ' collection adds the excess twice.
                If m45 > 0 Then
                    .Item("45").Total = m45
                    .Item("45").Exento = vExced
                    .Item("49").Total = vExced
                    .Item("EX49").Total = vExced
                    ' Taxable excess is total minus exempt. For example, 2000 − 1800 adds 200 to
                    ' PSGR.
                    .Item("PSGR").Total += (.Item("45").Total - .Item("45").Exento)
                End If

            End With
        Catch ex As Exception
            ' The message includes the worker key so the failing worker can be identified in a
            ' batch run.
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Sets "45A" from Cap1, or for periods whose category starts with "M" from 10% of daily salary
    ''' × days. It caps the result at daily base × days and marks it fully taxable. Nothing here is
    ''' added to PGR1 or PSGR.
    ''' </summary>
    Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                Dim mTRABAJADORc As CLS_TRABAJADORc
                Dim mPERIODOd As CLS_PERIODO

                mPERIODOd = mPERIODO
                mTRABAJADORc = mTRABAJADOR
                mCONCEPTOS = mCONCEPTOS

                Dim salmin As Double
                Dim vDiaMes As Double
                Dim vDiasTot As Double
                Dim DiasMesAfil As Double

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                .Item("45A").Total = 0

                mTRABAJADORc.LoadKardexBasico()
                vDiaMes = Date.DaysInMonth(DateAndTime.Year(mPERIODOd.FechaInicial), DateAndTime.Month(mPERIODOd.FechaInicial))

                vDiasTot = (.Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total)
                ' Subtracting (DAUS − DIASO) gives the same net as DAUS removed and DIASO added.
                ' For example, 15 − (2 − 1) = 14.
                vDiasTot = vDiasTot - (.Item("DAUS").Total - .Item("DIASO").Total)

                DiasMesAfil = (mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual)
                DiasMesAfil = DiasMesAfil - (mANUALES.Item("DAUS").AcumuladoMensual + mANUALES.Item("DIASO").AcumuladoMensual)

                ' Here the cap covers the whole period rather than one day. For example, 100 × 14
                ' = 1400.
                salmin = IIf(.Item("45A").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf) * vDiasTot
                If .Item("45A").Capturado = True Then
                    .Item("45A").Total = .Item("45A").Cap1
                Else
                    ' Only the first character of the period category is tested. Uncaptured
                    ' concepts in any other category keep the zero set just above.
                    If Mid(mPERIODOd.Categoria, 1, 1) = "M" Then

                        ' For example, 300 × 14 × 0.1 = 420.
                        .Item("45A").Total = mTRABAJADORc.SueldoDiario * vDiasTot * 0.1
                    End If

                End If

                ' The cap applies to captured amounts as well as computed ones.
                If .Item("45A").Total > salmin Then
                    .Item("45A").Total = salmin
                End If

                ' No exemption, so Gravado always equals Total.
                .Item("45A").Exento = 0
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Runs only when the global Subsidio_Incap is nonzero. The first nonzero capture decides the
    ''' amount. If Cap1 to Cap3 are all zero, Total keeps its previous value.
    ''' </summary>
    Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mTRABAJADORc As CLS_TRABAJADORc

                mTRABAJADORc = mTRABAJADOR
                mCONCEPTOS = mCONCEPTOS

                If MOD_GLOBAL.gPARAMS02.Subsidio_Incap <> 0 Then

                    If .Item("46").Cap1 <> 0 Then
                        ' Cap1 is read as a number of days paid at 40% of daily salary. For
                        ' example, 300 × 0.4 × 3 = 360. Cap2 is days at full salary, and Cap3 is a
                        ' direct amount.
                        .Item("46").Total = (mTRABAJADORc.SueldoDiario * 0.4) * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = mTRABAJADORc.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Mode 1 makes the whole amount taxable and mode 2 makes it all exempt. Any
                    ' other nonzero mode leaves Exento and Gravado untouched.
                    If MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 1 Then
                        .Item("46").Exento = 0
                        .Item("46").Gravado = .Item("46").Total
                    End If

                    If MOD_GLOBAL.gPARAMS02.Subsidio_Incap = 2 Then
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
    ''' The first nonzero of Cap1 to Cap3 becomes "50", which is added into PGR1 as fully taxable.
    ''' If all three are zero, the previous Total is still added.
    ''' </summary>
    Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' This increments PGR1, so it must run once and before the tax methods that read
                ' PGR1.
                .Item("PGR1").Total += .Item("50").Total
                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same pattern as concept 50 for "56B": first nonzero capture, added to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' Repeated calls on the same collection add again to PGR1.
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 only when captured. Otherwise Total is left unchanged, and no exempt or taxable
    ''' split or aggregate is updated.
    ''' </summary>
    Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

    ''' <summary>
    ''' Mirrors the 890Z handling for concept "590Z".
    ''' </summary>
    Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' Computes "51B" as the extra tax caused by items of 08A, 31 and 31A whose Reglamento is 86.
    ''' Each item is converted to a monthly slice (amount / 365 × 30.4). The slice's marginal rate
    ''' is found from the tax on salary plus slice minus the tax on salary alone, and that rate is
    ''' applied to the full item.
    ''' </summary>
    Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                      ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCONCEP As CLS_COLLECTION_CONCEPTOS
        Dim vDiasMes As Double
        Dim vIngrNvo As Double, vIngP As Double, VDiasP As Double, vDifISPT As Double, VDiasAct As Double
        Dim vExcedente As Double
        Dim WIPT As CLS_IMPUESTOS
        Dim WIPT2 As CLS_IMPUESTOS
        Dim WIPT3 As CLS_IMPUESTOS
        Dim vTotalANT As Double, vTotalACT As Double

        ' WIPT keeps the tax on base salary. WIPT2 is reused for each flagged item, so each
        ' difference is taken against the same base.
        WIPT = New CLS_IMPUESTOS
        WIPT2 = New CLS_IMPUESTOS
        WIPT3 = New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                mCONCEP = mCONCEPTOS

                vDiasMes = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Monthly income is daily salary × 30. For example, 300 × 30 = 9000.
                vIngrNvo = mTRABAJADOR.SueldoDiario * 30

                vTotalANT = 0
                vTotalACT = 0
                WIPT.CalculoReglamento113SinSubsEmp_(vIngrNvo)

                ' A captured value replaces the whole computation.
                If .Item("51B").Capturado = True Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("08A").Reglamento = 86 Then
                        VDiasP = .Item("08A").Total
                        ' For example, 08A of 3650 gives 3650 / 365 × 30.4 = 304. If the tax on
                        ' 9304 exceeds the tax on 9000 by 30.4, the rate is 0.1 and the result is
                        ' 3650 × 0.1 = 365.
                        vIngP = (VDiasP / 365) * 30.4
                        VDiasAct = vIngrNvo + vIngP
                        WIPT2.CalculoReglamento113SinSubsEmp_(VDiasAct)
                        vDifISPT = WIPT2.ISPT - WIPT.ISPT

                        ' The zero check skips the division when the item amount is zero.
                        If vIngP <> 0 Then
                            vExcedente = vDifISPT / vIngP
                            vTotalACT = VDiasP * vExcedente
                        Else
                            vTotalACT = 0
                        End If

                    Else
                        vTotalACT = 0
                    End If

                    If .Item("31").Reglamento = 86 Then
                        ' For 31, only the part not already exempted (31 − EX31) is taxed this
                        ' way.
                        VDiasP = .Item("31").Total - .Item("EX31").Total
                        vIngP = (VDiasP / 365) * 30.4
                        VDiasAct = vIngrNvo + vIngP
                        WIPT2.CalculoReglamento113SinSubsEmp_(VDiasAct)
                        vDifISPT = WIPT2.ISPT - WIPT.ISPT

                        If vIngP <> 0 Then
                            vExcedente = vDifISPT / vIngP
                            vTotalANT += VDiasP * vExcedente
                        Else
                            vTotalANT += 0
                        End If
                    Else
                        vTotalANT += 0
                    End If


                    If .Item("31A").Reglamento = 86 Then
                        VDiasP = .Item("31A").Total
                        vIngP = (VDiasP / 365) * 30.4
                        VDiasAct = vIngrNvo + vIngP
                        WIPT2.CalculoReglamento113SinSubsEmp_(VDiasAct)
                        vDifISPT = WIPT2.ISPT - WIPT.ISPT

                        If vIngP <> 0 Then
                            vExcedente = vDifISPT / vIngP
                            vTotalANT += VDiasP * vExcedente
                        Else
                            vTotalANT += 0
                        End If
                    Else
                        vTotalANT += 0
                    End If


                    ' The 08A result and the 31/31A results are summed, and a negative total is
                    ' clamped to zero.
                    .Item("51B").Total = vTotalANT + vTotalACT
                    If .Item("51B").Total < 0 Then
                        .Item("51B").Total = 0
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Delegates the whole calculation to MOD_FUNCIONES.CalculaISRNominaSegunTabla. Being
    ''' Overridable, a derived class can replace it.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            MOD_FUNCIONES.CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes tax "IMP1", credit "CRED" and their net in "51" or "51A" from PGR1 + PSGR. On a
    ''' month-end period it taxes the full month and subtracts what was already charged. Otherwise
    ''' it projects the month to DiasProyecta days, taxes that, and scales the result back to this
    ''' period's days.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                Dim mTRABAJADORc As CLS_TRABAJADORc

                Dim Cre As Double
                Dim vTotDiasAcum As Double

                Dim VDiasExcedente As Double

                Dim tblISR As CLS_TABLAS_IMPUESTOS, tblCRED As CLS_TABLAS_IMPUESTOS
                Dim diasTotales As Double                       'Add. 2016.02.18
                Dim TotalGravado As Double

                Dim mANUALC As CLS_COLLECTION_CONCEPTOS
                Dim mPERIODOc As CLS_PERIODO

                Dim HTasa As Double
                Dim TasaExcedente As Double

                Dim vBaseI As Double
                Dim vCuotaFija As Double
                Dim vExcedente As Double

                mTRABAJADORc = mTRABAJADOR
                mANUALC = mANUALES
                mPERIODOc = mPERIODO

                'DIAS REAL DEL PERIODO
                '(-) DIA AUSENTISMO
                '(=) DIA REAL ENTRE EL TOTAL DE DIAS REAL

                diasTotales = MOD_GLOBAL.gPARAMS02.DiasProyecta

                ' Day count for taxation adds DIASC and removes DAUS. DIASO is not included here.
                TotalGravado = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                TotalGravado = TotalGravado - .Item("DAUS").Total

                vTotDiasAcum = mANUALC.Item("DVIG").AcumuladoMensual + mANUALC.Item("SEPD").AcumuladoMensual + mANUALC.Item("DPEND").AcumuladoMensual + mANUALC.Item("DVAC").AcumuladoMensual + mANUALC.Item("DIASC").AcumuladoMensual
                vTotDiasAcum = vTotDiasAcum - mANUALC.Item("DAUS").AcumuladoMensual

                ' With no positive taxable amount this period, tax and credit are zeroed in the
                ' Else branch.
                If (.Item("PGR1").Total + .Item("PSGR").Total) > 0 Then

                    If mPERIODOc.IsMesFin Then
                        HTasa = IIf(TotalGravado > 0, (mANUALC.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALC.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total), 0)
                    Else
                        ' Projection example: (6000 + 3000) / (15 + 15) × 30.4 = 9120. A zero
                        ' period day count makes the base zero.
                        HTasa = IIf(TotalGravado > 0, ((mANUALC.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + mANUALC.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / (TotalGravado + vTotDiasAcum)) * diasTotales, 0)
                    End If

                    ' The first nonzero PGR1 capture overrides both PGR1 and the tax base,
                    ' ignoring the accumulated figures.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        HTasa = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        HTasa = .Item("PGR1").Total
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        HTasa = .Item("PGR1").Total
                    End If

                    'obtenemos la tabla de impuestos
                    tblISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(HTasa)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(HTasa)
                    ' The credit table is looked up by the same base as the tax table.
                    tblCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(HTasa)

                    vBaseI = tblISR.LimiteInferior 'total de percepciones (isr)
                    vCuotaFija = tblISR.CuotaFija
                    ' Excedente is stored as a percentage. Tax is (base − lower limit) × rate +
                    ' fixed fee. For example, (9120 − 8000) × 0.2 + 500 = 724.
                    vExcedente = tblISR.Excedente / 100

                    'total de gravados X el porcentaje X (isr)
                    TasaExcedente = (HTasa - vBaseI) * vExcedente + vCuotaFija

                    'CALCULAMOS ISR
                    If mPERIODOc.IsMesFin Then
                        ' Month end: tax already charged earlier in the month is subtracted.
                        TasaExcedente = TasaExcedente - mANUALC.Item("IMP1").AcumuladoMensual
                    Else
                        ' Non-month-end: the projected tax is brought back to this period. For
                        ' example, 724 / 30.4 × 15 ≈ 357.24.
                        TasaExcedente = TasaExcedente / diasTotales * TotalGravado
                    End If
                    .Item("IMP1").Total = TasaExcedente

                    ' A captured IMP1 replaces the computed tax, but only after it was calculated.
                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0

                    'CREDITO AL SALARIO.
                    Cre = tblCRED.CuotaFija

                    If mPERIODOc.IsMesFin Then
                        Cre = Cre - mANUALC.Item("CRED").AcumuladoMensual
                        ' Month end: for example, (400 − 200) / 15 × 15 = 200. Non-month-end: 400
                        ' / 30.4 × 15 ≈ 197.37.
                        Cre = (Cre / mPERIODOc.Dias) * TotalGravado
                    Else
                        Cre = (Cre / diasTotales) * TotalGravado
                    End If

                    .Item("CRED").Total = Cre

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If

                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                'EL SUBSIDIO EN EL PERIODO LO PASO A NEGATIVO PARA CRUZARLO CONTRA EL IMPUESTO.....

                VDiasExcedente = .Item("IMP1").Total - .Item("CRED").Total

                ' The net goes to 51 when positive and to 51A when negative, where it stays
                ' negative. An exact zero leaves both as they were.
                If VDiasExcedente > 0 Then
                    .Item("51").Total = VDiasExcedente
                    .Item("51A").Total = 0
                ElseIf VDiasExcedente < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = VDiasExcedente
                End If

                'PROCESAR ISPT NEGATIVO....
                'Solo para finales de mes y solo cuando tenga percepciones

                If mPERIODOc.IsMesFin And .Item("PERC").Total > 0 Then

                    Dim DiasFinal As Double
                    Dim TD As Double

                    ' Calendar days in the starting month, used to prorate the credit.
                    DiasFinal = Date.DaysInMonth(Year(mPERIODOc.FechaInicial), Month(mPERIODOc.FechaInicial))

                    TD = 0
                    TD += .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total
                    ' Days are the period plus month-to-date counts, minus DAUS and the absolute
                    ' value of DINCAP. For example, 15 + 15 − (1 + 2) = 27.
                    TD = TD - (.Item("DAUS").Total + IIf(.Item("DINCAP").Total < 0, .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                    TD += mANUALC.Item("DVIG").AcumuladoMensual + mANUALC.Item("SEPD").AcumuladoMensual + mANUALC.Item("DPEND").AcumuladoMensual + mANUALC.Item("DVAC").AcumuladoMensual
                    TD = TD - (mANUALC.Item("DAUS").AcumuladoMensual + IIf(mANUALC.Item("DINCAP").AcumuladoMensual < 0, mANUALC.Item("DINCAP").AcumuladoMensual * -1, mANUALC.Item("DINCAP").AcumuladoMensual))


                    ' When refunds are enabled and the tax is negative, "800" receives the
                    ' positive amount, and 51A becomes minus the credit prorated by TD. For
                    ' example, −(300 / 31 × 27) ≈ −261.29.
                    If mTRABAJADORc.Aplica_Dev_ISR = True And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = (.Item("CRED").Total / DiasFinal) * TD * -1

                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If

                    ElseIf mTRABAJADORc.Aplica_Dev_ISR = False And .Item("IMP1").Total < 0 Then
                        ' When refunds are not enabled, a negative tax zeroes tax, credit, 51 and
                        ' 51A.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Captures are applied last. If both are captured, 51A wins because it is checked
                ' second and zeroes 51.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's taxable income as current PGR1 × remaining periods + month-to-date
    ''' PGR1. It computes the month's tax and credit, subtracts amounts already charged, and spreads
    ''' the rest evenly over the remaining periods. PSGR is not included.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim mTRABAJADORc As CLS_TRABAJADORc

                Dim Cre As Double
                Dim VDiasExcedente As Double

                Dim tblISR As CLS_TABLAS_IMPUESTOS, tblCRED As CLS_TABLAS_IMPUESTOS

                Dim mANUALC As CLS_COLLECTION_CONCEPTOS
                Dim mPERIODOc As CLS_PERIODO

                Dim HTasa As Double
                Dim TasaExcedente As Double

                Dim vBaseI As Double
                Dim vCuotaFija As Double
                Dim vExcedente As Double

                mTRABAJADORc = mTRABAJADOR
                mANUALC = mANUALES
                mPERIODOc = mPERIODO

                'factor de proyeccion
                Dim Factor As Integer
                ' Factor counts this and the remaining periods of the month. For example, 4
                ' periods with the current one being the 2nd gives 3. The floor of 1 keeps the
                ' later divisions valid.
                Factor = (mPERIODOc.SecuenciasMes - mPERIODOc.SecuenciaActual) + 1
                If Factor <= 0 Then Factor = 1

                ' Captured Cap1 is used as the whole base with no projection.
                If .Item("PGR1").Capturado = True Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    HTasa = .Item("PGR1").Total

                Else
                    HTasa = (.Item("PGR1").Total * Factor) + mANUALES.Item("PGR1").AcumuladoMensual

                End If


                ' The gate checks the current PGR1 Total, not the projected base.
                If .Item("PGR1").Total > 0 Then

                    'obtenemos la tabla de impuestos
                    tblISR = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(HTasa)
                    CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(HTasa)
                    tblCRED = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(HTasa)

                    If .Item("IMP1").Capturado = True Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        vBaseI = tblISR.LimiteInferior 'total de percepciones (isr)
                        vCuotaFija = tblISR.CuotaFija
                        vExcedente = tblISR.Excedente / 100

                        'total de gravados X el porcentaje X (isr)
                        TasaExcedente = (HTasa - vBaseI) * vExcedente + vCuotaFija
                        ' For example, base 3000 × 3 + 2500 = 11500. If the table gives 1200 and
                        ' 300 was already charged, 900 remains.
                        .Item("IMP1").Total = TasaExcedente - mANUALES.Item("IMP1").AcumuladoMensual

                    End If

                    If .Item("CRED").Capturado = True Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        'CREDITO AL SALARIO. 
                        Cre = tblCRED.CuotaFija
                        .Item("CRED").Total = Cre - mANUALES.Item("CRED").AcumuladoMensual

                    End If

                    ' Division by Factor also applies to captured IMP1 and CRED, so a captured
                    ' value is treated as the month's remaining amount. For example, 900 / 3 =
                    ' 300.
                    .Item("IMP1").Total = .Item("IMP1").Total / Factor
                    .Item("CRED").Total = .Item("CRED").Total / Factor

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0

                End If

                'EL SUBSIDIO EN EL PERIODO LO PASO A NEGATIVO PARA CRUZARLO CONTRA EL IMPUESTO.....

                VDiasExcedente = .Item("IMP1").Total - .Item("CRED").Total

                ' Positive net goes to 51, negative to 51A. A zero net leaves both untouched.
                If VDiasExcedente > 0 Then
                    .Item("51").Total = VDiasExcedente
                    .Item("51A").Total = 0

                ElseIf VDiasExcedente < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = VDiasExcedente

                End If

                ' The first nonzero of Cap1 to Cap3 overrides 51. If all are zero, 51 keeps the
                ' computed value but 51A is still zeroed.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                    .Item("51A").Total = 0
                End If

                ' Checked after 51, so a captured 51A wins when both are captured.
                If .Item("51A").Capturado Then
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
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto and passes Operacion through
    ''' unchanged.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)

        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

End Class
