' Works out one worker's payroll concepts for a period: the concepts coded 45, 45A, 46, 50 and
' 56B, a regulation-86 tax amount (51B), and the income tax split into 51 or 51A under four
' different schemes. Every method reads and writes entries of the same concept collection, keyed
' by code strings, setting Total and, for some, Exento and Gravado, and reads rates from the
' global gPARAMS02. The 45A, 50 and 56B methods add their totals into PGR1 with +=, so they must
' run once each and before any tax method, because the tax methods use PGR1's Total as the taxable
' base. The tax methods take IMP1 minus CRED (plus SUBS in d_51_ISPT_) and put a positive net in
' 51 or a negative one in 51A, then let captured values override either. Every method catches its
' own exceptions and shows them in a message box, so a failure leaves the collection partly
' updated and nothing is raised to the caller.
Imports LORVAVEX.ESPIRIT.CALCULO.REPORTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.LD_PERSONAL
Imports LORVAVEX.ESPIRIT.CALCULO

Partial Public Class CLS_IXRALIO
    Implements I_FORMULARIO

    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'INICIALIZA
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            '×××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××
            Dim DiasDespensa As Integer = gCONCEPTOS.Item("DVIG").Total + gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("DIASC").Total - gCONCEPTOS.Item("DAUS").Total

            ' DiasDespensa, computed just above, is DVIG plus DVAC plus DIASC minus DAUS. The
            ' monthly ceiling is the daily UMA when concept 45 is flagged Exento_UMA and the DF
            ' minimum wage otherwise, multiplied by 30.4: a daily value of 100 gives a ceiling of
            ' 3,040.
            Dim tmpMAX45 As Double = IIf(gCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30.4
            ' Math.Round with zero digits uses banker's rounding by default, so a ceiling of
            ' 3,040.5 becomes 3,040 rather than 3,041.
            tmpMAX45 = Math.Round(tmpMAX45, 0)

            Dim tmpImporte45 As Double
            Dim tmpPorcentaje As Double

            ' A captured 45 takes Cap1 as the amount. When Cap1 is zero, tmpImporte45 keeps its
            ' Double default of 0, so a captured zero means no voucher, not a calculated one.
            If gCONCEPTOS.Item("45").Capturado = True Then
                If gCONCEPTOS.Item("45").Cap1 <> 0 Then tmpImporte45 = gCONCEPTOS.Item("45").Cap1
            Else

                ' The two tests are complementary: a trimmed CategoriaFactor of exactly "S" takes
                ' the Sp rate, and any other value, including an empty one, takes the Cp rate.
                If gTRABAJADOR.CategoriaFactor.Trim = "S" Then tmpPorcentaje = gPARAMS02.ValesDespensaSp
                If gTRABAJADOR.CategoriaFactor.Trim <> "S" Then tmpPorcentaje = gPARAMS02.ValesDespensaCp

                ' Example: daily salary 500, 15 days, rate 0.1 gives 750. A negative day count,
                ' when DAUS exceeds the other days, gives a negative amount here.
                tmpImporte45 = gTRABAJADOR.SueldoDiario * DiasDespensa * tmpPorcentaje
            End If

            ' The ceiling is applied to captured and calculated amounts alike, so a capture can
            ' never exceed it.
            If tmpImporte45 > tmpMAX45 Then tmpImporte45 = tmpMAX45

            'REDONDEO
            If (tmpImporte45 - CDbl(Decimal.Truncate(CDec(tmpImporte45)))) > 0.5 Then
                ' Custom rounding: only a fraction strictly above 0.5 rounds up, so 750.6 becomes
                ' 751 while 750.5 becomes 750. Decimal.Truncate cuts toward zero, so a negative
                ' amount always takes the Else branch and -3.7 becomes -3.
                tmpImporte45 = CDbl(Decimal.Truncate(CDec(tmpImporte45)) + 1)
            Else
                tmpImporte45 = CDbl(Decimal.Truncate(CDec(tmpImporte45)))
            End If
            'REDONDEO

            gCONCEPTOS.Item("45").Total = tmpImporte45

            ' The amount was capped before rounding and the ceiling is a whole number, so rounding
            ' cannot push Total above it. This therefore yields Total, and the next line turns a
            ' negative one into 0.
            Dim tmpExento As Double = IIf(gCONCEPTOS.Item("45").Total <= tmpMAX45, gCONCEPTOS.Item("45").Total, tmpMAX45)
            tmpExento = IIf(tmpExento <= 0, 0, tmpExento)

            ' The exempt amount is written both to concept 45 and to the total of concept EX49.
            ' Gravado of 45 is not set here, and 45 is not added to PGR1.
            gCONCEPTOS.Item("EX49").Total = tmpExento
            gCONCEPTOS.Item("45").Exento = tmpExento

        Catch ex As Exception
            ' The caught error goes to a message box. Whatever was assigned before it stays in the
            ' collection.
            MessageBox.Show("p_45_VALES_DESPENSA_  : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 45A is taken only from the captured Cap1 and is treated as fully taxable, added to
    ''' the PGR1 base.
    ''' </summary>
    Public Function p_45A_ComplementoVales(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            'INICIALIZA
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            ' Resetting first makes an uncaptured 45A contribute 0 to PGR1 instead of a total left
            ' over from an earlier run.
            gCONCEPTOS.Item("45A").Total = 0

            If gCONCEPTOS.Item("45A").Capturado = True Then
                gCONCEPTOS.Item("45A").Total = gCONCEPTOS.Item("45A").Cap1
            End If

            ' PGR1 is accumulated with +=, so calling this twice in one calculation counts 45A
            ' twice in the taxable base.
            gCONCEPTOS.Item("PGR1").Total += gCONCEPTOS.Item("45A").Total
            gCONCEPTOS.Item("45A").Exento = 0
            ' Exento is forced to 0, so Gravado always equals Total.
            gCONCEPTOS.Item("45A").Gravado = gCONCEPTOS.Item("45A").Total - gCONCEPTOS.Item("45A").Exento

        Catch ex As Exception
            MessageBox.Show("p_45A_ComplementoVales : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 46 is calculated from whichever capture field is filled, then classed as wholly
    ''' taxed or wholly exempt according to gPARAMS02.Subsidio_Incap. Unlike 45A, it is not added to
    ''' PGR1 here.
    ''' </summary>
    Public Function p_46_SUBSIDIO_POR_INCAP_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

            ' When Subsidio_Incap is 0, nothing is touched, so concept 46 keeps whatever totals it
            ' already had.
            If gPARAMS02.Subsidio_Incap <> 0 Then

                ' The first nonzero capture wins. Cap1 counts days paid at 40% of the daily salary
                ' (500 daily for 3 days gives 600), Cap2 counts days at the full daily salary, and
                ' Cap3 is a direct amount. With all three at zero, Total is left unchanged.
                If gCONCEPTOS.Item("46").Cap1 <> 0 Then
                    gCONCEPTOS.Item("46").Total = gTRABAJADOR.SueldoDiario * 0.4 * gCONCEPTOS.Item("46").Cap1
                ElseIf gCONCEPTOS.Item("46").Cap2 <> 0 Then
                    gCONCEPTOS.Item("46").Total = gTRABAJADOR.SueldoDiario * gCONCEPTOS.Item("46").Cap2
                ElseIf gCONCEPTOS.Item("46").Cap3 <> 0 Then
                    gCONCEPTOS.Item("46").Total = gCONCEPTOS.Item("46").Cap3
                End If

                ' A value of 1 makes the whole amount taxed and 2 makes it wholly exempt. Any
                ' other nonzero value computes Total but leaves Exento and Gravado as they were.
                If gPARAMS02.Subsidio_Incap = 1 Then
                    gCONCEPTOS.Item("46").Exento = 0
                    gCONCEPTOS.Item("46").Gravado = gCONCEPTOS.Item("46").Total
                End If

                If gPARAMS02.Subsidio_Incap = 2 Then
                    gCONCEPTOS.Item("46").Exento = gCONCEPTOS.Item("46").Total
                    gCONCEPTOS.Item("46").Gravado = 0
                End If

            End If

        Catch ex As Exception
            MessageBox.Show("p_46_SUBSIDIO_POR_INCAP_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 50 is a manually captured amount that is fully taxable and added to the PGR1 base.
    ''' </summary>
    Public Function p_50_AJUSTE_SUELDOS_NETOS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The order of precedence is Cap1, then Cap2, then Cap3. Total is not reset first, so
            ' when all three are zero the previous Total is kept and still added to PGR1 below.
            If gCONCEPTOS.Item("50").Cap1 <> 0 Then
                gCONCEPTOS.Item("50").Total = gCONCEPTOS.Item("50").Cap1
            ElseIf gCONCEPTOS.Item("50").Cap2 <> 0 Then
                gCONCEPTOS.Item("50").Total = gCONCEPTOS.Item("50").Cap2
            ElseIf gCONCEPTOS.Item("50").Cap3 <> 0 Then
                gCONCEPTOS.Item("50").Total = gCONCEPTOS.Item("50").Cap3
            End If

            ' This is a += into PGR1, so it must run once per calculation and before the tax
            ' methods read PGR1.
            gCONCEPTOS.Item("PGR1").Total += gCONCEPTOS.Item("50").Total
            gCONCEPTOS.Item("50").Exento = 0
            gCONCEPTOS.Item("50").Gravado = gCONCEPTOS.Item("50").Total - gCONCEPTOS.Item("50").Exento

        Catch ex As Exception
            MessageBox.Show("p_50_AJUSTE_SUELDOS_NETOS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 56B follows the same pattern as 50: the first nonzero capture becomes Total, and the
    ''' whole amount is taxable and added to PGR1.
    ''' </summary>
    Public Function p_56B_RembolsoInfonavit(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' With no capture, Total is not cleared, so a value from an earlier run would be added
            ' to PGR1 again.
            If gCONCEPTOS.Item("56B").Cap1 <> 0 Then
                gCONCEPTOS.Item("56B").Total = gCONCEPTOS.Item("56B").Cap1
            ElseIf gCONCEPTOS.Item("56B").Cap2 <> 0 Then
                gCONCEPTOS.Item("56B").Total = gCONCEPTOS.Item("56B").Cap2
            ElseIf gCONCEPTOS.Item("56B").Cap3 <> 0 Then
                gCONCEPTOS.Item("56B").Total = gCONCEPTOS.Item("56B").Cap3
            End If

            ' Like 45A and 50, this accumulates into PGR1 and must precede the tax methods.
            gCONCEPTOS.Item("PGR1").Total += gCONCEPTOS.Item("56B").Total
            gCONCEPTOS.Item("56B").Exento = 0
            gCONCEPTOS.Item("56B").Gravado = gCONCEPTOS.Item("56B").Total - gCONCEPTOS.Item("56B").Exento

        Catch ex As Exception
            MessageBox.Show("p_56B_RembolsoInfonavit : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes concept 51B, the tax on concepts 31 and 31A when they are marked with Reglamento
    ''' 86. It spreads each amount to a monthly share, measures the extra tax that share causes over
    ''' the tax on a 30-day salary, and applies that marginal rate to the full amount. Concepts 31,
    ''' EX31 and 31A must already hold their totals.
    ''' </summary>
    Public Function d_51x_REGLAMENTO_86_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS

        ' mImpto holds the tax on the plain 30-day salary. CORREC_PREVIO_113SinSub is recalculated
        ' for each concept with that share added.
        Dim mImpto As New CLS_IMPUESTOS
        Dim CORREC_PREVIO_113SinSub As New CLS_IMPUESTOS
        Dim CORREC_PREVIO_113 As New CLS_IMPUESTOS

        Try
            '×××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××
            gTRABAJADOR = mTRABAJADOR
            gCONCEPTOS = mCONCEPTOS

            '×××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××××
            'CALCULA IMPOSICION
            Dim DiasMes As Integer = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            ' The reference monthly income is 30 days of the daily salary, for example 500 × 30 =
            ' 15,000.
            Dim RANGO_30 As Double = gTRABAJADOR.SueldoDiario * 30
            Dim pIMPUESTO As Double = 0

            ' mImpto.ISPT, computed here once, is the baseline that both blocks below subtract.
            mImpto.CalculoReglamento113SinSubsEmp_(RANGO_30)

            Dim IMP_PROY_113SinSub As Double

            Dim DifProyecta As Double
            Dim NetoProyecta As Double
            Dim IMP_CORREC_PREVIO As Double
            Dim factor As Double

            'BONOS
            '====================================================================================
            If gCONCEPTOS.Item("51B").Capturado Then
                ' A captured 51B takes Cap1 even when it is zero, and the calculation is skipped
                ' entirely.
                gCONCEPTOS.Item("51B").Total = gCONCEPTOS.Item("51B").Cap1
            Else
                '-------------------------------------------------------------------------------
                If gCONCEPTOS.Item("31").Reglamento = 86 Then
                    ' For concept 31, only the non-exempt part, its total minus EX31, is taxed.
                    DifProyecta = gCONCEPTOS.Item("31").Total - gCONCEPTOS.Item("EX31").Total
                    ' The amount is spread as (amount / 365) × 30.4. An amount of 36,500 gives 100
                    ' × 30.4 = 3,040 added to the monthly income.
                    NetoProyecta = (DifProyecta / 365) * 30.4
                    IMP_PROY_113SinSub = RANGO_30 + NetoProyecta

                    CORREC_PREVIO_113SinSub.CalculoReglamento113SinSubsEmp_(IMP_PROY_113SinSub)

                    ' The extra tax caused by the monthly share is the tax on the raised income
                    ' minus the baseline tax.
                    IMP_CORREC_PREVIO = CORREC_PREVIO_113SinSub.ISPT - mImpto.ISPT

                    If NetoProyecta <> 0 Then
                        ' factor is the marginal rate of the share. If the share of 3,040 raised
                        ' the tax by 304, the factor is 0.1 and the tax on 36,500 is 3,650. The
                        ' zero test avoids dividing by zero when the amount is 0.
                        factor = IMP_CORREC_PREVIO / NetoProyecta
                        pIMPUESTO += DifProyecta * factor
                    Else
                        pIMPUESTO += 0
                    End If

                Else
                    pIMPUESTO += 0
                End If

                If gCONCEPTOS.Item("31A").Reglamento = 86 Then

                    ' Concept 31A is taxed on its full Total, with no exempt part subtracted.
                    DifProyecta = gCONCEPTOS.Item("31A").Total
                    NetoProyecta = (DifProyecta / 365) * 30.4
                    IMP_PROY_113SinSub = RANGO_30 + NetoProyecta

                    ' The same instance is reused and recalculated, so its ISPT now reflects 31A
                    ' alone, independent of the 31 block.
                    CORREC_PREVIO_113SinSub.CalculoReglamento113SinSubsEmp_(IMP_PROY_113SinSub)

                    IMP_CORREC_PREVIO = CORREC_PREVIO_113SinSub.ISPT - mImpto.ISPT

                    If NetoProyecta <> 0 Then
                        factor = IMP_CORREC_PREVIO / NetoProyecta
                        pIMPUESTO += DifProyecta * factor
                    Else
                        pIMPUESTO += 0
                    End If

                Else
                    pIMPUESTO += 0
                End If

                ' 51B is the sum of the tax for both concepts. It is 0 when neither carries
                ' Reglamento 86 or both amounts are zero.
                gCONCEPTOS.Item("51B").Total = pIMPUESTO
                '-------------------------------------------------------------------------------
            End If
            '====================================================================================

        Catch ex As Exception
            MessageBox.Show("d__REGLAMENTO_86_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the tax and the credit directly from the table named by the period's Tabla_Ispt,
    ''' using PGR1's Total as the base with no projection, then splits the net into 51 or 51A and
    ''' applies captured overrides.
    ''' </summary>
    Overridable Function d_51_ISPT_SegunTabla(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try
            gTRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            Dim BASE, IMPUESTO, SUBSIDIO, NETO As Double

            BASE = gCONCEPTOS.Item("PGR1").Total
            IMPUESTO = 0
            SUBSIDIO = 0


            ' A base of zero or less skips the table lookups, so IMP1 and CRED are both set to 0.
            If BASE > 0 Then

                IMPUESTO = CLS_IMPUESTOS.CalculoImpuestoSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE)
                SUBSIDIO = CLS_IMPUESTOS.CalculoSubsidioSegunTabla(mPERIODO.Tabla_Ispt.Trim, BASE)

            End If

            gCONCEPTOS.Item("IMP1").Total = IMPUESTO
            gCONCEPTOS.Item("CRED").Total = SUBSIDIO

            ' NETO is the tax minus the credit as stored in the collection.
            NETO = gCONCEPTOS.Item("IMP1").Total - (gCONCEPTOS.Item("CRED").Total)

            ' A net of exactly zero writes neither 51 nor 51A, so both keep whatever values they
            ' already had.
            If NETO > 0 Then
                gCONCEPTOS.Item("51").Total = NETO
                gCONCEPTOS.Item("51A").Total = 0
            ElseIf NETO < 0 Then
                gCONCEPTOS.Item("51").Total = 0
                gCONCEPTOS.Item("51A").Total = NETO
            End If

            ' A captured 51 zeroes 51A and takes the first nonzero capture. When all captures are
            ' zero, 51 keeps the value computed above.
            If gCONCEPTOS.Item("51").Capturado Then
                gCONCEPTOS.Item("51A").Total = 0
                If gCONCEPTOS.Item("51").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap1
                ElseIf gCONCEPTOS.Item("51").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap2
                ElseIf gCONCEPTOS.Item("51").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap3
                End If
            End If

            ' 51A is checked after 51, so when both are captured, 51A wins and 51 ends at 0.
            If gCONCEPTOS.Item("51A").Capturado Then
                gCONCEPTOS.Item("51").Total = 0
                If gCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap1
                ElseIf gCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap2
                ElseIf gCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            ' The worker's key is added to the message to identify the record that failed.
            MessageBox.Show("d_51_ISPT_SegunTabla (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the month's tax from PGR1 with tables 113 and 115. Before month end, income is
    ''' projected to DiasProyecta days and the resulting tax and credit are prorated to the days
    ''' worked. At month end, the actual monthly income is used and the amounts already withheld are
    ''' subtracted.
    ''' </summary>
    Overridable Function d_51_ISPT_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try


            gTRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim ANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Neto, pIMPUESTO, pCREDITO, pSUELDO, tmpDiasProyecta, pDIAS, pSDNGV, pSGDAC As Double

            ' DiasProyecta from the global parameters is the number of days the projection scales
            ' to.
            tmpDiasProyecta = gPARAMS02.DiasProyecta
            ' pDIAS counts this period's days: valid, pending, vacation, DIASC and SEPD.
            pDIAS = gCONCEPTOS.Item("DVIG").Total + gCONCEPTOS.Item("DPEND").Total + gCONCEPTOS.Item("DVAC").Total + gCONCEPTOS.Item("DIASC").Total + gCONCEPTOS.Item("SEPD").Total
            ' The accumulated days for the month include only DVIG, DPEND and DVAC, not DIASC or
            ' SEPD.
            pSDNGV = ANUALES.Item("DVIG").AcumuladoMensual + ANUALES.Item("DPEND").AcumuladoMensual + ANUALES.Item("DVAC").AcumuladoMensual
            pSGDAC = pDIAS + pSDNGV

            ' A PGR1 of zero or less clears IMP1, SUBS and CRED, so the net below is 0.
            If gCONCEPTOS.Item("PGR1").Total > 0 Then

                ' At month end, the base is the actual monthly income: the accumulated PGR1 plus
                ' this period's. It is 0 when this period has no days.
                If gPERIODO.IsMesFin Then
                    pSUELDO = IIf(pDIAS > 0, ANUALES.Item("PGR1").AcumuladoMensual + gCONCEPTOS.Item("PGR1").Total, 0)
                Else
                    ' Not month end: current plus accumulated pay is divided by current plus
                    ' accumulated days, then scaled to DiasProyecta. Example: nothing accumulated,
                    ' 7,000 for 7 days, DiasProyecta 30.4 gives 30,400. A pDIAS of zero gives
                    ' a base of 0.
                    pSUELDO = IIf(pDIAS > 0, (((ANUALES.Item("PGR1").AcumuladoMensual) + (gCONCEPTOS.Item("PGR1").Total)) / pSGDAC * tmpDiasProyecta), 0)
                End If

                ' A captured PGR1 replaces both the stored base and pSUELDO directly, so it is
                ' used as a monthly income with no projection.
                If gCONCEPTOS.Item("PGR1").Cap1 <> 0 Then
                    gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap1
                    pSUELDO = gCONCEPTOS.Item("PGR1").Total
                ElseIf gCONCEPTOS.Item("PGR1").Cap2 <> 0 Then
                    gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap2
                    pSUELDO = gCONCEPTOS.Item("PGR1").Total
                ElseIf gCONCEPTOS.Item("PGR1").Cap3 <> 0 Then
                    gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap3
                    pSUELDO = gCONCEPTOS.Item("PGR1").Total
                End If

                ' Each table is looked up by the monthly base. Only the 113 and 115 results are
                ' read below.
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pSUELDO)
                Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pSUELDO)
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pSUELDO)
                Dim LimiteInferior, CuotaFija, Porcentaje As Double

                'ISPT=========================================================================================================================================

                LimiteInferior = Tabla113.LimiteInferior
                CuotaFija = Tabla113.CuotaFija
                Porcentaje = Tabla113.Excedente / 100

                ' Bracket formula: excess over the lower limit times the rate, plus the fixed fee.
                ' With a base of 10,000, a limit of 8,000, 20% and a fee of 500, the tax is 900.
                pIMPUESTO = ((pSUELDO - LimiteInferior) * Porcentaje) + CuotaFija

                'AJUSTA PROYECCION
                If gPERIODO.IsMesFin Then
                    ' At month end, the tax already withheld this month is subtracted. The result
                    ' can be negative, which is handled through concept 800 further down.
                    pIMPUESTO = pIMPUESTO - ANUALES.Item("IMP1").AcumuladoMensual
                Else
                    ' Before month end, the monthly tax is prorated to this period's days: 900 /
                    ' 30.4 × 7 ≈ 207.24.
                    pIMPUESTO = pIMPUESTO / tmpDiasProyecta * pDIAS
                End If

                gCONCEPTOS.Item("IMP1").Total = pIMPUESTO
                ' A captured IMP1 replaces the computed tax with its first nonzero capture field.
                ' When all are zero, the computed value stays.
                If gCONCEPTOS.Item("IMP1").Capturado = True Then
                    If gCONCEPTOS.Item("IMP1").Cap1 <> 0 Then
                        gCONCEPTOS.Item("IMP1").Total = gCONCEPTOS.Item("IMP1").Cap1
                    ElseIf gCONCEPTOS.Item("IMP1").Cap2 <> 0 Then
                        gCONCEPTOS.Item("IMP1").Total = gCONCEPTOS.Item("IMP1").Cap2
                    ElseIf gCONCEPTOS.Item("IMP1").Cap3 <> 0 Then
                        gCONCEPTOS.Item("IMP1").Total = gCONCEPTOS.Item("IMP1").Cap3
                    End If
                End If

                'GUARDA SUBSIDIO
                gCONCEPTOS.Item("SUBS").Total = 0

                'CREDITO
                pCREDITO = Tabla115.CuotaFija

                'AJUSTA PROYECCION
                If gPERIODO.IsMesFin Then
                    ' The credit is adjusted the same way as the tax: the accumulated credit at
                    ' month end, or proration to pDIAS before it.
                    pCREDITO -= ANUALES.Item("CRED").AcumuladoMensual
                Else
                    pCREDITO = pCREDITO / tmpDiasProyecta * pDIAS
                End If

                gCONCEPTOS.Item("CRED").Total = pCREDITO
                ' The CRED overrides are applied whenever a capture field is nonzero, without
                ' checking Capturado.
                If gCONCEPTOS.Item("CRED").Cap1 <> 0 Then
                    gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("CRED").Cap1
                ElseIf gCONCEPTOS.Item("CRED").Cap2 <> 0 Then
                    gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("CRED").Cap2
                ElseIf gCONCEPTOS.Item("CRED").Cap3 <> 0 Then
                    gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("CRED").Cap3
                End If

            Else

                gCONCEPTOS.Item("IMP1").Total = 0
                gCONCEPTOS.Item("SUBS").Total = 0
                gCONCEPTOS.Item("CRED").Total = 0
            End If

            ' Neto subtracts both SUBS and CRED, but SUBS is set to 0 in both branches above.
            Neto = gCONCEPTOS.Item("IMP1").Total - ((gCONCEPTOS.Item("SUBS").Total) + (gCONCEPTOS.Item("CRED").Total))

            If Neto > 0 Then
                gCONCEPTOS.Item("51").Total = Neto
                gCONCEPTOS.Item("51A").Total = 0
            ElseIf Neto < 0 Then
                gCONCEPTOS.Item("51").Total = 0
                gCONCEPTOS.Item("51A").Total = Neto
            End If

            ' At month end, a negative 51A is rescaled by the month's days. A net of -304 with
            ' DiasProyecta 30.4 and 15 days gives -150.
            If gPERIODO.IsMesFin And gCONCEPTOS.Item("51A").Total < 0 Then
                gCONCEPTOS.Item("51A").Total = (((gCONCEPTOS.Item("51A").Total) / tmpDiasProyecta) * pSGDAC)
            End If

            ' A negative tax, which means more was withheld than is owed, is moved as a positive
            ' amount into concept 800, and both 51 and 51A are cleared. Captured 51 or 51A values
            ' below still apply after this.
            If gCONCEPTOS.Item("IMP1").Total < 0 Then
                gCONCEPTOS.Item("800").Total = (gCONCEPTOS.Item("IMP1").Total * -1)
                gCONCEPTOS.Item("51").Total = 0
                gCONCEPTOS.Item("51A").Total = 0
            End If

            ' The same override order as in the table method: 51 first, then 51A, so a captured
            ' 51A takes precedence.
            If gCONCEPTOS.Item("51").Capturado Then
                gCONCEPTOS.Item("51A").Total = 0
                If gCONCEPTOS.Item("51").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap1
                ElseIf gCONCEPTOS.Item("51").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap2
                ElseIf gCONCEPTOS.Item("51").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap3
                End If
            End If

            If gCONCEPTOS.Item("51A").Capturado Then
                gCONCEPTOS.Item("51").Total = 0
                If gCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap1
                ElseIf gCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap2
                ElseIf gCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap3
                End If
            End If

        Catch ex As Exception
            MessageBox.Show("d_51_ISR_ (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Projects the month's income by repeating this period's PGR1 for every sequence left in the
    ''' month, computes the monthly tax and credit, subtracts the amounts already accumulated, and
    ''' spreads the remainder evenly over the remaining sequences.
    ''' </summary>
    Overridable Function d_51_ISPT_Proyecta(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc = Nothing
        Try

            gTRABAJADOR = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim gANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Neto, pIMPUESTO, pCREDITO, pSUELDO As Double
            Dim LimiteInferior, CuotaFija, Porcentaje As Double

            Dim SecuenciasRestantes As Integer

            ' The count of remaining sequences includes the current one. With 4 sequences in the
            ' month and the current one being 2, it is 3.
            SecuenciasRestantes = gPERIODO.SecuenciasMes - gPERIODO.SecuenciaActual + 1

            ' When the current sequence is past the month's count, the value is held at 1, which
            ' also keeps the divisions below from dividing by zero.
            If SecuenciasRestantes <= 0 Then SecuenciasRestantes = 1

            'RECALCULA PGR1
            If gCONCEPTOS.Item("PGR1").Capturado = True Then
                ' A captured PGR1 is taken from Cap1 as the full monthly base, without projection
                ' or accumulation.
                gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap1
                pSUELDO = gCONCEPTOS.Item("PGR1").Total
            Else
                ' Example: a current PGR1 of 5,000, 3 sequences remaining and 5,000 accumulated
                ' gives a projected monthly income of 20,000.
                pSUELDO = gCONCEPTOS.Item("PGR1").Total * SecuenciasRestantes + gANUALES.Item("PGR1").AcumuladoMensual
            End If

            ' The guard tests this period's PGR1, not the projected base, so a zero current income
            ' zeroes the tax even when income has accumulated.
            If gCONCEPTOS.Item("PGR1").Total > 0 Then

                'CALCULA TABLAS
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pSUELDO)
                Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pSUELDO)
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pSUELDO)


                'ISPT=========================================================================================================================================
                If gCONCEPTOS.Item("IMP1").Capturado Then
                    ' A captured IMP1 still goes through the division by SecuenciasRestantes
                    ' below, so it is read as an amount for the rest of the month.
                    gCONCEPTOS.Item("IMP1").Total = gCONCEPTOS.Item("IMP1").Cap1
                Else
                    LimiteInferior = Tabla113.LimiteInferior
                    CuotaFija = Tabla113.CuotaFija
                    Porcentaje = Tabla113.Excedente / 100

                    pIMPUESTO = ((pSUELDO - LimiteInferior) * Porcentaje) + CuotaFija
                    ' The monthly tax minus the tax already withheld is what remains to be
                    ' withheld this month.
                    gCONCEPTOS.Item("IMP1").Total = pIMPUESTO - gANUALES.Item("IMP1").AcumuladoMensual
                End If

                'CREDITO
                If gCONCEPTOS.Item("CRED").Capturado Then
                    gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("CRED").Cap1
                Else
                    pCREDITO = Tabla115.CuotaFija
                    ' The credit likewise becomes the table's monthly credit minus the credit
                    ' already granted this month.
                    gCONCEPTOS.Item("CRED").Total = pCREDITO - gANUALES.Item("CRED").AcumuladoMensual
                End If

                ' The remainder is split evenly: 2,000 owed, 500 withheld and 3 sequences left
                ' gives 500 for this period.
                gCONCEPTOS.Item("IMP1").Total /= SecuenciasRestantes
                gCONCEPTOS.Item("CRED").Total /= SecuenciasRestantes

            Else
                ' SUBS is cleared only in this branch. Neto below does not include it.
                gCONCEPTOS.Item("IMP1").Total = 0
                gCONCEPTOS.Item("CRED").Total = 0
                gCONCEPTOS.Item("SUBS").Total = 0
            End If

            Neto = gCONCEPTOS.Item("IMP1").Total - gCONCEPTOS.Item("CRED").Total

            If Neto > 0 Then
                gCONCEPTOS.Item("51").Total = Neto
                gCONCEPTOS.Item("51A").Total = 0
            ElseIf Neto < 0 Then
                gCONCEPTOS.Item("51").Total = 0
                gCONCEPTOS.Item("51A").Total = Neto
            End If

            ' A captured 51 takes its first nonzero field and then zeroes 51A. A captured 51A,
            ' checked next, overrides it and zeroes 51.
            If gCONCEPTOS.Item("51").Capturado Then
                If gCONCEPTOS.Item("51").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap1
                ElseIf gCONCEPTOS.Item("51").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap2
                ElseIf gCONCEPTOS.Item("51").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap3
                End If
                gCONCEPTOS.Item("51A").Total = 0
            End If

            If gCONCEPTOS.Item("51A").Capturado Then
                If gCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap1
                ElseIf gCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap2
                ElseIf gCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap3
                End If
                gCONCEPTOS.Item("51").Total = 0
            End If


        Catch ex As Exception
            MessageBox.Show("d_51_ISPT_Proyecta (" & gTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the month's tax and credit for weekly or semimonthly periods. Income is projected
    ''' with the daily salary for the days left after this period, and before month end the
    ''' remaining tax and credit are allocated by this period's subsidised days over the days
    ''' remaining. It also restricts negative results, meaning a net credit, so they can only appear
    ''' at month end.
    ''' </summary>
    Overridable Function d_51_ISPT_ProyectaSUBSMen(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim gTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
            Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS
            Dim gPERIODO As CLS_PERIODO = mPERIODO
            Dim gANUALES As CLS_COLLECTION_CONCEPTOS = mANUALES

            Dim Neto, pIMPUESTO, pCREDITO, pSUELDO As Double
            Dim LimiteInferior, CuotaFija, Porcentaje As Double

            Dim SecRestantes As Double
            ' The remaining sequences include the current one. They are held as a Double here and
            ' clamped to at least 1 on the next line.
            SecRestantes = gPERIODO.SecuenciasMes - gPERIODO.SecuenciaActual + 1

            If SecRestantes <= 0 Then SecRestantes = 1

            ' A SEMANAL period counts 7 days per sequence and any other category counts 15.
            Dim DV_Dias_GRAVADOS, DV_TOT_Restantes, DV_cv_DiasSubs As Double
            Dim DV_cv_Periodo, DV_sv_Actual As Integer
            Dim DiasSubsidio As Integer

            '===============================================================================
            If mPERIODO.Categoria = "SEMANAL" Then DiasSubsidio = 7 Else DiasSubsidio = 15
            '===============================================================================

            DV_Dias_GRAVADOS = IIf(gPERIODO.IsMesFin, 0, (SecRestantes * DiasSubsidio))

            ' The current period's days are removed to leave only the days after it. Weekly with 3
            ' sequences left gives 21 - 7 = 14. At month end this is 0.
            If DV_Dias_GRAVADOS > 0 Then DV_Dias_GRAVADOS = DV_Dias_GRAVADOS - DiasSubsidio

            ' DV_TOT_Restantes keeps the current period in the count (21 in the example). It is 0
            ' at month end, where it is not used as a divisor.
            DV_TOT_Restantes = IIf(gPERIODO.IsMesFin, 0, (SecRestantes * DiasSubsidio))

            ' The days in the month are sequences × days per sequence, for example 4 × 7 = 28.
            DV_cv_Periodo = gPERIODO.SecuenciasMes * DiasSubsidio

            ' The current subsidised days are DVIG plus SEPD plus DVAC.
            DV_cv_DiasSubs = (gCONCEPTOS.Item("DVIG").Total + gCONCEPTOS.Item("SEPD").Total + gCONCEPTOS.Item("DVAC").Total)

            ' Because DV_sv_Actual is an Integer, the Double sum of current and accumulated days
            ' is rounded on assignment.
            DV_sv_Actual = DV_cv_DiasSubs + gANUALES.Item("DVIG").AcumuladoMensual + gANUALES.Item("SEPD").AcumuladoMensual + gANUALES.Item("DVAC").AcumuladoMensual

            'RECALCULA PGR1
            If gCONCEPTOS.Item("PGR1").Capturado = True Then
                gCONCEPTOS.Item("PGR1").Total = gCONCEPTOS.Item("PGR1").Cap1
                pSUELDO = gCONCEPTOS.Item("PGR1").Total
            Else
                ' Projected base is current PGR1 plus accumulated PGR1 plus daily salary times the
                ' days still to come: 3,500 + 7,000 + 500 × 14 = 17,500.
                pSUELDO = gCONCEPTOS.Item("PGR1").Total + gANUALES.Item("PGR1").AcumuladoMensual + gTRABAJADOR.SueldoDiario * DV_Dias_GRAVADOS
            End If

            ' As in d_51_ISPT_Proyecta, the guard tests the current PGR1 rather than the projected
            ' base.
            If gCONCEPTOS.Item("PGR1").Total > 0 Then

                'CALCULA TABLAS
                Dim Tabla113 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos113(pSUELDO)
                Dim Tabla114 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos114(pSUELDO)
                Dim Tabla115 As CLS_TABLAS_IMPUESTOS = CLS_TABLAS_IMPUESTOS.GetTablaImpuestos115(pSUELDO)

                'ISPT=========================================================================================================================================
                If gCONCEPTOS.Item("IMP1").Capturado Then
                    gCONCEPTOS.Item("IMP1").Total = gCONCEPTOS.Item("IMP1").Cap1
                Else
                    LimiteInferior = Tabla113.LimiteInferior
                    CuotaFija = Tabla113.CuotaFija
                    Porcentaje = Tabla113.Excedente / 100

                    ' Same bracket formula: the excess over the lower limit times the rate, plus
                    ' the fixed fee.
                    pIMPUESTO = ((pSUELDO - LimiteInferior) * Porcentaje) + CuotaFija

                    ' Only SEMANAL and QUINCENAL assign IMP1. For any other category, a computed
                    ' IMP1 is left as it was.
                    If gPERIODO.Categoria = "SEMANAL" Then
                        If gPERIODO.IsMesFin Then
                            If DV_sv_Actual + DV_cv_DiasSubs = 0 Then
                                gCONCEPTOS.Item("IMP1").Total = 0
                            Else
                                gCONCEPTOS.Item("IMP1").Total = pIMPUESTO - gANUALES.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If DV_sv_Actual + DV_cv_DiasSubs = 0 Then
                                gCONCEPTOS.Item("IMP1").Total = 0
                            Else
                                ' Weekly, before month end: the monthly tax minus the amount
                                ' withheld, over the remaining days, times the current days. For
                                ' example, (2,000 - 500) / 21 × 7 = 500.
                                gCONCEPTOS.Item("IMP1").Total = (pIMPUESTO - gANUALES.Item("IMP1").AcumuladoMensual) / DV_TOT_Restantes * DV_cv_DiasSubs
                            End If
                        End If
                    End If

                    If gPERIODO.Categoria = "QUINCENAL" Then
                        If gPERIODO.IsMesFin Then
                            If DV_sv_Actual + DV_cv_DiasSubs = 0 Then
                                gCONCEPTOS.Item("IMP1").Total = 0
                            Else
                                gCONCEPTOS.Item("IMP1").Total = pIMPUESTO - gANUALES.Item("IMP1").AcumuladoMensual
                            End If
                        Else
                            If DV_sv_Actual + DV_cv_DiasSubs = 0 Then
                                gCONCEPTOS.Item("IMP1").Total = 0
                            Else
                                ' Semimonthly, before month end: the full monthly tax, without
                                ' subtracting the accumulated IMP1, is prorated over the remaining
                                ' days by the current days.
                                gCONCEPTOS.Item("IMP1").Total = pIMPUESTO / DV_TOT_Restantes * DV_cv_DiasSubs
                            End If
                        End If
                    End If

                End If
                'CREDITO
                If gCONCEPTOS.Item("CRED").Capturado Then
                    gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("CRED").Cap1
                Else
                    pCREDITO = Tabla115.CuotaFija
                    ' A table credit of zero means no credit applies at this income, so CRED is
                    ' set to 0.
                    If pCREDITO > 0 Then

                        If gPERIODO.Categoria = "SEMANAL" Then
                            If gPERIODO.IsMesFin Then
                                If DV_sv_Actual + DV_cv_DiasSubs = 0 Then
                                    gCONCEPTOS.Item("CRED").Total = 0
                                Else
                                    gCONCEPTOS.Item("CRED").Total = pCREDITO - gANUALES.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If DV_sv_Actual + DV_cv_DiasSubs = 0 Then
                                    gCONCEPTOS.Item("CRED").Total = 0
                                Else
                                    ' The weekly credit is allocated by days like the tax: the
                                    ' remaining credit over DV_TOT_Restantes times the current
                                    ' days.
                                    gCONCEPTOS.Item("CRED").Total = (pCREDITO - gANUALES.Item("CRED").AcumuladoMensual) / DV_TOT_Restantes * DV_cv_DiasSubs
                                End If
                            End If
                        End If

                        If gPERIODO.Categoria = "QUINCENAL" Then
                            If gPERIODO.IsMesFin Then
                                If DV_sv_Actual + DV_cv_DiasSubs = 0 Then
                                    gCONCEPTOS.Item("CRED").Total = 0
                                Else
                                    gCONCEPTOS.Item("CRED").Total = pCREDITO - gANUALES.Item("CRED").AcumuladoMensual
                                End If
                            Else
                                If DV_sv_Actual + DV_cv_DiasSubs = 0 Then
                                    gCONCEPTOS.Item("CRED").Total = 0
                                Else
                                    gCONCEPTOS.Item("CRED").Total = pCREDITO / DV_TOT_Restantes * DV_cv_DiasSubs
                                End If
                            End If
                        End If

                    Else
                        gCONCEPTOS.Item("CRED").Total = 0
                        ' When credit was already granted earlier in the month, it is reversed by
                        ' putting the accumulated amount into CRED as a negative value.
                        If gANUALES.Item("CRED").AcumuladoMensual > 0 Then gCONCEPTOS.Item("CRED").Total = gANUALES.Item("CRED").AcumuladoMensual * -1

                    End If

                End If

            Else
                gCONCEPTOS.Item("IMP1").Total = 0
                gCONCEPTOS.Item("CRED").Total = 0

            End If

            ' The net is the tax minus the credit. Exactly zero leaves 51 and 51A as they were.
            Neto = gCONCEPTOS.Item("IMP1").Total - gCONCEPTOS.Item("CRED").Total

            If Neto > 0 Then
                gCONCEPTOS.Item("51").Total = Neto
                gCONCEPTOS.Item("51A").Total = 0
            ElseIf Neto < 0 Then
                gCONCEPTOS.Item("51").Total = 0
                gCONCEPTOS.Item("51A").Total = Neto
            End If

            ' Before month end, a negative net is not paid out. Both results are cleared and CRED
            ' is set equal to IMP1, so the net for the period is zero.
            If Not gPERIODO.IsMesFin And gCONCEPTOS.Item("51A").Total <> 0 Then
                gCONCEPTOS.Item("51").Total = 0
                gCONCEPTOS.Item("51A").Total = 0
                gCONCEPTOS.Item("CRED").Total = gCONCEPTOS.Item("IMP1").Total
            End If

            If gPERIODO.IsMesFin And gCONCEPTOS.Item("51A").Total < 0 Then
                ' At month end, a negative 51A is rescaled by the accumulated DVIG and SEPD plus
                ' the current days over the month's days. For example, -280 / 28 × (14 + 7) =
                ' -210.
                gCONCEPTOS.Item("51A").Total = (gCONCEPTOS.Item("51A").Total / DV_cv_Periodo) * (gANUALES.Item("DVIG").AcumuladoMensual + gANUALES.Item("SEPD").AcumuladoMensual + DV_cv_DiasSubs)
            End If


            '=============================================================================================================================
            '=============================================================================================================================
            If gCONCEPTOS.Item("51").Capturado Then
                ' Captured overrides come last, so they replace every result above. 51 clears 51A,
                ' and then a captured 51A clears 51.
                If gCONCEPTOS.Item("51").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap1
                ElseIf gCONCEPTOS.Item("51").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap2
                ElseIf gCONCEPTOS.Item("51").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51").Total = gCONCEPTOS.Item("51").Cap3
                End If
                gCONCEPTOS.Item("51A").Total = 0
            End If

            If gCONCEPTOS.Item("51A").Capturado Then
                If gCONCEPTOS.Item("51A").Cap1 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap1
                ElseIf gCONCEPTOS.Item("51A").Cap2 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap2
                ElseIf gCONCEPTOS.Item("51A").Cap3 <> 0 Then
                    gCONCEPTOS.Item("51A").Total = gCONCEPTOS.Item("51A").Cap3
                End If
                gCONCEPTOS.Item("51").Total = 0
            End If


        Catch ex As Exception
            ' This message omits the worker's key, unlike the other tax methods.
            MessageBox.Show("d_51_ISPT_ProyectaSUBSMen : " & ex.Message)
        End Try
    End Function

End Class
