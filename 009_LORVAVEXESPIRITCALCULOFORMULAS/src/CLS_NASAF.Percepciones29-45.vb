' Computes a group of payroll perceptions for one worker and one period: other perceptions (29),
' year-end bonus (30), profit sharing (31), punctuality and attendance bonuses (40, 41), savings
' fund (42), its refunds (44, 44A, 44Z) and grocery vouchers (45). Each method either takes a
' captured amount from Cap1–Cap3 when Capturado is set or derives one from the period's day
' counters and the rates in gPARAMS02. It then splits that amount into Exento and Gravado on the
' concept. It also writes an exempt mirror concept (EX30, EX31, EX42, EX44, EX49) and adds the
' taxable part to a group total (PGR1, PGR2, PSGR) with +=, so a second call in the same
' calculation adds again. All methods mutate the shared mCONCEPTOS collection, so order matters:
' 42 must run before 44 and 44A, and 44Z must run after 44, 44A and 28 because it sums and then
' zeroes them. Exceptions are caught and shown in a message box rather than raised, and no method
' sets a return value.
Option Explicit On
Imports Microsoft.VisualBasic
Imports System
Partial Public Class CLS_NASAF
    Implements I_FORMULARIO

#Region "TERCER BLOQUE"

#Region "OTRAS PERCEPCIONES"
    ''' <summary>
    ''' Total takes the first nonzero of Cap1, Cap2, Cap3 without checking Capturado; if all three
    ''' are zero, Total keeps whatever value it already had. The whole amount is taxable (Exento 0)
    ''' and is added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

#End Region

