' Calculates a set of payroll perception concepts on one shared concept collection. Each function
' looks up its entry by key and takes its Total either from captured amounts (Cap1, then Cap2,
' then Cap3) or from a formula. It then splits the Total into Exento and Gravado and adds the
' taxable part to accumulators such as PGR1, PGR2 or PGR3, or the exempt part to EXEN. Caps are
' derived from MOD_FUNCIONES.GetSalarioMinimo_, so every accumulator and cap depends on the
' concepts filled earlier in the run and on the order of calls. Each error is caught and shown in
' a MessageBox, which can leave the collection partly updated.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.CLS_EVENTOS

Partial Public Class CLS_RESIDENCIAL
    Implements I_FORMULARIO



    ''' <summary>
    ''' ''AGUINALDO
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        ' The Total comes from captured data when Capturado is set. Cap1 is a count of days at
        ' SueldoDiario, and Cap2 is a fixed amount.
        Try
            '30 AGUINALDO
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as days times SueldoDiario, so a zero Cap1
                ' gives a zero Total.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            ' The exempt ceiling is 30 minimum wages, reduced by the exempt amount already
            ' accumulated this year in EX30 and floored at zero. For example, a minimum wage of
            ' 100 gives 3000; with 1000 already exempt, 2000 remains, so a Total of 2500 yields
            ' 2000 exempt and 500 taxable.
            Dim mExentopor15 As Double = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30)
            mExentopor15 = mExentopor15 - mANUALES.Item("EX30").AcumuladoAnual
            mExentopor15 = IIf(mExentopor15 < 0, 0, mExentopor15)
            ' Only the amount above the remaining ceiling is taxable. In the Else branch, Total
            ' minus EX30 is zero, so PGR2 is unchanged.
            If mCONCEPTOS.Item("30").Total > mExentopor15 Then
                mCONCEPTOS.Item("EX30").Total = mExentopor15
                ' PGR2 is added to, not assigned, so this function must run once per calculation
                ' or the taxable amount is counted twice.
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mExentopor15
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Profit sharing takes the first nonzero capture. If Capturado is False, the incoming Total is
    ''' kept as is.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            '31 PARTICIPACION DE TRABJADORES EN UTILIDADES
            With mCONCEPTOS
                If mCONCEPTOS.Item("31").Capturado Then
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
                ' The exempt ceiling is a flat 15 minimum wages, without the annual accumulation
                ' used for the bonus above. For example, a minimum wage of 100 makes 1500 exempt,
                ' so a Total of 2000 adds 500 to PGR3.
                Dim mExentopor15 As Double = (MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15)
                If .Item("31").Total > mExentopor15 Then
                    .Item("EX31").Total = mExentopor15
                    ' PGR3 accumulates across calls, so running this twice doubles the taxable
                    ' part.
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mExentopor15
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The whole PTU compensation is taxable and goes into PGR2.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            '31A : COMPENSACION PTU 
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    ' A nonzero Cap3 overrides the product Cap1 × Cap2. For example, Cap1 10 and
                    ' Cap2 50 give 500 only when Cap3 is 0.
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If
                ' The full Total is added to PGR2 because Exento is fixed at zero below.
                .Item("PGR2").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' The retirement gratuity is fully taxable. Its Total is taken from Cap1 or Cap2, and it is
    ''' accumulated in PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            '32B GRATIFICACIÓN POR RETIRO
            With mCONCEPTOS
                ' When not captured, the incoming Total is kept and still added to PGR2.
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
    ''' The punctuality bonus is fully taxable and is not added to any PGR accumulator.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mSueldoMinimo As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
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
                    ' When not captured, only branch "003" with position "005" gets Cap1 as its
                    ' Total. Every other worker keeps the incoming Total.
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The attendance bonus uses the same rule as the punctuality bonus: captured amounts first,
    ''' then Cap1 only for branch "003", position "005". It is fully taxable.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mSueldoMinimo As Double = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf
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
                    If mTRABAJADOR.ClaveSucursal.Trim = "003" And mTRABAJADOR.ClavePuesto.Trim = "005" Then
                        .Total = .Cap1
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The savings fund amount is a capture or a percentage of wages. It is capped at half of a
    ''' bimonthly limit and then treated as fully exempt and added to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        Dim mDias As Double, mDiasBase As Double, mImporte As Double, mPorcentaje As Double, mBim01 As Double
        Dim mFaltas As Double = 0
        Dim mIncapacidades As Double = 0
        Try
            With mPERIODO
                ' The cap is minimum wage × 30.4166 × 10 × 0.13, halved. For example, a minimum
                ' wage of 100 gives 3954.158 / 2 ≈ 1977.08.
                mBim01 = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                mBim01 = mBim01 / 2
                mDias = .Dias
                ' A captured entry uses Cap1 as the amount. A zero Cap1 means no contribution.
                If mCONCEPTOS.Item("42").Capturado Then
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                        mImporte = mCONCEPTOS.Item("42").Total
                    Else
                        mImporte = 0
                        mCONCEPTOS.Item("42").Total = mImporte
                    End If
                    ' When MOD_CALCULO is "F" and the entry is not marked IsFiniquito, the
                    ' captures and Total are cleared and Capturado is reset, so the amount becomes
                    ' zero.
                    If (MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito) Then
                        mImporte = 0
                        mCONCEPTOS.Item("42").Cap1 = mImporte
                        mCONCEPTOS.Item("42").Cap2 = mImporte
                        mCONCEPTOS.Item("42").Cap3 = mImporte
                        mCONCEPTOS.Item("42").Total = mImporte
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                    mCONCEPTOS.Item("42").Exento = mImporte
                    mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
                Else
                    mDiasBase = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total
                    mFaltas = mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DDESC").Total + mCONCEPTOS.Item("SEPD").Total
                    mIncapacidades = mCONCEPTOS.Item("DAUS").Total
                    ' The base days are DNOM plus the sum of DVAC, DIASC, DPEND, DDESC and SEPD,
                    ' minus DAUS, floored at zero. For example, 15 + 0 − 2 gives 13 days.
                    mDiasBase = mCONCEPTOS.Item("DNOM").Total + mFaltas - mIncapacidades
                    If mDiasBase <= 0 Then mDiasBase = 0
                    ' Workers whose TipoTrabajador starts with "S" use FondoAhorroSp, and all
                    ' others use FondoAhorroCp.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcentaje = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                    Else
                        mPorcentaje = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                    End If
                    ' Concept 14's Total is added to wages before the percentage is applied. For
                    ' example, (200 × 13 + 0) × 0.13 = 338.
                    mImporte = ((mTRABAJADOR.SueldoDiario * mDiasBase) + mCONCEPTOS.Item("14").Total) * mPorcentaje
                    ' Cap1 keeps the base days so the computed days remain visible on the entry.
                    mCONCEPTOS.Item("42").Cap1 = mDiasBase
                    mCONCEPTOS.Item("42").Total = mImporte
                    If (MOD_CALCULO = "F" And Not mCONCEPTOS.Item("42").IsFiniquito) Then
                        mImporte = 0
                        mCONCEPTOS.Item("42").Cap1 = mImporte
                        mCONCEPTOS.Item("42").Cap2 = mImporte
                        mCONCEPTOS.Item("42").Cap3 = mImporte
                        mCONCEPTOS.Item("42").Total = mImporte
                        mCONCEPTOS.Item("42").Capturado = False
                    End If
                End If
            End With
            ' The cap applies to both paths, including captured amounts.
            If mImporte > mBim01 Then mImporte = mBim01
            mCONCEPTOS.Item("42").Total = mImporte
            mCONCEPTOS.Item("EX42").Total = mImporte
            ' EXEN accumulates, so the exempt contribution is added once per call.
            mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
            ' Exento equals Total, so Gravado is always zero here.
            mCONCEPTOS.Item("42").Exento = mImporte
            mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The savings interest Total comes only from captures. When not captured, the incoming Total
    ''' is kept. Exento and Gravado are both zeroed, so nothing is split or accumulated.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("42A")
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
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The gas vouchers have no Capturado check. The first nonzero capture is used, and if all
    ''' captures are zero the incoming Total is kept.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            '43 VALES DE GASOLINA
            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If
                ' The full Total is added to PGR1 as taxable income.
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When not captured, the Total is taken from the balance entry "54" if mSALDOS has one.
    ''' Otherwise the incoming Total is kept.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44")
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
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                    End If
                End If
                ' Exento and Gravado are both zero, so this refund is not accumulated as taxable
                ' or exempt.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This mirrors the worker refund but reads the balance entry "54A".
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44A")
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
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                    End If
                End If
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' This fills concept 43, the same entry p_43_ValesGasolina_ reads and adds to PGR1. The
    ''' relative order of the two calls therefore decides what reaches PGR1.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("43")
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
                    ' The non-captured amount is the annual accumulation of 54 minus half of
                    ' concept 71's Total. For example, 5000 − 800 / 2 = 4600.
                    .Total = mCONCEPTOS.Item("54").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' The company-side liquidation fills concept 43A from captures or from 54A and 71. It leaves
    ''' Exento and Gravado untouched.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("43A")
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
                    ' Uses the same formula as p_43_LiquidacionFondoAhorroTrabajador, based on
                    ' 54A and 71.
                    .Total = mCONCEPTOS.Item("54A").AcumuladoAnual - (mCONCEPTOS.Item("71").Total / 2)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This combines the pending savings refunds into 44Z and then empties the sources. It must run
    ''' after 44 and 44A are computed or their amounts are lost.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' If the entry is captured but all captures are zero, the previous Total is kept.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' For example, 44 = 300, 44A = 300 and 28 = 150 give 750.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Zeroing the sources makes a second call without captures produce 0, because the
                ' sum would then read zeros.
                .Item("44").Total = 0 '' SE REGISTRA EL SALDO PENDIENTE DE FAHOtrabajador
                .Item("44A").Total = 0 '' SE REGISTRA EL SALDO PENDIENTE DE FAHOEmpresa
                .Item("28").Total = 0 '' SE REGISTRA EL SALDO PENDIENTE DE FAHOEmpresaPatron
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The grocery vouchers are either captured or computed as a percentage of wages. Either way
    ''' they are limited to 30 minimum wages rounded to whole units, and the exempt part is added to
    ''' EXEN.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

        Dim BimDespensa As Double, mPorcentaje As Double, Mcont As Integer, mExento As Double, mFactor As Double

        Try
            With mTRABAJADOR
                ' The day count comes from CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior for the
                ' trimmed worker key, the period's year and its accumulation month. It is used
                ' only when the entry is not captured.
                Dim mDiasVigentes As Double = CLS_TRABAJADORc.GetTrabajadorVigenteMesAnterior(.Clave.Trim, mPERIODO.Ejercicio, mPERIODO.MesAcumula)
                If mCONCEPTOS.Item("45").Capturado Then
                    ' For example, a minimum wage of 100 gives a ceiling of 3000. Cap1 = 3500 then
                    ' yields 3000 exempt and 500 added to PGR1.
                    BimDespensa = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                    BimDespensa = Math.Round(BimDespensa, 0)
                    mCONCEPTOS.Item("45").Total = mCONCEPTOS.Item("45").Cap1
                    mExento = IIf(mCONCEPTOS.Item("45").Total <= BimDespensa, mCONCEPTOS.Item("45").Total, BimDespensa)
                    mCONCEPTOS.Item("EX49").Total = mExento
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)
                    mCONCEPTOS.Item("49").Exento = mExento
                    mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                ElseIf mDiasVigentes <> 0 Then
                    Mcont = CInt(mDiasVigentes)
                    BimDespensa = CDbl(MOD_FUNCIONES.GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30
                    BimDespensa = Math.Round(BimDespensa, 0)
                    mFactor = 0
                    mCONCEPTOS.Item("45").Total = 0
                    ' Only the first sequence of payroll types 1 or 2 computes a factor. Any other
                    ' period leaves it at 0, giving a zero Total.
                    If (mPERIODO.TipoNomina = 1 And mPERIODO.SecuenciaActual = 1) Or (mPERIODO.TipoNomina = 2 And mPERIODO.SecuenciaActual = 1) Then
                        If mCONCEPTOS.Item("45").Capturado Then
                            mFactor = mCONCEPTOS.Item("45").Cap1
                        Else
                            mPorcentaje = 0
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPorcentaje = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaSp
                            Else
                                mPorcentaje = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.ValesDespensaCp
                            End If
                            ' Concept 14's Total is added to wages for the day count before the
                            ' percentage ("S" workers use ValesDespensaSp, all others use
                            ' ValesDespensaCp).
                            mFactor = ((mTRABAJADOR.SueldoDiario * Mcont) + mCONCEPTOS.Item("14").Total) * mPorcentaje
                        End If
                    End If
                    If mFactor > BimDespensa Then mFactor = BimDespensa
                    ' The amount is rounded to whole units, and only a fraction above 0.5 rounds
                    ' up. For example, 1234.51 becomes 1235, while 1234.5 becomes 1234.
                    If mFactor - Fix(CDec(mFactor)) > 5 / 10 Then
                        mFactor = Fix(CDec(mFactor)) + 1
                    Else
                        mFactor = Fix(CDec(mFactor))
                    End If
                    mCONCEPTOS.Item("45").Total = mFactor
                    ' The factor is already capped at the rounded ceiling and rounding cannot
                    ' exceed it, so the exempt amount equals the Total here and PGR1 receives
                    ' zero.
                    mExento = IIf(mCONCEPTOS.Item("45").Total <= BimDespensa, mCONCEPTOS.Item("45").Total, BimDespensa)
                    mCONCEPTOS.Item("EX49").Total = mExento
                    mCONCEPTOS.Item("EXEN").Total += mCONCEPTOS.Item("EX49").Total
                    mCONCEPTOS.Item("PGR1").Total += (mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("EX49").Total)
                    mCONCEPTOS.Item("49").Exento = mExento
                    mCONCEPTOS.Item("49").Gravado = mCONCEPTOS.Item("49").Total - mCONCEPTOS.Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_ValesDespensa_ (" & mTRABAJADOR.Clave.Trim() & "): " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' The incapacity subsidy has no Capturado check. With all captures zero, the incoming Total is
    ''' kept.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            '46 SUBSIDIO POR INCAPACIDAD
            With mCONCEPTOS
                If .Item("46").Cap1 <> 0 Then
                    ' Cap1 is days paid at 40% of SueldoDiario. For example, 5 days at 200 gives
                    ' 400. Cap2 is days at full SueldoDiario, and Cap3 is a fixed amount.
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * 0.4 * .Item("46").Cap1
                ElseIf .Item("46").Cap2 <> 0 Then
                    .Item("46").Total = mTRABAJADOR.SueldoDiario * .Item("46").Cap2
                ElseIf .Item("46").Cap3 <> 0 Then
                    .Item("46").Total = .Item("46").Cap3
                End If
                ' The full Total is added to PGR1 as taxable.
                .Item("PGR1").Total += .Item("46").Total
                .Item("46").Exento = 0
                .Item("46").Gravado = .Item("46").Total - .Item("46").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)

        End Try
    End Function

End Class
