' Computes one worker's payroll deductions for one period. Each method writes the Total of one
' keyed concept in the shared CLS_COLLECTION_CONCEPTOS. Most methods follow the same pattern: a
' captured value (Cap1, Cap2 or Cap3) wins; otherwise a formula uses the worker, the period and
' the global gPARAMS02 parameters. Some formulas read totals that other concepts already hold
' ("DVIG" and the other day counters, "PERC", "40", "41", "56", "DDESC"), so those concepts must
' be filled before the matching method runs. Each method catches its own exceptions and shows them
' in a message box, so one failing concept does not stop the rest.
Imports LORVAVEX.ESPIRIT.INVERT

Partial Public Class CLS_GARDAZO : Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "56" as a per-period credit deduction scaled by days worked. A captured
    ''' value is copied as is. Tipo_mov_infonavit = 1 forces zero. When days worked come to zero,
    ''' Total is not written at all and keeps whatever it held before.
    ''' </summary>
    Public Function d_56_CreditoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #56 : Credito INFONAVIT 
        '-----------------

        Try
            With mTRABAJADOR
                '
                With mCONCEPTOS
                    '
                    Dim sDays_ As Double
                    Dim DiasTrabajados As Integer
                    '--
                    Dim miHuellas As Integer
                    Dim miVacaciones As Integer
                    Dim miAusentismos As Integer
                    Dim miIncapacitados As Integer
                    '--
                    Dim miPendientes As Integer
                    Dim miIncompletos As Integer
                    Dim miIncapacitacion As Integer
                    Dim miSindicato As Integer

                    Dim DiasPeriodo As Integer
                    Dim PagoMesCerrado As Integer
                    Dim SalarioReferencia_ As Double

                    ' Reads the day counters from concepts computed earlier. Because the targets
                    ' are Integer, any fractional total is rounded on assignment.
                    miHuellas = .Item("DVIG").Total
                    miVacaciones = .Item("DVAC").Total
                    miAusentismos = .Item("DAUS").Total
                    miIncompletos = .Item("DICG").Total
                    miPendientes = .Item("DPEND").Total
                    miIncapacitados = .Item("DINCAP").Total
                    miIncapacitacion = .Item("DIASM").Total
                    miSindicato = .Item("DIAST").Total

                    '----> Dias Trabajados
                    DiasTrabajados = miHuellas + miVacaciones + miPendientes + miIncompletos
                    ' Days worked are the four additive counters minus the four subtractive ones.
                    ' For example, DVIG 14 plus DVAC 1, minus DAUS 2, gives 13. The next line
                    ' clamps negative results to 0.
                    DiasTrabajados = DiasTrabajados - (miAusentismos + miIncapacitados + miIncapacitacion + miSindicato)
                    DiasTrabajados = IIf(DiasTrabajados < 0, 0, DiasTrabajados)

                    ' Counts the days in the calendar month of FechaInicial, not the days in the
                    ' period. A period starting in April gives 30.
                    DiasPeriodo = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    PagoMesCerrado = 0
                    ' Adds one day only when every condition holds: a 31-day month, TipoNomina 2,
                    ' a period that closes the month, a worker type whose first letter is "C", and
                    ' PagoConfianza set. With `And`, every operand is evaluated even after one is
                    ' False.
                    If (DiasPeriodo = 31 And mPERIODO.TipoNomina = 2 And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza) Then
                        PagoMesCerrado = 1
                    End If


                    DiasTrabajados = DiasTrabajados + PagoMesCerrado

                    '===>
                    If (.Item("56").Capturado) Then
                        ' A captured "56" takes Cap1 and exits before the movement-type check, so
                        ' a capture overrides even Tipo_mov_infonavit = 1.
                        .Item("56").Total = .Item("56").Cap1
                        Exit Function
                    End If

                    ' Checked after the capture test. Tipo_mov_infonavit = 1 zeroes the deduction
                    ' whatever TipoCredito says.
                    If mTRABAJADOR.Tipo_mov_infonavit = 1 Then
                        .Item("56").Total = 0
                        Exit Function
                    End If

                    ' With zero days, no branch runs and the previous Total is kept.
                    If (DiasTrabajados <> 0) Then

                        If (mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4) Then
                            ' For types 1 and 4, ValorCredito is a percentage of the integrated
                            ' daily wage times the days. For example, 20 × (300 × 15) / 100 = 900.
                            .Item("56").Total = (mTRABAJADOR.ValorCredito * (mTRABAJADOR.SueldoIntegrado * DiasTrabajados)) / 100
                        ElseIf (mTRABAJADOR.TipoCredito = 2) Then
                            ' For type 2, the monthly ValorCredito is prorated as value /
                            ' (monthDays / days), which equals value × days / monthDays. For
                            ' example, 1500 / (30 / 15) = 750.
                            .Item("56").Total = mTRABAJADOR.ValorCredito / (Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) / DiasTrabajados)

                        ElseIf (mTRABAJADOR.TipoCredito = 3) Then

                            ' For type 3, the formula depends on whether a positive FactorSubcidio
                            ' is configured.
                            If (gPARAMS02.FactorSubcidio > 0) Then

                                Dim mFactorDescuento As Double = gPARAMS02.FactorSubcidio

                                ' Evaluated left to right as ((factor × ValorCredito × 2) /
                                ' Dias_Bim) × days. For example, factor 1, value 10, Dias_Bim 60
                                ' and 15 days give 20 / 60 × 15 = 5.
                                .Item("56").Total = mFactorDescuento * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * DiasTrabajados
                                sDays_ = mFactorDescuento * mTRABAJADOR.ValorCredito / 30

                            Else
                                ' The reference salary is UMA_Diario when the concept's AplicaUma
                                ' is exactly "SI", and SalarioMinimoDf otherwise. IIf evaluates
                                ' both arguments.
                                SalarioReferencia_ = IIf(mCONCEPTOS.Item("56").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

                                ' Computed as reference × ValorCredito / monthDays × days. For
                                ' example, 100 × 30 / 30 × 15 = 1500.
                                .Item("56").Total = SalarioReferencia_ * mTRABAJADOR.ValorCredito / Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial)) * DiasTrabajados
                            End If

                        End If

                    End If

                End With
            End With
            '
        Catch ex As Exception
            ' The error is shown but not rethrown. Total keeps whatever value it had when the
            ' exception occurred.
            MessageBox.Show("d_56_CreditoInfonavit : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Copies the first nonzero of Cap1, Cap2 and Cap3 into "56A" without checking Capturado. When
    ''' all three are zero, Total is left unchanged.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #56A : AJUSTE INFONAVIT 
        '-----------------

        Try
            With mCONCEPTOS
                '
                If (.Item("56A").Cap1 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap1

                ElseIf (.Item("56A").Cap2 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap2

                ElseIf (.Item("56A").Cap3 <> 0) Then
                    .Item("56A").Total = .Item("56A").Cap3

                End If
                '
            End With
        Catch ex As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Charges "56B" only when "56" already has a nonzero Total, so d_56_CreditoInfonavit must run
    ''' first. A captured value takes the first nonzero Cap. Otherwise the configured policy amount
    ''' is charged, reduced by what mANUALES shows as already charged in the bimester.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #56B : SEGURO VIVIENDA 
        '-----------------

        Try
            '
            With mPERIODO

                With mCONCEPTOS

                    ' A zero "56" total drops to the final Else, which clears "56B".
                    If (.Item("56").Total <> 0) Then

                        'Las polizas de seguro se veran reflejadas al inicio del bimestre

                        If (.Item("56B").Capturado) Then

                            If (.Item("56B").Cap1 <> 0) Then
                                .Item("56B").Total = .Item("56B").Cap1
                            ElseIf (.Item("56B").Cap2 <> 0) Then
                                .Item("56B").Total = .Item("56B").Cap2
                            ElseIf (.Item("56B").Cap3 <> 0) Then
                                .Item("56B").Total = .Item("56B").Cap3
                            Else
                                ' Reached only when Cap1, Cap2 and Cap3 are all zero, so Total
                                ' becomes 0.
                                .Item("56B").Total = .Item("56B").Cap1
                            End If
                            '
                        Else
                            '-----------------------

                            If (mPERIODO.IsBimestreInicio) Then
                                ' At the start of a bimester, the full PolizaSeguroInfonavit is
                                ' charged regardless of accumulated amounts.
                                .Item("56B").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit
                            Else
                                ' Later periods charge only the unpaid remainder. With a policy of
                                ' 300: accumulated 0 charges 300, accumulated 100 charges 200, and
                                ' accumulated 300 or more charges 0.
                                If (mANUALES.Item("56B").AcumuladoBimestral = 0) Then
                                    mCONCEPTOS.Item("56B").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit
                                ElseIf (mANUALES.Item("56B").AcumuladoBimestral >= MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit) Then
                                    mCONCEPTOS.Item("56B").Total = 0
                                Else
                                    mCONCEPTOS.Item("56B").Total = MOD_GLOBAL.gPARAMS02.PolizaSeguroInfonavit - mANUALES.Item("56B").AcumuladoBimestral
                                End If
                            End If


                        End If

                    Else
                        ' No credit deduction this period means no insurance charge, even if "56B"
                        ' was captured.
                        .Item("56B").Total = 0
                    End If

                End With
                '
            End With
        Catch ex As Exception
            MessageBox.Show("d_56B_MANTENIMIENTO_VIVIENDA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes "57". A captured value takes the first nonzero Cap; when all three are zero, Total
    ''' is left as it was. Otherwise the deduction is built from every saldo record whose
    ''' ClaveConcepto is "57".
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '-----------------
        ' #57 : FONACOT
        '-----------------

        Try
            '
            With mCONCEPTOS
                '
                If (.Item("57").Capturado) Then
                    If (.Item("57").Cap1 <> 0) Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf (.Item("57").Cap2 <> 0) Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf (.Item("57").Cap3 <> 0) Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' The reset is needed because the loop below accumulates into Total with +=.
                    .Item("57").Total = 0

                    Dim rSALDO_ As CLS_SALDOS
                    Dim sFONACOT_ As Double

                    ' With no saldo collection, the concept stays at 0.
                    If (mSALDOS IsNot Nothing) Then

                        For Each rSALDO_ In mSALDOS

                            ' While the balance exceeds the scheduled Descuento, that Descuento is
                            ' charged; otherwise the remaining Saldo is charged, which closes the
                            ' balance. For example, Saldo 500 with Descuento 200 charges 200 and
                            ' leaves 300. Saldo 150 with Descuento 200 charges 150 and leaves 0.
                            If (rSALDO_.ClaveConcepto = "57") Then
                                '
                                sFONACOT_ = rSALDO_.Saldo - rSALDO_.Descuento
                                '
                                .Item("57").Total += IIf(sFONACOT_ > 0, rSALDO_.Descuento, rSALDO_.Saldo)
                                ' Saldo is assigned, not summed, so after the loop it holds the
                                ' remainder of the last matching record.
                                .Item("57").Saldo = IIf(sFONACOT_ > 0, sFONACOT_, 0)
                                '
                            End If

                        Next
                    End If

                End If
                '
            End With
            '
        Catch ex As Exception
            MessageBox.Show("d_57_FONACOT_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable, so a derived class can replace the union-fee rule. A captured value takes Cap1,
    ''' or 0 when Cap1 is zero. Uncaptured, the fixed CuotaSindicalMonto applies only to worker
    ''' types "SA" and "SB" with a positive "PERC" total; in every other case Total is not reset.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #58 : CUOTA SINDICAL
        '-----------------

        Try
            '
            With mCONCEPTOS
                '
                If (.Item("58").Capturado) Then
                    If (.Item("58").Cap1 <> 0) Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' "PERC" must already be computed; a zero or negative value skips the fee.
                    If (mCONCEPTOS.Item("PERC").Total > 0) Then

                        If (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                            .Item("58").Total = MOD_GLOBAL.gPARAMS02.CuotaSindicalMonto
                        End If

                    End If
                End If
                '
            End With
        Catch ex As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes "58A". A captured value takes Cap1, or 0 when Cap1 is zero. Uncaptured,
    ''' InscripcionSindical is charged once the worker qualifies; when the conditions fail, Total is
    ''' not written.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #58A : CUOTA SINDICAL INSCRIPCION
        '-----------------

        Try
            '
            With mCONCEPTOS
                '
                If (.Item("58A").Capturado) Then
                    If (.Item("58A").Cap1 <> 0) Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    ' The Nothing check guards only the ToUpper call. Because And binds tighter
                    ' than Or, the last group reads (FechaUltimoMov within
                    ' FechaInicial..FechaFinal) Or "DPEND" > 0. So a last movement of "A" dated
                    ' before the period still qualifies when pending days exist.
                    If (mTRABAJADOR.UltimoMovimiento IsNot Nothing AndAlso mTRABAJADOR.UltimoMovimiento.ToUpper = "A" And (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0)) Then
                        .Item("58A").Total = MOD_GLOBAL.gPARAMS02.InscripcionSindical
                    End If
                End If
                '
            End With
        Catch ex As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes "59". A captured value takes Cap1. Otherwise only workers with CategoriaFactor "C"
    ''' get a value: concepts "40" plus "41" minus two premium amounts scaled by the "DDESC" total.
    ''' For any other category, Total is left untouched.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #59 : ALIMENTOS
        '-----------------

        Try
            '
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        '
                        Dim mHuellas As Double
                        Dim mVacaciones As Double
                        Dim mFaltas As Double

                        Dim mSalarioReferencia As Double
                        Dim mAlimentos_Fijo As Double

                        ' When concept "50" is captured, days come from the worker's
                        ' DiasTrabajados and the "DVAC" total; otherwise from the "DVIG" total.
                        If (.Item("50").Capturado) Then
                            mHuellas = mTRABAJADOR.DiasTrabajados
                            mVacaciones = .Item("DVAC").Total
                        Else
                            mHuellas = .Item("DVIG").Total
                        End If

                        mFaltas = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                        ' As in concept "56", AplicaUma "SI" selects UMA_Diario, and any other
                        ' value selects SalarioMinimoDf.
                        mSalarioReferencia = IIf(.Item("59").AplicaUma = "SI", MOD_GLOBAL.gPARAMS02.UMA_Diario, MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)


                        mAlimentos_Fijo = mSalarioReferencia * 0.2 / 8.33

                        If (.Item("59").Capturado = True) Then
                            .Item("59").Total = .Item("59").Cap1
                        Else
                            Dim mSueldoDescontado As Double
                            ' "DDESC" multiplies both premium amounts, so a zero "DDESC" leaves
                            ' "40" plus "41" unreduced.
                            mSueldoDescontado = .Item("DDESC").Total

                            If (mTRABAJADOR.CategoriaFactor = "C") Then
                                Dim PrimaPunt As Double
                                Dim PrimaAsis As Double
                                '

                                PrimaPunt = (gPARAMS02.UMA_Diario * gPARAMS02.PremioPuntualidadCp) * mSueldoDescontado
                                ' Each premium is UMA_Diario × its configured factor × the "DDESC"
                                ' total.
                                PrimaAsis = (gPARAMS02.UMA_Diario * gPARAMS02.PremioAsistenciaCp) * mSueldoDescontado


                                ' For example, "40" = 200 and "41" = 200, UMA 100, factors 0.1
                                ' each and DDESC 2 give 20 + 20, so the Total is 400 − 40 = 360.
                                ' Concepts "40" and "41" must be computed before this method.
                                .Item("59").Total = .Item("40").Total + .Item("41").Total - (PrimaPunt + PrimaAsis)

                            End If

                        End If

                    End With
                End With
            End With
            '
        Catch ex As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable. Computes "60" as 40% of SeguroVidaSindicato for "SA" and "SB" workers in
    ''' month-start periods with a positive "PERC" total. A captured value takes Cap1, and any other
    ''' case is reset to 0.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #60 : SEG VIDA CROC
        '-----------------

        Try
            '
            With mPERIODO
                With mCONCEPTOS
                    '
                    If (.Item("60").Capturado) Then
                        .Item("60").Total = .Item("60").Cap1
                    Else
                        .Item("60").Total = 0

                        If (mCONCEPTOS.Item("PERC").Total > 0 And mPERIODO.IsMesInicio) Then
                            If (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                                ' Together with the 0.6 share in "60A", the two concepts add up to
                                ' the full SeguroVidaSindicato amount.
                                .Item("60").Total = MOD_GLOBAL.gPARAMS02.SeguroVidaSindicato * 0.4
                            End If
                        End If
                    End If
                    '
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Overridable. Charges the remaining 60% share as "60A". Unlike "60", it does not check
    ''' "PERC", so a month-start period charges it even without perceptions.
    ''' </summary>
    Public Overridable Function d_60A_SEG_VIDA_CROC_EMP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #60A : SEG VIDA CROC EMP
        '-----------------

        Try
            '
            With mPERIODO
                With mCONCEPTOS
                    '
                    If (.Item("60A").Capturado) Then
                        .Item("60A").Total = .Item("60A").Cap1
                    Else
                        .Item("60A").Total = 0

                        If (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") And mPERIODO.IsMesInicio Then
                            ' For example, SeguroVidaSindicato 500 gives 300 here and 200 in "60".
                            .Item("60A").Total = MOD_GLOBAL.gPARAMS02.SeguroVidaSindicato * 0.6
                        End If

                    End If
                    '
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CROC_EMP_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Only a captured "64" is handled: Cap1, or 0 when Cap1 is zero. An uncaptured concept keeps
    ''' its previous Total. The saldo and annual collections passed in are not read.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #64 : CAJA DE AHORRO
        '-----------------

        Try
            If (mCONCEPTOS.Item("64").Capturado) Then
                If (mCONCEPTOS.Item("64").Cap1 <> 0) Then
                    mCONCEPTOS.Item("64").Total = mCONCEPTOS.Item("64").Cap1
                Else
                    mCONCEPTOS.Item("64").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-only rule as "64", applied to "64A"; the saldo collection is not read.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        '-----------------
        ' #64A : CAJA DE AHORRO DICIEMBRE
        '-----------------

        Try
            '
            With mCONCEPTOS
                '
                If (.Item("64A").Capturado) Then
                    If (.Item("64A").Cap1 <> 0) Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
                '
            End With
        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured "65" takes the first nonzero of Cap1, Cap2 and Cap3, or 0. An uncaptured concept
    ''' keeps its Total.
    ''' </summary>
    Public Function d_65_DescuentoGafete(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #65 : Descuento Gafete
        '-----------------

        Try

            With mCONCEPTOS.Item("65")

                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                ' Exento and Gravado are cleared on every call, captured or not, so this deduction
                ' never carries exempt or taxable parts.
                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_DescuentoGafete : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture rule and Exento/Gravado clearing as "65", applied to "65A".
    ''' </summary>
    Public Function d_65A_TarjetaSalud(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #65A : Tarjeta Salud
        '-----------------

        Try

            With mCONCEPTOS.Item("65A")

                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_TarjetaSalud : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture rule and Exento/Gravado clearing as "65", applied to "65B".
    ''' </summary>
    Public Function d_65B_AnticipoNomina(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #65B : Anticipo Nomina
        '-----------------

        Try

            With mCONCEPTOS.Item("65B")

                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_AnticipoNomina : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture rule and Exento/Gravado clearing as "65", applied to "66".
    ''' </summary>
    Public Function d_66_Responsabilidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #66 : Imss Responsabilidad
        '-----------------

        Try

            With mCONCEPTOS.Item("66")

                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_66_Responsabilidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture rule and Exento/Gravado clearing as "65", applied to "66A".
    ''' </summary>
    Public Function d_66A_Uniformes(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------
        ' #66A : Uniformes
        '-----------------

        Try

            With mCONCEPTOS.Item("66A")

                If (.Capturado = True) Then
                    If (.Cap1 <> 0) Then
                        .Total = .Cap1
                    ElseIf (.Cap2 <> 0) Then
                        .Total = .Cap2
                    ElseIf (.Cap3 <> 0) Then
                        .Total = .Cap3
                    Else
                        .Total = 0
                    End If

                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_Uniformes : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Unlike "65" to "66A", Capturado is not checked: the first nonzero Cap becomes "65D". When
    ''' all three are zero, Total is left unchanged, and Exento and Gravado are not touched.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------------
        ' LIBROS INGLES
        '-----------------------

        Try

            With mCONCEPTOS

                '-----------------
                If (.Item("65D").Cap1 <> 0) Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf (.Item("65D").Cap2 <> 0) Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf (.Item("65D").Cap3 <> 0) Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If
                '-----------------

            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero-Cap rule as "65D", applied to "65E".
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------------
        ' OTRAS DEDUCCIONES
        '-----------------------

        Try

            With mCONCEPTOS

                '-----------------
                If (.Item("65E").Cap1 <> 0) Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf (.Item("65E").Cap2 <> 0) Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf (.Item("65E").Cap3 <> 0) Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If
                '-----------------

            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero-Cap rule as "65D", applied to "65F", which is a different key from the
    ''' "65A" concept.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------------
        ' TARJETA SALUD 
        '-----------------------

        Try

            With mCONCEPTOS

                '-----------------
                If (.Item("65F").Cap1 <> 0) Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf (.Item("65F").Cap2 <> 0) Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf (.Item("65F").Cap3 <> 0) Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If
                '-----------------

            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero-Cap rule as "65D", applied to "65G", which is separate from "66A".
    ''' </summary>
    Public Function d_65G_UNIFORMES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------------
        ' UNIFORMES
        '-----------------------

        Try

            With mCONCEPTOS

                '-----------------
                If (.Item("65G").Cap1 <> 0) Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf (.Item("65G").Cap2 <> 0) Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf (.Item("65G").Cap3 <> 0) Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If
                '-----------------

            End With

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same first-nonzero-Cap rule as "65D", applied to "65H"; all-zero captures leave the previous
    ''' Total.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        '-----------------------
        ' POBLADO APOYO
        '-----------------------

        Try

            With mCONCEPTOS

                '-----------------
                If (.Item("65H").Cap1 <> 0) Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf (.Item("65H").Cap2 <> 0) Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf (.Item("65H").Cap3 <> 0) Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If
                '-----------------

            End With

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try

    End Function

End Class
