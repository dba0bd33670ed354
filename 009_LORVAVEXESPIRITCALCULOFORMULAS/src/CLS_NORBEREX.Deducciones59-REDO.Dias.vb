' Deduction and day-count concept totals for one worker in one payroll period, written into the
' shared mCONCEPTOS collection keyed by concept code. Each method reads a concept's captured
' amounts (Cap1, Cap2, Cap3) and its Capturado flag and writes Total; a few also zero Exento and
' Gravado or derive Total from other concepts. Several methods read totals such as DVIG, DICG,
' PERC and 29, so those concepts must already be computed when the methods run. Every method
' catches its own exception and shows the message in a blocking MessageBox, so a failure leaves
' that concept's Total as it was and the remaining methods still run. None of these functions
' returns a value, so callers get Nothing and must read the results from the concept collection.
Imports System.Data.OleDb
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.CALCULO.FORMULAS.MOD_FUNCIONES
Imports MINETRA
Imports LORVAVEX.PROCNASA.VB

Partial Public Class CLS_NORBEREX
    Implements I_FORMULARIO


    ''' <summary>
    ''' Computes concept 59 either from the captured Cap1 or, when nothing was captured, as a daily
    ''' amount (20% of the UMA or the minimum wage) times the worked days for the period. Worked
    ''' days come from the DVIG and DICG totals, so both must be filled before this runs. Example:
    ''' with a daily base of 100, DVIG 15, DICG 0, 2 incapacity days and 1 absence day, the daily
    ''' amount is 20, worked days are 12 and Total becomes 240.
    ''' </summary>
    Public Function d_59_ALIMENTOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                ' Incapacity and absence days reduce the period days. If they exceed DVIG plus
                ' DICG, the difference goes negative, which the next line clamps to zero so the
                ' concept never turns into a payment.
                Dim DiasTrabajados As Double = (.Item("DVIG").Total + .Item("DICG").Total) - mTRABAJADOR.DiasIncapacidad - mTRABAJADOR.DiasAusentismo
                ' IIf returns Object, which is converted back to Double here. For example, 10
                ' period days minus 12 absences gives -2, stored as 0.
                DiasTrabajados = IIf(DiasTrabajados < 0, 0, DiasTrabajados)

                Dim PC_VAC_MENSUAL As Double = .Item("DVIG").Total
                If .Item("50").Capturado Then
                    Dim DiasPagarVacaciones As Double = mTRABAJADOR.DiasTrabajados
                    PC_VAC_MENSUAL = .Item("DVAC").Total
                End If


                Dim Faltas As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)


                ' IIf evaluates both branches, so UMA_Diario and SalarioMinimoDf are both read
                ' from gPARAMS02 whatever AplicaUma holds. Only the exact text "SI" selects the
                ' UMA; any other value, including lower case, selects the minimum wage.
                Dim SalarioDiarioDF As Double = IIf(.Item("59").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                ' Twenty percent of the selected daily base is the per-day amount multiplied by
                ' worked days in the non-captured branch below.
                Dim ImporteDiaAlimentos As Double = (SalarioDiarioDF) * 0.2
                Dim ImporteDiaAlimentosDiario As Double = ImporteDiaAlimentos / 8.33

                ' A captured concept overrides the formula completely; only Cap1 is used here, and
                ' a zero Cap1 gives a zero Total even when Cap2 or Cap3 hold values.
                If .Item("59").Capturado Then
                    If .Item("59").Cap1 <> 0 Then
                        .Item("59").Total = .Item("59").Cap1
                    Else
                        .Item("59").Total = 0
                    End If
                Else

                    ' Workers whose trimmed branch code starts with "29" get no deduction. Mid
                    ' with a shorter string returns what exists, so a one-character code "2" does
                    ' not match. A Nothing branch code makes Trim throw, which the catch below
                    ' reports.
                    If Mid(mTRABAJADOR.ClaveSucursal.Trim, 1, 2) = "29" Then
                        .Item("59").Total = 0
                    Else
                        .Item("59").Total = ((ImporteDiaAlimentos) * (DiasTrabajados))
                    End If

                End If

            End With
        Catch ex As Exception
            ' The exception is shown and swallowed, so concept 59 keeps whatever Total it had
            ' before the failing step.
            MessageBox.Show("d_59_ALIMENTOS_() : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Overridable, so a derived formulary class can replace this calculation while the other
    ''' concepts keep their base behaviour.
    ''' </summary>
    Public Overridable Function d_60_SEG_VIDA_CROC_(mTRABAJADOR As CLS_TRABAJADORc,
                                                    mPERIODO As CLS_PERIODO,
                                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try


            With mCONCEPTOS
                ' Captured input wins: the first nonzero of Cap1, Cap2 and Cap3 becomes Total. If
                ' all three are zero, no branch assigns, and Total keeps its previous value rather
                ' than being set to zero.
                If .Item("60").Capturado Then


                    If .Item("60").Cap1 <> 0 Then
                        .Item("60").Total = .Item("60").Cap1
                    ElseIf .Item("60").Cap2 <> 0 Then
                        .Item("60").Total = .Item("60").Cap2
                    ElseIf .Item("60").Cap3 <> 0 Then
                        .Item("60").Total = .Item("60").Cap3
                    End If


                Else
                    ' The automatic amount applies only when PERC already has a positive total.
                    ' With PERC at zero or negative, Total is left untouched, whatever it held
                    ' before.
                    If mCONCEPTOS.Item("PERC").Total > 0 Then
                        ' Or evaluates both comparisons, so a Nothing TipoTrabajador throws on the
                        ' first Trim. Only worker types SA and SB get the fixed amount from
                        ' gPARAMS02; every other type is set to zero.
                        If (mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB") Then
                            .Item("60").Total = gPARAMS02.SeguroVidaSindicato
                        Else
                            .Item("60").Total = 0
                        End If

                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_60_SEG_VIDA_CROC_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The saldos and annual concept collections are accepted but not read. Concept 64 is set from
    ''' Cap1 only when captured, even if Cap1 is zero; otherwise its Total is unchanged.
    ''' </summary>
    Public Function d_64_CAJA_DE_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION,
                                         mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("64").Capturado Then
                    .Item("64").Total = .Item("64").Cap1
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_64_CAJA_DE_AHORRO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The captured amount is applied first and then overridden by two later rules, so callers must
    ''' have computed PERC and concept 29 before calling.
    ''' </summary>
    Public Function d_64A_CAJA_DE_AHORRO_DIC_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION)
        Try


            With mCONCEPTOS
                If .Item("64A").Capturado Then
                    ' When captured, Cap1 is used and Cap2 and Cap3 are ignored; a zero Cap1
                    ' forces Total to zero.
                    If .Item("64A").Cap1 <> 0 Then
                        .Item("64A").Total = .Item("64A").Cap1
                    Else
                        .Item("64A").Total = 0
                    End If

                End If

                ' Runs whether or not the concept was captured. It zeroes 64A when PERC is exactly
                ' zero or when concept 29 has a positive total. Example: captured Cap1 of 500 with
                ' PERC 3000 and concept 29 at 0 stays 500; the same input with concept 29 at 150
                ' becomes 0. A negative PERC with concept 29 at zero keeps the amount.
                If .Item("PERC").Total = 0 Then
                    .Item("64A").Total = 0
                ElseIf .Item("29").Total > 0 Then
                    .Item("64A").Total = 0
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_64A_CAJA_DE_AHORRO_DIC_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Concept 65 is fetched once into mCONCEPTO and every read and write goes through that local
    ''' reference inside the With block.
    ''' </summary>
    Public Function d_65_DescuentoGafete(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lblnOk As Boolean = False
            Dim mCONCEPTO = mCONCEPTOS.Item("65")

            With mCONCEPTO
                ' When captured, Cap1 wins, then Cap2, then Cap3, and all three being zero gives a
                ' zero Total. When not captured, Total is left as it was.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                End If

                ' Exento and Gravado are reset on every call, captured or not, so this concept
                ' never carries an exempt or taxable split whatever was stored before.
                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_65_DescuentoGafete : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same cascade as concept 65, applied to concept 65A: first nonzero captured amount, zero when
    ''' all are zero, and the exempt and taxable parts cleared.
    ''' </summary>
    Public Function d_65A_TarjetaSalud(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lblnOk As Boolean = False
            Dim mCONCEPTO = mCONCEPTOS.Item("65A")

            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                End If

                ' Cleared unconditionally, including when Capturado is false and Total was not
                ' touched.
                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            ' The message label differs from the method name, so searching the method name will
            ' not find this text.
            MessageBox.Show("d_65_TarjetaSalud : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65B follows the same rules as 65 and 65A. The cascade only runs for captured
    ''' concepts, while the exempt and taxable reset always runs.
    ''' </summary>
    Public Function d_65B_AnticipoNomina(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lblnOk As Boolean = False
            Dim mCONCEPTO = mCONCEPTOS.Item("65B")

            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_65B_AnticipoNomina : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 66, which d_66_FUNCIONARIOS_Y_EMPLEADO_ below also writes with different
    ''' rules. When both run, the later call decides Total; only this one falls back to Cap2 and
    ''' Cap3 and clears Exento and Gravado.
    ''' </summary>
    Public Function d_66_Responsabilidad(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lblnOk As Boolean = False
            Dim mCONCEPTO = mCONCEPTOS.Item("66")

            With mCONCEPTO
                ' Example: captured with Cap1 0, Cap2 120 and Cap3 80 gives Total 120; with all
                ' three at zero, Total becomes 0.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                End If

                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_66_Responsabilidad : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 66A, which d_66A_CURSO_INGLES_ also writes. That method skips the Capturado
    ''' check and leaves the exempt and taxable parts alone, so the order of the two calls decides
    ''' the final values.
    ''' </summary>
    Public Function d_66A_Uniformes(mTRABAJADOR As CLS_TRABAJADORc,
                                    mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            Dim lblnOk As Boolean = False
            Dim mCONCEPTO = mCONCEPTOS.Item("66A")

            With mCONCEPTO
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 <> 0 Then
                            .Total = .Cap2
                        ElseIf .Cap3 <> 0 Then
                            .Total = .Cap3
                        Else
                            .Total = 0
                        End If
                    End If
                End If

                ' Reset unconditionally, as in the other concepts that share this cascade.
                .Exento = 0
                .Gravado = 0

            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_Uniformes : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the methods above, this one ignores Capturado: any nonzero captured field sets Total.
    ''' Precedence is Cap1, then Cap2, then Cap3. If all are zero, Total keeps its earlier value
    ''' instead of becoming zero.
    ''' </summary>
    Public Function d_65D_LIBROS_INGLES_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                ' Example: Cap1 0, Cap2 0, Cap3 45 gives Total 45; Cap1 10 with Cap3 45 gives 10.
                If .Item("65D").Cap1 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap1
                ElseIf .Item("65D").Cap2 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap2
                ElseIf .Item("65D").Cap3 <> 0 Then
                    .Item("65D").Total = .Item("65D").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65D_LIBROS_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same ungated cascade for concept 65E: the first nonzero of Cap1, Cap2 and Cap3 is copied to
    ''' Total, and all zeros leave Total unchanged.
    ''' </summary>
    Public Function d_65E_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65E").Cap1 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap1
                ElseIf .Item("65E").Cap2 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap2
                ElseIf .Item("65E").Cap3 <> 0 Then
                    .Item("65E").Total = .Item("65E").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65E_OTRAS_DEDUCCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65F uses the same ungated cascade. Exento and Gravado are not touched here, unlike
    ''' d_65A_TarjetaSalud.
    ''' </summary>
    Public Function d_65F_TARJETA_SALUD_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65F").Cap1 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap1
                ElseIf .Item("65F").Cap2 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap2
                ElseIf .Item("65F").Cap3 <> 0 Then
                    .Item("65F").Total = .Item("65F").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65F_TARJETA_SALUD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65G uses the same ungated first-nonzero rule, and Total is kept when all captured
    ''' fields are zero.
    ''' </summary>
    Public Function d_65G_UNIFORMES_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65G").Cap1 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap1
                ElseIf .Item("65G").Cap2 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap2
                ElseIf .Item("65G").Cap3 <> 0 Then
                    .Item("65G").Total = .Item("65G").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65G_UNIFORMES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65H follows the ungated cascade; nothing is derived from the worker or period
    ''' arguments.
    ''' </summary>
    Public Function d_65H_POBLADO_APOYO_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("65H").Cap1 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap1
                ElseIf .Item("65H").Cap2 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap2
                ElseIf .Item("65H").Cap3 <> 0 Then
                    .Item("65H").Total = .Item("65H").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_65H_POBLADO_APOYO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' The saldos collection is accepted but not read. When captured, only Cap1 counts, and a zero
    ''' Cap1 sets Total to zero. When not captured, Total is unchanged.
    ''' </summary>
    Public Function d_65I_CxC_HERRAMIENTAS_TRAB_(mTRABAJADOR As CLS_TRABAJADORc,
                                                 mPERIODO As CLS_PERIODO,
                                                 mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                 mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("65I").Capturado Then
                    If .Item("65I").Cap1 <> 0 Then
                        .Item("65I").Total = .Item("65I").Cap1
                    Else
                        .Item("65I").Total = 0
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_65I_CxC_HERRAMIENTAS_TRAB_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 65J uses the same rule as 65I: captured Cap1 or zero, with Cap2, Cap3 and the saldos
    ''' collection unused.
    ''' </summary>
    Public Function d_65J_CxC_TURIBONOS_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                         mSALDOS As CLS_SALDOS_COLLECTION)
        Try

            With mCONCEPTOS

                If .Item("65J").Capturado Then
                    If .Item("65J").Cap1 <> 0 Then
                        .Item("65J").Total = .Item("65J").Cap1
                    Else
                        .Item("65J").Total = 0
                    End If
                End If

            End With


        Catch ex As Exception
            MessageBox.Show("d_65J_CxC_TURIBONOS_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Second writer of concept 66. Here a captured concept takes Cap1 or zero, and Exento and
    ''' Gravado are left as they are, so the outcome differs from d_66_Responsabilidad when Cap1 is
    ''' zero but Cap2 or Cap3 is set.
    ''' </summary>
    Public Function d_66_FUNCIONARIOS_Y_EMPLEADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                                  mPERIODO As CLS_PERIODO,
                                                  mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  mSALDOS As CLS_SALDOS_COLLECTION,
                                                  mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS

                If .Item("66").Capturado Then
                    If .Item("66").Cap1 <> 0 Then
                        .Item("66").Total = .Item("66").Cap1
                    Else
                        .Item("66").Total = 0
                    End If

                End If

            End With
        Catch ex As Exception
            MessageBox.Show("d_66_FUNCIONARIOS_Y_EMPLEADO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Second writer of concept 66A, using the ungated cascade. When all captured fields are zero
    ''' it leaves Total as the other method set it.
    ''' </summary>
    Public Function d_66A_CURSO_INGLES_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("66A").Cap1 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap1
                ElseIf .Item("66A").Cap2 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap2
                ElseIf .Item("66A").Cap3 <> 0 Then
                    .Item("66A").Total = .Item("66A").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66A_CURSO_INGLES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66B uses the ungated first-nonzero cascade over Cap1, Cap2 and Cap3.
    ''' </summary>
    Public Function d_66B_CURSO_FRANCES_(mTRABAJADOR As CLS_TRABAJADORc,
                                         mPERIODO As CLS_PERIODO,
                                         mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("66B").Cap1 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap1
                ElseIf .Item("66B").Cap2 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap2
                ElseIf .Item("66B").Cap3 <> 0 Then
                    .Item("66B").Total = .Item("66B").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66B_CURSO_FRANCES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 66C follows the same ungated cascade; all-zero input keeps the prior Total.
    ''' </summary>
    Public Function d_66C_DESC_CALZADO_(mTRABAJADOR As CLS_TRABAJADORc,
                                        mPERIODO As CLS_PERIODO,
                                        mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("66C").Cap1 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap1
                ElseIf .Item("66C").Cap2 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap2
                ElseIf .Item("66C").Cap3 <> 0 Then
                    .Item("66C").Total = .Item("66C").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_66C_DESC_CALZADO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 67 uses the ungated cascade; the saldos collection is accepted but not read.
    ''' </summary>
    Public Function d_67_AJUSTE_SUELDO_NETO_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                             mSALDOS As CLS_SALDOS_COLLECTION)
        Try
            With mCONCEPTOS

                If .Item("67").Cap1 <> 0 Then
                    .Item("67").Total = .Item("67").Cap1
                ElseIf .Item("67").Cap2 <> 0 Then
                    .Item("67").Total = .Item("67").Cap2
                ElseIf .Item("67").Cap3 <> 0 Then
                    .Item("67").Total = .Item("67").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_67_AJUSTE_SUELDO_NETO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 68 uses the same ungated first-nonzero rule.
    ''' </summary>
    Public Function d_68_DESC_VENTAS_(mTRABAJADOR As CLS_TRABAJADORc,
                                      mPERIODO As CLS_PERIODO,
                                      mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS

                If .Item("68").Cap1 <> 0 Then
                    .Item("68").Total = .Item("68").Cap1
                ElseIf .Item("68").Cap2 <> 0 Then
                    .Item("68").Total = .Item("68").Cap2
                ElseIf .Item("68").Cap3 <> 0 Then
                    .Item("68").Total = .Item("68").Cap3
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("d_68_DESC_VENTAS_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is copied even if zero; when not captured, Total is left as it was.
    ''' </summary>
    Public Function d_67A_OTRAS_DEDUCCIONES_(mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("67A").Capturado Then
                    .Item("67A").Total = .Item("67A").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("d_67A_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 70 copies Cap1 when captured and otherwise leaves Total alone.
    ''' </summary>
    Public Function d_70_LiqPrestamoFA_(mTRABAJADOR As CLS_TRABAJADORc,
                                             mPERIODO As CLS_PERIODO,
                                             mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("70").Capturado Then
                    .Item("70").Total = .Item("70").Cap1
                End If
            End With
        Catch ex As Exception
            ' The label shown is the one used for concept 67A, so an error here is reported under
            ' that name.
            MessageBox.Show("d_67A_OTRAS_DEDUCCIONES_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept 69 follows the captured-Cap1 rule: captured copies Cap1, including zero, and
    ''' non-captured keeps Total.
    ''' </summary>
    Public Function d_69_ANTICIPO_PTU_(mTRABAJADOR As CLS_TRABAJADORc,
                                       mPERIODO As CLS_PERIODO,
                                       mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            With mCONCEPTOS
                If .Item("69").Capturado Then
                    .Item("69").Total = .Item("69").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("d_69_ANTICIPO_PTU_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes no concept total. The only work is the case-insensitive comparison of the trimmed
    ''' payment type, and a Nothing TipoPago makes Trim throw, which the catch reports.
    ''' </summary>
    Public Function d_REDO_REDONDEO_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try

            If UCase(mTRABAJADOR.TipoPago.Trim) = "EFECTIVO" Then

            End If

        Catch ex As Exception
            MessageBox.Show("d_REDO_REDONDEO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept DAGU is set to Cap1 when captured; otherwise it keeps whatever an earlier step
    ''' stored.
    ''' </summary>
    Public Function c_DAGU_DIAS_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc,
                                           mPERIODO As CLS_PERIODO,
                                           mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("DAGU").Capturado Then
                    .Item("DAGU").Total = .Item("DAGU").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("c_DAGU_DIAS_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Concept DPTU follows the same captured-Cap1 rule as DAGU, and when not captured Total stays
    ''' unchanged.
    ''' </summary>
    Public Function c_DPTU_DIAS_PTU_(mTRABAJADOR As CLS_TRABAJADORc,
                                     mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("DPTU").Capturado Then
                    .Item("DPTU").Total = .Item("DPTU").Cap1
                End If
            End With


        Catch ex As Exception
            MessageBox.Show("c_DPTU_DIAS_PTU_ : " & ex.Message)
        End Try
    End Function



End Class
