' Computes a group of payroll amounts by reading and writing entries of the shared concept
' collection, each keyed by a code string. Every method follows one pattern. A captured value
' (Capturado with Cap1/Cap2/Cap3) overrides the formula. Otherwise the amount comes from gPARAMS02
' parameters, worker attributes and day-count concepts such as DNOM, DVIG and DAUS, which must
' already be filled. Exento and Gravado are then set. Several methods also feed shared entries:
' PGR1 and EX44 are added to with +=, and 53E and 40B are overwritten as copies, so each method
' should run once per calculation. Results live only in the concept objects; an exception is shown
' in a message box and leaves anything already written in place.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_PROCESO
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES_2


Partial Public Class CLS_CRYSTAL_CUN_034
    Implements I_FORMULARIO

#Region "Especifico"
    '41
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Concept 41 is capped at mBases, the chosen daily value times the DNOM days; a daily
        ' value of 100 with DNOM 15 gives a ceiling of 1500. The cap applies only to the formula
        ' result, never to a captured amount.
        Try
            Dim mCURR As CLS_CONCEPTO
            Dim mUMA_Diario As Double
            Dim mSalarioMinimoDf As Double
            Dim mDias As Double
            Dim mBases As Double
            '--------------------------------------------------------------------
            mUMA_Diario = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mSalarioMinimoDf = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mDias = mCONCEPTOS.Item("DNOM").Total
            mBases = mUMA_Diario * mDias

            mCURR = mCONCEPTOS.Item("41")

            ' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0 when all
            ' three are zero.
            If mCURR.Capturado Then

                If mCURR.Cap1 <> 0 Then
                    mCURR.Total = mCURR.Cap1
                ElseIf mCURR.Cap2 <> 0 Then
                    mCURR.Total = mCURR.Cap2
                ElseIf mCURR.Cap3 <> 0 Then
                    mCURR.Total = mCURR.Cap3
                Else
                    mCURR.Total = 0
                End If
            Else
                ' Category "C" tries Cp (a factor of the daily value per day attended) before Cc
                ' (a fixed amount); other categories try Sc before Sp. Days attended are DVIG
                ' minus DAUS: daily value 100, Cp 0.1, DVIG 15 and DAUS 2 give 100 × 0.1 × 13 =
                ' 130. When both parameters of the chosen pair are zero or negative, Total keeps
                ' whatever value it came in with.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.PremioAsistenciaCp > 0 Then
                        mCURR.Total = mUMA_Diario * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                        mCURR.Total = gPARAMS02.PremioAsistenciaCc
                    End If
                Else
                    If gPARAMS02.PremioAsistenciaSc > 0 Then
                        ' Sc is divided by 15 to get a per-day amount; Sc 300 with DVIG 15 and
                        ' DAUS 0 gives 20 × 15 = 300.
                        mCURR.Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                        mCURR.Total = mUMA_Diario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                    End If
                End If

                'excedente
                If mCURR.Total >= mBases Then
                    mCURR.Total = mBases
                End If
            End If

            ' Exento is 0 on both branches, so the whole premium is taxable and Gravado equals
            ' Total.
            mCURR.Exento = 0
            mCURR.Gravado = mCURR.Total - mCURR.Exento
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function
    '41A
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' For concept 41A a captured value takes Cap2 when nonzero, otherwise Cap1 even if zero;
        ' Cap3 is ignored. Without capture Total keeps its incoming value, and the bonus below is
        ' added on top of it.
        Try
            With mCONCEPTOS
                If .Item("41A").Capturado = True Then
                    If mCONCEPTOS.Item("41A").Cap2 <> 0 Then
                        mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap2

                    Else
                        mCONCEPTOS.Item("41A").Total = mCONCEPTOS.Item("41A").Cap1

                    End If
                End If
                ' The bonus applies only to company "012" in a period flagged IsMesFin. Characters
                ' 5 to 7 of the trimmed ClavePuesto select it: a key such as "ABCD605X" yields
                ' "605" and adds 100. The three code groups don't overlap, so one call adds at
                ' most one bonus. When 41A is not captured, a repeated call adds the bonus again.
                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin = True Then '--- 012 Premio de puntualidad.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or _
                       Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If
                ' 53E is overwritten with the final 41A total while PGR1 accumulates it, so PGR1
                ' is only right if every contributing method runs exactly once.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total

            End With

            mCONCEPTOS.Item("41A").Exento = 0
            mCONCEPTOS.Item("41A").Gravado = mCONCEPTOS.Item("41A").Total - mCONCEPTOS.Item("41A").Exento
        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try
    End Function
    '41B
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' When captured, 41B takes Cap1. Otherwise, only for company "005" with branch "005", it
        ' copies Cap1 of concept 40B, not its Total. In every other case Total stays as it came
        ' in, yet Exento is still reset to 0 and Gravado follows Total.
        Try
            With mCONCEPTOS
                If .Item("41B").Capturado = True Then
                    .Item("41B").Total = .Item("41B").Cap1

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If
            End With

            mCONCEPTOS.Item("41B").Exento = 0
            mCONCEPTOS.Item("41B").Gravado = mCONCEPTOS.Item("41B").Total - mCONCEPTOS.Item("41B").Exento
        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try

    End Function
    '41C
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' A captured Cap1 for 41C counts days of salary: Cap1 2 with SueldoDiario 300 gives 600.
        ' Whenever either branch applies, 40B becomes a copy of 41C with fully taxable bases;
        ' otherwise 40B is untouched.
        Try
            With mCONCEPTOS
                If .Item("41C").Capturado = True Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario
                    .Item("40B").Total = .Item("41C").Total
                    'BASES
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And _
                    mTRABAJADOR.CategoriaFactor = "S" And _
                     (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And _
                      (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then
                    .Item("41C").Total = mTRABAJADOR.SueldoDiario
                    'Por cambio IMSS #5
                    'AUSENCIAS - AUSENCIAS-O
                    If Not (.Item("DAUS").Total - .Item("DIASO").Total = 0) Or Not (.Item("DIASR").Total = 0) Then
                        .Item("41C").Total = 0
                    End If

                    'BASES
                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
                End If
                ' PGR1 receives the 41C total on every path, including an unchanged incoming value
                ' when neither branch ran.
                .Item("PGR1").Total += .Item("41C").Total
            End With

            mCONCEPTOS.Item("41C").Exento = 0
            mCONCEPTOS.Item("41C").Gravado = mCONCEPTOS.Item("41C").Total - mCONCEPTOS.Item("41C").Exento
        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try

    End Function
    '41D
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' When 41D is captured, its Cap1 becomes Total; otherwise the incoming Total is kept.
        ' Either way it is added to PGR1 and is fully taxable.
        Try
            With mCONCEPTOS
                If .Item("41D").Capturado = True Then
                    .Item("41D").Total = .Item("41D").Cap1
                End If
                .Item("PGR1").Total += .Item("41D").Total
            End With

            mCONCEPTOS.Item("41D").Exento = 0
            mCONCEPTOS.Item("41D").Gravado = mCONCEPTOS.Item("41D").Total - mCONCEPTOS.Item("41D").Exento
        Catch ex As Exception
            MessageBox.Show("p_41D_PREMIO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function
    '41E
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                          , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                          , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        ' Concept 41E follows the same pattern as 41D: Cap1 when captured, then added to PGR1,
        ' with Exento 0.
        Try
            With mCONCEPTOS
                If .Item("41E").Capturado = True Then
                    .Item("41E").Total = .Item("41E").Cap1
                End If
                .Item("PGR1").Total += .Item("41E").Total
            End With

            mCONCEPTOS.Item("41E").Exento = 0
            mCONCEPTOS.Item("41E").Gravado = mCONCEPTOS.Item("41E").Total - mCONCEPTOS.Item("41E").Exento
        Catch ex As Exception
            MessageBox.Show("p_41E_PRODUCTIVIDAD_VENTAS_ : " & ex.Message)
        End Try

    End Function
    '42
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
        ' Computes the fund contribution for concept 42, its exempt part (EX42) and its taxable
        ' remainder (PSGR). With MOD_CALCULO "F", vacation days are dropped and the concept is
        ' zeroed unless it is flagged IsFiniquito.
        Dim mMontoSm As Double
        Dim mMontoSin As Double
        Dim mTopeExento As Double
        Dim mVacaciones As Double

        Dim mDiasIntegra As Double
        Dim mBase As Double
        Dim mFondo As Double

        Dim mDiasConfianza As Double
        Dim mDiasProductividad As Double


        Dim WmTRABAJADOR As CLS_TRABAJADORc
        Dim WmCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim WmPERIODO As CLS_PERIODO
        Dim WmANUALES As CLS_COLLECTION_CONCEPTOS

        Dim Porcent As Double
        Dim mDiasNomina As Double

        mDiasConfianza = 0
        mDiasProductividad = 0
        Try
            WmPERIODO = mPERIODO
            WmTRABAJADOR = mTRABAJADOR
            WmCONCEPTOS = mCONCEPTOS
            WmANUALES = mANUALES

            ' mMontoSm, chosen by AplicaUma, sets the contribution ceiling. mMontoSin, chosen by
            ' the separate Exento_UMA flag, sets the exempt ceiling, so the two ceilings can rest
            ' on different daily values.
            mMontoSm = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mMontoSin = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mVacaciones = WmCONCEPTOS.Item("DVAC").Total
            ' With MOD_CALCULO "F", vacation days are left out of both the contribution ceiling
            ' and the day count below.
            If MOD_CALCULO = "F" Then
                mVacaciones = 0
            End If
            '----Bases
            mBase = mMontoSm * 30 * 10 * 0.13


            'Base = UMA / 30.0 * (Dias Nómina + Vacaciones + Ajustes positivos + Pagos pendiente + faltas)
            mBase = mBase / 30.0 * (WmCONCEPTOS.Item("DNOM").Total + _
                                    mVacaciones + _
                                    WmCONCEPTOS.Item("SEPD").Total + _
                                    WmCONCEPTOS.Item("DPEND").Total + _
                                    WmCONCEPTOS.Item("DIASO").Total)
            '---
            mTopeExento = mMontoSin * 30 * 10 * 0.13
            ' Both ceilings start as the daily value × 30 × 10 × 0.13, which is 39 times it; with
            ' 100 that is 3900. The contribution ceiling is prorated to 3900 / 30 × (DNOM +
            ' vacations + SEPD + DPEND + DIASO), so 15 days give 1950. The exempt ceiling instead
            ' loses the EX42 amount already accumulated this month: 3900 − 2500 leaves 1400,
            ' floored at 0.
            mTopeExento -= WmANUALES.Item("EX42").AcumuladoMensual
            mTopeExento = IIf(mTopeExento <= 0, 0, mTopeExento)

            mDiasNomina = WmPERIODO.Dias
            ' A captured nonzero Cap1 is taken as is and becomes entirely exempt; neither ceiling
            ' is applied to it.
            If mCONCEPTOS.Item("42").Capturado = True Then
                If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    mFondo = mCONCEPTOS.Item("42").Total
                Else
                    mFondo = 0
                    mCONCEPTOS.Item("42").Total = mFondo
                End If
                ' A concept not marked IsFiniquito is cleared here, including its capture flag, so
                ' it reads as uncaptured afterwards.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    mFondo = 0
                    mCONCEPTOS.Item("42").Cap1 = mFondo
                    mCONCEPTOS.Item("42").Cap2 = mFondo
                    mCONCEPTOS.Item("42").Cap3 = mFondo
                    mCONCEPTOS.Item("42").Total = mFondo
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                WmCONCEPTOS.Item("42").Exento = mFondo
            Else

                ' InStr returns the match position, and VB treats any nonzero position as True.
                ' Each list must wrap every key in commas, such as ",304,1022,", so that key "30"
                ' does not match "304". Exiting here skips every write below, so EX42 and PSGR
                ' keep their earlier values.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                mDiasIntegra = WmCONCEPTOS.Item("DVIG").Total + mVacaciones + WmCONCEPTOS.Item("SEPD").Total + WmCONCEPTOS.Item("DPEND").Total

                '---Dias base
                mDiasConfianza = mVacaciones + WmCONCEPTOS.Item("DIASC").Total + WmCONCEPTOS.Item("DPEND").Total + WmCONCEPTOS.Item("SEPD").Total
                ' Net absences (DAUS minus DIASO) are subtracted from DVIG plus vacation, DIASC,
                ' DPEND and SEPD days. DVIG 15 with those extras at 0, DAUS 2 and DIASO 1 gives 14
                ' days; a negative result is floored at 0.
                mDiasProductividad = WmCONCEPTOS.Item("DAUS").Total - WmCONCEPTOS.Item("DIASO").Total
                mDiasIntegra = WmCONCEPTOS.Item("DVIG").Total + mDiasConfianza - mDiasProductividad

                If mDiasIntegra <= 0 Then mDiasIntegra = 0
                '----Aplicación de porcentajes
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    Porcent = gPARAMS02.FondoAhorroSp
                Else
                    Porcent = gPARAMS02.FondoAhorroCp
                End If
                '---- TOTAL DE FONDO DE AHORRO
                mFondo = WmTRABAJADOR.SueldoDiario * mDiasIntegra * Porcent

                ' Cap1 records the integrated days, not an amount. SueldoDiario 300, 14 days and a
                ' rate of 0.1 give a contribution of 420.
                WmCONCEPTOS.Item("42").Cap1 = mDiasIntegra
                WmCONCEPTOS.Item("42").Total = mFondo

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    mFondo = 0
                    mCONCEPTOS.Item("42").Cap1 = mFondo
                    mCONCEPTOS.Item("42").Cap2 = mFondo
                    mCONCEPTOS.Item("42").Cap3 = mFondo
                    mCONCEPTOS.Item("42").Total = mFondo
                    mCONCEPTOS.Item("42").Capturado = False
                End If
                ' The contribution is limited to the prorated ceiling, and the exempt part is the
                ' smaller of it and the remaining exempt room. 420 against a room of 1400 is fully
                ' exempt, while 1800 (under a ceiling of 1950) leaves 400 taxable in PSGR.
                If mFondo > mBase Then
                    mFondo = mBase
                End If
                '---- Exento
                If mFondo > mTopeExento Then
                    WmCONCEPTOS.Item("42").Exento = mTopeExento
                Else
                    WmCONCEPTOS.Item("42").Exento = mFondo
                End If
            End If

            ' Total is reassigned after the ceiling, replacing the uncapped value stored above,
            ' and EX42 mirrors Exento so that PSGR = Total − EX42.
            WmCONCEPTOS.Item("42").Total = mFondo
            WmCONCEPTOS.Item("EX42").Total = WmCONCEPTOS.Item("42").Exento

            WmCONCEPTOS.Item("PSGR").Total = 0
            WmCONCEPTOS.Item("PSGR").Total = WmCONCEPTOS.Item("42").Total - WmCONCEPTOS.Item("EX42").Total

            ' TipoNomina 6 zeroes concept 42 and its exempt and taxable companions, whichever path
            ' was taken.
            If WmPERIODO.TipoNomina = 6 Then
                WmCONCEPTOS.Item("42").Total = 0
                WmCONCEPTOS.Item("EX42").Total = 0
                WmCONCEPTOS.Item("PSGR").Total = 0
                WmCONCEPTOS.Item("42").Exento = 0
                WmCONCEPTOS.Item("42").Gravado = 0
            End If

            '#18622: Se requiere La distribcucion de las participaciones de las ventas mediante un reporte
            If WmTRABAJADOR.ClaveCompania.Trim = "001" Then
                Dim dr() As DataRow

                Dim Comp_Ejecutiva As Boolean
                dr = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & WmTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                Comp_Ejecutiva = False
                If dr.Length > 0 Then
                    Comp_Ejecutiva = IIf(IsDBNull(dr(0).Item("COMP_EJECUTIVA")) = False, dr(0).Item("COMP_EJECUTIVA"), False)
                End If

                If Comp_Ejecutiva = True Then
                    If WmCONCEPTOS.Item("13").Total > 0 Then
                        WmCONCEPTOS.Item("13").Total -= WmCONCEPTOS.Item("42").Total
                        WmCONCEPTOS.Item("13").Exento = 0
                        WmCONCEPTOS.Item("13").Gravado = WmCONCEPTOS.Item("13").Total - WmCONCEPTOS.Item("13").Exento
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
    '42A
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                     , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                     , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                     , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim CurrConc As CLS_CONCEPTO

        ' When captured, concept 42A takes the first nonzero of Cap1, Cap2 and Cap3; otherwise it
        ' keeps its incoming Total. Exento and Gravado are both set to 0 in every case.
        Try
            CurrConc = mCONCEPTOS.Item("42A")
            If CurrConc.Capturado = True Then
                If CurrConc.Cap1 <> 0 Then
                    CurrConc.Total = CurrConc.Cap1
                ElseIf CurrConc.Cap2 <> 0 Then
                    CurrConc.Total = CurrConc.Cap2
                ElseIf CurrConc.Cap3 <> 0 Then
                    CurrConc.Total = CurrConc.Cap3
                Else
                    CurrConc.Total = 0
                End If
            End If

            CurrConc.Exento = 0
            CurrConc.Gravado = 0

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function


    '43
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                          , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        ' Concept 43 takes Cap1 when captured, otherwise keeps its incoming Total, then is added
        ' to PGR1 as fully taxable. p_43_LiquidacionFondoAhorroTrabajador also writes concept 43,
        ' so whichever runs later decides its Total.
        Try
            With mCONCEPTOS
                If .Item("43").Capturado = True Then
                    .Item("43").Total = .Item("43").Cap1
                End If
                .Item("PGR1").Total += .Item("43").Total
            End With

            mCONCEPTOS.Item("43").Exento = 0
            mCONCEPTOS.Item("43").Gravado = mCONCEPTOS.Item("43").Total - mCONCEPTOS.Item("43").Exento
        Catch ex As Exception
            MessageBox.Show("p_43_ValesGasolina_() : " & ex.Message)
        End Try
    End Function
    '44
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mc44 As CLS_CONCEPTO
        Dim mc54 As CLS_SALDOS
        ' A captured concept 44 takes the first nonzero Cap and leaves Exento and Gravado as they
        ' were. Without capture, balance "54" from mSALDOS is paid as fully exempt and added to
        ' EX44. When that balance is Nothing, Total stays unchanged.
        Try
            mc44 = mCONCEPTOS.Item("44")
            If mc44.Capturado = True Then
                If mc44.Cap1 <> 0 Then
                    mc44.Total = mc44.Cap1
                ElseIf mc44.Cap2 <> 0 Then
                    mc44.Total = mc44.Cap2
                ElseIf mc44.Cap3 <> 0 Then
                    mc44.Total = mc44.Cap3
                Else
                    mc44.Total = 0
                End If
            Else
                mc54 = mSALDOS.Item("54")
                If Not mc54 Is Nothing Then
                    mc44.Total = mc54.Saldo
                    mc44.Exento = mc44.Total
                    mc44.Gravado = 0

                    ' EX44 is shared with p_44A_DevolucionFondoAhorroEmpresa, so it collects both
                    ' balances and must start from a known value before either runs.
                    mCONCEPTOS.Item("EX44").Total += mc44.Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    '44A
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mc44A As CLS_CONCEPTO
        Dim mc54A As CLS_SALDOS

        ' Concept 44A mirrors concept 44 but uses balance "54A", and it accumulates into the same
        ' EX44 entry.
        Try
            mc44A = mCONCEPTOS.Item("44A")
            If mc44A.Capturado = True Then
                If mc44A.Cap1 <> 0 Then
                    mc44A.Total = mc44A.Cap1
                ElseIf mc44A.Cap2 <> 0 Then
                    mc44A.Total = mc44A.Cap2
                ElseIf mc44A.Cap3 <> 0 Then
                    mc44A.Total = mc44A.Cap3
                Else
                    mc44A.Total = 0
                End If
            Else
                mc54A = mSALDOS.Item("54A")
                If Not mc54A Is Nothing Then
                    mc44A.Total = mc54A.Saldo
                    mc44A.Exento = mc44A.Total
                    mc44A.Gravado = 0

                    mCONCEPTOS.Item("EX44").Total += mc44A.Total
                End If
            End If
        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    '43
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mc43 As CLS_CONCEPTO

        ' Without capture, concept 43 is the annual accumulation of concept 54 less half of
        ' concept 71's Total. Division binds first, so 5000 − 800 / 2 gives 4600. Exento and
        ' Gravado are not touched.
        Try
            mc43 = mCONCEPTOS.Item("43")
            If mc43.Capturado = True Then
                If mc43.Cap1 <> 0 Then
                    mc43.Total = mc43.Cap1
                ElseIf mc43.Cap2 <> 0 Then
                    mc43.Total = mc43.Cap2
                ElseIf mc43.Cap3 <> 0 Then
                    mc43.Total = mc43.Cap3
                Else
                    mc43.Total = 0
                End If
            Else
                mc43.Total = mCONCEPTOS.Item("54").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
            End If

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function
    '43A
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO _
                                         , ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mANUALES As CLS_COLLECTION_CONCEPTOS _
                                         , ByVal mSALDOS As CLS_SALDOS_COLLECTION _
                                         , ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Dim mc43A As CLS_CONCEPTO

        ' Concept 43A uses the same calculation on the annual accumulation of 54A, subtracting the
        ' same half of concept 71.
        Try
            mc43A = mCONCEPTOS.Item("43A")
            If mc43A.Capturado = True Then
                If mc43A.Cap1 <> 0 Then
                    mc43A.Total = mc43A.Cap1
                ElseIf mc43A.Cap2 <> 0 Then
                    mc43A.Total = mc43A.Cap2
                ElseIf mc43A.Cap3 <> 0 Then
                    mc43A.Total = mc43A.Cap3
                Else
                    mc43A.Total = 0
                End If
            Else
                mc43A.Total = mCONCEPTOS.Item("54A").AcumuladoAnual - mCONCEPTOS.Item("71").Total / 2
            End If
        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function
#End Region


End Class