#Region "AGUINALDO"
    ''' <summary>
    ''' The captured path uses Cap1 as a number of days times SueldoDiario, or else Cap2 as a fixed
    ''' amount, or else zero. The uncaptured path always uses Cap1 days times SueldoDiario. The
    ''' exempt ceiling is 30 days of UMA or minimum wage, reduced by the exemption already
    ''' accumulated this year in EX30. For example, UMA_Diario 100 with Exento_UMA gives 3000; with
    ''' 1000 already exempt, 2000 remains. A total of 2500 then gives EX30 2000 and sends 500 to
    ''' PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                  mPERIODO As CLS_PERIODO,
                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                  mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            'SI SE CAPTURA EL AGUINALDO EL CONCEPTO DE CALCULO SE APAGA
            'EL CALCULO DE AGUINALDO TIENE LA OPCION () EXENTO UMA, EL DEFAULT SERA A 30 SMGDF LO EXENTO
            'SI SE MARCA LA OPCION () EXENTO UMA ENTONCES SE TOMA EL VALOR DEL SALARIO UMA
            If mCONCEPTOS.Item("30").Capturado = True Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If

            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' IIf evaluates both branches before choosing; this is harmless here because both are
            ' plain parameter reads.
            Dim mEXCENTO As Double = CDbl(IIf(mCONCEPTOS.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30))
            mEXCENTO = mEXCENTO - mANUALES.Item("EX30").AcumuladoAnual
            ' The floor at zero keeps the year's exemption from going negative once the
            ' accumulated amount passes the 30-day ceiling.
            mEXCENTO = CDbl(IIf(mEXCENTO < 0, 0, mEXCENTO))
            If mEXCENTO = 0 Then mEXCENTO = 0
            If mCONCEPTOS.Item("30").Total > mEXCENTO Then
                mCONCEPTOS.Item("EX30").Total = mEXCENTO
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mEXCENTO
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The total fits under the remaining ceiling, so all of it is exempt and PGR2
                ' receives zero.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento 'NO HAY GRAVADO
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function


#End Region

#Region "PTU"
    ''' <summary>
    ''' When not captured, Total is not recalculated and keeps its current value. The exempt ceiling
    ''' is 15 days of UMA or minimum wage and, unlike concept 30, nothing accumulated earlier is
    ''' subtracted. For example, UMA_Diario 100 gives a ceiling of 1500, so a payment of 2000
    ''' records 1500 exempt in EX31 and sends 500 to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            With mCONCEPTOS
                If .Item("31").Capturado = True Then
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
                Dim mEXCENTO As Double = CDbl(IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                If .Item("31").Total > mEXCENTO Then
                    .Item("EX31").Total = mEXCENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXCENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento  'NO HAY GRAVADO
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "40_PREMIO_PUNTUALIDAD"
    '-------------------------------------------------------------------
    '   PREVISION SOCIAL
    '-------------------------------------------------------------------
#Region "40_PremioPuntualidad"
    ''' <summary>
    ''' The premium is capped at the daily rate times the DNOM days, but only on the computed path;
    ''' captured amounts pass uncapped. The whole result is taxable (Exento 0), and no group total
    ''' is updated here. If no punctuality parameter for the worker's category is positive, Total
    ''' keeps its prior value.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           mSALDOS As CLS_SALDOS_COLLECTION,
                                           mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mUmaDiario As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSMGDF As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim mdiasp As Double = mCONCEPTOS.Item("DNOM").Total

            'TOPE DEL PREMIO
            Dim mGRAVADO As Double = mUmaDiario * mdiasp

            With mCONCEPTOS.Item("40")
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
                    ' CategoriaFactor "C" uses the Cp rate (a fraction of the daily rate per day)
                    ' and falls back to the Cc fixed amount; every other category uses Sp and
                    ' falls back to Sc. Cp and Sp win whenever they are positive.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Days here are DVIG minus DAUS plus DPEND. For example, rate 100, Cp
                            ' 0.1, DVIG 15, DAUS 1 and DPEND 0 give 100 × 0.1 × 14 = 140, which is
                            ' below a 15-day cap of 1500.
                            .Total = mUmaDiario * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = mUmaDiario * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is divided by 15 to get a daily amount and then multiplied by the
                            ' days worked: Sc 300 over 14 days gives 280.
                            .Total = (gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If
                    If .Total >= mGRAVADO Then .Total = mGRAVADO
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region "41_PremioAsistencia"
    ''' <summary>
    ''' Works like the punctuality premium for concept 41, except that in the non-"C" branch Sc is
    ''' checked before Sp. A positive Sc therefore takes priority over Sp here, while the
    ''' punctuality premium prefers Sp.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc,
                                          mPERIODO As CLS_PERIODO,
                                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          mSALDOS As CLS_SALDOS_COLLECTION,
                                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mUmaDiario As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mSMGDF As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'TOPE DEL PREMIO
            Dim mdiasp As Double = mCONCEPTOS.Item("DNOM").Total
            ' The cap is applied only when the premium is computed; for example, rate 100 with
            ' DNOM 15 limits the computed premium to 1500.
            Dim mGRAVADO As Double = mUmaDiario * mdiasp


            With mCONCEPTOS.Item("41")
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
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mUmaDiario * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = mUmaDiario * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total + mCONCEPTOS.Item("DPEND").Total)
                        End If
                    End If
                    If .Total >= mGRAVADO Then .Total = mGRAVADO
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_42_FondoAhorro"
    ''' <summary>
    ''' The fund amount comes either from Cap1 when captured or from daily salary × fund days ×
    ''' percentage. A computed amount is limited by a prorated monthly ceiling. Exento is the lesser
    ''' of the amount and the remaining monthly exemption; EX42 mirrors it and the excess goes to
    ''' PSGR. MOD_CALCULO "F" marks a settlement (finiquito) run.
    ''' </summary>
    Public Function p_42_FondoAhorro(mTRABAJADOR As CLS_TRABAJADORc,
                          mPERIODO As CLS_PERIODO,
                          mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                          mANUALES As CLS_COLLECTION_CONCEPTOS,
                          mSALDOS As CLS_SALDOS_COLLECTION,
                          mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, MOD_CALCULO As String)
        Dim mDIASVIGENTES As Double
        Dim mDIASVAC As Double
        Dim mIMPORTE_ As Double
        'PO DEFAULT EL QUE SE APLICA ES EL DEL PARAMETRO
        Dim mPorcetanje_Fondo As Double
        Dim mDIAS_FONDO_Maximo As Double = 0
        Dim mDIAS_FONDOHDato As Double = 0
        Try
            ' Despite its name, mUmaMensual holds the daily UMA or daily minimum wage, depending
            ' on AplicaUma.
            Dim mUmaMensual As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            'EXENTO
            Dim mUma As Double = CDbl(IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

            'SE INCLUYEN LOS DIAS DE VACACIONES, SALVO EN CALCULO DE FINIQUITO
            mDIASVAC = mCONCEPTOS.Item("DVAC").Total
            ' In a settlement run vacation days are left out, both from the monthly ceiling below
            ' and from the fund days.
            If MOD_CALCULO = "F" Then mDIASVAC = 0


            Dim mFondoMensual As Double
            ' Rate × 30 × 10 × 0.13 equals 39 daily rates per month, so a rate of 100 gives 3900.
            ' Dividing by 30 and multiplying by the paid days prorates that figure; 15 days gives
            ' 1950.
            mFondoMensual = mUmaMensual * 30 * 10 * 0.13
            mFondoMensual = (mFondoMensual / 30) * (mCONCEPTOS.Item("DNOM").Total + mDIASVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)

            ' The exempt ceiling uses the same 39-day factor but with the Exento_UMA rate. What
            ' was already exempted this month in EX42 is subtracted, with a floor at zero.
            Dim mEXCENTO As Double = mUma * 30 * 10 * 0.13
            mEXCENTO = mEXCENTO - mANUALES.Item("EX42").AcumuladoMensual
            mEXCENTO = CDbl(IIf(mEXCENTO <= 0, 0, mEXCENTO))
            Dim mDIAS_FONDO As Double = mPERIODO.Dias

            With mCONCEPTOS.Item("42")
                ' The captured path reads only Cap1, and the result is not limited by
                ' mFondoMensual.
                If .Capturado = True Then ' FORZAR CAPTURA
                    If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                        .Total = .Cap1
                        mIMPORTE_ = .Total
                    Else
                        mIMPORTE_ = 0
                        .Total = mIMPORTE_
                    End If

                    ' In a settlement run, a concept not flagged IsFiniquito has all its captures
                    ' cleared and Capturado turned off. This changes the stored concept, not just
                    ' this calculation.
                    If MOD_CALCULO = "F" And .IsFiniquito = False Then
                        mIMPORTE_ = 0
                        .Cap1 = mIMPORTE_
                        .Cap2 = mIMPORTE_
                        .Cap3 = mIMPORTE_
                        .Total = mIMPORTE_
                        .Capturado = False
                    End If

                    If mIMPORTE_ > mEXCENTO Then
                        .Exento = mEXCENTO
                    Else
                        .Exento = mIMPORTE_
                    End If
                Else

                    ' InStr returns the match position, and any nonzero position counts as True.
                    ' The key is wrapped in commas, so the parameter list needs leading and
                    ' trailing commas: ",10,20," matches department "20". Exiting here leaves the
                    ' concept's Total, Exento, EX42 and PSGR untouched.
                    If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                    If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                    mDIASVIGENTES = mCONCEPTOS.Item("DVIG").Total + mDIASVAC + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                    ' Fund days = DVIG + (DVAC + DIASC + DPEND + SEPD) − (DAUS − DIASO). For
                    ' example, DVIG 15, DVAC 2, DAUS 3 and DIASO 1 give 15 + 2 − 2 = 15.
                    mDIAS_FONDO_Maximo = mDIASVAC + mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("SEPD").Total
                    mDIAS_FONDOHDato = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total

                    mDIASVIGENTES = mCONCEPTOS.Item("DVIG").Total + mDIAS_FONDO_Maximo - mDIAS_FONDOHDato

                    'AUSENTES Y VACACIONES SIN FONDO DE AHORRO
                    If mDIASVIGENTES <= 0 Then mDIASVIGENTES = 0

                    ' The percentage is chosen by the first letter of TipoTrabajador, whereas the
                    ' premiums and vouchers branch on CategoriaFactor.
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        mPorcetanje_Fondo = gPARAMS02.FondoAhorroSp
                    Else
                        mPorcetanje_Fondo = gPARAMS02.FondoAhorroCp
                    End If

                    ' After a computed run Cap1 holds the fund day count, not an amount. For
                    ' example, salary 500 × 15 days × 0.13 gives 975.
                    mIMPORTE_ = mTRABAJADOR.SueldoDiario * mDIASVIGENTES * mPorcetanje_Fondo
                    mCONCEPTOS.Item("42").Cap1 = mDIASVIGENTES

                    .Total = mIMPORTE_

                    If MOD_CALCULO = "F" And .IsFiniquito = False Then
                        mIMPORTE_ = 0
                        .Cap1 = mIMPORTE_
                        .Cap2 = mIMPORTE_
                        .Cap3 = mIMPORTE_
                        .Total = mIMPORTE_
                        .Capturado = False
                    End If

                    ' The monthly ceiling is applied after the settlement zeroing, so 975 stays
                    ' under a 1950 ceiling, while 2500 would be cut to 1950.
                    If mIMPORTE_ > mFondoMensual Then
                        mIMPORTE_ = mFondoMensual
                    End If

                    If mIMPORTE_ > mEXCENTO Then
                        .Exento = mEXCENTO
                    Else
                        .Exento = mIMPORTE_
                    End If
                End If
                ' Total is overwritten with mIMPORTE_ on both paths, so the capped amount, not the
                ' one set earlier, is what 44 and 44A later read.
                .Total = mIMPORTE_
                mCONCEPTOS.Item("EX42").Total = .Exento
                mCONCEPTOS.Item("PSGR").Total += .Total - mCONCEPTOS.Item("EX42").Total
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "p_44_LiquidacionFondoAhorroTrabajador"
    ''' <summary>
    ''' The captured path takes the first nonzero Cap and treats it as fully exempt. The uncaptured
    ''' path starts from saldo "54" when it exists and adds this period's concept 42 total, all
    ''' exempt. If saldo 54 is missing, the addition builds on Total's previous value. EX44 is
    ''' assigned here with =, while 44A adds to it with +=, so 44 must run before 44A.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total = .Exento
                Else
                    'Totalizar importe del fondo con el saldo acumulado
                    If Not mSALDOS.Item("54") Is Nothing Then
                        .Total = mSALDOS.Item("54").Saldo
                        .Exento = mSALDOS.Item("54").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total = .Exento

                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

#End Region

#Region "p_44A_LiquidacionFondoAhorroEmpresa"
    ''' <summary>
    ''' Mirrors the worker refund using saldo "54A" and also adds concept 42's total. Because EX44
    ''' is increased rather than set, it ends up holding the combined exemption of both refunds.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                       mANUALES As CLS_COLLECTION_CONCEPTOS,
                                       mSALDOS As CLS_SALDOS_COLLECTION,
                                       mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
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
                    .Exento = .Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                Else
                    'Totalizar importe del fondo con el saldo acumulado
                    If Not mSALDOS.Item("54A") Is Nothing Then
                        .Total = mSALDOS.Item("54A").Saldo
                        .Exento = mSALDOS.Item("54A").Saldo
                    End If
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total
                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

#End Region

#Region "p_44Z_LiquidacionFondoAhorroEmpresaTrabajador"
    ''' <summary>
    ''' Combines the worker refund, the company refund and concept 28 into one amount, unless a
    ''' captured value is given. Those three totals are then zeroed on both paths so they are not
    ''' paid a second time. Their Exento values and EX44 are left as they were, and 44Z itself
    ''' records no exempt or taxable split.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)


        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    Else
                        .Item("44Z").Total = 0
                    End If
                Else
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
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

