' Computes the withholding-tax concepts of a payroll calculation. Each method reads and writes
' entries of a concept collection keyed by code strings such as "PGR1", "IMP1", "CRED", "51" and
' "51A", mostly through their Total, Capturado and Cap1–Cap3 members. Manually captured values
' generally take precedence over computed ones. The computed tax applies a CLS_TABLAS_IMPUESTOS
' row as (base − LimiteInferior) × Excedente/100 + CuotaFija. Some methods read totals that others
' write ("01A" feeds 51G and 51J, and 51J feeds 51F), so call order within a pass matters. Every
' method shows exceptions in a MessageBox and swallows them, which can leave concepts partly
' updated.
Imports MINETRA_LOGIC.CLS_FORMULA
Imports MINETRA_LOGIC.CLS_CTRLNOMF.CLS_INCAPACIDADc
Imports ESPIRIT.LIBRERIA
Imports GINGER.CLS_UTILERIAS

Partial Public Class CLS_IXLEDOR
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the period's tax by spreading a monthly figure over the sequences left in the
    ''' month. It builds a projected monthly base from PGR1, takes IMP1 and CRED from the tables,
    ''' subtracts what mANUALES already holds for the month, and divides the remainder over the
    ''' remaining sequences. The net result then goes to 51 when positive or 51A when negative. No
    ''' Return statement is reached, so the caller receives Nothing.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR

            With mCONCEPTOS
                Dim mSUELDO_PERCIBIDO As Double
                Dim mLIMINF, mCUOTAFIJA, mEXCEDENTE, mTOTALISR, mTOTAL_CRED As Double

                Dim mISR_NETO As Double
                Dim MAX_SECUENCIAS As Integer
                Dim mTABLA As CLS_TABLAS_IMPUESTOS
                Dim mTABLA_CREDITO As CLS_TABLAS_IMPUESTOS


                ' Counts the current sequence and every later one in the month. For example,
                ' SecuenciasMes = 4 and SecuenciaActual = 2 gives 3. The floor of 1 keeps the
                ' divisions further down from dividing by zero or by a negative number.
                MAX_SECUENCIAS = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                If MAX_SECUENCIAS <= 0 Then MAX_SECUENCIAS = 1


                ' A captured PGR1 replaces the projection: Cap1 becomes both the Total and the
                ' monthly base as it stands.
                If .Item("PGR1").Capturado Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mSUELDO_PERCIBIDO = .Item("PGR1").Total
                Else
                    ' Projects the month: this period's PGR1 repeated over the remaining
                    ' sequences, plus what has already been accumulated this month. For example,
                    ' 2000 × 3 + 4000 = 10000.
                    mSUELDO_PERCIBIDO = .Item("PGR1").Total * MAX_SECUENCIAS + mANUALES.Item("PGR1").AcumuladoMensual
                End If

                ' When this period's PGR1 total is zero or negative, no table lookup happens, and
                ' IMP1, CRED and SUBS are all set to zero.
                If .Item("PGR1").Total > 0 Then
                    mTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSUELDO_PERCIBIDO)
                    Dim mTABLA_SUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSUELDO_PERCIBIDO)

                    mTABLA_CREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSUELDO_PERCIBIDO)

                    If .Item("IMP1").Capturado Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    Else
                        mLIMINF = mTABLA.LimiteInferior
                        mCUOTAFIJA = mTABLA.CuotaFija
                        mEXCEDENTE = mTABLA.Excedente / 100
                        ' Worked example with a table row of LimiteInferior 8000, Excedente 20 and
                        ' CuotaFija 500, and a base of 10000: (10000 − 8000) × 0.20 + 500 = 900
                        ' for the month.
                        mTOTALISR = (mSUELDO_PERCIBIDO - mLIMINF) * mEXCEDENTE + mCUOTAFIJA

                        ' Only the part of the monthly tax not yet accumulated in earlier
                        ' sequences is kept. For example, 900 − 300 = 600.
                        .Item("IMP1").Total = mTOTALISR - mANUALES.Item("IMP1").AcumuladoMensual
                    End If

                    If .Item("CRED").Capturado Then
                        .Item("CRED").Total = .Item("CRED").Cap1
                    Else
                        ' The credit is the table row's fixed amount only. No excess rate is
                        ' applied.
                        mTOTAL_CRED = mTABLA_CREDITO.CuotaFija

                        .Item("CRED").Total = mTOTAL_CRED - mANUALES.Item("CRED").AcumuladoMensual
                    End If


                    ' The remaining monthly amounts are split evenly over the sequences left. For
                    ' example, 600 / 3 = 200 for this period. A captured IMP1 or CRED is divided
                    ' here as well.
                    .Item("IMP1").Total = .Item("IMP1").Total / MAX_SECUENCIAS
                    .Item("CRED").Total = .Item("CRED").Total / MAX_SECUENCIAS

                Else
                    .Item("IMP1").Total = 0
                    .Item("CRED").Total = 0
                    .Item("SUBS").Total = 0
                End If

                ' When the net is exactly zero, neither branch runs, so 51 and 51A keep whatever
                ' totals they already had.
                mISR_NETO = .Item("IMP1").Total - .Item("CRED").Total
                If mISR_NETO > 0 Then
                    .Item("51").Total = mISR_NETO
                    .Item("51A").Total = 0
                ElseIf mISR_NETO < 0 Then
                    .Item("51").Total = 0
                    .Item("51A").Total = mISR_NETO
                End If


                ' A nonzero Cap converts to True, so the first nonzero of Cap1, Cap2 and Cap3
                ' wins. 51A is cleared whenever 51 is captured, even if all three Caps are zero.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If

                    .Item("51A").Total = 0
                End If

                ' Runs after the 51 override. If both 51 and 51A are captured, 51A keeps its
                ' captured value and 51 ends as zero.
                If .Item("51A").Capturado Then
                    If .Item("51A").Cap1 Then
                        .Item("51A").Total = .Item("51A").Cap1
                    ElseIf .Item("51A").Cap2 Then
                        .Item("51A").Total = .Item("51A").Cap2
                    ElseIf .Item("51A").Cap3 Then
                        .Item("51A").Total = .Item("51A").Cap3
                    End If

                    .Item("51").Total = 0
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Hands the entire calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto with the
    ''' Operacion argument unchanged. Any exception is shown and swallowed, and Nothing is returned
    ''' either way.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " + ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Computes IMP1, SUBS, SUBN and CRED for one period. It scales the period's PGR1 up to a
    ''' monthly equivalent, applies the tables to that, and scales each result back down by the same
    ''' ratio. Cap overrides on PGR1, IMP1, CRED, 51 and 51A are then applied in that order.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mTRAB As CLS_TRABAJADORc
        Try
            mTRAB = mTRABAJADOR

            With mCONCEPTOS
                Dim mSUELDO_PERCIBIDO As Double
                Dim mLIMINF, mLIMINFSUBS, mCUOTAFIJA, mCUOTAFIJASUBS, mEXCEDENTE, mEXCEDENTESUBS, mTOTALISR, mTOTALSUBS, mSUBSIDIO, mTOTAL_CRED As Double

                Dim mISR_NETO As Double
                Dim mDIASAJUSTE As Double

                mDIASAJUSTE = gPARAMS02.DiasProyecta
                mDIASAJUSTE = 30.4166

                ' The sum of DNOM and DPEND is the period's divisor in the scaling both ways. It
                ' turns PGR1 into a monthly figure and turns monthly table results back into
                ' period amounts.
                mSUELDO_PERCIBIDO = .Item("DNOM").Total + .Item("DPEND").Total

                ' Turns the period amount into a monthly equivalent through a daily rate. Example:
                ' 5000 / 15 × 30.4166 ≈ 10138.87. If DNOM + DPEND is zero, the monthly
                ' equivalent is taken as 0.
                Dim mSUELDO_DIARIO As Double = If(mSUELDO_PERCIBIDO <> 0, .Item("PGR1").Total / mSUELDO_PERCIBIDO * mDIASAJUSTE, 0.0)

                ' The first nonzero Cap of PGR1 replaces its Total, and the monthly equivalent is
                ' recomputed from the new Total. No Capturado check is made here.
                If .Item("PGR1").Cap1 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap1
                    mSUELDO_DIARIO = If(mSUELDO_PERCIBIDO <> 0, .Item("PGR1").Total / mSUELDO_PERCIBIDO * mDIASAJUSTE, 0.0)
                ElseIf .Item("PGR1").Cap2 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap2
                    mSUELDO_DIARIO = If(mSUELDO_PERCIBIDO <> 0, .Item("PGR1").Total / mSUELDO_PERCIBIDO * mDIASAJUSTE, 0.0)
                ElseIf .Item("PGR1").Cap3 <> 0 Then
                    .Item("PGR1").Total = .Item("PGR1").Cap3
                    mSUELDO_DIARIO = If(mSUELDO_PERCIBIDO <> 0, .Item("PGR1").Total / mSUELDO_PERCIBIDO * mDIASAJUSTE, 0.0)
                End If

                ' All three table rows are chosen by the monthly equivalent, not by the raw period
                ' amount.
                Dim mTABLA = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(mSUELDO_DIARIO)
                Dim mTABLA_SUBSIDIO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(mSUELDO_DIARIO)

                Dim mTABLA_CREDITO = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(mSUELDO_DIARIO)

                mLIMINF = mTABLA.LimiteInferior
                mCUOTAFIJA = mTABLA.CuotaFija
                mEXCEDENTE = mTABLA.Excedente / 100
                mTOTALISR = (mSUELDO_DIARIO - mLIMINF) * mEXCEDENTE + mCUOTAFIJA

                ' Converts the monthly tax back to the period. For example, 1000 / 30.4166 × 15 ≈
                ' 493.15.
                .Item("IMP1").Total = mTOTALISR / mDIASAJUSTE * mSUELDO_PERCIBIDO

                ' A captured IMP1 replaces the computed tax only when one of its Caps is nonzero.
                ' Otherwise the computed value stays.
                If .Item("IMP1").Capturado Then
                    If .Item("IMP1").Cap1 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap1
                    ElseIf .Item("IMP1").Cap2 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap2
                    ElseIf .Item("IMP1").Cap3 <> 0 Then
                        .Item("IMP1").Total = .Item("IMP1").Cap3
                    End If
                End If

                mLIMINFSUBS = mTABLA_SUBSIDIO.LimiteInferior
                mCUOTAFIJASUBS = mTABLA_SUBSIDIO.CuotaFija
                mEXCEDENTESUBS = mTABLA_SUBSIDIO.Excedente / 100
                ' The subsidy base multiplies the excess by both the tax-table rate (mEXCEDENTE)
                ' and the subsidy-table rate, adds the subsidy fixed amount, and then scales the
                ' result by gPARAMS02.FactorSubcidio.
                mTOTALSUBS = ((mSUELDO_DIARIO - mLIMINFSUBS) * mEXCEDENTE * mEXCEDENTESUBS + mCUOTAFIJASUBS) * gPARAMS02.FactorSubcidio

                .Item("SUBS").Total = mTOTALSUBS / mDIASAJUSTE * mSUELDO_PERCIBIDO

                ' SUBN is the portion left out by FactorSubcidio. For example, with an unfactored
                ' amount of 100 and a factor of 0.8, SUBS gets 80 and SUBN gets 20, both before
                ' scaling to the period.
                .Item("SUBN").Total = ((mSUELDO_DIARIO - mLIMINFSUBS) * mEXCEDENTE * mEXCEDENTESUBS + mCUOTAFIJASUBS - mTOTALSUBS) / mDIASAJUSTE * mSUELDO_PERCIBIDO

                mTOTAL_CRED = mTABLA_CREDITO.CuotaFija
                .Item("CRED").Total = mTOTAL_CRED / mDIASAJUSTE * mSUELDO_PERCIBIDO

                ' Overrides CRED from the first nonzero Cap without checking Capturado.
                If .Item("CRED").Cap1 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap1
                ElseIf .Item("CRED").Cap2 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap2
                ElseIf .Item("CRED").Cap3 <> 0 Then
                    .Item("CRED").Total = .Item("CRED").Cap3
                End If

                ' Both SUBS and CRED reduce the tax. A net of exactly zero falls to the Else
                ' branch, which sets both 51 and 51A to zero.
                mISR_NETO = .Item("IMP1").Total - (.Item("SUBS").Total + .Item("CRED").Total)
                If mISR_NETO > 0 Then
                    .Item("51").Total = mISR_NETO
                    .Item("51A").Total = 0
                Else
                    .Item("51").Total = 0
                    .Item("51A").Total = mISR_NETO
                End If

                ' The 51 override leaves 51A as it is. Only its own Caps replace the computed 51.
                If .Item("51").Capturado Then
                    If .Item("51").Cap1 <> 0 Then
                        .Item("51").Total = .Item("51").Cap1
                    ElseIf .Item("51").Cap2 <> 0 Then
                        .Item("51").Total = .Item("51").Cap2
                    ElseIf .Item("51").Cap3 <> 0 Then
                        .Item("51").Total = .Item("51").Cap3
                    End If
                End If

                ' The 51A Caps override its total whether or not the concept is flagged as
                ' captured.
                If .Item("51A").Cap1 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap1
                ElseIf .Item("51A").Cap2 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap2
                ElseIf .Item("51A").Cap3 <> 0 Then
                    .Item("51A").Total = .Item("51A").Cap3
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes 51B for concepts 30, 21 and 29 when their Reglamento is 86. For each one, it
    ''' prorates the concept's taxable amount to 30 days and measures how much the tax on the
    ''' monthly salary rises when that share is added. The resulting marginal rate is applied to the
    ''' full amount, and the three results are summed into 51B.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mCOLL As CLS_COLLECTION_CONCEPTOS
        'Reglamento 86
        Dim mSUELDO_DIARIO, mISPTGRAVADO, mISPTEXENTO, mISPTTOTAL As Double
        Dim mDIAS As Integer
        Dim mISPTGRAVADO1, mISPTEXENTO1, mISPTTOTAL1 As Double
        Dim mISPTGRAVADO2, mISPTEXENTO2, mISPTTOTAL2 As Double

        Dim mGRAVADO, mEXENTO As Double
        Dim mRGRAVADO, mREXENTO As Double
        Dim mGRAVADO21, mEXENTO21, mRGRAVADO21, mISPTEXENTO21 As Double
        Dim mGRAVADO29, mEXENTO29, mRGRAVADO29, mISPTEXENTO29 As Double

        Dim mISPT As New CLS_IMPUESTOS
        Dim mISPT1 As New CLS_IMPUESTOS
        Dim mISPT2 As New CLS_IMPUESTOS

        Try
            mCOLL = mCONCEPTOS
            mISPTTOTAL2 = 0 '29
            mISPTTOTAL1 = 0 '21
            mISPTTOTAL = 0  '30

            mDIAS = 30

            ' The daily salary times 30 days gives the monthly base. The tax on this base alone,
            ' computed next, is the baseline for every concept below.
            mSUELDO_DIARIO = mTRABAJADOR.SueldoDiario * mDIAS

            mISPT.CalculoReglamento113SinSubsEmp_(mSUELDO_DIARIO)

            If mCOLL.Item("30").Reglamento = 86 Then
                ' A captured 51B supplies concept 30's part directly from Cap1, and the marginal
                ' calculation is skipped.
                If mCOLL.Item("51B").Capturado Then
                    mISPTTOTAL = mCOLL.Item("51B").Cap1
                Else

                    ' mGRAVADO is the taxable part of 30, and mEXENTO holds its 30-day share.
                    ' Example: 3650 taxable gives 3650 / 365 × 30 = 300. If the tax on base + 300
                    ' is 60 above the baseline tax, the rate is 60 / 300 = 0.2 and the result is
                    ' 3650 × 0.2 = 730.
                    mGRAVADO = mCOLL.Item("30").Total - mCOLL.Item("EX30").Total
                    mEXENTO = mGRAVADO / 365 * mDIAS

                    mRGRAVADO = mSUELDO_DIARIO + mEXENTO

                    mISPT1.CalculoReglamento113SinSubsEmp_(mRGRAVADO)

                    mISPTEXENTO = mISPT1.ISPT - mISPT.ISPT

                    If mEXENTO <> 0 Then
                        mISPTGRAVADO1 = mISPTEXENTO / mEXENTO
                        mISPTTOTAL = mGRAVADO * mISPTGRAVADO1
                    Else
                        mISPTTOTAL = 0
                    End If

                    ' Concept 30's result is zeroed when 890Z or 590Z is captured and either has a
                    ' nonzero Cap1.
                    If (mCOLL.Item("890Z").Capturado Or mCOLL.Item("590Z").Capturado) And (mCOLL.Item("890Z").Cap1 <> 0 Or mCOLL.Item("590Z").Cap1 <> 0) Then
                        mISPTTOTAL = 0
                    End If
                End If

            Else
                mISPTTOTAL = 0
            End If


            ' Applies the same marginal-rate method to concept 21, net of EX21. A zero share gives
            ' zero.
            If mCOLL.Item("21").Reglamento = 86 Then
                mGRAVADO21 = mCOLL.Item("21").Total - mCOLL.Item("EX21").Total
                mEXENTO21 = mGRAVADO21 / 365 * mDIAS

                mRGRAVADO21 = mSUELDO_DIARIO + mEXENTO21

                mISPT2.CalculoReglamento113SinSubsEmp_(mRGRAVADO21)

                mISPTEXENTO21 = mISPT2.ISPT - mISPT.ISPT

                If mEXENTO21 <> 0 Then
                    mISPTGRAVADO2 = mISPTEXENTO21 / mEXENTO21
                    mISPTTOTAL1 = mGRAVADO21 * mISPTGRAVADO2
                Else
                    mISPTTOTAL1 = 0
                End If

            Else
                mISPTTOTAL1 = 0
            End If


            If mCOLL.Item("29").Reglamento = 86 Then

                ' Concept 29 is used at its full Total, with no exempt amount subtracted.
                mGRAVADO29 = mCOLL.Item("29").Total
                mEXENTO29 = mGRAVADO29 / 365 * mDIAS

                mRGRAVADO29 = mSUELDO_DIARIO + mEXENTO29

                ' mISPT2 is recalculated here. The concept 21 difference was already read into
                ' mISPTEXENTO21 above, so it is not affected.
                mISPT2.CalculoReglamento113SinSubsEmp_(mRGRAVADO29)

                mISPTEXENTO29 = mISPT2.ISPT - mISPT.ISPT

                If mEXENTO29 <> 0 Then
                    mISPTGRAVADO2 = mISPTEXENTO29 / mEXENTO29
                    mISPTTOTAL2 = mGRAVADO29 * mISPTGRAVADO2
                Else
                    mISPTTOTAL2 = 0
                End If

            Else
                mISPTTOTAL2 = 0
            End If


            ' A captured 51B takes Cap1 as it stands. A computed sum is floored at zero.
            If mCOLL.Item("51B").Capturado Then
                mCOLL.Item("51B").Total = mCOLL.Item("51B").Cap1
            Else
                mCOLL.Item("51B").Total = mISPTTOTAL + mISPTTOTAL1 + mISPTTOTAL2
                If mCOLL.Item("51B").Total < 0 Then mCOLL.Item("51B").Total = 0
            End If

            '''''     23.11.2016   conversion de calculos nominas.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                ' Periods that are IsEspecial but not IsEspecial2 clear the regular tax concepts,
                ' so only the adjustment concepts carry tax in those periods.
                mCOLL.Item("51A").Total = 0
                mCOLL.Item("51").Total = 0
                mCOLL.Item("IMP1").Total = 0
                mCOLL.Item("CRED").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("CLS_IXLEDOR.d__REGLAMENTO_86_ : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Fills 51C either from its Caps or by applying an effective tax rate to PGR3. The rate is the
    ''' tax on one month's salary divided by that salary, where the month is the calendar month of
    ''' the period's start date.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)

            Dim mDIAS As Integer
            Dim mSUELDO_DIARIO As Double
            Dim mISPTGRAVADO As Double = 0
            Dim mISPTEXENTO As Double
            Dim mISPT As New CLS_IMPUESTOS

        Try
            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO

                mCONCEPTO = .Item("51C")

                ' Takes the first nonzero Cap. If all are zero, the total is zero.
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else

                    ' The month length comes from the calendar, so the base uses 28 to 31 days
                    ' depending on FechaInicial.
                    mDIAS = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                    mSUELDO_DIARIO = mTRABAJADOR.SueldoDiario * mDIAS

                    mISPT.CalculoReglamento113SinSubsEmp_(mSUELDO_DIARIO)

                    ' Effective rate = tax / base. For example, 3100 of tax on a 31 × 500 = 15500
                    ' base gives 0.2, and a PGR3 total of 2000 then gives 400.
                    mISPTGRAVADO = mISPT.ISPT / mSUELDO_DIARIO
                    mISPTEXENTO = .Item("PGR3").Total * mISPTGRAVADO

                    ' A negative result is not kept in 51C. Its absolute value goes to concept
                    ' "800" and 51C is set to zero.
                    If mISPTEXENTO < 0 Then
                        mCONCEPTOS("800").Total = mISPTEXENTO * -1
                        mCONCEPTO.Total = 0
                    Else
                        mCONCEPTO.Total = mISPTEXENTO
                    End If
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Moves a captured 51D Cap1 into 890Z or 590Z according to its sign, then resets 51D
    ''' completely.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(
                                      ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'Insertar 51D en un 590Z o 890Z

            With mCONCEPTOS
                Dim mCONCEPTO As CLS_CONCEPTO
                mCONCEPTO = .Item("51D")

                If mCONCEPTO.Capturado Then
                    ' A negative Cap1 goes to 890Z as a positive amount. A positive one goes to
                    ' 590Z. Either way the target's Total is overwritten, not added to.
                    If mCONCEPTO.Cap1 Then
                        If mCONCEPTO.Cap1 < 0 Then
                            .Item("890Z").Total = mCONCEPTO.Cap1 * -1
                        ElseIf mCONCEPTO.Cap1 > 0 Then
                            .Item("590Z").Total = mCONCEPTO.Cap1
                        End If
                    End If

                    ' Clearing all Caps, Total, Exento and the Capturado flag means any later
                    ' reading of 51D in the same pass finds it uncaptured and zero.
                    .Item("51D").Cap1 = 0
                    .Item("51D").Cap2 = 0
                    .Item("51D").Cap3 = 0
                    .Item("51D").Total = 0
                    .Item("51D").Exento = 0
                    .Item("51D").Capturado = False
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51B from its first nonzero Cap. If all three are zero, the existing Total is left
    ''' untouched.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("51B").Cap1 Then
                    .Item("51B").Total = .Item("51B").Cap1
                ElseIf .Item("51B").Cap2 Then
                    .Item("51B").Total = .Item("51B").Cap2
                ElseIf .Item("51B").Cap3 Then
                    .Item("51B").Total = .Item("51B").Cap3
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51C from Cap1 when captured. Otherwise it draws down every "51C" saldo by its
    ''' installment, accumulating into the total.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            If mCONCEPTOS.Item("51C").Capturado Then
                If mCONCEPTOS.Item("51C").Cap1 Then
                    mCONCEPTOS.Item("51C").Total = mCONCEPTOS.Item("51C").Cap1
                Else
                    mCONCEPTOS.Item("51C").Total = 0
                End If
            ElseIf mSALDOS IsNot Nothing Then
                Dim mSALDO As CLS_SALDOS
                Dim mDESCUENTO_SALDO As Double
                For Each mSALDO In mSALDOS
                    If mSALDO.ClaveConcepto = "51C" Then
                        mDESCUENTO_SALDO = mSALDO.Saldo - mSALDO.Descuento
                        ' Adds the installment while the balance exceeds it, and otherwise adds
                        ' whatever balance is left. For example, balance 1000 with installment 300
                        ' adds 300 and leaves 700, while balance 200 with installment 300 adds 200
                        ' and leaves 0. Totals add up across several matching saldos, but Saldo
                        ' keeps only the last one's remainder.
                        mCONCEPTOS.Item("51C").Total += IIf(mDESCUENTO_SALDO > 0, mSALDO.Descuento, mSALDO.Saldo)
                        mCONCEPTOS.Item("51C").Saldo = IIf(mDESCUENTO_SALDO > 0, mDESCUENTO_SALDO, 0)
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets 51E from its first nonzero Cap. If all three are zero, the existing Total is left
    ''' untouched.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(
                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                    ByVal mPERIODO As CLS_PERIODO,
                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51E").Cap1 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses Cap1 as the total only when captured, and always zeroes Exento and Gravado. The methods
    ''' for 51C, 51D, 51E, 51H and 51I below follow the same pattern.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51B").Capturado Then
                    .Item("51B").Total = .Item("51B").Cap1
                End If

                .Item("51B").Exento = 0
                .Item("51B").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51C").Capturado Then
                    .Item("51C").Total = .Item("51C").Cap1
                End If

                .Item("51C").Exento = 0
                .Item("51C").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51C_ISR_INDEM_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("51D").Capturado Then
                    .Item("51D").Total = .Item("51D").Cap1
                End If

                .Item("51D").Exento = 0
                .Item("51D").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51E").Capturado Then
                    .Item("51E").Total = .Item("51E").Cap1
                End If

                .Item("51E").Exento = 0
                .Item("51E").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 51G is always 10% of 01A's total, with no capture override. For example, 01A of 1000 gives
    ''' 100.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mTOTAL_VAR As Double
                mTOTAL_VAR = .Item("01A").Total
                mTOTAL_VAR = mTOTAL_VAR * 0.1
                .Item("51G").Total = mTOTAL_VAR
            End With
        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51H").Capturado Then
                    .Item("51H").Total = .Item("51H").Cap1
                End If

                .Item("51H").Exento = 0
                .Item("51H").Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " & ex.Message)
        End Try
    End Function

    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51I").Capturado Then
                    .Item("51I").Total = .Item("51I").Cap1
                End If

                .Item("51I").Exento = 0
                .Item("51I").Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unless captured, 51J is 16% of 01A stored as a negative amount. For example, 01A of 1000
    ''' gives −160.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51J").Capturado Then
                    .Item("51J").Total = .Item("51J").Cap1
                Else
                    .Item("51J").Total = .Item("01A").Total * 0.16 * -1
                End If

                .Item("51J").Exento = 0
                .Item("51J").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unless captured, 51F is two thirds of 51J with the sign flipped. For example, 51J of −160
    ''' gives 106.67. It reads whatever 51J holds at the time, so 51J must be computed first.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51F").Capturado Then
                    .Item("51F").Total = .Item("51F").Cap1
                Else
                    .Item("51F").Total = .Item("51J").Total / 3 * 2 * -1
                End If

                .Item("51F").Exento = 0
                .Item("51F").Gravado = 0

            End With
        Catch ex As Exception
            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)
        End Try
    End Function

End Class
