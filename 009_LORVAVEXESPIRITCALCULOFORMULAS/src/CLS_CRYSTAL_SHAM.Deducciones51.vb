' Computes payroll tax, subsidy and credit deduction concepts (51, 51A–51J, IMP1, SUBS, SUBN,
' CRED, 800, 890Z, 590Z) by reading and writing Totals in the shared concept collection keyed by
' code. None of the functions declares a return type, so results travel only through that
' collection. Many concepts let a captured amount replace the computed Total, taking the first
' nonzero of Cap1, Cap2, Cap3. Call order matters: 51F reads 51J's Total, and REGLAMENTO_86 zeroes
' totals that d_51_ISPT_SA_ writes. Each method catches its own exceptions and shows a message
' box, so writes made before a failure stay in the collection.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CALCULO.LOGICA
Imports LORVAVEX.ESPIRIT.MODEL

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO
#Region "Impuestos 2022"

    ''' <summary>
    ''' Projects the period's PGR1 income to a month, applies the three tables at the monthly level,
    ''' then scales each result back by DiasPagados/Dias. Example: PGR1 6000, DNOM 15, DPEND 0 gives
    ''' 6000/15*30.4166 = 12166.64 monthly. The net of IMP1 minus SUBS and CRED is split into 51
    ''' when positive or 51A when not.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vTRABAJADOR As CLS_TRABAJADORc
        Try
            ' Assigned first so the Catch block can report the worker's Clave.
            vTRABAJADOR = mTRABAJADOR

            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim DiasPagados, TotalPercepcionMensual As Double

            Dim Linf, CuotaF, TipoE, ISPT As Double
            Dim LinfSub, CuotaFSub, TipoESub, Subsidio As Double
            Dim Credito As Double
            Dim Dias As Double = gPARAMS02.DiasProyecta

            ' The same 30.4166 is used to scale up and to scale back, so each period amount is the
            ' monthly figure times DiasPagados/30.4166.
            Dias = 30.4166
            ' If DNOM plus DPEND is zero, Double division gives NaN or infinity instead of
            ' raising, so the projection is set to zero before the table lookups below.
            DiasPagados = vCONCEPTOS("DNOM").Total + vCONCEPTOS("DPEND").Total
            ' Computed from the stored Total first; each branch below recomputes it when a
            ' captured amount replaces PGR1.
            TotalPercepcionMensual = vCONCEPTOS("PGR1").Total / DiasPagados * Dias
            ' The first nonzero capture overwrites PGR1's Total in the shared collection, so later
            ' readers of PGR1 see the captured figure; unlike IMP1 and 51 there is no Capturado
            ' check here.
            If vCONCEPTOS("PGR1").Cap1 <> 0 Then 'MENSUAL CONTINUO DE LA QUINCENA
                vCONCEPTOS("PGR1").Total = vCONCEPTOS("PGR1").Cap1
                TotalPercepcionMensual = vCONCEPTOS("PGR1").Total / DiasPagados * Dias
            ElseIf vCONCEPTOS("PGR1").Cap2 <> 0 Then 'MENSUAL DE LA SEMANAL
                vCONCEPTOS("PGR1").Total = vCONCEPTOS("PGR1").Cap2
                TotalPercepcionMensual = vCONCEPTOS("PGR1").Total / DiasPagados * Dias
            ElseIf vCONCEPTOS("PGR1").Cap3 <> 0 Then 'MENSUAL QUINCENAL 
                vCONCEPTOS("PGR1").Total = vCONCEPTOS("PGR1").Cap3
                TotalPercepcionMensual = vCONCEPTOS("PGR1").Total / DiasPagados * Dias
            End If
            If DiasPagados = 0 Then
                TotalPercepcionMensual = 0
            End If

            ' All three lookups use the same monthly figure; below, MTI drives the tax, MTIS the
            ' subsidy and MTIC only supplies the credit's CuotaFija.
            Dim MTI As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(TotalPercepcionMensual)
            Dim MTIS As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(TotalPercepcionMensual)
            Dim MTIC As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(TotalPercepcionMensual)


            Linf = MTI.LimiteInferior
            CuotaF = MTI.CuotaFija
            TipoE = MTI.Excedente / 100
            ' Bracket tax: the excess over the lower limit times the percentage, plus the fixed
            ' fee. Example: 12166.64 with Linf 10000 and Excedente 20 gives 2166.64*0.2 + CuotaF.
            ISPT = (TotalPercepcionMensual - Linf) * TipoE + CuotaF

            ' Scales the monthly tax back to the period; with 15 paid days this is
            ' ISPT/30.4166*15.
            vCONCEPTOS("IMP1").Total = ISPT / Dias * DiasPagados
            ' IMP1 is overridden only when flagged Capturado, and the net below then uses the
            ' captured value.
            If vCONCEPTOS("IMP1").Capturado Then
                If vCONCEPTOS("IMP1").Cap1 <> 0 Then 'MENSUAL CONTINUO DE LA QUINCENA
                    vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Cap1
                ElseIf vCONCEPTOS("IMP1").Cap2 <> 0 Then 'MENSUAL DE LA SEMANAL
                    vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Cap2
                ElseIf vCONCEPTOS("IMP1").Cap3 <> 0 Then 'MENSUAL QUINCENAL 
                    vCONCEPTOS("IMP1").Total = vCONCEPTOS("IMP1").Cap3
                End If
            End If

            LinfSub = MTIS.LimiteInferior
            CuotaFSub = MTIS.CuotaFija
            TipoESub = MTIS.Excedente / 100
            ' Subsidy excess is multiplied by both TipoE (from MTI) and TipoESub, the fixed fee is
            ' added, and the sum is scaled by gPARAMS02.FactorSubcidio.
            Subsidio = ((TotalPercepcionMensual - LinfSub) * TipoE * TipoESub + CuotaFSub) * gPARAMS02.FactorSubcidio

            vCONCEPTOS("SUBS").Total = Subsidio / Dias * DiasPagados
            ' SUBN holds the part of the unfactored amount that Subsidio does not keep. Example:
            ' unfactored 100 and factor 0.8 give Subsidio 80 and SUBN 20 before scaling to the
            ' period.
            vCONCEPTOS("SUBN").Total = ((TotalPercepcionMensual - LinfSub) * TipoE * TipoESub + CuotaFSub - Subsidio) / Dias * DiasPagados

            ' The credit takes only the fixed fee of the MTIC bracket; no excess or rate is
            ' applied.
            Credito = MTIC.CuotaFija

            vCONCEPTOS("CRED").Total = Credito / Dias * DiasPagados
            ' CRED is overridden by any nonzero capture without checking Capturado.
            If vCONCEPTOS("CRED").Cap1 <> 0 Then 'MENSUAL CONTINUO DE LA QUINCENA
                vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Cap1
            ElseIf vCONCEPTOS("CRED").Cap2 <> 0 Then 'MENSUAL DE LA SEMANAL
                vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Cap2
            ElseIf vCONCEPTOS("CRED").Cap3 <> 0 Then 'MENSUAL QUINCENAL 
                vCONCEPTOS("CRED").Total = vCONCEPTOS("CRED").Cap3
            End If

            ' Uses the Totals after overrides, so a captured IMP1 or CRED feeds the net, while
            ' SUBS is never overridden here.
            Dim mCALCULO As Double = vCONCEPTOS("IMP1").Total - (vCONCEPTOS("SUBS").Total + vCONCEPTOS("CRED").Total)
            ' A net of exactly zero takes the Else branch, leaving both 51 and 51A at zero.
            If mCALCULO > 0 Then
                vCONCEPTOS("51").Total = mCALCULO
                vCONCEPTOS("51A").Total = 0
            Else
                vCONCEPTOS("51").Total = 0
                ' 51A keeps the negative sign of the net.
                vCONCEPTOS("51A").Total = mCALCULO
            End If
            ' The override of 51 happens after the split and does not change 51A.
            If vCONCEPTOS("51").Capturado Then
                If vCONCEPTOS("51").Cap1 <> 0 Then 'MENSUAL CONTINUO DE LA QUINCENA
                    vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap1
                ElseIf vCONCEPTOS("51").Cap2 <> 0 Then 'MENSUAL DE LA SEMANAL
                    vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap2
                ElseIf vCONCEPTOS("51").Cap3 <> 0 Then 'MENSUAL QUINCENAL 
                    vCONCEPTOS("51").Total = vCONCEPTOS("51").Cap3
                End If
            End If
            ' 51A accepts any nonzero capture regardless of Capturado, replacing the computed
            ' negative net.
            If vCONCEPTOS("51A").Cap1 <> 0 Then 'MENSUAL CONTINUO DE LA QUINCENA
                vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap1
            ElseIf vCONCEPTOS("51A").Cap2 <> 0 Then 'MENSUAL DE LA SEMANAL
                vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap2
            ElseIf vCONCEPTOS("51A").Cap3 <> 0 Then 'MENSUAL QUINCENAL 
                vCONCEPTOS("51A").Total = vCONCEPTOS("51A").Cap3
            End If

        Catch ex As Exception
            ' If mTRABAJADOR itself is Nothing, vTRABAJADOR.Clave also throws here, inside the
            ' handler.
            MessageBox.Show("d_51_ISPT_SA_ (" + vTRABAJADOR.Clave.Trim + "): " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' For concepts 30, 21 and 29 marked Reglamento 86, finds an average tax rate on extra income
    ''' and sums the three taxes into 51B. It adds a thirtieth-day share of each yearly amount
    ''' (amount/365*30) to the monthly salary and divides the tax increase by that share. That rate
    ''' is then applied to the whole amount.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Dim mIntervalo, mSueldoIntervalo, mTasaIntervalo, mSueldoFinal As Double
        Dim mSalarioMensual, mTasaReglamento As Double
        Dim mDiasMensuales As Integer
        Dim mISPT_PRIMAVAC, mISPT_PTUGRAV, mISPT_PASISTEN As Double
        Dim moIMPUESTO As New CLS_IMPUESTOS
        Dim moIMPUESTO_LIMITADO As New CLS_IMPUESTOS

        Dim moImpuestoNoLimitado As New CLS_IMPUESTOS
        Try
            vCONCEPTOS = mCONCEPTOS

            mISPT_PTUGRAV = 0
            mISPT_PRIMAVAC = 0
            mISPT_PASISTEN = 0


            'REGLAMENTO 86
            mDiasMensuales = 30


            ' Uses a fixed 30-day month; the tax on this salary alone is the baseline that all
            ' three increases are measured against.
            mSalarioMensual = mTRABAJADOR.SueldoDiario * mDiasMensuales

            moIMPUESTO.CalculoReglamento113SinSubsEmp_(mSalarioMensual)


            'Calculo Impuesto Tabla Fija Prima Vacacional
            If vCONCEPTOS.Item("30").Reglamento = 86 Then
                ' A captured 51B skips the prima vacacional calculation and takes Cap1 directly.
                If vCONCEPTOS.Item("51B").Capturado Then
                    mISPT_PRIMAVAC = vCONCEPTOS.Item("51B").Cap1
                Else
                    ' Taxable part is concept 30 minus its exempt EX30. Example: 3650 gives a
                    ' monthly share of 300; if baseline ISPT is 1000 and 1060 with the share, the
                    ' rate is 60/300 = 0.2 and the tax is 3650*0.2 = 730.
                    mIntervalo = vCONCEPTOS.Item("30").Total - vCONCEPTOS.Item("EX30").Total
                    mSueldoIntervalo = mIntervalo / 365 * mDiasMensuales
                    mSueldoFinal = mSalarioMensual + mSueldoIntervalo
                    moIMPUESTO_LIMITADO.CalculoReglamento113SinSubsEmp_(mSueldoFinal)
                    mTasaIntervalo = moIMPUESTO_LIMITADO.ISPT - moIMPUESTO.ISPT
                    ' Guards the division when the taxable amount is zero.
                    If mSueldoIntervalo <> 0 Then
                        mTasaReglamento = mTasaIntervalo / mSueldoIntervalo
                        mISPT_PRIMAVAC = mIntervalo * mTasaReglamento
                    Else
                        mISPT_PRIMAVAC = 0
                    End If
                    ' Zeroes the prima vacacional tax when either 890Z or 590Z is captured and
                    ' either has a nonzero Cap1; the conditions cross, so 890Z captured with 590Z
                    ' Cap1 nonzero also qualifies. Or and And evaluate all operands, so both items
                    ' must exist.
                    If (vCONCEPTOS.Item("890Z").Capturado Or vCONCEPTOS.Item("590Z").Capturado) And (vCONCEPTOS.Item("890Z").Cap1 <> 0 Or vCONCEPTOS.Item("590Z").Cap1 <> 0) Then
                        mISPT_PRIMAVAC = 0
                    End If
                End If
            Else
                mISPT_PRIMAVAC = 0
            End If


            'Calculo Impuesto Tabla Fija Pago Asistencia
            If vCONCEPTOS.Item("21").Reglamento = 86 Then
                ' Same method for concept 21 minus EX21; moImpuestoNoLimitado is recalculated
                ' again for concept 29, so its ISPT is read right after each call.
                mIntervalo = vCONCEPTOS.Item("21").Total - vCONCEPTOS.Item("EX21").Total
                mSueldoIntervalo = mIntervalo / 365 * mDiasMensuales
                mSueldoFinal = mSalarioMensual + mSueldoIntervalo
                moImpuestoNoLimitado.CalculoReglamento113SinSubsEmp_(mSueldoFinal)
                mTasaIntervalo = moImpuestoNoLimitado.ISPT - moIMPUESTO.ISPT
                If mSueldoIntervalo <> 0 Then
                    mTasaReglamento = mTasaIntervalo / mSueldoIntervalo
                    mISPT_PASISTEN = mIntervalo * mTasaReglamento
                Else
                    mISPT_PASISTEN = 0
                End If
            Else
                mISPT_PASISTEN = 0
            End If


            'Calculo Impuesto Anual Ajuste Anual Isr
            If vCONCEPTOS.Item("29").Reglamento = 86 Then
                ' Concept 29 uses its full Total with no exempt part subtracted.
                mIntervalo = vCONCEPTOS.Item("29").Total
                mSueldoIntervalo = mIntervalo / 365 * mDiasMensuales
                mSueldoFinal = mSalarioMensual + mSueldoIntervalo
                moImpuestoNoLimitado.CalculoReglamento113SinSubsEmp_(mSueldoFinal)
                mTasaIntervalo = moImpuestoNoLimitado.ISPT - moIMPUESTO.ISPT
                If mSueldoIntervalo <> 0 Then
                    mTasaReglamento = mTasaIntervalo / mSueldoIntervalo
                    mISPT_PTUGRAV = mIntervalo * mTasaReglamento
                Else
                    mISPT_PTUGRAV = 0
                End If
            Else
                mISPT_PTUGRAV = 0
            End If

            'isr de la suma
            If vCONCEPTOS.Item("51B").Capturado Then
                vCONCEPTOS.Item("51B").Total = vCONCEPTOS.Item("51B").Cap1
            Else
                vCONCEPTOS.Item("51B").Total = mISPT_PRIMAVAC + mISPT_PASISTEN + mISPT_PTUGRAV
                ' A negative sum, possible if a taxable amount is negative, is floored at zero.
                If vCONCEPTOS.Item("51B").Total < 0 Then
                    vCONCEPTOS.Item("51B").Total = 0
                End If
            End If

            ' In periods with IsEspecial true and IsEspecial2 false the regular tax concepts are
            ' cleared; this only holds if it runs after d_51_ISPT_SA_, which writes these Totals.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                vCONCEPTOS.Item("51A").Total = 0
                vCONCEPTOS.Item("51").Total = 0
                vCONCEPTOS.Item("IMP1").Total = 0
                vCONCEPTOS.Item("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51C takes the first nonzero capture, or zero if all captures are zero. Otherwise it is PGR3
    ''' times the effective rate of the tax on a month of daily salary.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim vCONCEPTO_51xx As CLS_CONCEPTO
        Dim mDiasMensualesTrabajados As Integer
        Dim mSueldoMensualesTrabajados As Double
        Dim mTasa As Double = 0
        Dim moIMPUESTO As New CLS_IMPUESTOS
        Dim mISPT_PROPORCIONAL As Double
        Try
            vCONCEPTO_51xx = mCONCEPTOS("51C")

            If vCONCEPTO_51xx.Capturado Then
                If vCONCEPTO_51xx.Cap1 <> 0 Then
                    vCONCEPTO_51xx.Total = vCONCEPTO_51xx.Cap1
                ElseIf vCONCEPTO_51xx.Cap2 <> 0 Then
                    vCONCEPTO_51xx.Total = vCONCEPTO_51xx.Cap2
                ElseIf vCONCEPTO_51xx.Cap3 <> 0 Then
                    vCONCEPTO_51xx.Total = vCONCEPTO_51xx.Cap3
                Else
                    vCONCEPTO_51xx.Total = 0
                End If
            Else
                ' Day count of the month containing FechaInicial, from 28 to 31. Example: 31 days
                ' at SueldoDiario 300 gives 9300; ISPT 930 makes the rate 0.1, so PGR3 2000 yields
                ' 200.
                mDiasMensualesTrabajados = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                mSueldoMensualesTrabajados = mTRABAJADOR.SueldoDiario * mDiasMensualesTrabajados

                moIMPUESTO.CalculoReglamento113SinSubsEmp_(mSueldoMensualesTrabajados)

                ' With SueldoDiario zero this is 0/0, which is NaN for Double; NaN fails the
                ' comparison below, so 51C's Total becomes NaN.
                mTasa = moIMPUESTO.ISPT / mSueldoMensualesTrabajados

                mISPT_PROPORCIONAL = mCONCEPTOS("PGR3").Total * mTasa

                ' A negative result moves its absolute value to concept 800 and leaves 51C at
                ' zero.
                If mISPT_PROPORCIONAL < 0 Then
                    'El ISPT le da devolucion al trabajador
                    mCONCEPTOS("800").Total = mISPT_PROPORCIONAL * -1
                    vCONCEPTO_51xx.Total = 0
                Else
                    vCONCEPTO_51xx.Total = mISPT_PROPORCIONAL
                End If

            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Routes a captured 51D by sign: a negative Cap1 becomes a positive 890Z Total and a positive
    ''' one becomes 590Z. Then 51D is fully reset, including Capturado, so later 51D methods in the
    ''' same run see it uncaptured.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim vCONCEPTO51D As CLS_CONCEPTO


            vCONCEPTO51D = mCONCEPTOS("51D")

            If vCONCEPTO51D.Capturado Then
                If vCONCEPTO51D.Cap1 <> 0 Then
                    If vCONCEPTO51D.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = vCONCEPTO51D.Cap1 * -1
                    ElseIf vCONCEPTO51D.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = vCONCEPTO51D.Cap1
                    End If
                End If
                ' Reset runs even when Cap1 was zero, so a capture made only in Cap2 or Cap3 is
                ' discarded without being routed.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Overrides 51B with the first nonzero capture without checking Capturado; if all are zero the
    ''' existing Total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51B").Cap1 <> 0 Then 'ISPT CONTINUO 
                vCONCEPTOS("51B").Total = vCONCEPTOS("51B").Cap1
            ElseIf vCONCEPTOS("51B").Cap2 <> 0 Then 'ISPT por semana
                vCONCEPTOS("51B").Total = vCONCEPTOS("51B").Cap2
            ElseIf vCONCEPTOS("51B").Cap3 <> 0 Then 'ISPT por quincena 
                vCONCEPTOS("51B").Total = vCONCEPTOS("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1 or zero, ignoring Cap2 and Cap3. Otherwise, each balance with
    ''' ClaveConcepto 51C adds its installment: Saldo 500, Descuento 200 adds 200 and leaves 300;
    ''' Saldo 150, Descuento 200 adds 150 and leaves 0.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim vSALDO As CLS_SALDOS
            Dim vSALDO_DISP As Double

            If mCONCEPTOS("51C").Capturado Then 'PERCEPCION 
                If mCONCEPTOS("51C").Cap1 <> 0 Then 'PERCEPCION CONTINUO 
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                For Each vSALDO In mSALDOS
                    If vSALDO.ClaveConcepto = "51C" Then
                        vSALDO_DISP = vSALDO.Saldo - vSALDO.Descuento
                        ' Accumulates onto the existing Total with +=, so several matching
                        ' balances add up, while Saldo below keeps only the last one's remainder.
                        mCONCEPTOS("51C").Total += IIf(vSALDO_DISP > 0, vSALDO.Descuento, vSALDO.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(vSALDO_DISP > 0, vSALDO_DISP, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-nonzero override as 51B, applied to 51E; with no nonzero capture the existing
    ''' Total is kept.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51E").Cap1 <> 0 Then 'SUBSIDIO CONTINUO 
                vCONCEPTOS("51E").Total = vCONCEPTOS("51E").Cap1
            ElseIf vCONCEPTOS("51E").Cap2 <> 0 Then 'SUBSIDIO por semana
                vCONCEPTOS("51E").Total = vCONCEPTOS("51E").Cap2
            ElseIf vCONCEPTOS("51E").Cap3 <> 0 Then 'SUBSIDIO por quincena 
                vCONCEPTOS("51E").Total = vCONCEPTOS("51E").Cap3
            End If
        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured 51B takes Cap1 only; Exento and Gravado are zeroed whether or not it was captured.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51B").Capturado Then 'concepto capturado manual  
                vCONCEPTOS("51B").Total = vCONCEPTOS("51B").Cap1
            End If
            vCONCEPTOS("51B").Exento = 0
            vCONCEPTOS("51B").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51C follows the same pattern; when not captured, the Total set by REGLAMENTO_79 or
    ''' AJUSTE_CREDITO is left as is.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51C").Capturado Then 'concepto capturado manual  
                vCONCEPTOS("51C").Total = vCONCEPTOS("51C").Cap1
            End If
            vCONCEPTOS("51C").Exento = 0
            vCONCEPTOS("51C").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Runs after d_51D_AjusteAnualIspt sees Capturado already reset to False, leaving 51D's Total
    ''' at zero.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51D").Capturado Then 'concepto capturado manual  
                vCONCEPTOS("51D").Total = vCONCEPTOS("51D").Cap1
            End If
            vCONCEPTOS("51D").Exento = 0
            vCONCEPTOS("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture-then-clear pattern for 51E, with Exento and Gravado zeroed unconditionally.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51E").Capturado Then 'concepto capturado manual  
                vCONCEPTOS("51E").Total = vCONCEPTOS("51E").Cap1
            End If
            vCONCEPTOS("51E").Exento = 0
            vCONCEPTOS("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Always 10 percent of 01A, with no capture override; 01A 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS
            Dim val As Double

            vCONCEPTOS = mCONCEPTOS
            val = vCONCEPTOS("01A").Total * 0.1
            vCONCEPTOS("51G").Total = val

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51H is set only from a capture and otherwise keeps its existing Total.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51H").Capturado Then 'concepto capturado manual  
                vCONCEPTOS("51H").Total = vCONCEPTOS("51H").Cap1
            End If
            vCONCEPTOS("51H").Exento = 0
            vCONCEPTOS("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' 51I is set only from a capture and otherwise keeps its existing Total.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51I").Capturado Then 'concepto capturado manual  
                vCONCEPTOS("51I").Total = vCONCEPTOS("51I").Cap1
            End If
            vCONCEPTOS("51I").Exento = 0
            vCONCEPTOS("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uncaptured, 51J is minus 16 percent of 01A; 01A 10000 gives -1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51J").Capturado Then 'concepto capturado manual  
                vCONCEPTOS("51J").Total = vCONCEPTOS("51J").Cap1
            Else
                vCONCEPTOS("51J").Total = vCONCEPTOS("01A").Total * 0.16 * -1
            End If
            vCONCEPTOS("51J").Exento = 0
            vCONCEPTOS("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads 51J's Total, so 51J must be computed first. From -1600 this gives -1600/3*2*-1 =
    ''' 1066.67, a positive amount.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vCONCEPTOS As CLS_COLLECTION_CONCEPTOS

            vCONCEPTOS = mCONCEPTOS
            If vCONCEPTOS("51F").Capturado Then 'concepto capturado manual  
                vCONCEPTOS("51F").Total = vCONCEPTOS("51F").Cap1
            Else
                vCONCEPTOS("51F").Total = (vCONCEPTOS("51J").Total / 3) * 2 * -1
            End If
            vCONCEPTOS("51F").Exento = 0
            vCONCEPTOS("51F").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " + ex.Message)
        End Try
    End Function

#End Region

End Class
