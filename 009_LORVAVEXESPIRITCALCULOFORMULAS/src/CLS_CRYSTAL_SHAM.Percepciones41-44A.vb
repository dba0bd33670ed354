' Computes one worker's perception concepts for a period: attendance and productivity bonuses, the
' savings-fund contribution with its interest, returns and liquidations. Each routine reads and
' writes concept objects in the shared mCONCEPTOS collection, keyed by code. When a concept is
' marked Capturado, its amount comes from the captured fields Cap1 to Cap3. Otherwise it is
' derived from day-count concepts such as DVIG, DAUS, DPEND and DNOM, from worker keys, and from
' the global gPARAMS02 parameters, so those concepts must already hold this period's values. Most
' routines finish with Gravado = Total − Exento, and several add into accumulators such as PGR1
' and PSGR or copy into mirror concepts, so running a routine twice adds twice. Each routine
' catches its own exceptions and shows a message box, which can leave the collection partly
' updated.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports Espirit_INVERT.CALCULO.FORMULAS.BASE_de_DATOS

Partial Public Class CLS_CRYSTAL_SHAM
    Implements I_FORMULARIO

    ''' <summary>
    ''' Concept 41. A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or zero, and
    ''' is not capped. Otherwise the amount depends on CategoriaFactor and uses paid days = DVIG −
    ''' DAUS + DPEND. The result is then capped at the daily base times DNOM. Example: base 100,
    ''' PremioAsistenciaCp 0.1, DVIG 15, DAUS 2 and DPEND 1 give 100 × 0.1 × 14 = 140, and DNOM 15
    ''' gives a cap of 1500, so 140 stands.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try


            Dim mConcepto As CLS_CONCEPTO

            ' The daily base is the UMA daily value when the concept's AplicaUma flag is "SI", and
            ' SalarioMinimoDf for any other value.
            Dim mSalarioMinimo As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)

            Dim SalarioMinimo As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
            Dim mDNOM As Double = mCONCEPTOS("DNOM").Total
            ' The ceiling for computed totals. When DNOM is zero the ceiling is zero, so the
            ' comparison below turns any computed premium into zero.
            Dim Max As Double = mSalarioMinimo * mDNOM


            mConcepto = mCONCEPTOS("41")
            ' Priority order: Cap1 wins when non-zero, then Cap2, then Cap3. Only when all three
            ' are zero is Total set to zero.
            If mConcepto.Capturado Then
                If mConcepto.Cap1 <> 0 Then
                    mConcepto.Total = mConcepto.Cap1
                ElseIf mConcepto.Cap2 <> 0 Then
                    mConcepto.Total = mConcepto.Cap2
                ElseIf mConcepto.Cap3 <> 0 Then
                    mConcepto.Total = mConcepto.Cap3
                Else
                    mConcepto.Total = 0
                End If
            Else
                ' Category "C": the proportional Cp parameter takes precedence over the fixed Cc
                ' amount. If neither is positive, Total keeps whatever value it already held.
                If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaCp > 0 Then
                        mConcepto.Total = mSalarioMinimo * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                    ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaCc > 0 Then
                        mConcepto.Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaCc
                    End If
                Else
                    ' Other categories: Sc is divided by 15 and paid per paid day, and Sp is the
                    ' proportional fallback. Example: Sc 300 with 14 paid days gives 300 / 15 × 14
                    ' = 280.
                    If LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaSc > 0 Then
                        mConcepto.Total = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                    ElseIf LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaSp > 0 Then
                        mConcepto.Total = mSalarioMinimo * LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total + mCONCEPTOS("DPEND").Total)
                    End If
                End If

                ' The cap applies only on the computed path. The >= test also replaces a total
                ' that equals the cap with that same value.
                If mConcepto.Total >= Max Then
                    mConcepto.Total = Max
                End If

            End If
            ' The whole amount is taxable, whichever path produced it.
            mConcepto.Exento = 0
            mConcepto.Gravado = mConcepto.Total - mConcepto.Exento

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 41A. A captured concept takes Cap2 when it is non-zero, else Cap1. For company "012"
    ''' in a month-end period, a fixed amount is then added according to characters 5 to 7 of the
    ''' trimmed position key. The three code lists do not overlap, so at most one amount is added.
    ''' Example: position "ABCD610X" yields "610" and adds 150. The addition applies on top of a
    ''' captured amount or any preloaded Total.
    ''' </summary>
    Public Function p_41A_PREMIO_ASISTENCIA_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                'Cuando hay captura
                If .Item("41A").Capturado Then
                    If .Item("41A").Cap2 <> 0 Then
                        .Item("41A").Total = .Item("41A").Cap2
                    Else
                        .Item("41A").Total = .Item("41A").Cap1
                    End If
                End If

                If mTRABAJADOR.ClaveCompania.Trim = "012" And mPERIODO.IsMesFin Then

                    ' Mid is 1-based, so Mid(key, 5, 3) is the fifth through seventh characters. A
                    ' key shorter than five characters yields an empty string and matches no code.
                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "605" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "615" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "623" Then
                        .Item("41A").Total += 100
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "610" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "628" Then
                        .Item("41A").Total += 150
                    End If

                    If Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "612" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "613" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "616" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "601" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "607" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 5, 3) = "608" Then
                        .Item("41A").Total += 80
                    End If
                End If

                ' 53E is overwritten with this total, while PGR1 is accumulated into.
                .Item("53E").Total = .Item("41A").Total
                .Item("PGR1").Total += .Item("41A").Total
                .Item("41A").Exento = 0
                .Item("41A").Gravado = .Item("41A").Total - .Item("41A").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41A_PREMIO_ASISTENCIA_A_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Concept 41B. A captured concept takes Cap1. Otherwise, for company "005" with branch "005",
    ''' it copies concept 40B's Cap1. In every other case Total is left as it was, and that value is
    ''' still added to PGR1 and treated as fully taxable.
    ''' </summary>
    Public Function p_41B_ASISTENCIA_PERFECTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                'Cuando hay captura
                If .Item("41B").Capturado Then
                    .Item("41B").Total = .Item("41B").Cap1
                ElseIf mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "005" Then
                    .Item("41B").Total = .Item("40B").Cap1
                End If
                .Item("PGR1").Total += .Item("41B").Total
                .Item("41B").Exento = 0
                .Item("41B").Gravado = .Item("41B").Total - .Item("41B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41B_ASISTENCIA_PERFECTA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41C, mirrored into concept 40B. A captured Cap1 counts days, paid at the daily wage:
    ''' Cap1 2 with SueldoDiario 400 gives 800. Without a capture, only the listed company,
    ''' category, worker types and departments qualify. They receive one daily wage, which is
    ''' dropped to zero by any absence not offset by DIASO or by any DIASR days.
    ''' </summary>
    Public Function p_41C_PREMIO_ASISTENCIA_CC_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                'Cuando hay captura
                If .Item("41C").Capturado Then
                    .Item("41C").Total = .Item("41C").Cap1 * mTRABAJADOR.SueldoDiario

                    'prima dominical

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                ElseIf mTRABAJADOR.ClaveCompania.Trim = "002" And mTRABAJADOR.CategoriaFactor = "S" And (mTRABAJADOR.TipoTrabajador.Trim = "SNA" Or mTRABAJADOR.TipoTrabajador.Trim = "SPA") And (mTRABAJADOR.ClaveDepartamento.Trim = "304" Or mTRABAJADOR.ClaveDepartamento.Trim = "1022") Then

                    .Item("41C").Total = mTRABAJADOR.SueldoDiario

                    ' Example: DAUS 2 with DIASO 2 keeps the bonus if DIASR is 0, but DAUS 2 with
                    ' DIASO 1, or any non-zero DIASR, zeroes it.
                    If (.Item("DAUS").Total - .Item("DIASO").Total <> 0) Or Not (.Item("DIASR").Total = 0) Then
                        .Item("41C").Total = 0
                    End If

                    .Item("40B").Total = .Item("41C").Total
                    .Item("40B").Exento = 0
                    .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

                End If
                ' PGR1 receives the 41C total even when neither branch ran, in which case it adds
                ' the preloaded value.
                .Item("PGR1").Total += .Item("41C").Total
                .Item("41C").Exento = 0
                .Item("41C").Gravado = .Item("41C").Total - .Item("41C").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_41C_PREMIO_ASISTENCIA_CC_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 41D. Only a capture changes Total, taking Cap1. The resulting total, captured or
    ''' preloaded, is added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_41D_PREMIO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                'Cuando hay captura
                If .Item("41D").Capturado Then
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
    ''' Concept 41E follows the same rule as 41D: Cap1 when captured, otherwise the preloaded Total,
    ''' added to PGR1 and fully taxable.
    ''' </summary>
    Public Function p_41E_PRODUCTIVIDAD_VENTAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS

                'Cuando hay captura
                If .Item("41E").Capturado Then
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


    ''' <summary>
    ''' Savings-fund contribution, concept 42, with its exempt mirror EX42. MOD_CALCULO "F" ignores
    ''' vacation days and zeroes the concept unless it is flagged IsFiniquito. A captured amount is
    ''' taken whole as exempt. A computed amount is limited by a prorated ceiling and split into
    ''' exempt and taxable parts against an exempt limit net of the monthly accumulated EX42.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO,
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)

        Try
            With mPERIODO

                Dim SMGSMADF As Double 'Salario Minimo general justo para cubrir las necesidades minimas en su vida
                Dim FAhorroGravado As Double 'Gravado
                Dim FAhorroExento As Double 'Exento

                Dim VACACIONES As Double

                Dim mDIAS As Double
                Dim mVACACIONES As Double = 0
                Dim mAUSENCIAS As Double = 0


                Dim mPorcAplicar As Double 'Solo lleva un porcenttaje que se pacto
                Dim mSMGSMADFUMA As Double

                With mTRABAJADOR
                    ' The taxable ceiling base follows the AplicaUma text flag. The exempt base
                    ' follows the Exento_UMA value instead, so the two can differ.
                    SMGSMADF = IIf(mCONCEPTOS("42").AplicaUma = "SI", LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    mSMGSMADFUMA = IIf(mCONCEPTOS("42").Exento_UMA, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)
                    VACACIONES = mCONCEPTOS("DVAC").Total
                    If MOD_CALCULO = "F" Then
                        VACACIONES = 0
                    End If
                    ' Monthly ceiling = base × 30 × 10 × 0.13, which is 39 daily bases, prorated
                    ' over the period's days. Example: base 100 gives 3900, and 15 counted days
                    ' give 3900 / 30 × 15 = 1950.
                    FAhorroGravado = SMGSMADF * 30 * 10 * 0.13
                    FAhorroGravado = FAhorroGravado / 30 * (mCONCEPTOS("DNOM").Total + VACACIONES + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("DIASO").Total)
                    ' The exempt limit uses the same formula, minus the EX42 already accumulated
                    ' in the month, floored at zero. Example: 3900 − 3000 = 900, while an
                    ' accumulated 4000 gives 0.
                    FAhorroExento = mSMGSMADFUMA * 30 * 10 * 0.13
                    FAhorroExento = FAhorroExento - mANUALES("EX42").AcumuladoMensual
                    FAhorroExento = IIf(FAhorroExento <= 0, 0, FAhorroExento)

                    mDIAS = mPERIODO.Dias


                    Dim Mimporte As Double = 0
                    Dim Monto As Double = 0

                    ' Captured path: Total is Cap1 or zero, and the full amount becomes Exento
                    ' with no ceiling or exempt limit applied.
                    If mCONCEPTOS("42").Capturado Then
                        If mCONCEPTOS("42").Cap1 <> 0 Then
                            mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                            Monto = mCONCEPTOS("42").Total
                        Else
                            Monto = 0
                            mCONCEPTOS("42").Total = Monto
                        End If
                        ' In a settlement calculation for a concept not flagged IsFiniquito, all
                        ' captures are cleared and Capturado is reset, so later steps treat 42 as
                        ' not captured.
                        If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                            Monto = 0
                            mCONCEPTOS("42").Cap1 = Monto
                            mCONCEPTOS("42").Cap2 = Monto
                            mCONCEPTOS("42").Cap3 = Monto
                            mCONCEPTOS("42").Total = Monto
                            mCONCEPTOS("42").Capturado = False
                        End If
                        mCONCEPTOS("42").Exento = Monto
                    Else
                        ' Both lists are matched as comma-wrapped keys, so they need leading and
                        ' trailing commas: ",304,1022," matches department "304" but not "30". A
                        ' match exits at once, leaving 42 untouched and skipping PSGR, the payroll
                        ' type 6 reset and the company "001" adjustment.
                        If InStr(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") <> 0 Then Exit Function
                        If InStr(LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") <> 0 Then Exit Function

                        Mimporte = mCONCEPTOS("DVIG").Total + VACACIONES + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total

                        ' Counted days = DVIG + vacation and compensated days − absences not
                        ' offset by DIASO, floored at zero. Example: DVIG 15, DIASC 1 and DAUS 3
                        ' with DIASO 1 give 15 + 1 − 2 = 14.
                        mVACACIONES = VACACIONES + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total

                        mAUSENCIAS = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total

                        mDIAS = mCONCEPTOS("DVIG").Total + mVACACIONES - mAUSENCIAS

                        If mDIAS <= 0 Then mDIAS = 0
                        ' Worker types starting with "S" use the FondoAhorroSp percentage, and all
                        ' others use FondoAhorroCp. Example: wage 500, 14 days and 0.13 give 910.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            mPorcAplicar = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroSp
                        Else
                            mPorcAplicar = LORVAVEX.ESPIRIT.MOD_GLOBAL.gPARAMS02.FondoAhorroCp
                        End If

                        Monto = mTRABAJADOR.SueldoDiario * mDIAS * mPorcAplicar


                        ' Cap1 records the counted days on the computed path.
                        mCONCEPTOS("42").Cap1 = mDIAS
                        mCONCEPTOS("42").Total = Monto

                        If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito = False Then
                            Monto = 0
                            mCONCEPTOS("42").Cap1 = Monto
                            mCONCEPTOS("42").Cap2 = Monto
                            mCONCEPTOS("42").Cap3 = Monto
                            mCONCEPTOS("42").Total = Monto
                            mCONCEPTOS("42").Capturado = False
                        End If

                        ' The contribution is limited to the prorated ceiling, and the exempt part
                        ' is the smaller of that amount and the exempt limit. Example: 910 is
                        ' under 1950, and an exempt limit of 900 gives Exento 900 and Gravado 10.
                        If Monto > FAhorroGravado Then
                            Monto = FAhorroGravado
                        End If

                        If Monto > FAhorroExento Then
                            mCONCEPTOS("42").Exento = FAhorroExento
                        Else
                            mCONCEPTOS("42").Exento = Monto
                        End If
                    End If
                    ' Total is set to the final Monto. On the computed path this replaces the
                    ' uncapped amount stored above.
                    mCONCEPTOS("42").Total = Monto
                    mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
                    mCONCEPTOS("42").Gravado = mCONCEPTOS("42").Total - mCONCEPTOS("42").Exento

                    ' PSGR accumulates only the taxable part, Total − EX42.
                    mCONCEPTOS("PSGR").Total += (mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total)

                    ' Payroll type 6 clears 42 and EX42 at the end. The PSGR addition made above
                    ' is not reversed.
                    If mPERIODO.TipoNomina = 6 Then
                        mCONCEPTOS("42").Total = 0
                        mCONCEPTOS("EX42").Total = 0
                        mCONCEPTOS("42").Exento = 0
                        mCONCEPTOS("42").Gravado = 0
                    End If

                    ' Company "001": the worker's row in gdtDATOsEXTRAS is found by key, with
                    ' single quotes doubled for the Select filter. A missing row or a DBNull
                    ' COMP_EJECUTIVA counts as false. When the flag is set and concept 13 is
                    ' positive, the 42 total is deducted from 13, which then becomes fully
                    ' taxable: 5000 − 910 = 4090.
                    If .ClaveCompania.Trim = "001" Then
                        Dim TmpTABLA() As DataRow
                        Dim COMP_EJECUTIVA As Boolean
                        TmpTABLA = MOD_TABLAS.gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & .Clave.Trim.Replace("'", "''") & "'")
                        COMP_EJECUTIVA = False
                        If TmpTABLA.Length > 0 Then
                            COMP_EJECUTIVA = IIf(Not IsDBNull(TmpTABLA(0)("COMP_EJECUTIVA")), TmpTABLA(0)("COMP_EJECUTIVA"), False)
                        End If
                        If COMP_EJECUTIVA Then
                            If mCONCEPTOS("13").Total > 0 Then
                                mCONCEPTOS("13").Total -= mCONCEPTOS("42").Total
                                mCONCEPTOS("13").Exento = 0
                                mCONCEPTOS("13").Gravado = mCONCEPTOS("13").Total - mCONCEPTOS("13").Exento
                            End If
                        End If
                    End If
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
            Exit Function
        End Try

    End Function

    ''' <summary>
    ''' Concept 42A. A captured concept takes the first non-zero of Cap1, Cap2 and Cap3, or zero;
    ''' otherwise Total is unchanged. Exento and Gravado are both set to zero whatever the total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                               ByVal mPERIODO As CLS_PERIODO,
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                               ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS


                Dim mConcepto As CLS_CONCEPTO

                mConcepto = mCONCEPTOS("42A")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If

                End If
                mConcepto.Exento = 0
                mConcepto.Gravado = 0


            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 43 with only three parameters. A captured concept takes Cap1, and the total is added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                'Cuando hay captura
                If .Item("43").Capturado Then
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

    ''' <summary>
    ''' Concept 44. A captured concept takes the first non-zero of Cap1, Cap2 and Cap3. Otherwise
    ''' the amount is the balance of saldo "54". The result is fully exempt and copied to EX44.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                Dim mConcepto As CLS_CONCEPTO

                mConcepto = mCONCEPTOS("44")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                Else
                    ' When mSALDOS has no "54" entry, Total keeps its prior value, and that value
                    ' still flows into EX44.
                    If mSALDOS("54") IsNot Nothing Then mConcepto.Total = mSALDOS("54").Saldo
                End If
                .Item("EX44").Total = mConcepto.Total
                mConcepto.Exento = mConcepto.Total
                mConcepto.Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 44A mirrors concept 44, using balance "54A" and mirror EX44A. A missing balance
    ''' leaves Total unchanged, and the whole amount is exempt.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS

                Dim mConcepto As CLS_CONCEPTO

                mConcepto = mCONCEPTOS("44A")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                Else
                    If mSALDOS("54A") IsNot Nothing Then mConcepto.Total = mSALDOS("54A").Saldo
                End If
                .Item("EX44A").Total = mConcepto.Total
                mConcepto.Exento = mConcepto.Total
                mConcepto.Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes concept 43, the same concept that p_43_ValesGasolina_ writes. Without a capture,
    ''' Total = concept 54's annual accumulation − half of concept 71's total: 12000 − 2000 / 2 =
    ''' 11000. Exento, Gravado and PGR1 are not touched here.
    ''' </summary>
    Public Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                         ByVal mPERIODO As CLS_PERIODO,
                                                         ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                         ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS


                Dim mConcepto As CLS_CONCEPTO

                mConcepto = mCONCEPTOS("43")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                Else
                    mConcepto.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 43A applies the same rule as the worker liquidation: the first non-zero capture,
    ''' otherwise concept 54's annual accumulation minus half of concept 71's total. Exento and
    ''' Gravado are left as they were.
    ''' </summary>
    Public Function p_43A_LiquidacionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                       ByVal mPERIODO As CLS_PERIODO,
                                                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                Dim mConcepto As CLS_CONCEPTO

                mConcepto = mCONCEPTOS("43A")
                If mConcepto.Capturado Then
                    If mConcepto.Cap1 <> 0 Then
                        mConcepto.Total = mConcepto.Cap1
                    ElseIf mConcepto.Cap2 <> 0 Then
                        mConcepto.Total = mConcepto.Cap2
                    ElseIf mConcepto.Cap3 <> 0 Then
                        mConcepto.Total = mConcepto.Cap3
                    Else
                        mConcepto.Total = 0
                    End If
                Else
                    mConcepto.Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_43A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function


End Class
