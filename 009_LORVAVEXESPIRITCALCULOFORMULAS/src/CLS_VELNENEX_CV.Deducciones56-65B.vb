' Computes the Total of payroll deduction concepts 56 through 65B for one worker in one period.
' Each function writes its result into the shared concept collection it receives and returns no
' value. Most functions use the same pattern: a captured concept copies one of its Cap1, Cap2 or
' Cap3 fields into Total, and an uncaptured one is computed from worker data, period dates, the
' gPARAMS02 parameters and global tables such as gdtFALTAS. Several functions read totals of other
' concepts (DVAC, DPXP, DPEND, DVIG, PERC, 45, 50, 56) from the same collection, so those must be
' filled first, and 56B must run after 56. Each function catches any exception and shows it in a
' message box tagged with its own name, leaving Total as far as it got.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO

#Region "DEDUCCIONES"

    ''' <summary>
    ''' Fills concept 56. A captured concept takes Cap1 as it is. Otherwise, when Tipo_mov_infonavit
    ''' is not 1, TipoCredito picks the formula: 1 or 4 take a percentage of SueldoIntegrado, 2
    ''' prorates a monthly amount, and 3 multiplies a daily base by ValorCredito. Any other
    ''' TipoCredito leaves Total unchanged.
    ''' </summary>
    Public Function d_56_CREDITO_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim TDR_DTR As Double = 0
            Dim mVALOR As Double = 0


            With mTRABAJADOR
                With mCONCEPTOS
                    With mPERIODO
                        Dim mDiasBim = .Dias
                    End With
                    Dim reg As Data.DataRow()
                    Dim mTRABAJADOS As Double
                    Dim mSQL As String
                    Dim mFALTAS As Integer
                    Dim mINCAPACIDAD As Integer
                    Dim mFltBaja As Integer
                    Dim aDiasMes As Double
                    ' Number of days in the calendar month of FechaInicial, for example 28 for a
                    ' non-leap February. Credit type 2 divides by it.
                    aDiasMes = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                    ' Vacation and DPXP days are taken out here, and every formula below adds them
                    ' back together with DPEND. The real day base is therefore DiasTrabajados +
                    ' DPEND. For example, 15 worked, 3 DVAC, 0 DPXP and 1 DPEND give 16.
                    mTRABAJADOS = mTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                    ' The captured branch uses only Cap1 and copies it even when it is zero.
                    If .Item("56").Capturado Then
                        .Item("56").Total = .Item("56").Cap1
                    Else
                        If mTRABAJADOR.Tipo_mov_infonavit <> 1 Then
                            ' Counts absence rows of types F, S, P and X for this worker inside
                            ' the cut-off window, with the dates written into the filter as
                            ' dd/MM/yyyy text.
                            mSQL = "(cve146='" & mTRABAJADOR.Clave & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S' or tipo='P' or tipo='X')"
                            mFALTAS = gdtFALTAS.Select(mSQL).Length
                            ' Counts incapacity rows for the same worker and cut-off window.
                            mSQL = "(CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave & "') and (fecha>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fecha<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "')"
                            mINCAPACIDAD = gdtINCAPACIDADES.Select(mSQL).Length()
                            ' A True Boolean converts to -1 in VB, so this holds -1 when the last
                            ' movement is A or R with a date inside the period, and 0 otherwise.
                            mFltBaja = (mTRABAJADOR.UltimoMovimiento = "A" Or mTRABAJADOR.UltimoMovimiento = "R") And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal)
                            If mTRABAJADOR.TipoCredito = 1 Or mTRABAJADOR.TipoCredito = 4 Then
                                Dim aUMA As Double
                                Dim aSalarioMaxCreditoMesInfonavit As Double
                                Dim SMI As Double
                                ' Credits granted on or before the date in the literal look their
                                ' percentage up in the range table; later ones use ValorCredito
                                ' directly as the percentage.
                                If mTRABAJADOR.FechaOtorgamiento <= "30/1/1998" Then
                                    ' The AplicaUma flag of concept 56 picks the daily base: "SI"
                                    ' uses UMA_Diario, and anything else uses SalarioMinimoDf.
                                    aUMA = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    ' Expresses the integrated wage as a multiple of that base,
                                    ' for example 600 / 200 = 3.
                                    SMI = mTRABAJADOR.SueldoIntegrado / aUMA
                                    ' Selects the row whose range holds SMI, with the lower bound
                                    ' excluded and the upper bound included. If no row matches,
                                    ' mVALOR stays 0 and the deduction comes out as 0.
                                    reg = gdtDESCUENTOsINFONAVIT.Select("Rango_inferior < " & SMI & " AND Rango_superior >= " & SMI)
                                    If reg.Length > 0 Then
                                        ' A ValorCredito of 20, 25 or 30 reads the matching column
                                        ' of the row; any other value is used itself as the
                                        ' percentage.
                                        If mTRABAJADOR.ValorCredito = 20 Then
                                            mVALOR = reg(0)("20%")
                                        ElseIf mTRABAJADOR.ValorCredito = 25 Then
                                            mVALOR = reg(0)("25%")
                                        ElseIf mTRABAJADOR.ValorCredito = 30 Then
                                            mVALOR = reg(0)("30%")
                                        Else
                                            mVALOR = mTRABAJADOR.ValorCredito
                                        End If
                                    End If

                                    ' Percentage of the integrated wage over the day base. For
                                    ' example, mVALOR 20, SueldoIntegrado 500 and a base of 16
                                    ' give 20 * 500 * 16 / 100 = 1600.
                                    .Item("56").Total = (mVALOR * CDbl(mTRABAJADOR.SueldoIntegrado * (mTRABAJADOS + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total))) / 100
                                Else
                                    ' Same formula with ValorCredito as the percentage. For
                                    ' example, 25 on 400 over 15 days gives 1500.
                                    .Item("56").Total = (mTRABAJADOR.ValorCredito * CDbl(mTRABAJADOR.SueldoIntegrado * (mTRABAJADOS + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total))) / 100
                                End If
                            ElseIf mTRABAJADOR.TipoCredito = 2 Then
                                ' Prorates the monthly amount by the days in the month. For
                                ' example, 3000 / 30 * 15 days = 1500.
                                .Item("56").Total = CDbl(mTRABAJADOR.ValorCredito / aDiasMes * (mTRABAJADOS + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total))
                            ElseIf mTRABAJADOR.TipoCredito = 3 Then
                                ' A positive FactorSubcidio replaces the UMA or minimum wage as
                                ' the multiplier.
                                If gPARAMS02.FactorSubcidio > 0 Then
                                    Dim factorSubsidio = gPARAMS02.FactorSubcidio
                                    ' For example, factor 100, ValorCredito 10, Dias_Bim 60 and a
                                    ' base of 15 give 100 * 10 * 2 / 60 * 15 = 500.
                                    .Item("56").Total = CDbl(factorSubsidio * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (mTRABAJADOS + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total))
                                Else
                                    Dim mUMA As Double
                                    Dim DiasBimetre As Integer
                                    ' Same daily base choice as credit types 1 and 4, driven by
                                    ' the AplicaUma flag of concept 56.
                                    mUMA = IIf(.Item("56").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                    DiasBimetre = DiasBimestre_(mPERIODO.FechaInicial)
                                    ' Same shape as the factor formula. For example, a base of
                                    ' 200, ValorCredito 5, Dias_Bim 61 and 15 days give 200 * 5 *
                                    ' 2 / 61 * 15 ≈ 491.8.
                                    .Item("56").Total = CDbl(mUMA * mTRABAJADOR.ValorCredito * 2 / mPERIODO.Dias_Bim * (mTRABAJADOS + .Item("DPEND").Total + .Item("DVAC").Total + .Item("DPXP").Total))
                                End If
                            End If
                        Else
                            ' A Tipo_mov_infonavit of 1 always zeroes the deduction, whatever the
                            ' credit type.
                            .Item("56").Total = 0
                        End If
                    End If
                End With
            End With
        Catch err As Exception
            ' Total keeps whatever value was reached before the failure.
            MessageBox.Show("d_56_CREDITO_INFONAVIT_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores the Capturado flag: the first non-zero of Cap1, Cap2 and Cap3 becomes Total. If all
    ''' three are zero, Total is not reset and keeps its earlier value.
    ''' </summary>
    Public Function d_56A_AJUSTE_INFONAVIT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("56A").Cap1 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap1
                ElseIf .Item("56A").Cap2 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap2

                ElseIf .Item("56A").Cap3 <> 0 Then
                    .Item("56A").Total = .Item("56A").Cap3
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_56A_AJUSTE_INFONAVIT_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only charged when concept 56 has a non-zero Total, so d_56_CREDITO_INFONAVIT_ must run
    ''' before this in the same pass; otherwise Total is forced to 0.
    ''' </summary>
    Public Function d_56B_SEGURO_VIVIENDA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mPERIODO
                With mCONCEPTOS
                    If .Item("56").Total <> 0 Then
                        If .Item("56B").Capturado Then
                            ' Takes the first non-zero captured field, and falls back to Cap1,
                            ' which is then zero, when none is set.
                            If .Item("56B").Cap1 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap1
                            ElseIf .Item("56B").Cap2 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap2
                            ElseIf .Item("56B").Cap3 <> 0 Then
                                .Item("56B").Total = .Item("56B").Cap3
                            Else
                                .Item("56B").Total = .Item("56B").Cap1
                            End If
                        ElseIf mPERIODO.IsBimestreInicio Then
                            .Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                        Else
                            With mANUALES
                                ' A zero annual accumulation charges the whole policy amount.
                                If .Item("56B").AcumuladoBimestral = 0 Then
                                    mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit
                                Else
                                    ' Later periods charge only what the bimester has not yet
                                    ' collected. For example, a policy of 15 with 10 accumulated
                                    ' gives 5, and with 15 accumulated gives 0. An accumulation
                                    ' above the policy amount gives a negative Total.
                                    mCONCEPTOS.Item("56B").Total = gPARAMS02.PolizaSeguroInfonavit - .Item("56B").AcumuladoBimestral
                                End If
                            End With
                        End If
                    Else
                        .Item("56B").Total = 0
                    End If
                End With
            End With

        Catch err As Exception
            MessageBox.Show("d_56B_SEGURO_VIVIENDA_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first non-zero Cap field, and all zeros leave Total unchanged.
    ''' Otherwise Total is rebuilt from every balance record keyed "57".
    ''' </summary>
    Public Function d_57_FONACOT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim Saldo As Double

            With mCONCEPTOS
                If .Item("57").Capturado Then
                    If .Item("57").Cap1 <> 0 Then
                        .Item("57").Total = .Item("57").Cap1
                    ElseIf .Item("57").Cap2 <> 0 Then
                        .Item("57").Total = .Item("57").Cap2
                    ElseIf .Item("57").Cap3 <> 0 Then
                        .Item("57").Total = .Item("57").Cap3
                    End If
                Else
                    ' Resets Total before summing, so a null mSALDOS or no matching record yields
                    ' 0.
                    .Item("57").Total = 0
                    If Not mSALDOS Is Nothing Then
                        For Each mSALDO As CLS_SALDOS In mSALDOS
                            If mSALDO.ClaveConcepto = "57" Then
                                ' Remaining balance after this period's installment.
                                Saldo = mSALDO.Saldo - mSALDO.Descuento
                                ' Each loan contributes its installment while a balance remains
                                ' after it, or else its whole balance. For example, Saldo 500 and
                                ' Descuento 200 add 200, while Saldo 150 and Descuento 200 add
                                ' 150.
                                .Item("57").Total += IIf(Saldo > 0, mSALDO.Descuento, mSALDO.Saldo)
                                ' The concept's Saldo is overwritten for each matching record, so
                                ' with several loans it ends as the remainder of the last one.
                                .Item("57").Saldo = IIf(Saldo > 0, Saldo, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_57_FONACOT_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1, or 0 when Cap1 is zero. Otherwise worker types SA and SB get
    ''' CuotaSindicalMonto, and other types keep their prior Total. In either case a worker whose
    ''' PERC total equals concept 45 is charged 0, so PERC and 45 must already be computed.
    ''' </summary>
    Public Overridable Function d_58_CUOTA_SINDICAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58").Capturado Then
                    If .Item("58").Cap1 <> 0 Then
                        .Item("58").Total = .Item("58").Cap1
                    Else
                        .Item("58").Total = 0
                    End If
                Else
                    ' Trim throws on a null TipoTrabajador, which ends up in the message box.
                    If (mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB") Then
                        .Item("58").Total = gPARAMS02.CuotaSindicalMonto
                    End If
                    If .Item("PERC").Total - .Item("45").Total = 0 Then
                        .Item("58").Total = 0
                    End If
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_58_CUOTA_SINDICAL_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes Cap1, or 0. Otherwise InscripcionSindical is charged when all three
    ''' conditions hold, and Total is otherwise left unchanged.
    ''' </summary>
    Public Function d_58A_CUOTA_INSCRIP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("58A").Capturado Then
                    If .Item("58A").Cap1 <> 0 Then
                        .Item("58A").Total = .Item("58A").Cap1
                    Else
                        .Item("58A").Total = 0
                    End If
                Else
                    'Con esto es suficiente
                    If ((((mTRABAJADOR.UltimoMovimiento IsNot Nothing) AndAlso ((mTRABAJADOR.UltimoMovimiento.ToUpper() = "A")))) And ((mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB")) And (mTRABAJADOR.FechaUltimoMov >= mPERIODO.FechaInicial And mTRABAJADOR.FechaUltimoMov <= mPERIODO.FechaFinal Or .Item("DPEND").Total > 0)) Then
                        .Item("58A").Total = gPARAMS02.InscripcionSindical
                    End If
                End If
            End With

        Catch err As Exception
            MessageBox.Show("d_58A_CUOTA_INSCRIP_() : " & err.Message)
        End Try
    End Function


    ''' <summary>
    ''' Charges concept 59 per day at 20% of the daily base, but only for workers whose daily wage
    ''' is above a threshold and only while DescuentoComedor is on.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    Dim mDIAS As Double
                    Dim mSALARIOminimo As Double
                    Dim mSALARIOparadigmaDiario As Double
                    Dim mDiasTrab As Double
                    Dim mDiasFaltas As Double
                    ' A captured concept 50 bases the days on DiasTrabajados minus vacation;
                    ' otherwise the day base is the DVIG total.
                    If mCONCEPTOS.Item("50").Capturado Then
                        mDiasTrab = .DiasTrabajados - mCONCEPTOS.Item("DVAC").Total
                    Else
                        mDiasTrab = mCONCEPTOS.Item("DVIG").Total
                    End If
                    mDiasFaltas = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                    ' The AplicaUma flag of concept 59 chooses between UMA_Diario and
                    ' SalarioMinimoDf.
                    mSALARIOminimo = IIf(mCONCEPTOS.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Threshold wage. For example, a base of 100 gives 100 * 0.2 / 8.33 * 100 ≈
                    ' 240.1.
                    mSALARIOparadigmaDiario = mSALARIOminimo * 0.2 / 8.33 * 100

                    ' The captured branch uses Cap1, or 0.
                    If mCONCEPTOS.Item("59").Capturado Then
                        If mCONCEPTOS.Item("59").Cap1 <> 0 Then
                            mCONCEPTOS.Item("59").Total = mCONCEPTOS.Item("59").Cap1
                        Else
                            mCONCEPTOS.Item("59").Total = 0
                        End If
                    Else
                        ' If either condition fails, Total keeps its prior value.
                        If .SueldoDiario > mSALARIOparadigmaDiario AndAlso gPARAMS02.DescuentoComedor Then
                            mDIAS = mDiasTrab + mCONCEPTOS.Item("DPEND").Total
                            ' For example, a base of 100, 14 days and 1 DPEND day give 100 * 0.2 *
                            ' 15 = 300.
                            mCONCEPTOS.Item("59").Total = mSALARIOminimo * 0.2 * mDIAS
                        End If
                    End If
                End With
            End With
        Catch err As Exception
            MessageBox.Show("d_59_ALIMENTOS_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first non-zero Cap field. Otherwise types SA and SB get
    ''' SeguroVidaSindicato and all others get 0. The result is then zeroed when PERC minus concept
    ''' 45 is 0.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60").Capturado Then
                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If
                Else
                    If mTRABAJADOR.TipoTrabajador.Trim() = "SA" Or mTRABAJADOR.TipoTrabajador.Trim() = "SB" Then
                        .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                    Else
                        .Item("60").Total = 0
                    End If
                    If .Item("PERC").Total - .Item("45").Total = 0 Then
                        .Item("60").Total = 0
                    End If
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' The Capturado flag is not checked: the first non-zero Cap field wins, and all zeros leave
    ''' Total unchanged.
    ''' </summary>
    Public Function d_60A_SEG_VIDA_CONFI_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60A").Cap1 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap1
                ElseIf .Item("60A").Cap2 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap2
                ElseIf .Item("60A").Cap3 <> 0 Then
                    .Item("60A").Total = .Item("60A").Cap3
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_60A_SEG_VIDA_CONFI_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same cascade as 60A: Cap1, then Cap2, then Cap3, with the prior Total kept when all are
    ''' zero.
    ''' </summary>
    Public Function d_60B_DEDUCCION_COMP_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("60B").Cap1 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap1
                ElseIf .Item("60B").Cap2 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap2
                ElseIf .Item("60B").Cap3 <> 0 Then
                    .Item("60B").Total = .Item("60B").Cap3
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_60B_DEDUCCION_COMP_PTU_() : " & err.Message)
        End Try
    End Function
#End Region

#Region "OTROS"

    ''' <summary>
    ''' Same Cap cascade with no Capturado check and no computed fallback.
    ''' </summary>
    Public Function d_61_PAGO_X_CHEQUE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("61").Cap1 <> 0 Then
                    .Item("61").Total = .Item("61").Cap1
                ElseIf .Item("61").Cap2 <> 0 Then
                    .Item("61").Total = .Item("61").Cap2
                ElseIf .Item("61").Cap3 <> 0 Then
                    .Item("61").Total = .Item("61").Cap3
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_61_PAGO_X_CHEQUE_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 whether or not the concept is captured, and sets 0 otherwise. The balance
    ''' collection is not read.
    ''' </summary>
    Public Function d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("62").Cap1 <> 0 Then
                    .Item("62").Total = .Item("62").Cap1
                Else
                    .Item("62").Total = 0
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_62_DESCUENTO_PRESTAMO_FONDO_AHORRO_ : " & err.Message)
        End Try
    End Function


    ''' <summary>
    ''' A captured concept takes Cap1, or 0. Otherwise Total is the sum of installments from records
    ''' keyed "63", using the same balance rule as concept 57. For example, Saldo 80 and Descuento
    ''' 100 add 80 and leave Saldo 0.
    ''' </summary>
    Public Function d_63_PRESTAMO_CAJA_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("63").Capturado Then
                    If .Item("63").Cap1 <> 0 Then
                        .Item("63").Total = .Item("63").Cap1
                    Else
                        .Item("63").Total = 0
                    End If
                Else
                    Dim Saldo As Double
                    .Item("63").Total = 0
                    If Not mSALDOS Is Nothing Then
                        For Each mSALDO As CLS_SALDOS In mSALDOS
                            If mSALDO.ClaveConcepto = "63" Then
                                Saldo = mSALDO.Saldo - mSALDO.Descuento
                                .Item("63").Total += IIf(Saldo > 0, mSALDO.Descuento, mSALDO.Saldo)
                                .Item("63").Saldo = IIf(Saldo > 0, Saldo, 0)
                            End If
                        Next
                    End If
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_63_PRESTAMO_CAJA_AHORRO_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is set, to Cap1 or 0; otherwise Total is left as it stood.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("64").Capturado Then
                    If .Item("64").Cap1 <> 0 Then
                        .Item("64").Total = .Item("64").Cap1
                    Else
                        .Item("64").Total = 0
                    End If
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & err.Message)
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Same rule as concept 64: captured gives Cap1 or 0, and uncaptured is left untouched.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is a daily rate multiplied by the DVIG total, for example 50 * 15 = 750,
    ''' while Cap2 and Cap3 are taken as whole amounts. An uncaptured concept charges 20% of the
    ''' daily base per period day, only for workers with a non-blank Referencia.
    ''' </summary>
    Public Function d_65_HABITACION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("65").Capturado Then
                        If mCONCEPTOS.Item("65").Cap1 <> 0 Then
                            mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap1 * mCONCEPTOS.Item("DVIG").Total
                        ElseIf mCONCEPTOS.Item("65").Cap2 <> 0 Then
                            mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap2
                        ElseIf mCONCEPTOS.Item("65").Cap3 <> 0 Then
                            mCONCEPTOS.Item("65").Total = mCONCEPTOS.Item("65").Cap3
                        Else
                            mCONCEPTOS.Item("65").Total = 0
                        End If
                    Else
                        Dim mSALARIOm As Double
                        ' The AplicaUma flag of concept 65 chooses between UMA_Diario and
                        ' SalarioMinimoDf.
                        mSALARIOm = IIf(mCONCEPTOS.Item("65").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                        If .Referencia.Trim() <> "" Then
                            ' For example, a base of 100 over a 15-day period gives 100 * 0.2 * 15
                            ' = 300. A blank Referencia leaves Total unchanged, and a null one
                            ' throws in Trim.
                            mCONCEPTOS.Item("65").Total = (mSALARIOm * 0.2) * mPERIODO.Dias
                        End If
                    End If
                End With
            End With
        Catch err As Exception
            MessageBox.Show("d_65_HABITACION_() : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Only a captured concept is set, to Cap1 or 0; the balance collection is not read.
    ''' </summary>
    Public Function d_65A_CxC_EMPLEADOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("65A").Capturado Then
                    If .Item("65A").Cap1 <> 0 Then
                        .Item("65A").Total = .Item("65A").Cap1
                    Else
                        .Item("65A").Total = 0
                    End If
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_65A_CxC_EMPLEADOS_ : " & err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same Cap cascade with no Capturado check; all zeros keep the prior Total.
    ''' </summary>
    Public Function d_65B_GAFETES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("65B").Cap1 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap1
                ElseIf .Item("65B").Cap2 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap2
                ElseIf .Item("65B").Cap3 <> 0 Then
                    .Item("65B").Total = .Item("65B").Cap3
                End If
            End With
        Catch err As Exception
            MessageBox.Show("d_65B_GAFETES_() : " & err.Message)
        End Try
    End Function

End Class
