' Computes payroll perception concepts for one worker and period by writing Total, Exento and
' Gravado on items of the shared mCONCEPTOS collection, keyed by concept code. Most methods take a
' captured amount from Cap1, Cap2 or Cap3 when Capturado is set. A few derive the amount from
' SueldoDiario, day counts held in DNOM, DPEND, DVIG and DAUS, or parameters in gPARAMS02. Several
' methods add into the running PGR1 or PGR2 totals with +=, so each must run once per calculation,
' and those totals start from whatever the caller left in them. No method returns a value; a
' failure is shown in a message box, and the calculation keeps whatever was already written.
Imports System.Math
Imports ESPIRIT.MOD_CONSTANTES

Partial Public Class CLS_CRYSTAL_CUN_CV
    Implements I_FORMULARIO
    '------------------------------------------------------------------------
#Region "INICIA PERCEPCIONES "
    ''' <summary>
    ''' Total is not reset first, so when 27B is not captured it keeps its incoming value, and that
    ''' value is still added to PGR1; all of Total is Gravado.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado = True Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is cleared first, so an uncaptured 27D adds nothing to PGR1; when captured, Cap1 is
    ''' the amount, and it is fully Gravado with Exento 0.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado = True Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as 27D for concept 27E: cleared, set from Cap1 when captured, added to PGR1 and
    ''' fully Gravado.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado = True Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for concept 28; Cap2 and Cap3 are ignored even when they are set.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado = True Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Concept 29 is also written by p_29_OTRAS_PERCEPCIONES_, which adds it to PGR1 as well, so if
    ''' both run, PGR1 receives 29's Total from each.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado = True Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern for 29B; an uncaptured 29B adds 0 to PGR1 because Total is cleared first.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado = True Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                     ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            ''antes estaba revisando si estaba capturado, y en lugar de esto, se cambió por preguntar el valor de cada captura,tomando este.
            With mCONCEPTOS
                ' Takes the first non-zero of Cap1, Cap2 and Cap3 regardless of Capturado; for
                ' example, Cap1 0, Cap2 250 and Cap3 80 give a Total of 250. If all three are 0,
                ' Total stays as it came in rather than being set to 0.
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

    ''' <summary>
    ''' Computes concept 30 and splits it into an exempt part and a taxed part. The exempt part is
    ''' capped at 30 days of UMA_Diario or SalarioMinimoDf, less what EX30 has already accumulated
    ''' for the year in mANUALES. Only the taxed part is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' When captured, a non-zero Cap1 is read as a number of days paid at SueldoDiario,
            ' while Cap2 is a ready amount; for example, Cap1 15 with SueldoDiario 200 gives 3000.
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If

            Else
                ' When not captured, Cap1 is still used as days, so Total is 0 unless Cap1 was
                ' filled before this call.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

            End If
            Dim D As Double
            ' The yearly cap is 30 times the daily UMA when Exento_UMA is set, otherwise 30 times
            ' the daily minimum wage.
            D = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)


            ' Comparing the printed forms makes the remaining cap exactly 0 when the accumulated
            ' EX30 matches the cap as displayed. This keeps floating-point residue from the
            ' subtraction from surviving as a tiny cap.
            If CStr(D) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                D = 0
            Else
                D = D - mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' If earlier payments already passed the cap, no exemption remains, rather than a
            ' negative one.
            D = IIf(D <= 0, 0, D)


            ' Example: a cap of 3000 with 1000 already in EX30 gives D 2000. A Total of 2500 then
            ' yields Exento 2000 and Gravado 500, and adds 500 to PGR2.
            If mCONCEPTOS.Item("30").Total > D Then
                mCONCEPTOS.Item("EX30").Total = D
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = D
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' The whole Total fits under the remaining cap, so all of it is exempt and PGR2
                ' gains 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If



        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A variant of concept 30 that applies the 30-day cap to each call without subtracting the
    ''' annual EX30 accumulation. When not captured, it derives the amount from days worked. It
    ''' never adds to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim D As Double = CDbl(IIf(mCONCEPTOS("30").Exento_UMA, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf)) * 30
                ' Holds the number of days in the month of the period's start date, not a count of
                ' months; it is only compared to 31 below.
                Dim months As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                If .Item("30").Capturado = True Then
                    ' Here a captured Cap1 is the amount itself, unlike in p_30_AGUINALDO_, where
                    ' Cap1 counts days.
                    .Item("30").Total = .Item("30").Cap1
                    ' A Total under the cap is fully exempt; at or above the cap, exactly D is
                    ' exempt and the rest is Gravado.
                    If D > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = D
                        .Item("30").Gravado = .Item("30").Total - D
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim AguinaldoQuincena As Integer = 0
                    ' Adds one extra day only when all five conditions hold: the start month has
                    ' 31 days, the period category starts with Q, IsMesFin is set, the worker type
                    ' starts with C, and PagoConfianza is on.
                    If months = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin = True And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And ESPIRIT.MOD_GLOBAL.gPARAMS02.PagoConfianza = True Then
                        AguinaldoQuincena = 1
                    End If

                    ' Completed years of service, so the first year is 1: a worker hired in
                    ' December still gets 1 on a period ending the next January.
                    Dim Antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim DiasAg As Double
                    Dim DTipos As DataRow()
                    ' Looks up the row for the worker's type and number of service years; single
                    ' quotes are doubled so that a quote in the type cannot break the filter
                    ' expression.
                    DTipos = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") & "' AND antiguedad = '" & Antiguedad & "'")
                    ' With no matching row, DiasAg stays 0, so Total and Exento both become 0.
                    If DTipos.Length > 0 Then
                        ' Turns the yearly day entitlement into a per-day rate; for example, 15 /
                        ' 365 ≈ 0.041096.
                        DiasAg = CInt(DTipos(0)("dias_aguinaldo")) / 365
                    End If
                    ' The rate is stored in Cap1, replacing whatever Cap1 held before.
                    .Item("30").Cap1 = DiasAg
                    ' Example: a rate of 0.041096, DNOM 15, DPEND 0, one extra day and
                    ' SueldoDiario 200 give 0.041096 × 16 × 200 ≈ 131.51.
                    .Item("30").Total = DiasAg * (.Item("DNOM").Total + .Item("DPEND").Total + AguinaldoQuincena) * mTRABAJADOR.SueldoDiario 'se agrego aguinaldoquincena
                    If D > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = D
                        .Item("30").Gravado = .Item("30").Total - D
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' When captured, Total is the first non-zero of Cap1 to Cap3, else 0; when not captured, Total
    ''' keeps its incoming value. The exempt cap is 15 days of UMA_Diario or SalarioMinimoDf, with
    ''' no annual accumulation taken off, and only the excess over it goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Capturado = True Then
                    If .Item("31").Cap1 <> 0 Then '01 - PARTICIPACION DE UTILIDADES
                        .Item("31").Total = .Item("31").Cap1
                    ElseIf .Item("31").Cap2 <> 0 Then
                        .Item("31").Total = .Item("31").Cap2
                    ElseIf .Item("31").Cap3 <> 0 Then
                        .Item("31").Total = .Item("31").Cap3
                    Else
                        .Item("31").Total = 0
                    End If
                End If
                Dim D As Double = IIf(mCONCEPTOS("31").Exento_UMA, ESPIRIT.MOD_GLOBAL.gPARAMS02.UMA_Diario * 15, ESPIRIT.MOD_GLOBAL.gPARAMS02.SalarioMinimoDf * 15)

                ' Example: with a cap of 1500, a Total of 2000 gives Exento 1500, Gravado 500 and
                ' EX31 1500, while a Total of 1200 is entirely exempt.
                If .Item("31").Total > D Then
                    .Item("EX31").Total = D
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = D
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' As with 27B, Total is not cleared when 31A is not captured; the full amount is Gravado and
    ''' added to PGR1.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Unlike the other fully taxed concepts, 32B adds its Total to PGR2 rather than PGR1; when not
    ''' captured, Total keeps its incoming value.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado = True Then

                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then '08 - GRATIFICACION RETIRO 
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1
                    ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                        mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                    Else
                        mCONCEPTOS.Item("32B").Total = 0
                    End If

                End If
                .Item("PGR2").Total += .Item("32B").Total
                mCONCEPTOS.Item("32B").Exento = 0
                mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function
    '-----------------------------------------------------------------------------------------------------
    '-----------FORMULAS CATORCENALES-----------------------

    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        ' Touches neither PGR1 nor PGR2, and all of Total is Gravado. Captured values are taken as
        ' they are. Otherwise a parameter from gPARAMS02, chosen by CategoriaFactor, is applied to
        ' the days present, and the result is capped.
        Try
            Dim D1 As Double

            D1 = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            ' d4 caps the computed premium at the daily base times the DNOM total; for example,
            ' 100 × 14 = 1400.
            Dim SD As Double = mCONCEPTOS("DNOM").Total
            Dim d4 As Double = D1 * SD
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
                    ' Category C uses PremioPuntualidadCp as a rate per base day or, failing that,
                    ' PremioPuntualidadCc as a flat amount. Other categories use Sp as a rate, or
                    ' Sc spread over 15 days. If both parameters of a branch are 0, Total keeps
                    ' its incoming value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: base 100, rate 0.1, DVIG 14 and DAUS 2 give 100 × 0.1 × 12
                            ' = 120.
                            .Total = D1 * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = D1 * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Example: Sc 300, DVIG 14 and DAUS 2 give 300 / 15 × 12 = 240.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If

                    End If
                    ' The cap applies only to the computed amount, never to a captured one.
                    If .Total >= d4 Then .Total = d4
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' A captured 40B takes Cap1. Otherwise, company 001 workers with the listed puesto codes get a
    ''' fixed 300 or 400, which drops to 0 when DAUS exceeds DIAST. Other workers keep their
    ''' incoming Total. All of it is Gravado, and nothing goes to PGR1 or PGR2.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    'Todo Seguido                  
                    Dim Difference As Double = .Item("DAUS").Total - (.Item("DIAST").Total)
                    ' Only an excess of DAUS over DIAST counts; for example, DAUS 1 and DIAST 0
                    ' give 1, which zeroes the premium below.
                    Difference = IIf(Difference < 0, 0, Difference)
                    ' A later match would overwrite an earlier amount, but with these codes at
                    ' most one test matches; for example, 0122187 starts with 012 and hits only
                    ' its exact check.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then 'SUPERVISORES CALIDAD
                        .Item("40B").Total = 300
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 400
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.ClavePuesto.Trim = "018332" Then
                        .Item("40B").Total = 400
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And mTRABAJADOR.ClavePuesto.Trim = "0122187" Then ' Supervisor CAC
                        .Item("40B").Total = 300
                    End If
                    ' Repeats the same five puesto tests, so the absence rule applies only to
                    ' workers who received a fixed amount above.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Or mTRABAJADOR.ClavePuesto.Trim = "018332" Or mTRABAJADOR.ClavePuesto.Trim = "0122187") Then
                        If Difference > 0 Then
                            .Item("40B").Total = 0
                        End If
                    End If
                End If
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try

    End Function
#End Region

End Class
