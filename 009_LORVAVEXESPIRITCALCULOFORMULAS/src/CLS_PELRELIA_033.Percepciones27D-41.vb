' Computes a set of payroll perception concepts for one worker and period, each method reading and
' writing entries of the shared concept collection by key. Each method fills a concept's Total and
' splits it into Exento and Gravado, and most add the result into the running totals PGR1 or PGR2
' with +=, so calling a method twice in one calculation counts its amount twice. Exemption caps
' come from the daily UMA or minimum wage in gPARAMS02, and the year's already-exempt amount is
' read from the annual collection. Day counts such as DNOM, DPEND, DVIG, DAUS and DIAST are only
' read here, so they must hold their values before the methods that use them run. An exception is
' shown in a message box and the method stops, leaving whatever fields it had already written.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports MinetraLogic.MinetraFuncionesGenericas
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.NOMINA.CALCULO
Imports LORVAVEX.ESPIRIT.CALCULO.CFDI

Partial Public Class CLS_PELRELIA_033
	Implements I_FORMULARIO

    ''' <summary>
    ''' Total is reset to zero first, so an uncaptured concept contributes nothing, and when
    ''' captured Cap1 is taken as the amount. The whole Total is added to PGR1 and is fully taxable,
    ''' since Exento is fixed at zero. The methods for 27E, 28, 29 and 29B below repeat this pattern
    ''' with their own keys.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Without this reset an uncaptured concept would keep the Total from an earlier
                ' run and add it to PGR1 again.
                .Item("27D").Total = 0

                If Not .Item("27D").Capturado Then

                Else
                    .Item("27D").Total = .Item("27D").Cap1

                End If

                ' Added with +=, so PGR1 accumulates across every concept processed into it during
                ' the same calculation.
                .Item("PGR1").Total += .Item("27D").Total

                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try

    End Function

    Public Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                            ByVal mPERIODO As CLS_PERIODO,
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("27E").Total = 0

                If Not .Item("27E").Capturado Then

                Else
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

    Public Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("28").Total = 0

                If Not .Item("28").Capturado Then

                Else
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
    ''' Writes key 29 and PGR1, the same key and total that p_29_OTRAS_PERCEPCIONES_ also writes.
    ''' </summary>
    Public Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29").Total = 0

                If Not .Item("29").Capturado Then

                Else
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

    '*************************************************************************************
    '* 29b   Bono de Productividad 
    '* 
    '*************************************************************************************
    Public Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                       ByVal mPERIODO As CLS_PERIODO,
                       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                .Item("29B").Total = 0

                If Not .Item("29B").Capturado Then

                Else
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

    ''' <summary>
    ''' Picks the first nonzero of Cap1, Cap2 and Cap3 without checking Capturado and without
    ''' resetting Total, so when all three are zero the concept keeps whatever Total it had and that
    ''' value is still added to PGR1. Example: Cap1 = 0, Cap2 = 250, Cap3 = 400 gives a Total of
    ''' 250.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS


                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    If .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2
                    Else
                        If .Item("29").Cap3 <> 0 Then
                            .Item("29").Total = .Item("29").Cap3

                        End If
                    End If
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
    ''' Overridable, so a derived formula class can replace it. When captured, Cap1 counts days
    ''' multiplied by the daily salary, Cap2 is a direct amount used only when Cap1 is zero, and
    ''' both zero give zero; when not captured, Cap1 days times daily salary is still used.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS("30").Capturado Then
                If mCONCEPTOS("30").Cap1 <> 0 Then
                    mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
                Else
                    If mCONCEPTOS("30").Cap2 <> 0 Then
                        mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap2
                    Else
                        mCONCEPTOS("30").Total = 0
                    End If
                End If

            Else
                mCONCEPTOS("30").Total = mCONCEPTOS("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If

            ' The exemption cap is 30 days of daily UMA when the concept's Exento_UMA flag is set,
            ' otherwise 30 days of the minimum wage.
            Dim Limite As Double = IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' The year's accumulated exemption from EX30 in the annual collection is taken off the
            ' cap, so successive payments in a year share one 30-day cap as long as EX30
            ' accumulates them.
            If CStr(Limite) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                Limite = 0
            Else
                Limite = Limite - mANUALES("EX30").AcumuladoAnual 'Sumar acumulado anual menos lo que se exento 
            End If

            'Que la diferencia si es negativa quede cero
            Limite = IIf(Limite <= 0, 0, Limite)

            ' Example: UMA 100 gives a cap of 3000; with 1000 already exempt the cap is 2000, and
            ' a Total of 2500 sets EX30 and Exento to 2000, Gravado to 500 and adds 500 to PGR2. A
            ' Total of 1500 is wholly exempt and adds zero.
            If mCONCEPTOS("30").Total > Limite Then
                mCONCEPTOS("EX30").Total = Limite
                ' Only the taxable excess goes into PGR2, unlike the flat concepts that put their
                ' whole Total into PGR1.
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = Limite
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            Else
                mCONCEPTOS("EX30").Total = mCONCEPTOS("30").Total
                mCONCEPTOS("PGR2").Total += mCONCEPTOS("30").Total - mCONCEPTOS("EX30").Total
                mCONCEPTOS("30").Exento = mCONCEPTOS("30").Total
                mCONCEPTOS("30").Gravado = mCONCEPTOS("30").Total - mCONCEPTOS("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the 30 amount in proportion to the period's days when not captured, taking the
    ''' yearly days from a seniority table keyed by worker type.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            Dim _AGUINALDO As Double, _Pendientes, _ANTIGUEDAD_ As Integer
            With mCONCEPTOS
                ' This limit is 30 daily UMA or minimum-wage units, reduced by the year's
                ' accumulated exemption and floored at zero. Nothing is added to PGR2 here; only
                ' 30 and EX30 are set.
                Dim Limite As Double = CDbl(IIf(mCONCEPTOS("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30
                Limite = Math.Max(0, Limite - CDbl(mANUALES("EX30").AcumuladoAnual))
                ' Days in the month of the period start; only the value 31 matters, as one of the
                ' conditions for the extra day below.
                Dim _DiasMes As Integer = System.DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))

                If .Item("30").Capturado Then
                    ' A captured Cap1 is taken as the amount itself here, not as a number of days
                    ' as in p_30_AGUINALDO_.
                    .Item("30").Total = .Item("30").Cap1
                    ' Strict comparison; when Total equals Limite the Else branch still gives
                    ' Exento equal to Total and Gravado zero, so both branches agree at the
                    ' boundary.
                    If Limite > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Limite
                        .Item("30").Gravado = .Item("30").Total - Limite
                    End If

                    .Item("EX30").Total = .Item("30").Exento
                Else
                    _Pendientes = 0
                    ' One extra day is counted only when all five hold: a 31-day month, a period
                    ' category starting with Q, the period marked as month end, a worker type
                    ' starting with C, and the PagoConfianza parameter set.
                    If _DiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        _Pendientes = 1 'QUINCENA AL FINAL
                    End If

                    ' DateDiff by year counts calendar-year boundaries crossed, so one is taken
                    ' off when the last anniversary has not been reached by the period end. The
                    ' +1 makes a worker in the first year of service match antiguedad 1.
                    _ANTIGUEDAD_ = CInt(DateDiff(DateInterval.Year, mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1)
                    If _ANTIGUEDAD_ > 1 AndAlso DateAdd(DateInterval.Year, _ANTIGUEDAD_ - 1, mTRABAJADOR.FechaIngreso) > mPERIODO.FechaFinal Then _ANTIGUEDAD_ -= 1
                    ' Looks up the row for the worker's type key and computed seniority; single
                    ' quotes in the type are doubled so the filter literal stays well formed, and
                    ' seniority is compared as quoted text.
                    Dim _aguinaldo_x_dia As DataRow() = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & _ANTIGUEDAD_ & "'")
                    ' If no row matches, _AGUINALDO keeps its default of zero and the Total below
                    ' becomes zero.
                    If _aguinaldo_x_dia.Length > 0 Then
                        ' Turns yearly days into a per-day fraction; / is floating division, so 15
                        ' days give about 0.0411.
                        _AGUINALDO = CInt(_aguinaldo_x_dia(0).Item("dias_aguinaldo")) / 365
                    End If

                    ' Cap1 is overwritten with the computed per-day factor, so after the run the
                    ' stored capture holds this fraction.
                    .Item("30").Cap1 = _AGUINALDO

                    ' Example: factor 15/365, DNOM 15, DPEND 0, one pending day and a daily salary
                    ' of 500 give 0.041096 × 16 × 500 ≈ 328.77.
                    .Item("30").Total = _AGUINALDO * (.Item("DNOM").Total + .Item("DPEND").Total + _Pendientes) * mTRABAJADOR.SueldoDiario

                    If Limite > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = Limite
                        .Item("30").Gravado = .Item("30").Total - Limite
                    End If
                    ' EX30 mirrors the exempt part in both branches, so later reads of EX30 see
                    ' this payment's exemption.
                    .Item("EX30").Total = .Item("30").Exento

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2 and Cap3 when captured, or zero; when not captured
    ''' Total is left as it was and still goes through the cap below.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("31").Capturado Then

                    If .Item("31").Cap1 <> 0 Then

                        .Item("31").Total = .Item("31").Cap1

                    Else

                        If .Item("31").Cap2 <> 0 Then

                            .Item("31").Total = .Item("31").Cap2

                        Else

                            If .Item("31").Cap3 <> 0 Then

                                .Item("31").Total = .Item("31").Cap3

                            Else

                                .Item("31").Total = 0

                            End If

                        End If

                    End If

                Else


                End If

                ' The cap is 15 days of daily UMA or minimum wage, with no deduction for
                ' exemptions already granted in the year, unlike concept 30.
                Dim Limite As Double = IIf(mCONCEPTOS("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: UMA 100 gives a cap of 1500; a Total of 2000 sets EX31 and Exento to
                ' 1500, adds 500 to PGR2 and leaves Gravado at 500.
                If .Item("31").Total > Limite Then
                    .Item("EX31").Total = Limite
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = Limite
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
    ''' Only a captured concept sets Total, from Cap1; otherwise the earlier Total is kept and still
    ''' added to PGR1, and the whole amount is taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("31A").Capturado Then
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
    ''' Captured: Cap1 if nonzero, else Cap2, else zero; not captured leaves Total unchanged. The
    ''' full Total goes to PGR2 rather than PGR1, and none of it is exempt.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              ByVal mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If mCONCEPTOS("32B").Capturado Then

                    If mCONCEPTOS("32B").Cap1 <> 0 Then

                        mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap1

                    Else

                        If mCONCEPTOS("32B").Cap2 <> 0 Then

                            mCONCEPTOS("32B").Total = mCONCEPTOS("32B").Cap2

                        Else

                            mCONCEPTOS("32B").Total = 0

                        End If

                    End If

                Else


                End If

                .Item("PGR2").Total += .Item("32B").Total

                mCONCEPTOS("32B").Exento = 0
                mCONCEPTOS("32B").Gravado = mCONCEPTOS("32B").Total - mCONCEPTOS("32B").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike most concepts above, the result is not added to PGR1 or PGR2 here. A captured value
    ''' takes the first nonzero of Cap1 to Cap3 and is never capped; a computed value depends on
    ''' CategoriaFactor and the gPARAMS02 rates and is capped at LimiteGravado.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            Dim Limite As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Limite2 As Double = IIf(mCONCEPTOS("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SD As Double = mCONCEPTOS("DNOM").Total
            ' The cap is the daily unit times the DNOM day total; with a unit of 100 and 15 days
            ' it is 1500.
            Dim LimiteGravado As Double = Limite * SD
            Dim mConcepto As CLS_CONCEPTO

            With mCONCEPTOS("40")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else

                    ' For category C a positive Cp rate is paid as a multiple of the daily unit
                    ' per day over DVIG minus DAUS days, else a positive Cc is paid as a flat
                    ' amount; if neither rate is positive Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: unit 100, Cp 0.1, DVIG 15 and DAUS 1 give 100 × 0.1 × 14 =
                            ' 140, below the 1500 cap.
                            .Total = Limite * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If

                    Else

                        ' Other categories check the per-day Sp rate first, then Sc, which is
                        ' spread as a 15-day amount over the days worked.
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = Limite * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Example: Sc 300 with 14 days worked gives 300 / 15 × 14 = 280.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If

                    End If

                    ' The cap applies only in the computed branch; at equality the value is set to
                    ' the cap, which changes nothing.
                    If .Total >= LimiteGravado Then
                        .Total = LimiteGravado
                    End If

                End If

                ' Fully taxable: Exento is zero whether the Total was captured or computed.
                .Exento = 0
                .Gravado = .Total - .Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Captured uses Cap1; otherwise the amount is chosen by fixed rules on company, branch and
    ''' position key prefixes, and if none matches the previous Total is kept. The result is added
    ''' to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("40B").Capturado Then

                    .Item("40B").Total = .Item("40B").Cap1

                Else
                    ' Days of DAUS beyond DIAST, floored at zero; any positive value removes the
                    ' award for the company 001 positions below.
                    Dim _DIAS As Double = .Item("DAUS").Total - .Item("DIAST").Total
                    _DIAS = IIf(_DIAS < 0, 0, _DIAS)

                    With mTRABAJADOR
                        ' The rules run in order and each later match overwrites Total, so the
                        ' zeroing rule must come after the amount rules for it to take effect.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS("40B").Total = 300

                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS("40B").Total = 200

                        End If

                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS("40B").Total = 200

                        End If

                        ' Example: company 001, a position starting 188 and _DIAS of 0.5 first
                        ' sets 300, then this rule sets 0.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If _DIAS > 0 Then
                                mCONCEPTOS("40B").Total = 0
                            End If
                        End If

                        ' This rule ignores _DIAS, so 100 is paid whatever the days.
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS("40B").Total = 100

                        End If


                    End With

                End If

                .Item("PGR1").Total += .Item("40B").Total

                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same structure and cap as p_40_PremioPuntualidad, using concept 41 and the asistencia rates
    ''' from gPARAMS02; the result is not added to PGR totals here.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                           ByVal mPERIODO As CLS_PERIODO,
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            Dim Limite As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim Limite2 As Double = IIf(mCONCEPTOS("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim SD As Double = mCONCEPTOS("DNOM").Total
            Dim LimiteGravado As Double = Limite * SD
            Dim mConcepto As CLS_CONCEPTO

            With mCONCEPTOS("41")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 <> 0 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then

                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = Limite * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If

                    Else

                        ' For non-C categories the order is reversed from concept 40: the 15-day
                        ' Sc amount is checked before the per-day Sp rate, so when both are
                        ' positive Sc wins.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = Limite * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS("DVIG").Total - mCONCEPTOS("DAUS").Total)
                        End If

                    End If

                    ' With a unit of 100 and DNOM of 15 the cap is 1500, so a computed 1800 is cut
                    ' to 1500.
                    If .Total >= LimiteGravado Then
                        .Total = LimiteGravado
                    End If
                End If

                ' Exento is zero, so the whole Total, captured or computed, is taxable.
                .Exento = 0
                .Gravado = .Total - .Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

End Class
