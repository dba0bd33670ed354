' Computes earnings for one worker and payroll period. Each function reads a concept entry from
' the CLS_COLLECTION_CONCEPTOS collection by its code and writes the entry's Total, Exento and
' Gravado back into it. When an entry is marked Capturado, the amount comes from the captured
' fields Cap1, Cap2 or Cap3; otherwise some functions derive it from the worker's daily wage,
' values in gPARAMS02 or a table lookup. Many functions add their total, or only its taxable part,
' to the shared accumulators PGR1 or PGR2 with +=, so those items must start at the intended value
' and each function should run once per calculation. Exceptions are caught and shown in a message
' box, and any fields already written stay as they are.
Imports System.IO.File
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CONEXIONES
Imports LORVAVEX.ESPIRIT.CALCULO.CALCULOS
Imports System.Math
Imports Microsoft.VisualBasic

Partial Public Class CLS_DRATAVO
    Implements I_FORMULARIO

#Region "Percepciones"


#Region " p_27B_AYUDA_GASOLINA_ "

    ''' <summary>
    ''' Uses the captured Cap1 as the total, adds it to PGR1 and treats all of it as taxable. Unlike
    ''' the functions that follow, it does not clear Total first. An entry that is not Capturado
    ''' therefore keeps whatever Total it already holds, and that value is still added to PGR1.
    ''' </summary>
    Function p_27B_AYUDA_GASOLINA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("27B").Capturado Then .Item("27B").Total = mCONCEPTOS.Item("27B").Cap1
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " p_27D_AYUDA_TRANSPORTE_ "


    ''' <summary>
    ''' Clears Total and takes Cap1 only when the entry is captured. It then adds the result to PGR1
    ''' and treats all of it as taxable, so an uncaptured entry contributes 0.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then .Item("27D").Total = .Item("27D").Cap1
                .Item("PGR1").Total += .Item("27D").Total
                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " p_27E_UTILES_ESCOLARES_ "

    ''' <summary>
    ''' Same clear, capture, accumulate and fully taxable sequence as p_27D_AYUDA_TRANSPORTE_,
    ''' applied to concept 27E.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then .Item("27E").Total = .Item("27E").Cap1
                .Item("PGR1").Total += .Item("27E").Total
                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region "  p_28_AYUDA_DEFUNCION_ "

    ''' <summary>
    ''' Same sequence as p_27D_AYUDA_TRANSPORTE_, applied to concept 28; an uncaptured entry adds 0
    ''' to PGR1.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado Then .Item("28").Total = .Item("28").Cap1
                .Item("PGR1").Total += .Item("28").Total
                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " p_29_BONO_ "

    ''' <summary>
    ''' Clears and captures concept 29 the same way as the functions above, but adds nothing to
    ''' PGR1, so its total reaches no accumulator in this function.
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then .Item("29").Total = .Item("29").Cap1

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function

#End Region

#Region " p_29B_BONO_PRODUCTIVIDAD_ "

    ''' <summary>
    ''' Same sequence as p_27D_AYUDA_TRANSPORTE_, applied to concept 29B, with the captured total
    ''' added to PGR1.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then .Item("29B").Total = .Item("29B").Cap1
                .Item("PGR1").Total += .Item("29B").Total
                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

#End Region

    ' recibos de pago FM1402

