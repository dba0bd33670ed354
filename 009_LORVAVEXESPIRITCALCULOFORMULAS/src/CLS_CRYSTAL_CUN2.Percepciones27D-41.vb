' Computes one pay concept per method for a worker and period, working in place on the shared
' mCONCEPTOS collection keyed by concept code. Each method takes a captured amount from Capturado
' and Cap1..Cap3, or derives one from gPARAMS02 rates, the MOD_TABLAS lookup table and day counts
' such as DNOM, DVIG and DAUS. It then splits Total into Exento and Gravado. Most methods also add
' an amount into the running accumulators PGR1 or PGR2, so these must be only incremented once per
' calculation and day concepts must already hold their totals. The bonus methods read the year's
' EX30 accumulation from mANUALES. Exceptions are shown in a message box and swallowed, so values
' written before a failure remain.
Imports System.Windows.Forms
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL

Partial Public Class CLS_CRYSTAL_CUN2
    Implements I_FORMULARIO

#Region "AYUDA_TRANSPORTE"
    ''' <summary>
    ''' Concept 27D takes the captured Cap1 as a flat amount. Total is cleared first, so an
    ''' uncaptured call yields 0 rather than a leftover value. The whole amount is added to PGR1 and
    ''' is fully taxable. PGR1 is only ever added to, so calling this twice for the same calculation
    ''' counts the amount twice.
    ''' </summary>
    Function p_27D_AYUDA_TRANSPORTE_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27D").Total = 0
                If .Item("27D").Capturado Then
                    .Item("27D").Total = .Item("27D").Cap1
                End If
                .Item("PGR1").Total += .Item("27D").Total

                .Item("27D").Exento = 0
                .Item("27D").Gravado = .Item("27D").Total - .Item("27D").Exento
            End With
        Catch ex As Exception
            ' Any exception is shown and swallowed, and values already written before it, such as
            ' the PGR1 increment, stay in place.
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "UTILES_ESCOLARES"
    ''' <summary>
    ''' Concept 27E follows the same pattern as 27D: reset, take Cap1 if captured, add to PGR1, with
    ''' Exento always 0.
    ''' </summary>
    Function p_27E_UTILES_ESCOLARES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("27E").Total = 0
                If .Item("27E").Capturado Then
                    .Item("27E").Total = .Item("27E").Cap1
                End If
                .Item("PGR1").Total += .Item("27E").Total

                .Item("27E").Exento = 0
                .Item("27E").Gravado = .Item("27E").Total - .Item("27E").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "AYUDA_DEFUNCION"
    ''' <summary>
    ''' Concept 28 follows the same pattern as 27D: reset, take Cap1 if captured, add to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function p_28_AYUDA_DEFUNCION_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("28").Total = 0
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If
                .Item("PGR1").Total += .Item("28").Total

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "BONO"
    ''' <summary>
    ''' Concept 29 follows the 27D pattern. p_29_OTRAS_PERCEPCIONES_ also writes concept 29 and adds
    ''' it to PGR1, so running both adds concept 29 to PGR1 twice.
    ''' </summary>
    Function p_29_BONO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29").Total = 0
                If .Item("29").Capturado Then
                    .Item("29").Total = .Item("29").Cap1
                End If
                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_BONO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "BONO_PRODUCTIVIDAD"
    ''' <summary>
    ''' Concept 29B follows the 27D pattern: reset, take Cap1 if captured, add to PGR1, fully
    ''' taxable.
    ''' </summary>
    Function p_29B_BONO_PRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                .Item("29B").Total = 0
                If .Item("29B").Capturado Then
                    .Item("29B").Total = .Item("29B").Cap1
                End If
                .Item("PGR1").Total += .Item("29B").Total

                .Item("29B").Exento = 0
                .Item("29B").Gravado = .Item("29B").Total - .Item("29B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "OTRAS PERCEPCIONES"
    ''' <summary>
    ''' Concept 29 takes the first non-zero value of Cap1, Cap2 and Cap3 without checking Capturado.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When all three are zero, Total is not assigned and keeps whatever it held
                ' before, and that value is still added to PGR1 and reported as taxable.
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
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region "AGUINALDO_IMSS"
    ''' <summary>
    ''' Splits concept 30 into an exempt part and a taxable part. The exempt limit is 30 daily units
    ''' less what EX30 has already accumulated this year, and the taxable part is added to PGR2.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' When captured, Cap1 is a number of days multiplied by SueldoDiario, and Cap2 is
                ' taken as an amount only if Cap1 is zero. When not captured, Cap1 is always
                ' treated as days. For example, 15 days at 300 gives 4500.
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


                ' Exento_UMA chooses the daily base: 30 × UMA_Diario or 30 × SalarioMinimoDf.
                Dim mEXENTO As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

                ' The limit and the annual accumulation are compared as text. When they are equal
                ' the remaining limit is 0, otherwise the accumulation is subtracted.
                If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    mEXENTO = 0
                Else
                    mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' The clamp stops an accumulation above the limit from producing a negative
                ' exemption.
                mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)

                ' Example: a limit of 3000 with 1000 accumulated leaves 2000. A Total of 2500 then
                ' gives EX30 and Exento of 2000, adds 500 to PGR2 and reports 500 as Gravado. When
                ' Total does not exceed the remaining limit, all of it is exempt and PGR2 receives
                ' 0.
                If .Item("30").Total > mEXENTO Then
                    .Item("EX30").Total = mEXENTO
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "AGUINALDO_NOMINA"
    ''' <summary>
    ''' Computes concept 30 and its EX30 exempt part, but unlike p_30_AGUINALDO_ it adds nothing to
    ''' PGR2. Inside the nested With blocks, unqualified members such as .FechaInicial, .Categoria
    ''' and .IsMesFin belong to mPERIODO, the innermost block. Worker and concept members are
    ''' written out in full.
    ''' </summary>
    Overridable Function p_30_AGUINALDONOM_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                          ByVal mPERIODO As CLS_PERIODO,
                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO

                        ' This 30-day limit is reduced by the annual EX30 accumulation, as in
                        ' p_30_AGUINALDO_.
                        Dim mEXENTO As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                        mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                        mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)
                        ' This is the number of days in the month of the period's start date, and
                        ' it is used only for the extra-day rule below.
                        Dim diasM As Integer = DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))

                        ' Here the captured Cap1 is the amount itself, not a number of days as in
                        ' p_30_AGUINALDO_.
                        If mCONCEPTOS.Item("30").Capturado Then

                            mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1

                            ' If the remaining limit equals Total exactly, the Else branch gives
                            ' the same result: everything is exempt and Gravado is 0.
                            If mEXENTO > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0.0
                            Else
                                mCONCEPTOS.Item("30").Exento = mEXENTO
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mEXENTO
                            End If

                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento

                        Else
                            ' VACA1 adds one day to the base only when all five conditions hold.
                            ' The month must have 31 days, the period's category must start with
                            ' Q, the period must be flagged as month end, the worker type must
                            ' start with C, and PagoConfianza must be set.
                            Dim VACA1 As Integer = 0

                            If diasM = 31 And Mid(.Categoria, 1, 1) = "Q" And .IsMesFin And Mid(mTRABAJADOR.TipoTrabajador.Trim(), 1, 1) = "C" And gPARAMS02.PagoConfianza Then
                                VACA1 = 1
                            End If

                            ' Completed years of service plus one. A December hire with a period
                            ' ending in January still gets 1.
                            Dim ANOS As Integer = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                            Dim rows() As DataRow
                            Dim FACTOR_AGUINALDO As Double

                            ' Looks up the bonus days for this worker type and seniority. Single
                            ' quotes in the type are doubled so the DataTable filter expression
                            ' stays valid, and antiguedad is compared as text.
                            rows = MOD_TABLAS.dbTIPOSINTEGRACION.Select("CLAVE_FACTOR = '" + mTRABAJADOR.TipoTrabajador.Trim().Replace("'", "''") + "' AND antiguedad = '" + CStr(ANOS) + "'")
                            ' If no row matches, FACTOR_AGUINALDO keeps its default of 0. Total
                            ' then becomes 0, and Exento, Gravado and EX30 all end up 0.
                            If rows.Length > 0 Then
                                FACTOR_AGUINALDO = CInt(rows(0).Item("dias_aguinaldo")) / 365
                            End If
                            ' Cap1 is overwritten with the daily factor, so after an uncaptured
                            ' run it no longer holds a captured value.
                            mCONCEPTOS.Item("30").Cap1 = FACTOR_AGUINALDO
                            ' Example: 15 bonus days give a factor of 15/365 ≈ 0.0411. DNOM 15 +
                            ' DPEND 0 + VACA1 1 makes 16 days, and at SueldoDiario 300 that gives
                            ' 0.0411 × 16 × 300 ≈ 197.26.
                            mCONCEPTOS.Item("30").Total = FACTOR_AGUINALDO * (mCONCEPTOS.Item("DNOM").Total + mCONCEPTOS.Item("DPEND").Total + VACA1) * mTRABAJADOR.SueldoDiario

                            If mEXENTO > mCONCEPTOS.Item("30").Total Then
                                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                                mCONCEPTOS.Item("30").Gravado = 0
                            Else
                                mCONCEPTOS.Item("30").Exento = mEXENTO
                                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mEXENTO
                            End If
                            ' In both branches EX30 records the exempt part of this period's
                            ' bonus.
                            mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Exento

                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "PTU_PAGO"
    ''' <summary>
    ''' When captured, concept 31 takes the first non-zero of Cap1..Cap3, or 0. When not captured,
    ''' Total is left as it already was. The exempt limit is 15 daily units of UMA or minimum wage,
    ''' with no reduction for earlier payments.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                           ByVal mPERIODO As CLS_PERIODO,
                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                Dim mEXENTO As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' Example: with a limit of 1500 and a Total of 2000, EX31 and Exento are 1500, and
                ' 500 is added to PGR2 as Gravado. A Total at or under the limit is fully exempt.
                If .Item("31").Total > mEXENTO Then
                    .Item("EX31").Total = mEXENTO

                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mEXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "GRATIFICACION_ESPECIAL"
    ''' <summary>
    ''' Unlike 27D, concept 31A does not reset Total. When not captured, the previous Total is kept
    ''' and added to PGR1 again, and it is fully taxable.
    ''' </summary>
    Function p_31A_GRATIFICACION_ESPECIAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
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
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "GRATIF_RETIRO"
    ''' <summary>
    ''' When captured, concept 32B takes the first non-zero of Cap1 and Cap2, or 0, and it is
    ''' untouched otherwise. The whole Total goes into PGR2 rather than PGR1 and is fully taxable.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
        ByVal mPERIODO As CLS_PERIODO,
        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
        End Try
    End Function
#End Region

#Region "PREMIO_PUNTUALIDAD"
    ''' <summary>
    ''' Concept 40 is either captured or computed from gPARAMS02 rates and days worked. A computed
    ''' amount is capped at the daily base times DNOM, and Exento is always 0.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                ' AplicaUma must be exactly "SI" to use UMA_Diario, and any other value selects
                ' SalarioMinimoDf.
                Dim mUMA_PP_DIA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mUMA_PP_MES As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mEXENTO As Double = mCONCEPTOS.Item("DNOM").Total
                ' The cap is the daily base times the DNOM days, for example 100 × 15 = 1500.
                Dim mEXENTO_MENSUAL As Double = mUMA_PP_DIA * mEXENTO
                Dim mCONCEPTO As CLS_CONCEPTO = .Item("40")

                ' Captured amounts are taken as given and skip the cap below.
                If mCONCEPTO.Capturado Then
                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If
                Else
                    ' Workers with CategoriaFactor "C" use the Cp/Cc parameters, and all others
                    ' use Sp/Sc. A positive Cp or Sp is a multiple of the daily base per day
                    ' worked (DVIG minus DAUS) and takes precedence. If neither parameter of the
                    ' pair is positive, Total is not assigned and keeps its earlier value.
                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            mCONCEPTO.Total = mUMA_PP_DIA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            ' Cc is a flat amount and does not depend on the days worked.
                            mCONCEPTO.Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            mCONCEPTO.Total = mUMA_PP_DIA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            ' Sc is prorated over 15 days. For example, Sc 300 with DVIG 15 and
                            ' DAUS 1 gives 300 / 15 × 14 = 280.
                            mCONCEPTO.Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' Example: a base of 100, Sp 0.1 and 14 days give 140, which stays under a
                    ' 1500 cap. Any computed amount at or above the cap is replaced by the cap.
                    If mCONCEPTO.Total >= mEXENTO_MENSUAL Then
                        mCONCEPTO.Total = mEXENTO_MENSUAL
                    End If
                End If


                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
        End Try
    End Function
#End Region

#Region "PREMIO_PUNTUALIDAD_A"
    ''' <summary>
    ''' When captured, concept 40B takes Cap1. Otherwise it gets a fixed amount by ClavePuesto and
    ''' is cleared for uncovered absences, and it is always fully taxable.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    If mCONCEPTOS.Item("40B").Capturado Then
                        mCONCEPTOS.Item("40B").Total = mCONCEPTOS.Item("40B").Cap1
                    Else
                        ' These are absences not covered by DIAST, floored at 0 so that a larger
                        ' DIAST cannot count as negative absence.
                        Dim ausencias As Double = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        ausencias = IIf(ausencias < 0, 0, ausencias)
                        ' The checks run in sequence, so a later match overwrites an earlier one,
                        ' and a key that matches none leaves Total unchanged. For example,
                        ' "018332" does not start with "188", "187" or "32", so only its exact
                        ' match sets 400.
                        If Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If
                        If Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If
                        If Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 400
                        End If
                        If .ClavePuesto.Trim = "018332" Then
                            mCONCEPTOS.Item("40B").Total = 400
                        End If
                        If .ClavePuesto.Trim = "0122187" Then
                            mCONCEPTOS.Item("40B").Total = 325
                        End If
                        ' Any of the listed keys loses the whole amount when at least one absence
                        ' is uncovered. For example, DAUS 2 with DIAST 1 gives ausencias 1 and a
                        ' Total of 0.
                        If (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187" Or .ClavePuesto.Trim = "018332" Or .ClavePuesto.Trim = "0122187") AndAlso ausencias > 0 Then
                            mCONCEPTOS.Item("40B").Total = 0
                        End If
                    End If
                    mCONCEPTOS.Item("40B").Exento = 0
                    mCONCEPTOS.Item("40B").Gravado = mCONCEPTOS.Item("40B").Total - mCONCEPTOS.Item("40B").Exento
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " + ex.Message)
        End Try
    End Function
#End Region

#Region "PREMIO_ASISTENCIA"
    ''' <summary>
    ''' Concept 41 mirrors p_40_PremioPuntualidad: a captured value, or an amount computed from the
    ''' PremioAsistencia parameters and days worked, capped at the daily base times DNOM, and fully
    ''' taxable.
    ''' </summary>
    Function p_41_PremioAsistencia(
                                    ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                Dim mUMA_PP_DIA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                Dim mUMA_PP_MES As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                Dim mEXENTO As Double = mCONCEPTOS.Item("DNOM").Total
                Dim mEXENTO_MENSUAL As Double = mUMA_PP_DIA * mEXENTO
                Dim mCONCEPTO As CLS_CONCEPTO = .Item("41")


                If mCONCEPTO.Capturado Then

                    If mCONCEPTO.Cap1 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap1
                    ElseIf mCONCEPTO.Cap2 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap2
                    ElseIf mCONCEPTO.Cap3 <> 0 Then
                        mCONCEPTO.Total = mCONCEPTO.Cap3
                    Else
                        mCONCEPTO.Total = 0
                    End If

                Else

                    If mTRABAJADOR.CategoriaFactor.Trim() = "C" Then
                        If gPARAMS02.PremioAsistenciaCp > 0 Then
                            mCONCEPTO.Total = mUMA_PP_DIA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            mCONCEPTO.Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' For workers outside category "C", Sc is tested before Sp, the reverse of
                        ' p_40_PremioPuntualidad. When both are positive, the amount prorated over
                        ' 15 days is used here.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            mCONCEPTO.Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            mCONCEPTO.Total = mUMA_PP_DIA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If

                    ' As in concept 40, only computed amounts are capped, and a Total equal to the
                    ' cap stays at the cap.
                    If mCONCEPTO.Total >= mEXENTO_MENSUAL Then
                        mCONCEPTO.Total = mEXENTO_MENSUAL
                    End If
                End If
                mCONCEPTO.Exento = 0
                mCONCEPTO.Gravado = mCONCEPTO.Total - mCONCEPTO.Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
        End Try
    End Function
#End Region

End Class
