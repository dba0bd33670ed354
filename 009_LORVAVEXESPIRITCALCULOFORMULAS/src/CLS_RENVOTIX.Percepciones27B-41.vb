' Computes individual earnings concepts for one worker and one period by reading and writing
' entries of the shared mCONCEPTOS collection, keyed by concept codes such as "27B" or "30". Each
' method fills a concept's Total, either from its captured values (Cap1, Cap2, Cap3) when
' Capturado is set or from a formula. It then splits that Total into Exento and Gravado, where
' Gravado is always Total minus Exento. Most methods also add their result into a running
' accumulator (PGR1 or PGR2) with +=, so calling one twice in a calculation counts its Total
' twice. Results travel only through the collection and no method sets a return value; an
' exception is shown in a message box and the rest of that method is skipped.
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_RENVOTIX
    Implements I_FORMULARIO
    ''' <summary>
    ''' Total is set from Cap1 only when captured and is not cleared first, so an uncaptured 27B
    ''' keeps whatever Total it already holds, and that value is still added to PGR1. Exento is
    ''' fixed at 0, which makes the whole amount Gravado.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                '--CALCULO DEL EXENTO
                With .Item("27B")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            ' The error is only displayed, and changes already made to the collection before the
            ' failure, such as the PGR1 addition, stay in place.
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike p_27B_AYUDA_GASOLINA_, Total is reset to 0 first, so an uncaptured 27D contributes
    ''' nothing to PGR1 and ends with zero Gravado.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0

                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total
                '--CALCULO DEL EXENTO
                With .Item("27D")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset-then-capture pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0

                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total
                '--CALCULO DEL EXENTO
                With .Item("27E")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset-then-capture pattern, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0

                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total
                '--CALCULO DEL EXENTO
                With .Item("28")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset-then-capture pattern, applied to concept 29.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0

                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total
                '--CALCULO DEL EXENTO
                With .Item("29")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same reset-then-capture pattern, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0

                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total
                '--CALCULO DEL EXENTO
                With .Item("29B")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Writes to the same concept 29 as p_29_BONO_ but does not look at Capturado: the first
    ''' nonzero of Cap1, Cap2, Cap3 becomes Total, and when all three are 0, Total is left
    ''' unchanged. Both methods add concept 29 to PGR1, so running both in one calculation adds the
    ''' amount twice.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                With .Item("29")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 is multiplied by SueldoDiario, while a nonzero Cap2 is taken
    ''' as a ready amount. Without capture, Cap1 is always multiplied by SueldoDiario. The exempt
    ''' ceiling is 30 times UMA_Diario or SalarioMinimoDf, chosen by Exento_UMA, minus the EX30
    ''' amount already accumulated this year in mANUALES, floored at 0. Example: a daily value of
    ''' 100 gives 3000; with 1000 accumulated, 2000 remains, and a Total of 5000 then yields EX30 =
    ''' 2000, Gravado 3000, and PGR2 grows by 3000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'SE CALCULA EN LA QUINTA
            With mCONCEPTOS
                'si la variable es mayor que cero se tomará la capturada 
                'de lo contrario la calculará 27 por sd
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    'CALCULO EN FORMA NORMAL
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                'Se obtiene cual es el exento
                Dim vExento As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                'Descartar ya el exento de este año
                If CStr(vExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    ' The values are compared as strings, so only an exact textual match of the
                    ' ceiling with the accumulated amount zeroes the remainder here. Every other
                    ' case falls through to the subtraction and the floor below.
                    vExento = 0
                Else
                    vExento -= mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' If the accumulated exempt amount already exceeds the ceiling, the subtraction
                ' goes negative. This clamp keeps the remainder at 0 or more.
                vExento = IIf(vExento <= 0, 0, vExento)
                'asignación de conceptos calculados

                If .Item("30").Total > vExento Then
                    'ingreso de exento
                    .Item("EX30").Total = vExento
                    'Se suma al gravado
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    'Se detallan los movimientos
                    .Item("30").Exento = vExento
                    ' PGR2 receives exactly the Gravado amount, which is Total minus the remaining
                    ' exemption.
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento

                Else
                    'Se le asigna al exento
                    .Item("EX30").Total = .Item("30").Total
                    'Se suma al gravado
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    'Se detallan los movimientos
                    .Item("30").Exento = .Item("30").Total
                    ' When Total does not exceed the remaining exemption, the whole amount is
                    ' exempt and PGR2 grows by 0.
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Prorates concept 30 over the payroll days of the period instead of using a fixed count. The
    ''' exempt remainder uses the same 30-times ceiling minus the EX30 annual accumulation, floored
    ''' with Math.Max. Unlike p_30_AGUINALDO_, it writes EX30 and the Exento/Gravado split but adds
    ''' nothing to PGR2. On the uncaptured path it overwrites Cap1 with the computed daily factor,
    ''' so later readers of Cap1 see that factor.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc,
                                 mPERIODO As CLS_PERIODO,
                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                 mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            'SE CALCULA POR DIAS NOMINA
            With mCONCEPTOS
                'Se obtiene cual es el exento
                Dim vExento As Double = Math.Max(0, IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30 - mANUALES.Item("EX30").AcumuladoAnual)

                ' Number of days in the month of FechaInicial. Only the value 31 matters, as one
                ' of the conditions for counting an extra day below.
                Dim vDiasMes As Integer = Date.DaysInMonth(Year(mPERIODO.FechaInicial), Month(mPERIODO.FechaInicial))
                'si la variable es mayor que cero se tomará la capturada 
                If .Item("30").Capturado Then
                    ' A captured Cap1 is taken as the final amount, with no multiplication by
                    ' SueldoDiario.
                    .Item("30").Total = .Item("30").Cap1

                    ' When the remainder equals Total, the Else branch runs and still gives Exento
                    ' = Total and Gravado = 0.
                    If vExento > .Item("30").Total Then
                        'ingreso de exento
                        .Item("30").Exento = .Item("30").Total
                        'Se detallan los movimientos
                        .Item("30").Gravado = 0
                    Else
                        'ingreso de exento
                        .Item("30").Exento = vExento
                        'Se detallan los movimientos
                        .Item("30").Gravado = .Item("30").Total - vExento
                    End If

                    'Se le asigna al exento
                    .Item("EX30").Total = .Item("30").Exento


                Else

                    Dim intMesVAc As Integer = 0
                    ' One extra day is counted only when all five conditions hold: the month has
                    ' 31 days, Categoria starts with "Q", IsMesFin is true, TipoTrabajador starts
                    ' with "C", and PagoConfianza is set.
                    If vDiasMes = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        intMesVAc = 1
                    End If


                    ' Completed years of service, and the +1 makes the first year 1. For
                    ' example, hired in December with the period ending the next January gives
                    ' 0 + 1 = 1. This value must match the antiguedad column of dbTIPOSINTEGRACION.
                    Dim antiguedad As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1


                    ' Looks up the row for this worker type and seniority in dbTIPOSINTEGRACION.
                    ' Single quotes in the type are doubled so the filter expression stays valid,
                    ' and antiguedad is compared as a quoted value.
                    Dim dtRows = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & antiguedad & "'")
                    Dim CapNuevo As Double

                    ' Dividing dias_aguinaldo by 365 gives a per-day factor. With no matching row,
                    ' CapNuevo keeps its default of 0, which leaves Total, Exento and Gravado all
                    ' at 0.
                    If dtRows.Length > 0 Then : CapNuevo = CType(dtRows(0)("dias_aguinaldo"), Integer) / 365 : End If

                    ' Example: 15 dias_aguinaldo gives 15 / 365 ≈ 0.0411. With DNOM 15, DPEND 0,
                    ' the extra day 1 and SueldoDiario 300, Total ≈ 0.0411 × 16 × 300 ≈ 197.26.
                    .Item("30").Cap1 = CapNuevo
                    'se calcula la liquidación de los días de sueldo y se multiplica por el salario diario
                    .Item("30").Total = CapNuevo * (.Item("DNOM").Total + .Item("DPEND").Total + intMesVAc) * mTRABAJADOR.SueldoDiario

                    ' Same split as the captured branch: the smaller of Total and the remaining
                    ' exemption becomes Exento.
                    If vExento > .Item("30").Total Then
                        'ingreso de exento
                        .Item("30").Exento = .Item("30").Total
                        'Se detallan los movimientos
                        .Item("30").Gravado = 0
                    Else
                        'ingreso de exento
                        .Item("30").Exento = vExento
                        'Se detallan los movimientos
                        .Item("30").Gravado = .Item("30").Total - vExento
                    End If

                    'Se le asigna al exento
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, the first nonzero of Cap1, Cap2, Cap3 becomes Total, or 0 if all are zero;
    ''' when not captured, Total keeps its existing value. The exempt ceiling is 15 times UMA_Diario
    ''' or SalarioMinimoDf, chosen by Exento_UMA, with no deduction for amounts exempted earlier in
    ''' the year. Example: a daily value of 100 gives 1500; a Total of 4000 yields EX31 = 1500,
    ''' Gravado 2500, and PGR2 grows by 2500, while a Total of 1000 is fully exempt.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
                'Se obtiene cual es el exento
                Dim vExento As Double = IIf(mCONCEPTOS.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                'asignación de conceptos calculados

                If .Item("31").Total > vExento Then
                    'ingreso de exento
                    .Item("EX31").Total = vExento
                    'Se suma al gravado
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    'Se detallan los movimientos
                    .Item("31").Exento = vExento
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else
                    'Se le asigna al exento
                    .Item("EX31").Total = .Item("31").Total
                    'Se suma al gravado
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    'Se detallan los movimientos
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as p_27B_AYUDA_GASOLINA_: there is no reset, so an uncaptured 31A adds its
    ''' existing Total to PGR1, and the amount is fully Gravado.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, _
        mPERIODO As CLS_PERIODO, _
        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31A").Capturado Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If
                .Item("PGR1").Total += .Item("31A").Total
                '--CALCULO DEL EXENTO
                With .Item("31A")
                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured values take Cap1, else Cap2, else 0, and an uncaptured 32B keeps its existing
    ''' Total. Unlike the PGR1 concepts in this file, the result is added to PGR2, with Exento 0.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If mCONCEPTOS.Item("32B").Capturado Then
                    If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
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
    ''' <summary>
    ''' Fills concept 40 only, adding nothing to PGR1 or PGR2. Captured values take the first
    ''' nonzero Cap; otherwise the amount comes from CategoriaFactor and the gPARAMS02 premium
    ''' parameters and is then capped at vMaximoPermitido.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc,
                    mPERIODO As CLS_PERIODO,
                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                    mANUALES As CLS_COLLECTION_CONCEPTOS,
                    mSALDOS As CLS_SALDOS_COLLECTION,
                    mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' AplicaUma equal to "SI" selects UMA_Diario; any other value selects SalarioMinimoDf.
            Dim vFactor As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vFactor2 As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vSBC As Double = mCONCEPTOS.Item("DNOM").Total
            ' The cap is the daily factor times the DNOM Total. Example: a factor of 100 and 15
            ' days give 1500.
            Dim vMaximoPermitido As Double = vFactor * vSBC
            With mCONCEPTOS.Item("40")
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
                    ' The per-day parameter (Cp or Sp) takes priority over the fixed one, and both
                    ' per-day formulas multiply by DVIG minus DAUS. Example: factor 100, Sp 0.1,
                    ' DVIG 15 and DAUS 2 give 100 × 0.1 × 13 = 130. If no parameter is positive,
                    ' Total keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            .Total = vFactor * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = vFactor * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is treated as an amount for 15 days and is not scaled by the
                            ' factor. Example: Sc 150 with DVIG 15 and DAUS 2 gives 150 / 15 × 13
                            ' = 130.
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' Only the computed path reaches this cap, including the fixed Cc amount;
                    ' captured values are kept as entered.
                    If .Total >= vMaximoPermitido Then
                        .Total = vMaximoPermitido
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Captured values set Total to Cap1. Otherwise, fixed amounts are chosen by ClaveCompania,
    ''' ClaveSucursal and ClavePuesto prefixes, and a worker matching none of them keeps the
    ''' existing Total. The result is added to PGR1 and is fully Gravado.
    ''' </summary>
    Public Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, _
                                                mPERIODO As CLS_PERIODO, _
                                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                               mSALDOS As CLS_SALDOS_COLLECTION, _
                                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vResta As Double
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' DAUS minus DIAST, floored at 0. A positive value cancels the amount for the
                    ' 001 puestos below.
                    vResta = .Item("DAUS").Total - .Item("DIAST").Total
                    vResta = IIf(vResta < 0, 0, vResta)
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If

                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If

                    ' This check runs after the three assignments so that it overrides them.
                    ' Example: ClaveCompania 001, ClavePuesto 1881, DAUS 2 and DIAST 1 give vResta
                    ' 1, so 300 is set and then replaced by 0.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") And vResta > 0 Then
                        .Item("40B").Total = 0
                    End If

                    ' This check comes last and ignores vResta, so this 100 is not cancelled.
                    If mTRABAJADOR.ClaveCompania.Trim = "005" And mTRABAJADOR.ClaveSucursal.Trim = "012" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 100
                    End If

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
    ''' Same structure, factor and cap as p_40_PremioPuntualidad, but using the PremioAsistencia
    ''' parameters and concept 41; it likewise adds nothing to PGR1 or PGR2.
    ''' </summary>
    Public Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, _
                                mPERIODO As CLS_PERIODO, _
                                mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                mSALDOS As CLS_SALDOS_COLLECTION, _
                                mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim vFactor As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vFactor2 As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            Dim vSBC As Double = mCONCEPTOS.Item("DNOM").Total
            Dim vMaximoPermitido As Double = vFactor * vSBC
            With mCONCEPTOS.Item("41")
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
                            .Total = vFactor * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' The non-C branch tries the per-15-days Sc formula before the
                        ' factor-based Sp one, the reverse of p_40_PremioPuntualidad, so when both
                        ' are positive, Sc decides.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = vFactor * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If

                    End If
                    ' Only the computed amount is capped; a captured Cap value is kept even above
                    ' vMaximoPermitido.
                    If .Total >= vMaximoPermitido Then
                        .Total = vMaximoPermitido
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function


End Class
