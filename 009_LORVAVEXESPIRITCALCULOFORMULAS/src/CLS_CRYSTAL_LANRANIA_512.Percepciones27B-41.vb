' Computes a run of perception concepts for one worker's payroll period by writing into the shared
' concepts collection, which is keyed by concept code. Each method sets a concept's Total either
' from captured values (Cap1 to Cap3) or from a formula using the worker, the period and global
' parameters, then splits Total into Exento and Gravado. Most methods also add to the running
' totals PGR1 or PGR2 in the same collection, so those must already hold their starting value and
' each method should run once per calculation. The year-end bonus and profit-sharing methods
' record the exempt part in EX30 or EX31, and the bonus reads the yearly EX30 accumulation from
' mANUALES. The functions return no value, so the results are only the fields written; errors are
' shown in a message box and swallowed, leaving any fields already written.
Option Strict Off
Option Explicit On

Partial Public Class CLS_CRYSTAL_LANRANIA_512
    Implements I_FORMULARIO

    ''' <summary>
    ''' Without a capture, Total is not reset, so whatever it already held is added to PGR1 and
    ''' reported as fully taxable; the next five methods zero Total first.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & exc.Message)
        End Try

    End Function

    ''' <summary>
    ''' Zeroing Total first means an uncaptured concept adds nothing to PGR1; a captured one
    ''' contributes Cap1 and is wholly taxable.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then

                    .Item("27D").Total = .Item("27D").Cap1

                End If
                ' PGR1 is a running sum shared across methods: each call adds to it, so a second
                ' call in the same calculation counts the concept twice.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then

                    .Item("27E").Total = .Item("27E").Cap1

                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado Then

                    .Item("28").Total = .Item("28").Cap1

                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 29, which p_29_OTRAS_PERCEPCIONES_ also writes; if both run in one
    ''' calculation, 29's Total is added to PGR1 twice.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then

                    .Item("29").Total = .Item("29").Cap1

                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_29_BONO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then

                    .Item("29B").Total = .Item("29B").Cap1

                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3; for example, Cap1 0,
    ''' Cap2 250 and Cap3 90 give 250. If all three are zero, Total keeps its previous value rather
    ''' than being zeroed.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus with an annual exemption cap. When the concept is captured, a nonzero Cap1 is
    ''' a number of days multiplied by SueldoDiario, and otherwise Cap2 is taken as an amount.
    ''' Overridable, so a subclass may replace this formula.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mSalarioEx As Double
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else

                ' When the concept is not captured, Cap1 is still read as days, so a Cap1 of 0
                ' gives a bonus of 0.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The cap is 30 daily UMA or 30 daily minimum wages, chosen by the concept's
            ' Exento_UMA flag; what EX30 has already exempted this year is subtracted next.
            mSalarioEx = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' Comparing text forms means an accumulation that prints the same as the cap leaves
            ' zero exemption, instead of a tiny remainder from floating-point differences.
            If CStr(mSalarioEx) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                mSalarioEx = 0
            Else
                mSalarioEx = mSalarioEx - mANUALES.Item("EX30").AcumuladoAnual
            End If
            mSalarioEx = IIf(mSalarioEx <= 0, 0, mSalarioEx) '10/05/2019
            ' Example: UMA_Diario 100 gives a cap of 3000, and with 1000 already accumulated, 2000
            ' remains. A Total of 5000 gives EX30 and Exento 2000, Gravado 3000, and adds 3000 to
            ' PGR2. A Total of 1500 is fully exempt and adds 0 to PGR2.
            If mCONCEPTOS.Item("30").Total > mSalarioEx Then
                mCONCEPTOS.Item("EX30").Total = mSalarioEx
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mSalarioEx
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total = mCONCEPTOS.Item("PGR2").Total + (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch exc As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Year-end bonus variant that accrues per period from a seniority table. Unlike
    ''' p_30_AGUINALDO_, a captured Cap1 is an amount rather than days, and the exemption is
    ''' recorded only in Exento and EX30.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mSalarioEx As Double
            Dim mDiasAguinaldo As Double
            Dim mAntiguedad As Integer
            Dim mAntiguedadROW() As DataRow
            Dim mCONCEPTOS_C As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mTRABAJADOR_C As CLS_TRABAJADORc = mTRABAJADOR
            Dim mPERIODO_C As CLS_PERIODO = mPERIODO

            Dim mPAGACON As Integer
            Dim mPAGA30 As Integer
            ' This cap is 30 days of UMA or minimum wage, less what EX30 has already exempted
            ' this year, floored at zero. PGR2 is not updated.
            mSalarioEx = IIf(mCONCEPTOS_C.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 - mANUALES.Item("EX30").AcumuladoAnual
            If mSalarioEx < 0 Then mSalarioEx = 0
            ' Days in the month in which the period starts; only a 31-day month can trigger the
            ' extra day below.
            mPAGA30 = DateTime.DaysInMonth(Year(mPERIODO_C.FechaInicial), Month(mPERIODO_C.FechaInicial))
            If mCONCEPTOS_C.Item("30").Capturado Then


                mCONCEPTOS_C.Item("30").Total = mCONCEPTOS_C.Item("30").Cap1
                ' A strictly greater cap leaves the whole Total exempt. When the cap equals Total,
                ' the else branch gives the same result: Exento equals Total and Gravado is 0.
                If mSalarioEx > mCONCEPTOS_C.Item("30").Total Then
                    mCONCEPTOS_C.Item("30").Exento = mCONCEPTOS_C.Item("30").Total
                    mCONCEPTOS_C.Item("30").Gravado = 0
                Else
                    mCONCEPTOS_C.Item("30").Exento = mSalarioEx
                    mCONCEPTOS_C.Item("30").Gravado = mCONCEPTOS_C.Item("30").Total - mSalarioEx

                End If
                ' EX30 mirrors this period's exempt amount; the EX30 AcumuladoAnual in mANUALES is
                ' what the cap at the top subtracts.
                mCONCEPTOS_C.Item("EX30").Total = mCONCEPTOS_C.Item("30").Exento


            Else
                mPAGACON = 0
                ' Adds one extra day only when every condition holds: the month has 31 days, the
                ' period category starts with Q, the period ends the month, the trimmed worker
                ' type starts with C, and PagoConfianza is on.
                If mPAGA30 = 31 And Mid(mPERIODO_C.Categoria, 1, 1) = "Q" And mPERIODO_C.IsMesFin And Mid(mTRABAJADOR_C.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                    mPAGACON = 1
                End If

                ' Completed years of service plus one: a hire in December with a period ending the
                ' next January gives seniority 1.
                mAntiguedad = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                ' Finds the integration row for the worker type and seniority; single quotes in
                ' the type are doubled so the filter expression stays valid.
                mAntiguedadROW = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mAntiguedad & "'")


                ' With no matching row, mDiasAguinaldo stays 0, so Total, Exento and EX30 all
                ' become 0 for this period.
                If mAntiguedadROW.Length > 0 Then
                    ' Turns the yearly bonus days into a daily accrual factor; for example, 15
                    ' days gives 15/365, about 0.0411.
                    mDiasAguinaldo = CInt(mAntiguedadROW(0).Item("dias_aguinaldo")) / 365
                End If
                ' Cap1 is overwritten with the computed factor, so after this call it no longer
                ' holds a captured value.
                mCONCEPTOS_C.Item("30").Cap1 = mDiasAguinaldo
                ' Accrual is the factor times the sum of the DNOM total, the DPEND total and the
                ' extra day, times the daily salary; for example, 0.0411 × (15 + 0 + 1) × 500 is
                ' about 328.77.
                mCONCEPTOS_C.Item("30").Total = mDiasAguinaldo * (mCONCEPTOS_C.Item("DNOM").Total + mCONCEPTOS_C.Item("DPEND").Total + mPAGACON) * mTRABAJADOR_C.SueldoDiario
                If mSalarioEx > mCONCEPTOS_C.Item("30").Total Then
                    mCONCEPTOS_C.Item("30").Exento = mCONCEPTOS_C.Item("30").Total
                    mCONCEPTOS_C.Item("30").Gravado = 0
                Else
                    mCONCEPTOS_C.Item("30").Exento = mSalarioEx
                    mCONCEPTOS_C.Item("30").Gravado = mCONCEPTOS_C.Item("30").Total - mSalarioEx
                End If
                mCONCEPTOS_C.Item("EX30").Total = mCONCEPTOS_C.Item("30").Exento

            End If




        Catch exc As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Profit-sharing payment. A captured concept takes the first nonzero of Cap1 to Cap3, or 0; an
    ''' uncaptured one keeps its existing Total, which is still split below.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim mSalarioEx As Double
            With mCONCEPTOS
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 <> 0 Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                ' The cap is 15 daily UMA or 15 daily minimum wages, and unlike the bonus nothing
                ' exempted earlier in the year is subtracted.
                mSalarioEx = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Example: UMA_Diario 100 gives a cap of 1500. A Total of 4000 sets EX31 and
                ' Exento to 1500, Gravado to 2500, and adds 2500 to PGR2; a Total of 1200 is fully
                ' exempt and adds 0.
                If .Item("31").Total > mSalarioEx Then
                    .Item("EX31").Total = mSalarioEx
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mSalarioEx
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If


            End With
        Catch exc As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same shape as p_27B_AYUDA_GASOLINA_: Total is not zeroed when the concept is uncaptured, and
    ''' the whole amount is added to PGR1 as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then

                    .Item("31A").Total = .Item("31A").Cap1

                End If
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento

            End With
        Catch exc As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Retirement gratuity, taken from Cap1, then Cap2, then 0; the full Total goes into PGR2
    ''' rather than PGR1, and nothing is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If
                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality premium for concept 40. It updates no PGR total, and the cap below applies only
    ''' to computed amounts, not captured ones.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mVarUMA As Double
            Dim mSalarioMinimo As Double, mResultado As Double
            ' The daily rate is UMA when AplicaUma is exactly "SI", and the minimum wage
            ' otherwise.
            mVarUMA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSalarioMinimo = mCONCEPTOS.Item("DNOM").Total
            ' Upper limit for the computed premium: the daily rate times the DNOM total, for
            ' example 100 × 15 = 1500.
            mResultado = mVarUMA * mSalarioMinimo
            With mCONCEPTOS.Item("40")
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
                    ' Category C uses Cp times the daily rate per day of DVIG minus DAUS, then
                    ' falls back to the flat Cc amount. Other categories use Sp the same way, then
                    ' fall back to Sc spread as Sc/15 per day. When neither parameter is positive,
                    ' Total keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then

                            .Total = mVarUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mVarUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Example: Sc 150 with DVIG 15 and DAUS 3 gives 150/15 × 12 = 120.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Example: a rate of 100, Sp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 =
                    ' 130, which is below the 1500 cap from DNOM 15, so it stands.
                    If .Total >= mResultado Then
                        .Total = mResultado
                    End If
                End If

                .Exento = 0

                .Gravado = .Total - .Exento

            End With
        Catch exc As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fixed-amount punctuality premium chosen by company, branch and position-code prefixes; a
    ''' captured Cap1 replaces the whole rule set.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
               mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim objCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
                Dim objTRABAJDOR As CLS_TRABAJADORc = mTRABAJADOR

                Dim rFaltas As Double

                If objCONCEPTOS.Item("40B").Capturado Then

                    objCONCEPTOS.Item("40B").Total = objCONCEPTOS.Item("40B").Cap1

                Else

                    ' Absences beyond DIAST count as faults, floored at 0; for example, DAUS 3 and
                    ' DIAST 1 give 2.
                    rFaltas = objCONCEPTOS.Item("DAUS").Total - objCONCEPTOS.Item("DIAST").Total
                    rFaltas = IIf(rFaltas < 0, 0, rFaltas)

                    ' The rules run in sequence, and later ones overwrite earlier ones; a worker
                    ' matching none keeps the Total already in the concept, which is still added
                    ' to PGR1.
                    If objTRABAJDOR.ClaveCompania.Trim = "001" And Mid(objTRABAJDOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        objCONCEPTOS.Item("40B").Total = 300
                    End If
                    If objTRABAJDOR.ClaveCompania.Trim = "001" And Mid(objTRABAJDOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        objCONCEPTOS.Item("40B").Total = 200
                    End If
                    If objTRABAJDOR.ClaveCompania.Trim = "001" And Mid(objTRABAJDOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        objCONCEPTOS.Item("40B").Total = 200
                    End If


                    ' Any fault cancels the company 001 amounts; for example, position 1881 with 2
                    ' faults gets 0 instead of 300.
                    If (objTRABAJDOR.ClaveCompania.Trim = "001") And (Mid(objTRABAJDOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(objTRABAJDOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(objTRABAJDOR.ClavePuesto.Trim, 1, 3) = "187") And rFaltas > 0 Then
                        objCONCEPTOS.Item("40B").Total = 0
                    End If


                    ' Checked last and without regard to faults, so an uncaptured worker in
                    ' company 005, branch 012, with a position starting 188, gets 100.
                    If (objTRABAJDOR.ClaveCompania.Trim = "005") And (objTRABAJDOR.ClaveSucursal.Trim = "012") And (Mid(objTRABAJDOR.ClavePuesto.Trim, 1, 3) = "188") Then
                        objCONCEPTOS.Item("40B").Total = 100
                    End If
                End If
                ' The premium, whichever rule set it, enters PGR1 as fully taxable.
                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch exc As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & exc.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance premium for concept 41, built like p_40_PremioPuntualidad, except that for non-C
    ''' categories it tries the Sc amount before Sp, the reverse of concept 40.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mVarUMA As Double
            Dim mSalarioMinimo As Double, mResultado As Double
            mVarUMA = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSalarioMinimo = mCONCEPTOS.Item("DNOM").Total
            mResultado = mVarUMA * mSalarioMinimo
            With mCONCEPTOS.Item("41")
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
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then

                            .Total = mVarUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mVarUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Computed amounts are capped at the daily rate times the DNOM total; captured
                    ' values skip this cap.
                    If .Total >= mResultado Then
                        .Total = mResultado
                    End If
                End If

                .Exento = 0 'Forzado

                .Gravado = .Total - .Exento

            End With
        Catch exc As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & exc.Message)
        End Try
    End Function


End Class
