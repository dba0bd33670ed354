' Computes payroll perception concepts 31 through 45 for one worker and period, each method
' reading and writing entries of the concepts collection by code key. The methods share one
' pattern: a captured amount wins over the formula, otherwise the amount is built from day-counter
' concepts (DVIG, DNOM, DAUS and others) and rates in the global gPARAMS02, then split into exempt
' and taxed parts against a ceiling based on UMA_Diario or SalarioMinimoDf. Some methods read what
' others leave behind: p_44 and p_44A read concept 42's Total, p_44A adds to the EX44 that p_44
' assigns, and p_44Z consumes the totals of 44, 44A and 28. Each method catches its own exceptions
' and shows them in a MessageBox, keeping whatever it had already written.
Imports System.Data.SqlClient


Partial Public Class CLS_TALVITIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Splits concept 31 into exempt and taxed parts against a ceiling of 15 daily units. The taxed
    ''' excess is added to PGR2 rather than assigned, so PGR2 carries in whatever earlier methods
    ''' left there. Example: UMA_Diario 100 with Exento_UMA set gives a ceiling of 1500; a Total of
    ''' 2000 yields EX31 1500, Gravado 500, and PGR2 grows by 500.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Captured amounts take the first non-zero of Cap1, Cap2, Cap3, or 0 when all are
                ' zero; when not captured, Total keeps the value it already had.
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
                Dim mTopeExento As Double
                mTopeExento = CDbl(IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15))
                If .Item("31").Total > mTopeExento Then

                    .Item("EX31").Total = mTopeExento
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)


                    .Item("31").Exento = mTopeExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus for concept 40, fully taxed. The formula result is capped at the daily
    ''' unit times the DNOM day count. Example: Cc rate 600 in a 30-day month with 15 premium days
    ''' gives 300; with UMA_Diario 100 and DNOM 15 the cap is 1500, so 300 stands.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With
            ' AplicaUma is compared with the string "SI"; any other value selects the minimum
            ' wage.
            Dim mTope As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mTopeExento As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' Month length comes from the period's start date, so a period crossing months
            ' prorates by the first month.
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim mDIAS As Double
            Dim DiasOrdinarios As Double
            Dim DiasPremio As Double
            Dim mImporte As Double
            Dim mTopex As Double

            ' The cap mImporte is computed up front but applied only to formula results, never to
            ' a captured Cap1.
            mDIAS = mCONCEPTOS.Item("DNOM").Total
            mImporte = mTope * mDIAS
            With mCONCEPTOS.Item("40")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    ' The key is searched wrapped in commas, so Trab_p_punt needs a leading and
                    ' trailing comma for its first and last entries to match; a listed worker
                    ' leaves concept 40 completely untouched.
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                        Exit Function
                    End If
                    ' When PagoVigencia is "NO", absence days DAUS reduce the premium days; any
                    ' other value ignores absences.
                    If gPARAMS02.PagoVigencia = "NO" Then
                        DiasPremio = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                    Else
                        DiasPremio = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                    End If

                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then

                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then

                    End If
                    DiasOrdinarios = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                    ' Category "C" workers use the Cp/Cc pair, all others Sp/Sc. A "p" rate
                    ' multiplies the summed totals of concepts 01 and 02; a "c" rate is a monthly
                    ' amount prorated per calendar day. If both rates are set or both are zero, no
                    ' branch runs and Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                            .Total = DiasOrdinarios * gPARAMS02.PremioPuntualidadCp
                        ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = (gPARAMS02.PremioPuntualidadCc / DiasMes) * DiasPremio
                        End If
                    ElseIf gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                        .Total = DiasOrdinarios * gPARAMS02.PremioPuntualidadSp
                    ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                        .Total = (gPARAMS02.PremioPuntualidadSc / DiasMes) * DiasPremio
                    End If

                    If .Total >= mImporte Then
                        .Total = mImporte
                    End If
                End If

                ' Concept 40 is never exempt here, so Gravado always equals Total.
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Attendance bonus for concept 41; it follows the same steps as p_40_PremioPuntualidad but
    ''' reads the PremioAsistencia rates and the Trab_p_asis exclusion list.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With
            Dim mTope As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim mTopeExento As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim DiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            Dim mDIAS As Double
            Dim DiasOrdinarios As Double
            Dim DiasPremio As Double
            Dim mImporte As Double
            Dim mTopex As Double

            mDIAS = mCONCEPTOS.Item("DNOM").Total
            mImporte = mTope * mDIAS

            With mCONCEPTOS.Item("41")
                If .Capturado = True Then
                    .Total = .Cap1
                Else
                    ' Same comma-wrapped lookup as in p_40: a listed worker leaves concept 41
                    ' unchanged.
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") <> 0 Then
                        Exit Function
                    End If
                    If gPARAMS02.PagoVigencia = "NO" Then
                        DiasPremio = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total - mCONCEPTOS.Item("DAUS").Total
                    Else
                        DiasPremio = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total
                    End If

                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then

                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then

                    End If
                    DiasOrdinarios = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
                    ' Rate choice mirrors p_40; when neither or both of a pair are set, Total is
                    ' left as it was before the call.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                            .Total = DiasOrdinarios * gPARAMS02.PremioAsistenciaCp
                        ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = (gPARAMS02.PremioAsistenciaCc / DiasMes) * DiasPremio
                        End If
                    ElseIf gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                        .Total = DiasOrdinarios * gPARAMS02.PremioAsistenciaSp
                    ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                        .Total = (gPARAMS02.PremioAsistenciaSc / DiasMes) * DiasPremio
                    End If

                    If .Total >= mImporte Then
                        .Total = mImporte
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Savings fund for concept 42. The exempt part is limited by a monthly ceiling minus what EX42
    ''' has already accumulated this month, and formula results are further capped by SalarioAhorro.
    ''' MOD_CALCULO "F" drops vacation days and, unless the concept is marked IsFiniquito, zeroes
    ''' the concept. The taxed part is assigned to PSGR.Gravado rather than added.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim mFondoAhorro As Double = 0
        Dim mFondoAhorroGravado As Double = 0
        Dim DiasMotosos As Double = 0
        Dim DiasAusencia As Double = 0
        Try
            Dim mFondoAhorroExento As Double
            Dim mDiasFA As Double
            Dim mImporte As Double = 0
            Dim Dvac As Double
            Dim DiasMes As Integer
            Dim DiasAhorro As Double
            Dim SalarioAhorro As Double
            Dim mAFPER As Double

            Dim mCFA As CLS_COLLECTION_CONCEPTOS
            Dim mCANUALES As CLS_COLLECTION_CONCEPTOS
            Dim mPER As CLS_PERIODO = mPERIODO
            Dim mTRAB As CLS_TRABAJADORc = mTRABAJADOR


            mCFA = mCONCEPTOS
            mCANUALES = mANUALES

            ' Despite its name mDiasFA holds a daily money amount, UMA or minimum wage, chosen by
            ' AplicaUma; mAFPER chooses the same way by Exento_UMA and feeds only the exempt
            ' ceiling.
            mDiasFA = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mAFPER = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dvac = mCFA.Item("DVAC").Total + mCFA.Item("DVAA").Total + mCFA.Item("SEPVA").Total

            DiasMes = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            If MOD_CALCULO = "F" Then
                Dvac = 0
            End If

            ' Cap on the fund: daily unit times 30.4 times 10 percent of 13, prorated over 30 days
            ' by paid days. Example: 100 gives 3952 a month, about 131.73 a day, so 15 paid days
            ' cap at about 1976.
            SalarioAhorro = mDiasFA * 30.4 * 10 * 0.13
            SalarioAhorro = (SalarioAhorro / 30) * (mCFA.Item("DNOM").Total + Dvac + mCFA.Item("SEPD").Total + mCFA.Item("DPEND").Total + mCFA.Item("DIASO").Total)
            ' Monthly exempt ceiling: 100 gives 3900, then EX42's monthly accumulation is
            ' subtracted and the result floored at zero, so later runs in the same month get less
            ' exempt room.
            mFondoAhorroExento = (mAFPER * 30 * 10 * 0.13)
            mFondoAhorroExento -= mCANUALES.Item("EX42").AcumuladoMensual
            mFondoAhorroExento = IIf(mFondoAhorroExento <= 0, 0, mFondoAhorroExento)

            DiasAhorro = mPER.Dias

            If mCONCEPTOS.Item("42").Capturado = True Then
                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1

                mFondoAhorro = mCONCEPTOS.Item("42").Total

                ' In finiquito mode a concept not flagged IsFiniquito is zeroed in every Cap field
                ' and uncaptured, so the next calculation treats it as formula-driven.
                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    mFondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = mFondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = mFondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = mFondoAhorro
                    mCONCEPTOS.Item("42").Total = mFondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' The captured path limits only the exempt part, not the amount, by SalarioAhorro.
                If mFondoAhorro > mFondoAhorroExento Then
                    mCFA.Item("42").Exento = mFondoAhorroExento
                Else
                    mCFA.Item("42").Exento = mFondoAhorro
                End If

            Else


                ' Department and position exclusions use the same comma-wrapped search; an
                ' excluded worker leaves concept 42 and PSGR untouched.
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRAB.ClaveDepartamento.Trim & ",") <> 0 Then
                    Exit Function
                End If
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRAB.ClavePuesto.Trim & ",") <> 0 Then
                    Exit Function
                End If

                mImporte = mCFA.Item("DVIG").Total + Dvac + mCFA.Item("SEPD").Total + mCFA.Item("DPEND").Total

                ' Paid days are DVIG plus vacation, DIASC, DPEND and SEPD, minus absences net of
                ' DIASO, floored at zero. Example: DVIG 15, DAUS 2, DIASO 1 and the rest zero
                ' gives 14.
                DiasMotosos = Dvac + mCFA.Item("DIASC").Total + mCFA.Item("DPEND").Total + mCFA.Item("SEPD").Total
                DiasAusencia = mCFA.Item("DAUS").Total - mCFA.Item("DIASO").Total
                mImporte = mCFA.Item("DVIG").Total + DiasMotosos - DiasAusencia


                If mImporte <= 0 Then
                    mImporte = 0
                End If
                Dim mSa As Double
                mSa = (mCFA.Item("01").Total + mCFA.Item("02").Total)

                ' Here the rate pair depends on the first letter of TipoTrabajador ("S" picks
                ' Sp/Sc), unlike p_40 and p_45, which test CategoriaFactor.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then

                    If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                        mFondoAhorro = mSa * gPARAMS02.FondoAhorroSp
                    ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                        mFondoAhorro = (gPARAMS02.FondoAhorroSc / DiasMes) * mImporte
                    End If
                Else

                    If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                        mFondoAhorro = mSa * gPARAMS02.FondoAhorroCp
                    ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                        mFondoAhorro = (gPARAMS02.FondoAhorroCc / DiasMes) * mImporte
                    End If
                End If


                ' Cap1 keeps the day count used for proration, not money.
                mCFA.Item("42").Cap1 = mImporte
                mCFA.Item("42").Total = mFondoAhorro

                If MOD_CALCULO = "F" And mCONCEPTOS.Item("42").IsFiniquito = False Then
                    mFondoAhorro = 0
                    mCONCEPTOS.Item("42").Cap1 = mFondoAhorro
                    mCONCEPTOS.Item("42").Cap2 = mFondoAhorro
                    mCONCEPTOS.Item("42").Cap3 = mFondoAhorro
                    mCONCEPTOS.Item("42").Total = mFondoAhorro
                    mCONCEPTOS.Item("42").Capturado = False
                End If

                ' The SalarioAhorro cap is applied after Total was written at the step above, so
                ' the final assignment below is what stores the capped amount.
                If mFondoAhorro > SalarioAhorro Then mFondoAhorro = SalarioAhorro
                If mFondoAhorro > mFondoAhorroExento Then
                    mCFA.Item("42").Exento = mFondoAhorroExento
                Else
                    mCFA.Item("42").Exento = mFondoAhorro
                End If
            End If

            ' Both paths end here: Total takes the final, possibly capped or zeroed amount, and
            ' PSGR.Gravado is overwritten with the taxed remainder.
            mCFA.Item("42").Total = mFondoAhorro
            mCFA.Item("PSGR").Gravado = mCFA.Item("42").Total - mCFA.Item("42").Exento

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Worker-side savings return for concept 44, fully exempt. It reads concept 42's Total, so it
    ''' needs p_42 to have run first, and it assigns EX44, which p_44A then adds to.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With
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
                    ' A missing balance "54" leaves Total and Exento at their prior values, and
                    ' concept 42's current amount is still added on top.
                    If Not mSALDOS("54") Is Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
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

    ''' <summary>
    ''' Employer-side counterpart of p_44 using balance "54A". It adds its exempt amount to EX44
    ''' instead of assigning, so it must follow p_44 to avoid accumulating onto a stale value.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
            End With
            With mPERIODO
            End With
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
                    If Not mSALDOS("54A") Is Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    ' Concept 42's current amount is added here as well as in p_44, so both
                    ' returns include it.
                    .Total += mCONCEPTOS.Item("42").Total
                    .Exento += mCONCEPTOS.Item("42").Total

                    mCONCEPTOS.Item("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Consolidates the savings returns and concept 28 into 44Z. A captured 44Z with all three Cap
    ''' fields zero keeps its previous Total. Afterwards the Totals of 44, 44A and 28 are zeroed so
    ''' their amounts remain only in 44Z; their Exento values and EX44 are not cleared here, and 44Z
    ''' itself carries no exempt or taxed split.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("44Z").Capturado = True Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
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

    ''' <summary>
    ''' Grocery vouchers for concept 45. The amount is capped by a period limit from the daily unit,
    ''' and the exempt part by 30 daily units minus what EX49 has accumulated this month. Results
    ''' are written only when positive; a zero amount leaves concepts 45, 49 and PSGR as they were.
    ''' </summary>
    Public Function p_45_ValesDespensa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Declared outside the Try so the error message in the Catch can show the worker key.
        Dim mTRAB As CLS_TRABAJADORc = Nothing
        Try
            Dim mPER As CLS_PERIODO = mPERIODO
            mTRAB = mTRABAJADOR
            Dim mCANUALES As CLS_COLLECTION_CONCEPTOS
            mCANUALES = mANUALES

            Dim mDiasActivo As Double
            Dim mFechaInicio As Date
            Dim mSalDiario As Double
            Dim mTope As Double
            Dim mTopeExento As Double

            Dim mDias As Double
            Dim DiasMes As Integer
            Dim ValesDespensa As Double
            Dim ValesDespensaExento As Double
            Dim mDiasRealesTemp As Double
            Dim mDiasEFectivos As Double

            ' Effective days are all paid and vacation counters minus absences net of DIASO. For a
            ' worker hired inside the period this is replaced by calendar days from hiring to
            ' period end, inclusive: hired on the 10th, period ending the 15th gives 6.
            mDiasEFectivos = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DVAA").Total + mCONCEPTOS.Item("SEPVA").Total
            mDiasEFectivos = mDiasEFectivos - (mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIASO").Total)

            If mTRAB.FechaIngreso >= mPER.FechaInicial And mTRAB.FechaIngreso <= mPER.FechaFinal Then
                mDiasEFectivos = DateDiff(DateInterval.Day, mTRAB.FechaIngreso, mPER.FechaFinal) + 1
            End If

            Dim DiasMotosos As Double

            DiasMes = Date.DaysInMonth(Year(mPER.FechaInicial), Month(mPER.FechaInicial))

            mTope = IIf(mCONCEPTOS.Item("45").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            mTopeExento = IIf(mCONCEPTOS.Item("45").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Monthly exempt ceiling, e.g. 100 becomes 3000, reduced by EX49's monthly
            ' accumulation and floored at zero.
            mTopeExento = mTopeExento * 30

            mTopeExento -= mCANUALES.Item("EX49").AcumuladoMensual
            mTopeExento = IIf(mTopeExento <= 0, 0, mTopeExento)

            ' Period cap: daily unit times 30.4, prorated by calendar days of the month over paid
            ' days. Example: 100 in a 30-day month with 15 days gives 1520.
            mSalDiario = mTope * 30.4

            mSalDiario = mSalDiario / DiasMes * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total + mCONCEPTOS.Item("DVAA").Total + mCONCEPTOS.Item("SEPVA").Total)

            ValesDespensa = 0
            Dim mFondoAhorro As Double
            ' The base for the "p" rates is the summed totals of concepts 01 and 02, despite the
            ' variable name.
            mFondoAhorro = mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02").Total
            ' A captured Cap1 is limited only in its exempt part; the mSalDiario cap applies to
            ' formula results alone.
            If mCONCEPTOS.Item("45").Capturado = True Then
                ValesDespensa = mCONCEPTOS.Item("45").Cap1
                If ValesDespensa > mTopeExento Then
                    ValesDespensaExento = mTopeExento
                Else
                    ValesDespensaExento = ValesDespensa
                End If
            Else

                ' Category "C" uses Cp/Cc, others Sp/Sc; with neither or both of a pair set,
                ' ValesDespensa stays 0 and nothing is written.
                If mTRAB.CategoriaFactor.Trim = "C" Then
                    If gPARAMS02.ValesDespensaCp > 0 And gPARAMS02.ValesDespensaCc = 0 Then
                        ValesDespensa = mFondoAhorro * gPARAMS02.ValesDespensaCp
                    ElseIf gPARAMS02.ValesDespensaCp = 0 And gPARAMS02.ValesDespensaCc > 0 Then
                        ValesDespensa = (gPARAMS02.ValesDespensaCc / DiasMes) * mDiasEFectivos
                    End If
                Else

                    If gPARAMS02.ValesDespensaSp > 0 And gPARAMS02.ValesDespensaSc = 0 Then
                        ValesDespensa = mFondoAhorro * gPARAMS02.ValesDespensaSp
                    ElseIf gPARAMS02.ValesDespensaSp = 0 And gPARAMS02.ValesDespensaSc > 0 Then
                        ValesDespensa = (gPARAMS02.ValesDespensaSc / DiasMes) * mDiasEFectivos
                    End If
                End If

                If ValesDespensa > mSalDiario Then ValesDespensa = mSalDiario
                If ValesDespensa > mTopeExento Then
                    ValesDespensaExento = mTopeExento
                Else
                    ValesDespensaExento = ValesDespensa
                End If
            End If

            ' Concept 49 mirrors the exempt amount, and only the taxed remainder is added onto
            ' PSGR.Total, which accumulates across calls.
            If ValesDespensa > 0 Then
                mCONCEPTOS.Item("45").Total = ValesDespensa
                mCONCEPTOS.Item("49").Total = ValesDespensaExento
                mCONCEPTOS.Item("45").Exento = ValesDespensaExento
                mCONCEPTOS.Item("PSGR").Total += mCONCEPTOS.Item("45").Total - mCONCEPTOS.Item("45").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_45_VALES_DESPENSA_ (" & mTRAB.Clave.Trim & "): " & ex.Message)
        End Try
    End Function

End Class
