' These functions calculate payroll concepts 41A through 44Z for one worker and one period. Each
' one writes Total, Exento and Gravado on entries of the shared concept collection. A captured
' value (Capturado with Cap1, Cap2 or Cap3) generally replaces the computed amount. Several
' functions read totals that other concepts must already hold, such as day counters (DNOM, DVAC,
' DAUS, DIASO), 40B, 13, 54 and 71. Many add into accumulators such as PGR1 and EX44, and 44Z
' consumes and zeroes 44, 44A and 28, so the call order matters and a second call adds again. Each
' function catches its own exceptions and shows them in a message box, which leaves any updates
' made before the error in place.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_REPORTES
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_PROCESOS
Imports Espirit_INVERT.MOD_INFORMES
Imports LORVAVEX.ESPIRIT.MOD_GENERAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Windows.Forms

Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO

    ''' <summary>
    ''' A captured Cap2 takes priority over Cap1. When nothing is captured, the existing Total is
    ''' kept and the bonuses below are added to it.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If


                End If


                ' Bonuses apply only to company "012" at month end. They are chosen by characters
                ' 5 to 7 of the trimmed position key. For example, "ABCD610X" gives "610" and adds
                ' 150. If the key has fewer than 5 characters, Mid returns an empty string and no
                ' bonus matches. The three groups of codes do not overlap, so at most one bonus is
                ' added.
                If (mTRABAJADOR.ClaveCompania.Trim = "012") And ((mPERIODO.IsMesFin = True)) Then

                    If (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623") Then
                        .Item("41A").Total += 100
                    End If

                    If (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628") Then
                        .Item("41A").Total += 150
                    End If



                    If (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601") _
                    Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607") Or (Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608") Then
                        .Item("41A").Total += 80
                    End If
                End If


                ' 53E is overwritten with the final 41A amount, not accumulated.
                .Item("53E").Total = .Item("41A").Total

                ' PGR1 is accumulated, so calling this twice in one pass counts 41A twice. The
                ' whole amount is taxable.
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike most concepts here, 41B is not added to PGR1.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1


                ElseIf (mTRABAJADOR.ClaveCompania.Trim = "005") And (mTRABAJADOR.ClaveSucursal.Trim = "005") Then
                    ' The fallback copies 40B's captured Cap1, not its Total. For any other
                    ' company or branch, the previous Total is left as it is.
                    .Item("41B").Total = .Item("40B").Cap1

                End If

                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 is a number of days priced at the daily salary, for example 2 × 300 = 600.
    ''' Both branches mirror the result into 40B as fully taxable, so 40B is overwritten here.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                ElseIf (mTRABAJADOR.ClaveCompania.Trim = "002") And (mTRABAJADOR.CategoriaFactor = "S") And ((mTRABAJADOR.TipoTrabajador.Trim = "SNA") Or (mTRABAJADOR.TipoTrabajador.Trim = "SPA")) And ((mTRABAJADOR.ClaveDepartamento.Trim = "304") Or (mTRABAJADOR.ClaveDepartamento.Trim = "1022")) Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario

                    ' The one-day award is cancelled when DAUS minus DIASO is not zero or DIASR is
                    ' not zero. For example, DAUS 3 with DIASO 3 and DIASR 0 keeps the award,
                    ' while DAUS 2 with DIASO 0 removes it.
                    If (((.Item("DAUS").Total - .Item("DIASO").Total) <> 0) Or (.Item("DIASR").Total <> 0)) Then
                        .Item("41C").Total = 0
                    End If

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' PGR1 is increased even when neither branch ran, using whatever 41C Total was
                ' already there.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' 41D only takes its captured Cap1; otherwise the existing Total flows into PGR1 as fully
    ''' taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1

                End If
                .Item("PGR1").Total += .Item("41D").Total
                .Item("41D").Exento = 0
                .Item("41D").Gravado = .Item("41D").Total - .Item("41D").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' This follows the same pattern as 41D for concept 41E.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1

                End If
                .Item("PGR1").Total += .Item("41E").Total
                .Item("41E").Exento = 0
                .Item("41E").Gravado = .Item("41E").Total - .Item("41E").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim mPer As CLS_PERIODO
        Dim mTr As CLS_TRABAJADORc
        Dim mCo As CLS_COLLECTION_CONCEPTOS
        Dim mAn As CLS_COLLECTION_CONCEPTOS
        Dim FondoAhorro As Double
        Dim Exento_DOB As Double
        Dim Exento_MES As Double
        Dim mDiasn As Double
        Dim mDiasOdesarrollo As Double
        Dim mDiasVigentes As Double
        Dim mDiasPagoFa As Double

        Dim WK_BSFAESP As Double, WK_SUTOT As Double

        Dim xPorCien As Double

        Dim mDiasVacaCero As Double
        Dim mLimiteMensualPrima As Double
        Dim mLimiteMaximoGeneral As Double


        Try
            mPer = mPERIODO
            mTr = mTRABAJADOR
            mCo = mCONCEPTOS
            mAn = mANUALES


            ' Two bases are chosen independently: the daily UMA or the minimum wage. The first is
            ' chosen by AplicaUma = "SI" and limits the amount; the second is chosen by the
            ' Exento_UMA flag and limits the exemption.
            Exento_DOB = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Exento_MES = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mDiasOdesarrollo = mCo.Item("DNOM").Total

            mDiasVacaCero = mCo.Item("DVAC").Total

            ' In calculation mode "F", vacation days are left out of the proration.
            If MOD_CALCULO = "F" Then mDiasVacaCero = 0

            ' The general limit is 13% of ten times a 30-day base. For example, a base of 100
            ' gives 100 × 30 × 10 × 0.13 = 3900.
            mLimiteMaximoGeneral = Exento_DOB * 30 * 10 * 0.13
            ' The limit is prorated per day over the counted days. For example, 3900 / 30 = 130
            ' per day, times 15 days, gives 1950.
            mLimiteMensualPrima = (mLimiteMaximoGeneral / 30) * (mDiasOdesarrollo + mDiasVacaCero + mCo.Item("SEPD").Total + mCo.Item("DPEND").Total + mCo.Item("DIASO").Total)

            ' The monthly exemption base is reduced by the EX42 already accumulated this month and
            ' is floored at zero. This spreads the exemption across several payrolls in the month.
            WK_BSFAESP = Exento_MES * 30 * 10 * 0.13
            WK_BSFAESP = WK_BSFAESP - mAn.Item("EX42").AcumuladoMensual

            WK_BSFAESP = IIf(WK_BSFAESP <= 0, 0, WK_BSFAESP)

            xPorCien = mPer.Dias


            ' A captured amount becomes both Total and Exento. Neither limit is applied in this
            ' branch.
            If mCONCEPTOS.Item("42").Capturado = True Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    FondoAhorro = mCONCEPTOS.Item("42").Total
                Else
                    FondoAhorro = 0
                    mCONCEPTOS.Item("42").Total = FondoAhorro
                End If

                ' Outside finiquito concepts, mode "F" wipes the captures and clears Capturado on
                ' the concept itself, so the capture does not survive this call.
                If MOD_CALCULO = "F" And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                    FondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = FondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = FondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = FondoAhorro
                    mCONCEPTOS.Item("42").Total = FondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                mCo.Item("42").Exento = FondoAhorro
            Else
                '**************************************
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTr.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTr.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                mDiasVigentes = mCo.Item("DVIG").Total + mDiasVacaCero + mCo.Item("SEPD").Total + mCo.Item("DPEND").Total

                ''****************************************

                mDiasPagoFa = mDiasVacaCero + mCo.Item("DIASC").Total + mCo.Item("DPEND").Total + mCo.Item("SEPD").Total
                ' Absence days net of DIASO are subtracted from the payable days.
                mDiasn = mCo.Item("DAUS").Total - mCo.Item("DIASO").Total

                ' Days equal DVIG plus DVAC, DIASC, DPEND and SEPD, minus net absences, floored at
                ' zero. For example, DVIG 15 with DAUS 2, DIASO 0 and all other counts 0 gives 13
                ' days.
                mDiasVigentes = mCo.Item("DVIG").Total + mDiasPagoFa - mDiasn

                If mDiasVigentes <= 0 Then mDiasVigentes = 0

                ' A worker type starting with "S" selects the FondoAhorroSp rate; any other value
                ' selects FondoAhorroCp.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    WK_SUTOT = gPARAMS02.FondoAhorroSp
                Else
                    WK_SUTOT = gPARAMS02.FondoAhorroCp
                End If

                ' The amount is daily salary × days × rate. For example, 400 × 13 × 0.13 = 676.
                FondoAhorro = (mTr.SueldoDiario * mDiasVigentes) * WK_SUTOT

                ' Cap1 is reused to store the day count behind the amount.
                mCo.Item("42").Cap1 = mDiasVigentes
                mCo.Item("42").Total = (FondoAhorro)

                If MOD_CALCULO = "F" And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                    FondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = FondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = FondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = FondoAhorro
                    mCONCEPTOS.Item("42").Total = FondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                '**************************************

                If FondoAhorro > mLimiteMensualPrima Then
                    FondoAhorro = mLimiteMensualPrima
                End If

                ' The exemption is the smaller of the amount and the remaining monthly base. For
                ' example, an amount of 676 with 500 remaining gives Exento 500.
                If FondoAhorro > WK_BSFAESP Then
                    mCo.Item("42").Exento = (WK_BSFAESP)
                Else
                    mCo.Item("42").Exento = FondoAhorro
                End If

            End If

            ' This overwrites the Total set earlier with the possibly capped amount. EX42 mirrors
            ' the exemption so later calculations can accumulate it.
            mCo.Item("42").Total = (FondoAhorro)
            mCo.Item("EX42").Total = mCo.Item("42").Exento


            '*************************PLANTA********************************************
            mCo.Item("PSGR").Total = 0
            ' PSGR receives the part of 42 above its exemption. It is overwritten, not
            ' accumulated.
            mCo.Item("PSGR").Total = mCo.Item("42").Total - mCo.Item("EX42").Total
            '*************************PLANTA********************************************


            If mPer.TipoNomina = TIPO_NOMINA.nFINIQUITO Then
                mCo.Item("42").Total = 0
                mCo.Item("EX42").Total = 0
                mCo.Item("42").Exento = 0
                mCo.Item("42").Gravado = 0
            End If


            Dim x_dr() As System.Data.DataRow
            Dim xCompetenciaEjectutiva As Boolean = False

            ' Single quotes in the worker key are doubled so the DataTable filter expression stays
            ' valid. Only the first matching row is read.
            x_dr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTr.Clave.Trim.Replace("'", "''") & "'")

            If x_dr.Length > 0 Then
                ' A DBNull flag counts as False.
                xCompetenciaEjectutiva = IIf(IsDBNull(x_dr(0).Item("COMP_EJECUTIVA")) = False, x_dr(0).Item("COMP_EJECUTIVA"), False)
            End If

            If xCompetenciaEjectutiva = True Then
                ' When the flag is set and concept 13 is positive, the final 42 Total is taken out
                ' of 13. There is no floor, so 13 can drop below zero.
                If mCo.Item("13").Total > 0 Then
                    mCo.Item("13").Total -= mCo.Item("42").Total
                    mCo.Item("13").Exento = 0
                    mCo.Item("13").Gravado = mCo.Item("13").Total - mCo.Item("13").Exento
                End If

            End If


        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' The first nonzero capture in the order Cap1, Cap2, Cap3 wins. When nothing is
            ' captured, the Total is left unchanged. Exento and Gravado are always zero.
            With mCONCEPTOS.Item("42A")
                If .Capturado = True Then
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

    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Concept 43 is also written by p_43_LiquidacionFondoAhorroTrabajador. Whichever
                ' runs later decides its Total, and this function also adds that Total to PGR1.
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1

                End If
                .Item("PGR1").Total += .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function

    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' Captured totals follow the Cap1, Cap2, Cap3 priority, and Exento and Gravado are
            ' left as they were.
            With mCONCEPTOS.Item("44")
                If .Capturado = True Then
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
                    ' When not captured, the balance of 54 is paid as fully exempt and added to
                    ' EX44. Nothing happens when the lookup gives Nothing.
                    If (Not (mSALDOS.Item("54") Is Nothing)) Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            ' This mirrors 44, using balance 54A. Both functions add into EX44, so EX44 ends up
            ' holding the sum of the two returns.
            With mCONCEPTOS.Item("44A")
                If .Capturado = True Then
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
                    If (Not (mSALDOS.Item("54A") Is Nothing)) Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = .Total
                        .Gravado = 0

                        mCONCEPTOS.Item("EX44").Total += .Total
                    End If

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    'LIQUIDACION DEL FONDO DE AHORRO  *********************************************************************
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' When not captured, the Total is the annual accumulation of 54 minus half of the 71
            ' Total. For example, 10000 − 2000 / 2 = 9000.
            With mCONCEPTOS.Item("43")
                If .Capturado = True Then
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
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual) - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            ' This uses the same formula as 43, also based on concept 54, so both liquidations get
            ' the same computed amount when neither is captured.
            With mCONCEPTOS.Item("43A")
                If .Capturado = True Then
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
                    .Total = (mCONCEPTOS.Item("54").AcumuladoAnual) - (mCONCEPTOS.Item("71").Total / 2)
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' If Capturado is set but all three captures are zero, the previous Total is kept,
                ' unlike the other captured concepts, which reset to zero.
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' When not captured, the Total is the sum of 44, 44A and 28. For example, 500
                    ' + 500 + 200 = 1200. This requires those three to be calculated first.
                    .Item("44Z").Total = (.Item("44").Total + .Item("44A").Total + .Item("28").Total)
                End If
                ' The component Totals are zeroed so they are paid only through 44Z. Their Exento
                ' values and EX44 are kept. A second uncaptured call would therefore give 0.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

End Class
