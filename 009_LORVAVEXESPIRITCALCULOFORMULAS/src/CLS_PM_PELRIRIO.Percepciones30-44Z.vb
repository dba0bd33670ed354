' Computes payroll perceptions 30 through 44Z for one worker. Each method reads captured values,
' salary data, global parameters in gPARAMS02 and day-count concepts, then writes Total, Exento
' and Gravado back into entries of mCONCEPTOS instead of returning a value. Exempt parts go to
' matching EX entries. Taxable remainders are added with += to PGR2 (concepts 30 and 31) and PSGR
' (42), so those accumulators must already hold their starting value. Concept 42's total feeds 44
' and 44A; 44 assigns EX44 and 44A adds to it, so 44 runs before 44A, and 44Z, which sums and then
' zeroes 44, 44A and 28, runs after both.
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_PM_PELRIRIO : Implements I_FORMULARIO

    ''' <summary>
    ''' Year-end bonus (concept 30): sets its total, then splits it into an exempt part capped at 30
    ''' days of UMA or minimum wage, net of what was already exempted this year, and a taxed part.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) '
        Try
            Dim exentoUMA As Double
            If mCONCEPTOS.Item("30").Capturado Then
                ' When captured, Cap1 is a number of days paid at the daily salary and Cap2 is a
                ' fixed amount. Cap1 wins when both are nonzero, and if both are zero the total is
                ' zero.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS("30").Total = 0
                End If
            Else
                ' When not captured, Cap1 is still read as days, so a zero Cap1 gives a zero
                ' total.
                mCONCEPTOS("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The Exento_UMA flag picks the daily base. If UMA_Diario were 100, the yearly cap
            ' would be 3000.
            exentoUMA = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            ' The cap and the annual accumulated EX30 are compared as strings. Equal text means
            ' the allowance is used up; otherwise the accumulated amount is subtracted, e.g. 3000
            ' - 1000 leaves 2000.
            If CStr(exentoUMA) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                exentoUMA = 0
            Else
                exentoUMA = exentoUMA - mANUALES.Item("EX30").AcumuladoAnual
            End If
            ' Floors the remaining allowance at zero when earlier payments already exceeded the
            ' cap.
            exentoUMA = IIf(exentoUMA <= 0, 0, exentoUMA)

            With mCONCEPTOS
                ' Worked case: total 5000 with 2000 allowance gives EX30 = 2000, Gravado = 3000
                ' and adds 3000 to PGR2. A total of 1500 would be fully exempt and add 0 to PGR2.
                If .Item("30").Total > exentoUMA Then
                    .Item("EX30").Total = exentoUMA
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = exentoUMA
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            Call MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Profit-sharing payment (concept 31): exempt up to 15 days of UMA or minimum wage for this
    ''' payment, with no annual accumulated amount taken off.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '
        Try
            With mCONCEPTOS
                ' Takes the first nonzero of Cap1, Cap2, Cap3. If the concept is not captured,
                ' Total is left as it already stands.
                If .Item("31").Capturado Then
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
            End With

            Dim exentoUMA As Double
            exentoUMA = IIf(mCONCEPTOS.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

            With mCONCEPTOS
                ' Same split as concept 30: the exempt part goes to EX31 and the excess is added
                ' to PGR2. If UMA_Diario were 100, a total of 2000 gives 1500 exempt and 500
                ' taxed.
                If .Item("31").Total > exentoUMA Then
                    .Item("EX31").Total = exentoUMA
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = exentoUMA
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            Call MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Punctuality bonus (concept 40): either a captured amount or a rate-based amount, capped at
    ''' the base wage times the DNOM days and always fully taxed.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'BONO PUNTUALIDAD
        Try
            Dim mDAYS As Integer
            Dim diasMes As Double
            Dim DistUMA As Double
            Dim especialUMA As Double
            Dim amout As Double
            Dim mDIAS_SEGURO As Double
            Dim amountdif As Double
            ' Cap base: UMA when AplicaUma is "SI", otherwise the minimum wage. With a base of 100
            ' and DNOM 15, the bonus cannot exceed 1500.
            DistUMA = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            especialUMA = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The month length comes from the period's start date and is used to prorate the fixed
            ' monthly bonus.
            mDAYS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            With mCONCEPTOS
                diasMes = .Item("DNOM").Total
                amout = DistUMA * diasMes
            End With
            With mCONCEPTOS("40")
                If .Capturado Then
                    ' A captured value skips the exclusion list, the formula and the cap.
                    .Total = .Cap1
                Else
                    ' The worker key is searched as ",key," inside the comma-separated exclusion
                    ' list. A match exits before Exento and Gravado are written, so the concept
                    ' keeps its previous values.
                    If InStr(gPARAMS02.Trab_p_punt, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                    '------------------------------------------------------------------------------------------------
                    If gPARAMS02.PagoVigencia = "NO" Then
                        ' Insured days combine current, SEPD and DPEND days. Absences (DAUS) are
                        ' subtracted only when PagoVigencia is "NO".
                        mDIAS_SEGURO = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        mDIAS_SEGURO = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If

                    '------------------------------------OAXACA

                    Dim mdias As Double
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        mdias = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        mdias = 7
                    End If
                    Dim ASISTENCIA As Double
                    ' The attendance base is the sum of concepts 01 and 02 totals.
                    ASISTENCIA = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                    ' Category "C" workers use the Cp/Cc parameters and all others use Sp/Sc. The
                    ' percentage form applies when only the p rate is set; the fixed monthly form
                    ' applies when only the c amount is set. If both or neither are set, Total
                    ' keeps its prior value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 And gPARAMS02.PremioPuntualidadCc = 0 Then
                            .Total = ASISTENCIA * gPARAMS02.PremioPuntualidadCp
                        ElseIf gPARAMS02.PremioPuntualidadCp = 0 And gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' Worked case: 600 per month in a 30-day month with 15 insured days
                            ' gives 600 / 30 * 15 = 300.
                            .Total = gPARAMS02.PremioPuntualidadCc / mDAYS * mDIAS_SEGURO
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 And gPARAMS02.PremioPuntualidadSc = 0 Then
                            .Total = ASISTENCIA * gPARAMS02.PremioPuntualidadSp
                        ElseIf gPARAMS02.PremioPuntualidadSp = 0 And gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadSc / mDAYS * mDIAS_SEGURO
                        End If

                    End If

                    ' The cap also applies when the total exactly equals it, which gives the same
                    ' amount.
                    If .Total >= amout Then
                        .Total = amout
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            Call MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Attendance bonus (concept 41): the same logic as concept 40, using the Trab_p_asis exclusion
    ''' list and the PremioAsistencia parameters.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mDAYS As Integer
            Dim diasMes As Double
            Dim DistUMA As Double
            Dim especialUMA As Double
            Dim amout As Double
            Dim mDIAS_SEGURO As Double
            Dim amountdif As Double
            DistUMA = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            especialUMA = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            mDAYS = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
            With mCONCEPTOS
                diasMes = .Item("DNOM").Total
                amout = DistUMA * diasMes
            End With
            With mCONCEPTOS("41")
                If .Capturado Then
                    .Total = .Cap1
                Else
                    ' An excluded worker exits here with Exento and Gravado untouched.
                    If InStr(gPARAMS02.Trab_p_asis, "," & mTRABAJADOR.Clave.Trim & ",") Then Exit Function
                    '------------------------------------------------------------------------------------------------
                    If gPARAMS02.PagoVigencia = "NO" Then
                        mDIAS_SEGURO = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total - mCONCEPTOS("DAUS").Total
                    Else
                        mDIAS_SEGURO = mCONCEPTOS("DVIG").Total + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                    End If

                    '------------------------------------OAXACA

                    Dim mdias As Double
                    If Mid(mPERIODO.Categoria, 1, 1) = "Q" Then
                        mdias = 15
                    ElseIf Mid(mPERIODO.Categoria, 1, 1) = "S" Then
                        mdias = 7
                    End If
                    Dim ASISTENCIA As Double
                    ASISTENCIA = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                    ' Parameter choice and proration work as in concept 40. For example, 400 per
                    ' month, 31-day month and 31 insured days gives 400.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 And gPARAMS02.PremioAsistenciaCc = 0 Then
                            .Total = ASISTENCIA * gPARAMS02.PremioAsistenciaCp
                        ElseIf gPARAMS02.PremioAsistenciaCp = 0 And gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc / mDAYS * mDIAS_SEGURO
                        End If
                    Else
                        If gPARAMS02.PremioAsistenciaSp > 0 And gPARAMS02.PremioAsistenciaSc = 0 Then
                            .Total = ASISTENCIA * gPARAMS02.PremioAsistenciaSp
                        ElseIf gPARAMS02.PremioAsistenciaSp = 0 And gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / mDAYS * mDIAS_SEGURO
                        End If

                    End If

                    ' Caps at the base wage times DNOM. The result is then fully taxed.
                    If .Total >= amout Then
                        .Total = amout
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            Call MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund contribution (concept 42): computes the amount, caps it by a prorated limit,
    ''' and splits it into exempt and taxed parts. MOD_CALCULO "F" marks a settlement run.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String)
        Dim Imss As Double
        Try

            Dim INFONAVIT As Double
            Dim FONACOT As Double
            Dim TOTAL_INFONAVIT_FONACOT As Double
            TOTAL_INFONAVIT_FONACOT = 0
            INFONAVIT = 0
            FONACOT = 0

            Dim mPERIODOa As CLS_PERIODO
            Dim mTRABAJADORa As CLS_TRABAJADORc
            Dim mCONCEPTOSa As CLS_COLLECTION_CONCEPTOS
            Dim mANUALESa As CLS_COLLECTION_CONCEPTOS
            Dim DistUMA As Double
            Dim especialUMA As Double
            Dim amout As Double
            Dim diasMes As Double
            Dim DIASt As Double
            Dim TOTALDIAS As Double
            Dim dias As Integer
            Dim dias_laborados As Double
            Dim Dias_nomina As Double
            Dim Dias_seginfo As Double
            Dim Dias_aus As Double
            mPERIODOa = mPERIODO
            mTRABAJADORa = mTRABAJADOR
            mCONCEPTOSa = mCONCEPTOS
            mANUALESa = mANUALES
            DistUMA = IIf(mCONCEPTOS("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' The exempt base uses the Exento_UMA flag, while the prorating base at 247 uses
            ' AplicaUma, so the two limits can rest on different daily amounts.
            especialUMA = IIf(mCONCEPTOS("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            ' Vacation days (DVAC, DVAA, SEPVA) are added to the day counts below but are ignored
            ' in a settlement run.
            Dias_nomina = mCONCEPTOS("DVAC").Total + mCONCEPTOS("DVAA").Total + mCONCEPTOS("SEPVA").Total
            dias = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

            If MOD_CALCULO = "F" Then
                Dias_nomina = 0
            End If
            ' Monthly limit is 13% of ten times the base over 30.4 days. Base 100 gives 3952, then
            ' 3952 / 30 * 15 days is about 1976 for the period.
            diasMes = DistUMA * 30.4 * 10 * 0.13
            diasMes = diasMes / 30 * (mCONCEPTOS.Item("DNOM").Total + Dias_nomina + mCONCEPTOS.Item("SEPD").Total + mCONCEPTOS.Item("DPEND").Total + mCONCEPTOS.Item("DIASO").Total)
            ' Exempt limit uses 30 days: base 100 gives 3900, minus EX42 already accumulated this
            ' month, floored at zero.
            amout = especialUMA * 30 * 10 * 0.13
            amout = amout - mANUALES.Item("EX42").AcumuladoMensual 'esta linea inf se agrego para prestaciones
            amout = IIf(amout <= 0, 0, amout)  'se cambio lo pago antes de la resta de arriba


            TOTALDIAS = mPERIODO.Dias


            '-----------------------------------------------------------------------------------------------
            '---------- REGISTRO MANUAL ----------
            'Aqui se verifica si fue capturado manualmente 
            '-------------------------------------

            Imss = 0

            ' Captured path: Cap1 is the amount and is not capped by the monthly limit, only split
            ' by the exempt limit.
            If mCONCEPTOS("42").Capturado Then

                mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                Imss = mCONCEPTOS("42").Total


                ' In a settlement run, a concept not flagged IsFiniquito is zeroed across all
                ' captures and marked as not captured, so it is not carried as a manual entry.
                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito <> True Then

                    Imss = 0

                    mCONCEPTOS("42").Cap1 = Imss
                    mCONCEPTOS("42").Cap2 = Imss
                    mCONCEPTOS("42").Cap3 = Imss
                    mCONCEPTOS("42").Total = Imss
                    mCONCEPTOS("42").Capturado = False

                End If

                '----------------------------------------------------------------------------------------
                If Imss > amout Then
                    mCONCEPTOS("42").Exento = amout
                Else
                    mCONCEPTOS("42").Exento = Imss
                End If
            Else
                '-----------------------------------------------------------------------------------------------
                If InStr(gPARAMS02.NoPagaFondoDepto, "," & mTRABAJADOR.ClaveDepartamento.Trim & ",") Then Exit Function
                If InStr(gPARAMS02.NoPagaFondoPuesto, "," & mTRABAJADOR.ClavePuesto.Trim & ",") Then Exit Function

                '-----------------------------------------------------------------------------------------------------------------------

                dias_laborados = mCONCEPTOS("DVIG").Total + dias_nomina + mCONCEPTOS("SEPD").Total + mCONCEPTOS("DPEND").Total
                ' The paid-day count gathers vacation, DIASC, DPEND and SEPD days.
                dias_seginfo = dias_nomina + mCONCEPTOS("DIASC").Total + mCONCEPTOS("DPEND").Total + mCONCEPTOS("SEPD").Total 'DEBE INCLUIR DIAS DE VACACIONES DISFRUTADAS Y APLICADAS
                ' Absences are reduced by DIASO days before being taken off.
                Dias_aus = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIASO").Total
                ' Worked case: DVIG 10, seginfo 5, DAUS 2, DIASO 0 gives 13 days, floored at zero.
                dias_laborados = mCONCEPTOS("DVIG").Total + dias_seginfo - Dias_aus
                dias_laborados = IIf(dias_laborados <= 0, 0, dias_laborados)

                TOTALDIAS = dias
                DIASt = dias_laborados

                Dim SueldoMensual As Double
                SueldoMensual = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total

                ' The first letter "S" of TipoTrabajador selects the Sp/Sc parameters and anything
                ' else selects Cp/Cc. The percentage applies to concepts 01 + 02; the fixed
                ' monthly amount is prorated by days worked over the month length.
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    If gPARAMS02.FondoAhorroSp > 0 And gPARAMS02.FondoAhorroSc = 0 Then
                        Imss = SueldoMensual * gPARAMS02.FondoAhorroSp
                    ElseIf gPARAMS02.FondoAhorroSp = 0 And gPARAMS02.FondoAhorroSc > 0 Then
                        Imss = gPARAMS02.FondoAhorroSc / dias * DIASt
                    End If
                Else
                    If gPARAMS02.FondoAhorroCp > 0 And gPARAMS02.FondoAhorroCc = 0 Then
                        Imss = SueldoMensual * gPARAMS02.FondoAhorroCp
                    ElseIf gPARAMS02.FondoAhorroCp = 0 And gPARAMS02.FondoAhorroCc > 0 Then
                        Imss = gPARAMS02.FondoAhorroCc / dias * DIASt
                    End If
                End If

                ' Cap1 records the days used rather than an amount.
                mCONCEPTOS("42").Cap1 = DIASt

                ' This total is provisional; it is overwritten at 360 after the cap.
                mCONCEPTOS("42").Total = Imss

                If MOD_CALCULO = "F" And mCONCEPTOS("42").IsFiniquito <> True Then
                    Imss = 0

                    mCONCEPTOS("42").Cap1 = Imss
                    mCONCEPTOS("42").Cap2 = Imss
                    mCONCEPTOS("42").Cap3 = Imss
                    mCONCEPTOS("42").Total = Imss
                    mCONCEPTOS("42").Capturado = False

                End If


                '---------------------------------------------------------------------
                If Imss > diasMes Then
                    ' Limits the contribution to the prorated monthly limit computed at 257.
                    Imss = diasMes
                End If

                ' The exempt part is the smaller of the contribution and the remaining monthly
                ' exempt limit.
                If Imss > amout Then
                    mCONCEPTOS("42").Exento = amout
                Else
                    mCONCEPTOS("42").Exento = Imss
                End If

            End If


            ' Final totals are written on both paths. The taxed remainder, Total - EX42, is added
            ' to PSGR, e.g. 1976 with 1500 exempt adds 476.
            mCONCEPTOS("42").Total = Imss
            mCONCEPTOS("EX42").Total = mCONCEPTOS("42").Exento
            mCONCEPTOS("PSGR").Total += mCONCEPTOS("42").Total - mCONCEPTOS("EX42").Total

        Catch ex As Exception
            Call MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund payout, worker side (concept 44): fully exempt, either captured or built from
    ''' the balance under key 54 plus this period's concept 42.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'LIQUIDACION FONDO AHORRO TRABAJADOR
        Try
            With mCONCEPTOS("44")
                ' A captured payout takes the first nonzero Cap, sets EX44 by assignment and exits
                ' before the balance logic.
                If .Capturado Then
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
                    mCONCEPTOS("EX44").Total = .Exento
                    Exit Function
                Else
                    ' Without a balance entry 54, the existing Total and Exento are kept and
                    ' concept 42 is added on top of them.
                    If mSALDOS("54") IsNot Nothing Then
                        .Total = mSALDOS("54").Saldo
                        .Exento = mSALDOS("54").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    ' Assigning EX44 here discards any earlier value, which is why 44A, which adds
                    ' to it, comes after.
                    mCONCEPTOS("EX44").Total = .Exento
                End If
            End With

        Catch ex As Exception
            Call MessageBox.Show("p_44_LiquidacionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Savings fund payout, company side (concept 44A): mirrors concept 44 using balance key 54A,
    ''' and also adds this period's concept 42.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) 'LIQ. FONDO AHORRO EMPRESA
        Try
            With mCONCEPTOS("44A")
                If .Capturado Then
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
                    ' Adds to EX44 so the exempt total covers both worker and company payouts.
                    mCONCEPTOS("EX44").Total += .Exento
                    Exit Function
                Else
                    If mSALDOS("54A") IsNot Nothing Then
                        .Total = mSALDOS("54A").Saldo
                        .Exento = mSALDOS("54A").Saldo
                    End If
                    .Total += mCONCEPTOS("42").Total
                    .Exento += mCONCEPTOS("42").Total
                    mCONCEPTOS("EX44").Total += .Exento
                End If
            End With

        Catch ex As Exception
            Call MessageBox.Show("p_44A_LiquidacionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Combined savings fund payout (concept 44Z): merges 44, 44A and 28 into one total, then
    ''' clears them.
    ''' </summary>
    Public Function p_44Z_LIQFAEMPTRAB_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) '
        Try
            With mCONCEPTOS
                ' Takes the first nonzero Cap. If all three are zero, Total keeps its prior value.
                If .Item("44Z").Capturado Then
                    If .Item("44Z").Cap1 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap1
                    ElseIf .Item("44Z").Cap2 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap2
                    ElseIf .Item("44Z").Cap3 <> 0 Then
                        .Item("44Z").Total = .Item("44Z").Cap3
                    End If
                Else
                    ' Worked case: 44 = 1000, 44A = 1000 and 28 = 200 gives 2200.
                    .Item("44Z").Total = .Item("44").Total + .Item("44A").Total + .Item("28").Total
                End If
                ' Zeroing the source totals keeps the amount from being counted twice. 44Z itself
                ' is left with zero Exento and Gravado, while EX44 keeps its value.
                .Item("44").Total = 0
                .Item("44A").Total = 0
                .Item("28").Total = 0
                .Item("44Z").Exento = 0
                .Item("44Z").Gravado = 0
            End With

        Catch ex As Exception
            Call MessageBox.Show("p_44Z_LIQFAEMPTRAB_ : " & ex.Message)
        End Try
    End Function

End Class
