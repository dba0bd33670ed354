' Computes the perception concepts 30 through 41C for one worker and period. Each method takes an
' amount from the captured fields (Capturado, Cap1 to Cap3) or derives one from the worker's
' salary, the period and the global parameters in gPARAMS02, writes it to Total, and splits it
' into Exento and Gravado. The methods share state only through the mCONCEPTOS collection passed
' in, so concepts they read, such as DNOM, DPEND, DVAC, DINCAP, DAUS, 01 and 20, must be filled
' before they run. Several methods add into the PGR1 or PGR2 accumulators with +=, so each of
' those should run once per worker and period. Each method catches its own exceptions and shows
' them in a message box, so the caller continues with whatever fields were already written.
Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes aguinaldo 30 as days times daily salary and checks it against a yearly exemption
    ''' cap, reduced by what EX30 has already accumulated in mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) '_30_="30" 
        Try

            ' When captured, a non-zero Cap1 is a number of days multiplied by SueldoDiario, and
            ' only when it is zero is Cap2 taken as a ready amount; for example, Cap1 = 15 with
            ' SueldoDiario 300 gives a Total of 4500.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' Without capture the Total is Cap1 times SueldoDiario, and there is no Cap2
                ' fallback.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            'Revisamos si está exento hasta el salario minimo desde procesos iniciales y demas NO APLICA 

            Dim mLimiteExento As Double
            ' The limit is 30 daily units: UMA_Diario when the concept's Exento_UMA flag is set,
            ' otherwise SalarioMinimoDf.
            mLimiteExento = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The exemption already used this year is subtracted, so the yearly exemption stays
            ' within 30 units; for example, a limit of 3000 with 2000 already accumulated in EX30
            ' leaves 1000.
            mLimiteExento = mLimiteExento - mANUALES.Item("EX30").AcumuladoAnual
            ' Floored at zero, so a year that has already used the whole limit gets no exemption
            ' instead of a negative one.
            mLimiteExento = IIf(mLimiteExento < 0, 0, mLimiteExento)

            ' Above the remaining limit, EX30 and Exento take the limit, and the excess becomes
            ' Gravado and is added to PGR2; with a Total of 4500 and a limit of 1000, Exento is
            ' 1000 and Gravado is 3500.
            If mCONCEPTOS.Item("30").Total > mLimiteExento Then
                mCONCEPTOS.Item("EX30").Total = mLimiteExento
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mLimiteExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' At or under the limit the whole Total is exempt, so PGR2 grows by zero and
                ' Gravado is 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            ' The exception is shown and not rethrown, so fields written before the failure keep
            ' their new values.
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Aguinaldo for the regular payroll: the exemption is 30 units per call, with no annual
    ''' accumulation subtracted. An uncaptured amount is the worker's yearly aguinaldo days prorated
    ''' over the days paid in the period.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) '_30_="30"

        Try
            With mCONCEPTOS
                Dim mLimiteExento As Double
                mLimiteExento = (IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30)

                ' Days in the month of FechaInicial, for example 31 for January; it is used only
                ' to decide the extra PagoConfianza day.
                Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' Here a captured Cap1 is the full amount, not a number of days as in
                ' p_30_AGUINALDO_.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1

                    ' Strictly below the limit the whole Total is exempt; otherwise the limit is
                    ' exempt and the rest is Gravado, so a limit of 3000 and a Total of 4000 give
                    ' 3000 and 1000.
                    If mLimiteExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mLimiteExento
                        .Item("30").Gravado = .Item("30").Total - mLimiteExento
                    End If

                    ' EX30 receives the same exempt amount as concept 30.
                    .Item("EX30").Total = .Item("30").Exento
                Else

                    Dim mPagoConfianza As Integer = 0
                    ' One extra paid day is added only when all five tests hold: a 31-day month, a
                    ' category starting with Q, the month-end period, a worker type starting with
                    ' C, and PagoConfianza switched on. VB And does not short-circuit, so every
                    ' test is evaluated.
                    If mDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And _
                    Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        mPagoConfianza = 1
                    End If

                    Dim mAntiguedad As Integer
                    ' DateDiff with DateInterval.Year counts calendar-year boundaries crossed, so one
                    ' is taken off when the anniversary is not reached yet: completed years plus 1.
                    ' A hire on 31/12/2020 with FechaFinal 01/01/2021 gives 1. This value must match
                    ' the antiguedad column of dbTIPOSINTEGRACION.
                    mAntiguedad = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    If DateAdd(DateInterval.Year, mAntiguedad - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then mAntiguedad -= 1

                    Dim mDiasHabiles As Double
                    Dim mRowTipi() As DataRow
                    ' Only the first matching row is used; with no match mDiasHabiles stays 0, and
                    ' the computed Total is then 0.
                    mRowTipi = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mAntiguedad & "'")
                    If mRowTipi.Length > 0 Then
                        ' Yearly aguinaldo days divided by 365 give the days earned per paid day;
                        ' for example, 15 days gives about 0.0411.
                        mDiasHabiles = CType(mRowTipi(0)("dias_aguinaldo"), Integer) / 365
                    End If

                    ' Cap1 is overwritten with the daily factor, so it no longer holds a captured
                    ' value after this run.
                    .Item("30").Cap1 = mDiasHabiles
                    ' The factor is multiplied by the paid days (DNOM plus DPEND plus the optional
                    ' extra day) and by SueldoDiario; for example, 0.0411 × 15 days × 300 comes to
                    ' about 184.93.
                    .Item("30").Total = mDiasHabiles * (.Item("DNOM").Total + .Item("DPEND").Total + mPagoConfianza) * mTRABAJADOR.SueldoDiario

                    ' The split is the same as in the captured branch.
                    If mLimiteExento > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mLimiteExento
                        .Item("30").Gravado = .Item("30").Total - mLimiteExento
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 31 from the first non-zero captured field and splits it against an
    ''' exemption of 15 daily units, with no annual accumulation taken into account.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                    ByVal mPERIODO As CLS_PERIODO, _
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)  '_31_PTU="31"
        Try
            With mCONCEPTOS
                ' When the concept is not captured, Total keeps whatever value it held before this
                ' call.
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

                Dim mLimiteExento As Double
                ' The limit is 15 units of UMA_Diario or SalarioMinimoDf, chosen by Exento_UMA; a
                ' unit of 100 gives a limit of 1500.
                mLimiteExento = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' The excess over the limit goes to Gravado and to PGR2; at or under the limit
                ' everything is exempt and PGR2 grows by zero.
                If .Item("31").Total > mLimiteExento Then
                    .Item("EX31").Total = mLimiteExento
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mLimiteExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 31A is fully taxable: the captured Cap1, or otherwise the existing Total, is added
    ''' to PGR1 and becomes Gravado.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) ' _31A_ BONO = 31A
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 32B takes Cap1, or Cap2 when Cap1 is zero, if captured; all of it is Gravado, and it
    ''' accumulates into PGR2 rather than PGR1.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                           ByVal mPERIODO As CLS_PERIODO, _
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '_32_INDEMNIZACION="32B"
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

                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality premium 40 is either a fixed period amount prorated by paid days or a rate
    ''' applied to salary concepts. It is capped at one daily unit per paid day and zeroed by DAUS,
    ''' and it is fully taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                        ByVal mPERIODO As CLS_PERIODO, _
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)  '_40_="40"
        Try

            With mCONCEPTOS
                Dim mFaltaSin As Double = .Item("02G").Cap1
                Dim mFaltaC As Double = .Item("02G").Cap2
                Dim mOmisos As Double = .Item("02G").Cap3
                Dim mVacGozadas As Double = .Item("DVAC").Total
                Dim mVacNoGozadas As Double = .Item("DVAA").Total
                Dim mIncaps As Double = .Item("02T").Cap1
                Dim mIncapMedico As Double = .Item("DINCAP").Total

                Dim mTipoFalta As String
                mTipoFalta = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='I' or tipo='S')"
                Dim mFaltas As Double
                mFaltas = gdtFALTAS.Select(mTipoFalta).Length

                Dim mLimiteExcento1 As Double
                ' The per-day cap unit is UMA_Diario when AplicaUma is "SI", otherwise
                ' SalarioMinimoDf.
                mLimiteExcento1 = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mLimiteExcento2 As Double
                mLimiteExcento2 = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mDias As Double

                ' Paid days are pending, payroll, vacation taken and not taken, and the SEP
                ' concepts, minus incapacity days; the result is floored at zero.
                mDias = .Item("DPEND").Total + .Item("DNOM").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DVAA").Total _
                 + .Item("SEPVA").Total - .Item("DINCAP").Total
                mDias = IIf(mDias < 0, 0, mDias)

                Dim mLimiteTotal As Double
                ' The premium ceiling; for example, a unit of 100 over 7 days gives 700.
                mLimiteTotal = mLimiteExcento1 * mDias
                Dim mPagosDia As Double

                ' Fixed amounts below are divided by 7 for a category starting with "S" and by 15
                ' otherwise.
                mPagosDia = IIf(Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)

                With .Item("40")

                    ' A captured Cap1 replaces the computed amount but is still subject to the cap
                    ' and the DAUS rule below.
                    If .Capturado Then
                        .Total = .Cap1
                    Else

                        ' Weekly periods of payroll type 1, 3 or 4 use the Sc/Sp parameters, and a
                        ' non-zero fixed Sc amount wins over the Sp rate; for example, Sc 350 / 7
                        ' × 6 days = 300.
                        If mPERIODO.Categoria.Trim = "SEMANAL" And _
                        (mPERIODO.TipoNomina = "1" Or _
                         mPERIODO.TipoNomina = "3" Or _
                         mPERIODO.TipoNomina = "4") Then


                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                .Total = gPARAMS02.PremioPuntualidadSc / mPagosDia * mDias
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                ' In rate mode the Totals of concepts 01, 05, 20 and 20F are
                                ' summed and multiplied by the rate, so those concepts must
                                ' already be computed.
                                .Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20F").Total) * gPARAMS02.PremioPuntualidadSp
                            End If

                        End If

                        ' Fortnightly type 2 uses Cc/Cp the same way, with a divisor of 15; if
                        ' neither period test matches, Total keeps its prior value.
                        If mPERIODO.Categoria.Trim = "QUINCENAL" And _
                        (mPERIODO.TipoNomina = "2") Then

                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc / mPagosDia * mDias
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("05").Total + mCONCEPTOS.Item("20").Total + mCONCEPTOS.Item("20F").Total) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If
                    End If


                    ' The cap applies to both captured and computed amounts.
                    If .Total >= mLimiteTotal Then
                        .Total = mLimiteTotal
                    End If

                    ' Any non-zero DAUS wipes the premium, and this check comes after the cap.
                    If mCONCEPTOS.Item("DAUS").Total <> 0 Then
                        .Total = 0
                    End If

                    .Exento = 0
                    .Gravado = .Total

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 40B is an entered amount: the captured Cap1, or otherwise the prior Total, is added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                      ByVal mPERIODO As CLS_PERIODO, _
                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)  '_40B_B="40B"
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                End If

                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance premium 41 is computed from period parameters and effective days. It is replaced
    ''' by a daily rate when absences exist and zeroed by incapacity, DIASM or DAUS days.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                   ByVal mPERIODO As CLS_PERIODO, _
                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)  '_41_="41"

        Try

            With mCONCEPTOS
                Dim mTipoFalta As String
                mTipoFalta = "(cve146='" & mTRABAJADOR.Clave.Trim & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='I' or tipo='S')"
                Dim mFaltas As Double
                mFaltas = gdtFALTAS.Select(mTipoFalta).Length

                Dim mLimiteExcento1 As Double
                mLimiteExcento1 = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mLimiteExcento2 As Double
                mLimiteExcento2 = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mDias As Double

                mDias = mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DVAA").Total _
                + mCONCEPTOS.Item("SEPVA").Total - mCONCEPTOS.Item("DINCAP").Total
                mDias = IIf(mDias < 0, 0, mDias)

                Dim mLimiteTotal As Double
                mLimiteTotal = mLimiteExcento1 * mDias

                With .Item("41")
                    Dim mDiasPagoT As Double
                    Dim mDiasVig As Double

                    ' When captured, the Total is the first non-zero of Cap1, Cap2 and Cap3.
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

                        ' Workers listed in Trab_p_asis leave before Total, Exento or Gravado are
                        ' touched. Wrapping the key in commas keeps key 12 from matching 123, so
                        ' the list must start and end with a comma.
                        If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                            Exit Function
                        End If

                        ' When PagoVigencia is "NO", absence days (DAUS) are subtracted and the
                        ' result is floored at zero; otherwise DAUS is not subtracted here.
                        If gPARAMS02.PagoVigencia = "NO" Then
                            'gPARAMS02.PagoVigencia = "NO":Dias efectivamente trabajados
                            mDiasVig = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                            mDiasVig = IIf(mDiasVig < 0, 0, mDiasVig)
                        Else
                            mDiasVig = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                        End If

                        ' mDiasPagoT is 15 for Q categories and 7 for S categories; any other
                        ' category leaves it at 0.
                        If Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                            mDiasPagoT = 15
                        ElseIf Microsoft.VisualBasic.Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                            mDiasPagoT = 7
                        End If

                        ' Total is reset so that a previous value does not carry into the
                        ' uncaptured path.
                        .Total = 0
                        If mPERIODO.Categoria.Trim = "SEMANAL" And _
                        (mPERIODO.TipoNomina = "1" Or _
                         mPERIODO.TipoNomina = "3" Or _
                         mPERIODO.TipoNomina = "4") Then


                            ' Weekly periods use the fixed Sc amount prorated by paid days, or
                            ' else unit × Sp × mDiasVig; for example, a unit of 100 with Sp 0.1
                            ' over 6 days gives 60.
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                .Total = gPARAMS02.PremioAsistenciaSc / mDiasPagoT * mDias
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                .Total = mLimiteExcento1 * gPARAMS02.PremioAsistenciaSp * mDiasVig
                            End If


                        ElseIf mPERIODO.Categoria.Trim = "QUINCENAL" And _
                        mPERIODO.TipoNomina = "2" Then
                            ' Fortnightly type 2 always uses Cc, even when it is zero; every other
                            ' category or type uses unit × Cp × mDiasVig.
                            .Total = gPARAMS02.PremioAsistenciaCc / mDiasPagoT * mDias
                        Else  'Para trabajadores no sindicalizados
                            'Si la persona tiene derecho al premio aqui saco la diferencia
                            .Total = mLimiteExcento1 * gPARAMS02.PremioAsistenciaCp * mDiasVig

                        End If

                        ' The ceiling is one cap unit per paid day, as in concept 40.
                        If .Total >= mLimiteTotal Then
                            .Total = mLimiteTotal
                        End If

                        ' When the worker has any absence row in the period, the capped amount is
                        ' replaced by a daily rate times mDiasVig, and the cap is not applied
                        ' again. The fortnightly rate is Cc × 2 / 15 and the weekly rate is Sc /
                        ' 7; for example, Sc 350 gives 50 a day, or 250 for 5 days.
                        If mFaltas <> 0 Then
                            If mPERIODO.Categoria.Trim = "QUINCENAL" And mPERIODO.TipoNomina = "2" Then
                                .Total = (gPARAMS02.PremioAsistenciaCc * 2) / 15
                                .Total = .Total * mDiasVig
                            ElseIf mPERIODO.Categoria.Trim = "SEMANAL" And _
                            (mPERIODO.TipoNomina = "1" Or _
                             mPERIODO.TipoNomina = "3" Or _
                             mPERIODO.TipoNomina = "4") Then
                                .Total = gPARAMS02.PremioAsistenciaSc / 7
                                .Total = .Total * mDiasVig
                            End If
                        End If
                    End If

                    ' Any incapacity, DIASM or DAUS days zero the premium, including captured
                    ' amounts.
                    If mCONCEPTOS.Item("DINCAP").Total + mCONCEPTOS.Item("DIASM").Total + mCONCEPTOS.Item("DAUS").Total <> 0 Then
                        .Total = 0
                    End If
                    .Exento = 0
                    .Gravado = .Total

                End With

            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' For concept 41A a non-zero captured Cap2 takes precedence over Cap1; the result is added to
    ''' PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                  ByVal mPERIODO As CLS_PERIODO, _
                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                  ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)  '_41A_A="41A"
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 41B is the captured Cap1, or otherwise the prior Total; it is added to PGR1 and is
    ''' fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)  '_41B_B="41B"
        Try

            With mCONCEPTOS
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                End If

                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concept 41C a captured Cap1 is a number of days times SueldoDiario, and the same amount
    ''' is copied into 40B as fully taxable.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                     ByVal mPERIODO As CLS_PERIODO, _
                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                     ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)  '_41C_C="41C"
        Try
            With mCONCEPTOS
                Dim mTRABC As CLS_TRABAJADORc = mTRABAJADOR

                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABC.SueldoDiario
                    ' p_40B_PREMIO_PUNTUALIDAD_A_ adds 40B to PGR1, so the value PGR1 receives
                    ' from 40B depends on whether that method runs before or after this one.
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' Added to PGR1 whether or not it is captured, so an uncaptured 41C contributes
                ' its prior Total.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

End Class
