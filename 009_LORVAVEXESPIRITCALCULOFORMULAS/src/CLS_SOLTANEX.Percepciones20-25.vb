' Computes one worker's vacation-related earnings for one pay period. Each method fills Total,
' Cap1–Cap3, Exento and Gravado of one concept in the shared CLS_COLLECTION_CONCEPTOS, and most
' also add their taxable amount into the PGR1 accumulator. The methods pass results through the
' collection itself. p_20_VACACIONES_ writes day counts into DVAC, and p_20A_VAC_NO_DISF_ reads
' them. p_20C_VACACIONSEPTIMODIA and the prima vacacional methods read concept 20 and 20A values,
' so those must be computed first. Because PGR1, DVAC, SEPD and EXEN are updated with +=, running
' a method twice in one calculation adds its amount twice; each method catches its own exceptions,
' shows them in a MessageBox and keeps any fields already written.
Imports System.Windows.Forms

Partial Public Class CLS_SOLTANEX
    Implements I_FORMULARIO

#Region "20 VACACIONES"
    ''' <summary>
    ''' Vacation pay for concept 20. A captured Cap1 is a number of days paid at SueldoDiario and is
    ''' mirrored into DVAC; a captured Cap2 is a ready amount. Without capture, the days come from
    ''' DVAC.Total. Example: Cap1 = 5 and SueldoDiario = 300 give Total 1500, DVAC.Cap1 = 5 and
    ''' DVAC.Total = 5. The function declares no return type and no Return, so callers get Nothing.
    ''' </summary>
    Public Function p_20_VACACIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miTRABAJADOR = mTRABAJADOR
            Dim miCONCEPTOS = mCONCEPTOS
            Dim miPERIODO = mPERIODO
            Dim cap1, aplico As Double

            aplico = 0

            If miCONCEPTOS.Item("20").Capturado = True Then
                ' Capturing zero in both fields also clears the vacation days in DVAC, so
                ' p_20A_VAC_NO_DISF_ and later readers of DVAC see no days.
                If miCONCEPTOS.Item("20").Cap1 = 0 And miCONCEPTOS.Item("20").Cap2 = 0 Then
                    miCONCEPTOS.Item("20").Total = 0

                    miCONCEPTOS.Item("DVAC").Cap1 = 0
                    miCONCEPTOS.Item("DVAC").Total = 0

                ElseIf miCONCEPTOS.Item("20").Cap1 <> 0 Then
                    ' Cap1 is checked before Cap2, so when both are non-zero the day count wins.
                    miCONCEPTOS.Item("20").Total = miCONCEPTOS.Item("20").Cap1 * miTRABAJADOR.SueldoDiario

                    ' DVAC holds a day count, not money, in both Cap1 and Total;
                    ' p_20A_VAC_NO_DISF_ may later add its own days to DVAC.Total.
                    miCONCEPTOS.Item("DVAC").Cap1 = miCONCEPTOS.Item("20").Cap1
                    miCONCEPTOS.Item("DVAC").Total = miCONCEPTOS.Item("20").Cap1

                ElseIf miCONCEPTOS.Item("20").Cap2 <> 0 Then
                    ' Cap2 is used as an amount as it stands, and DVAC keeps whatever it held
                    ' before this call.
                    miCONCEPTOS.Item("20").Total = miCONCEPTOS.Item("20").Cap2
                End If

            ElseIf miCONCEPTOS.Item("DVAC").Total > 0 Then
                ' Not captured: days already present in DVAC.Total are paid. Writing them back
                ' into Cap1 lets p_20C_VACACIONSEPTIMODIA and the proportional prima read the day
                ' count.
                cap1 = miCONCEPTOS.Item("DVAC").Total

                ' Both branches produce identical values, with Cap2 set to 0, whether or not the
                ' period category starts with S.
                If Mid(miPERIODO.Categoria, 1, 1) = "S" Then
                    miCONCEPTOS.Item("20").Total = miTRABAJADOR.SueldoDiario * cap1
                    miCONCEPTOS.Item("20").Cap1 = cap1
                    miCONCEPTOS.Item("20").Cap2 = aplico
                Else
                    aplico = 0

                    miCONCEPTOS.Item("20").Total = miTRABAJADOR.SueldoDiario * cap1
                    miCONCEPTOS.Item("20").Cap1 = cap1
                    miCONCEPTOS.Item("20").Cap2 = aplico

                End If

            Else
                ' With no capture and no days in DVAC, all three fields are zeroed, so this
                ' concept adds 0 to PGR1.
                miCONCEPTOS.Item("20").Total = 0
                miCONCEPTOS.Item("20").Cap1 = 0
                miCONCEPTOS.Item("20").Cap2 = 0
            End If

            ' Runs on every path, including a zero total. Exento is fixed at 0 just below, so
            ' Gravado always equals Total and all of the vacation pay is taxable.
            miCONCEPTOS.Item("PGR1").Total += miCONCEPTOS.Item("20").Total

            miCONCEPTOS.Item("20").Exento = 0
            miCONCEPTOS.Item("20").Gravado = miCONCEPTOS.Item("20").Total - miCONCEPTOS.Item("20").Exento

        Catch Ex As Exception
            MessageBox.Show("p_20_VACACIONES_: " & Ex.Message)
        End Try
    End Function