#Region " p_29_OTRAS_PERCEPCIONES_() "
    ''' <summary>
    ''' Also writes concept 29, but picks the first non-zero of Cap1, Cap2 and Cap3 without checking
    ''' Capturado, then adds the total to PGR1. If all three are zero, Total keeps its previous
    ''' value instead of being cleared. Running both this function and p_29_BONO_ on the same
    ''' collection overwrites the same item.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                  ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                ' The single-line If chain stops at the first non-zero field. For example, Cap1 =
                ' 0, Cap2 = 500 and Cap3 = 200 give a Total of 500.
                If .Item("29").Cap1 <> 0 Then .Item("29").Total = .Item("29").Cap1 Else If .Item("29").Cap2 <> 0 Then .Item("29").Total = .Item("29").Cap2 Else If .Item("29").Cap3 <> 0 Then .Item("29").Total = .Item("29").Cap3

                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
#End Region

#End Region

#Region "p_30_AGUINALDO_ "
    ''' <summary>
    ''' Computes concept 30 and splits it into an exempt part and a taxable part. The exempt part is
    ''' limited by a yearly allowance of 30 daily UMA or 30 daily minimum wages, reduced by what
    ''' mANUALES already records under EX30. The taxable remainder is added to PGR2, and the exempt
    ''' part is written to EX30 in mCONCEPTOS.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS

                ' When the entry is captured, Cap1 is read as a number of days times SueldoDiario
                ' and Cap2 as a direct amount. When it is not captured, Cap1 is still read as
                ' days, so an uncaptured entry with Cap1 = 0 totals 0.
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' codigo para aplicar la exencion de 30 umas o dias de salario unica y/o anual.
                Dim mEXENTO_ANUAL As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' Comparing the string forms treats values that print the same as equal. This
                ' gives zero remaining allowance instead of a tiny floating-point difference.
                If CStr(mEXENTO_ANUAL) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEXENTO_ANUAL = 0
                Else
                    mEXENTO_ANUAL = mEXENTO_ANUAL - mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Clamps the remaining allowance at zero when the year's exempt amount already
                ' exceeds it. Example: UMA_Diario 100 gives 3000; with 1000 accumulated, 2000
                ' remains, so a total of 2500 yields Exento 2000 and adds 500 to PGR2.
                mEXENTO_ANUAL = IIf(mEXENTO_ANUAL <= 0, 0, mEXENTO_ANUAL)

                If .Item("30").Total > mEXENTO_ANUAL Then
                    .Item("EX30").Total = mEXENTO_ANUAL
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mEXENTO_ANUAL
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' At or below the remaining allowance the whole total is exempt, so the amount
                    ' added to PGR2 is zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_30_AGUINALDONOM_ "

    ''' <summary>
    ''' Payroll-period variant for concept 30. The exempt limit is a flat 30 UMA or 30 minimum
    ''' wages, with no deduction for amounts exempted earlier in the year, and nothing is added to
    ''' PGR2. EX30 receives the exempt part in both the captured and the computed branch.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' codigo para aplicar la exencion de 30 umas o dias de salario unica y/o anual.
                Dim mEXENTO_ANUAL As Double = CDbl(IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30

                Dim mANT As Integer
                Dim mDIASAG As Double
                Dim FOUND() As DataRow
                ' Number of days in the month of the period's start date; only a 31-day month can
                ' add the extra day below.
                Dim m As Integer = DateTime.DaysInMonth(DateAndTime.Year(mPERIODO.FechaInicial), DateAndTime.Month(mPERIODO.FechaInicial))
                ' A captured Cap1 is used directly as the amount and split against the flat limit.
                ' For example, a limit of 3000 and Cap1 of 3500 give Exento 3000 and Gravado 500.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    If mEXENTO_ANUAL > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO_ANUAL
                        .Item("30").Gravado = .Item("30").Total - mEXENTO_ANUAL
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim bonofinmes As Integer = 0
                    ' Adds one day when all of these hold: the month has 31 days, the period
                    ' category starts with Q, the period is flagged IsMesFin, the worker type
                    ' starts with C, and PagoConfianza is set.
                    If m = 31 And Mid(mPERIODO.Categoria, 1, 1) = "Q" And mPERIODO.IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                        bonofinmes = 1
                    End If
                    ' The year of service: completed years plus one. A hire in December with a
                    ' period ending the next January gives 0 + 1 = 1.
                    mANT = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    'aguinaldo
                    FOUND = dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & mANT & "'")

                    ' Reads dias_aguinaldo from the first row of dbTIPOSINTEGRACION that matches
                    ' the worker type and year of service. If no row matches, or the value is null
                    ' or blank, mDIASAG stays 0 and the total becomes 0. Dividing by 365 turns the
                    ' yearly days into a fraction earned per day worked.
                    If FOUND.Length > 0 AndAlso Not IsDBNull(FOUND(0)("dias_aguinaldo")) AndAlso Trim(CStr(FOUND(0)("dias_aguinaldo"))) <> "" Then
                        mDIASAG = CInt(FOUND(0)("dias_aguinaldo")) / 365
                    End If

                    ' The daily fraction is written back into Cap1, so after an uncaptured run
                    ' Cap1 holds a rate rather than an amount.
                    .Item("30").Cap1 = mDIASAG
                    ' Example: 15 days gives 15/365 ≈ 0.0411. With DNOM 15, DPEND 0, the extra day
                    ' and SueldoDiario 400, the total is 0.0411 × 16 × 400 ≈ 263.01, all exempt
                    ' under a 3000 limit.
                    .Item("30").Total = mDIASAG * (.Item("DNOM").Total + .Item("DPEND").Total + bonofinmes) * mTRABAJADOR.SueldoDiario
                    If mEXENTO_ANUAL > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = mEXENTO_ANUAL
                        .Item("30").Gravado = .Item("30").Total - mEXENTO_ANUAL
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_31_PTU_PAGO_ "
    ''' <summary>
    ''' Uses the first non-zero of Cap1, Cap2 and Cap3 when the entry is captured; otherwise it
    ''' keeps the Total already present. Up to 15 daily UMA or minimum wages, chosen by Exento_UMA,
    ''' is exempt on each call with no yearly accumulation. Only the excess goes to PGR2, and EX31
    ''' records the exempt part.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                ' hasta 15 UMA diarios son exentos
                Dim mEXENTO_UMAX15 As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Example: UMA_Diario 100 gives a 1500 limit. A total of 2000 yields Exento 1500
                ' and adds 500 to PGR2, while a total of 1200 is fully exempt and adds 0.
                If .Item("31").Total > mEXENTO_UMAX15 Then
                    .Item("EX31").Total = mEXENTO_UMAX15
                    .Item("PGR2").Total = .Item("PGR2").Total + (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = mEXENTO_UMAX15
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
#End Region

#Region " p_31A_GRATIFICACION_ESPECIAL_ "
    ''' <summary>
    ''' Takes Cap1 when the entry is captured and otherwise keeps the existing Total. The full
    ''' amount is added to PGR1 and treated as taxable.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado Then .Item("31A").Total = .Item("31A").Cap1

                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento


            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
