' Computes the Total, Exento (exempt) and Gravado (taxable) amounts for a series of perception
' concepts held in one shared CLS_COLLECTION_CONCEPTOS, looked up by key. Each method fills its
' own concept, either from the captured values Cap1–Cap3 or from a formula using the worker, the
' period, global parameters in gPARAMS02 and day-count concepts such as DNOM, DPEND, DVIG, DAUS
' and DIAST. Several methods also add their amount into the shared accumulator concepts PGR1 or
' PGR2. Those accumulators and the day-count concepts must already hold this period's values
' before these methods run. Any exception is shown in a message box and swallowed, so the concepts
' may be left partly updated.
Imports LORVAVEX.ESPIRIT.DB.Sistema
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports System.Data
Imports System.Windows.Forms

Imports LORVAVEX.ESPIRIT.TABLAS.FORMULARIOS
Imports LORVAVEX.ESPIRIT.TABLAS

Partial Public Class CLS_CRYSTAL_CUN
    Implements I_FORMULARIO

#Region " Percepciones "

    ''' <summary>
    ''' Uses Cap1 as the total when captured. There is no reset first, so an uncaptured 27B keeps
    ''' whatever Total it already held, and that value is still added to PGR1 and made fully
    ''' taxable.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("27B").Capturado) Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' PGR1 is a running sum shared by several concepts, so it is added to rather than
                ' assigned.
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Zeroes Total before checking Capturado, so an uncaptured concept contributes 0 to PGR1. The
    ''' whole amount is taxable.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If (.Item("27D").Capturado) Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 27D: reset, take Cap1 if captured, add to PGR1, fully taxable.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If (.Item("27E").Capturado) Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset-then-capture pattern as 27D, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If (.Item("28").Capturado) Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset-then-capture pattern, applied to concept 29, which p_29_OTRAS_PERCEPCIONES_ also
    ''' writes.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If (.Item("29").Capturado) Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_29_BONO_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset-then-capture pattern, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If (.Item("29B").Capturado) Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Ignores Capturado and takes the first non-zero of Cap1, Cap2 and Cap3. For example, Cap1 = 0
    ''' and Cap2 = 250 gives a Total of 250. If all three are zero, Total is left as it was, not
    ''' reset.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("29").Cap1 <> 0) Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf (.Item("29").Cap2 <> 0) Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf (.Item("29").Cap3 <> 0) Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & Err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the concept-30 total, exempts up to 30 daily units minus what EX30 has already
    ''' exempted this year, and adds only the taxable part to PGR2. When captured, a non-zero Cap1
    ''' counts days of daily salary and Cap2 is a fixed amount. When not captured, Cap1 is always
    ''' taken as days.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If (mCONCEPTOS.Item("30").Capturado) Then
                If (mCONCEPTOS.Item("30").Cap1 <> 0) Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf (mCONCEPTOS.Item("30").Cap2 <> 0) Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The yearly exemption cap is 30 times the daily UMA or 30 times the minimum wage,
            ' chosen by the concept's Exento_UMA flag.
            Dim mEXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The cap is compared with the annual EX30 accumulation as text. When both print the
            ' same, nothing is left to exempt; otherwise the accumulated amount is subtracted from
            ' the cap.
            If (CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual)) Then
                mEXENTO = 0
            Else
                mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' A negative remainder (already past the cap) is clamped to 0, so the whole total
            ' becomes taxable.
            mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)
            ' Exempt is the smaller of Total and the remaining cap. For example, cap 3000,
            ' accumulated 1000 and Total 5000 give EX30 = 2000, with 3000 taxable added to PGR2.
            ' With Total 1500, all of it is exempt and PGR2 gains 0.
            If (mCONCEPTOS.Item("30").Total > mEXENTO) Then
                mCONCEPTOS.Item("EX30").Total = mEXENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mEXENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch Err As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Per-period version of the concept-30 calculation, which accrues a fraction of the yearly
    ''' days for each worked day. Unlike p_30_AGUINALDO_, it neither subtracts the annual EX30
    ''' accumulation nor adds to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim mDiasAguinaldoAdic As Double
        Dim mYEAR As Integer
        Dim mDiasDelMesDelPeriodo As Integer
        Dim mExcento As Double
        Try
            With mCONCEPTOS
                Dim mTRABAJADOR_ As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPERIODO_ As CLS_PERIODO = mPERIODO

                ' The cap per call is 30 daily units of UMA or minimum wage, with no reduction for
                ' earlier periods.
                mExcento = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                ' Days in the month of the period's start date. Only a 31-day month can trigger
                ' the extra day below.
                mDiasDelMesDelPeriodo = Date.DaysInMonth(Year(mPERIODO_.FechaInicial), Month(mPERIODO_.FechaInicial))
                ' When captured, Cap1 is an amount, not days. Exempt is the lesser of the amount
                ' and the cap, and EX30 mirrors it.
                If (.Item("30").Capturado) Then
                    .Item("30").Total = .Item("30").Cap1
                    If (mExcento > .Item("30").Total) Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mExcento
                        .Item("30").Gravado = .Item("30").Total - mExcento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    ' Adds one extra day only when all five conditions hold: a 31-day month, a
                    ' period category starting with "Q", the period flagged as month end, a worker
                    ' type starting with "C", and the PagoConfianza parameter set.
                    Dim mPagoConfianza As Integer = 0
                    If mDiasDelMesDelPeriodo = 31 And Mid(mPERIODO_.Categoria, 1, 1) = "Q" And mPERIODO_.IsMesFin = True And Mid(mTRABAJADOR_.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        mPagoConfianza = 1
                    End If
                    ' Completed years at the period end, plus one. A hire in December and a
                    ' period ending the next January gives 0 + 1 = 1.
                    mYEAR = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    ' Looks up the yearly days for this worker type and seniority year in
                    ' dbTIPOSINTEGRACION. The seniority is compared as a quoted text value.
                    Dim drDias_aguinaldo() As DataRow = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim & "' AND antiguedad = '" & mYEAR & "'")
                    If drDias_aguinaldo.Length > 0 Then
                        ' Turns the yearly days into a per-day fraction: 15 days gives 15/365 ≈
                        ' 0.0411. With no matching row, the fraction keeps its default of 0 and
                        ' the total becomes 0.
                        mDiasAguinaldoAdic = CInt(drDias_aguinaldo(0)("dias_aguinaldo")) / 365 'Calcula el fraccionamiento del aguinaldo.
                    End If
                    ' Overwrites Cap1 with the computed fraction, so the captured value no longer
                    ' holds what was entered.
                    .Item("30").Cap1 = mDiasAguinaldoAdic
                    ' Fraction times payable days times daily salary. For example, 0.0411 × (15
                    ' DNOM + 0 DPEND + 1 extra) × 500 ≈ 328.77.
                    .Item("30").Total = mDiasAguinaldoAdic * (.Item("DNOM").Total + .Item("DPEND").Total + mPagoConfianza) * mTRABAJADOR_.SueldoDiario
                    ' The strict comparison sends Total equal to the cap to the Else branch, which
                    ' still gives exempt = cap and taxable = 0.
                    If (mExcento > .Item("30").Total) Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mExcento
                        .Item("30").Gravado = .Item("30").Total - mExcento
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch Err As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, takes the first non-zero of Cap1, Cap2 and Cap3, or 0. When not captured,
    ''' keeps the existing Total. It then splits the amount against a 15-day exemption cap.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("31").Capturado) Then
                    If (.Item("31").Cap1 <> 0) Then
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf (.Item("31").Cap2 <> 0) Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf (.Item("31").Cap3 <> 0) Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If

                ' The cap is 15 times the daily UMA or the minimum wage, per Exento_UMA. No annual
                ' accumulation is subtracted, so each call gets the full cap.
                Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Exempt is the smaller of Total and the cap, and is mirrored into EX31. Only the
                ' excess goes to PGR2; for example, cap 1500 and Total 2000 add 500.
                If (.Item("31").Total > mEXENTO) Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch Err As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as 27B, with no reset: an uncaptured 31A keeps its prior Total, which is still
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("31A").Capturado) Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & Err.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Cap1 wins, then Cap2, otherwise 0. When not captured, the prior Total is
    ''' kept.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (mCONCEPTOS.Item("32B").Capturado) Then
                    If (mCONCEPTOS.Item("32B").Cap1 <> 0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf (mCONCEPTOS.Item("32B").Cap2 <> 0) Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If
                End If

                ' Unlike most concepts here, the full amount goes to PGR2 rather than PGR1, and
                ' nothing is exempt.
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento

            End With
        Catch Err As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & Err.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 40 from captured values or from the worker's category parameters, capped at
    ''' daily unit times DNOM days. It does not add to PGR1 or PGR2, and the result is fully
    ''' taxable.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim mCONCEPTO As CLS_CONCEPTO

            ' The daily unit is UMA when the concept's AplicaUma text is exactly "SI"; any other
            ' value selects the minimum wage.
            Dim mSALARIO_DIARIO_UMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSALARIO_DIARIO_PROV As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Holds the DNOM total (a day count), and it becomes the multiplier of the cap.
            Dim mSALARIO_DIARIO = mCONCEPTOS.Item("DNOM").Total

            ' The ceiling for computed amounts. For example, a unit of 100 and DNOM 15 give 1500.
            Dim mVALUE_PREMIO_PUNTUALIDAD As Double = mSALARIO_DIARIO_UMA * mSALARIO_DIARIO
            mCONCEPTO = mCONCEPTOS.Item("40")


            ' Captured values are taken as given (first non-zero Cap) and skip the ceiling below.
            If mCONCEPTO.Capturado Then
                If (mCONCEPTO.Cap1 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap1
                ElseIf (mCONCEPTO.Cap2 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap2
                ElseIf (mCONCEPTO.Cap3 <> 0) Then
                    mCONCEPTO.Total = mCONCEPTO.Cap3
                Else
                    mCONCEPTO.Total = 0
                End If
            Else
                ' Category "C" uses the Cp rate per effective day (DVIG − DAUS) if positive,
                ' otherwise the fixed Cc amount. If both are 0, Total is left unchanged.
                If (mTRABAJADOR.CategoriaFactor.Trim = "C") Then
                    If (gPARAMS02.PremioPuntualidadCp > 0) Then
                        mCONCEPTO.Total = mSALARIO_DIARIO_UMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf (gPARAMS02.PremioPuntualidadCc > 0) Then
                        mCONCEPTO.Total = gPARAMS02.PremioPuntualidadCc
                    End If
                Else
                    If (gPARAMS02.PremioPuntualidadSp > 0) Then
                        mCONCEPTO.Total = mSALARIO_DIARIO_UMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf (gPARAMS02.PremioPuntualidadSc > 0) Then
                        ' The Sc amount is prorated over 15 days. For example, Sc 300 with DVIG 15
                        ' and DAUS 0 gives 300, and with DAUS 3 it gives 240.
                        mCONCEPTO.Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    End If
                End If
                ' Clamps the computed amount to the ceiling. For example, 140 stays 140 under a
                ' 1500 ceiling.
                If mCONCEPTO.Total >= mVALUE_PREMIO_PUNTUALIDAD Then
                    mCONCEPTO.Total = mVALUE_PREMIO_PUNTUALIDAD
                End If
            End If
            ' Concept 40 is always fully taxable, whichever branch set Total.
            mCONCEPTO.Exento = 0
            mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
        Catch err As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & err.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 40B is either Cap1 when captured, or a fixed amount chosen by company "001" and
    ''' position key. Any positive net absence cancels the fixed amount. Workers matching no rule
    ''' keep their prior Total.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mTRAB = mTRABAJADOR
                If mCONCEPTOS.Item("40B").Capturado Then
                    mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                Else
                    ' Net absences are DAUS minus DIAST, floored at 0. For example, 2 − 3 gives 0,
                    ' so no cancellation.
                    Dim mFALT As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                    mFALT = IIf(mFALT < 0, 0, mFALT)
                    ' The position tests do not overlap: prefixes "188", "187" and "32", and the
                    ' exact keys "018332" and "0122187". At most one of these amounts is assigned.
                    If mTRAB.ClaveCompania.Trim = "001" And Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "188" Then
                        mCONCEPTOS.Item("40B").Total = 325
                    End If

                    If mTRAB.ClaveCompania.Trim = "001" And Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "187" Then
                        mCONCEPTOS.Item("40B").Total = 325
                    End If

                    If mTRAB.ClaveCompania.Trim = "001" And Mid(mTRAB.ClavePuesto.Trim, 1, 2) = "32" Then
                        mCONCEPTOS.Item("40B").Total = 400
                    End If

                    If mTRAB.ClaveCompania.Trim = "001" And mTRAB.ClavePuesto.Trim = "018332" Then
                        mCONCEPTOS.Item("40B").Total = 400
                    End If

                    If mTRAB.ClaveCompania.Trim = "001" And mTRAB.ClavePuesto.Trim = "0122187" Then
                        mCONCEPTOS.Item("40B").Total = 325
                    End If

                    ' Repeats the same set of position tests, so only workers who received a fixed
                    ' amount can have it zeroed by absences.
                    If mTRAB.ClaveCompania.Trim = "001" And (Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRAB.ClavePuesto.Trim, 1, 2) = "32" _
                        Or Mid(mTRAB.ClavePuesto.Trim, 1, 3) = "187" Or mTRAB.ClavePuesto.Trim = "018332" Or mTRAB.ClavePuesto.Trim = "0122187") Then

                        If mFALT > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0
                        End If
                    End If
                End If

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch Err As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & Err.Message)
        End Try
    End Function
#End Region

End Class
