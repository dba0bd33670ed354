' Computes holiday pay and double-overtime perceptions, splitting each amount into exempt and
' taxable parts. SUB_FESTIVO_ turns worked days, the daily salary and exempt amounts already
' accumulated into an array of total, exempt, taxable and accumulated exempt. The two public
' procedures read captured values from the concepts collection, write Total, Exento and Gravado on
' their own concept, and add the total into "PGR1". Each routine catches its errors and shows them
' in a message box instead of passing them on.
Option Explicit On
Imports System.Math
Imports MINETRA.LORVAVEX

Partial Public Class CLS_OBMEVAN
    Implements I_FORMULARIO

    Private Function SUB_FESTIVO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, _
                                  ByVal Dias As Double, _
                                  ByVal MontoAnterior As Double, _
                                  ByVal nExentos As Double, _
                                  ByVal AcumEx As Double, _
                                  ByVal ExentoUMA As Boolean) As Double()

        ' Slots: 0 total pay, 1 exempt, 2 taxable, 3 accumulated exempt after this payment.
        Dim mRES(4) As Double
        Dim mEXE As Double
        Dim mNET As Double


        Try

            With mTRABAJADOR
                If Dias > 0 Then

                    ' The daily reference for the exempt cap is the UMA when ExentoUMA is set,
                    ' otherwise the minimum wage.
                    mNET = IIf(ExentoUMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                    ' Partial days round up to whole days, so 2.5 gives 3 and 2 stays 2; the
                    ' incoming nExentos value is overwritten.
                    nExentos = IIf(Dias - Truncate(CDec(Dias)) > 0.0, Truncate(CDec(Dias)) + 1, Truncate(CDec(Dias)))

                    ' Example: reference 100 and 3 rounded days give a cap of 100 * 5 * 3 = 1500.
                    mEXE = mNET * 5 * nExentos

                    ' Pay is double the daily salary per day: salary 300 and 2.5 days give 1500.
                    mRES(0) = .SueldoDiario * 2 * Dias

                    ' At or below the minimum wage the whole amount counts as exempt and slot 2
                    ' stays 0.
                    If .SueldoDiario <= gPARAMS02.SalarioMinimoDf Then

                        mRES(1) = mRES(0)
                        mRES(3) = mRES(0)

                    Else
                        ' Above it, half the pay is exempt up to the cap: 1500 / 2 = 750, which is
                        ' within 1500, so 750 is exempt and 750 taxable.
                        If (mRES(0) / 2) <= mEXE Then
                            mRES(1) = mRES(0) / 2
                            mRES(2) = mRES(0) / 2
                            mRES(3) = mRES(0) / 2
                        Else
                            mRES(1) = mEXE
                            mRES(2) = mRES(0) - mEXE
                            mRES(3) = mEXE
                        End If
                    End If

                    ' The cap also bounds the running exempt total. With AcumEx 1000, 750 exempt
                    ' and cap 1500, 1750 exceeds the cap, so exempt drops to 500, taxable becomes
                    ' 1000 and the accumulation is set to 1500.
                    If AcumEx + mRES(3) > mEXE Then
                        mRES(1) = mEXE - AcumEx
                        If mRES(1) < 0 Then mRES(1) = 0
                        mRES(2) = mRES(0) - mRES(1)
                        mRES(3) = mEXE
                    Else
                        mRES(3) = AcumEx + mRES(3)
                    End If

                End If
            End With

            ' When Dias is zero or negative, every slot is still 0.
            Return mRES


        Catch ex As Exception
            ' After the message the function ends without a Return, so the caller receives
            ' Nothing.
            MessageBox.Show("SUB_FESTIVO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' No value is returned; all results are written into the items of mCONCEPTOS.
    ''' </summary>
    Public Function p_10A_HorasDobles(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                         ByVal mPERIODO As CLS_PERIODO, _
                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                         ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                         ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try

            With mCONCEPTOS
                ' Positions in this list skip all processing, so 10A is left unchanged and nothing
                ' is added to PGR1.
                Select Case Trim(mTRABAJADOR.ClavePuesto)
                    Case "003004", "091198", "123131", "031194", "003164", "003206", "123178", "123137", "123197", "003016", "003201", "187001", "179186", _
                         "164094", "191002", "191001", "164096", "123177", _
                         "159130", "031108", "003114", "003202", "130003", "130203", "043003", "180003", _
                         "179178", "179159", "179188", "041007", "003018", "003019", "003200", "031195", _
                         "179160", "123111", "091136", "003012", "117001", "003198", "164095", "043205", "003085", _
                         "209006", "010207", "014190", "031107", "003209", "204003", "010208", "043023", _
                         "043200", "071023", "010206", "010172", "003130", "003208", "209007", "031192", _
                         "123176", "006034", "188008", "207008", "188007", "095031", "123174", "123175", _
                         "117002", "123003", "123040", "160007", "160200", "003135", "045151", "045200", _
                         "130146", "130200", "043173", "207007", "092139", "041010", "003113", "90003", _
                         "003106", "187216", "202002", "094002", "122023", "190004", "003005", "091199", _
                         "034153", "043208", "149175", "187010", "187210", "034160", "041006", _
                         "117003", "072008", "164093", "014191", "179187", "179200"

                    Case Else
                        ' A captured Cap1 is used directly as the amount and also copied into
                        ' HRSDOB.
                        If .Item("10A").Capturado = True Then
                            .Item("10A").Total = .Item("10A").Cap1
                            .Item("HRSDOB").Total = .Item("10A").Cap1
                        End If

                        ' This runs even when nothing was captured, so a Total already set on 10A
                        ' is still counted.
                        .Item("PGR1").Total += .Item("10A").Total

                        ' This concept is treated as fully taxable.
                        .Item("10A").Exento = 0
                        .Item("10A").Gravado = .Item("10A").Total - .Item("10A").Exento

                End Select
            End With

        Catch ex As Exception
            MessageBox.Show("p_10A_HorasDobles : " & ex.Message)
        End Try

    End Function


    Public Function p_10B_HorasDobles_SemanaAnterior(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                        ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                ' A positive Cap2 is taken as a direct amount. Otherwise Cap1 is treated as hours
                ' at double the hourly rate: salary 400 and 3 hours give 400 / 8 * 2 * 3 = 300.
                If .Item("10B").Capturado = True Then
                    If .Item("10B").Cap2 > 0 Then
                        .Item("10B").Total = .Item("10B").Cap2
                    ElseIf .Item("10B").Cap1 > 0 Then
                        .Item("10B").Total = mTRABAJADOR.SueldoDiario / 8 * 2 * .Item("10B").Cap1
                        .Item("HRSEXA").Total = .Item("10B").Cap1
                    End If
                End If
                ' A negative total is clamped to zero, and the hour count is reset with it.
                If .Item("10B").Total < 0 Then
                    .Item("10B").Total = 0
                    .Item("HRSEXA").Total = 0
                End If

                .Item("PGR1").Total += .Item("10B").Total

                ' This concept is also fully taxable.
                .Item("10B").Exento = 0
                .Item("10B").Gravado = .Item("10B").Total - .Item("10B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_10B_HorasDobles_SemanaAnterior : " & ex.Message)
        End Try
    End Function

End Class