#End Region

#Region "p_32B_GRATIF_RETIRO_"
    ''' <summary>
    ''' When the entry is captured, picks Cap1 and then Cap2, ignoring Cap3. The whole total is
    ''' added to PGR2 rather than PGR1 and is fully taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#End Region

#Region " p_40_PremioPuntualidad "
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            ' When AplicaUma is SI the base is UMA_Diario, otherwise SalarioMinimoDf. The cap is
            ' that base times the DNOM days, so DNOM must already be computed before this runs.
            Dim mSALARIO As Double = CDbl(IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim mDIAS As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mTOPE As Double = mSALARIO * mDIAS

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
                    ' Workers outside this group, or cases where both parameters are zero, keep
                    ' whatever Total the item already had before the cap is applied.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" AndAlso (mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ") Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' A positive percentage parameter takes precedence over the fixed
                            ' amount: base × PremioPuntualidadCp × (DVIG − DAUS). Example: base
                            ' 100, rate 0.1, DVIG 15 and DAUS 2 give 130, which is below a cap of
                            ' 100 × 15 = 1500.
                            .Total = mSALARIO * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    End If
                    ' The cap applies only to computed amounts; captured values are taken as
                    ' entered. Nothing from concept 40 is added to PGR1 or PGR2.
                    If .Total >= mTOPE Then .Total = mTOPE
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
#End Region

#Region " p_40B_PREMIO_PUNTUALIDAD_A_ "
    ''' <summary>
    ''' Sets fixed amounts for concept 40B by company, branch and position-code prefix, removing
    ''' some of them when the worker has net absences. The result is then added to PGR1 and treated
    ''' as fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                Dim mFALTAS As Double
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    ' Net absences are DAUS minus DIAST, floored at zero. For example, DAUS 2 and
                    ' DIAST 2 give 0, so the fixed amount stands.
                    mFALTAS = .Item("DAUS").Total - .Item("DIAST").Total
                    mFALTAS = IIf(mFALTAS < 0, 0, mFALTAS)
                    ' The If blocks run in sequence, and each later match overwrites Total. A
                    ' worker who matches none of them keeps the existing Total.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Then
                        .Item("40B").Total = 300
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187" Then
                        .Item("40B").Total = 200
                    End If
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Then
                        .Item("40B").Total = 200
                    End If
                    ' Any net absence removes the amount set above for the three company 001
                    ' prefixes.
                    If mTRABAJADOR.ClaveCompania.Trim = "001" And (Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "188" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 2) = "32" Or Mid(mTRABAJADOR.ClavePuesto.Trim, 1, 3) = "187") AndAlso mFALTAS > 0 Then
                        .Item("40B").Total = 0
                    End If
                    ' This amount is set after the absence check, so absences do not remove it.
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
#End Region

#Region " p_41_PremioAsistencia "
    ''' <summary>
    ''' Mirrors p_40_PremioPuntualidad for concept 41, using its own AplicaUma flag and either the
    ''' PremioAsistenciaCp percentage or the PremioAsistenciaCc fixed amount. The same DNOM-based
    ''' cap applies only to computed values, and nothing is added to PGR1 or PGR2.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                    ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim mSALARIO As Double = CDbl(IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf))
            Dim mDIAS As Double = mCONCEPTOS.Item("DNOM").Total
            Dim mTOPE As Double = mSALARIO * mDIAS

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
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" AndAlso (mTRABAJADOR.TipoTrabajador.Trim = "CEM" Or mTRABAJADOR.TipoTrabajador.Trim = "CJG" Or mTRABAJADOR.TipoTrabajador.Trim = "CAL" Or mTRABAJADOR.TipoTrabajador.Trim = "SAJ") Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            .Total = mSALARIO * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    End If
                    If .Total >= mTOPE Then .Total = mTOPE
                End If
                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function
#End Region

End Class
