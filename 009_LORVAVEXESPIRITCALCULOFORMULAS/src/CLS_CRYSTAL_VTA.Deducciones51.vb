' Computes the payroll tax deductions of concept family 51 by reading and writing entries of a
' concept collection keyed by concept code, such as DNOM, PGR1, IMP1, 51, 51A, 51B and 51C. Each
' function takes the worker, the period and the collection, and leaves its results in the
' concepts' Total, Exento, Gravado or Saldo fields; none returns a value. Across the functions,
' amounts captured by hand in Cap1, Cap2 and Cap3 override computed totals, usually the first
' nonzero one, and some functions check the Capturado flag first while others do not. Some results
' depend on call order: 51F reads the 51J total, and d_51D_AjusteAnualIspt moves a captured 51D
' amount into 890Z or 590Z, which d_51x_REGLAMENTO_86_ also inspects. Any exception is shown in a
' MessageBox, and whatever was written before the failure stays in the collection.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_VTA
    Implements I_FORMULARIO

#Region " FUNCIONES DE LAS FORMULAS "

    ''' <summary>
    ''' Projects the period's taxable income to a month and runs it through three tax-table rows. It
    ''' scales each result back to the days paid and splits the net into 51, which takes a positive
    ''' amount, or 51A, which takes a zero or negative one. It reads DNOM, DPEND and PGR1, and
    ''' writes PGR1 when PGR1 has a capture, plus IMP1, SUBS, SUBN, CRED, 51 and 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc = Nothing
        Try
            mTRAB = mTRABAJADOR
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim dblDiasProyecKardex As Double = gPARAMS02.DiasProyecta
            ' The projection month is 30.4166 days; this value, not the parameter read just above,
            ' serves as both the multiplier and the divisor in every step below.
            dblDiasProyecKardex = 30.4166

            ' Days paid are the projection divisor. When DNOM plus DPEND is zero, the projected
            ' income is set to zero, so the prorated totals below come out as zero.
            Dim dblDiasPagados As Double = sbcConceptos("DNOM").Total + sbcConceptos("DPEND").Total

            ' Example: a PGR1 of 1500 over 15 paid days gives 1500 / 15 * 30.4166 = 3041.66. With
            ' zero days, Double division yields Infinity or NaN instead of throwing, so execution
            ' reaches the zero-days reset below.
            Dim dblTotalPercepcionesGravadas As Double = (sbcConceptos("PGR1").Total / dblDiasPagados) * dblDiasProyecKardex

            ' The first nonzero capture replaces PGR1.Total in the shared collection itself, so
            ' later formulas that read PGR1 see the override; Capturado is not consulted here.
            If sbcConceptos.Item("PGR1").Cap1 <> 0 Then
                sbcConceptos.Item("PGR1").Total = sbcConceptos.Item("PGR1").Cap1
                dblTotalPercepcionesGravadas = (sbcConceptos("PGR1").Total / dblDiasPagados) * dblDiasProyecKardex
            ElseIf sbcConceptos.Item("PGR1").Cap2 <> 0 Then
                sbcConceptos.Item("PGR1").Total = sbcConceptos.Item("PGR1").Cap2
                dblTotalPercepcionesGravadas = (sbcConceptos("PGR1").Total / dblDiasPagados) * dblDiasProyecKardex
            ElseIf sbcConceptos.Item("PGR1").Cap3 <> 0 Then
                sbcConceptos.Item("PGR1").Total = sbcConceptos.Item("PGR1").Cap3
                dblTotalPercepcionesGravadas = (sbcConceptos("PGR1").Total / dblDiasPagados) * dblDiasProyecKardex
            End If
            If dblDiasPagados = 0 Then dblTotalPercepcionesGravadas = 0

            ' All three rows are chosen by the same projected monthly amount: the first drives
            ' IMP1, the second drives SUBS and SUBN, and the third only supplies the fixed credit
            ' CRED.
            Dim oTablaImpuestos115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(dblTotalPercepcionesGravadas)
            Dim oTablaImpuestos116 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(dblTotalPercepcionesGravadas)
            Dim oTablaImpuestos117 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(dblTotalPercepcionesGravadas)

            Dim dblLimiteInferiorImp113 As Double = oTablaImpuestos115.LimiteInferior
            Dim dblCuotaFijaImp113 As Double = oTablaImpuestos115.CuotaFija
            ' Excedente is held as a percentage, so a stored 10 becomes a rate of 0.10.
            Dim dblExcedenteImp113 As Double = oTablaImpuestos115.Excedente / 100

            ' Marginal tax on the monthly projection. Example: with a row whose lower limit is
            ' 3000, rate 10% and fixed fee 100, an income of 3041.66 gives 41.66 * 0.10 + 100 =
            ' 104.166.
            Dim dblCalculoPreliminarIsptImp113 As Double = (dblTotalPercepcionesGravadas - dblLimiteInferiorImp113) * dblExcedenteImp113 + dblCuotaFijaImp113
            ' Converts the tax back from the projected month to the days actually paid: 104.166 /
            ' 30.4166 * 15 ≈ 51.37.
            sbcConceptos.Item("IMP1").Total = dblCalculoPreliminarIsptImp113 / dblDiasProyecKardex * dblDiasPagados

            ' IMP1 overrides apply only when the concept is flagged as captured; if all three
            ' captures are zero, the computed tax stays.
            If sbcConceptos.Item("IMP1").Capturado Then
                If sbcConceptos.Item("IMP1").Cap1 <> 0 Then
                    sbcConceptos.Item("IMP1").Total = sbcConceptos.Item("IMP1").Cap1
                ElseIf sbcConceptos.Item("IMP1").Cap2 <> 0 Then
                    sbcConceptos.Item("IMP1").Total = sbcConceptos.Item("IMP1").Cap2
                ElseIf sbcConceptos.Item("IMP1").Cap3 <> 0 Then
                    sbcConceptos.Item("IMP1").Total = sbcConceptos.Item("IMP1").Cap3
                End If
            End If

            Dim dblLimiteInferiorImp114 As Double = oTablaImpuestos116.LimiteInferior
            Dim dblCuotaFijaImp114 As Double = oTablaImpuestos116.CuotaFija
            Dim dblExcedenteImp114 As Double = oTablaImpuestos116.Excedente / 100

            ' The subsidy uses the second row's lower limit and fixed fee, multiplies the excess
            ' by both rows' rates, and then applies the global FactorSubcidio.
            Dim dblSubsidio As Double = (((dblTotalPercepcionesGravadas - dblLimiteInferiorImp114) * dblExcedenteImp113 * dblExcedenteImp114) + dblCuotaFijaImp114) * gPARAMS02.FactorSubcidio
            sbcConceptos.Item("SUBS").Total = dblSubsidio / dblDiasProyecKardex * dblDiasPagados
            ' SUBN holds the same unfactored amount minus the subsidy, that is, the share
            ' FactorSubcidio leaves out; with a factor of 1 it is zero.
            sbcConceptos.Item("SUBN").Total = ((((dblTotalPercepcionesGravadas - dblLimiteInferiorImp114) * dblExcedenteImp113 * dblExcedenteImp114) + dblCuotaFijaImp114) - dblSubsidio) / dblDiasProyecKardex * dblDiasPagados

            Dim dblCredito As Double = oTablaImpuestos117.CuotaFija
            ' Only the fixed fee of the third row counts as credit, prorated to paid days like
            ' IMP1; the capture override below runs without checking Capturado.
            sbcConceptos.Item("CRED").Total = dblCredito / dblDiasProyecKardex * dblDiasPagados

            If sbcConceptos.Item("CRED").Cap1 <> 0 Then
                sbcConceptos.Item("CRED").Total = sbcConceptos.Item("CRED").Cap1
            ElseIf sbcConceptos.Item("CRED").Cap2 <> 0 Then
                sbcConceptos.Item("CRED").Total = sbcConceptos.Item("CRED").Cap2
            ElseIf sbcConceptos.Item("CRED").Cap3 <> 0 Then
                sbcConceptos.Item("CRED").Total = sbcConceptos.Item("CRED").Cap3
            End If

            ' Uses the totals after all overrides, so captured IMP1 or CRED values feed the net;
            ' SUBN plays no part.
            Dim dblIsptPrevio As Double = sbcConceptos("IMP1").Total - (sbcConceptos("SUBS").Total + sbcConceptos("CRED").Total)

            ' Example: an IMP1 of 51.37, SUBS of 20 and CRED of 40 give -8.63, which lands in 51A
            ' as a negative amount while 51 becomes zero. A net of exactly zero also takes the 51A
            ' branch.
            If dblIsptPrevio > 0 Then
                sbcConceptos.Item("51").Total = dblIsptPrevio
                sbcConceptos.Item("51A").Total = 0
            Else
                sbcConceptos.Item("51").Total = 0
                sbcConceptos.Item("51A").Total = dblIsptPrevio
            End If

            ' Overrides of concept 51 require Capturado, while 51A below takes any nonzero capture
            ' regardless of the flag.
            If sbcConceptos.Item("51").Capturado Then
                If sbcConceptos.Item("51").Cap1 <> 0 Then
                    sbcConceptos.Item("51").Total = sbcConceptos.Item("51").Cap1
                ElseIf sbcConceptos.Item("51").Cap2 <> 0 Then
                    sbcConceptos.Item("51").Total = sbcConceptos.Item("51").Cap2
                ElseIf sbcConceptos.Item("51").Cap3 <> 0 Then
                    sbcConceptos.Item("51").Total = sbcConceptos.Item("51").Cap3
                End If
            End If
            If sbcConceptos.Item("51A").Cap1 <> 0 Then
                sbcConceptos.Item("51A").Total = sbcConceptos.Item("51A").Cap1
            ElseIf sbcConceptos.Item("51A").Cap2 <> 0 Then
                sbcConceptos.Item("51A").Total = sbcConceptos.Item("51A").Cap2
            ElseIf sbcConceptos.Item("51A").Cap3 <> 0 Then
                sbcConceptos.Item("51A").Total = sbcConceptos.Item("51A").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes concepts 30, 21 and 29 when their Reglamento is 86. Each extra income is priced at the
    ''' rate it adds on top of a 30-day base salary, and the three results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim oIsptPrimaDominical As New CLS_IMPUESTOS
        Dim oIsptPrima As New CLS_IMPUESTOS
        Dim oIsptSalario As New CLS_IMPUESTOS
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim SueldoRegularMensual As Double = 0
            Dim IsptPrimaDominical As Double = 0
            Dim IsptPrima As Double = 0
            Dim IsptSalario As Double = 0

            Dim DiasControl As Integer = 30

            Dim SueldoRegularProyectado As Double = 0
            Dim IsptProyectado As Double = 0
            Dim IsptSueldoRegular As Double = 0
            Dim FeFAC As Double = 0

            Dim IsptProyecta As Double = 0
            Dim PrimaNoDisfrutada_ProyectaIspt As Double = 0
            Dim ProyeccionDias As Double = 0
            Dim SueldoDiarioISR As Double = 0


            SueldoRegularMensual = mTRABAJADOR.SueldoDiario * DiasControl
            ' Computes the ISR on the base month alone; every block below subtracts this baseline,
            ' so only the tax that the extra income adds remains.
            oIsptPrimaDominical.CalculoReglamento113SinSubsEmp_(CDbl(SueldoRegularMensual))

            If sbcConceptos.Item("30").Reglamento = 86 Then
                ' A captured 51B skips the projection; its Cap1 is also what replaces the 51B
                ' total further down.
                If sbcConceptos.Item("51B").Capturado Then
                    IsptPrimaDominical = sbcConceptos.Item("51B").Cap1
                Else
                    ' The taxable part of concept 30 is its total minus its exempt counterpart,
                    ' EX30.
                    ProyeccionDias = sbcConceptos.Item("30").Total - sbcConceptos.Item("EX30").Total

                    'Proyectar 
                    SueldoRegularProyectado = ProyeccionDias / 365 * DiasControl 'totales   
                    SueldoDiarioISR = SueldoRegularMensual + SueldoRegularProyectado 'totales


                    'Calculo Isr 
                    oIsptSalario.CalculoReglamento113SinSubsEmp_(CDbl(SueldoDiarioISR))
                    IsptProyectado = oIsptSalario.ISPT - oIsptPrimaDominical.ISPT


                    ' The guard avoids dividing by zero when nothing taxable remains. Example: a
                    ' SueldoDiario of 200 gives a 6000 base. A concept 30 of 1000 with an EX30 of
                    ' 400 leaves 600, projected as 600 / 365 * 30 ≈ 49.32. If the ISR on 6049.32
                    ' exceeds the ISR on 6000 by 4.93, FeFAC is 0.10 and the tax is 600 * 0.10 =
                    ' 60.
                    If SueldoRegularProyectado <> 0 Then


                        FeFAC = IsptProyectado / SueldoRegularProyectado
                        IsptPrimaDominical = ProyeccionDias * FeFAC
                    Else
                        IsptPrimaDominical = 0
                    End If

                    ' When 890Z or 590Z is captured and either one has a nonzero Cap1, the concept
                    ' 30 tax is dropped.
                    If (sbcConceptos.Item("890Z").Capturado Or sbcConceptos.Item("590Z").Capturado) And (sbcConceptos.Item("890Z").Cap1 <> 0 Or sbcConceptos.Item("590Z").Cap1 <> 0) Then
                        IsptPrimaDominical = 0
                    End If
                End If
            Else
                IsptPrimaDominical = 0
            End If

            If sbcConceptos.Item("21").Reglamento = 86 Then
                ' Applies the same marginal method to concept 21, net of EX21, and places the
                ' result in IsptPrima.
                IsptProyecta = (sbcConceptos.Item("21").Total - sbcConceptos("EX21").Total)
                PrimaNoDisfrutada_ProyectaIspt = IsptProyecta / 365 * DiasControl
                SueldoDiarioISR = SueldoRegularMensual + PrimaNoDisfrutada_ProyectaIspt 'totales
                oIsptPrima.CalculoReglamento113SinSubsEmp_(SueldoDiarioISR)
                IsptProyectado = oIsptPrima.ISPT - oIsptPrimaDominical.ISPT
                If PrimaNoDisfrutada_ProyectaIspt <> 0 Then
                    FeFAC = IsptProyectado / PrimaNoDisfrutada_ProyectaIspt
                    IsptPrima = IsptProyecta * FeFAC
                Else
                    IsptPrima = 0
                End If
            Else
                IsptPrima = 0
            End If

            If sbcConceptos.Item("29").Reglamento = 86 Then
                ' Concept 29 is projected from its full total, with no exempt part subtracted.
                ' IsptSalario holds the projected monthly share, not a tax, and the oIsptPrima
                ' object is recalculated for this new sum.
                IsptProyecta = sbcConceptos.Item("29").Total
                IsptSalario = IsptProyecta / 365 * DiasControl
                SueldoDiarioISR = SueldoRegularMensual + IsptSalario 'totales
                oIsptPrima.CalculoReglamento113SinSubsEmp_(SueldoDiarioISR)
                IsptProyectado = oIsptPrima.ISPT - oIsptPrimaDominical.ISPT
                If IsptSalario <> 0 Then
                    FeFAC = IsptProyectado / IsptSalario
                    IsptSueldoRegular = IsptProyecta * FeFAC
                Else
                    IsptSueldoRegular = 0
                End If
            Else
                IsptSueldoRegular = 0
            End If

            ' A captured 51B takes Cap1 even when it is zero; otherwise the three parts are summed
            ' and a negative sum is floored at zero.
            If sbcConceptos("51B").Capturado Then
                sbcConceptos("51B").Total = sbcConceptos("51B").Cap1
            Else
                sbcConceptos("51B").Total = IsptPrimaDominical + IsptPrima + IsptSueldoRegular
                If sbcConceptos("51B").Total < 0 Then sbcConceptos("51B").Total = 0
            End If

            ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts are
            ' cleared, while 51B keeps the value just set.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                sbcConceptos("51A").Total = 0
                sbcConceptos("51").Total = 0
                sbcConceptos("IMP1").Total = 0
                sbcConceptos("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_VTA.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Taxes PGR3 at the effective rate that the worker's monthly base salary bears and writes the
    ''' result to 51C, or to concept 800 when the result is negative. A captured 51C instead takes
    ''' its first nonzero capture, or zero when all three captures are zero.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim FeFAC As Double = 0
        Dim oImpuestos As New CLS_IMPUESTOS
        Try
            Dim oConcepto As CLS_CONCEPTO = mCONCEPTOS("51C")
            If oConcepto.Capturado Then
                If oConcepto.Cap1 <> 0 Then
                    oConcepto.Total = oConcepto.Cap1
                ElseIf oConcepto.Cap2 <> 0 Then
                    oConcepto.Total = oConcepto.Cap2
                ElseIf oConcepto.Cap3 <> 0 Then
                    oConcepto.Total = oConcepto.Cap3
                Else
                    oConcepto.Total = 0
                End If
            Else
                ' The month length comes from the period's start date, so it ranges from 28 to 31
                ' days.
                Dim DiasControlMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Dim SueldoBaseMes As Double = mTRABAJADOR.SueldoDiario * DiasControlMes

                oImpuestos.CalculoReglamento113SinSubsEmp_(SueldoBaseMes)
                ' This is the effective rate, not the marginal one. Example: a SueldoDiario of 300
                ' in a 30-day month gives 9000; an ISPT of 900 yields a FeFAC of 0.10, and a PGR3
                ' of 2000 then gives 200.
                FeFAC = oImpuestos.ISPT / SueldoBaseMes
                Dim dblIsptEspecial As Double = mCONCEPTOS("PGR3").Total * FeFAC

                ' A negative result is moved into concept 800 as a positive amount, and 51C is set
                ' to zero.
                If dblIsptEspecial < 0 Then
                    mCONCEPTOS("800").Total = dblIsptEspecial * -1
                    oConcepto.Total = 0
                Else
                    oConcepto.Total = dblIsptEspecial
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Turns a captured annual-adjustment amount in 51D into 890Z when the capture is negative,
    ''' stored as a positive amount, or into 590Z when it is positive, and then clears the 51D
    ''' capture.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mIspt As CLS_CONCEPTO = mCONCEPTOS("51D")

            If mIspt.Capturado Then
                If mIspt.Cap1 <> 0 Then
                    If mIspt.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = mIspt.Cap1 * -1
                    ElseIf mIspt.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = mIspt.Cap1
                    End If
                End If
                ' Resetting the captures, Total, Exento and Capturado means a later
                ' d_51D_ISR_AJUSTE_ANUAL_ on the same collection finds 51D uncaptured with a zero
                ' total, so the amount is carried only by 890Z or 590Z.
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0
                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False 'Se debe calcular normal
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The first nonzero of Cap1, Cap2 and Cap3 becomes the 51B total, without checking Capturado;
    ''' when all three are zero, the existing total is kept.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51B").Cap1 <> 0 Then
                sbcConceptos("51B").Total = sbcConceptos("51B").Cap1
            ElseIf sbcConceptos("51B").Cap2 <> 0 Then
                sbcConceptos("51B").Total = sbcConceptos("51B").Cap2
            ElseIf sbcConceptos("51B").Cap3 <> 0 Then
                sbcConceptos("51B").Total = sbcConceptos("51B").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51C takes Cap1, or zero when Cap1 is zero. Otherwise, when balances are supplied,
    ''' one installment is drawn from each 51C balance record.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim oSaldoConcepto As CLS_SALDOS
            Dim dblSaldoActual As Double

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf Not mSALDOS Is Nothing Then
                For Each oSaldoConcepto In mSALDOS
                    If oSaldoConcepto.ClaveConcepto = "51C" Then
                        ' Example: a Saldo of 500 with a Descuento of 200 leaves 300, so 200 is
                        ' added and Saldo becomes 300. A Saldo of 150 with a Descuento of 200 adds
                        ' the remaining 150, and Saldo becomes 0.
                        dblSaldoActual = oSaldoConcepto.Saldo - oSaldoConcepto.Descuento
                        ' Total accumulates with += from whatever value it already holds, and
                        ' several 51C records add up, while Saldo keeps only the last record's
                        ' remainder.
                        mCONCEPTOS("51C").Total += IIf(dblSaldoActual > 0, oSaldoConcepto.Descuento, oSaldoConcepto.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(dblSaldoActual > 0, dblSaldoActual, 0)
                    End If
                Next
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero capture rule as the 51B adjustment to 51E; no amount is
    ''' computed here, so without captures the total is left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51E").Cap1 <> 0 Then
                sbcConceptos("51E").Total = sbcConceptos("51E").Cap1
            ElseIf sbcConceptos("51E").Cap2 <> 0 Then
                sbcConceptos("51E").Total = sbcConceptos("51E").Cap2
            ElseIf sbcConceptos("51E").Cap3 <> 0 Then
                sbcConceptos("51E").Total = sbcConceptos("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 51B takes Cap1, even when it is zero; an uncaptured 51B keeps the total other
    ''' formulas gave it. Exento and Gravado are zeroed in both cases.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51B").Capturado Then
                sbcConceptos("51B").Total = sbcConceptos("51B").Cap1
            End If
            sbcConceptos("51B").Exento = 0
            sbcConceptos("51B").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture-only pattern to 51C: Cap1 when captured, and Exento and Gravado
    ''' zeroed in every case.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51C").Capturado Then
                sbcConceptos("51C").Total = sbcConceptos("51C").Cap1
            End If
            sbcConceptos("51C").Exento = 0
            sbcConceptos("51C").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture-only pattern to 51D; after d_51D_AjusteAnualIspt has cleared the
    ''' flag, the total stays as that function left it.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51D").Capturado Then
                sbcConceptos("51D").Total = sbcConceptos("51D").Cap1
            End If
            sbcConceptos("51D").Exento = 0
            sbcConceptos("51D").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture-only pattern to 51E, zeroing Exento and Gravado.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51E").Capturado Then
                sbcConceptos("51E").Total = sbcConceptos("51E").Cap1
            End If
            sbcConceptos("51E").Exento = 0
            sbcConceptos("51E").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' Example: a 01A of 10000 gives 1000. There is no capture check, so this always
            ' overwrites 51G.
            Dim dblCalculo As Double = sbcConceptos("01A").Total * 0.1
            sbcConceptos("51G").Total = dblCalculo
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture-only pattern to 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51H").Capturado Then
                sbcConceptos("51H").Total = sbcConceptos("51H").Cap1
            End If
            sbcConceptos("51H").Exento = 0
            sbcConceptos("51H").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same capture-only pattern to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51I").Capturado Then
                sbcConceptos("51I").Total = sbcConceptos("51I").Cap1
            End If
            sbcConceptos("51I").Exento = 0
            sbcConceptos("51I").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51J").Capturado Then
                sbcConceptos("51J").Total = sbcConceptos("51J").Cap1
            Else
                ' Without a capture, the amount is negative: a 01A of 10000 gives -1600.
                sbcConceptos("51J").Total = sbcConceptos("01A").Total * 0.16 * -1
            End If

            sbcConceptos("51J").Exento = 0
            sbcConceptos("51J").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim sbcConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            If sbcConceptos("51F").Capturado Then
                sbcConceptos("51F").Total = sbcConceptos("51F").Cap1
            Else
                ' Depends on 51J being computed first: with 51J at -1600, 51F becomes 1600 / 3 * 2
                ' ≈ 1066.67.
                sbcConceptos("51F").Total = (sbcConceptos("51J").Total / 3 * 2) * -1
            End If

            sbcConceptos("51F").Exento = 0
            sbcConceptos("51F").Gravado = 0
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function


#End Region
End Class