#End Region


#Region "20A VACACIONES NO DISFRUTADAS"
    ''' <summary>
    ''' Unused-vacation pay for concept 20A. A captured Cap1 is days at SueldoDiario, and those days
    ''' are added to DVAC.Total; a captured zero clears DVAC. When not captured, the days are
    ''' whatever DVAC.Total holds at this point, which may include days left there by
    ''' p_20_VACACIONES_.
    ''' </summary>
    Public Function p_20A_VAC_NO_DISF_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS

            If miCONCEPTOS.Item("20A").Capturado Then
                If miCONCEPTOS.Item("20A").Cap1 = 0 Then
                    miCONCEPTOS.Item("20A").Total = 0

                    ' Clearing DVAC here also discards days that p_20_VACACIONES_ may have stored.
                    miCONCEPTOS.Item("DVAC").Cap1 = 0
                    miCONCEPTOS.Item("DVAC").Total = 0
                ElseIf miCONCEPTOS.Item("20A").Cap1 <> 0 Then
                    miCONCEPTOS.Item("20A").Total = miCONCEPTOS.Item("20A").Cap1 * mTRABAJADOR.SueldoDiario

                    ' Because this is +=, DVAC.Total ends up holding the days of both 20 and 20A;
                    ' for example, 5 + 3 = 8.
                    miCONCEPTOS.Item("DVAC").Total += miCONCEPTOS.Item("20A").Cap1

                Else
                    miCONCEPTOS.Item("20A").Total = 0

                    miCONCEPTOS.Item("DVAC").Total += miCONCEPTOS.Item("20A").Cap1
                End If
            Else
                ' Example: DVAC.Total = 4 and SueldoDiario = 250 give Total 1000 and Cap1 4. An
                ' empty DVAC yields 0.
                miCONCEPTOS.Item("20A").Total = mTRABAJADOR.SueldoDiario * miCONCEPTOS.Item("DVAC").Total

                miCONCEPTOS.Item("20A").Cap1 = miCONCEPTOS.Item("DVAC").Total
            End If

            miCONCEPTOS.Item("PGR1").Total += miCONCEPTOS.Item("20A").Total

            ' As with concept 20, the whole amount is taxable.
            miCONCEPTOS.Item("20A").Exento = 0
            miCONCEPTOS.Item("20A").Gravado = miCONCEPTOS.Item("20A").Total - miCONCEPTOS.Item("20A").Exento

        Catch Ex As Exception
            MessageBox.Show("p_20A_VAC_NO_DISF_: " & Ex.Message)
        End Try
    End Function
#End Region

