' Computes one worker's payroll concepts for one period by reading and writing entries of a
' concept collection keyed by code strings such as "45", "PGR1", "IMP1" and "51". Each function
' takes the worker, the period and the current-period collection, and some also take the
' month-to-date accumulations (mANUALES). Results are written back into Total, Exento and Gravado
' of the same collection, so later functions read what earlier ones wrote. The perception
' functions add taxable amounts to PGR1 or PSGR, which the ISR functions read, so perceptions must
' run first. Captured values (Capturado, Cap1 to Cap3) override computed amounts, and each
' function catches its own exceptions and shows them in a message box.
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Windows.Forms
Imports LORVAVEX.DATOS
Imports LORVAVEX.Reportes
Imports LORVAVEX.ESPIRIT
Partial Public Class CLS_RENBERO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept 45 and its exempt part. The computed amount is capped by IntegradoBase, and
    ''' the exempt part is capped by a monthly ceiling that shrinks as EX49 accumulates over the
    ''' month's periods. It then writes 45, 49 and EX49, and adds the taxable remainder to PSGR.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                               ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim MAXSinCapt As Double
        Dim mSueDiarExento As Double
        Dim IntegradoBase As Double
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim lTRABAJADOR As CLS_TRABAJADORc, mDIAS As Double
        Try
            lCONCEPTOS = mCONCEPTOS : lTRABAJADOR = mTRABAJADOR : Dim lPERIO As CLS_PERIODO = mPERIODO
            Dim lMESACTUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
            '-- Obtiene Dias de pago --------------------
            mDIAS = lCONCEPTOS.ITEM("DVIG").Total + lCONCEPTOS.ITEM("DVAC").Total + lCONCEPTOS.ITEM("SEPD").Total + lCONCEPTOS.ITEM("DPEND").Total
            mDIAS = mDIAS - lCONCEPTOS.ITEM("DAUS").Total
            mDIAS = mDIAS + lCONCEPTOS.ITEM("DIASO").Total
            ' For a worker hired inside the period, the count is replaced by inclusive calendar
            ' days from the hire date to the period end, ignoring absences. For example, hired on
            ' the 10th with the period ending on the 15th: DateDiff gives 5, plus 1 gives 6.
            If lTRABAJADOR.FechaIngreso >= lPERIO.FechaInicial And lTRABAJADOR.FechaIngreso <= lPERIO.FechaFinal Then
                mDIAS = DateDiff(DateInterval.Day, lTRABAJADOR.FechaIngreso, lPERIO.FechaFinal) + 1
            End If
            '-- Acumulado --------------------------------------
            Dim mDIASacum As Double
            mDIASacum = lMESACTUAL.ITEM("DVIG").AcumuladoMensual + lMESACTUAL.ITEM("DVAC").AcumuladoMensual + lMESACTUAL.ITEM("SEPD").AcumuladoMensual + lMESACTUAL.ITEM("DPEND").AcumuladoMensual
            mDIASacum = mDIASacum - lMESACTUAL.ITEM("DAUS").AcumuladoMensual
            mDIASacum = mDIASacum + lMESACTUAL.ITEM("DIASO").AcumuladoMensual
            Dim mDiasMes As Integer = DateTime.DaysInMonth(Year(lPERIO.FechaInicial), Month(lPERIO.FechaInicial))
            ' Only the exact string "SI" selects UMA_Diario; any other value selects
            ' SalarioMinimoDf. IIf evaluates both parameters and returns Object, which is
            ' converted to Double here.
            Dim mSalarioBase As Double = IIf(lCONCEPTOS.ITEM("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' A separate flag picks the base for the exempt ceiling, so the cap base and the
            ' exempt base can differ.
            Dim mSalarioBaseExento As Double = IIf(mCONCEPTOS("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim MAXPeriodoCompleto As Double
            ' Cap for the non-captured amount: 15 days plus DPEND at the base. With base 100 and
            ' DPEND 0 it is 1500.
            IntegradoBase = mSalarioBase * (15 + lCONCEPTOS.ITEM("DPEND").Total)

            ' The monthly exempt ceiling is 30 days of the exempt base minus the EX49 exempt
            ' amount already accumulated this month. With base 100 and 1200 accumulated, 1800
            ' remain.
            MAXPeriodoCompleto = mSalarioBaseExento * 30
            MAXPeriodoCompleto = MAXPeriodoCompleto - lMESACTUAL.ITEM("EX49").AcumuladoMensual

            ' Floors the ceiling at zero, so once the month's ceiling is used up the exempt part
            ' is 0 rather than negative.
            If MAXPeriodoCompleto <= 0 Then MAXPeriodoCompleto = 0
            MAXSinCapt = 0
            ' On the captured path Cap1 becomes the total and is not limited by IntegradoBase;
            ' only the exempt part is capped. A zero Cap1 leaves MAXSinCapt at 0, so nothing is
            ' written.
            If lCONCEPTOS.ITEM("45").Capturado Then
                If lCONCEPTOS.ITEM("45").Cap1 <> 0 Then
                    MAXSinCapt = lCONCEPTOS.ITEM("45").Cap1
                Else
                    MAXSinCapt = 0
                End If
                If MAXSinCapt > MAXPeriodoCompleto Then
                    mSueDiarExento = MAXPeriodoCompleto
                Else
                    mSueDiarExento = MAXSinCapt
                End If
            Else
                'sueldo diario nomina
                If lTRABAJADOR.CategoriaFactor.Trim = "S" Then
                    If (lTRABAJADOR.ClaveCompania.Trim = "002") And (lTRABAJADOR.TipoFactor.Trim = "SPA") Then MAXSinCapt = 580
                    If (lTRABAJADOR.ClaveCompania.Trim = "002") And (lTRABAJADOR.TipoFactor.Trim = "SNA") Then MAXSinCapt = 625
                    MAXSinCapt = MAXSinCapt / mDiasMes * mDIAS
                Else
                    ' Other categories take a fraction (from ValesDespensaCp) of daily salary
                    ' times paid days. For example, 400 * 15 * 0.1 = 600.
                    Dim mDESCUENTO As Double = gPARAMS02.ValesDespensaCp
                    MAXSinCapt = lTRABAJADOR.SueldoDiario * mDIAS * mDESCUENTO
                End If
                ' The computed amount is capped first, and then the exempt part becomes the
                ' smaller of the amount and the remaining monthly ceiling.
                If MAXSinCapt > IntegradoBase Then MAXSinCapt = IntegradoBase
                If MAXSinCapt > MAXPeriodoCompleto Then
                    mSueDiarExento = MAXPeriodoCompleto
                Else
                    mSueDiarExento = MAXSinCapt
                End If
            End If

            ' When the amount is zero or negative, nothing is written, so 45, 49, EX49 and PSGR
            ' keep their prior values.
            If MAXSinCapt > 0 Then
                lCONCEPTOS.ITEM("45").Total = MAXSinCapt
                lCONCEPTOS.ITEM("45").Exento = mSueDiarExento
                lCONCEPTOS.ITEM("49").Total = mSueDiarExento
                lCONCEPTOS.ITEM("EX49").Total = mSueDiarExento
                ' Only the taxable part (Total - Exento) is added to PSGR, which d_51_ISPT_
                ' includes in its taxable base. Because it adds rather than assigns, each call
                ' adds again.
                lCONCEPTOS.ITEM("PSGR").Total += lCONCEPTOS.ITEM("45").Total - lCONCEPTOS.ITEM("45").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 45A as fully taxable. It starts from zero, takes Cap1 when captured or a
    ''' salary fraction for category "C", and caps the result at the selected daily base times paid
    ''' days. Other categories without a capture end at 0. It does not add to PGR1 or PSGR.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim lMESACTUAL As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim lPERIO As CLS_PERIODO = mPERIODO
            ' Resetting first makes the uncaptured, non-"C" case end at 0 instead of keeping a
            ' prior total.
            lCONCEPTOS.ITEM("45A").Total = 0
            lTRABAJADOR.LoadKardexBasico()
            Dim mDiasMes As Double = DateTime.DaysInMonth(Year(lPERIO.FechaInicial), Month(lPERIO.FechaInicial))
            Dim mDIAS As Double
            mDIAS = lCONCEPTOS.ITEM("DVIG").Total + lCONCEPTOS.ITEM("DVAC").Total + lCONCEPTOS.ITEM("SEPD").Total + lCONCEPTOS.ITEM("DPEND").Total
            ' Subtracting (DAUS - DIASO) nets to adding DIASO, giving the same paid-day count as
            ' in p_45_ValesDespensa.
            mDIAS = mDIAS - (lCONCEPTOS.ITEM("DAUS").Total - lCONCEPTOS.ITEM("DIASO").Total)
            Dim mDIASacum As Double
            mDIASacum = lMESACTUAL.ITEM("DVIG").AcumuladoMensual + lMESACTUAL.ITEM("DVAC").AcumuladoMensual + lMESACTUAL.ITEM("SEPD").AcumuladoMensual + lMESACTUAL.ITEM("DPEND").AcumuladoMensual
            mDIASacum = mDIASacum - (lMESACTUAL.ITEM("DAUS").AcumuladoMensual + lMESACTUAL.ITEM("DIASO").AcumuladoMensual)
            ' Cap = daily base times paid days. With base 100 and 14 days it is 1400.
            Dim mSalarioBase As Double = CDbl(IIf(lCONCEPTOS.ITEM("45A").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * mDIAS
            If lCONCEPTOS.ITEM("45A").Capturado Then
                lCONCEPTOS.ITEM("45A").Total = lCONCEPTOS.ITEM("45A").Cap1
            ElseIf lTRABAJADOR.CategoriaFactor.Trim = "C" Then
                ' A tenth of daily salary times days. For example, 400 * 14 * 0.1 = 560, which
                ' stays under a 1400 cap.
                lCONCEPTOS.ITEM("45A").Total = lTRABAJADOR.SueldoDiario * mDIAS * 0.1
            End If
            ' The cap also applies to a captured amount.
            If lCONCEPTOS.ITEM("45A").Total > mSalarioBase Then lCONCEPTOS.ITEM("45A").Total = mSalarioBase
            lCONCEPTOS.ITEM("45A").Exento = 0
            lCONCEPTOS.ITEM("45A").Gravado = lCONCEPTOS.ITEM("45A").Total - lCONCEPTOS.ITEM("45A").Exento
        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 46 from the first non-zero captured field, then splits it into exempt and
    ''' taxable by the mode in gPARAMS02.Subsidio_Incap. Mode 1 makes it all taxable and mode 2 all
    ''' exempt. Any other non-zero mode sets Total but leaves Exento and Gravado as they were.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim lTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            ' Mode 0 returns before the concept is touched, so its prior values remain.
            If gPARAMS02.Subsidio_Incap = 0 Then Exit Function
            ' Cap1 scales 0.4 of daily salary (400 * 0.4 * 3 = 480), Cap2 scales the full daily
            ' salary, and Cap3 is taken as an amount. When all are zero, Total keeps its prior
            ' value.
            If lCONCEPTOS.ITEM("46").Cap1 <> 0 Then
                lCONCEPTOS.ITEM("46").Total = lTRABAJADOR.SueldoDiario * 0.4 * lCONCEPTOS.ITEM("46").Cap1
            ElseIf lCONCEPTOS.ITEM("46").Cap2 <> 0 Then
                lCONCEPTOS.ITEM("46").Total = lTRABAJADOR.SueldoDiario * lCONCEPTOS.ITEM("46").Cap2
            ElseIf lCONCEPTOS.ITEM("46").Cap3 <> 0 Then
                lCONCEPTOS.ITEM("46").Total = lCONCEPTOS.ITEM("46").Cap3
            End If
            If gPARAMS02.Subsidio_Incap = 1 Then
                lCONCEPTOS.ITEM("46").Exento = 0
                lCONCEPTOS.ITEM("46").Gravado = lCONCEPTOS.ITEM("46").Total
            End If
            If gPARAMS02.Subsidio_Incap = 2 Then
                lCONCEPTOS.ITEM("46").Exento = lCONCEPTOS.ITEM("46").Total
                lCONCEPTOS.ITEM("46").Gravado = 0
            End If
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 as concept 50's total, keeping the prior
    ''' total when all are zero. It then adds that total to PGR1 and marks it fully taxable.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.ITEM("50").Cap1 <> 0 Then
                lCONCEPTOS.ITEM("50").Total = lCONCEPTOS.ITEM("50").Cap1
            ElseIf lCONCEPTOS.ITEM("50").Cap2 <> 0 Then
                lCONCEPTOS.ITEM("50").Total = lCONCEPTOS.ITEM("50").Cap2
            ElseIf lCONCEPTOS.ITEM("50").Cap3 <> 0 Then
                lCONCEPTOS.ITEM("50").Total = lCONCEPTOS.ITEM("50").Cap3
            End If
            ' PGR1 is the taxable base read by the ISR functions. Because this adds rather than
            ' assigns, each call adds the total again.
            lCONCEPTOS.ITEM("PGR1").Total += lCONCEPTOS.ITEM("50").Total
            lCONCEPTOS.ITEM("50").Exento = 0
            lCONCEPTOS.ITEM("50").Gravado = lCONCEPTOS.ITEM("50").Total - lCONCEPTOS.ITEM("50").Exento
        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_50_AJUSTE_SUELDOS_NETOS_, for concept 56B: first non-zero capture becomes
    ''' the total, it is added to PGR1, and it is fully taxable.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                               ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                               ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.ITEM("56B").Cap1 <> 0 Then
                lCONCEPTOS.ITEM("56B").Total = lCONCEPTOS.ITEM("56B").Cap1
            ElseIf lCONCEPTOS.ITEM("56B").Cap2 <> 0 Then
                lCONCEPTOS.ITEM("56B").Total = lCONCEPTOS.ITEM("56B").Cap2
            ElseIf lCONCEPTOS.ITEM("56B").Cap3 <> 0 Then
                lCONCEPTOS.ITEM("56B").Total = lCONCEPTOS.ITEM("56B").Cap3
            End If
            lCONCEPTOS.ITEM("PGR1").Total += lCONCEPTOS.ITEM("56B").Total
            lCONCEPTOS.ITEM("56B").Exento = 0
            lCONCEPTOS.ITEM("56B").Gravado = lCONCEPTOS.ITEM("56B").Total - lCONCEPTOS.ITEM("56B").Exento
        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When concept 890Z is captured, Cap1 replaces its total; otherwise it is untouched. No exempt
    ''' or taxable split or accumulator is updated.
    ''' </summary>
    Public Function p_890Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.ITEM("890Z").Capturado Then lCONCEPTOS.ITEM("890Z").Total = lCONCEPTOS.ITEM("890Z").Cap1
        Catch ex As Exception
            MessageBox.Show("p_890Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_890Z_AJUSTE_, for deduction 590Z: a captured Cap1 replaces the total, and nothing
    ''' else changes.
    ''' </summary>
    Public Function d_590Z_AJUSTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            If lCONCEPTOS.ITEM("590Z").Capturado Then lCONCEPTOS.ITEM("590Z").Total = lCONCEPTOS.ITEM("590Z").Cap1
        Catch ex As Exception
            MessageBox.Show("d_590Z_AJUSTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes deduction 51B as extra tax on items flagged Reglamento 86 (08A, 31 net of EX31, and
    ''' 31A). Each item is turned into a monthly share (T1 / 365 * 30.4) and added to 30 days of
    ''' salary. The tax is recalculated, and the increase over the base-only tax, divided by the
    ''' share, gives an average rate applied to the whole item. For example, T1 = 3650 gives a share
    ''' of 304; a tax increase of 30 gives a rate of about 0.0987 and a tax of about 360.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lImpuestos1 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim lImpuestos2 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Dim lImpuestos3 As CLS_IMPUESTOS = New CLS_IMPUESTOS
        Try
            Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim mDays As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim mSUELDO_ABASE As Double = mTRABAJADOR.SueldoDiario * 30
            Dim T1 As Double, T2 As Double, DIAS As Double, ISRDifencia As Double, TasaPromd4 As Double, TasaPromn4 As Double
            Dim mIMPUESTO1 As Double = 0
            ' Base-only tax, computed once and used as the baseline for all three items.
            ' lImpuestos2 is recalculated before each read.
            lImpuestos1.CalculoReglamento113SinSubsEmp_(mSUELDO_ABASE)
            ' A captured 51B bypasses the whole calculation.
            If lCONCEPTOS.ITEM("51B").Capturado Then
                lCONCEPTOS.ITEM("51B").Total = lCONCEPTOS.ITEM("51B").Cap1
            Else
                Dim mIMPUESTO2 As Double = 0
                If lCONCEPTOS.ITEM("08A").Reglamento = 86 Then
                    T1 = (lCONCEPTOS.ITEM("08A").Total)
                    DIAS = (T1 / 365) * 30.4
                    T2 = mSUELDO_ABASE + DIAS
                    lImpuestos2.CalculoReglamento113SinSubsEmp_(T2)
                    ISRDifencia = (lImpuestos2.ISPT - lImpuestos1.ISPT)
                    ' The zero check avoids dividing by zero when the item total is 0.
                    If DIAS <> 0 Then
                        TasaPromd4 = ISRDifencia / DIAS
                        mIMPUESTO2 = T1 * TasaPromd4
                    Else
                        mIMPUESTO2 = 0
                    End If
                Else
                    mIMPUESTO2 = 0
                End If
                If lCONCEPTOS.ITEM("31").Reglamento = 86 Then
                    T1 = (lCONCEPTOS.ITEM("31").Total - lCONCEPTOS.ITEM("EX31").Total)
                    DIAS = (T1 / 365) * 30.4
                    T2 = mSUELDO_ABASE + DIAS
                    lImpuestos2.CalculoReglamento113SinSubsEmp_(T2)
                    ISRDifencia = (lImpuestos2.ISPT - lImpuestos1.ISPT)
                    If DIAS <> 0 Then
                        TasaPromn4 = ISRDifencia / DIAS
                        mIMPUESTO1 = mIMPUESTO1 + (T1 * TasaPromn4)
                    Else
                        mIMPUESTO1 = mIMPUESTO1 + 0
                    End If
                Else
                    mIMPUESTO1 = mIMPUESTO1 + 0
                End If
                If lCONCEPTOS.ITEM("31A").Reglamento = 86 Then
                    T1 = (lCONCEPTOS.ITEM("31A").Total)
                    DIAS = (T1 / 365) * 30.4
                    T2 = mSUELDO_ABASE + DIAS
                    lImpuestos2.CalculoReglamento113SinSubsEmp_(T2)
                    ISRDifencia = (lImpuestos2.ISPT - lImpuestos1.ISPT)
                    If DIAS <> 0 Then
                        TasaPromn4 = ISRDifencia / DIAS
                        mIMPUESTO1 = mIMPUESTO1 + (T1 * TasaPromn4)
                    Else
                        mIMPUESTO1 = mIMPUESTO1 + 0
                    End If
                Else
                    mIMPUESTO1 = mIMPUESTO1 + 0
                End If
                lCONCEPTOS.ITEM("51B").Total = mIMPUESTO1 + mIMPUESTO2
                ' Clamps a negative result to 0.
                If lCONCEPTOS.ITEM("51B").Total < 0 Then lCONCEPTOS.ITEM("51B").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51x_REGLAMENTO_86_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Delegates to CalculaISRNominaSegunTabla with the same arguments and shows any exception in a
    ''' message box. Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            CalculaISRNominaSegunTabla(mTRABAJADOR, mPERIODO, mCONCEPTOS)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SegunTabla : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Monthly ISR with projection. It adds month-to-date and current PGR1 and PSGR, and before
    ''' month end projects that sum to DiasProyecta days. It takes tax from table 113 and credit
    ''' from table 115, then scales them back to this period. At month end it instead subtracts what
    ''' was already accumulated. The net goes to 51 when positive or 51A when negative, followed by
    ''' month-end corrections and captured overrides.
    ''' </summary>
    Public Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            Dim lPERIO As CLS_PERIODO = mPERIODO
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mIMpuesto As Double
            Dim mSUBSIDIO As Double
            Dim mBaseGravada As Double
            Dim lImp As CLS_TABLAS_IMPUESTOS, lSub As CLS_TABLAS_IMPUESTOS, lCred As CLS_TABLAS_IMPUESTOS
            Dim mDIAS As Double, mDIASacum As Double
            Dim DiasProyecta As Double = gPARAMS02.DiasProyecta
            ' Paid days here are DVIG + SEPD + DPEND + DVAC + DIASC - DAUS.
            mDIAS = lCONCEPTOS.ITEM("DVIG").Total + lCONCEPTOS.ITEM("SEPD").Total + lCONCEPTOS.ITEM("DPEND").Total + lCONCEPTOS.ITEM("DVAC").Total + lCONCEPTOS.ITEM("DIASC").Total
            mDIAS = mDIAS - lCONCEPTOS.ITEM("DAUS").Total
            mDIASacum = lANUALES.ITEM("DVIG").AcumuladoMensual + lANUALES.ITEM("SEPD").AcumuladoMensual + lANUALES.ITEM("DPEND").AcumuladoMensual + lANUALES.ITEM("DVAC").AcumuladoMensual + lANUALES.ITEM("DIASC").AcumuladoMensual
            mDIASacum = mDIASacum - lANUALES.ITEM("DAUS").AcumuladoMensual
            ' With no current taxable perception, IMP1, SUBS and CRED are zeroed.
            If lCONCEPTOS.ITEM("PGR1").Total + lCONCEPTOS.ITEM("PSGR").Total > 0 Then
                If lPERIO.IsMesFin Then
                    mBaseGravada = IIf(mDIAS > 0, (lANUALES.ITEM("PGR1").AcumuladoMensual + lCONCEPTOS.ITEM("PGR1").Total + lANUALES.ITEM("PSGR").AcumuladoMensual + lCONCEPTOS.ITEM("PSGR").Total), 0)
                Else
                    ' Projection example: 7500 earned over 15 days with DiasProyecta 30.4 gives
                    ' 7500 / 15 * 30.4 = 15200.
                    mBaseGravada = IIf(mDIAS > 0, (lANUALES.ITEM("PGR1").AcumuladoMensual + lCONCEPTOS.ITEM("PGR1").Total + lANUALES.ITEM("PSGR").AcumuladoMensual + lCONCEPTOS.ITEM("PSGR").Total) / mDIAS * DiasProyecta, 0)
                End If
                If lCONCEPTOS.ITEM("PGR1").Cap1 <> 0 Then
                    lCONCEPTOS.ITEM("PGR1").Total = lCONCEPTOS.ITEM("PGR1").Cap1
                    mBaseGravada = lCONCEPTOS.ITEM("PGR1").Total
                ElseIf lCONCEPTOS.ITEM("PGR1").Cap2 <> 0 Then
                    lCONCEPTOS.ITEM("PGR1").Total = lCONCEPTOS.ITEM("PGR1").Cap2
                    mBaseGravada = lCONCEPTOS.ITEM("PGR1").Total
                ElseIf lCONCEPTOS.ITEM("PGR1").Cap3 <> 0 Then
                    lCONCEPTOS.ITEM("PGR1").Total = lCONCEPTOS.ITEM("PGR1").Cap3
                    mBaseGravada = lCONCEPTOS.ITEM("PGR1").Total
                End If
                lImp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravada)
                lSub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravada)
                lCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravada)
                LimiteInferior = lImp.LimiteInferior
                CuotaFija = lImp.CuotaFija
                ' The table stores the marginal rate as a percentage.
                Excedente = lImp.Excedente / 100
                ' For example, base 15200, LimiteInferior 10000, Excedente 20 and CuotaFija 500
                ' give 5200 * 0.2 + 500 = 1540.
                mIMpuesto = ((mBaseGravada - LimiteInferior) * Excedente) + CuotaFija
                'Si son todos los Dias calcula la diferencia
                If lPERIO.IsMesFin Then
                    mIMpuesto -= lANUALES.ITEM("IMP1").AcumuladoMensual
                Else
                    ' Scales the projected monthly tax back to this period: 1540 / 30.4 * 15 ≈
                    ' 759.9.
                    mIMpuesto = mIMpuesto / DiasProyecta * mDIAS
                End If
                lCONCEPTOS.ITEM("IMP1").Total = mIMpuesto
                If lCONCEPTOS.ITEM("IMP1").Capturado Then
                    lCONCEPTOS.ITEM("IMP1").Total = lCONCEPTOS.ITEM("IMP1").Cap1
                End If
                ' SUBS is always zeroed here; the credit is carried in CRED.
                lCONCEPTOS.ITEM("SUBS").Total = 0
                mSUBSIDIO = lCred.CuotaFija
                If lPERIO.IsMesFin Then
                    mSUBSIDIO = mSUBSIDIO - lANUALES.ITEM("CRED").AcumuladoMensual
                    ' At month end the remaining monthly credit is prorated by paid days over
                    ' lPERIO.Dias.
                    mSUBSIDIO = mSUBSIDIO / lPERIO.Dias * mDIAS
                Else
                    mSUBSIDIO = mSUBSIDIO / DiasProyecta * mDIAS
                End If
                lCONCEPTOS.ITEM("CRED").Total = mSUBSIDIO
                If lCONCEPTOS.ITEM("CRED").Capturado Then
                    lCONCEPTOS.ITEM("CRED").Total = lCONCEPTOS.ITEM("CRED").Cap1
                End If
            Else
                lCONCEPTOS.ITEM("IMP1").Total = 0
                lCONCEPTOS.ITEM("SUBS").Total = 0
                lCONCEPTOS.ITEM("CRED").Total = 0
            End If
            Dim mImpuestoRetProv As Double
            ' For example, IMP1 760 and CRED 200 put 560 in 51; IMP1 100 and CRED 300 put -200 in
            ' 51A. A net of exactly 0 writes neither.
            mImpuestoRetProv = lCONCEPTOS.ITEM("IMP1").Total - lCONCEPTOS.ITEM("CRED").Total
            If mImpuestoRetProv > 0 Then
                lCONCEPTOS.ITEM("51").Total = mImpuestoRetProv
                lCONCEPTOS.ITEM("51A").Total = 0
            ElseIf mImpuestoRetProv < 0 Then
                lCONCEPTOS.ITEM("51").Total = 0
                lCONCEPTOS.ITEM("51A").Total = mImpuestoRetProv
            End If
            ' Month-end correction when there are perceptions. The day count combines current and
            ' month-to-date DVIG, SEPD, DPEND and DVAC, minus DAUS and the absolute value of
            ' DINCAP.
            If lPERIO.IsMesFin And lCONCEPTOS.ITEM("PERC").Total > 0 Then
                Dim lDIAS As Integer = DateTime.DaysInMonth(Year(lPERIO.FechaInicial), Month(lPERIO.FechaInicial))
                Dim mDiasIncap As Double = 0
                mDiasIncap += lCONCEPTOS.ITEM("DVIG").Total + lCONCEPTOS.ITEM("SEPD").Total + lCONCEPTOS.ITEM("DPEND").Total + lCONCEPTOS.ITEM("DVAC").Total
                mDiasIncap = mDiasIncap - (lCONCEPTOS.ITEM("DAUS").Total + IIf(lCONCEPTOS.ITEM("DINCAP").Total < 0, lCONCEPTOS.ITEM("DINCAP").Total * -1, lCONCEPTOS.ITEM("DINCAP").Total))
                mDiasIncap += lANUALES.ITEM("DVIG").AcumuladoMensual + lANUALES.ITEM("SEPD").AcumuladoMensual + lANUALES.ITEM("DPEND").AcumuladoMensual + lANUALES.ITEM("DVAC").AcumuladoMensual
                mDiasIncap = mDiasIncap - (lANUALES.ITEM("DAUS").AcumuladoMensual + IIf(lANUALES.ITEM("DINCAP").AcumuladoMensual < 0, lANUALES.ITEM("DINCAP").AcumuladoMensual * -1, lANUALES.ITEM("DINCAP").AcumuladoMensual))
                ' When the month-end difference leaves IMP1 negative and the worker allows ISR
                ' refunds, the refund goes to 800. 51A becomes the credit prorated by those days
                ' over the calendar month: CRED 300, a 30-day month and 28 days give -280.
                If lTRABAJADOR.Aplica_Dev_ISR And lCONCEPTOS.ITEM("IMP1").Total < 0 Then
                    lCONCEPTOS.ITEM("800").Total = lCONCEPTOS.ITEM("IMP1").Total * -1
                    lCONCEPTOS.ITEM("51").Total = 0
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("CRED").Total / lDIAS * mDiasIncap * -1
                    If lCONCEPTOS.ITEM("PERC").Total <= 0 Then
                        lCONCEPTOS.ITEM("IMP1").Total = 0
                        lCONCEPTOS.ITEM("CRED").Total = 0
                        lCONCEPTOS.ITEM("800").Total = 0
                    End If
                ElseIf Not lTRABAJADOR.Aplica_Dev_ISR And lCONCEPTOS.ITEM("IMP1").Total < 0 Then
                    lCONCEPTOS.ITEM("IMP1").Total = 0
                    lCONCEPTOS.ITEM("CRED").Total = 0
                    lCONCEPTOS.ITEM("51").Total = 0
                    lCONCEPTOS.ITEM("51A").Total = 0
                End If
            End If
            ' Captured overrides run last. If both 51 and 51A are captured, 51A wins because it is
            ' checked after 51.
            If lCONCEPTOS.ITEM("51").Capturado Then
                lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap1
                lCONCEPTOS.ITEM("51A").Total = 0
            End If
            If lCONCEPTOS.ITEM("51A").Capturado Then
                lCONCEPTOS.ITEM("51").Total = 0
                lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap1
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' ISR projected by periods. It adds this period's PGR1, multiplied by the periods left in the
    ''' month, to month-to-date PGR1. It then takes the monthly tax and credit from the tables,
    ''' subtracts what was already accumulated, and spreads the rest evenly over the remaining
    ''' periods. PSGR is not included here.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Dim lCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim LimiteInferior As Double
        Dim CuotaFija As Double
        Dim Excedente As Double
        Dim lTRABAJADOR As CLS_TRABAJADORc
        Try
            lTRABAJADOR = mTRABAJADOR
            lCONCEPTOS = mCONCEPTOS
            Dim lPERIO As CLS_PERIODO = mPERIODO
            Dim lANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim mIMpuesto As Double
            Dim mSUBSIDIO As Double
            Dim mBaseGravada As Double
            Dim lImp As CLS_TABLAS_IMPUESTOS
            Dim lSub As CLS_TABLAS_IMPUESTOS
            Dim lCred As CLS_TABLAS_IMPUESTOS

            ' Periods remaining, counting this one, never below 1. With 2 periods in the month and
            ' the first current, Secuencias = 2.
            Dim Secuencias As Int32 = (lPERIO.SecuenciasMes - lPERIO.SecuenciaActual) + 1
            If Secuencias <= 0 Then Secuencias = 1

            ' A captured PGR1 becomes the monthly base directly, with no multiplication or
            ' accumulation.
            If lCONCEPTOS.ITEM("PGR1").Capturado Then
                lCONCEPTOS.ITEM("PGR1").Total = lCONCEPTOS.ITEM("PGR1").Cap1
                mBaseGravada = lCONCEPTOS.ITEM("PGR1").Total
            Else
                ' For example, PGR1 7500 with Secuencias 2 and nothing accumulated gives a base of
                ' 15000.
                mBaseGravada = lCONCEPTOS.ITEM("PGR1").Total * Secuencias + lANUALES.ITEM("PGR1").AcumuladoMensual
            End If

            ' The check reads PGR1.Total after any capture, so a captured zero or negative base
            ' zeroes the tax.
            If lCONCEPTOS.ITEM("PGR1").Total > 0 Then
                lImp = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mBaseGravada)
                lSub = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mBaseGravada)
                lCred = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mBaseGravada)

                If lCONCEPTOS.ITEM("IMP1").Capturado Then
                    lCONCEPTOS.ITEM("IMP1").Total = lCONCEPTOS.ITEM("IMP1").Cap1
                Else
                    LimiteInferior = lImp.LimiteInferior
                    CuotaFija = lImp.CuotaFija
                    Excedente = lImp.Excedente / 100
                    mIMpuesto = ((mBaseGravada - LimiteInferior) * Excedente) + CuotaFija

                    lCONCEPTOS.ITEM("IMP1").Total = mIMpuesto - lANUALES.ITEM("IMP1").AcumuladoMensual
                End If

                If lCONCEPTOS.ITEM("CRED").Capturado Then
                    lCONCEPTOS.ITEM("CRED").Total = lCONCEPTOS.ITEM("CRED").Cap1
                Else
                    mSUBSIDIO = lCred.CuotaFija
                    lCONCEPTOS.ITEM("CRED").Total = mSUBSIDIO - lANUALES.ITEM("CRED").AcumuladoMensual
                End If
                ' The division also applies to captured IMP1 and CRED, so captured values act as
                ' remaining monthly amounts. For example, a tax of 1500 gives 750 now; next
                ' period, 1500 - 750 over 1 period gives 750 again.
                lCONCEPTOS.ITEM("IMP1").Total = lCONCEPTOS.ITEM("IMP1").Total / Secuencias
                lCONCEPTOS.ITEM("CRED").Total = lCONCEPTOS.ITEM("CRED").Total / Secuencias

            Else
                lCONCEPTOS.ITEM("IMP1").Total = 0
                lCONCEPTOS.ITEM("CRED").Total = 0
                lCONCEPTOS.ITEM("SUBS").Total = 0
            End If
            Dim mImpuestoRetProv As Double
            mImpuestoRetProv = lCONCEPTOS.ITEM("IMP1").Total - lCONCEPTOS.ITEM("CRED").Total
            If mImpuestoRetProv > 0 Then
                lCONCEPTOS.ITEM("51").Total = mImpuestoRetProv
                lCONCEPTOS.ITEM("51A").Total = 0
            ElseIf mImpuestoRetProv < 0 Then
                lCONCEPTOS.ITEM("51").Total = 0
                lCONCEPTOS.ITEM("51A").Total = mImpuestoRetProv
            End If
            ' For captured 51 or 51A, the first non-zero of Cap1 to Cap3 wins and the other
            ' concept is zeroed. 51A is checked last, so it prevails when both are captured.
            If lCONCEPTOS.ITEM("51").Capturado Then
                If lCONCEPTOS.ITEM("51").Cap1 <> 0 Then
                    lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap1
                ElseIf lCONCEPTOS.ITEM("51").Cap2 <> 0 Then
                    lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap2
                ElseIf lCONCEPTOS.ITEM("51").Cap3 <> 0 Then
                    lCONCEPTOS.ITEM("51").Total = lCONCEPTOS.ITEM("51").Cap3
                End If
                lCONCEPTOS.ITEM("51A").Total = 0
            End If
            If lCONCEPTOS.ITEM("51A").Capturado Then
                If lCONCEPTOS.ITEM("51A").Cap1 <> 0 Then
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap1
                ElseIf lCONCEPTOS.ITEM("51A").Cap2 <> 0 Then
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap2
                ElseIf lCONCEPTOS.ITEM("51A").Cap3 <> 0 Then
                    lCONCEPTOS.ITEM("51A").Total = lCONCEPTOS.ITEM("51A").Cap3
                End If
                lCONCEPTOS.ITEM("51").Total = 0
            End If
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & lTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Delegates to CalculaISRNominaIncisoCMixto, passing Operacion through unchanged, and shows
    ''' any exception in a message box. Overridable, so a derived class can replace it.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String) As Object
        Try
            CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function

End Class
