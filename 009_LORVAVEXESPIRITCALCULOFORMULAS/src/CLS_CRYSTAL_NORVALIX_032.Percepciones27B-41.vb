' Computes one worker's payroll perception concepts for a period. Each method either takes a
' captured amount (Capturado with Cap1 to Cap3) or derives one from the worker, the period and the
' global parameters in gPARAMS02. It stores that amount as the concept's Total in the shared
' mCONCEPTOS collection and splits it into Exento and Gravado. Several methods also add into the
' running accumulators PGR1 or PGR2 with +=, so each should run once per calculation. Some read
' day counts (DNOM, DPEND, DVIG, DAUS, DIAST) that must already be set, and the year-end bonus
' methods also read the annual collection or dbTIPOSINTEGRACION.
Option Strict Off

Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports LORVAVEX.ZALBENO.MOD_GLOBAL


Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Partial Public Class CLS_CRYSTAL_NORVALIX_032
Implements I_FORMULARIO


    ''' <summary>
    ''' Fully taxable captured concept. When 27B is not captured, Total is not reset, so it keeps
    ''' whatever value the collection already held and that value still goes into PGR1.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                ' PGR1 is shared by many methods and only ever grows here, so calling this method
                ' twice in one run counts the amount twice.
                .Item("PGR1").Total += .Item("27B").Total

                '--- 1988   Como siempre ha sido exento
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As System.Exception
            ' The exception is swallowed after the message, so the caller sees no failure and gets
            ' Nothing back. Any concept fields written before the error keep their values.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as 27B, except that Total is zeroed first. An uncaptured concept therefore
    ''' always contributes 0 to PGR1 instead of a leftover value.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Resetting first makes the result depend only on this run's capture.
                .Item("27D").Total = 0

                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total

                '--- 1988   Como siempre ha sido exento
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same zero, capture, accumulate and fully-taxable pattern, applied to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("27E").Total = 0

                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total

                '--- 1988   Como siempre ha sido exento
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("28").Total = 0

                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total

                '--- 1988   Como siempre ha sido exento
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern, applied to concept 29. p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and
    ''' adds it to PGR1, so running both would add it twice.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29").Total = 0

                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total

                '--- 1988   Como siempre ha sido exento
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same pattern, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29B").Total = 0

                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total

                '--- 1988   Como siempre ha sido exento
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3 without checking Capturado. For example,
    ''' Cap1 = 0 and Cap2 = 500 gives a Total of 500.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' If all three captures are zero, Total is not touched and keeps its previous
                ' value.
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1

                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2


                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3

                End If
                .Item("PGR1").Total += .Item("29").Total

                '--- 1988   Como siempre ha sido exento
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus with an exemption cap that is reduced by what was already exempted this year.
    ''' The exempt part goes to EX30 and the taxable remainder is added to PGR2 rather than PGR1.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' When captured, Cap1 is a number of days multiplied by the daily wage, and Cap2
                ' is a fixed amount used only when Cap1 is 0.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2

                    Else
                        .Item("30").Total = 0

                    End If
                Else
                    ' When not captured, Cap1 is still read as days. It may hold a factor written
                    ' by p_30_AGUINALDONOM_, which overwrites Cap1.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                '-------------- Determina Exento UMA / SMDF
                Dim mEXENTO As Double
                ' The cap is 30 days of either the UMA or the minimum wage, chosen by the
                ' concept's Exento_UMA flag. IIf evaluates both products whichever flag is set.
                mEXENTO = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                '-------------- Descuenta Exento ======================
                If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEXENTO = 0
                Else
                    mEXENTO = mEXENTO - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Floors the remaining exemption at zero. Example: UMA 100 gives 3000; with 3500
                ' already accumulated the remainder is -500, which becomes 0.
                mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)

                '-------------- Aplica Exento
                If .Item("30").Total > mEXENTO Then
                    .Item("EX30").Total = mEXENTO
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Year-end bonus computed within the payroll run. It uses the full 30-day cap without
    ''' subtracting the annual accumulation and does not add to PGR2. EX30 always ends equal to
    ''' Exento.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mEXENTO As Double
                ' Here IIf picks the daily rate before multiplying by 30. The resulting cap
                ' matches p_30_AGUINALDO_ before its annual deduction.
                mEXENTO = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30

                Dim dia_mes As Integer
                ' Number of days in the month of the period's start date. It is used only to
                ' detect 31-day months.
                dia_mes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                ' A captured Cap1 is taken as the amount itself here, unlike p_30_AGUINALDO_,
                ' where Cap1 counts days.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1

                    '-------------- Aplica Exento
                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                Else


                    Dim mEXTRA As Integer
                    mEXTRA = 0
                    ' One extra day is paid only when all five conditions hold: a 31-day month, a
                    ' category starting with Q, IsMesFin, a worker type starting with C, and
                    ' PagoConfianza enabled.
                    If dia_mes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        mEXTRA = 1
                    End If


                    Dim anios As Integer
                    ' DateDiff by year counts calendar-year boundaries crossed, not completed
                    ' years. An entry in December and a period end the next January gives 1 + 1 =
                    ' 2.
                    anios = DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1

                    'aguinaldo proporcional normal, sin criterios del sat
                    Dim exp As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & anios & "'")
                    Dim integracion As Double

                    ' With no matching row, integracion stays at its default of 0, so Total
                    ' becomes 0 and everything is exempt. Only the first matching row is used.
                    If exp.Length > 0 Then
                        integracion = CInt(exp(0)("dias_aguinaldo")) / 365
                    End If
                    ' The derived factor is written back into Cap1. Later readers of Cap1 see this
                    ' factor, not a captured value.
                    .Item("30").Cap1 = integracion

                    ' Example: 15 bonus days gives 15 / 365 = 0.0410959. Multiplied by 15 paid
                    ' days, 0 pending days and 1 extra day (16 days) and a daily wage of 300, that
                    ' gives about 197.26.
                    .Item("30").Total = integracion * (.Item("DNOM").Total + .Item("DPEND").Total + mEXTRA) * mTRABAJADOR.SueldoDiario
                    '-------------- Aplica Exento
                    If mEXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO
                        .Item("30").Gravado = .Item("30").Total - mEXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As System.Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try

    End Function


    ''--- 1988
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Profit-sharing payment. It takes the first non-zero capture, exempts up to 15 days of
        ' UMA or minimum wage, and adds only the taxable remainder to PGR2.
        Try
            With mCONCEPTOS
                ' When not captured, Total is left as found. When captured with all captures zero,
                ' it is set to 0.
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

                '-------------- Determina Exento UMA / SMDF
                Dim mEXENTO As Double
                ' No annual accumulation is consulted here, so each call gets the full 15-day cap.
                mEXENTO = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                '-------------- Aplica Exento
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''------ GRATIFICACION ESPECIAL  ---------------------------
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Fully taxable captured amount added to PGR1. When not captured, Total keeps its prior
        ' value.
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Cap1 takes precedence over Cap2. The whole Total, not just a taxable part, is added to PGR2,
    ''' and nothing is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1

                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2

                    Else
                        .Item("32B").Total = 0
                    End If

                End If

                ' This runs whether or not the concept was captured, so an uncaptured leftover
                ' Total is also accumulated.
                .Item("PGR2").Total += .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento
            End With
        Catch ex As System.Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus. It writes concept 40's Total, Exento and Gravado but adds nothing to PGR1
    ''' or PGR2. The annual, balance and overtime collections are accepted but not read.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim valor_uma As Double
                ' AplicaUma is compared to the text "SI". Any other value selects the minimum
                ' wage.
                valor_uma = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim valor_exento As Double
                valor_exento = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim vales As Double
                vales = mCONCEPTOS.Item("DNOM").Total

                Dim maximo_exento As Double
                ' The ceiling is one UMA or minimum-wage day per paid day (DNOM). Example: 100 ×
                ' 15 = 1500.
                maximo_exento = valor_uma * vales

                With .Item("40")
                    ' Captured amounts take the first non-zero Cap and bypass the ceiling applied
                    ' below.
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
                    Else
                        ' Category C uses Cp as a fraction of the daily rate per worked day (DVIG
                        ' minus DAUS), or else Cc as a fixed amount. Others use Sp the same way,
                        ' or else Sc prorated over 15 days.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            ' If neither parameter is positive, Total is not assigned and keeps
                            ' its previous value.
                            If gPARAMS02.PremioPuntualidadCp > 0 Then
                                .Total = valor_uma * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                                .Total = gPARAMS02.PremioPuntualidadCc
                            End If

                        Else
                            If gPARAMS02.PremioPuntualidadSp > 0 Then
                                .Total = valor_uma * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                                .Total = ((gPARAMS02.PremioPuntualidadSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                            End If
                        End If

                        ' Example: UMA 100, Sp 0.1, DVIG 15 and DAUS 1 give 100 × 0.1 × 14 = 140,
                        ' which is below the 1500 ceiling and is kept.
                        If .Total >= maximo_exento Then
                            .Total = maximo_exento
                        End If


                    End If
                    ' After capping, the whole amount is treated as taxable.
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Punctuality bonus with fixed amounts selected by company, branch and position-code prefix.
    ''' It is forfeited by absences and added in full to PGR1.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With .Item("40B")
                    If .Capturado Then
                        .Total = .Cap1
                    Else
                        Dim faltas As Double
                        ' Absences not covered by DIAST count as faults. A negative difference is
                        ' floored to 0.
                        faltas = mCONCEPTOS("DAUS").Total - mCONCEPTOS("DIAST").Total

                        If faltas < 0 Then
                            faltas = 0
                        End If

                        ' The three prefix checks for company 001 are independent assignments.
                        ' When no rule matches, Total keeps its previous value.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Total = 300
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                            .Total = 200
                        End If

                        If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                            .Total = 200
                        End If

                        ' This must run after the amounts above so that any absence overrides
                        ' them. Example: DAUS 2 and DIAST 1 give 1 fault, so the 300 becomes 0.
                        If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") Then
                            If faltas > 0 Then
                                .Total = 0
                            End If
                        End If

                        ' Company 005 is not subject to the absence check above, so its 100 is
                        ' paid regardless of faults.
                        If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                            .Total = 100
                        End If


                    End If
                End With


                ' Runs for both captured and computed totals.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Attendance bonus. It mirrors p_40_PremioPuntualidad but uses concept 41, the same DNOM-based
    ''' ceiling, and no accumulator.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS, mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim valor_uma As Double
                valor_uma = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim valor_exento As Double
                valor_exento = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim vales As Double
                vales = mCONCEPTOS.Item("DNOM").Total

                Dim maximo_exento As Double
                maximo_exento = valor_uma * vales

                With .Item("41")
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
                    Else
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            If gPARAMS02.PremioAsistenciaCp > 0 Then
                                .Total = valor_uma * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                                .Total = gPARAMS02.PremioAsistenciaCc
                            End If

                        Else
                            ' For non-C workers the order is reversed compared with the
                            ' punctuality bonus: Sc prorated over 15 days is tried before Sp.
                            ' Example: Sc 300 and 14 worked days give 280.
                            If gPARAMS02.PremioAsistenciaSc > 0 Then
                                .Total = ((gPARAMS02.PremioAsistenciaSc / 15) * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total))
                            ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                                .Total = valor_uma * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                            End If

                        End If

                        ' The ceiling applies only to computed amounts. Captured values in the
                        ' branch above are kept as entered.
                        If .Total >= maximo_exento Then
                            .Total = maximo_exento
                        End If
                    End If
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

End Class
End Namespace