#Region "20B GRATIFICACION X VACACIONES"
    ''' <summary>
    ''' Vacation gratification 20B. The amount is the captured Cap1, or 0 when not captured. It is
    ''' then added to PGR1 and taxed in full. The extra collections passed in are not read.
    ''' </summary>
    Public Function p_20B_GRATIF_X_VACACIONES(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim miCONCEPTOS = mCONCEPTOS

            ' Resetting first means an uncaptured 20B adds 0 to PGR1 instead of a value left from
            ' earlier.
            miCONCEPTOS.Item("20B").Total = 0
            If miCONCEPTOS.Item("20B").Capturado Then
                miCONCEPTOS.Item("20B").Total = miCONCEPTOS.Item("20B").Cap1
            End If


            miCONCEPTOS.Item("PGR1").Total += miCONCEPTOS.Item("20B").Total

            miCONCEPTOS.Item("20B").Exento = 0
            miCONCEPTOS.Item("20B").Gravado = miCONCEPTOS.Item("20B").Total - miCONCEPTOS.Item("20B").Exento

        Catch Ex As Exception
            MessageBox.Show("p_20B_GRATIF_X_VACACIONES : " & Ex.Message)
        End Try
    End Function
#End Region

#Region "20C VACACIONES SEPTIMO DIA"
    ''' <summary>
    ''' Seventh-day pay tied to vacations, computed only when the period category starts with S. For
    ''' other categories no field is touched and nothing is added to PGR1. The uncaptured path reads
    ''' concept 20's Cap1 as its day count, so p_20_VACACIONES_ must run first.
    ''' </summary>
    Public Function p_20C_VACACIONSEPTIMODIA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miCONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR = mTRABAJADOR

            If Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                Dim cap20 As Double

                If miCONCEPTOS.Item("20C").Capturado Then
                    ' A captured Cap1 is a ready amount, not days, and SEPD is not updated in this
                    ' case.
                    miCONCEPTOS.Item("20C").Total = miCONCEPTOS.Item("20C").Cap1

                Else
                    ' Example: concept 20 Cap1 = 6 with SueldoDiario = 300 gives 20C Cap1 6, Total
                    ' 1800, and SEPD.Total grows by 6.
                    cap20 = miCONCEPTOS.Item("20").Cap1
                    miCONCEPTOS.Item("20C").Cap1 = cap20
                    miCONCEPTOS.Item("20C").Total = cap20 * miTRABAJADOR.SueldoDiario

                    ' SEPD accumulates days, not money.
                    miCONCEPTOS.Item("SEPD").Total += cap20

                End If

                miCONCEPTOS.Item("PGR1").Total += miCONCEPTOS.Item("20C").Total

                miCONCEPTOS.Item("20C").Exento = 0
                miCONCEPTOS.Item("20C").Gravado = miCONCEPTOS.Item("20C").Total - miCONCEPTOS.Item("20C").Exento
            End If

        Catch Ex As Exception
            MessageBox.Show("p_20C_VACACIONSEPTIMODIA : " & Ex.Message)
        End Try
    End Function
#End Region


#Region "21 PRIMA VACACIONAL"
    ''' <summary>
    ''' Vacation premium for concept 21. When captured, the amount is Cap1 days × SueldoDiario ×
    ''' f_pvaca percent, else Cap2 percent of the 20 and 20A totals, else the fixed Cap3; the exempt
    ''' part is then worked out here. When not captured, gPARAMS02.TipoPrimaVacacional selects the
    ''' proportional (P), anniversary (A) or captured (C) variant; any other value leaves 21
    ''' untouched. Example: Cap1 = 6, SueldoDiario = 300, f_pvaca = 25 give 450.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR = mTRABAJADOR
            Dim miPERIODO = mPERIODO
            Dim miCONCEPTOSANUALES = mCONCEPTOSANUALES

            If miCONCEPTOS.Item("21").Capturado = True Then
                ' The checks run in order, so Cap1 takes precedence over Cap2, and Cap2 over Cap3.
                If miCONCEPTOS.Item("21").Cap1 = 0 And miCONCEPTOS.Item("21").Cap2 = 0 And miCONCEPTOS.Item("21").Cap3 = 0 Then
                    miCONCEPTOS.Item("21").Total = 0
                ElseIf miCONCEPTOS.Item("21").Cap1 <> 0 Then
                    miCONCEPTOS.Item("21").Total = (miCONCEPTOS.Item("21").Cap1 * miTRABAJADOR.SueldoDiario) * (miTRABAJADOR.f_pvaca / 100)

                ElseIf miCONCEPTOS.Item("21").Cap2 <> 0 Then
                    ' Cap2 is a percent of money already computed for 20 and 20A; for example,
                    ' 1500 + 1000 at Cap2 = 25 gives 625.
                    miCONCEPTOS.Item("21").Total = (miCONCEPTOS.Item("20").Total + miCONCEPTOS.Item("20A").Total) * (miCONCEPTOS.Item("21").Cap2 / 100)

                Else
                    miCONCEPTOS.Item("21").Total = miCONCEPTOS.Item("21").Cap3

                End If
                Dim UMA As Double

                ' The exemption cap is fifteen daily values: UMA when Exento_UMA is set, otherwise
                ' minimum wage. IIf evaluates both arguments before choosing. Example: a daily
                ' value of 100 gives a cap of 1500.
                UMA = CDbl(IIf(miCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                ' Reset first, so a zero or negative prima leaves EX21 at 0.
                miCONCEPTOS.Item("EX21").Total = 0

                If miCONCEPTOS.Item("21").Total > 0 Then
                    ' With annual data the cap applies per year. ExentoAnual is the part of the
                    ' cap still unused after the exemption accumulated in EX21 this year, and the
                    ' first period of the year gets the full cap.
                    If miCONCEPTOSANUALES IsNot Nothing Then
                        Dim miCONCEPTOSEX21 = miCONCEPTOSANUALES.Item("EX21")
                        Dim ExentoAnual As Double

                        If miPERIODO.IsAnioInicio Then
                            ExentoAnual = UMA
                        Else
                            ' The cap and the accumulated amount are compared as text; when both
                            ' print the same, no exemption remains.
                            If UMA.ToString = miCONCEPTOSEX21.AcumuladoAnual.ToString Then
                                ExentoAnual = 0
                            Else
                                ExentoAnual = UMA - miCONCEPTOSEX21.AcumuladoAnual
                            End If

                        End If

                        ' An accumulated exemption above the cap would make the remainder
                        ' negative, so it is clamped to 0.
                        If ExentoAnual < 0 Then ExentoAnual = 0

                        ' There are three cases: the remainder covers the whole prima (fully
                        ' exempt), covers part of it (Exento equals the remainder), or nothing is
                        ' left (fully taxable). Example: cap 1500, accumulated 1200, prima 450
                        ' give a remainder of 300, Exento 300 and Gravado 150, and PGR1 grows by
                        ' 150.
                        If ExentoAnual > miCONCEPTOS.Item("21").Total Then
                            miCONCEPTOS.Item("EX21").Total = miCONCEPTOS.Item("21").Total
                            miCONCEPTOS.Item("21").Exento = miCONCEPTOS.Item("21").Total
                            miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                        ElseIf ExentoAnual > 0 Then
                            miCONCEPTOS.Item("EX21").Total = ExentoAnual
                            miCONCEPTOS.Item("PGR1").Total += (miCONCEPTOS.Item("21").Total - ExentoAnual)
                            miCONCEPTOS.Item("21").Exento = ExentoAnual
                            miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                        Else
                            miCONCEPTOS.Item("EX21").Total = 0
                            miCONCEPTOS.Item("21").Exento = 0
                            miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                        End If
                    Else
                        ' Without annual data the cap applies to this period alone. The part above
                        ' it is taxable and added to PGR1. Example: cap 1500 and prima 2000 give
                        ' Exento 1500 and Gravado 500.
                        If miCONCEPTOS.Item("21").Total > UMA And miCONCEPTOS.Item("21").Total > 0 Then
                            miCONCEPTOS.Item("EX21").Total = UMA
                            miCONCEPTOS.Item("PGR1").Total += (miCONCEPTOS.Item("21").Total - UMA)
                            miCONCEPTOS.Item("21").Total = miCONCEPTOS.Item("21").Total
                            miCONCEPTOS.Item("21").Exento = UMA
                            miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                        Else
                            miCONCEPTOS.Item("EX21").Total = miCONCEPTOS.Item("21").Total
                            miCONCEPTOS.Item("21").Exento = miCONCEPTOS.Item("21").Total
                            miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                        End If
                    End If
                End If

            ElseIf gPARAMS02.TipoPrimaVacacional = "P" Then

                p_21_PRIMA_VACACIONAL_PROPORCIONAL_(miTRABAJADOR, miPERIODO, miCONCEPTOS, miCONCEPTOSANUALES)

            ElseIf gPARAMS02.TipoPrimaVacacional = "A" Then


                p_21_PRIMA_VACACIONAL_ANIVERSARIO_(miTRABAJADOR, miPERIODO, miCONCEPTOS, miCONCEPTOSANUALES)

            ElseIf gPARAMS02.TipoPrimaVacacional = "C" Then

                p_21_PRIMA_VACACIONAL_CAPTURADA_(miTRABAJADOR, miPERIODO, miCONCEPTOS, miCONCEPTOSANUALES)

            End If

            ' When the prima is non-zero, DPVA receives Cap1, the day count. After a Cap2 or Cap3
            ' capture, Cap1 is 0.
            If miCONCEPTOS.Item("21").Total <> 0 Then
                miCONCEPTOS.Item("DPVA").Total = miCONCEPTOS.Item("21").Cap1
            End If

        Catch Ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Proportional prima. The days are 20.Cap1 + 20A.Cap1, paid at SueldoDiario × f_pvaca percent.
    ''' With no days, it falls back to f_pvaca percent of the 20 and 20A totals, which covers
    ''' amounts captured as money. Cap1 stores the days, Cap2 the percent and Cap3 the money base.
    ''' Example: 5 + 3 days, wage 300, f_pvaca 25 give 600.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_PROPORCIONAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR = mTRABAJADOR
            Dim miPERIODO = mPERIODO
            Dim miCONCEPTOSANUALES = mCONCEPTOSANUALES

            Dim UMA As Double
            Dim SDI_20 As Double

            UMA = CDbl(IIf(miCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            SDI_20 = miCONCEPTOS.Item("20").Cap1 + miCONCEPTOS.Item("20A").Cap1

            If SDI_20 <> 0 Then

                miCONCEPTOS.Item("21").Total = (SDI_20 * miTRABAJADOR.SueldoDiario) * (miTRABAJADOR.f_pvaca / 100)
                miCONCEPTOS.Item("21").Cap1 = SDI_20
                miCONCEPTOS.Item("21").Cap2 = miTRABAJADOR.f_pvaca
                miCONCEPTOS.Item("21").Cap3 = 0
            Else
                miCONCEPTOS.Item("21").Total = (miCONCEPTOS.Item("20").Total + miCONCEPTOS.Item("20A").Total) * (miTRABAJADOR.f_pvaca / 100)
                miCONCEPTOS.Item("21").Cap1 = 0
                miCONCEPTOS.Item("21").Cap2 = miTRABAJADOR.f_pvaca
                miCONCEPTOS.Item("21").Cap3 = miCONCEPTOS.Item("20").Total + miCONCEPTOS.Item("20A").Total
            End If

            ' Same yearly-cap split as the captured prima, but the remainder is always computed by
            ' subtraction, with no text comparison.
            If miCONCEPTOSANUALES IsNot Nothing Then
                Dim miCONCEPTOSEX21 = miCONCEPTOSANUALES.Item("EX21")
                Dim ExentoAnual As Double

                If miPERIODO.IsAnioInicio Then
                    ExentoAnual = UMA
                Else
                    ExentoAnual = UMA - miCONCEPTOSEX21.AcumuladoAnual
                End If

                If ExentoAnual < 0 Then ExentoAnual = 0

                If ExentoAnual > miCONCEPTOS.Item("21").Total Then
                    miCONCEPTOS.Item("EX21").Total = miCONCEPTOS.Item("21").Total
                    miCONCEPTOS.Item("21").Exento = miCONCEPTOS.Item("21").Total
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                ElseIf ExentoAnual > 0 Then
                    miCONCEPTOS.Item("EX21").Total = ExentoAnual
                    miCONCEPTOS.Item("21").Exento = ExentoAnual
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                Else
                    miCONCEPTOS.Item("EX21").Total = 0
                    miCONCEPTOS.Item("21").Exento = 0
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                End If

            Else
                ' Per-period cap when no annual data is supplied; the part above UMA is Gravado.
                If miCONCEPTOS.Item("21").Total > UMA And miCONCEPTOS.Item("21").Total > 0 Then
                    miCONCEPTOS.Item("EX21").Total = UMA
                    miCONCEPTOS.Item("21").Exento = UMA
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                Else
                    miCONCEPTOS.Item("EX21").Total = miCONCEPTOS.Item("21").Total
                    miCONCEPTOS.Item("21").Exento = miCONCEPTOS.Item("21").Total
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                End If
            End If

        Catch Ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_PROPORCIONAL_: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Anniversary prima. It is paid only when the worker's hire anniversary falls inside a window
    ''' set by gPARAMS02.Frecuencia_PrimaVac. Days and percent come from the dbTIPOSINTEGRACION row
    ''' for the worker type and years of service. The result is split against the exemption cap, and
    ''' EX21 is finally added to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_ANIVERSARIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR = mTRABAJADOR
            Dim miPERIODO = mPERIODO
            Dim miCONCEPTOSANUALES = mCONCEPTOSANUALES
            Dim rowTabla() As DataRow
            Dim fechaIngreso_ As DateTime
            Dim antiguedad As Double

            Dim diasVacaciones As Integer = 0
            Dim porcentajePrima As Integer = 0
            Dim UMA As Double
            Dim descripcion As String
            Dim inicioPer As DateTime
            Dim finPer As DateTime
            Dim aplicaPrimaVacacional As Boolean = False

            UMA = CDbl(IIf(miCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            ' An unset FechaIngreso (the default date) falls back to FechaAlta.
            fechaIngreso_ = CDate(IIf(miTRABAJADOR.FechaIngreso = Nothing, miTRABAJADOR.FechaAlta, miTRABAJADOR.FechaIngreso))
            ' A 29 February hire date has no anniversary in a non-leap year, so it moves to 28
            ' February and the date text built below can be parsed.
            If miPERIODO.IsBisiesto = False And fechaIngreso_.Day.ToString = "29" And fechaIngreso_.Month.ToString = "2" Then
                fechaIngreso_ = fechaIngreso_.AddDays(-1)
            End If

            ' Holds the anniversary within the period's year as day/month/year text, which CDate
            ' parses in the window test.
            descripcion = fechaIngreso_.Day.ToString & "/" & fechaIngreso_.Month.ToString & "/" & miPERIODO.Ejercicio.ToString.Trim

            ' PA: the window is the pay period itself, and the prima is always applied.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "PA" Then
                inicioPer = miPERIODO.FechaInicial
                finPer = miPERIODO.FechaFinal
                aplicaPrimaVacacional = True
            End If

            ' IM and FM use the accumulation month as the window, built from Dias_Mes, MesAcumula
            ' and Ejercicio. The prima applies only in the month's first (IM) or last (FM) period.
            ' Any other frequency leaves aplicaPrimaVacacional False, so no prima is computed.
            If gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Or gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                inicioPer = "1/" & miPERIODO.MesAcumula & "/" & miPERIODO.Ejercicio
                finPer = (miPERIODO.Dias_Mes & "/" & miPERIODO.MesAcumula & "/" & miPERIODO.Ejercicio)
                If miPERIODO.IsMesInicio And gPARAMS02.Frecuencia_PrimaVac.Trim = "IM" Then
                    aplicaPrimaVacacional = True
                End If

                If miPERIODO.IsMesFin And gPARAMS02.Frecuencia_PrimaVac.Trim = "FM" Then
                    aplicaPrimaVacacional = True
                End If

            End If

            ' The worker must have been hired before the window starts, and the anniversary must
            ' lie between the window's start and end inclusive.
            If aplicaPrimaVacacional = True And fechaIngreso_ < inicioPer And inicioPer <= CDate(descripcion) And finPer >= CDate(descripcion) Then

                ' Years of service are counted up to two months before the period start, as days /
                ' 365, truncated, plus one. Example: 800 days give 2.19, truncated to 2, plus one
                ' is 3.
                antiguedad = DateDiff(DateInterval.Day, fechaIngreso_, miPERIODO.FechaInicial.AddMonths(-2), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 365
                antiguedad = CDbl(Decimal.Truncate(CDec(antiguedad)))
                antiguedad += 1

                ' Single quotes in the worker type are doubled for the Select filter. With no
                ' matching row, days and percent stay 0, so the prima is 0.
                rowTabla = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                If rowTabla.Length > 0 Then
                    diasVacaciones = rowTabla(0)("dias_vacaciones")
                    porcentajePrima = rowTabla(0)("porcentaje_prima")
                End If


                ' Example: 12 days, wage 300, 25 percent give 900.
                miCONCEPTOS.Item("21").Total = (diasVacaciones * miTRABAJADOR.SueldoDiario) * (porcentajePrima / 100)
                miCONCEPTOS.Item("21").Cap1 = diasVacaciones

                If miCONCEPTOSANUALES IsNot Nothing Then
                    Dim miCONCEPTOSEX21 = miCONCEPTOSANUALES.Item("EX21")
                    Dim ExentoAnual As Double

                    If miPERIODO.IsAnioInicio Then
                        ExentoAnual = UMA
                    Else
                        If UMA.ToString.Trim = miCONCEPTOSEX21.AcumuladoAnual.ToString.Trim Then
                            ExentoAnual = 0
                        Else
                            ExentoAnual = UMA - miCONCEPTOSEX21.AcumuladoAnual
                        End If

                    End If

                    If ExentoAnual < 0 Then ExentoAnual = 0

                    If ExentoAnual > miCONCEPTOS.Item("21").Total Then
                        miCONCEPTOS.Item("EX21").Total = miCONCEPTOS.Item("21").Total
                        miCONCEPTOS.Item("21").Exento = miCONCEPTOS.Item("21").Total
                        miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                    ElseIf ExentoAnual > 0 Then
                        miCONCEPTOS.Item("EX21").Total = ExentoAnual
                        miCONCEPTOS.Item("21").Exento = ExentoAnual
                        miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                    ElseIf ExentoAnual = 0 Then
                        miCONCEPTOS.Item("EX21").Total = 0
                        miCONCEPTOS.Item("21").Exento = 0
                        miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                    End If
                Else
                    If miCONCEPTOS.Item("21").Total > UMA And miCONCEPTOS.Item("21").Total > 0 Then
                        miCONCEPTOS.Item("EX21").Total = UMA
                        miCONCEPTOS.Item("PGR1").Total += (miCONCEPTOS.Item("21").Total - UMA)
                        miCONCEPTOS.Item("21").Exento = UMA
                        miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                    Else
                        miCONCEPTOS.Item("EX21").Total = miCONCEPTOS.Item("21").Total
                        miCONCEPTOS.Item("21").Exento = miCONCEPTOS.Item("21").Total
                        miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                    End If
                End If
            End If

            ' Runs whether or not the window test passed, adding whatever EX21 holds at this point
            ' into EXEN.
            miCONCEPTOS.Item("EXEN").Total += miCONCEPTOS.Item("EX21").Total

        Catch Ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_ANIVERSARIO_: " & Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Captured variant. 21.Total must already hold the amount; this method only splits it into
    ''' exempt and taxable parts against the same fifteen-day cap, then adds EX21 to EXEN.
    ''' </summary>
    Public Function p_21_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mCONCEPTOSANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS
            Dim miPERIODO = mPERIODO
            Dim miCONCEPTOSANUALES = mCONCEPTOSANUALES
            Dim UMA As Double

            UMA = CDbl(IIf(miCONCEPTOS.Item("21").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))

            If miCONCEPTOSANUALES IsNot Nothing Then
                Dim miCONCEPTOSEX21 = miCONCEPTOSANUALES.Item("EX21")
                Dim ExentoAnual As Double

                If miPERIODO.IsAnioInicio Then
                    ExentoAnual = UMA
                Else
                    ExentoAnual = UMA - miCONCEPTOSEX21.AcumuladoAnual
                End If

                If ExentoAnual < 0 Then ExentoAnual = 0

                ' The Else covers both a partial remainder and a zero remainder, since Exento
                ' simply takes the remainder.
                If ExentoAnual > miCONCEPTOS.Item("21").Total Then
                    miCONCEPTOS.Item("EX21").Total = miCONCEPTOS.Item("21").Total
                    miCONCEPTOS.Item("21").Exento = miCONCEPTOS.Item("21").Total
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                Else
                    miCONCEPTOS.Item("EX21").Total = ExentoAnual
                    miCONCEPTOS.Item("21").Exento = ExentoAnual
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                End If
            Else
                ' Without annual data the cap applies to this period alone.
                If miCONCEPTOS.Item("21").Total > UMA And miCONCEPTOS.Item("21").Total > 0 Then
                    miCONCEPTOS.Item("EX21").Total = UMA
                    miCONCEPTOS.Item("21").Exento = UMA
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                Else
                    miCONCEPTOS.Item("EX21").Total = miCONCEPTOS.Item("21").Total
                    miCONCEPTOS.Item("21").Exento = miCONCEPTOS.Item("21").Total
                    miCONCEPTOS.Item("21").Gravado = miCONCEPTOS.Item("21").Total - miCONCEPTOS.Item("21").Exento
                End If
            End If

            miCONCEPTOS.Item("EXEN").Total += miCONCEPTOS.Item("EX21").Total

        Catch Ex As Exception
            MessageBox.Show("p_21_PRIMA_VACACIONAL_CAPTURADA_: " & Ex.Message)
        End Try
    End Function

#End Region


#Region "22 Premio Por Productividad"
    ''' <summary>
    ''' Productivity premium. The first non-zero of Cap1, Cap2 and Cap3 becomes Total; Capturado is
    ''' not checked. If all three are zero, Total keeps the value it held before the call, and that
    ''' value is still added to PGR1. The premium is fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS

            If miCONCEPTOS.Item("22").Cap1 <> 0 Then
                miCONCEPTOS.Item("22").Total = miCONCEPTOS.Item("22").Cap1

            ElseIf miCONCEPTOS.Item("22").Cap2 <> 0 Then
                miCONCEPTOS.Item("22").Total = miCONCEPTOS.Item("22").Cap2

            ElseIf miCONCEPTOS.Item("22").Cap3 <> 0 Then
                miCONCEPTOS.Item("22").Total = miCONCEPTOS.Item("22").Cap3
            End If

            miCONCEPTOS.Item("PGR1").Total += miCONCEPTOS.Item("22").Total

            miCONCEPTOS.Item("22").Exento = 0
            miCONCEPTOS.Item("22").Gravado = miCONCEPTOS.Item("22").Total - miCONCEPTOS.Item("22").Exento

        Catch Ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & Ex.Message)
        End Try
    End Function
#End Region


#Region "23 COMPENSACION F"
    ''' <summary>
    ''' Compensation. Cap1 is a fixed amount; otherwise Cap2 is divided by 30 and multiplied by
    ''' DNOM.Total, so DNOM must be filled first. Example: 3000 / 30 × 15 = 1500. If both are zero,
    ''' Total keeps its earlier value.
    ''' </summary>
    Public Function p_23_COMPENSACION_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS

            If miCONCEPTOS.Item("23").Cap1 <> 0 Then
                miCONCEPTOS.Item("23").Total = miCONCEPTOS.Item("23").Cap1

            ElseIf miCONCEPTOS.Item("23").Cap2 <> 0 Then
                miCONCEPTOS.Item("23").Total = (miCONCEPTOS.Item("23").Cap2 / 30) * miCONCEPTOS.Item("DNOM").Total

            End If

            miCONCEPTOS.Item("PGR1").Total += miCONCEPTOS.Item("23").Total

            miCONCEPTOS.Item("23").Exento = 0
            miCONCEPTOS.Item("23").Gravado = miCONCEPTOS.Item("23").Total - miCONCEPTOS.Item("23").Exento

        Catch Ex As Exception
            MessageBox.Show("p_23_COMPENSACION_F_() : " & Ex.Message)
        End Try
    End Function
#End Region


#Region "23A Seguro de Vida"
    ''' <summary>
    ''' Life insurance 23A. A captured Cap1 becomes Total; an uncaptured concept keeps its existing
    ''' Total. In both cases the amount is added to PGR1 and taxed in full.
    ''' </summary>
    Public Function p_23A_SEGURO_DE_VIDA(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim miCONCEPTOS = mCONCEPTOS

            If miCONCEPTOS.Item("23A").Capturado Then
                miCONCEPTOS.Item("23A").Total = miCONCEPTOS.Item("23A").Cap1
            End If

            miCONCEPTOS.Item("PGR1").Total += miCONCEPTOS.Item("23A").Total

            miCONCEPTOS.Item("23A").Exento = 0
            miCONCEPTOS.Item("23A").Gravado = miCONCEPTOS.Item("23A").Total - miCONCEPTOS.Item("23A").Exento

        Catch Ex As Exception
            MessageBox.Show("p_23A_SEGURO_DE_VIDA : " & Ex.Message)
        End Try
    End Function
#End Region


#Region "24 FONDO FIJO"
    ''' <summary>
    ''' Fixed fund. The first non-zero of Cap1, Cap2 and Cap3 becomes Total, but it is not added to
    ''' PGR1, and Exento and Gravado are both left at 0.
    ''' </summary>
    Public Function p_24_FONDO_FIJO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS

            If miCONCEPTOS.Item("24").Cap1 <> 0 Then
                miCONCEPTOS.Item("24").Total = miCONCEPTOS.Item("24").Cap1

            ElseIf miCONCEPTOS.Item("24").Cap2 <> 0 Then
                miCONCEPTOS.Item("24").Total = miCONCEPTOS.Item("24").Cap2

            ElseIf miCONCEPTOS.Item("24").Cap3 <> 0 Then
                miCONCEPTOS.Item("24").Total = miCONCEPTOS.Item("24").Cap3
            End If

            miCONCEPTOS.Item("24").Exento = 0
            miCONCEPTOS.Item("24").Gravado = 0

        Catch Ex As Exception
            MessageBox.Show("p_24_FONDO_FIJO_() : " & Ex.Message)
        End Try
    End Function
#End Region


#Region "25 VACACIONES NO DISPONIBLES"
    ''' <summary>
    ''' Unavailable vacations. Computed only when captured: Cap1 is days at SueldoDiario, otherwise
    ''' Cap2 is an amount. An uncaptured concept is left untouched and adds nothing to PGR1.
    ''' </summary>
    Public Function p_25_VACACIONES_NO_DISPONIBLES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim miCONCEPTOS = mCONCEPTOS
            Dim miTRABAJADOR = mTRABAJADOR
            If miCONCEPTOS.Item("25").Capturado = True Then
                If miCONCEPTOS.Item("25").Cap1 <> 0 Then
                    miCONCEPTOS.Item("25").Total = miCONCEPTOS.Item("25").Cap1 * miTRABAJADOR.SueldoDiario

                ElseIf miCONCEPTOS.Item("25").Cap2 <> 0 Then
                    miCONCEPTOS.Item("25").Total = miCONCEPTOS.Item("25").Cap2
                End If


                miCONCEPTOS.Item("PGR1").Total += miCONCEPTOS.Item("25").Total

                miCONCEPTOS.Item("25").Exento = 0
                miCONCEPTOS.Item("25").Gravado = miCONCEPTOS.Item("25").Total - miCONCEPTOS.Item("25").Exento

            End If
        Catch Ex As Exception
            MessageBox.Show("p_25_VACACIONES_NO_DISPONIBLES_ : " & Ex.Message)
        End Try
    End Function
#End Region

End Class
