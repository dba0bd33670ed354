' Computes income-tax withholding deductions for one worker's payroll run. Each method reads and
' writes Total, Cap1..Cap3, Capturado, Exento and Gravado on concepts looked up by key in the
' shared concept collection. The tax-table methods first turn taxable income into a monthly base
' and look up brackets through CLS_TABLAS_IMPUESTOS. From those brackets they derive tax, subsidy
' and credit, then put the net in 51 when positive or 51A when negative. Captured values override
' computed ones, usually by taking the first nonzero of Cap1, Cap2, Cap3. Several methods depend
' on totals set earlier, such as 51F on 51J and the regulation methods on the totals of 30, 21, 29
' and PGR3, so those must be settled first; every method catches its own exceptions and shows them
' in a message box instead of propagating them.
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_MOS
    Implements I_FORMULARIO

    ''' <summary>
    ''' Projects the monthly tax over the periods left in the month. The month's taxable base is the
    ''' current taxable amount times the remaining periods, plus what mANUALES has already
    ''' accumulated this month. The remaining tax and credit are then spread evenly over those
    ''' periods. Results land in IMP1, CRED, 51 and 51A; on an exception the message names the
    ''' worker's key and any totals already written are kept.
    ''' </summary>
    Public Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim Mensaje As String = ""

        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR
            With mCONCEPTOS
                With mPERIODO
                    Dim mManual As CLS_COLLECTION_CONCEPTOS = mANUALES
                    Dim Li1 As Double
                    Dim CuotaFija As Double
                    Dim Porcienta As Double
                    Dim Resultado As Double
                    Dim Resultado2 As Double
                    Dim Neto As Double
                    Dim AccumIsms As Double
                    Dim NetoLimite As Double

                    Dim TablaImpuestos As CLS_TABLAS_IMPUESTOS

                    Dim Proyecta As Integer
                    ' Counts the current period as remaining: with four periods in the month and
                    ' the current one second, Proyecta is 4 - 2 + 1 = 3. A sequence past the
                    ' month's count would give zero or less, so it is clamped to 1, which also
                    ' keeps the later divisions by Proyecta from dividing by zero.
                    Proyecta = mPERIODO.SecuenciasMes - mPERIODO.SecuenciaActual + 1
                    If Proyecta <= 0 Then
                        Proyecta = 1
                    End If
                    'Gravado sin cotizacion

                    If mCONCEPTOS("PGR1").Capturado Then
                        ' A captured PGR1 is taken as the whole monthly base and is neither
                        ' multiplied by Proyecta nor added to the accumulated amount.
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                        NetoLimite = mCONCEPTOS("PGR1").Total
                    Else
                        ' Example: a PGR1 total of 5000, Proyecta 3 and 4000 accumulated this
                        ' month give a monthly base of 5000 * 3 + 4000 = 19000.
                        NetoLimite = mCONCEPTOS("PGR1").Total * Proyecta + mManual("PGR1").AcumuladoMensual
                    End If

                    ' Tested on the total after any capture replacement; a zero or negative
                    ' taxable amount skips the tables and zeroes tax, credit and subsidy instead.
                    If mCONCEPTOS("PGR1").Total > 0 Then

                        Dim TablaImpuestos113 As CLS_TABLAS_IMPUESTOS
                        ' The brackets are chosen for the projected monthly base, not for the
                        ' single period's amount.
                        TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(NetoLimite)

                        Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS
                        TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(NetoLimite)


                        Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
                        TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(NetoLimite)

                        ' A captured IMP1 takes Cap1 only; Cap2 and Cap3 are not consulted here.
                        If mCONCEPTOS("IMP1").Capturado Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                        Else

                            'Impuesto 
                            Li1 = TablaImpuestos113.LimiteInferior
                            CuotaFija = TablaImpuestos113.CuotaFija
                            Porcienta = TablaImpuestos113.Excedente / 100
                            ' Bracket formula: the excess over the lower limit times the bracket
                            ' rate (stored as a percentage, hence the division by 100), plus the
                            ' fixed fee. With a lower limit of 15000, a rate of 20 and a fee of
                            ' 1000, a base of 19000 gives 4000 * 0.2 + 1000 = 1800.
                            Resultado = ((NetoLimite - Li1) * Porcienta) + CuotaFija
                            ' Subtracting the tax already withheld this month leaves only what the
                            ' remaining periods must still cover.
                            mCONCEPTOS("IMP1").Total = Resultado - mManual("IMP1").AcumuladoMensual
                        End If

                        If mCONCEPTOS("CRED").Capturado Then
                            mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                        Else
                            ' The credit is the fixed fee of the bracket found in table 115 for
                            ' the same monthly base; no excess calculation is applied to it.
                            Neto = TablaImpuestos115.CuotaFija
                            mCONCEPTOS("CRED").Total = Neto - mManual("CRED").AcumuladoMensual
                        End If

                        ' Spreads the month's remaining tax across the remaining periods:
                        ' continuing the example, 1800 minus 600 already withheld, over 3 periods,
                        ' gives 400 per period. The division also applies when IMP1 or CRED came
                        ' from a capture, so a captured Cap1 is divided too.
                        mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Total / Proyecta

                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Total / Proyecta

                    Else
                        ' SUBS is zeroed only on this path; when there is a taxable amount this
                        ' method leaves SUBS as it was.
                        mCONCEPTOS("IMP1").Total = 0
                        mCONCEPTOS("CRED").Total = 0
                        mCONCEPTOS("SUBS").Total = 0
                    End If


                    ' Net withholding is the tax less the credit. A positive net goes to 51, and a
                    ' negative net goes to 51A, kept negative. When the net is exactly zero
                    ' neither branch runs, so 51 and 51A keep whatever totals they held before
                    ' this call.
                    AccumIsms = mCONCEPTOS("IMP1").Total - mCONCEPTOS("CRED").Total
                    If AccumIsms > 0 Then
                        mCONCEPTOS("51").Total = (AccumIsms)
                        mCONCEPTOS("51A").Total = 0
                    ElseIf AccumIsms < 0 Then
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = (AccumIsms)
                    End If

                    ' A capture on 51 uses its first nonzero of Cap1, Cap2, Cap3, keeping the
                    ' computed total if all three are zero. It also clears 51A so only one of the
                    ' pair carries an amount.
                    If mCONCEPTOS("51").Capturado Then
                        If mCONCEPTOS("51").Cap1 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                        ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                        ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                        End If
                        mCONCEPTOS("51A").Total = 0
                    End If

                    ' Runs after the 51 override, so when both 51 and 51A are captured the 51A
                    ' capture wins and 51 ends at zero.
                    If mCONCEPTOS("51A").Capturado Then
                        If mCONCEPTOS("51A").Cap1 <> 0 Then
                            mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                        ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                            mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                        ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                            mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                        End If
                        mCONCEPTOS("51").Total = 0
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Delegates the whole calculation to CalculaISRNominaIncisoCMixto with the same arguments plus
    ''' Operacion. Only the error handling belongs to this method, and its message does not include
    ''' the worker's key.
    ''' </summary>
    Public Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal Operacion As String)
        Try
            Call CalculaISRNominaIncisoCMixto(mTRABAJADOR, mPERIODO, mCONCEPTOS, mANUALES, Operacion)

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen: " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Calculates the period's tax, subsidy and credit in three steps: scale the period's taxable
    ''' amount up to a monthly base by paid days, apply the brackets to that base, then scale each
    ''' result back down to the paid days. Unlike d_51_ISPT_Proyecta, it uses no amounts accumulated
    ''' in earlier periods.
    ''' </summary>
    Public Overridable Function d_51_ISPT_SA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            Dim mTRABAJADOR2 As CLS_TRABAJADORc = mTRABAJADOR

            With mCONCEPTOS

                With mPERIODO

                    Dim DiasProyecta As Double

                    DiasProyecta = gPARAMS02.DiasProyecta
                    ' The second assignment replaces the parameter read on the line above, so
                    ' 30.4166 is the value used for every scaling in this method.
                    DiasProyecta = 30.4166
                    Dim Li1 As Double
                    Dim CuotaFija As Double
                    Dim Porcienta As Double
                    Dim Resultado As Double
                    Dim Resultado2 As Double
                    Dim Neto As Double
                    Dim AccumIsms As Double
                    Dim Subsidio As Double
                    Dim Credito As Double
                    Dim limiteinferior As Double
                    Dim cuotaFija2 As Double
                    Dim porcientc2 As Double
                    ' Paid days for the period. When both are zero, the monthly base is taken as
                    ' zero, so the amounts scaled back to paid days come out as zero.
                    Dim ProyectaDiasPago As Double = mCONCEPTOS("DNOM").Total + mCONCEPTOS("DPEND").Total
                    Dim NetoLimite As Double
                    ' Example: a PGR1 total of 3000 with DNOM 15 and DPEND 0 gives 3000 / 15 *
                    ' 30.4166 = 6083.32 as the monthly base.
                    NetoLimite = (mCONCEPTOS("PGR1").Total / ProyectaDiasPago) * DiasProyecta
                    ' The first nonzero capture among Cap1, Cap2, Cap3 replaces PGR1's total, and
                    ' the base is recomputed from it; Capturado is not checked here.
                    If mCONCEPTOS("PGR1").Cap1 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap1
                        NetoLimite = (mCONCEPTOS("PGR1").Total / ProyectaDiasPago) * DiasProyecta
                    ElseIf mCONCEPTOS("PGR1").Cap2 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap2
                        NetoLimite = (mCONCEPTOS("PGR1").Total / ProyectaDiasPago) * DiasProyecta
                    ElseIf mCONCEPTOS("PGR1").Cap3 <> 0 Then
                        mCONCEPTOS("PGR1").Total = mCONCEPTOS("PGR1").Cap3
                        NetoLimite = (mCONCEPTOS("PGR1").Total / ProyectaDiasPago) * DiasProyecta
                    End If
                    If ProyectaDiasPago = 0 Then
                        NetoLimite = 0
                    End If

                    '//////////////////////////////////////////////////////////////////////
                    Dim TablaImpuestos113 As CLS_TABLAS_IMPUESTOS
                    ' All three tables are looked up with the same monthly base: 113 supplies the
                    ' tax bracket, 114 the subsidy bracket and 115 the credit amount.
                    TablaImpuestos113 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(NetoLimite)

                    Dim TablaImpuestos114 As CLS_TABLAS_IMPUESTOS
                    TablaImpuestos114 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(NetoLimite)


                    Dim TablaImpuestos115 As CLS_TABLAS_IMPUESTOS
                    TablaImpuestos115 = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(NetoLimite)

                    'Impuesto 
                    Li1 = TablaImpuestos113.LimiteInferior
                    CuotaFija = TablaImpuestos113.CuotaFija
                    Porcienta = TablaImpuestos113.Excedente / 100
                    Resultado = ((NetoLimite - Li1) * Porcienta) + CuotaFija

                    ' Scales the monthly tax back to paid days: a monthly tax of 700 with 15 paid
                    ' days gives 700 / 30.4166 * 15, about 345.21.
                    mCONCEPTOS("IMP1").Total = (Resultado / DiasProyecta) * ProyectaDiasPago

                    ' Unlike the credit override further down, the tax override applies only when
                    ' IMP1 is flagged as captured.
                    If mCONCEPTOS("IMP1").Capturado Then
                        If mCONCEPTOS("IMP1").Cap1 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap1
                        ElseIf mCONCEPTOS("IMP1").Cap2 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap2
                        ElseIf mCONCEPTOS("IMP1").Cap3 <> 0 Then
                            mCONCEPTOS("IMP1").Total = mCONCEPTOS("IMP1").Cap3
                        End If
                    End If

                    'Subsidio
                    limiteinferior = TablaImpuestos114.LimiteInferior
                    cuotaFija2 = TablaImpuestos114.CuotaFija
                    porcientc2 = TablaImpuestos114.Excedente / 100
                    ' The subsidy takes the excess over the table-114 lower limit and multiplies
                    ' it by both the table-113 rate and the table-114 rate. It then adds the
                    ' table-114 fixed fee and applies gPARAMS02.FactorSubcidio to the whole
                    ' amount.
                    Subsidio = (((NetoLimite - limiteinferior) * Porcienta * porcientc2) + cuotaFija2) * gPARAMS02.FactorSubcidio
                    mCONCEPTOS("SUBS").Total = (Subsidio / DiasProyecta) * ProyectaDiasPago

                    ' SUBN holds the same bracket amount less the factored subsidy, scaled to paid
                    ' days the same way; with a factor of 1 it comes out as zero.
                    mCONCEPTOS("SUBN").Total = ((((NetoLimite - limiteinferior) * Porcienta * porcientc2) + cuotaFija2) - Subsidio) / DiasProyecta * ProyectaDiasPago

                    'Credito al salario
                    Neto = TablaImpuestos115.CuotaFija
                    mCONCEPTOS("CRED").Total = (Neto / DiasProyecta) * ProyectaDiasPago

                    ' The credit override checks the captures regardless of Capturado; any nonzero
                    ' Cap1, Cap2 or Cap3 replaces the scaled credit.
                    If mCONCEPTOS("CRED").Cap1 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap1
                    ElseIf mCONCEPTOS("CRED").Cap2 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap2
                    ElseIf mCONCEPTOS("CRED").Cap3 <> 0 Then
                        mCONCEPTOS("CRED").Total = mCONCEPTOS("CRED").Cap3
                    End If

                    '=============================================================================

                    AccumIsms = mCONCEPTOS("IMP1").Total - (mCONCEPTOS("SUBS").Total + mCONCEPTOS("CRED").Total)

                    ' Here a zero net falls into the Else branch, so both 51 and 51A are set to
                    ' zero rather than left as they were.
                    If AccumIsms > 0 Then
                        mCONCEPTOS("51").Total = (AccumIsms)
                        mCONCEPTOS("51A").Total = 0
                    Else
                        mCONCEPTOS("51").Total = 0
                        mCONCEPTOS("51A").Total = (AccumIsms)
                    End If

                    If mCONCEPTOS("51").Capturado Then
                        If mCONCEPTOS("51").Cap1 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap1
                        ElseIf mCONCEPTOS("51").Cap2 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap2
                        ElseIf mCONCEPTOS("51").Cap3 <> 0 Then
                            mCONCEPTOS("51").Total = mCONCEPTOS("51").Cap3
                        End If
                    End If

                    ' This override ignores Capturado and does not zero 51, so a positive 51 and a
                    ' captured 51A can both end nonzero.
                    If mCONCEPTOS("51A").Cap1 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap1
                    ElseIf mCONCEPTOS("51A").Cap2 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap2
                    ElseIf mCONCEPTOS("51A").Cap3 <> 0 Then
                        mCONCEPTOS("51A").Total = mCONCEPTOS("51A").Cap3
                    End If

                End With
            End With

        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_SA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes tax on concepts 30, 21 and 29 when their regulation is 86. Each payment is spread
    ''' over 365 days, and a 30-day share of it is added to a 30-day salary. The marginal rate that
    ''' this increment causes is then applied to the whole payment. The sum goes to 51B unless 51B
    ''' is captured.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim mIsr1 As New CLS_IMPUESTOS
        Dim mIsr2 As New CLS_IMPUESTOS
        Dim mIsr3 As New CLS_IMPUESTOS
        Try
            Dim mCON As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim sumaISR29 As Double = 0
            Dim sumaISR30 As Double = 0
            Dim sumaISR21 As Double = 0
            Dim diasReferencia As Integer = 30

            ' Baseline monthly income is the daily salary times 30. mIsr1.ISPT holds the tax on
            ' it, and every later difference is measured against it.
            Dim L_ISR_SINAJUST As Double = mTRABAJADOR.SueldoDiario * diasReferencia
            mIsr1.CalculoReglamento113SinSubsEmp_(L_ISR_SINAJUST)

            'ISR Doble Tabla

            If mCON("30").Reglamento = 86 Then
                ' When 51B is captured, its Cap1 is taken for this part, though the captured 51B
                ' also overrides the final sum below.
                If mCON("51B").Capturado Then
                    sumaISR30 = mCON("51B").Cap1
                Else
                    Dim ISR As Double
                    Dim TH As Double
                    Dim DiarioGravado As Double
                    Dim SueldoAjustado As Double
                    Dim ISRAjustado As Double
                    Dim DiferenciaISR As Double
                    ' Only the taxable part of concept 30 is used; its exempt part is in EX30.
                    ISR = mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                    ' Example: a daily salary of 500 gives a baseline of 15000. A taxable amount
                    ' of 15000 gives TH = 15000 / 365 * 30, about 1232.88, so the tax is
                    ' recomputed on about 16232.88.
                    TH = ISR / 365 * diasReferencia
                    DiarioGravado = L_ISR_SINAJUST + TH

                    mIsr2.CalculoReglamento113SinSubsEmp_(DiarioGravado)
                    DiferenciaISR = mIsr2.ISPT - mIsr1.ISPT
                    Dim porcent As Double
                    If TH <> 0 Then
                        ' The extra tax divided by the added income is the effective rate on the
                        ' increment. If the extra tax were 246.58, porcent would be 0.2, and 15000
                        ' * 0.2 = 3000 would be the tax on the payment. A zero TH, which a zero
                        ' taxable amount produces, skips the division and yields zero.
                        porcent = DiferenciaISR / TH
                        sumaISR30 = ISR * porcent
                    Else
                        sumaISR30 = 0
                    End If
                    'Si hay una captura en el Subsidio de Enero "890Z" salen el ISR de FI realizando el Aguinaldo. 
                    If (mCON("890Z").Capturado Or mCON("590Z").Capturado) And (mCON("890Z").Cap1 <> 0 Or mCON("590Z").Cap1 <> 0) Then
                        sumaISR30 = 0
                    End If
                End If
            Else
                sumaISR30 = 0
            End If

            If mCON("21").Reglamento = 86 Then
                Dim ISR As Double
                Dim TH As Double
                Dim DiarioGravado As Double
                Dim SueldoAjustado As Double
                Dim ISRAjustado As Double
                Dim DiferenciaISR As Double

                ' Same method as for concept 30, with EX21 as the exempt part and a separate tax
                ' object so mIsr1's baseline stays intact.
                ISR = mCON("21").Total - mCON("EX21").Total
                TH = ISR / 365 * diasReferencia
                DiarioGravado = L_ISR_SINAJUST + TH

                mIsr3.CalculoReglamento113SinSubsEmp_(DiarioGravado)
                DiferenciaISR = mIsr3.ISPT - mIsr1.ISPT
                Dim porcent As Double
                If TH <> 0 Then
                    porcent = DiferenciaISR / TH
                    sumaISR21 = ISR * porcent
                Else
                    sumaISR21 = 0
                End If
            Else
                sumaISR21 = 0
            End If

            If mCON("29").Reglamento = 86 Then
                Dim ISR As Double
                Dim TH As Double
                Dim DiarioGravado As Double
                Dim SueldoAjustado As Double
                Dim ISRAjustado As Double
                Dim DiferenciaISR As Double

                ' Concept 29 uses its whole total, with no exempt part subtracted.
                ISR = mCON("29").Total
                TH = ISR / 365 * diasReferencia
                DiarioGravado = L_ISR_SINAJUST + TH

                ' mIsr3 is recalculated here; sumaISR21 was already derived from its earlier
                ' value, so overwriting it does not change that result.
                mIsr3.CalculoReglamento113SinSubsEmp_(DiarioGravado)
                DiferenciaISR = mIsr3.ISPT - mIsr1.ISPT
                Dim porcent As Double
                If TH <> 0 Then
                    porcent = DiferenciaISR / TH
                    sumaISR29 = ISR * porcent
                Else
                    sumaISR29 = 0
                End If
            Else
                sumaISR29 = 0
            End If

            ' A captured 51B wins over the calculated sum, and a calculated sum below zero is
            ' clamped to zero.
            If mCON("51B").Capturado = True Then
                mCON("51B").Total = mCON("51B").Cap1
            Else
                mCON("51B").Total = sumaISR30 + sumaISR21 + sumaISR29
                If mCON("51B").Total < 0 Then
                    mCON("51B").Total = 0
                End If
            End If

            ' In periods flagged IsEspecial but not IsEspecial2, the concepts 51, 51A, IMP1 and
            ' CRED are cleared. The period then carries none of those four amounts, whatever
            ' earlier methods wrote.
            If mPERIODO.IsEspecial And Not mPERIODO.IsEspecial2 Then
                mCON("51A").Total = 0
                mCON("51").Total = 0
                mCON("IMP1").Total = 0
                mCON("CRED").Total = 0
            End If

        Catch ex As Exception
            MessageBox.Show("CLS_CRYSTAL_MOS.d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Fills 51C either from its captures or by applying to PGR3 the average tax rate of one
    ''' month's salary. The month length used is that of the period's start date.
    ''' </summary>
    Public Function d_51xx_REGLAMENTO_79_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Dim TotISR As Double = 0
        Dim mIsr1 As New CLS_IMPUESTOS
        Try

            With mCONCEPTOS
                With .Item("51C")
                    If .Capturado Then
                        ' The first nonzero capture wins. Unlike most overrides in this file,
                        ' all-zero captures set the total to zero instead of keeping a calculated
                        ' value.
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
                        Dim diasReferencia As Integer

                        ' Days in the calendar month of the period's start, 28 to 31, so the
                        ' baseline salary varies with the month.
                        diasReferencia = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial),
                               Month(mPERIODO.FechaInicial))

                        Dim L_ISR_SINAJUST As Double = mTRABAJADOR.SueldoDiario * diasReferencia
                        mIsr1.CalculoReglamento113SinSubsEmp_(L_ISR_SINAJUST)

                        ' Average rate is tax divided by income. A daily salary of 400 in a 31-day
                        ' month gives 12400, and a tax of 1240 on it would make TotISR 0.1.
                        TotISR = mIsr1.ISPT / L_ISR_SINAJUST
                        ' Continuing the example, a PGR3 total of 5000 times 0.1 gives 500 in 51C.
                        Dim aSubRecalc As Double = mCONCEPTOS("PGR3").Total * TotISR

                        If aSubRecalc < 0 Then
                            ' A negative product is moved to concept 800 as a positive amount and
                            ' 51C is zeroed, so 51C does not end negative on this path.
                            mCONCEPTOS("800").Total = aSubRecalc * -1
                            .Total = 0
                        Else
                            .Total = aSubRecalc
                        End If
                    End If
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("d_51xx_REGLAMENTO_79_ : " & ex.Message)
        End Try
    End Function



    ''' <summary>
    ''' Turns a captured annual adjustment in 51D into a payment concept: a negative Cap1 becomes an
    ''' amount in 890Z and a positive one an amount in 590Z. Only Cap1 is read.
    ''' </summary>
    Public Function d_51D_AjusteAnualIspt(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION
                                        )
        Try
            With mCONCEPTOS("51D")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        If .Cap1 < 0 Then
                            ' The sign is flipped so 890Z receives the magnitude: a Cap1 of -1200
                            ' puts 1200 in 890Z.
                            mCONCEPTOS("890Z").Total = (.Cap1) * -1
                        ElseIf .Cap1 > 0 Then
                            mCONCEPTOS("590Z").Total = (.Cap1)
                        End If
                    End If
                    ' Clearing every field and Capturado leaves 51D with no amount of its own. The
                    ' adjustment is then carried only by 890Z or 590Z, and a later call on the
                    ' same collection finds nothing captured to apply again.
                    mCONCEPTOS("51D").Cap1 = 0
                    mCONCEPTOS("51D").Cap2 = 0
                    mCONCEPTOS("51D").Cap3 = 0
                    mCONCEPTOS("51D").Total = 0
                    mCONCEPTOS("51D").Exento = 0
                    mCONCEPTOS("51D").Capturado = False
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("d_51D_AjusteAnualIspt : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Replaces 51B's total with its first nonzero capture without checking Capturado; all-zero
    ''' captures leave whatever total 51B already holds.
    ''' </summary>
    Public Function d_51B_AJUSTE_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

    End Function

    ''' <summary>
    ''' Sets 51C from Cap1 when captured, ignoring Cap2 and Cap3. Otherwise it draws installments
    ''' from pending balances whose concept key is 51C.
    ''' </summary>
    Public Function d_51C_AJUSTE_CREDITO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            Dim SALDO As Double

            If mCONCEPTOS("51C").Capturado Then
                If mCONCEPTOS("51C").Cap1 <> 0 Then
                    mCONCEPTOS("51C").Total = mCONCEPTOS("51C").Cap1
                Else
                    mCONCEPTOS("51C").Total = 0
                End If
            Else
                'buscar saldo

                If mSALDOS IsNot Nothing Then
                    For Each registro As CLS_SALDOS In mSALDOS
                        If registro.ClaveConcepto = "51C" Then
                            ' Remaining balance after this installment. A balance of 1000 with an
                            ' installment of 300 leaves 700, so 300 is added to the total and 700
                            ' is kept as the balance. A balance of 200 with an installment of 300
                            ' gives -100, so only the 200 left is added and the balance becomes 0.
                            SALDO = registro.Saldo - registro.Descuento
                            ' The total is added to rather than assigned, so it sums over every
                            ' matching record, starting from whatever 51C held on entry. Saldo is
                            ' overwritten per record, so with several matching records it keeps
                            ' the last one's remainder.
                            mCONCEPTOS("51C").Total += IIf(SALDO > 0, registro.Descuento, registro.Saldo)
                            mCONCEPTOS("51C").Saldo = IIf(SALDO > 0, SALDO, 0)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51C_AJUSTE_CREDITO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Replaces 51E's total with its first nonzero capture regardless of Capturado; with all three
    ''' captures at zero the total is left as it was.
    ''' </summary>
    Public Function d_51E_ComplementoSubsidioEmpleo(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                            ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("51E").Cap1 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap1
                ElseIf .Item("51E").Cap2 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap2
                ElseIf .Item("51E").Cap3 <> 0 Then
                    .Item("51E").Total = .Item("51E").Cap3
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_51E_ComplementoSubsidioEmpleo : " & ex.Message)
        End Try

    End Function




    ''' <summary>
    ''' Sets 51B from Cap1 when captured, otherwise keeps its total, and zeroes Exento and Gravado
    ''' in either case. The same 51B total is also written by d_51B_AJUSTE_ISPT_ and
    ''' d_51x_REGLAMENTO_86_, so the value kept is the one from whichever runs last.
    ''' </summary>
    Public Function d_51B_ISR_RLISR_ART_148142_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' Same pattern for 51C: Cap1 replaces the total only when captured, and Exento and Gravado are
    ''' zeroed in every case. 51C is also written by d_51xx_REGLAMENTO_79_ and
    ''' d_51C_AJUSTE_CREDITO_.
    ''' </summary>
    Public Function d_51C_ISR_INDEM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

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

    ''' <summary>
    ''' Same pattern for 51D. Because d_51D_AjusteAnualIspt clears 51D's capture and total, this
    ''' method finds nothing captured and keeps a zero total if that one runs first.
    ''' </summary>
    Public Function d_51D_ISR_AJUSTE_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' Same pattern for 51E: Cap1 replaces the total only when captured, unlike
    ''' d_51E_ComplementoSubsidioEmpleo, which takes the first nonzero capture without checking the
    ''' flag.
    ''' </summary>
    Public Function d_51E_AJUSTE_MES_ANT_SUBS_EMPLEO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Always recalculated, with no capture override: 10% of 01A's total, so 10000 gives 1000.
    ''' </summary>
    Public Function d_51G_ISR_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim ISR As Double
                Dim tasa10 As Double = 0.1

                ISR = .Item("01A").Total * tasa10
                .Item("51G").Total = ISR
            End With

        Catch ex As Exception
            MessageBox.Show("d_51G_ISR_HONORARIOS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same capture-or-keep pattern for 51H, zeroing its exempt and taxable parts every time.
    ''' </summary>
    Public Function d_51H_ISR_RET_HON_ASIMILABL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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

    ''' <summary>
    ''' Same capture-or-keep pattern for 51I, with Exento and Gravado zeroed whether or not it is
    ''' captured.
    ''' </summary>
    Public Function d_51I_AJUSTE_MENSUAL_SUBSIDIO_E_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Without a capture the amount is 01A's total times 0.16, stored negative: 10000 gives -1600.
    ''' A captured Cap1 is used as entered, with no sign change.
    ''' </summary>
    Public Function d_51J_IVA_CAUSADO_HONORARIOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
    ''' Derives 51F from 51J, so 51J must already be computed for this period, or a stale or zero
    ''' 51J total is used. It takes two thirds of 51J with the sign flipped, so -1600 gives about
    ''' 1066.67; a captured Cap1 is taken as entered.
    ''' </summary>
    Public Function d_51F_IVA_RETENIDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                 ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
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
