' Payroll deduction formulas for one company's configuration: each method takes a worker, a pay
' period and the period's concept collection, and reads and writes concept totals by string key. A
' captured value (Capturado, Cap1–Cap3) usually overrides the computed result. The methods share
' state only through that collection, so order matters. The 890Z/590Z amounts written by d_51D,
' the 45 value that d_53 can set for d_53A, and the 51, 51A and 52 totals used by d_55 must be in
' place before the method that reads them runs. Any exception is shown in a message box and
' swallowed, and totals already written stay as they are.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.CORE
Imports System.Windows.Forms

Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes 51B as the extra tax caused by the taxable parts of concepts 30 and 21. Each part
    ''' is prorated to 30 days (base / 365 * 30) and added to the monthly salary. The tax rise over
    ''' the base tax, divided by the prorated amount, gives a marginal rate, and that rate is
    ''' applied to the full taxable base. Example: BASE_30 = 3650 gives BASE_ANUAL = 300; a tax rise
    ''' of 60 gives a factor of 0.2 and AJUSTE_1 = 730.
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Separate tax objects keep the base-salary result in cISPT available while the two raised
        ' salaries are taxed in cISPT0 and cISPT1.
        Dim cISPT As New CLS_IMPUESTOS
        Dim cISPT0 As New CLS_IMPUESTOS
        Dim cISPT1 As New CLS_IMPUESTOS
        Try
            With mCONCEPTOS
                Dim VARIACION_PERIODO As Double
                Dim VARIACION_FACTOR As Double
                Dim AJUSTE_1 As Double

                Dim AJUSTE_MES As Double

                ' A fixed 30-day month is used here, whereas d_51xx_REGLAMENTO_79_ uses the real
                ' number of days in the month.
                Dim dIAS = 30
                Dim SBC_CI = mTRABAJADOR.SueldoDiario * dIAS

                cISPT.CalculoReglamento113SinSubsEmp_(SBC_CI)

                If .Item("30").Reglamento = 86 Then

                    ' A captured 51B takes Cap1 as the whole concept-30 adjustment and skips both
                    ' the calculation and the 890Z/590Z check below.
                    If .Item("51B").Capturado Then 'SI VIENE CAPTURADO--> ES LA DIFERENCIA DE PRIMA
                        AJUSTE_1 = .Item("51B").Cap1
                    Else

                        Dim BASE_30 = (.Item("30").Total - .Item("EX30").Total)
                        Dim BASE_ANUAL As Double = BASE_30 / 365 * dIAS '---> DIFERENCIA ACUM 
                        Dim SBC_PC = SBC_CI + BASE_ANUAL '--> SALARIO BASE DE COTIZACION PERIODO + BASE ANUAL
                        cISPT0.CalculoReglamento113SinSubsEmp_(SBC_PC)
                        VARIACION_PERIODO = cISPT0.ISPT - cISPT.ISPT

                        ' Guards the division when the taxable part of 30 is zero, for example
                        ' when 30 equals its exempt part EX30.
                        If BASE_ANUAL <> 0 Then
                            VARIACION_FACTOR = (VARIACION_PERIODO / BASE_ANUAL)
                            AJUSTE_1 = BASE_30 * VARIACION_FACTOR
                        Else
                            AJUSTE_1 = 0
                        End If

                        ' When an annual adjustment was captured into 890Z or 590Z with a nonzero
                        ' Cap1, the concept-30 adjustment is dropped. The concept-21 part below
                        ' still applies.
                        If ((.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0)) Then
                            AJUSTE_1 = 0
                        End If
                    End If
                Else
                    AJUSTE_1 = 0
                End If

                ' Same marginal-rate calculation for concept 21. It runs whether or not 51B was
                ' captured, and it reuses VARIACION_PERIODO and VARIACION_FACTOR.
                If .Item("21").Reglamento = 86 Then
                    Dim BASE_21 = (.Item("21").Total - .Item("EX21").Total)
                    Dim BASE_ANUAL2 As Double = BASE_21 / 365 * dIAS '---> DIFERENCIA ACUM 
                    Dim SBC_PC As Double = SBC_CI + BASE_ANUAL2 '--> SALARIO BASE DE COTIZACION PERIODO + BASE ANUAL
                    cISPT1.CalculoReglamento113SinSubsEmp_(SBC_PC)
                    VARIACION_PERIODO = cISPT1.ISPT - cISPT.ISPT
                    If BASE_ANUAL2 <> 0 Then
                        VARIACION_FACTOR = (VARIACION_PERIODO / BASE_ANUAL2)
                        AJUSTE_MES = BASE_21 * VARIACION_FACTOR
                    Else
                        AJUSTE_MES = 0
                    End If

                Else
                    AJUSTE_MES = 0
                End If

                ' Overwrites any earlier 51B total, including one set by d_51B_AJUSTE_ISPT_ if
                ' that ran first.
                .Item("51B").Total = AJUSTE_1 + AJUSTE_MES

                ' Only in a period that is special but not special-2 are the regular tax concepts
                ' 51A, 51, IMP1 and CRED zeroed, leaving 51B as the tax for the period.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If


            End With
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_CV.d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the worker's effective tax rate on a full month's salary to PGR3 and stores the
    ''' result in 51C. Example: a 31-day month with SueldoDiario 100 gives SUELDO 3100. Tax of 310
    ''' gives PORCENTAJE 0.1, so a PGR3 of 1000 yields 51C = 100.
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(mTRABAJADOR As CLS_TRABAJADOR, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SUELDO As Double
            Dim DIAS_ As Integer
            Dim PORCENTAJE As Double = 0
            Dim IMPUESTO As Double
            Dim ISPT As New CLS_IMPUESTOS
            With mCONCEPTOS
                ' Uses the real length (28 to 31 days) of the month in which the period starts.
                DIAS_ = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                SUELDO = mTRABAJADOR.SueldoDiario * DIAS_
                ISPT.CalculoReglamento113_(SUELDO)
                ' A zero salary leaves PORCENTAJE at 0, so 51C becomes 0 instead of raising a
                ' division error.
                If SUELDO <> 0 Then
                    PORCENTAJE = ISPT.ISPT / SUELDO
                End If
                '-----------------------------
                IMPUESTO = .Item("PGR3").Total * PORCENTAJE
                ' Assigns 51C without checking Capturado. d_51C_AJUSTE_CREDITO_ also writes 51C,
                ' so which one runs last decides the total.
                .Item("51C").Total = IMPUESTO
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_WELDETEC_CV.d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Moves a captured annual tax adjustment out of 51D. A negative Cap1 becomes a positive 890Z
    ''' total, and a positive one goes to 590Z; for example, Cap1 = -250 sets 890Z to 250. If 51D is
    ''' not captured, nothing changes.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim concepto As CLS_CONCEPTO
            concepto = mCONCEPTOS.Item("51D")
            If concepto.Capturado Then
                If concepto.Cap1 <> 0 Then
                    If concepto.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = concepto.Cap1 * -1
                    ElseIf concepto.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = concepto.Cap1
                    End If
                End If
                ' 51D is cleared even when Cap1 was 0. Resetting Capturado stops a second run in
                ' the same calculation from moving the amount again.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0
                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0
                mCONCEPTOS.Item("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function

#Region "Creditos al Salario"


    ''' <summary>
    ''' The first nonzero of Cap1, Cap2, Cap3 replaces the 51B total, without checking Capturado.
    ''' When all three are zero, the total computed elsewhere is left untouched.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1, or 0. Otherwise, each balance record keyed 51C adds its
    ''' installment when the balance exceeds it, or the remaining balance when it does not. Example:
    ''' Saldo 500 with Descuento 200 adds 200 and leaves 300; Saldo 150 adds 150 and leaves 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                'Actualizacion de Prestamos Infonavit
                If Not mSALDOS Is Nothing Then
                    Dim cSALDO As CLS_SALDOS

                    For Each cSALDO In mSALDOS
                        If cSALDO.ClaveConcepto = "51C" Then
                            Dim DIFERENCIA As Double
                            DIFERENCIA = cSALDO.Saldo - cSALDO.Descuento
                            ' Adds to whatever 51C already holds. Several matching records
                            ' accumulate in Total, but Saldo keeps only the last record's
                            ' remainder.
                            mCONCEPTOS.Item("51C").Total += IIf(DIFERENCIA > 0, cSALDO.Descuento, cSALDO.Saldo)
                            mCONCEPTOS.Item("51C").Saldo = IIf(DIFERENCIA > 0, DIFERENCIA, 0)
                        End If

                    Next
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function

#End Region
#Region "Cargas al Salario"

    ''' <summary>
    ''' Computes the worker's social-security contribution in 52 from the newest rate row in
    ''' dbPORCIMSS, as five parts over the period's days. The first nonzero captured value wins
    ''' instead. No calculation happens unless concept 01 is positive, and a daily integrated salary
    ''' below 1.0452 times the minimum wage zeroes 52 and 52A.
    ''' </summary>
    Public Function d_52_IMSS_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim SBC As Double
            Dim porcA As Double 'Porcentaje de Aportacion
            Dim base_p As Double
            Dim porcIVCP As Double
            Dim porcE9 As Double
            Dim porcEE As Double
            Dim ParsMIN As Double
            Dim baseT As Integer
            Dim basept As Integer

            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' The daily reference amount is the UMA when 52 has AplicaUma = "SI", and the
                ' minimum wage otherwise. All thresholds and caps below are multiples of it.
                ParsMIN = IIf(.Item("52").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                Dim ParsMinAportacion As Double = IIf(.Item("52").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                If .Item("52").Cap1 <> 0 Then
                    .Item("52").Total = .Item("52").Cap1
                ElseIf .Item("52").Cap2 <> 0 Then
                    .Item("52").Total = .Item("52").Cap2
                ElseIf .Item("52").Cap3 <> 0 Then
                    .Item("52").Total = .Item("52").Cap3
                Else
                    If .Item("01").Total > 0 Then
                        ' This threshold always uses the minimum wage, even when AplicaUma selects
                        ' the UMA for the rest of the calculation.
                        If cTRABAJADOR.SueldoIntegrado < LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 1.0452 Then
                            .Item("52").Total = 0
                            .Item("52A").Total = 0
                        Else
                            Dim base As Double = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                            Dim VARIIABLES As Double = (.Item("10").Total +
                                                         .Item("19").Total +
                                                         .Item("18").Total +
                                                         .Item("17").Total +
                                                         .Item("45").Total) / cTRABAJADOR.DiasTrabajados

                            SBC = cTRABAJADOR.SueldoIntegrado

                            ' Takes the newest rate row dated on or before the period's end. If no row
                            ' matches, every rate stays zero and 52 comes out as zero.
                            Dim PORCENTAJES() As DataRow = dbPORCIMSS.Select("FECHA<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                            If PORCENTAJES.Length > 0 Then
                                Dim PORCENTAJE As DataRow = PORCENTAJES(0)

                                ' Maps the rate columns cpt, pdt, crpt, ivt and cvt to
                                ' percentages, and cvst and ivst to cap multiples. A null column
                                ' counts as 0.
                                porcA = IIf(Not IsDBNull(PORCENTAJE.Item("cpt")), PORCENTAJE.Item("cpt"), 0)
                                porcE9 = IIf(Not IsDBNull(PORCENTAJE.Item("pdt")), PORCENTAJE.Item("pdt"), 0)
                                porcIVCP = IIf(Not IsDBNull(PORCENTAJE.Item("crpt")), PORCENTAJE.Item("crpt"), 0)
                                porcEE = IIf(Not IsDBNull(PORCENTAJE.Item("ivt")), PORCENTAJE.Item("ivt"), 0)
                                base_p = IIf(Not IsDBNull(PORCENTAJE.Item("cvt")), PORCENTAJE.Item("cvt"), 0)
                                ' baseT and basept are Integers, so their column values are
                                ' converted to whole numbers before they are used as caps.
                                baseT = IIf(Not IsDBNull(PORCENTAJE.Item("cvst")), PORCENTAJE.Item("cvst"), 0)
                                basept = IIf(Not IsDBNull(PORCENTAJE.Item("ivst")), PORCENTAJE.Item("ivst"), 0)
                            End If

                            ' Contribution days are the sum of DVIG, DPEND, DVAC and DPXP.
                            ' DIAS_INCAP is 0, so DINCAP does not change the result.
                            Dim DIAS_PERIODO As Integer = (.Item("DVIG").Total + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                            Dim DIAS_INCAP As Integer = 0
                            Dim DIAS_INCAPACIDAD As Integer = .Item("DINCAP").Total

                            ' Charged only on the part of the SBC above three times the reference
                            ' amount. Example: SBC 500, ParsMIN 100, porcA 0.4 and 15 days give
                            ' (500 - 300) * 0.004 * 15 = 12. An SBC below 300 would go negative
                            ' and is clamped to 0.
                            Dim APORTACION_P1 As Double = (SBC - ParsMIN * 3) * (porcA / 100) * (DIAS_PERIODO - DIAS_INCAP)
                            If APORTACION_P1 < 0 Then
                                APORTACION_P1 = 0
                            End If
                            Dim APORTACION_P2 As Double = SBC * (porcE9 / 100) * (DIAS_PERIODO - DIAS_INCAP)
                            Dim APORTACION_P4 As Double = SBC * (porcIVCP / 100) * (DIAS_PERIODO - DIAS_INCAP)
                            Dim APORTACION_P3 As Double
                            Dim APORTACION_P5 As Double
                            ' The salary is capped at basept reference amounts per day. Example:
                            ' basept 25 and ParsMIN 100 cap the daily base at 2500. The same cap
                            ' logic applies with baseT for P5.
                            If cTRABAJADOR.SueldoIntegrado >= basept * ParsMIN Then
                                APORTACION_P3 = ParsMIN * basept * (porcEE / 100) * (DIAS_PERIODO)
                            Else
                                APORTACION_P3 = cTRABAJADOR.SueldoIntegrado * (porcEE / 100) * (DIAS_PERIODO)
                            End If

                            If cTRABAJADOR.SueldoIntegrado >= baseT * ParsMIN Then
                                APORTACION_P5 = ParsMIN * baseT * (base_p / 100) * (DIAS_PERIODO)
                            Else
                                APORTACION_P5 = cTRABAJADOR.SueldoIntegrado * (base_p / 100) * (DIAS_PERIODO)
                            End If

                            If APORTACION_P1 < 0 Then
                                APORTACION_P1 = 0
                            End If

                            ' 52A is set to 0 whenever the contribution is computed here.
                            .Item("52").Total = APORTACION_P1 + APORTACION_P2 + APORTACION_P4 + APORTACION_P3 + APORTACION_P5
                            .Item("52A").Total = 0
                        End If
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " + ex.Message)
        End Try
    End Function
    Public Function d_52B_IMSS_PANT(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' If 52B is captured, the first nonzero Cap value is used, or 0 when all are zero.
                ' If it is not captured, the existing total is kept.
                If .Item("52B").Capturado Then
                    If .Item("52B").Cap1 <> 0 Then
                        .Item("52B").Total = .Item("52B").Cap1
                    ElseIf .Item("52B").Cap2 <> 0 Then
                        .Item("52B").Total = .Item("52B").Cap2
                    ElseIf .Item("52B").Cap3 <> 0 Then
                        .Item("52B").Total = .Item("52B").Cap3
                    Else
                        .Item("52B").Total = 0
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_52B_IMSS_PANT : " + ex.Message)
        End Try
    End Function
#End Region

#Region "Prestaciones"

    ''' <summary>
    ''' Splits the food-voucher amount held in 45. Without a capture, 53 gets 45 minus 1, and
    ''' d_53A_VALES_DESPENSA_ gives 53A the remaining 1; for example, 45 = 500 gives 53 = 499 and
    ''' 53A = 1.
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DIAS_VIGENTES = .Item("DVIG").Total
                Dim DIAS_DESCANSO_TRAB = .Item("DVAC").Total
                Dim DIAS_PENDIENTE_TRAB = .Item("DPEND").Total

                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        ' A nonzero capture also overwrites 45, so 53 and 45 match. d_53A then
                        ' sees that new 45 when it runs afterwards.
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    ' When 45 is zero or negative, the 53 total is left as it was.
                    If .Item("45").Total > 0 Then
                        .Item("53").Total = .Item("45").Total - 1
                    End If


                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function


    Public Function d_53A_VALES_DESPENSA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim DIAS_VIGENTES = .Item("DVIG").Total
                Dim DIAS_DESCANSO_TRAB = .Item("DVAC").Total
                Dim DIAS_PENDIENTE_TRAB = .Item("DPEND").Total
                ' A captured 53A takes Cap1 even when it is 0, unlike 53, which ignores a zero
                ' capture.
                If .Item("53A").Capturado Then
                    .Item("53A").Total = .Item("53A").Cap1

                Else
                    If .Item("45").Total > 0 Then
                        .Item("53A").Total = 1
                    End If
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_53A_VALES_DESPENSA_ : " + ex.Message)
        End Try
    End Function


    Public Function d_54_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' 54 and 54A always end up equal. Both take a nonzero captured Cap1, or otherwise
                ' both copy the total of 42; a captured zero leaves both unchanged.
                If .Item("54").Capturado Then
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function

    Public Overridable Function d_54B_DEVOLUCION_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Only a captured 54B is changed, to Cap1 or 0. Without a capture, its total stays as
            ' it was.
            If mCONCEPTOS.Item("54B").Capturado Then
                If mCONCEPTOS.Item("54B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54B").Total = mCONCEPTOS.Item("54B").Cap1
                Else
                    mCONCEPTOS.Item("54B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " + ex.Message)
        End Try
    End Function


    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' Same rule as 54B: a captured 54C becomes Cap1 or 0, and an uncaptured one is not
            ' touched.
            If mCONCEPTOS.Item("54C").Capturado Then
                If mCONCEPTOS.Item("54C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54C").Total = mCONCEPTOS.Item("54C").Cap1
                Else
                    mCONCEPTOS.Item("54C").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " + ex.Message)
        End Try
    End Function

    Public Function d_55_PENSION_ALIMENTICIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim cTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim cPERIODO As CLS_PERIODO = mPERIODO
                ' A captured 55 takes Cap1, including 0.
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    Call cTRABAJADOR.LoadKardexBasico()
                    ' The pension is calculated from the totals of PERC, 51, 51A, 52 and NOGR,
                    ' with six zero arguments. Those concepts must already hold this period's
                    ' values when this method runs.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(cTRABAJADOR.ClaveCompania, cTRABAJADOR.Clave, cPERIODO.TipoNomina, cPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, 0, 0, 0, 0, 0, 0, .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " + ex.Message)
        End Try
    End Function


#End Region

End Class