#End Region

#Region "45_PREVISION_SOCIAL"

#Region "p_45_ValesDespensa"
    ''' <summary>
    ''' Vouchers are paid on the days paid in the period. The computed amount is capped at the daily
    ''' rate × (15 + DPEND). The exempt part is limited to 30 days of the exemption rate, less this
    ''' month's EX49 accumulation, and is written on concept 49 rather than 45.
    ''' </summary>
    Public Function p_45_ValesDespensa(mTRABAJADOR As CLS_TRABAJADORc,
                                            mPERIODO As CLS_PERIODO,
                                            mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                            mANUALES As CLS_COLLECTION_CONCEPTOS,
                                            mSALDOS As CLS_SALDOS_COLLECTION,
                                            mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                'DIAS PAGADOS DEL PERIODO
                Dim mDIASPAGADO As Double = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DPEND").Total
                ' Days paid = DVIG + DVAC + SEPD + DPEND − (DAUS − DIASO).
                mDIASPAGADO = mDIASPAGADO - (.Item("DAUS").Total - .Item("DIASO").Total)

                'en el caso de que haya ingresado dentro del periodo
                If mTRABAJADOR.FechaIngreso >= mPERIODO.FechaInicial And mTRABAJADOR.FechaIngreso <= mPERIODO.FechaFinal Then
                    ' A worker hired inside the period is paid calendar days from the hire date
                    ' through the period end, inclusive. For example, hire on the 10th with the
                    ' period ending on the 15th gives 6.
                    mDIASPAGADO = DateDiff(DateInterval.Day, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                End If
                Dim mDIAS_ACUMULADOS As Double = mANUALES.Item("DVIG").AcumuladoMensual + mANUALES.Item("DVAC").AcumuladoMensual + mANUALES.Item("SEPD").AcumuladoMensual + mANUALES.Item("DPEND").AcumuladoMensual
                mDIAS_ACUMULADOS = mDIAS_ACUMULADOS - (mANUALES.Item("DAUS").AcumuladoMensual - mANUALES.Item("DIASO").AcumuladoMensual)
                Dim mDIASDELMESFEB As Double = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                Dim mUmaDiario As Double = IIf(.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mUMAEXCENTO As Double = CDbl(IIf(mCONCEPTOS.Item("45").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))

                Dim mGRAVADO As Double = mUmaDiario * (15 + .Item("DPEND").Total)
                Dim mEXCENTO As Double = mUMAEXCENTO * 30
                mEXCENTO = mEXCENTO - mANUALES.Item("EX49").AcumuladoMensual
                mEXCENTO = CDbl(IIf(mEXCENTO <= 0, 0, mEXCENTO))

                Dim mDESPENSA As Double = 0
                Dim mPorcentaje As Double
                'CAPTURADO
                If .Item("45").Capturado = True Then
                    mDESPENSA = .Item("45").Cap1
                    If mDESPENSA > mEXCENTO Then
                        .Item("49").Exento = mEXCENTO
                    Else
                        .Item("49").Exento = mDESPENSA
                    End If
                Else
                    ' Vouchers are computed only for CategoriaFactor "S"; other categories leave
                    ' mDESPENSA at 0, so nothing is written. For example, salary 400 × 15 days ×
                    ' 0.1 gives 600, below a 1500 cap when the rate is 100.
                    If mTRABAJADOR.CategoriaFactor.Trim = "S" Then
                        mPorcentaje = gPARAMS02.ValesDespensaSp

                        mDESPENSA = mTRABAJADOR.SueldoDiario * mDIASPAGADO * mPorcentaje
                        If mDESPENSA > mGRAVADO Then mDESPENSA = mGRAVADO

                        If mDESPENSA > mEXCENTO Then
                            .Item("49").Exento = mEXCENTO
                        Else
                            .Item("49").Exento = mDESPENSA
                        End If
                    End If
                End If

                ' A zero or negative amount leaves the concept 45, 49 and EX49 totals as they were
                ' and adds nothing to PSGR.
                If mDESPENSA > 0 Then
                    .Item("45").Total = mDESPENSA

                    .Item("49").Total = .Item("49").Exento

                    .Item("EX49").Total = .Item("49").Exento

                    ' Only the part of the voucher above the exempt amount recorded on 49 is added
                    ' to PSGR.
                    .Item("PSGR").Total += .Item("45").Total - .Item("49").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRABAJADOR.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

#End Region

#End Region


#End Region

#End Region


End Class
