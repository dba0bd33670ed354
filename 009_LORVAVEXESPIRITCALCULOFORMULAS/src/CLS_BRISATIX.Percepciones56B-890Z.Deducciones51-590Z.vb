' Fills in deduction and perception totals inside one shared concept collection, keyed by concept
' code, for a single worker and period. The captured-amount methods copy Cap1 into Total when the
' concept is marked Capturado. The withholding methods read earlier totals (PGR1, PSGR, day
' counters, 31/EX31) plus accumulated values from mANUALES. They look up brackets through
' CLS_TABLAS_IMPUESTOS, compute tax and credit, and route the net result to 51 when positive or
' 51A when negative. Those inputs must already be totalled when these run. Each method catches its
' own exception and reports it in a message box, so earlier writes stay in the collection.
Imports System.Windows.Forms

Partial Public Class CLS_BRISATIX
    Implements I_FORMULARIO

#Region "Formulas Ejecutivas "

    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' Only a captured value replaces Total; otherwise the Total already in the
                ' collection is kept and passed on below.
                If .Item("56B").Capturado Then
                    .Item("56B").Total = .Item("56B").Cap1
                End If
                ' NOGR mirrors the final 56B amount, whether it was captured or came in
                ' precomputed.
                .Item("NOGR").Total = .Item("56B").Total
                ' Exento and Gravado are forced to zero after Total is set, so none of the 56B
                ' amount is split into those two fields.
                .Item("56B").Exento = 0.0#
                .Item("56B").Gravado = 0.0#
            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Without a capture, 890Z keeps whatever Total it arrived with; this method never
                ' clears it.
                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Same pattern as 890Z: a captured Cap1 wins, otherwise Total is left untouched.
                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' mCalculo holds the tax on the base monthly amount; mCalculoProv is reused for both the
        ' 31 and 31A projections; mCalculoMes is never read below.
        Dim mCalculo As New CLS_IMPUESTOS()
        Dim mCalculoProv As New CLS_IMPUESTOS
        Dim mCalculoMes As New CLS_IMPUESTOS()
        Try
            With mCONCEPTOS
                ' The number of days in the period's starting month sets the base amount; in a
                ' 30-day month with SueldoDiario 200 the base is 6000.
                Dim mDiasDelMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim mIngresoDiario As Double
                Dim mIngresoProyectado As Double
                Dim mISRTotal As Double
                Dim mTotalLiq31 As Double
                Dim mISRProv As Double
                Dim mISRTrabajador As Double
                Dim mImporteIndividualIsr As Double

                mIngresoDiario = mTRABAJADOR.SueldoDiario * mDiasDelMes
                mISRTotal = 0.0#

                ' The base tax is computed once, and each projection below is measured against its
                ' ISPT.
                mCalculo.CalculoReglamento113SinSubsEmp_(mIngresoDiario)

                ' A captured 51B skips the whole computation and takes Cap1.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                Else
                    If .Item("31").Reglamento = 86 Then
                        ' Only the part of 31 not covered by EX31 is taxed here; 31 total 5000
                        ' with EX31 1350 leaves 3650.
                        mTotalLiq31 = .Item("31").Total - .Item("EX31").Total
                        ' Spreads the amount over 365 and multiplies by 30.4: 3650 / 365 * 30.4 =
                        ' 304.
                        mISRProv = (mTotalLiq31 / 365) * 30.4
                        mIngresoProyectado = mIngresoDiario + mISRProv
                        mCalculoProv.CalculoReglamento113SinSubsEmp_(mIngresoProyectado)
                        ' The extra tax caused by adding the share to the base is the projected
                        ' ISPT minus the base ISPT.
                        mISRTrabajador = mCalculoProv.ISPT - mCalculo.ISPT
                        If mISRProv <> 0 Then
                            ' The extra tax is turned into a rate on the share and applied to the
                            ' full amount. With 304 added and an extra tax of 30.4, the rate is
                            ' 0.1, and 3650 * 0.1 = 365 is added to mISRTotal. The guard avoids
                            ' dividing by zero when the amount nets to zero.
                            mImporteIndividualIsr = mISRTrabajador / mISRProv
                            mISRTotal += (mTotalLiq31) * mImporteIndividualIsr
                        Else
                            mISRTotal += 0.0#
                        End If
                    Else
                        mISRTotal += 0.0#
                    End If

                    ' 31A goes through the same steps with no exempt part subtracted. Its result
                    ' is added to any amount from 31, so 51B is the sum of both.
                    If .Item("31A").Reglamento = 86 Then
                        mTotalLiq31 = .Item("31A").Total
                        mISRProv = (mTotalLiq31 / 365) * 30.4
                        mIngresoProyectado = mIngresoDiario + mISRProv
                        mCalculoProv.CalculoReglamento113SinSubsEmp_(mIngresoProyectado)
                        mISRTrabajador = mCalculoProv.ISPT - mCalculo.ISPT
                        If mISRProv <> 0 Then
                            mImporteIndividualIsr = mISRTrabajador / mISRProv
                            mISRTotal += (mTotalLiq31) * mImporteIndividualIsr
                        Else
                            mISRTotal += 0.0#
                        End If
                    Else
                        mISRTotal += 0.0#
                    End If

                    ' When neither concept has Reglamento 86, mISRTotal stays 0 and 51B is written
                    ' as zero.
                    .Item("51B").Total = mISRTotal
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)

        End Try
    End Function

    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Passes all the work to CalculaISRNominaSegunTabla; this wrapper only adds the error
            ' message with its own name.
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim limInf As Double
        Dim cuotaFija As Double
        Dim porcExcede As Double
        Dim mSubs As Double
        Dim mISP As Double
        Dim mISF As Double

        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO

                        Dim mDiasProyeccion As Double = gPARAMS02.DiasProyecta
                        Dim mDiasDePago As Integer = .Dias
                        ' The category's first letter picks 7 days per sequence for "S" and 15
                        ' otherwise; 4 sequences of a weekly category give 28 projected days.
                        Dim mDiasProyectados As Integer = IIf(Mid(.Categoria, 1, 1) = "S", 7 * .SecuenciasMes, 15 * .SecuenciasMes)
                        If Mid(.Categoria, 1, 1) = "S" Then
                            mDiasDePago = mDiasDePago + 1
                        End If
                        Dim mDiasTrabajados As Double

                        ' Days counted for this period add the paid-day counters and then take out
                        ' absences and incapacity. DVIG 7 with DAUS 1 gives 6.
                        Dim mDiasLaborados As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DFXV").Total + mCONCEPTOS.Item("DIASX").Total
                        mDiasLaborados = mDiasLaborados - mCONCEPTOS.Item("DAUS").Total
                        mDiasLaborados = mDiasLaborados - mCONCEPTOS.Item("DINCAP").Total

                        ' Implementación de días acumulados para ajuste de Proyección
                        Dim mDiasTranscurridos As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("DIASC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DFXV").AcumuladoMensual + mANUALES.Item("DIASX").AcumuladoMensual
                        mDiasTranscurridos = mDiasTranscurridos - mANUALES.Item("DAUS").AcumuladoMensual
                        mDiasTranscurridos = mDiasTranscurridos - mANUALES.Item("DINCAP").AcumuladoMensual
                        ' Implementación de días acumulados para ajuste de Proyección

                        'Proyeccion Condiciones solo ajusta 1 30 o 31 con días de acumulado o trabajados

                        If (mDiasLaborados + mDiasTranscurridos) > mDiasProyectados Then
                            'Solo ajusta
                        End If

                        ' All five outputs are reset first, so a zero mISF further down leaves 51
                        ' and 51A at zero rather than at a stale value.
                        mCONCEPTOS.Item("IMP1").Total = 0
                        mCONCEPTOS.Item("SUBS").Total = 0
                        mCONCEPTOS.Item("CRED").Total = 0
                        mCONCEPTOS.Item("51").Total = 0
                        mCONCEPTOS.Item("51A").Total = 0

                        ' Tax is computed only when there is taxable income and at least one
                        ' counted day; otherwise IMP1, SUBS and CRED stay zero.
                        If (mCONCEPTOS.Item("PGR1").Total > 0 And mDiasLaborados > 0) Then


                            'Proyeccion del ingreso Gravable para la mensualización del Calculo de ISPT
                            If .IsMesFin Then
                                ' At month end, and also when the counted days pass the projected
                                ' days, mDiasTrabajados holds the month-to-date taxable amount
                                ' rather than a day count. That amount is current PGR1 and PSGR
                                ' plus their accumulations.
                                mDiasTrabajados = IIf(mDiasLaborados > 0, mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual, 0)
                            Else
                                If (mDiasLaborados + mDiasTranscurridos) > mDiasProyectados Then
                                    mDiasTrabajados = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + mCONCEPTOS.Item("PSGR").Total + mANUALES.Item("PSGR").AcumuladoMensual
                                Else
                                    ' Mid-month, the current taxable amount is scaled to
                                    ' DiasProyecta. If DiasProyecta were 30, then 5000 over 15
                                    ' counted days gives 10000.
                                    mDiasTrabajados = IIf(mDiasLaborados > 0, ((mCONCEPTOS.Item("PGR1").Total + mCONCEPTOS.Item("PSGR").Total) / mDiasLaborados) * mDiasProyeccion, 0)
                                End If
                            End If

                            ' A captured PGR1 replaces both the concept total and the amount used
                            ' for the tables; Cap1 takes precedence over Cap2, which takes
                            ' precedence over Cap3.
                            If mCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                                mDiasTrabajados = mCONCEPTOS.Item("PGR1").Total
                            ElseIf mCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap2
                                mDiasTrabajados = mCONCEPTOS.Item("PGR1").Total
                            ElseIf mCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                                mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap3
                                mDiasTrabajados = mCONCEPTOS.Item("PGR1").Total
                            End If

                            ' All three tables are looked up on the same amount; only the 113
                            ' bracket and the 115 fixed quota are used afterwards.
                            Dim cls_Isr113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mDiasTrabajados)
                            Dim cls_Isr114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mDiasTrabajados)
                            Dim cls_Isr115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mDiasTrabajados)

                            limInf = cls_Isr113.LimiteInferior
                            cuotaFija = cls_Isr113.CuotaFija
                            porcExcede = cls_Isr113.Excedente / 100

                            ' Bracket formula: with amount 10000, lower limit 8000, Excedente 10
                            ' (so 0.10) and fixed quota 500, the tax is 2000 * 0.10 + 500 = 700.
                            mISP = ((mDiasTrabajados - limInf) * porcExcede) + cuotaFija

                            ' On a month-to-date basis, tax already withheld this month is
                            ' subtracted. Mid-month, the projected tax is scaled back to the
                            ' counted days: 700 / 30 * 15 = 350.
                            If .IsMesFin Then
                                mISP = mISP - mANUALES.Item("IMP1").AcumuladoMensual
                            Else
                                If (mDiasLaborados + mDiasTranscurridos) > mDiasProyectados Then
                                    mISP = mISP - mANUALES.Item("IMP1").AcumuladoMensual
                                Else
                                    mISP = (mISP / mDiasProyeccion) * mDiasLaborados
                                End If
                            End If

                            mCONCEPTOS.Item("IMP1").Total = mISP
                            ' A captured IMP1 overrides the computed value after it is written, so
                            ' only Cap1 is used here.
                            If mCONCEPTOS.Item("IMP1").Capturado Then
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                            End If

                            mCONCEPTOS.Item("SUBS").Total = 0
                            ' The credit is the fixed quota of the 115 table. It is adjusted like
                            ' the tax: the accumulated CRED is subtracted on a month-to-date
                            ' basis, and otherwise the amount is prorated to the counted days.
                            mSubs = cls_Isr115.CuotaFija
                            If .IsMesFin Then
                                mSubs = mSubs - mANUALES.Item("CRED").AcumuladoMensual
                            Else
                                If (mDiasLaborados + mDiasTranscurridos) > mDiasProyectados Then
                                    mSubs = mSubs - mANUALES.Item("CRED").AcumuladoMensual
                                Else
                                    mSubs = (mSubs / mDiasProyeccion) * mDiasLaborados
                                End If
                            End If
                            mCONCEPTOS.Item("CRED").Total = mSubs
                            If mCONCEPTOS.Item("CRED").Capturado Then
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                            End If
                        Else
                            mCONCEPTOS.Item("IMP1").Total = 0
                            mCONCEPTOS.Item("SUBS").Total = 0
                            mCONCEPTOS.Item("CRED").Total = 0
                        End If

                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        ''  EVALUA SI EL CREDITO VA EN 51 ó EN 51A
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                        mISF = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

                        ' A positive net goes to 51. A negative net goes to 51A with its sign
                        ' kept: IMP1 300 with CRED 400 gives 51A = -100.
                        If mISF > 0 Then
                            mCONCEPTOS.Item("51").Total = mISF
                            mCONCEPTOS.Item("51A").Total = 0
                        ElseIf mISF < 0 Then
                            mCONCEPTOS.Item("51").Total = 0
                            mCONCEPTOS.Item("51A").Total = mISF
                        End If

                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                        ''  DEVOLUCION CREDITO
                        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                        If .IsMesFin And mCONCEPTOS.Item("PERC").Total > 0 Then
                            ' This month-end return block runs only when there are perceptions.
                            ' The paid-day count adds current and accumulated DVIG, SEPD, DPEND
                            ' and DVAC, then takes out DAUS and the absolute value of DINCAP.
                            Dim mDiasDelMes As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                            Dim mDiasPagados As Double = 0.0#
                            mDiasPagados += mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAC").Total
                            mDiasPagados -= (mCONCEPTOS.Item("DAUS").Total + IIf(mCONCEPTOS.Item("DINCAP").Total < 0, mCONCEPTOS.Item("DINCAP").Total * -1, mCONCEPTOS.Item("DINCAP").Total))
                            mDiasPagados += mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual
                            mDiasPagados -= (mANUALES.Item("DAUS").AcumuladoMensual + IIf(mANUALES.Item("DINCAP").AcumuladoMensual < 0, mANUALES.Item("DINCAP").AcumuladoMensual * -1, mANUALES.Item("DINCAP").AcumuladoMensual))
                            ' With a negative IMP1 and Aplica_Dev_ISR set, 800 receives IMP1 with
                            ' its sign flipped, and 51A becomes the credit prorated to paid days,
                            ' as a negative. CRED 300 in a 30-day month with 20 paid days gives
                            ' 51A = -200.
                            If mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                                mCONCEPTOS.Item("800").Total = mCONCEPTOS.Item("IMP1").Total * -1
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = (mCONCEPTOS.Item("CRED").Total / mDiasDelMes) * mDiasPagados * -1
                                If mCONCEPTOS.Item("PERC").Total <= 0 Then
                                    mCONCEPTOS.Item("IMP1").Total = 0
                                    mCONCEPTOS.Item("CRED").Total = 0
                                    mCONCEPTOS.Item("800").Total = 0
                                End If
                            ElseIf Not mTRABAJADOR.Aplica_Dev_ISR And mCONCEPTOS.Item("IMP1").Total < 0 Then
                                mCONCEPTOS.Item("IMP1").Total = 0
                                mCONCEPTOS.Item("CRED").Total = 0
                                mCONCEPTOS.Item("51").Total = 0
                                mCONCEPTOS.Item("51A").Total = 0
                            End If

                        End If

                        ' A captured 51 clears 51A before taking Cap1, Cap2 or Cap3. If all three
                        ' are zero, 51 keeps its computed value.
                        If mCONCEPTOS.Item("51").Capturado Then
                            mCONCEPTOS.Item("51A").Total = 0
                            If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                            ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                            ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                            End If
                        End If


                        ' This block runs after the 51 block, so when both are captured 51A wins
                        ' and 51 ends at zero.
                        If mCONCEPTOS.Item("51A").Capturado Then
                            mCONCEPTOS.Item("51").Total = 0
                            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                            End If
                        End If

                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR

                With mCONCEPTOS

                    With mPERIODO

                        ' Sequences left in the month include the current one: 4 sequences at
                        ' sequence 2 leave 3. The count is held to at least 1.
                        Dim mSecuenciasRestantes As Integer = .SecuenciasMes - .SecuenciaActual + 1
                        Dim mDiasNorma As Integer
                        Dim mDiasTrabajados As Integer
                        Dim mDiasProyectar As Integer
                        ' Counted days here are only DVIG, SEPD and DVAC for the period.
                        ' mDiasProvision adds their monthly accumulations to that.
                        Dim mDiasLaborados As Integer = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAC").Total)
                        Dim mDiasProvision As Integer = CInt(mDiasLaborados + mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual)

                        If mSecuenciasRestantes <= 0 Then
                            mSecuenciasRestantes = 1
                        End If

                        ' For TipoNomina other than "6", norm days are 7 when Categoria is exactly
                        ' "SEMANAL" and 15 otherwise. Type "6" uses the days counted in this
                        ' period.
                        If .TipoNomina.ToString.Trim <> "6" Then
                            mDiasNorma = IIf(.Categoria = "SEMANAL", 7, 15)
                        Else
                            mDiasNorma = mDiasLaborados
                        End If

                        ' Days still to come after this sequence, or 0 at month end: 3 sequences
                        ' left at 7 days gives 21, minus the current 7, which is 14.
                        mDiasProyectar = IIf(.IsMesFin, 0, (mSecuenciasRestantes * mDiasNorma))
                        If mDiasProyectar > 0 Then
                            mDiasProyectar = mDiasProyectar - mDiasNorma  'Actualizacion versión 2018
                        End If

                        ' Full-month days for prorating at month end, e.g. 4 weekly sequences give
                        ' 28.
                        mDiasTrabajados = .SecuenciasMes * IIf(.Categoria = "SEMANAL", 7, 15)

                        Dim limInf As Double
                        Dim cuotaFija As Double
                        Dim prcExcede As Double
                        Dim mISP As Double
                        Dim mTope25 As Double
                        Dim mSubs As Double
                        Dim mISF As Double
                        Dim cls_Isr113 As CLS_TABLAS_IMPUESTOS
                        Dim cls_Isr115 As CLS_TABLAS_IMPUESTOS

                        ' A captured PGR1 is taxed by itself, with no accumulation or projection.
                        ' Otherwise current PGR1, accumulated PGR1 and SueldoDiario times the days
                        ' still to come are added: 1400 + 1400 + 200 * 14 = 5600.
                        If mCONCEPTOS.Item("PGR1").Capturado Then
                            mCONCEPTOS.Item("PGR1").Total = mCONCEPTOS.Item("PGR1").Cap1
                            mTope25 = mCONCEPTOS.Item("PGR1").Total
                        Else
                            mTope25 = mCONCEPTOS.Item("PGR1").Total + mANUALES.Item("PGR1").AcumuladoMensual + (mTRABAJADOR.SueldoDiario * mDiasProyectar)
                        End If

                        ' PGR1 is checked after any capture was copied in, so a captured zero
                        ' sends the method to the zero branch.
                        If mCONCEPTOS.Item("PGR1").Total > 0 Then
                            cls_Isr113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mTope25)
                            Dim cls_Isr114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mTope25)
                            cls_Isr115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mTope25)

                            ' Unless captured, IMP1 is the full month's bracket tax minus the
                            ' amount already accumulated this month. CRED below follows the same
                            ' rule with the 115 fixed quota.
                            If mCONCEPTOS.Item("IMP1").Capturado Then
                                mCONCEPTOS.Item("IMP1").Total = mCONCEPTOS.Item("IMP1").Cap1
                            Else
                                limInf = cls_Isr113.LimiteInferior
                                cuotaFija = cls_Isr113.CuotaFija
                                prcExcede = cls_Isr113.Excedente / 100
                                mISP = ((mTope25 - limInf) * prcExcede) + cuotaFija
                                mCONCEPTOS.Item("IMP1").Total = mISP - mANUALES.Item("IMP1").AcumuladoMensual
                            End If

                            If mCONCEPTOS.Item("CRED").Capturado Then
                                mCONCEPTOS.Item("CRED").Total = mCONCEPTOS.Item("CRED").Cap1
                            Else
                                mSubs = cls_Isr115.CuotaFija
                                mCONCEPTOS.Item("CRED").Total = mSubs - mANUALES.Item("CRED").AcumuladoMensual
                            End If
                        Else
                            mCONCEPTOS.Item("IMP1").Total = 0
                            mCONCEPTOS.Item("CRED").Total = 0
                            mCONCEPTOS.Item("SUBS").Total = 0
                        End If


                        mISF = mCONCEPTOS.Item("IMP1").Total - mCONCEPTOS.Item("CRED").Total

                        ' A positive net mid-month goes to 51 after subtracting the accumulated
                        ' 51A. At month end that figure is also prorated by (mDiasProvision -
                        ' DAUS) / mDiasTrabajados: 600 with 28 of 28 days stays 600, and with 21
                        ' of 28 days it becomes 450.
                        If mISF > 0 Then
                            If Not .IsMesFin Then
                                mCONCEPTOS.Item("51").Total = mISF - mANUALES.Item("51A").AcumuladoMensual
                            Else
                                mCONCEPTOS.Item("51").Total = ((mISF - mANUALES.Item("51A").AcumuladoMensual) / mDiasTrabajados) * (mDiasProvision - mCONCEPTOS.Item("DAUS").Total)
                            End If
                            mCONCEPTOS.Item("51A").Total = 0
                        ElseIf mISF < 0 Then
                            If Not .IsMesFin Then
                                If .TipoNomina.ToString.Trim <> "6" Then
                                    mCONCEPTOS.Item("51A").Total = mISF
                                Else
                                    mCONCEPTOS.Item("51A").Total = (mISF / mDiasLaborados) * (mDiasLaborados - mCONCEPTOS.Item("DAUS").Total)
                                End If
                            Else
                                mCONCEPTOS.Item("51A").Total = ((mISF / mDiasTrabajados) * (mDiasProvision - mCONCEPTOS.Item("DAUS").Total))
                            End If
                            mCONCEPTOS.Item("51").Total = 0
                        End If

                        ' As in d_51_ISPT_, the 51A capture block runs after the 51 block, so when
                        ' both are captured 51A wins.
                        If mCONCEPTOS.Item("51").Capturado Then
                            If mCONCEPTOS.Item("51").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap1
                            ElseIf mCONCEPTOS.Item("51").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap2
                            ElseIf mCONCEPTOS.Item("51").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51").Total = mCONCEPTOS.Item("51").Cap3
                            End If
                            mCONCEPTOS.Item("51A").Total = 0
                        End If


                        If mCONCEPTOS.Item("51A").Capturado Then
                            If mCONCEPTOS.Item("51A").Cap1 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap1
                            ElseIf mCONCEPTOS.Item("51A").Cap2 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap2
                            ElseIf mCONCEPTOS.Item("51A").Cap3 <> 0 Then
                                mCONCEPTOS.Item("51A").Total = mCONCEPTOS.Item("51A").Cap3
                            End If
                            mCONCEPTOS.Item("51").Total = 0
                        End If

                    End With

                End With

            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaDiasFijos(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mTRABAJADOR
                With mCONCEPTOS
                    Dim limInf As Double
                    Dim cuotaFija As Double
                    Dim porcExcede As Double
                    Dim mISP As Double
                    Dim mSubs As Double
                    Dim cls_Isr113 As CLS_TABLAS_IMPUESTOS
                    Dim cls_Isr115 As CLS_TABLAS_IMPUESTOS
                    Dim mISF As Double
                    Dim mDaysPaid As Double
                    Dim mDiasProyectados As Double = gPARAMS02.DiasProyecta
                    ' Paid days add six counters and subtract DAUS. DINCAP and DIASX are not
                    ' counted here.
                    mDaysPaid = .Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total + .Item("SEPD").Total + .Item("DFXV").Total
                    mDaysPaid -= .Item("DAUS").Total
                    If .Item("PGR1").Total > 0 Then
                        Dim mIngresoGravableA As Double
                        ' Current taxable income is projected to DiasProyecta; with no paid days
                        ' the amount is 0. If DiasProyecta were 30, then 3000 over 15 days gives
                        ' 6000. A captured PGR1 below replaces this with the captured amount
                        ' directly, with no projection applied.
                        mIngresoGravableA = IIf(mDaysPaid > 0, .Item("PGR1").Total / mDaysPaid * mDiasProyectados, 0)
                        If (.Item("PGR1").Cap1 <> 0) Then
                            .Item("PGR1").Total = .Item("PGR1").Cap1
                            mIngresoGravableA = .Item("PGR1").Total
                        ElseIf (.Item("PGR1").Cap2 <> 0) Then
                            .Item("PGR1").Total = .Item("PGR1").Cap2
                            mIngresoGravableA = .Item("PGR1").Total
                        ElseIf (.Item("PGR1").Cap3 <> 0) Then
                            .Item("PGR1").Total = .Item("PGR1").Cap3
                            mIngresoGravableA = .Item("PGR1").Total
                        End If

                        cls_Isr113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mIngresoGravableA)
                        Dim cls_Isr114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mIngresoGravableA)
                        cls_Isr115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mIngresoGravableA)

                        limInf = cls_Isr113.LimiteInferior
                        cuotaFija = cls_Isr113.CuotaFija
                        porcExcede = cls_Isr113.Excedente / 100

                        mISP = ((mIngresoGravableA - limInf) * porcExcede) + cuotaFija

                        ' The projected tax is prorated back to the paid days: 500 at 30 projected
                        ' days and 15 paid days gives 250. The credit below is prorated the same
                        ' way.
                        mISP = mISP / mDiasProyectados * mDaysPaid

                        .Item("IMP1").Total = mISP
                        ' IMP1 captures apply only when the Capturado flag is set. The CRED
                        ' captures below are applied whenever any Cap field is nonzero.
                        If .Item("IMP1").Capturado Then
                            If .Item("IMP1").Cap1 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap1
                            ElseIf .Item("IMP1").Cap2 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap2
                            ElseIf .Item("IMP1").Cap3 <> 0 Then
                                .Item("IMP1").Total = .Item("IMP1").Cap3
                            End If
                        End If

                        .Item("SUBS").Total = 0

                        mSubs = cls_Isr115.CuotaFija
                        mSubs = mSubs / mDiasProyectados * mDaysPaid

                        .Item("CRED").Total = mSubs
                        If .Item("CRED").Cap1 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap1
                        ElseIf .Item("CRED").Cap2 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap2
                        ElseIf .Item("CRED").Cap3 <> 0 Then
                            .Item("CRED").Total = .Item("CRED").Cap3
                        End If
                    Else
                        .Item("IMP1").Total = 0
                        .Item("SUBS").Total = 0
                        .Item("CRED").Total = 0
                    End If

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ''  EVALUA SI EL CREDITO VA EN 51 ó EN 51A
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                    mISF = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)

                    If mISF > 0 Then
                        .Item("51").Total = mISF
                        .Item("51A").Total = 0
                    ElseIf mISF < 0 Then
                        .Item("51").Total = 0
                        .Item("51A").Total = mISF
                    End If

                    If .Item("51").Capturado Then
                        .Item("51A").Total = 0
                        If .Item("51").Cap1 <> 0 Then
                            .Item("51").Total = .Item("51").Cap1
                        ElseIf .Item("51").Cap2 <> 0 Then
                            .Item("51").Total = .Item("51").Cap2
                        ElseIf .Item("51").Cap3 <> 0 Then
                            .Item("51").Total = .Item("51").Cap3
                        End If
                    End If

                    ' The 51A capture is checked last, so it overrides a captured 51.
                    If .Item("51A").Capturado Then
                        .Item("51").Total = 0
                        If .Item("51A").Cap1 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap1
                        ElseIf .Item("51A").Cap2 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap2
                        ElseIf .Item("51A").Cap3 <> 0 Then
                            .Item("51A").Total = .Item("51A").Cap3
                        End If
                    End If

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaDiasFijos (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

#End Region

End Class
