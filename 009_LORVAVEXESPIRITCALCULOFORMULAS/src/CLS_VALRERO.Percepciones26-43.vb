' Computes concepts '26' to '43' for one worker and one period in mCONCEPTOS. Each function reads
' the capture fields of its own entry (Capturado, Cap1 to Cap3) and writes back its Total, Exento
' and Gravado. Several functions also add their non-exempt share to the shared entries PGR1, PGR2,
' PGR3 or PSGR. Several read day counts or other concepts' Totals from the same collection, so
' their results depend on what earlier calculations already stored there. Exempt limits come from
' the global gPARAMS02, and for '30' and '42' they are reduced by amounts already accumulated in
' mANUALES. Every function catches any exception, shows it in a MessageBox prefixed with its own
' name, and returns Nothing, since none assigns a return value.
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS
Imports System.Windows.Forms
Namespace Global.LORVAVEX.ESPIRIT.CALCULO.FORMULAS
    Partial Public Class CLS_VALRERO
        Implements I_FORMULARIO

        ''' <summary>
        ''' Concept '26': when captured, Total becomes Cap1; otherwise Total keeps whatever value it
        ''' already held. The whole Total is then placed in Exento, Gravado is zero, and no
        ''' accumulator is touched.
        ''' </summary>
        Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object

            Try
                With mCONCEPTOS
                    If .Item("26").Capturado Then
                        .Item("26").Total = .Item("26").Cap1
                    End If

                    .Item("26").Exento = .Item("26").Total
                    .Item("26").Gravado = 0
                End With
            Catch ex As Exception
                ' An exception from any step above is shown and swallowed, and fields written
                ' before the failure keep their new values.
                MessageBox.Show("p_26_RembolsoResponsabilidad : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Unlike '26', Total is first reset to 0, so an uncaptured concept '27' ends with Total,
        ''' Exento and Gravado all zero rather than carrying an earlier value.
        ''' </summary>
        Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            Try
                With mCONCEPTOS
                    .Item("27").Total = 0
                    If .Item("27").Capturado Then
                        .Item("27").Total = .Item("27").Cap1
                    End If

                    .Item("27").Exento = .Item("27").Total
                    .Item("27").Gravado = 0
                End With
            Catch ex As Exception
                MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
            End Try

        End Function

        Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            'interes

            Try
                With mCONCEPTOS
                    ' Takes the first nonzero of Cap1, Cap2 and Cap3 whether or not Capturado is
                    ' set. If all three are zero, Total is left as it was.
                    If .Item("28").Cap1 <> 0 Then
                        .Item("28").Total = .Item("28").Cap1

                    ElseIf .Item("28").Cap2 <> 0 Then
                        .Item("28").Total = .Item("28").Cap2

                    ElseIf .Item("28").Cap3 <> 0 Then
                        .Item("28").Total = .Item("28").Cap3
                    End If
                    ' Both shares are forced to 0 and nothing is accumulated, so concept '28'
                    ' counts in neither Exento nor Gravado.
                    .Item("28").Exento = 0
                    .Item("28").Gravado = 0
                End With
            Catch ex As Exception
                MessageBox.Show("p_28_INTERESES_ : " + ex.Message)
            End Try
        End Function

        Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            'ingreso

            Try
                With mCONCEPTOS
                    ' Same first-nonzero choice as concept '28', also independent of Capturado.
                    ' With all captures at zero, the previous Total is kept and still flows into
                    ' PGR1 below.
                    If .Item("29").Cap1 <> 0 Then
                        .Item("29").Total = .Item("29").Cap1

                    ElseIf .Item("29").Cap2 <> 0 Then
                        .Item("29").Total = .Item("29").Cap2

                    ElseIf .Item("29").Cap3 <> 0 Then
                        .Item("29").Total = .Item("29").Cap3
                    End If


                    ' This is an addition, so running the function twice in one calculation counts
                    ' concept '29' in PGR1 twice.
                    .Item("PGR1").Total += .Item("29").Total

                    .Item("29").Exento = 0
                    .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Concept '29A' uses only Cap1, and only when Capturado is set. The whole amount is
        ''' treated as Gravado and added to PGR1.
        ''' </summary>
        Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            'ingreso

            Try
                With mCONCEPTOS
                    If .Item("29A").Capturado Then
                        .Item("29A").Total = .Item("29A").Cap1
                    End If

                    .Item("PGR1").Total += .Item("29A").Total

                    .Item("29A").Exento = 0
                    .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_29A_DIF_DE_SALARIO : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Overridable, so a derived class can replace this rule. Total comes from a captured
        ''' amount or from days times SueldoDiario. It is then split against a yearly exempt limit
        ''' of 30 days of UMA_Diario or SalarioMinimoDf, less what EX30 has already accumulated for
        ''' the year.
        ''' </summary>
        Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object
            'ingreso
            Try
                '************************************************************************************************************
                'TOTALES NECESARIOS PARA COMPLETAR PERCEPCIONES
                With mCONCEPTOS

                    If .Item("30").Capturado Then

                        '-------------------- CAPTURADO -----------------------
                        If mCONCEPTOS.Item("30").Cap2 <> 0 Then  'Aguinaldo
                            ' A nonzero Cap2 is taken as the finished amount and wins over Cap1.
                            .Item("30").Total = mCONCEPTOS.Item("30").Cap2

                        ElseIf mCONCEPTOS.Item("30").Cap1 <> 0 Then  'Dias
                            ' Cap1 is a day count here. Example: 15 days at a SueldoDiario of 200
                            ' give a Total of 3000.
                            .Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                        ElseIf mCONCEPTOS.Item("30").Cap1 = 0 Then  'cero
                            .Item("30").Total = 0

                        Else

                            .Item("30").Total = 0

                        End If

                    Else

                        '-------------------------- NO CAPTURADO -------------------------

                        .Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    End If


                    'TOTAL EXENTO
                    Dim mEXENTO As Double
                    ' Exento_UMA picks the base of the limit. For example, a base of 100 gives a
                    ' yearly limit of 3000.
                    mEXENTO = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)


                    ' The two values are compared by their string forms. When they print
                    ' identically, nothing remains of the limit; otherwise the year's accumulated
                    ' exempt amount is subtracted, and a negative remainder is clamped to 0 on the
                    ' next step.
                    If CStr(mEXENTO) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                        mEXENTO = 0
                    Else
                        mEXENTO -= mANUALES.Item("EX30").AcumuladoAnual
                    End If

                    mEXENTO = IIf(mEXENTO <= 0, 0, mEXENTO)


                    ' Worked case: limit 3000 and 1000 already accumulated leave 2000. A Total of
                    ' 2500 then gives Exento 2000, Gravado 500, an EX30 Total of 2000, and adds
                    ' 500 to PGR2. A Total within the remainder is fully exempt and adds 0.
                    If .Item("30").Total > mEXENTO Then
                        ' This EX30 entry in mCONCEPTOS holds this period's exempt amount,
                        ' separate from the yearly EX30 entry in mANUALES that reduced the limit.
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

        ''' <summary>
        ''' Concept '31': when captured, the first nonzero capture becomes Total, or 0 if none is
        ''' nonzero; when not captured, Total keeps its prior value. The exempt limit is a flat 15
        ''' times the chosen daily base, with no deduction for earlier payments, so every call gets
        ''' the full limit.
        ''' </summary>
        Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            'ingreso
            Dim mEXENTO As Double
            Try
                'TOTALES NECESARIOS PARA COMPLETAR PERCEPCIONES
                With mCONCEPTOS
                    'TOTAL
                    If .Item("31").Capturado Then
                        If .Item("31").Cap1 <> 0 Then  'dias
                            ' Cap1 is copied as an amount; no daily wage is applied to it.
                            .Item("31").Total = .Item("31").Cap1

                        ElseIf .Item("31").Cap2 <> 0 Then  'PTU
                            .Item("31").Total = .Item("31").Cap2

                        ElseIf .Item("31").Cap3 <> 0 Then  'medio dia
                            .Item("31").Total = .Item("31").Cap3

                        Else
                            .Item("31").Total = 0
                        End If
                    End If

                    'TOTAL EXENTO
                    mEXENTO = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                    ' Example: a base of 100 gives a limit of 1500. A Total of 2000 then yields
                    ' EX31 and Exento of 1500 and Gravado of 500, and adds 500 to PGR3.
                    If .Item("31").Total > mEXENTO Then
                        .Item("EX31").Total = mEXENTO
                        .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                        .Item("31").Exento = mEXENTO
                        .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                    Else
                        .Item("EX31").Total = .Item("31").Total
                        .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                        .Item("31").Exento = .Item("31").Total
                        .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                    End If

                End With
            Catch ex As Exception
                MessageBox.Show("p_31_PTU_PAGO_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept '31A': a nonzero Cap3 is used directly as the amount. Otherwise Total is Cap1
        ''' times Cap2; for instance 10 × 250 gives 2500. The full Total is Gravado and is added to
        ''' PGR2.
        ''' </summary>
        Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            'ingreso

            Try
                With mCONCEPTOS

                    If .Item("31A").Capturado Then
                        If .Item("31A").Cap3 <> 0 Then
                            .Item("31A").Total = .Item("31A").Cap3
                        Else
                            .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                        End If
                    End If
                    .Item("PGR2").Total += .Item("31A").Total
                    .Item("31A").Exento = 0
                    .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Shares the '31A' entry with p_31A_COMPENSACION_PTU_, but takes Cap1 alone as the amount
        ''' and adds it to PGR1 rather than PGR2.
        ''' </summary>
        Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            'ingreso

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
                MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " + ex.Message)
            End Try

        End Function


        ''' <summary>
        ''' Concept '32B': when captured, Total is Cap1 if nonzero, else Cap2, else 0; when not
        ''' captured, the prior Total stays. The full amount is Gravado and is added to PGR2.
        ''' </summary>
        Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            'ingreso

            Try
                With mCONCEPTOS
                    'GRATIFICACION RETIRO------------------------------------------------------------------------
                    If mCONCEPTOS.Item("32B").Capturado Then
                        If mCONCEPTOS.Item("32B").Cap1 <> 0 Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap1

                        ElseIf mCONCEPTOS.Item("32B").Cap2 <> 0 Then
                            mCONCEPTOS.Item("32B").Total = mCONCEPTOS.Item("32B").Cap2
                        Else
                            mCONCEPTOS.Item("32B").Total = 0
                        End If
                    End If

                    'GRATIFICACION RETIRO--------------------------------------------------------------------------------------------------------------------------------------------
                    .Item("PGR2").Total += .Item("32B").Total
                    mCONCEPTOS.Item("32B").Exento = 0
                    mCONCEPTOS.Item("32B").Gravado = mCONCEPTOS.Item("32B").Total - mCONCEPTOS.Item("32B").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_32B_GRATIF_RETIRO_() : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept '35': a captured Cap1 becomes Total. Whatever Total holds is then fully Gravado
        ''' and added to PGR1.
        ''' </summary>
        Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            'ingreso

            Try
                With mCONCEPTOS
                    'TOTALES NECESARIOS PARA COMPLETAR PERCEPCIONES

                    If mCONCEPTOS.Item("35").Capturado Then
                        mCONCEPTOS.Item("35").Total = mCONCEPTOS.Item("35").Cap1
                    End If

                    .Item("PGR1").Total += .Item("35").Total
                    mCONCEPTOS.Item("35").Exento = 0
                    mCONCEPTOS.Item("35").Gravado = mCONCEPTOS.Item("35").Total - mCONCEPTOS.Item("35").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_35_PROPINAS_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept '40' either takes a captured amount (the first nonzero capture) or derives one
        ''' from days times SueldoDiario times a rate chosen by CategoriaFactor. The result is
        ''' entirely Gravado, and no accumulator is updated here.
        ''' </summary>
        Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            'ingreso
            Try

                Dim mUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                With mCONCEPTOS.Item("40")

                    Dim TotalGravado, DiasP, Dias, Prestacion As Double

                    DiasP = mPERIODO.Dias

                    ' The value is trimmed first. Only "C" selects PremioPuntualidadCp; any other
                    ' value selects PremioPuntualidadSp.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        Prestacion = gPARAMS02.PremioPuntualidadCp
                    Else
                        Prestacion = gPARAMS02.PremioPuntualidadSp
                    End If


                    If .Capturado Then
                        '-------------------- CAPTURADO -----------------------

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
                        '-------------------------- NO CAPTURADO -------------------------
                        Dias = mCONCEPTOS.Item("DVIG").Total +
                               mCONCEPTOS.Item("DVAC").Total +
                               mCONCEPTOS.Item("DIASC").Total +
                               mCONCEPTOS.Item("DIASZ").Total +
                               mCONCEPTOS.Item("SEPD").Total

                        ' The day sum is capped at the period length before DPEND is added, so
                        ' DPEND can push Dias beyond mPERIODO.Dias. The later clamp only removes
                        ' negative counts.
                        Dias = IIf(Dias > DiasP, DiasP, Dias)

                        Dias += mCONCEPTOS.Item("DPEND").Total

                        Dias = IIf(Dias < 0, 0, Dias)

                        ' Cap3 keeps the day count that the computed amount was based on.
                        .Cap3 = Dias
                        TotalGravado = mTRABAJADOR.SueldoDiario * Dias
                        ' Example: in a 15-day period, days summing to 16 are capped to 15, and
                        ' DPEND of 1 brings them to 16. At a SueldoDiario of 200 that gives 3200,
                        ' and a rate of 0.1 gives a Total of 320.
                        .Total = TotalGravado * Prestacion

                        ' Any DIASF or DIASS days cancel the whole computed amount.
                        If mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total > 0 Then
                            .Total = 0
                        End If

                    End If

                    'TOTAL EXENTO

                    .Exento = 0

                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_40_PremioPuntualidad : " + ex.Message)
            End Try
        End Function

        Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            'ingreso
            Try
                With mCONCEPTOS
                    If .Item("40A").Capturado Then
                        .Item("40A").Total = .Item("40A").Cap1
                    End If

                    .Item("PGR1").Total += .Item("40A").Total

                    .Item("40A").Exento = 0
                    .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_40A_DESPENSA_C_MONTO : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept '41' uses the same day count as concept '40'. It multiplies by mUMA (UMA_Diario
        ''' when AplicaUma is "SI", otherwise SalarioMinimoDf) instead of SueldoDiario, and DIASF or
        ''' DIASS days do not cancel it.
        ''' </summary>
        Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            'ingreso
            Try
                Dim mUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                With mCONCEPTOS.Item("41")
                    Dim TotalGravado, DiasP, Dias As Double

                    DiasP = mPERIODO.Dias

                    If .Capturado Then
                        '-------------------- CAPTURADO -----------------------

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
                        '-------------------------- NO CAPTURADO -------------------------
                        Dias = mCONCEPTOS.Item("DVIG").Total +
                               mCONCEPTOS.Item("DVAC").Total +
                               mCONCEPTOS.Item("DIASC").Total +
                               mCONCEPTOS.Item("DIASZ").Total +
                               mCONCEPTOS.Item("SEPD").Total

                        Dias = IIf(Dias > DiasP, DiasP, Dias)

                        Dias += mCONCEPTOS.Item("DPEND").Total
                        Dias = IIf(Dias < 0, 0, Dias)

                        ' Example: an mUMA of 100 and 16 days give 1600, which the Cp or Sp rate
                        ' then scales.
                        TotalGravado = mUMA * Dias

                        .Cap3 = Dias

                        ' The rate is chosen by the trimmed CategoriaFactor: "C" uses
                        ' PremioAsistenciaCp and anything else uses PremioAsistenciaSp.
                        If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                            .Total = TotalGravado * gPARAMS02.PremioAsistenciaCp
                        Else
                            .Total = TotalGravado * gPARAMS02.PremioAsistenciaSp
                        End If

                    End If
                    'TOTAL EXENTO

                    .Exento = 0

                    .Gravado = .Total - .Exento
                End With
            Catch ex As Exception
                MessageBox.Show("p_41_PremioAsistencia : " + ex.Message)
            End Try
        End Function

        ''' <summary>
        ''' Concept '42' produces an amount, then splits it into an Exento part limited by a monthly
        ''' allowance less EX42's accumulated monthly amount; the remainder is added to PSGR. When
        ''' MOD_CALCULO is "F" and the entry is not marked IsFiniquito, the concept is zeroed.
        ''' </summary>
        Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION, ByVal MOD_CALCULO As String) As Object
            'ingreso
            Dim DiasNomina, DiasP, Dias, TotalGravado, T_FONDO As Double
            Dim Vacaciones As Double = 0
            Dim Descansos As Double = 0

            Try

                ' Only the innermost With applies to the leading dots, so every .Item below reads
                ' from mCONCEPTOS.
                With mPERIODO
                    With mTRABAJADOR
                        With mCONCEPTOS
                            ' mUMA sets the cap and mEXENTO_UMA sets the exempt limit. They can
                            ' use different bases because AplicaUma and Exento_UMA are separate
                            ' settings.
                            Dim mUMA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                            Dim mEXENTO_UMA As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            'SE EXENTO = UMA*30.4166 * 10 * 13%
                            Dim TOTAL_X_MES As Double = mUMA * 30.4166 * 10 * 0.13

                            'QUINCENAL DEBE DE SER LA MITAD DEL TOTAL_X_MES
                            TOTAL_X_MES /= 2

                            ' The cap uses 30.4166 days and is halved, while the exempt limit uses
                            ' 30 days and is not halved. With both bases at 100, the cap is about
                            ' 1977.08 and the limit is 3900.
                            Dim EXENTO As Double = mEXENTO_UMA * 30 * 10 * 0.13
                            ' Subtracting EX42's accumulated monthly amount leaves the unused part
                            ' of the limit; for example 3900 − 1000 = 2900. A negative remainder
                            ' is clamped to 0.
                            EXENTO -= mANUALES.Item("EX42").AcumuladoMensual

                            EXENTO = IIf(EXENTO <= 0, 0, EXENTO)

                            DiasP = mPERIODO.Dias

                            'CAPTURADO*******************************************************
                            If .Item("42").Capturado Then

                                '------------------- ENTRA SALDO CAPTURADO ---------------
                                If .Item("42").Cap1 <> 0 Then
                                    ' In the captured path the amount is Cap1 exactly as entered,
                                    ' and the cap is not applied to it.
                                    .Item("42").Total = .Item("42").Cap1
                                    TotalGravado = .Item("42").Total
                                Else
                                    TotalGravado = 0
                                    .Item("42").Total = TotalGravado
                                End If

                                'DEJA EXENTO SOLO EN FINIQUITO**********************************
                                If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                                    ' All captures and the Total are zeroed and Capturado is
                                    ' cleared, so the entry reads as uncaptured afterwards and its
                                    ' Exento works out to 0.
                                    TotalGravado = 0
                                    .Item("42").Cap1 = TotalGravado
                                    .Item("42").Cap2 = TotalGravado
                                    .Item("42").Cap3 = TotalGravado
                                    .Item("42").Total = TotalGravado
                                    .Item("42").Capturado = False
                                End If


                                ' Exento is the smaller of the amount and the remaining limit.
                                If TotalGravado > EXENTO Then
                                    .Item("42").Exento = EXENTO
                                Else
                                    .Item("42").Exento = TotalGravado
                                End If
                                '*****************************************************************



                            Else

                                '----------------------SE ENTRA SALDO----------------------------------
                                Dias = .Item("DVIG").Total +
                                       .Item("DVAC").Total +
                                       .Item("SEPD").Total +
                                       .Item("DFXV").Total


                                ' DiasNomina is DNOM plus these day counts, minus DAUS, floored at
                                ' 0. For example, DNOM 13 plus 2 such days minus 0 gives 15.
                                Descansos = .Item("DVAC").Total +
                                            .Item("DIASC").Total +
                                            .Item("DPEND").Total +
                                            .Item("DDESC").Total +
                                            .Item("SEPD").Total

                                Vacaciones = .Item("DAUS").Total

                                DiasNomina = .Item("DNOM").Total + Descansos - Vacaciones

                                If DiasNomina <= 0 Then DiasNomina = 0
                                Dim mPrestacion As Double

                                ' Only the first character of the trimmed TipoTrabajador matters:
                                ' "S" picks FondoAhorroSp, and any other value picks
                                ' FondoAhorroCp.
                                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                    mPrestacion = gPARAMS02.FondoAhorroSp
                                Else
                                    mPrestacion = gPARAMS02.FondoAhorroCp
                                End If

                                ' Concept '14''s Total is part of the base, so that concept must
                                ' already hold its value for this period when this runs. Example:
                                ' 300 × 15 days + 500 = 5000, and a rate of 0.13 gives 650.
                                TotalGravado = ((mTRABAJADOR.SueldoDiario * DiasNomina) + .Item("14").Total) * mPrestacion
                                ' Cap1 keeps the day count behind the computed amount.
                                .Item("42").Cap1 = DiasNomina
                                .Item("42").Total = TotalGravado

                                'DEJA EXENTO SOLO EN FINIQUITO****************************************
                                If MOD_CALCULO = "F" And .Item("42").IsFiniquito = False Then
                                    TotalGravado = 0
                                    .Item("42").Cap1 = TotalGravado
                                    .Item("42").Cap2 = TotalGravado
                                    .Item("42").Cap3 = TotalGravado
                                    .Item("42").Total = TotalGravado
                                    .Item("42").Capturado = False
                                End If


                                ' The cap applies only on this computed path. With the figures
                                ' above, 650 is below 1977.08 and stays unchanged, and it is fully
                                ' exempt against a remainder of 2900.
                                If TotalGravado > TOTAL_X_MES Then
                                    TotalGravado = TOTAL_X_MES

                                End If


                                'TOTAL EXENTO*****************************************************
                                If TotalGravado > EXENTO Then
                                    .Item("42").Exento = EXENTO
                                Else
                                    .Item("42").Exento = TotalGravado
                                End If


                            End If

                            ' Total is rewritten from TotalGravado, so a computed amount above the
                            ' cap is stored as the capped value.
                            .Item("42").Total = TotalGravado
                            .Item("EX42").Total = .Item("42").Exento
                            ' Only the non-exempt part goes to PSGR. With a Total of 650 and EX42
                            ' of 650, PSGR gains 0.
                            .Item("PSGR").Total += (.Item("42").Total - .Item("EX42").Total)
                        End With
                    End With
                End With
            Catch ex As Exception
                MessageBox.Show("p_42_FONDO_AHORRO_ : " + ex.Message)
            End Try

        End Function

        ''' <summary>
        ''' Concept '42A': when captured, Total is the first nonzero capture, or 0 if none; when not
        ''' captured, the prior Total stays. Exento and Gravado are both 0, and nothing is
        ''' accumulated.
        ''' </summary>
        Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, ByVal mSALDOS As CLS_SALDOS_COLLECTION, ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
            'ingreso
            Try
                With mCONCEPTOS.Item("42A")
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

                    End If
                    .Exento = 0
                    .Gravado = 0
                End With
            Catch ex As Exception
                MessageBox.Show("p_42A_InteresesFondoAhorro : " + ex.Message)
            End Try

        End Function

        Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
            'ingreso
            Try
                With mCONCEPTOS
                    ' The first nonzero capture is used regardless of Capturado. If all captures
                    ' are zero, the earlier Total is kept and is still added in full to PGR1 as
                    ' Gravado.
                    If .Item("43").Cap1 <> 0 Then
                        .Item("43").Total = .Item("43").Cap1

                    ElseIf .Item("43").Cap2 <> 0 Then
                        .Item("43").Total = .Item("43").Cap2

                    ElseIf .Item("43").Cap3 <> 0 Then
                        .Item("43").Total = .Item("43").Cap3
                    End If

                    .Item("PGR1").Total += .Item("43").Total

                    'EXENTO
                    .Item("43").Exento = 0

                    .Item("43").Gravado = .Item("43").Total - .Item("43").Exento

                End With
            Catch ex As Exception
                MessageBox.Show("p_43_ValesGasolina_ : " + ex.Message)
            End Try

        End Function

    End Class
End Namespace
