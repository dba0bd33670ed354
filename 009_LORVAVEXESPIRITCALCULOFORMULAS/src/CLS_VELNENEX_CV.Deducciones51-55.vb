' Works out the deduction concepts 51 to 55 of one worker's payroll run: income tax (ISPT) and its
' adjustments, the IMSS worker contribution, food vouchers, savings fund and alimony. Every method
' reads and writes entries of the shared mCONCEPTOS collection, keyed by concept code, through
' their Total, Cap1 to Cap3, Capturado, Saldo and Exento fields. A concept marked Capturado has
' values keyed in by hand, and these generally replace the computed amount. Several methods read
' totals that other methods set, so call order matters: d_53 copies 45, d_54 copies 42, and d_55
' uses the totals of 51, 51A and 52. Each method catches its own exceptions and shows them in a
' message box, so a failure leaves any totals already written in place and the run goes on.
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_VARIABLES
Imports MINETRA.MINETRACORE.V5.MOD_MINETRAFUNCTIONS
Imports MINETRA.MINETRACORE.V5
Imports MINETRA.MINETRACORE.V5.MOD_MINETRAFORMS
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO


    ''' <summary>
    ''' Calcula el ISPT de nomina
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen( _
                                      ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal Operacion As String) As Object
        Try
            ' All the work is delegated to the shared module routine, which receives every input,
            ' including Operacion. Nothing is assigned to the function's result, so the caller
            ' always gets Nothing.
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            ' The exception is shown and then swallowed, so the caller cannot tell a failed tax
            ' calculation from a successful one.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reglamento 86
    ''' </summary>
    Public Overridable Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Three separate tax calculators are kept: one for the base salary alone, one for base
        ' plus the share from concept 30, and one for base plus the share from concept 21. Taking
        ' the difference of their ISPT values isolates the extra tax caused by each added income.
        Dim Impuestos As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim Impuestos86 As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Dim ImpuestosVaca As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Try
            With mCONCEPTOS
                Dim mDiasPeriodo As Integer
                Dim mSueldoBaseMensual As Double
                Dim mAguinaldoBaseMensual As Double
                Dim mAguinaldoBaseMensual2 As Double
                Dim mAguinaldoUpdatedBaseMensual As Double
                Dim mAguinaldoUpdatedBaseMensual2 As Double

                Dim mTotalISR_Aguinaldo As Double
                Dim mTotalISR6_Aguinaldo As Double
                Dim mTotalISRProyectado As Double
                Dim mTotalISR6Proyectado As Double
                Dim mTotalISR6A_Aguinaldo As Double
                ' -------------------------------------
                ' 1. Aguinaldo Sin Vacaciones
                ' -------------------------------------
                mDiasPeriodo = 30
                ' The base month here is fixed at 30 days whatever the real length of the period,
                ' unlike d_51xx_REGLAMENTO_79_, which uses the calendar month.
                mSueldoBaseMensual = mTRABAJADOR.SueldoDiario * mDiasPeriodo
                ' Impuestos.ISPT becomes the reference tax on salary alone, and both branches
                ' below subtract it.
                Impuestos.CalculoReglamento113SinSubsEmp_(mSueldoBaseMensual)
                ' ----------------------------------------------------------------
                ' 3. Calcular el aguinaldo aplicable (No Exento) 
                ' ----------------------------------------------------------------
                If .Item("30").Reglamento = 86 Then
                    ' A captured 51B Cap1 is taken directly as this part of the tax. That skips
                    ' the calculation and the 890Z/590Z check below.
                    If .Item("51B").Capturado Then
                        mTotalISR_Aguinaldo = .Item("51B").Cap1
                    Else
                        ' The taxable part is the concept 30 total less its exempt portion in
                        ' EX30.
                        mAguinaldoBaseMensual = .Item("30").Total - .Item("EX30").Total
                        ' The annual amount is spread over one 30-day month. Example: a taxable
                        ' 7300 gives 7300 / 365 * 30 = 600.
                        mAguinaldoBaseMensual2 = mAguinaldoBaseMensual / (365) * mDiasPeriodo
                        mAguinaldoUpdatedBaseMensual = mSueldoBaseMensual + mAguinaldoBaseMensual2
                        Impuestos86.CalculoReglamento113SinSubsEmp_(mAguinaldoUpdatedBaseMensual)


                        ' The extra tax from adding that monthly share to the base salary.
                        mTotalISR6_Aguinaldo = Impuestos86.ISPT - Impuestos.ISPT

                        ' The guard avoids dividing by zero when nothing of concept 30 is taxable;
                        ' the tax is then 0.
                        If mAguinaldoBaseMensual2 <> 0 Then
                            ' The effective rate on the increment is applied to the whole taxable
                            ' amount. Example: if the 600 share raises ISPT by 90, the rate is
                            ' 0.15, and 7300 * 0.15 = 1095.
                            mTotalISRProyectado = mTotalISR6_Aguinaldo / mAguinaldoBaseMensual2
                            mTotalISR_Aguinaldo = mAguinaldoBaseMensual * mTotalISRProyectado
                        Else
                            mTotalISR_Aguinaldo = 0
                        End If

                        ' If either 890Z or 590Z is captured and either has a nonzero Cap1, the
                        ' computed tax for concept 30 is dropped. VB's Or and And do not
                        ' short-circuit, so all four lookups run.
                        If (.Item("890Z").Capturado Or .Item("590Z").Capturado) And (.Item("890Z").Cap1 <> 0 Or .Item("590Z").Cap1 <> 0) Then
                            mTotalISR_Aguinaldo = 0
                        End If
                    End If
                Else
                    mTotalISR_Aguinaldo = 0
                End If

                ' -------------------------------------
                ' 2. Aguinaldo con Vacaciones
                ' -------------------------------------
                If .Item("21").Reglamento = 86 Then
                    ' Concept 21 uses the same spread-and-marginal-rate method with EX21 as its
                    ' exempt part. There is no captured override and no 890Z/590Z check in this
                    ' branch.
                    mAguinaldoBaseMensual = .Item("21").Total - .Item("EX21").Total
                    mAguinaldoBaseMensual2 = mAguinaldoBaseMensual / (365) * mDiasPeriodo
                    mAguinaldoUpdatedBaseMensual2 = mSueldoBaseMensual + mAguinaldoBaseMensual2
                    ' A separate calculator keeps this result apart from Impuestos86, so the two
                    ' increments are each measured against salary alone.
                    ImpuestosVaca.CalculoReglamento113SinSubsEmp_(mAguinaldoUpdatedBaseMensual2)

                    mTotalISR6A_Aguinaldo = ImpuestosVaca.ISPT - Impuestos.ISPT
                    If mAguinaldoBaseMensual2 <> 0 Then
                        Dim mTotalISR6EProyectado As Double
                        mTotalISR6EProyectado = mTotalISR6A_Aguinaldo / mAguinaldoBaseMensual2
                        mTotalISR6Proyectado = mAguinaldoBaseMensual * mTotalISR6EProyectado
                    Else
                        mTotalISR6Proyectado = 0
                    End If
                Else
                    mTotalISR6Proyectado = 0
                End If

                ' 51B is overwritten with the sum of both parts. Either part is 0 when its concept
                ' is not under Reglamento 86.
                .Item("51B").Total = mTotalISR_Aguinaldo + mTotalISR6Proyectado

                ' In periods flagged IsEspecial but not IsEspecial2, the ordinary tax concepts 51,
                ' 51A, IMP1 and CRED are cleared, so 51B remains the only tax charged.
                If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                    .Item("51A").Total = 0
                    .Item("51").Total = 0
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                End If


            End With
        Catch ex As Exception
            ' Errors are shown and swallowed. Any totals written before the failure stay in place.
            MessageBox.Show("CLS_FLAMENCO.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reglamento 79
    ''' </summary>
    Public Overridable Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADOR, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Dim mImpuestos As CLS_IMPUESTOS = New CLS_IMPUESTOS()
        Try
            With mCONCEPTOS
                Dim mDiasPeriodo As Integer
                Dim mSueldoBaseMensual As Double
                Dim mTasa As Double = 0
                Dim mPeriodoVacacional As Double
                ' The period length is the real number of days in the calendar month of the
                ' period's start date. Example: February of a non-leap year gives 28.
                mDiasPeriodo = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                mSueldoBaseMensual = mTRABAJADOR.SueldoDiario * mDiasPeriodo
                ' This uses the CalculoReglamento113_ routine, not the SinSubsEmp_ variant that
                ' d_51x_REGLAMENTO_86_ uses.
                mImpuestos.CalculoReglamento113_(mSueldoBaseMensual)
                ' The effective tax rate on one month of salary. Example: a base of 9000 taxed 900
                ' gives 0.10.
                mTasa = mImpuestos.ISPT / mSueldoBaseMensual
                ' The PGR3 total is taxed at that flat rate. Example: PGR3 of 2000 at 0.10 gives
                ' 200.
                mPeriodoVacacional = .Item("PGR3").Total * mTasa
                ' 51C is overwritten here. d_51C_AJUSTE_CREDITO_ later either replaces it, if 51C
                ' is captured, or adds balance discounts to it.
                .Item("51C").Total = mPeriodoVacacional
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_FLAMENCO.d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            Dim mCon51D As CLS_CONCEPTO
            mCon51D = mCONCEPTOS.Item("51D")
            ' Nothing happens unless 51D was captured. A zero Cap1 still goes on to the reset
            ' below.
            If mCon51D.Capturado Then
                If mCon51D.Cap1 <> 0 Then
                    ' The sign picks the target: a negative amount goes to 890Z as a positive
                    ' value, and a positive one goes to 590Z. Example: Cap1 = -250 sets 890Z.Total
                    ' = 250.
                    If mCon51D.Cap1 < 0 Then
                        mCONCEPTOS.Item("890Z").Total = mCon51D.Cap1 * -1
                    ElseIf mCon51D.Cap1 > 0 Then
                        mCONCEPTOS.Item("590Z").Total = mCon51D.Cap1
                    End If
                End If
                ' All captures, totals and the flag of 51D are cleared, so a captured amount is
                ' moved only once. Calling the method again finds Capturado False and does
                ' nothing.
                mCONCEPTOS.Item("51D").Cap1 = 0
                mCONCEPTOS.Item("51D").Cap2 = 0
                mCONCEPTOS.Item("51D").Cap3 = 0

                mCONCEPTOS.Item("51D").Total = 0
                mCONCEPTOS.Item("51D").Exento = 0

                mCONCEPTOS.Item("51D").Capturado = False
            End If
        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
        Return Nothing
    End Function

    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                ' The first nonzero of Cap1, Cap2 and Cap3 wins, without checking Capturado. When
                ' all three are 0, the existing Total, for example from d_51x_REGLAMENTO_86_, is
                ' left unchanged.
                If .Item("51B").Cap1 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 <> 0 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try

        Return Nothing
    End Function
    Public Function d_51C_AJUSTE_CREDITO_( _
                                  ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION) As Object
        Try
            ' A captured 51C sets Total to Cap1, or to 0, and ignores the balances. The value
            ' d_51xx_REGLAMENTO_79_ may have written is replaced.
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            Else
                ' Without a capture, each balance record for concept 51C adds its installment to
                ' the current Total, so any amount already in 51C is kept.
                If Not (mSALDOS Is Nothing) Then
                    Dim mSaldo As CLS_SALDOS
                    Dim mNuevoSaldo As Double
                    For Each mSaldo In mSALDOS
                        If mSaldo.ClaveConcepto = "51C" Then
                            ' The balance that would remain after this period's scheduled
                            ' discount.
                            mNuevoSaldo = mSaldo.Saldo - mSaldo.Descuento
                            ' While the balance stays positive, the full discount is charged.
                            ' Otherwise only what is left is charged, so the charge never exceeds
                            ' the balance. Example: Saldo 300 and Descuento 500 give -200, so 300
                            ' is charged and Saldo becomes 0. Saldo 1000 and Descuento 200 charge
                            ' 200 and leave 800.
                            mCONCEPTOS.Item("51C").Total += IIf(mNuevoSaldo > 0, mSaldo.Descuento, mSaldo.Saldo)
                            ' With several 51C balance records, Total adds up all their charges,
                            ' but Saldo holds only the remainder of the last one.
                            mCONCEPTOS.Item("51C").Saldo = IIf(mNuevoSaldo > 0, mNuevoSaldo, 0)

                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' calcula la cuota obrera
    ''' </summary>
    Public Function d_52_IMSS_( _
                                 ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                 ByVal mPERIODO As CLS_PERIODO, _
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                Dim mPERIODO2 As CLS_PERIODO = mPERIODO
                Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR

                Dim mUMARef As Double
                ' The reference daily amount is UMA_Diario when concept 52 has AplicaUma = "SI",
                ' and the DF minimum wage otherwise. It is used both as the 3x threshold and as
                ' the base for the caps below.
                mUMARef = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mSMDF As Double
                mSMDF = IIf(.Item("52").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mParamDR As System.Data.DataRow()
                Dim mPorcImss As System.Data.DataRow

                Dim mCIV_Patronal_Porc As Double
                Dim mIV_Patronal_Porc As Double
                Dim mCertificacionPatrona As Double
                Dim mInvalidezPatrona As Double

                Dim mIV_Trabajador_Porc As Double
                Dim mIV_Trabajador_Cant As Double
                Dim mIV_Trabajador_Cant2 As Double
                Dim mIV_Trabajador_St As Integer
                Dim mCV_Trabajador_Cant As Double
                Dim mCV_Trabajador_Cant2 As Double
                Dim mCV_Trabajador_St As Integer
                Dim mCertificacion_Cant As Double

                Dim mDiasTrabajación As Double

                ' With concept 50 captured, the worker's days worked less the vacation (DVAC) and
                ' DPXP days are used. Otherwise the DVIG total is used.
                If .Item("50").Capturado Then
                    mDiasTrabajación = mTRABAJADOR.DiasTrabajados - (.Item("DVAC").Total + .Item("DPXP").Total)
                Else
                    mDiasTrabajación = .Item("DVIG").Total
                End If
                'ANALIZAMOS EL CONCEPTO 52
                If .Item("52").Capturado Then


                    ' A captured 52 takes the first nonzero of Cap1, Cap2 and Cap3, or 0. The
                    ' salary floor at the end can still zero it.
                    If .Item("52").Cap1 <> 0 Then
                        .Item("52").Total = .Item("52").Cap1
                    ElseIf .Item("52").Cap2 <> 0 Then
                        .Item("52").Total = .Item("52").Cap2
                    ElseIf .Item("52").Cap3 <> 0 Then
                        .Item("52").Total = .Item("52").Cap3
                    Else
                        .Item("52").Total = 0


                    End If

                Else

                    ' A worker with a movement in the period is charged in two segments. The
                    ' remaining days are priced at SalarioIntegradoAnterior, and the
                    ' DiasMovimiento days are priced at the current SueldoIntegrado. The two
                    ' amounts are then added.
                    If mTRABAJADOR2.MovimientoEnPeriodoActual(mTRABAJADOR2, mPERIODO2.FechaInicial, mPERIODO2.FechaFinal) Then

                        Dim mDiasRestantes As Double
                        Dim mDiasRestantes2 As Double
                        Dim mValesDespensa As Double
                        Dim mSueldosaCotizar As Double
                        Dim mAguinaldoUpdatedBaseMensual As Double
                        Dim mTotalISR_Aguinaldo As Double
                        Dim mTotalISR6A_Aguinaldo As Double


                        ' Example: 15 worked days with 5 movement days give 10 days at the
                        ' previous salary and 5 at the current one.
                        mDiasRestantes = (mDiasTrabajación - mTRABAJADOR.DiasMovimiento)

                        mDiasRestantes2 = mTRABAJADOR.DiasMovimiento
                        mValesDespensa = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365


                        Dim mSUELDOS As Double
                        mSUELDOS = ((.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados)

                        mSueldosaCotizar = (mTRABAJADOR.SalarioIntegradoAnterior)

                        ' The rate row is the newest one dated on or before the period's
                        ' final date. If no row qualifies, every percentage and cap
                        ' stays 0, so the computed contribution is 0.
                        mParamDR = MOD_TABLAS.dbPORCIMSS.Select("FECHA" & "<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                        If mParamDR.Length > 0 Then
                            mPorcImss = mParamDR(0)
                            ' Each rate comes from one column of the selected row, and DBNull
                            ' becomes 0. The cap from the ivst column is later paired with the ivt
                            ' rate, and the cap from cvst with the cvt rate.
                            mCIV_Patronal_Porc = IIf(Not (IsDBNull(mPorcImss.Item("cpt"))), mPorcImss.Item("cpt"), 0)
                            mIV_Patronal_Porc = IIf(Not (IsDBNull(mPorcImss.Item("pdt"))), mPorcImss.Item("pdt"), 0)
                            mCertificacionPatrona = IIf(Not (IsDBNull(mPorcImss.Item("crpt"))), mPorcImss.Item("crpt"), 0)
                            mInvalidezPatrona = IIf(Not (IsDBNull(mPorcImss.Item("ivt"))), mPorcImss.Item("ivt"), 0)

                            mIV_Trabajador_Porc = IIf(Not (IsDBNull(mPorcImss.Item("cvt"))), mPorcImss.Item("cvt"), 0)
                            mIV_Trabajador_St = CInt(IIf(Not (IsDBNull(mPorcImss.Item("cvst"))), mPorcImss.Item("cvst"), 0))
                            mCV_Trabajador_St = CInt(IIf(Not (IsDBNull(mPorcImss.Item("ivst"))), mPorcImss.Item("ivst"), 0))
                        End If
                        Dim mDiasRestantesCF As Integer
                        Dim mDiasVacaciones1 As Integer
                        Dim mPRIMA_DOMINICAL As Integer
                        ' CInt rounds to the nearest whole number, with halves going to the even
                        ' neighbor. So 10.5 days count as 10 and 11.5 as 12.
                        mDiasRestantesCF = CInt(mDiasRestantes)

                        mDiasVacaciones1 = CInt(.Item("DAUS").Total)
                        mPRIMA_DOMINICAL = CInt(.Item("DINCAP").Total)

                        ' The cpt rate applies only to salary above three times the reference. It
                        ' is charged over the segment's days plus the DAUS absence days. Example:
                        ' salary 500 and reference 100 give (500 - 300) * cpt%.
                        mIV_Trabajador_Cant = (mSueldosaCotizar - (mUMARef * 3)) * (mCIV_Patronal_Porc / 100) * (mDiasRestantesCF + mDiasVacaciones1)


                        ' A salary below three times the reference would give a negative excess,
                        ' so the result is clamped to 0.
                        If mIV_Trabajador_Cant < 0 Then
                            mIV_Trabajador_Cant = 0
                        End If

                        ' The pdt and crpt rates apply to the full salary over the same days as
                        ' the excess part.
                        mCV_Trabajador_Cant = mSueldosaCotizar * (mIV_Patronal_Porc / 100) * (mDiasRestantesCF + mDiasVacaciones1)
                        mCertificacion_Cant = mSueldosaCotizar * (mCertificacionPatrona / 100) * (mDiasRestantesCF + mDiasVacaciones1)


                        ' The ivt part uses the salary capped at ivst times the reference, and
                        ' counts only the segment days, not absence days. Example: reference 100,
                        ' cap 25 and salary 3000 give a base of 2500.
                        If mTRABAJADOR.SalarioIntegradoAnterior >= (mCV_Trabajador_St * mUMARef) Then
                            mIV_Trabajador_Cant2 = (mUMARef * mCV_Trabajador_St) * (mInvalidezPatrona / 100) * mDiasRestantesCF
                        Else
                            mIV_Trabajador_Cant2 = (mTRABAJADOR.SalarioIntegradoAnterior * (mInvalidezPatrona / 100)) * mDiasRestantesCF
                        End If

                        ' The cvt part is capped the same way, at the cvst multiple of the
                        ' reference.
                        If mTRABAJADOR.SalarioIntegradoAnterior >= (mIV_Trabajador_St * mUMARef) Then
                            mCV_Trabajador_Cant2 = (mUMARef * mIV_Trabajador_St) * (mIV_Trabajador_Porc / 100) * mDiasRestantesCF
                        Else
                            mCV_Trabajador_Cant2 = (mTRABAJADOR.SalarioIntegradoAnterior * (mIV_Trabajador_Porc / 100)) * mDiasRestantesCF
                        End If

                        If mIV_Trabajador_Cant < 0 Then
                            mIV_Trabajador_Cant = 0
                        End If

                        ' The first segment's total: the sum of the five parts at the previous
                        ' salary.
                        mTotalISR6A_Aguinaldo = mIV_Trabajador_Cant + mCV_Trabajador_Cant + mCertificacion_Cant + mIV_Trabajador_Cant2 + mCV_Trabajador_Cant2


                        Dim mDiasCotizados1 As Integer

                        mValesDespensa = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                        mSUELDOS = ((.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados)

                        ' The second segment uses the current SueldoIntegrado. Re-selecting the
                        ' rate table returns the same row, because the period date has not
                        ' changed.
                        mAguinaldoUpdatedBaseMensual = (mTRABAJADOR.SueldoIntegrado)
                        mParamDR = MOD_TABLAS.dbPORCIMSS.Select("FECHA" & "<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")
                        If mParamDR.Length > 0 Then
                            mPorcImss = mParamDR(0)
                            mCIV_Patronal_Porc = IIf(Not (IsDBNull(mPorcImss.Item("cpt"))), mPorcImss.Item("cpt"), 0)
                            mIV_Patronal_Porc = IIf(Not (IsDBNull(mPorcImss.Item("pdt"))), mPorcImss.Item("pdt"), 0)
                            mCertificacionPatrona = IIf(Not (IsDBNull(mPorcImss.Item("crpt"))), mPorcImss.Item("crpt"), 0)
                            mInvalidezPatrona = IIf(Not (IsDBNull(mPorcImss.Item("ivt"))), mPorcImss.Item("ivt"), 0)

                            mIV_Trabajador_Porc = IIf(Not (IsDBNull(mPorcImss.Item("cvt"))), mPorcImss.Item("cvt"), 0)
                            mIV_Trabajador_St = CInt(IIf(Not (IsDBNull(mPorcImss.Item("cvst"))), mPorcImss.Item("cvst"), 0))
                            mCV_Trabajador_St = CInt(IIf(Not (IsDBNull(mPorcImss.Item("ivst"))), mPorcImss.Item("ivst"), 0))
                        End If

                        mDiasCotizados1 = CInt(mDiasRestantes2)

                        Dim mDiasVacaciones2 As Integer
                        Dim mPRIMA_DOMINICAL_2 As Integer

                        ' The absence days were charged in the first half already.
                        mDiasVacaciones2 = 0
                        mPRIMA_DOMINICAL_2 = CInt(.Item("DINCAP").Total)

                        ' This follows the same five-part formula as the first segment, but uses
                        ' only the movement days. Absence days add nothing here.
                        mIV_Trabajador_Cant = (mAguinaldoUpdatedBaseMensual - (mUMARef * 3)) * (mCIV_Patronal_Porc / 100) * (mDiasCotizados1 + mDiasVacaciones2)
                        If mIV_Trabajador_Cant < 0 Then
                            mIV_Trabajador_Cant = 0
                        End If

                        mCV_Trabajador_Cant = mAguinaldoUpdatedBaseMensual * (mIV_Patronal_Porc / 100) * (mDiasCotizados1 + mDiasVacaciones2)
                        mCertificacion_Cant = mAguinaldoUpdatedBaseMensual * (mCertificacionPatrona / 100) * (mDiasCotizados1 + mDiasVacaciones2)

                        If mTRABAJADOR.SueldoIntegrado >= (mCV_Trabajador_St * mUMARef) Then

                            mIV_Trabajador_Cant2 = (mUMARef * mCV_Trabajador_St) * (mInvalidezPatrona / 100) * mDiasCotizados1
                        Else
                            mIV_Trabajador_Cant2 = (mTRABAJADOR.SueldoIntegrado * (mInvalidezPatrona / 100)) * mDiasCotizados1
                        End If

                        If mTRABAJADOR.SueldoIntegrado >= (mIV_Trabajador_St * mUMARef) Then

                            mCV_Trabajador_Cant2 = (mUMARef * mIV_Trabajador_St) * (mIV_Trabajador_Porc / 100) * mDiasCotizados1
                        Else
                            mCV_Trabajador_Cant2 = (mTRABAJADOR.SueldoIntegrado * (mIV_Trabajador_Porc / 100)) * mDiasCotizados1
                        End If

                        If mIV_Trabajador_Cant < 0 Then
                            mIV_Trabajador_Cant = 0

                        End If
                        ' The second segment's total, at the current salary.
                        mTotalISR_Aguinaldo = mIV_Trabajador_Cant + mCV_Trabajador_Cant + mCertificacion_Cant + mIV_Trabajador_Cant2 + mCV_Trabajador_Cant2


                        ' 52A is cleared and 52 becomes the sum of both segments.
                        .Item("52A").Total = 0

                        .Item("52").Total = mTotalISR6A_Aguinaldo + mTotalISR_Aguinaldo

                    Else

                        'lo que debe de calcular un trabajador normal

                        Dim mDiasCotizados2 As Integer
                        Dim mValesDespensa As Double
                        Dim mSUELDOS As Double

                        Dim mAguinaldoUpdatedBaseMensual2 As Double

                        Dim mTotalISR_Aguinaldo2 As Double

                        mValesDespensa = ((.Item("DVAC").Total * .Item("21").Total) + .Item("30").Total) / 365
                        mSUELDOS = ((.Item("10").Total + .Item("19").Total + .Item("18").Total + .Item("17").Total + .Item("45").Total) / mTRABAJADOR.DiasTrabajados)

                        ' A worker without a movement is priced entirely at the current
                        ' SueldoIntegrado.
                        mAguinaldoUpdatedBaseMensual2 = (mTRABAJADOR.SueldoIntegrado)
                        mParamDR = MOD_TABLAS.dbPORCIMSS.Select("FECHA" & "<='" & mPERIODO.FechaFinal & "'", "FECHA DESC")

                        If mParamDR.Length > 0 Then
                            mPorcImss = mParamDR(0)
                            mCIV_Patronal_Porc = IIf(Not (IsDBNull(mPorcImss.Item("cpt"))), mPorcImss.Item("cpt"), 0)
                            mIV_Patronal_Porc = IIf(Not (IsDBNull(mPorcImss.Item("pdt"))), mPorcImss.Item("pdt"), 0)
                            mCertificacionPatrona = IIf(Not (IsDBNull(mPorcImss.Item("crpt"))), mPorcImss.Item("crpt"), 0)
                            mInvalidezPatrona = IIf(Not (IsDBNull(mPorcImss.Item("ivt"))), mPorcImss.Item("ivt"), 0)

                            mIV_Trabajador_Porc = IIf(Not (IsDBNull(mPorcImss.Item("cvt"))), mPorcImss.Item("cvt"), 0)
                            mIV_Trabajador_St = CInt(IIf(Not (IsDBNull(mPorcImss.Item("cvst"))), mPorcImss.Item("cvst"), 0))
                            mCV_Trabajador_St = CInt(IIf(Not (IsDBNull(mPorcImss.Item("ivst"))), mPorcImss.Item("ivst"), 0))
                        End If


                        ' The contribution days are the days worked plus the DPEND and vacation
                        ' totals, rounded by CInt.
                        mDiasCotizados2 = CInt(mDiasTrabajación + .Item("DPEND").Total + .Item("DVAC").Total)

                        Dim mDiasVacaciones22 As Integer
                        Dim mPRIMA_DOMINICAL_22 As Integer

                        mDiasVacaciones22 = CInt(.Item("DAUS").Total)
                        mPRIMA_DOMINICAL_22 = CInt(.Item("DINCAP").Total)


                        ' This uses the same formula as the segments above. DAUS days add to the
                        ' excess, pdt and crpt parts, but not to the capped ivt and cvt parts.
                        mIV_Trabajador_Cant = (mAguinaldoUpdatedBaseMensual2 - (mUMARef * 3)) * (mCIV_Patronal_Porc / 100) * (mDiasCotizados2 + mDiasVacaciones22)
                        If mIV_Trabajador_Cant < 0 Then
                            mIV_Trabajador_Cant = 0
                        End If

                        mCV_Trabajador_Cant = mAguinaldoUpdatedBaseMensual2 * (mIV_Patronal_Porc / 100) * (mDiasCotizados2 + mDiasVacaciones22)
                        mCertificacion_Cant = mAguinaldoUpdatedBaseMensual2 * (mCertificacionPatrona / 100) * (mDiasCotizados2 + mDiasVacaciones22)

                        If mTRABAJADOR.SueldoIntegrado >= (mCV_Trabajador_St * mUMARef) Then

                            mIV_Trabajador_Cant2 = (mUMARef * mCV_Trabajador_St) * (mInvalidezPatrona / 100) * mDiasCotizados2
                        Else
                            mIV_Trabajador_Cant2 = (mTRABAJADOR.SueldoIntegrado * (mInvalidezPatrona / 100)) * mDiasCotizados2
                        End If

                        If mTRABAJADOR.SueldoIntegrado >= (mIV_Trabajador_St * mUMARef) Then
                            mCV_Trabajador_Cant2 = (mUMARef * mIV_Trabajador_St) * (mIV_Trabajador_Porc / 100) * mDiasCotizados2
                        Else
                            mCV_Trabajador_Cant2 = (mTRABAJADOR.SueldoIntegrado * (mIV_Trabajador_Porc / 100)) * mDiasCotizados2
                        End If

                        If mIV_Trabajador_Cant < 0 Then
                            mIV_Trabajador_Cant = 0
                        End If

                        ' The full contribution for the period, stored in 52, with 52A cleared.
                        mTotalISR_Aguinaldo2 = mIV_Trabajador_Cant + mCV_Trabajador_Cant + mCertificacion_Cant + mIV_Trabajador_Cant2 + mCV_Trabajador_Cant2

                        .Item("52").Total = mTotalISR_Aguinaldo2
                        .Item("52A").Total = 0


                    End If


                End If

                ' This runs after every branch, including a captured 52. A SueldoIntegrado below
                ' 1.0452 times the DF minimum wage clears both 52 and 52A. Example: a minimum of
                ' 200 gives a threshold of 209.04.
                If (mTRABAJADOR.SueldoIntegrado < gPARAMS02.SalarioMinimoDf * 1.0452) Then
                    .Item("52").Total = 0
                    .Item("52A").Total = 0
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_52_IMSS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' CONCEPTO 53
    ''' </summary>
    Public Function d_53_VALES_DESPENSA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' A captured 53 with a nonzero Cap1 sets both 53 and 45 to that amount. A captured
                ' 53 with Cap1 = 0 leaves both unchanged.
                If .Item("53").Capturado Then
                    If .Item("53").Cap1 <> 0 Then
                        .Item("53").Total = .Item("53").Cap1
                        .Item("45").Total = .Item("53").Cap1
                    End If
                Else
                    ' Otherwise 53 mirrors the voucher total already in concept 45, so 45 must be
                    ' computed first.
                    .Item("53").Total = .Item("45").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_53_VALES_DESPENSA_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' CONCEPTO 54
    ''' </summary>
    Public Function d_54_FONDO_AHORRO_( _
                                   ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("54").Capturado Then
                    ' This mirrors d_53: a nonzero captured Cap1 drives both 54 and 54A, and a
                    ' zero Cap1 leaves them unchanged.
                    If .Item("54").Cap1 <> 0 Then
                        .Item("54").Total = .Item("54").Cap1
                        .Item("54A").Total = .Item("54").Cap1
                    End If
                Else
                    ' Without a capture, both 54 and 54A copy concept 42, which therefore has to
                    ' be computed first.
                    .Item("54").Total = .Item("42").Total
                    .Item("54A").Total = .Item("42").Total
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_54_FONDO_AHORRO_ : " & ex.Message)
        End Try
        ' This method returns Nothing explicitly; the others without a Return give the same
        ' Nothing by default.
        Return Nothing
    End Function

    Public Function d_54B_DEVOLUCION_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Only a captured 54B is touched, set to Cap1 or 0. Without a capture, its Total stays
            ' as it was.
            If mCONCEPTOS.Item("54B").Capturado Then
                If mCONCEPTOS.Item("54B").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54B").Total = mCONCEPTOS.Item("54B").Cap1
                Else
                    mCONCEPTOS.Item("54B").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54B_DEVOLUCION_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function d_54C_FONDO_AHORRO_DICIEMBRE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' This follows the same rule as 54B: a captured Cap1 or 0, and an uncaptured total is
            ' left alone.
            If mCONCEPTOS.Item("54C").Capturado Then
                If mCONCEPTOS.Item("54C").Cap1 <> 0 Then
                    mCONCEPTOS.Item("54C").Total = mCONCEPTOS.Item("54C").Cap1
                Else
                    mCONCEPTOS.Item("54C").Total = 0
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("d_54C_FONDO_AHORRO_DICIEMBRE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' CONCEPTO 55
    ''' </summary>
    Public Function d_55_PENSION_ALIMENTICIA_( _
            ByVal mTRABAJADOR As CLS_TRABAJADORc, _
            ByVal mPERIODO As CLS_PERIODO, _
            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' A captured 55 uses Cap1 directly, even when it is 0.
                If .Item("55").Capturado Then
                    .Item("55").Total = .Item("55").Cap1
                Else
                    ' The worker's basic kardex is loaded before the shared calculation runs.
                    mTRABAJADOR.LoadKardexBasico()

                    ' The amount is computed from the worker and period keys plus the PERC, 51,
                    ' 51A, 52 and NOGR totals, with the remaining positions fixed at 0. Those
                    ' concepts must therefore be computed before this method in the run.
                    .Item("55").Total = CLS_CONCEPTO.CalculaPensionAlimenticia(mTRABAJADOR.ClaveCompania, mTRABAJADOR.Clave, mPERIODO.TipoNomina, mPERIODO.Clave, .Item("PERC").Total, .Item("51").Total, .Item("51A").Total, .Item("52").Total, _
                                               0, 0, 0, 0, _
                                               0, 0, _
                                               .Item("NOGR").Total)
                End If
            End With
        Catch ex As Exception
            ' Errors are shown and swallowed, and the 55 total keeps whatever value it had before
            ' the call.
            MessageBox.Show("d_55_PENSION_ALIMENTICIA_ : " & ex.Message)
        End Try
    End Function
End Class
