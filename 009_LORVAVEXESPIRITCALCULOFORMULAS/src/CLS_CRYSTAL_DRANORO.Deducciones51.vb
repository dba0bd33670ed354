' Calculates one worker's withholding income tax for a payroll period and the related tax, credit,
' subsidy, adjustment and VAT deductions, all as amounts on entries of a concept collection looked
' up by code. Most methods let a captured amount win over a computed one: either Cap1 when
' Capturado is set, or the first nonzero of Cap1, Cap2 and Cap3. The computed tax always follows
' the same bracket formula: (base minus the bracket's lower limit) times the bracket's percentage,
' plus its fixed fee. Brackets come from the CLS_TABLAS_IMPUESTOS lookups 113, 114 and 115, or
' from CLS_IMPUESTOS.CalculoReglamento113SinSubsEmp_. Some methods read totals that others write,
' so their order matters; for example d_51F_IVA_RETENIDO_ uses the 51J total. Errors are shown in
' a message box and swallowed, except in d_51_ISPT_Proyecta, which shows the error and then throws
' it again.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02

Partial Public Class CLS_CRYSTAL_DRANORO
    Implements I_FORMULARIO


    ''' <summary>
    ''' Projects the monthly taxable income PGR1 over the month's remaining sequences, then works
    ''' out the month's tax (table 113) and credit (table 115). It subtracts what the month has
    ''' already accumulated, spreads the rest evenly over the remaining sequences, and nets it into
    ''' 51 (amount to withhold) or 51A (negative balance).
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        ' Declared outside the Try so that the Catch block can put the worker's key in the
        ' message.
        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try

            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim oPERIODO As CLS_PERIODO = mPERIODO
            Dim oANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES
            Dim nLimiteInferior, nCuotaFija, nExcedente, nImpuestoMarginal, nSubsidio, nCredito, nPP, nISPT As Double
            Dim oTablaIMSS113, oTablaIMSS115 As CLS_TABLAS_IMPUESTOS
            Dim mSecuenciaTrabajador As Integer

            ' Counts the remaining sequences, the current one included: with 4 sequences in the
            ' month and the current one being 2, this gives 3. The clamp to 1 keeps the divisions
            ' further down from ever using zero or a negative divisor.
            mSecuenciaTrabajador = oPERIODO.SecuenciasMes - oPERIODO.SecuenciaActual + 1
            If mSecuenciaTrabajador <= 0 Then mSecuenciaTrabajador = 1

            ' A captured PGR1 is used as the whole monthly base. Otherwise the base is projected
            ' as the period total times the remaining sequences, plus the amount already
            ' accumulated. Example: 2000 × 3 + 1500 = 7500.
            If oCONCEPTOS("PGR1").Capturado = True Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                nPP = oCONCEPTOS("PGR1").Total
            Else
                nPP = oCONCEPTOS("PGR1").Total * mSecuenciaTrabajador + oANUALES("PGR1").AcumuladoMensual
            End If

            ' Tests the current period's PGR1 total, not the projected base. A zero or negative
            ' period amount therefore zeroes IMP1, CRED and SUBS even when earlier sequences
            ' accumulated income.
            If oCONCEPTOS("PGR1").Total > 0 Then

                oTablaIMSS113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(nPP)
                CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(nPP) ' SUBSIDIO
                oTablaIMSS115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(nPP)

                ' IMPUESTOS ---------------------------------------------------
                If oCONCEPTOS("IMP1").Capturado = True Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
                Else
                    nLimiteInferior = oTablaIMSS113.LimiteInferior
                    nCuotaFija = oTablaIMSS113.CuotaFija
                    nExcedente = oTablaIMSS113.Excedente / 100
                    ' Example: with base 7500, lower limit 6000, rate 20 and fixed fee 400, the
                    ' month's tax is 1500 × 0.20 + 400 = 700. The IMP1 already accumulated this
                    ' month is then subtracted.
                    nImpuestoMarginal = (nPP - nLimiteInferior) * nExcedente + nCuotaFija
                    oCONCEPTOS("IMP1").Total = nImpuestoMarginal - oANUALES("IMP1").AcumuladoMensual
                End If

                ' CREDITO ----------------------------------------------------
                If oCONCEPTOS("CRED").Capturado = True Then
                    oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
                Else
                    ' The credit is the table 115 fixed fee for the projected base, minus the
                    ' credit already accumulated this month.
                    nCredito = oTablaIMSS115.CuotaFija
                    oCONCEPTOS("CRED").Total = nCredito - oANUALES("CRED").AcumuladoMensual
                End If

                ' Spreads the month's remaining balance over the remaining sequences, for example
                ' (700 − 300) / 3 = 133.33. A captured IMP1 or CRED is divided here too.
                oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Total / mSecuenciaTrabajador
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Total / mSecuenciaTrabajador

            Else

                oCONCEPTOS("IMP1").Total = 0 ' SE GENERO EL CONCEPTO PERO NO EXISTE PERCEPCION
                oCONCEPTOS("CRED").Total = 0
                oCONCEPTOS("SUBS").Total = 0

            End If

            Dim mISPT = 0.0
            ' A positive net goes to 51 and a negative net to 51A, kept as a negative amount. An
            ' exactly zero net writes neither, so both keep whatever totals they held before.
            mISPT = oCONCEPTOS("IMP1").Total - oCONCEPTOS("CRED").Total

            If mISPT > 0 Then

                oCONCEPTOS("51").Total = mISPT
                oCONCEPTOS("51A").Total = 0

            ElseIf mISPT < 0 Then
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = mISPT
            End If

            ' A captured 51 takes its first nonzero Cap; if all three are zero it keeps the
            ' computed total. Either way 51A is cleared.
            If oCONCEPTOS("51").Capturado Then
                If oCONCEPTOS("51").Cap1 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                ElseIf oCONCEPTOS("51").Cap2 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
                ElseIf oCONCEPTOS("51").Cap3 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3
                End If
                oCONCEPTOS("51A").Total = 0
            End If

            ' Runs after the 51 override. If both concepts are captured, 51A wins and 51 ends at
            ' zero.
            If oCONCEPTOS("51A").Capturado Then

                If oCONCEPTOS("51A").Cap1 <> 0 Then

                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1

                ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then

                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2

                ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then

                    oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3

                End If
                oCONCEPTOS("51").Total = 0
            End If

        Catch Ex As Exception

            ' The error is shown and passed on to the caller. Totals already written before the
            ' failure remain in the collection.
            MessageBox.Show("d_51_ISPT_Proyecta (" & oTRABAJADOR.Clave.Trim() & "): " & Ex.Message)
            Throw
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Hands the whole calculation to MOD_FUNCIONES.CalculaISRNominaIncisoCMixto, passing Operacion
    ''' through. Errors are only shown, not thrown again.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal Operacion As String)


        Try

            Call MOD_FUNCIONES.CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch Ex As Exception

            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & Ex.Message)
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Turns the period's PGR1 into a monthly base using the days worked and 30.4166 days per
    ''' month. It computes the tax, subsidy and credit on that base, scales each back to the days
    ''' worked, and nets them into 51 or 51A.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oTRABAJADOR As CLS_TRABAJADORc

        Try

            oTRABAJADOR = mTRABAJADOR
            Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim nLimiteInferior, nCuotaFija, nExcedente, nExcedenteSub, nImpuestoMarginal, nSubsidio, nCredito, PpGr1, nISPT As Double
            Dim Periodo, DiasTrab As Double

            ' The fixed 30.4166 on the next line replaces this parameter value, so only the
            ' constant reaches the calculations.
            Periodo = MOD_GLOBAL.gPARAMS02.DiasProyecta
            Periodo = 30.4166
            ' Days worked. If both are zero, the Double divisions below give NaN or infinity
            ' rather than raising an error, so the monthly base is reset to zero after them.
            DiasTrab = oCONCEPTOS("DNOM").Total + oCONCEPTOS("DPEND").Total

            ' Example: a PGR1 of 3000 for 15 days gives 3000 / 15 × 30.4166 = 6083.32 as the
            ' monthly base.
            PpGr1 = oCONCEPTOS("PGR1").Total / DiasTrab * Periodo


            ' The first nonzero Cap replaces the PGR1 total, and the base is recomputed, without
            ' checking Capturado.
            If oCONCEPTOS("PGR1").Cap1 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap1
                PpGr1 = oCONCEPTOS("PGR1").Total / DiasTrab * Periodo
            ElseIf oCONCEPTOS("PGR1").Cap2 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap2
                PpGr1 = oCONCEPTOS("PGR1").Total / DiasTrab * Periodo
            ElseIf oCONCEPTOS("PGR1").Cap3 <> 0 Then
                oCONCEPTOS("PGR1").Total = oCONCEPTOS("PGR1").Cap3
                PpGr1 = oCONCEPTOS("PGR1").Total / DiasTrab * Periodo

            End If
            If DiasTrab = 0 Then PpGr1 = 0


            Dim Table113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(PpGr1)
            Dim Table114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(PpGr1)
            Dim Table115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(PpGr1)


            nLimiteInferior = Table113.LimiteInferior
            nCuotaFija = Table113.CuotaFija
            nExcedente = Table113.Excedente / 100

            nImpuestoMarginal = (PpGr1 - nLimiteInferior) * nExcedente + nCuotaFija


            ' Scales the monthly tax back to the days worked: 700 / 30.4166 × 15 ≈ 345.20.
            oCONCEPTOS("IMP1").Total = nImpuestoMarginal / Periodo * DiasTrab
            ' Unlike PGR1 and CRED, IMP1 takes its Cap override only when it is marked as
            ' captured.
            If oCONCEPTOS("IMP1").Capturado = True Then

                If oCONCEPTOS("IMP1").Cap1 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap1
                ElseIf oCONCEPTOS("IMP1").Cap2 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap2
                ElseIf oCONCEPTOS("IMP1").Cap3 <> 0 Then
                    oCONCEPTOS("IMP1").Total = oCONCEPTOS("IMP1").Cap3

                End If

            End If


            ' SUBSIDIO ------------------------------------------------------
            nLimiteInferior = Table114.LimiteInferior
            nCuotaFija = Table114.CuotaFija
            nExcedenteSub = Table114.Excedente / 100
            ' The marginal part multiplies the table 113 rate (nExcedente) by the table 114
            ' percentage. The table 114 fixed fee is then added and the sum is scaled by
            ' FactorSubcidio.
            nSubsidio = ((PpGr1 - nLimiteInferior) * nExcedente * nExcedenteSub + nCuotaFija) * MOD_GLOBAL.gPARAMS02.FactorSubcidio

            oCONCEPTOS("SUBS").Total = nSubsidio / Periodo * DiasTrab

            ' SUBN is the subsidy before FactorSubcidio minus the factored subsidy. Example: with
            ' factor 0.8 and 500 before the factor, 100 per month goes to SUBN, then it is scaled
            ' to the days worked.
            oCONCEPTOS("SUBN").Total = ((PpGr1 - nLimiteInferior) * nExcedente * nExcedenteSub + nCuotaFija - nSubsidio) / Periodo * DiasTrab


            ' CREDITO ----------------------------------------------------
            nCredito = Table115.CuotaFija
            ' The table 115 fixed fee, prorated to the days worked. The overrides that follow
            ' ignore Capturado.
            oCONCEPTOS("CRED").Total = nCredito / Periodo * DiasTrab


            If oCONCEPTOS("CRED").Cap1 <> 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap1
            ElseIf oCONCEPTOS("CRED").Cap2 <> 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap2
            ElseIf oCONCEPTOS("CRED").Cap3 <> 0 Then
                oCONCEPTOS("CRED").Total = oCONCEPTOS("CRED").Cap3
            End If


            Dim mISPT = 0.0
            ' Subsidy and credit are both subtracted from the tax. Here a zero net takes the Else
            ' branch, so 51 and 51A are both set to zero.
            mISPT = oCONCEPTOS("IMP1").Total - (oCONCEPTOS("SUBS").Total + oCONCEPTOS("CRED").Total)

            If mISPT > 0 Then
                oCONCEPTOS("51").Total = mISPT
                oCONCEPTOS("51A").Total = 0
            Else
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("51A").Total = mISPT
            End If
            If oCONCEPTOS("51").Capturado Then
                If oCONCEPTOS("51").Cap1 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap1
                ElseIf oCONCEPTOS("51").Cap2 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap2
                ElseIf oCONCEPTOS("51").Cap3 <> 0 Then
                    oCONCEPTOS("51").Total = oCONCEPTOS("51").Cap3

                End If
            End If

            ' The 51A overrides apply whether or not 51A is captured. Unlike d_51_ISPT_Proyecta,
            ' they do not clear 51.
            If oCONCEPTOS("51A").Cap1 <> 0 Then

                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap1

            ElseIf oCONCEPTOS("51A").Cap2 <> 0 Then

                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap2

            ElseIf oCONCEPTOS("51A").Cap3 <> 0 Then

                oCONCEPTOS("51A").Total = oCONCEPTOS("51A").Cap3

            End If

        Catch Ex As Exception

            MessageBox.Show("d_51_ISPT_SA_ (" & oTRABAJADOR.Clave.Trim() & "): " & Ex.Message)
        Finally
        End Try

    End Function

    ''' <summary>
    ''' Builds 51B as the extra tax on annual payments (concepts 30, 21 and 29) whose Reglamento is
    ''' 86. Each payment is turned into a monthly equivalent and added to a 30-day salary. The tax
    ''' increase this causes gives a rate, and that rate is applied to the full payment.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim ImssProyectado, ImssProyectado_PJA, ImssProyectado_Gratf, ImssProyectado_FV, ImssProyectado_Vac As Double
        ' Each variable declared As New is its own instance. TablaISR keeps the baseline result,
        ' while the others hold results that include the added payment.
        Dim TablaISR As New CLS_IMPUESTOS
        Dim TablaISR_PJA, TablaISR_FV As New CLS_IMPUESTOS
        Dim SumaPago, SumaPago_PJA, SumaPago_FV, SumaPago_Vac As Double
        Dim DiasPago, TotalGrabadoIMSS, IMSS_PJA, IMSS_FV, IMSS_Vac, ISR_TIMSS, TotalGrabado, ISR_PJA, ISR_Prima_Vaca, ISR_Gratf, Cuantos As Double
        Dim DiasxMes As Integer

        Try

            oCONCEPTOS = mCONCEPTOS

            ImssProyectado_Gratf = 0
            ImssProyectado_FV = 0
            ImssProyectado_Vac = 0
            DiasxMes = 30

            'Gratificacion Proyectada
            TotalGrabado = mTRABAJADOR.SueldoDiario * DiasxMes

            ' The baseline tax on the monthly salary. Its ISPT is subtracted in every branch
            ' below.
            TablaISR.CalculoReglamento113SinSubsEmp_(TotalGrabado)


            If oCONCEPTOS("30").Reglamento = 86 Then

                If oCONCEPTOS("51B").Capturado Then
                    ImssProyectado_Gratf = oCONCEPTOS("51B").Cap1
                Else
                    ' Only the non-exempt part of concept 30 counts. It becomes a monthly
                    ' equivalent over 365 days: 7300 / 365 × 30 = 600.
                    SumaPago = oCONCEPTOS("30").Total - oCONCEPTOS("EX30").Total
                    DiasPago = SumaPago / 365 * DiasxMes
                    TotalGrabadoIMSS = TotalGrabado + DiasPago

                    TablaISR_PJA.CalculoReglamento113SinSubsEmp_(TotalGrabadoIMSS)

                    ' The extra tax divided by the added income gives a rate, which is applied to
                    ' the whole payment. Example: 120 extra on 600 is 0.2, and 0.2 × 7300 = 1460.
                    ISR_TIMSS = TablaISR_PJA.ISPT - TablaISR.ISPT

                    If DiasPago <> 0 Then
                        ISR_PJA = ISR_TIMSS / DiasPago
                        ImssProyectado_Gratf = SumaPago * ISR_PJA
                    Else
                        ImssProyectado_Gratf = 0
                    End If

                    ' Clears the gratification tax when either 890Z or 590Z is captured and either
                    ' has a nonzero Cap1. The two tests need not refer to the same concept.
                    If (oCONCEPTOS("890Z").Capturado Or oCONCEPTOS("590Z").Capturado) And (oCONCEPTOS("890Z").Cap1 <> 0 Or oCONCEPTOS("590Z").Cap1 <> 0) Then
                        ImssProyectado_Gratf = 0
                    End If
                End If


            Else
                ImssProyectado_Gratf = 0
            End If

            If oCONCEPTOS("21").Reglamento = 86 Then

                ' Same steps for concept 21, less its exempt EX21.
                SumaPago_FV = oCONCEPTOS("21").Total - oCONCEPTOS("EX21").Total
                DiasPago = SumaPago_FV / 365 * DiasxMes
                TotalGrabadoIMSS = TotalGrabado + DiasPago

                TablaISR_FV.CalculoReglamento113SinSubsEmp_(TotalGrabadoIMSS)

                ISR_TIMSS = TablaISR_FV.ISPT - TablaISR.ISPT

                If DiasPago <> 0 Then
                    ISR_Prima_Vaca = ISR_TIMSS / DiasPago
                    ImssProyectado_FV = SumaPago_FV * ISR_Prima_Vaca
                Else
                    ImssProyectado_FV = 0

                End If
            Else
                ImssProyectado_FV = 0
            End If

            'Vacaciones Proyectadas

            If oCONCEPTOS("29").Reglamento = 86 Then

                ' Concept 29 takes its whole total, with no exempt amount subtracted. TablaISR_FV
                ' is reused and recalculated for it.
                SumaPago_Vac = oCONCEPTOS("29").Total
                DiasPago = SumaPago_Vac / 365 * DiasxMes
                TotalGrabadoIMSS = TotalGrabado + DiasPago

                TablaISR_FV.CalculoReglamento113SinSubsEmp_(TotalGrabadoIMSS)

                ISR_TIMSS = TablaISR_FV.ISPT - TablaISR.ISPT

                If DiasPago <> 0 Then
                    ISR_Prima_Vaca = ISR_TIMSS / DiasPago
                    ImssProyectado_Vac = SumaPago_Vac * ISR_Prima_Vaca
                Else
                    ImssProyectado_Vac = 0
                End If
            Else
                ImssProyectado_Vac = 0
            End If

            ' A captured 51B keeps Cap1. Otherwise the three projected taxes are summed and a
            ' negative sum is floored at zero.
            If oCONCEPTOS("51B").Capturado Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            Else
                oCONCEPTOS("51B").Total = ImssProyectado_Gratf + ImssProyectado_FV + ImssProyectado_Vac

                If oCONCEPTOS("51B").Total < 0 Then
                    oCONCEPTOS("51B").Total = 0
                End If
            End If

            ' In periods flagged IsEspecial but not IsEspecial2, the regular tax concepts 51, 51A,
            ' IMP1 and CRED are zeroed, leaving only 51B.
            If mPERIODO.IsEspecial And mPERIODO.IsEspecial2 = False Then
                oCONCEPTOS("51A").Total = 0
                oCONCEPTOS("51").Total = 0
                oCONCEPTOS("IMP1").Total = 0
                oCONCEPTOS("CRED").Total = 0

            End If

        Catch ex As Exception
            MessageBox.Show("CLS_IXLEDOR.d__REGLAMENTO_86_ : " + ex.Message)

        Finally
        End Try

    End Function
    ''' <summary>
    ''' Sets 51C from its first nonzero captured Cap, or from 0 if all three are zero. Otherwise it
    ''' applies the effective tax rate of a full month's salary to PGR3.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim oCONCEPTO As CLS_CONCEPTO
        Dim Ingreso, PorcISR As Double
        Dim Dias As Integer
        Dim Table113 As New CLS_IMPUESTOS

        Dim PorcISR_ene18 As Double = 0

        Try
            oCONCEPTO = mCONCEPTOS("51C")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap1
                ElseIf oCONCEPTO.Cap2 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap2
                ElseIf oCONCEPTO.Cap3 <> 0 Then
                    oCONCEPTO.Total = oCONCEPTO.Cap3
                Else
                    oCONCEPTO.Total = 0
                End If
            Else
                ' Uses the number of days in the month of the period's start date, for example 31
                ' × a daily salary of 300 = 9300.
                Dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                Ingreso = mTRABAJADOR.SueldoDiario * Dias

                Table113.CalculoReglamento113SinSubsEmp_(Ingreso)

                ' The effective rate is tax divided by income. If Ingreso is zero, this Double
                ' division gives NaN or infinity instead of raising an error.
                PorcISR_ene18 = Table113.ISPT / Ingreso

                ' A negative result, for example −1000 × 0.1 = −100, is moved to concept 800 as
                ' the positive 100, and 51C is set to zero.
                Dim ipago = mCONCEPTOS("PGR3").Total * PorcISR_ene18

                If ipago < 0 Then
                    mCONCEPTOS("800").Total = ipago * -1
                    oCONCEPTO.Total = 0
                Else
                    oCONCEPTO.Total = ipago
                End If


            End If

        Catch Ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " + Ex.Message)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Moves a captured 51D Cap1 into 890Z when it is negative (sign flipped, so −250 becomes 250)
    ''' or into 590Z when it is positive. It then clears 51D completely, Capturado included, so a
    ''' later call in the same run writes nothing. Cap2 and Cap3 are discarded.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTO As CLS_CONCEPTO


        Try

            oCONCEPTO = mCONCEPTOS("51D")
            If oCONCEPTO.Capturado Then
                If oCONCEPTO.Cap1 <> 0 Then
                    If oCONCEPTO.Cap1 < 0 Then
                        mCONCEPTOS("890Z").Total = oCONCEPTO.Cap1 * -1

                    ElseIf oCONCEPTO.Cap1 > 0 Then
                        mCONCEPTOS("590Z").Total = oCONCEPTO.Cap1

                    End If
                End If
                mCONCEPTOS("51D").Cap1 = 0
                mCONCEPTOS("51D").Cap2 = 0
                mCONCEPTOS("51D").Cap3 = 0

                mCONCEPTOS("51D").Total = 0
                mCONCEPTOS("51D").Exento = 0
                mCONCEPTOS("51D").Capturado = False
            End If

        Catch ex As Exception

            MessageBox.Show("d_51D_AjusteAnualIspt : " + ex.Message)

        Finally

        End Try


    End Function

    ''' <summary>
    ''' Overrides 51B with its first nonzero Cap without checking Capturado. If all three are zero,
    ''' the existing total stays.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try
            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("51B").Cap1 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            ElseIf oCONCEPTOS("51B").Cap2 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap2
            ElseIf oCONCEPTOS("51B").Cap3 <> 0 Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap3

            End If

        Catch ex As Exception

            MessageBox.Show("d_51B_AJUSTE_ISPT_() : " + ex.Message)

        End Try

    End Function
    ''' <summary>
    ''' A captured 51C takes Cap1, or 0. Otherwise 51C is drawn from each saldo record whose key is
    ''' 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                         ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION)

        Dim oSALDO As CLS_SALDOS, myTotal As Double

        Try

            If mCONCEPTOS("51C").Capturado Then
                If Not (mCONCEPTOS("51C").Cap1 = 0) Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            ElseIf Not (mSALDOS Is Nothing) Then
                For Each oSALDO In mSALDOS
                    If oSALDO.ClaveConcepto = "51C" Then
                        ' If the balance left after the scheduled deduction is positive, only the
                        ' deduction is charged and the remainder becomes the new Saldo. Balance
                        ' 500 and deduction 200 charge 200 and leave 300; a balance of 150 charges
                        ' 150 and leaves 0. The += adds to any prior total across matches, while
                        ' Saldo keeps only the last match's value.
                        myTotal = oSALDO.Saldo - oSALDO.Descuento
                        mCONCEPTOS("51C").Total += IIf(myTotal > 0, oSALDO.Descuento, oSALDO.Saldo)
                        mCONCEPTOS("51C").Saldo = IIf(myTotal > 0, myTotal, 0)
                    End If
                Next
            End If

        Catch ex As Exception

            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " + ex.Message)
        Finally
        End Try

    End Function


    ''' <summary>
    ''' Overrides 51E with its first nonzero Cap, regardless of Capturado; otherwise the total is
    ''' left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("51E").Cap1 <> 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap1
            ElseIf oCONCEPTOS("51E").Cap2 <> 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap2
            ElseIf oCONCEPTOS("51E").Cap3 <> 0 Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap3
            End If

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " + ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' A captured 51B takes Cap1. Exento and Gravado are cleared whether or not it is captured.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51B").Capturado Then
                oCONCEPTOS("51B").Total = oCONCEPTOS("51B").Cap1
            End If
            oCONCEPTOS("51B").Exento = 0
            oCONCEPTOS("51B").Gravado = 0


        Catch ex As Exception

            MessageBox.Show("d_51B_ISR_RLISR_ART_148142_ : " + ex.Message)

        End Try


    End Function


    ''' <summary>
    ''' The same capture-and-clear steps, applied to 51C.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51C").Capturado Then
                oCONCEPTOS("51C").Total = oCONCEPTOS("51C").Cap1
            End If
            oCONCEPTOS("51C").Exento = 0
            oCONCEPTOS("51C").Gravado = 0

        Catch ex As Exception

            MessageBox.Show("d_51C_ISR_INDEM_ : " + ex.Message)

        End Try


    End Function

    ''' <summary>
    ''' The same capture-and-clear steps, applied to 51D.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("51D").Capturado Then
                oCONCEPTOS("51D").Total = oCONCEPTOS("51D").Cap1
            End If
            oCONCEPTOS("51D").Exento = 0
            oCONCEPTOS("51D").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51D_ISR_AJUSTE_ANUAL_ : " + ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' The same capture-and-clear steps, applied to 51E.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("51E").Capturado Then
                oCONCEPTOS("51E").Total = oCONCEPTOS("51E").Cap1
            End If
            oCONCEPTOS("51E").Exento = 0
            oCONCEPTOS("51E").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_ : " + ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' 51G is always 10% of the 01A total, for example 10000 → 1000. There is no capture override,
    ''' and Exento and Gravado are left untouched.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                             ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try

            oCONCEPTOS = mCONCEPTOS
            Dim calc As Double = (oCONCEPTOS("01A").Total * 0.1)
            oCONCEPTOS("51G").Total = calc

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " + ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' The same capture-and-clear steps, applied to 51H.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                 ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("51H").Capturado Then
                oCONCEPTOS("51H").Total = oCONCEPTOS("51H").Cap1
            End If
            oCONCEPTOS("51H").Exento = 0
            oCONCEPTOS("51H").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51H_ISR_RET_HON_ASIMILABL_ : " + ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' The same capture-and-clear steps, applied to 51I.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                     ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                     ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                     ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS

            If oCONCEPTOS("51I").Capturado Then
                oCONCEPTOS("51I").Total = oCONCEPTOS("51I").Cap1
            End If
            oCONCEPTOS("51I").Exento = 0
            oCONCEPTOS("51I").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_ : " + ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Unless it is captured, 51J is minus 16% of 01A: 10000 gives −1600.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        Try

            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51J").Capturado Then
                oCONCEPTOS("51J").Total = oCONCEPTOS("51J").Cap1
            Else
                oCONCEPTOS("51J").Total = oCONCEPTOS("01A").Total * 0.16 * -1
            End If
            oCONCEPTOS("51J").Exento = 0
            oCONCEPTOS("51J").Gravado = 0

        Catch ex As Exception
            MessageBox.Show("d_51J_IVA_CAUSADO_HONORARIOS_ : " + ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Unless it is captured, 51F is minus two thirds of the 51J total: −1600 gives 1066.67. It
    ''' reads whatever 51J holds, so 51J must be computed earlier in the same run.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim oCONCEPTOS As CLS_COLLECTION_CONCEPTOS


        Try

            oCONCEPTOS = mCONCEPTOS
            If oCONCEPTOS("51F").Capturado Then
                oCONCEPTOS("51F").Total = oCONCEPTOS("51F").Cap1
            Else
                oCONCEPTOS("51F").Total = (oCONCEPTOS("51J").Total / 3) * 2 * -1
            End If
            oCONCEPTOS("51F").Exento = 0
            oCONCEPTOS("51F").Gravado = 0

        Catch ex As Exception

            MessageBox.Show("d_51F_IVA_RETENIDO_ : " & ex.Message)

        End Try

    End Function

End Class
