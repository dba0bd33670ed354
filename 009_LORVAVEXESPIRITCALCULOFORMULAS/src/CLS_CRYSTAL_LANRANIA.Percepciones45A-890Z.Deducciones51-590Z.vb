' Computes individual payroll concepts for one worker and period by reading capture fields (Cap1,
' Cap2, Cap3, Capturado) and writing Total, Exento and Gravado on entries of a concept collection
' looked up by code. The perception methods either prorate a captured monthly amount by days paid
' or copy the first nonzero capture field. Concepts 50 and 56B also add their total to PGR1, so
' they must run before the ISR methods that read PGR1. d_51x taxes PTU and aguinaldo at the
' marginal rate they add on top of the monthly salary. The ISR methods build a taxable base from
' PGR1, PSGR and the monthly accumulations in mANUALES, look it up in bracket tables, and write
' IMP1, CRED, 51 and 51A. Every method catches its own exceptions and shows them in a message box,
' so a failure leaves any totals already written in place.
#Region "Imports"
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data.SqlClient
#End Region

Partial Public Class CLS_CRYSTAL_LANRANIA
    Implements I_FORMULARIO


#Region "Calculos Importes Manuales"


    '22-11-2021
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        ' Prorates the captured monthly 45A amount to the days paid in this period, with a divisor
        ' that depends on company, branch and CategoriaFactor. When nothing is captured, only
        ' company 006 with category C gets an amount, and that amount is capped.
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS = mANUALES
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim DiasMes As Double
                Dim DiasMes_ As Double

                ' Reset first, so a worker whose company, branch or category matches no branch
                ' below ends with Total 0 and Gravado 0.
                .Item("45A").Total = 0

                DiasMes = 0
                Dim DIAS_DEL_MES As Double = 0


                ' Called before CategoriaFactor, ClaveCompania and SueldoDiario are read below.
                TRABAJADOR.LoadKardexBasico()

                'OBTENER LOS DIAS 
                DIAS_DEL_MES = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))


                ' Days paid equal DVIG+DVAC+SEPD+DPEND, minus DAUS, plus DIASO. For example, 15
                ' vigentes with 2 absences and 1 DIASO give 14. DIAS_DEL_MES, computed above, is
                ' the calendar length of the month that holds FechaInicial, for example 31.
                DiasMes = .Item("DVIG").Total + .Item("DVAC").Total + _
                              .Item("SEPD").Total + .Item("DPEND").Total


                DiasMes = DiasMes - .Item("DAUS").Total
                DiasMes = DiasMes + .Item("DIASO").Total


                ' Same day formula, applied to the month-to-date accumulations instead of the
                ' current period.
                DiasMes_ = mANUALES2.Item("DVIG").AcumuladoMensual + mANUALES2.Item("DVAC").AcumuladoMensual + _
                           mANUALES2.Item("SEPD").AcumuladoMensual + mANUALES2.Item("DPEND").AcumuladoMensual


                DiasMes_ = DiasMes_ - mANUALES2.Item("DAUS").AcumuladoMensual
                DiasMes_ = DiasMes_ + mANUALES2.Item("DIASO").AcumuladoMensual


                ' The cap rate is the daily UMA only when AplicaUma is exactly "SI". Any other
                ' value, including lower case or blank, uses the minimum wage. The rate is then
                ' multiplied by the days paid.
                Dim Reduccion As Double = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasMes

                'IMPORTE CAPTURADO PERO SREDUCE AL FINAL DEL MES
                If .Item("45A").Capturado Then
                    ' Category C divides Cap1 by a fixed 30, while other categories divide by the
                    ' calendar days of the month. For example, Cap1 600 with 14 days in a 31-day
                    ' month gives 280 for C and about 270.97 otherwise.
                    If TRABAJADOR.ClaveCompania.Trim = "001" Or TRABAJADOR.ClaveCompania.Trim = "004" Then

                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then 'Pasteleros
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasMes
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DIAS_DEL_MES) * DiasMes
                        End If

                    End If

                    ' And requires both company and branch to match, so company 005 with any
                    ' branch other than 005 or 012 keeps Total 0.
                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "005" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then 'Pasteleros
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasMes
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DIAS_DEL_MES) * DiasMes
                        End If

                    End If

                    If TRABAJADOR.ClaveCompania.Trim = "005" And TRABAJADOR.ClaveSucursal.Trim = "012" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then 'Pasteleros
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasMes
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DIAS_DEL_MES) * DiasMes
                        End If

                    End If

                    If TRABAJADOR.ClaveCompania.Trim = "002" Or TRABAJADOR.ClaveCompania.Trim = "003" Then
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then 'Pasteleros
                            .Item("45A").Total = (.Item("45A").Cap1 / 30) * DiasMes
                        Else
                            .Item("45A").Total = (.Item("45A").Cap1 / DIAS_DEL_MES) * DiasMes
                        End If

                    End If

                    ' For company 006 only category S is prorated. Any other category leaves Total
                    ' at 0.
                    If TRABAJADOR.ClaveCompania.Trim = "006" Then
                        'SON DIARIOS SIEMPRE........
                        If TRABAJADOR.CategoriaFactor.Trim = "S" Then
                            .Item("45A").Total = (.Item("45A").Cap1 / DIAS_DEL_MES) * DiasMes
                        End If
                    End If

                Else
                    ' Uncaptured case: 10% of the daily wage times days paid, capped at the UMA or
                    ' minimum-wage amount. The cap is rounded to a whole number with banker's
                    ' rounding, so 1450.5 becomes 1450. For example, SueldoDiario 300 over 14 days
                    ' gives 420, below such a cap.
                    If TRABAJADOR.ClaveCompania.Trim = "006" Then
                        'SON DIARIOS SIEMPRE........
                        If TRABAJADOR.CategoriaFactor.Trim = "C" Then
                            Reduccion = IIf(.Item("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * DiasMes
                            Reduccion = Math.Round(Reduccion, 0, MidpointRounding.ToEven)
                            .Item("45A").Total = TRABAJADOR.SueldoDiario * 0.1 * DiasMes
                            If .Item("45A").Total > Reduccion Then
                                .Item("45A").Total = Reduccion
                            End If
                        End If
                    End If
                End If

                '------------------------------------------------------------



                .Item("45A").Exento = 0
                ' Exento is forced to 0, so the whole 45A amount counts as taxable.
                .Item("45A").Gravado = .Item("45A").Total - .Item("45A").Exento

            End With
        Catch ex As Exception
            ' Any failure, such as a concept code absent from the collection, is only displayed.
            ' Total may already have been reset to 0 at that point.
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    '06-11-2012
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Nothing is touched unless the global Subsidio_Incap is nonzero.
        Try
            With mCONCEPTOS
                Dim TRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                If gPARAMS02.Subsidio_Incap <> 0 Then

                    ' Capture priority is Cap1, then Cap2, then Cap3. Cap1 is days paid at 40% of
                    ' the daily wage, Cap2 is days at the full wage, and Cap3 is a fixed amount.
                    ' For example, SueldoDiario 250 with Cap1 3 gives 300. If all three are zero,
                    ' Total keeps whatever value it already had.
                    If .Item("46").Cap1 <> 0 Then
                        .Item("46").Total = TRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                    ElseIf .Item("46").Cap2 <> 0 Then
                        .Item("46").Total = TRABAJADOR.SueldoDiario * .Item("46").Cap2
                    ElseIf .Item("46").Cap3 <> 0 Then
                        .Item("46").Total = .Item("46").Cap3
                    End If

                    ' Setting 1 makes the amount fully taxable and setting 2 makes it fully
                    ' exempt. Any other nonzero setting leaves Exento and Gravado unchanged.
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

    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Total takes the first nonzero of Cap1, Cap2 or Cap3. If all are zero, Total keeps its
        ' prior value.
        Try
            With mCONCEPTOS

                If .Item("50").Cap1 <> 0 Then
                    .Item("50").Total = .Item("50").Cap1
                ElseIf .Item("50").Cap2 <> 0 Then
                    .Item("50").Total = .Item("50").Cap2
                ElseIf .Item("50").Cap3 <> 0 Then
                    .Item("50").Total = .Item("50").Cap3
                End If

                ' Adds to the PGR1 accumulator that d_51_ISPT_ and d_51_ISPT_Proyecta tax. The
                ' call therefore has to come before them, and running it twice adds the amount
                ' twice.
                .Item("PGR1").Total += .Item("50").Total

                .Item("50").Exento = 0
                .Item("50").Gravado = .Item("50").Total - .Item("50").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function


    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Same capture priority as concept 50: first nonzero of Cap1, Cap2, Cap3, otherwise the
        ' prior Total stays.
        Try
            With mCONCEPTOS

                If .Item("56B").Cap1 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap1
                ElseIf .Item("56B").Cap2 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap2
                ElseIf .Item("56B").Cap3 <> 0 Then
                    .Item("56B").Total = .Item("56B").Cap3
                End If

                ' Also feeds PGR1, with the same ordering and double-add rule as concept 50.
                .Item("PGR1").Total += .Item("56B").Total

                .Item("56B").Exento = 0
                .Item("56B").Gravado = .Item("56B").Total - .Item("56B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Only a captured entry is set, from Cap1. Exento, Gravado and PGR1 are not touched.
        Try
            With mCONCEPTOS

                If .Item("890Z").Capturado Then
                    .Item("890Z").Total = .Item("890Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        ' Mirrors p_890Z_AJUSTE_ for concept 590Z: Cap1 is copied only when Capturado, and nothing
        ' else changes.
        Try
            With mCONCEPTOS

                If .Item("590Z").Capturado Then
                    .Item("590Z").Total = .Item("590Z").Cap1
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' CALC2 keeps the tax on the salary alone. CALC_9 is recomputed for each extra income and
        ' compared against CALC2.
        Dim CALC2 As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim CALC_9 As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim CALC_3 As CLS_IMPUESTOS = New CLS_IMPUESTOS()

        Try
            With mCONCEPTOS
                Dim SalarioDiario As Double
                Dim PTU As Double
                Dim AGUI As Double
                Dim DATOS As DataTable
                Dim I_ISR As Double
                Dim I_Base As Double
                Dim I_RESPTU As Double
                Dim I_RESAGUI As Double
                Dim Impuesto_Ispt As Double
                Dim DIAS_DEL_MES As Double = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim SueldoMensual As Double
                Dim Sueldo_Diario_Aux As Double

                ' The monthly salary always uses 30 days, whatever the calendar month.
                SueldoMensual = mTRABAJADOR.SueldoDiario * 30

                Impuesto_Ispt = 0
                Dim ImpuestoLiqUtilidad As Double = 0
                Dim ImpuestoLiqUtilidadAguinaldo As Double = 0

                ' Baseline ISPT on salary only. Subtracting it from the tax on salary plus an
                ' extra isolates the tax caused by that extra.
                CALC2.CalculoReglamento113SinSubsEmp_(SueldoMensual)

                ' A captured 51B wins outright. Exit Function skips every calculation below, and
                ' Cap1 is copied as is.
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                    Exit Function
                End If

                'PTU..........
                If .Item("08A").Reglamento = 86 Then
                    ' PTU is turned into a monthly equivalent as PTU/365*30.4. The extra tax on
                    ' that slice, divided by the slice, gives an effective rate that is applied to
                    ' the full PTU. For example, PTU 3650 gives 304; an extra tax of 60.8 gives
                    ' 0.2, so the tax is 730.
                    PTU = .Item("08A").Total
                    Sueldo_Diario_Aux = PTU / 365 * 30.4
                    Dim Calc113 As Double = SueldoMensual + Sueldo_Diario_Aux
                    CALC_9.CalculoReglamento113SinSubsEmp_(Calc113)
                    Dim CalcDiff As Double = CALC_9.ISPT - CALC2.ISPT
                    ' Guards the division when the extra is zero, for example when 08A has no
                    ' amount.
                    If Sueldo_Diario_Aux <> 0 Then
                        Dim Porcentaje As Double = CalcDiff / Sueldo_Diario_Aux
                        ImpuestoLiqUtilidad = PTU * Porcentaje
                    Else
                        ImpuestoLiqUtilidad = 0
                    End If
                Else
                    ImpuestoLiqUtilidad = 0
                End If

                'Aguinaldo........
                If .Item("31").Reglamento = 86 Then
                    ' For concept 31 only the taxable part is used, Total minus the exempt EX31.
                    AGUI = .Item("31").Total - .Item("EX31").Total
                    Sueldo_Diario_Aux = AGUI / 365 * 30.4
                    Dim Calc113 As Double = SueldoMensual + Sueldo_Diario_Aux
                    CALC_9.CalculoReglamento113SinSubsEmp_(Calc113)
                    Dim CalcDiff As Double = CALC_9.ISPT - CALC2.ISPT
                    If Sueldo_Diario_Aux <> 0 Then
                        Dim Porcentaje As Double = CalcDiff / Sueldo_Diario_Aux
                        ' Accumulated with +=, so the tax from 31 and 31A adds into one figure.
                        ImpuestoLiqUtilidadAguinaldo += AGUI * Porcentaje
                    Else
                        ImpuestoLiqUtilidadAguinaldo += 0
                    End If
                Else
                    ImpuestoLiqUtilidadAguinaldo += 0
                End If

                If .Item("31A").Reglamento = 86 Then
                    ' For 31A the full Total is used, with no exempt amount subtracted.
                    AGUI = .Item("31A").Total
                    Sueldo_Diario_Aux = AGUI / 365 * 30.4
                    Dim Calc113 As Double = SueldoMensual + Sueldo_Diario_Aux
                    CALC_9.CalculoReglamento113SinSubsEmp_(Calc113)
                    Dim CalcDiff As Double = CALC_9.ISPT - CALC2.ISPT
                    If Sueldo_Diario_Aux <> 0 Then
                        Dim Porcentaje As Double = CalcDiff / Sueldo_Diario_Aux
                        ImpuestoLiqUtilidadAguinaldo += AGUI * Porcentaje
                    Else
                        ImpuestoLiqUtilidadAguinaldo += 0
                    End If
                Else
                    ImpuestoLiqUtilidadAguinaldo += 0
                End If

                ' When no concept has Reglamento 86, this writes 0. A negative sum, which can
                ' arise from a negative taxable aguinaldo, is clamped to 0.
                .Item("51B").Total = ImpuestoLiqUtilidadAguinaldo + ImpuestoLiqUtilidad
                If .Item("51B").Total < 0 Then
                    .Item("51B").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

#End Region


#Region "ISR"

    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Delegates the whole calculation. Exceptions are reported under this method's name.
        Try
            Call CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'ENERO 11 DE 2013
        'ESTA FORMA DE CALCULAR AL ISR NO SE APLICA JULIO, AGOSTO Y SEPTIEMBRE 2012
        'SI SE APLICA
        'PARA PANADERIAS QUINCENAL MESES COMPLETOS

        Dim TRABAJADOR As CLS_TRABAJADORc
        ' Monthly ISR with projection. Before month end, taxable income is scaled up to DiasF
        ' days, taxed by the table, and scaled back to the days paid. At month end the real
        ' monthly total is taxed and tax already accumulated is subtracted.
        Try
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS = mANUALES

                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim ImpuestoMarginal As Double
                Dim Subsidio As Double

                Dim IMPUESTO_CARGO As Double
                Dim ISR_ As Double

                'COLOCAR CONSTANTES DE EMPRESA....
                '--------------------------
                Dim DiasProyectados As Double
                Dim ISR_RESULTADO As Double


                '27-09-2013--------------------------------------------------
                '26-10-2011
                '--------------------------------------------------------------------------------
                Dim DiasF As Double = gPARAMS02.DiasProyecta
                '--------------------------------------------------------------------------------
                Dim DiasMes As Double
                Dim DiasMes_ As Double


                DiasProyectados = 0

                'SACA LOS DIAS............. 
                '----------------------------------------------------------------------------------------------- 
                DiasMes = .Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DIASC").Total
                ' Unlike the 45A count, this one adds DIASC rather than DIASO. Only current-period
                ' days, not accumulated ones, serve as the projection divisor.
                DiasMes = DiasMes - .Item("DAUS").Total

                DiasMes_ = mANUALES2.Item("DVIG").AcumuladoMensual + mANUALES2.Item("SEPD").AcumuladoMensual + mANUALES2.Item("DPEND").AcumuladoMensual + mANUALES2.Item("DVAC").AcumuladoMensual + mANUALES2.Item("DIASC").AcumuladoMensual
                DiasMes_ = DiasMes_ - mANUALES2.Item("DAUS").AcumuladoMensual

                Dim PGRAV_PSGR As Double

                ' The gate uses the current period's PGR1+PSGR only. When it is zero or negative,
                ' IMP1, SUBS and CRED are all zeroed.
                If .Item("PGR1").Total + .Item("PSGR").Total > 0 Then
                    ' Month end taxes the accumulated month plus this period. Mid-month projects
                    ' instead; for example, 7500 over 15 days with DiasF 30.4 gives 15200. When
                    ' DiasMes is 0 or negative, the base becomes 0 in both cases.
                    If PERIODO.IsMesFin Then
                        PGRAV_PSGR = IIf(DiasMes > 0, mANUALES2.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + _
                                                mANUALES2.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total, 0)
                    Else
                        PGRAV_PSGR = IIf(DiasMes > 0, ((mANUALES2.Item("PGR1").AcumuladoMensual + .Item("PGR1").Total + _
                                         mANUALES2.Item("PSGR").AcumuladoMensual + .Item("PSGR").Total) / DiasMes * DiasF), 0)
                    End If


                    ' A captured PGR1 replaces the base directly, with no projection and no
                    ' accumulation, and also overwrites PGR1's Total.
                    If .Item("PGR1").Cap1 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap1
                        PGRAV_PSGR = .Item("PGR1").Total   ' Aguinaldo......2009 12-09-2013
                    ElseIf .Item("PGR1").Cap2 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap2
                        PGRAV_PSGR = .Item("PGR1").Total   ' Aguinaldo......2009 12-09-2013
                    ElseIf .Item("PGR1").Cap3 <> 0 Then
                        .Item("PGR1").Total = .Item("PGR1").Cap3
                        PGRAV_PSGR = .Item("PGR1").Total   ' Aguinaldo......2009 12-09-2013
                    End If

                    ' Table 113 supplies the bracket for the tax and table 115 supplies the
                    ' credit. Both are chosen by the same base.
                    Dim TablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGRAV_PSGR)
                    Dim TablaSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGRAV_PSGR)
                    Dim TablaCre As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGRAV_PSGR)

                    LimiteInferior = TablaImp.LimiteInferior
                    CuotaFija = TablaImp.CuotaFija
                    Excedente = TablaImp.Excedente / 100

                    ' Bracket tax is (base minus lower limit) times the rate percentage, plus the
                    ' fixed fee. For example, base 15200, limit 10000 and a rate of 21.36 give
                    ' 1110.72 plus the fee.
                    ImpuestoMarginal = ((PGRAV_PSGR - LimiteInferior) * Excedente) + CuotaFija

                    ' Month end keeps only tax not yet accumulated this month. Mid-month scales
                    ' the projected tax back to the days paid, for example 3000/30.4*15.
                    If PERIODO.IsMesFin Then
                        ImpuestoMarginal = ImpuestoMarginal - mANUALES2.Item("IMP1").AcumuladoMensual
                    Else
                        ImpuestoMarginal = ImpuestoMarginal / DiasF * DiasMes
                    End If

                    .Item("IMP1").Total = ImpuestoMarginal
                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    End If

                    .Item("SUBS").Total = 0

                    ' The credit is table 115's fixed amount. At month end, credit already
                    ' accumulated is removed and the rest is prorated by days paid over
                    ' PERIODO.Dias. Mid-month uses the same DiasF projection as the tax.
                    IMPUESTO_CARGO = TablaCre.CuotaFija
                    If PERIODO.IsMesFin Then
                        IMPUESTO_CARGO = IMPUESTO_CARGO - mANUALES2.Item("CRED").AcumuladoMensual
                        IMPUESTO_CARGO = IMPUESTO_CARGO / PERIODO.Dias * DiasMes
                    Else
                        IMPUESTO_CARGO = IMPUESTO_CARGO / DiasF * DiasMes
                    End If

                    .Item("CRED").Total = IMPUESTO_CARGO
                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    End If
                Else
                    .Item("IMP1").Total = 0
                    .Item("SUBS").Total = 0
                    .Item("CRED").Total = 0
                End If

                ' A positive net goes to 51. A negative net is stored, still negative, in 51A. An
                ' exact zero leaves both with their previous values.
                ISR_ = .Item("IMP1").Total - .Item("CRED").Total

                If ISR_ > 0 Then
                    .Item("51").Total = ISR_
                    .Item("51A").Total = 0
                ElseIf ISR_ < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISR_
                End If

                '----------------------------------------------------------------------------
                'Se mando el Reglamento 39a la Direccion EN ENERO 2012
                If PERIODO.IsMesFin And .Item("PERC").Total > 0 Then
                    ' Month-end settlement, applied only when the period has perceptions.
                    Dim DiasDelMes As Integer = DateTime.DaysInMonth(Year(PERIODO.FechaInicial), Month(PERIODO.FechaInicial))
                    Dim DiasMesAc As Double = 0
                    'AJUSTE DE ISPT MES COMPLETO 2021
                    DiasMesAc = DiasMesAc + (.Item("DVIG").Total + .Item("SEPD").Total + .Item("DPEND").Total + .Item("DVAC").Total) - (.Item("DAUS").Total + IIf((.Item("DINCAP").Total < 0), .Item("DINCAP").Total * -1, .Item("DINCAP").Total))
                    DiasMesAc = DiasMesAc + (mANUALES2.Item("DVIG").AcumuladoMensual + mANUALES2.Item("SEPD").AcumuladoMensual + mANUALES2.Item("DPEND").AcumuladoMensual + mANUALES2.Item("DVAC").AcumuladoMensual) - (mANUALES2.Item("DAUS").AcumuladoMensual + IIf((mANUALES2.Item("DINCAP").AcumuladoMensual < 0), mANUALES2.Item("DINCAP").AcumuladoMensual * -1, mANUALES2.Item("DINCAP").AcumuladoMensual))

                    ' A negative IMP1 means more tax was withheld this month than is due. For
                    ' flagged workers the surplus goes to 800, and 51A receives the credit
                    ' prorated by DiasMesAc over calendar days, as a negative amount.
                    If TRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        .Item("800").Total = .Item("IMP1").Total * -1
                        .Item("51").Total = 0
                        .Item("51A").Total = .Item("CRED").Total / DiasDelMes * DiasMesAc * -1
                        If .Item("PERC").Total <= 0 Then
                            .Item("IMP1").Total = 0
                            .Item("CRED").Total = 0
                            .Item("800").Total = 0
                        End If

                    ElseIf Not TRABAJADOR.Aplica_Dev_ISR And .Item("IMP1").Total < 0 Then
                        ' Workers not flagged for refunds simply get every ISR concept zeroed.
                        .Item("IMP1").Total = 0
                        .Item("CRED").Total = 0
                        .Item("51").Total = 0
                        .Item("51A").Total = 0
                    End If
                End If

                ' Manual captures override everything above. 51A is checked last, so if both are
                ' captured, 51A wins and 51 becomes 0.
                If .Item("51").Capturado Then
                    .Item("51").Total = .Item("51").Cap1
                    .Item("51A").Total = 0
                End If

                If .Item("51A").Capturado Then
                    .Item("51").Total = 0
                    .Item("51A").Total = .Item("51A").Cap1
                End If

                '---------------------------------------------
            End With
        Catch ex As Exception
            ' The worker's Clave is included so the failing employee can be identified.
            MessageBox.Show("d_51_ISR_ (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        'ENERO 11 DE 2013
        'ESTA FORMA DE CALCULAR AL ISR NO SE APLICA JULIO, AGOSTO Y SEPTIEMBRE 2012
        'PARA PANADERIAS QUINCENAL MESES COMPLETOS
        'DEBE FUNCIONAR PARA MENSUALES
        Dim TRABAJADOR As CLS_TRABAJADORc
        ' Projects by pay sequences instead of days. Monthly tax is computed on a projected
        ' monthly base, and the part not yet withheld is split evenly across the remaining
        ' sequences of the month.
        Try
            TRABAJADOR = mTRABAJADOR

            With mCONCEPTOS
                Dim PERIODO As CLS_PERIODO = mPERIODO

                Dim mANUALES2 As CLS_COLLECTION_CONCEPTOS = mANUALES


                Dim LimiteInferior As Double
                Dim CuotaFija As Double
                Dim Excedente As Double
                Dim ImpuestoMarginal As Double
                Dim Subsidio As Double

                Dim IMPUESTO_CARGO As Double
                Dim ISR_ As Double

                'COLOCAR CONSTANTES DE EMPRESA....
                '--------------------------

                Dim ISR_RESULTADO As Double

                '26-10-2011
                '--------------------------------------------------------------------------------
                Dim DiasF As Integer = PERIODO.SecuenciasMes - PERIODO.SecuenciaActual + 1
                '--------------------------------------------------------------------------------


                If DiasF <= 0 Then
                    ' DiasF counts the remaining sequences, including the current one; for
                    ' example, SecuenciasMes 2 and SecuenciaActual 1 give 2. It is floored at 1,
                    ' so the divisions below never hit zero.
                    DiasF = 1
                End If

                Dim PGRAV_PSGR As Double

                ' A captured PGR1 is taken as the full monthly base. Otherwise the current amount
                ' times the remaining sequences is added to the accumulation. For example,
                ' 7000*2+0 in the first half and 7000*1+7000 in the second both give 14000.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    PGRAV_PSGR = .Item("PGR1").Total
                Else
                    PGRAV_PSGR = (.Item("PGR1").Total * DiasF) + mANUALES2.Item("PGR1").AcumuladoMensual

                End If

                ' Unlike d_51_ISPT_, the gate looks at PGR1 only, so PSGR neither enters the base
                ' nor enables the calculation.
                If .Item("PGR1").Total > 0 Then

                    Dim TablaImp As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PGRAV_PSGR)
                    Dim TablaSub As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PGRAV_PSGR)
                    Dim TablaCre As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PGRAV_PSGR)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        LimiteInferior = TablaImp.LimiteInferior
                        CuotaFija = TablaImp.CuotaFija
                        Excedente = TablaImp.Excedente / 100

                        ImpuestoMarginal = ((PGRAV_PSGR - LimiteInferior) * Excedente) + CuotaFija

                        ' Monthly tax minus IMP1 already accumulated this month gives the tax
                        ' still owed.
                        .Item("IMP1").Total = ImpuestoMarginal - mANUALES2.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        IMPUESTO_CARGO = TablaCre.CuotaFija

                        .Item("CRED").Total = IMPUESTO_CARGO - mANUALES2.Item("CRED").AcumuladoMensual
                    End If

                    ' The outstanding tax and credit, captured values included, are divided by the
                    ' remaining sequences. For example, 1200 outstanding with DiasF 2 gives 600
                    ' this period.
                    .Item("IMP1").Total = .Item("IMP1").Total / DiasF
                    .Item("CRED").Total = .Item("CRED").Total / DiasF

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0

                End If

                ' Same split as in d_51_ISPT_: positive goes to 51, negative goes to 51A, and zero
                ' leaves both unchanged.
                ISR_ = .Item("IMP1").Total - .Item("CRED").Total

                If ISR_ > 0 Then
                    .Item("51").Total = ISR_
                    .Item("51A").Total = 0
                ElseIf ISR_ < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = ISR_
                End If

                ' Uses the first nonzero capture field. If all three are zero, 51 keeps the
                ' computed value, but 51A is still zeroed.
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

                ' Evaluated last, so a captured 51A overrides a captured 51.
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
            ' Shows the worker's Clave alongside the error text.
            MessageBox.Show("d_51_ISPT_Proyecta (" & TRABAJADOR.Clave.Trim & "): " & ex.Message)

        End Try
    End Function

    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        'ENERO 11 DE 2013
        'ESTA FORMA DE CALCULAR AL ISR NO SE APLICA JULIO, AGOSTO Y SEPTIEMBRE 2012
        'SI SE APLICA
        'PARA PANADERIAS QUINCENAL MESES COMPLETOS
        Try
            ' Delegates with Operacion passed through unchanged. Exceptions are reported under
            ' this method's name.
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function


#End Region


End Class
