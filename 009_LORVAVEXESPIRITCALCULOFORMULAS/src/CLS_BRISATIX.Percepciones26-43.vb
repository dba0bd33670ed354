' Computes payroll perception concepts 26 to 43 for one worker. Each method works on one shared
' concept collection keyed by code: it picks a Total from the captured fields Cap1, Cap2 and Cap3
' (or computes one), splits it into Exento and Gravado, and many methods then add their taxable
' share into an accumulator concept (PGR1, PGR2, PGR3 or PSGR). The accumulators are only ever
' incremented here, so calling a method twice on the same collection adds its share twice. p_40,
' p_41 and p_42 read day concepts such as DVIG, DVAC and DPEND, and p_42 also reads concept 14, so
' those totals must be filled in before these methods run. Ceilings come from the global
' gPARAMS02, using either the daily UMA or the minimum wage.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.NOMINA


Partial Public Class CLS_BRISATIX : Implements I_FORMULARIO




    ''' <summary>
    ''' When the concept is captured, Total takes Cap1. Otherwise Total keeps whatever value it
    ''' already held. The whole amount is treated as exempt and no accumulator is touched.
    ''' </summary>
    Public Function p_26_RembolsoResponsabilidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS
                If .Item("26").Capturado = True Then
                    .Item("26").Total = .Item("26").Cap1
                End If
                ' Exento is copied after the capture step, so an uncaptured item reports its
                ' earlier Total as exempt.
                .Item("26").Exento = .Item("26").Total
                .Item("26").Gravado = 0
            End With


        Catch ex As Exception
            ' Errors are shown and then passed on to the caller, so the calculation does not
            ' carry on with a half updated item.
            System.Windows.Forms.MessageBox.Show("p_26_RembolsoResponsabilidad : " & ex.Message)
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Unlike p_26, Total is reset to zero first, so an uncaptured item ends at zero instead of
    ''' keeping an earlier value. The whole amount is exempt and nothing is accumulated.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                .Item("27").Total = 0
                If .Item("27").Capturado = True Then
                    .Item("27").Total = .Item("27").Cap1
                End If

                .Item("27").Exento = .Item("27").Total
                .Item("27").Gravado = 0

            End With


        Catch ex As Exception
            ' The error is only shown and not rethrown, so the calculation carries on with
            ' whatever was written before the failure.
            System.Windows.Forms.MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' No Capturado check is made: the first non-zero of Cap1, Cap2 and Cap3 wins, and if all three
    ''' are zero Total is left unchanged. For example, Cap1=0, Cap2=150 and Cap3=90 gives Total=150.
    ''' Both Exento and Gravado are set to zero, so the amount counts as neither and feeds no
    ''' accumulator.
    ''' </summary>
    Public Function p_28_INTERESES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("28").Cap1 <> 0 Then
                    .Item("28").Total = .Item("28").Cap1
                ElseIf .Item("28").Cap2 <> 0 Then
                    .Item("28").Total = .Item("28").Cap2
                ElseIf .Item("28").Cap3 <> 0 Then
                    .Item("28").Total = .Item("28").Cap3
                End If

                .Item("28").Exento = 0
                .Item("28").Gravado = 0
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_28_INTERESES_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Uses the same first-non-zero choice as p_28, with no Capturado check. The whole Total is
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                ' PGR1 is increased before Exento is zeroed, but because the exempt part is always
                ' zero the accumulated amount equals Gravado.
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With



        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise it keeps its prior value. The amount is fully
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_29A_DIF_DE_SALARIO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                       ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                       ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS
                If .Item("29A").Capturado = True Then
                    .Item("29A").Total = .Item("29A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_29A_DIF_DE_SALARIO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Works out the Total and then splits it against a ceiling of 30 days, minus what was already
    ''' exempted this year under EX30. When captured, a non-zero Cap2 is used as an amount;
    ''' otherwise Cap1 is taken as days and multiplied by SueldoDiario. When not captured, Cap1 is
    ''' always treated as days. For example, Cap1=15 with SueldoDiario=400 gives Total=6000.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim Limite As Double

        Try

            'Si Nos Mandaron Un Valor En La Captura Intermedia Manual
            'Asignar El Valor Que Nos Pasaron En El Atributo Sueldos Del Objeto Concepto
            'Calcular El Valor Normal

            With mCONCEPTOS

                If .Item("30").Capturado = True Then

                    If .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    ElseIf .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                    ElseIf .Item("30").Cap1 = 0 Then
                        .Item("30").Total = 0
                    Else
                        .Item("30").Total = 0
                    End If

                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario

                End If

                ' Exento_UMA selects 30 days of the daily UMA or 30 days of the DF minimum wage.
                ' IIf evaluates both branches before choosing one.
                Limite = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30,
                             gPARAMS02.SalarioMinimoDf * 30)

                ' The remaining room is the ceiling minus the yearly exempt amount accumulated
                ' under EX30 in mANUALES. When both values print to the same text, the room is set
                ' to exactly zero.
                If CStr(Limite) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                    Limite = 0
                Else
                    Limite = Limite - mANUALES.Item("EX30").AcumuladoAnual
                End If

                ' The room is floored at zero when the yearly accumulation already exceeds the
                ' ceiling. For example, a ceiling of 3000 with 2500 accumulated leaves Limite=500.
                Limite = IIf(Limite <= 0, 0, Limite)

                ' Continuing the example, Total=6000 against Limite=500 gives Exento=EX30=500 and
                ' Gravado=5500, and the 5500 is added to PGR2.
                If .Item("30").Total > Limite Then
                    .Item("EX30").Total = Limite
                    .Item("PGR2").Total = .Item("PGR2").Total + ((.Item("30").Total) - .Item("EX30").Total)
                    .Item("30").Exento = Limite
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When the Total is within the room, all of it is exempt, EX30 mirrors the
                    ' Total, and PGR2 gains zero.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total = .Item("PGR2").Total + ((.Item("30").Total) - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used, or zero if none; when not
    ''' captured, Total keeps its prior value. The ceiling is 15 days of UMA or minimum wage and,
    ''' unlike p_30, is not reduced by any yearly accumulated amount.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Limite As Double

        Try


            With mCONCEPTOS
                If .Item("31").Capturado = True Then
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

                Limite = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' For example, a limit of 1500 with Total=4000 gives EX31=Exento=1500 and
                ' Gravado=2500, and the 2500 is added to PGR3. A Total at or below the limit is
                ' wholly exempt.
                If .Item("31").Total > Limite Then

                    .Item("EX31").Total = Limite
                    .Item("PGR3").Total = .Item("PGR3").Total + ((.Item("31").Total) - .Item("EX31").Total)
                    .Item("31").Exento = Limite
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                Else

                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total = .Item("PGR3").Total + ((.Item("31").Total) - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento

                End If
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, a non-zero Cap3 is an amount; otherwise Total is Cap1 multiplied by Cap2. The
    ''' amount is fully taxable and added to PGR2. p_31A_GRATIFICACION_ESPECIAL writes the same
    ''' concept 31A but adds it to PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    If .Item("31A").Cap3 <> 0 Then
                        .Item("31A").Total = .Item("31A").Cap3
                    Else
                        ' For example, Cap1=10 and Cap2=250 give Total=2500. If either field is
                        ' zero, Total is zero.
                        .Item("31A").Total = .Item("31A").Cap1 * .Item("31A").Cap2
                    End If
                End If


                .Item("PGR2").Total = .Item("PGR2").Total + .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise it keeps its prior value. The amount is fully
    ''' taxable and is added to PGR1, whereas p_31A_COMPENSACION_PTU_ adds the same concept 31A to
    ''' PGR2.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            With mCONCEPTOS
                If .Item("31A").Capturado = True Then
                    .Item("31A").Total = .Item("31A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, a non-zero Cap1 is used, then a non-zero Cap2, and otherwise zero; Cap3 is
    ''' never read. The amount is fully taxable and is added to PGR2.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Dim Limite As Double

        Try
            With mCONCEPTOS
                If .Item("32B").Capturado = True Then
                    If .Item("32B").Cap1 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap1
                    ElseIf .Item("32B").Cap2 <> 0 Then
                        .Item("32B").Total = .Item("32B").Cap2
                    Else
                        .Item("32B").Total = 0
                    End If
                End If

                .Item("PGR2").Total = .Item("PGR2").Total + .Item("32B").Total
                .Item("32B").Exento = 0
                .Item("32B").Gravado = .Item("32B").Total - .Item("32B").Exento

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_32B_GRATIF_RETIRO_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise it keeps its prior value. The amount is fully
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_35_PROPINAS_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("35").Capturado = True Then
                    .Item("35").Total = .Item("35").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("35").Total
                .Item("35").Exento = 0
                .Item("35").Gravado = .Item("35").Total - .Item("35").Exento

            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_35_PROPINAS_ : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' A captured bonus takes the first non-zero of Cap1, Cap2 and Cap3. Otherwise it is
    ''' SueldoDiario multiplied by the days worked and then by a bonus rate chosen by category. The
    ''' result is fully taxable but is not added to any accumulator.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Dim SUELDO_FACTOR As Double
        Dim UMA_DIARIA As Double
        Dim SUELDO_EXENTO As Double
        Dim EXENTO As Double
        Dim DIAS_TRABAJADOS, DIAS_PERIODO As Double
        Dim DIAS_BONO, BONO_PUNTUALIDAD As Double
        Try

            UMA_DIARIA = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("40")

                DIAS_PERIODO = mPERIODO.Dias
                ' Only a trimmed CategoriaFactor of exactly "C" selects the Cp rate; any other
                ' value, including empty, selects the Sp rate.
                If (mTRABAJADOR.CategoriaFactor.Trim = "C") Then
                    BONO_PUNTUALIDAD = gPARAMS02.PremioPuntualidadCp
                Else
                    BONO_PUNTUALIDAD = gPARAMS02.PremioPuntualidadSp
                End If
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
                    DIAS_TRABAJADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + _
                                      mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total
                    ' The cap to the period length is applied before DPEND is added, so pending
                    ' days can push the count past the period. For example, a 15-day period with
                    ' DVIG=14 and DVAC=3 gives 17, capped to 15; adding DPEND=2 then gives 17.
                    DIAS_TRABAJADOS = IIf(DIAS_TRABAJADOS > DIAS_PERIODO, DIAS_PERIODO, DIAS_TRABAJADOS)
                    DIAS_TRABAJADOS = DIAS_TRABAJADOS + mCONCEPTOS.Item("DPEND").Total
                    DIAS_TRABAJADOS = IIf(DIAS_TRABAJADOS < 0, 0, DIAS_TRABAJADOS)
                    ' Cap3 keeps the computed day count on the concept. Because Capturado is false
                    ' here, that value is not treated as a captured input.
                    .Cap3 = DIAS_TRABAJADOS
                    SUELDO_FACTOR = mTRABAJADOR.SueldoDiario * DIAS_TRABAJADOS
                    .Total = SUELDO_FACTOR * BONO_PUNTUALIDAD
                    ' Any DIASF or DIASS days at all cancel the whole bonus, however many days
                    ' were worked.
                    If (mCONCEPTOS.Item("DIASF").Total + mCONCEPTOS.Item("DIASS").Total) > 0 Then
                        .Total = 0
                    End If
                End If
                .Exento = 0
                .Gravado = .Total - .Exento

            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' When captured, Total takes Cap1; otherwise it keeps its prior value. The amount is fully
    ''' taxable and is added to PGR1.
    ''' </summary>
    Public Function p_40A_DESPENSA_C_MONTO(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim SUELDO_FACTOR As Double
        Dim UMA_DIARIA As Double
        Dim SUELDO_EXENTO As Double
        Dim EXENTO As Double
        Dim DIAS_TRABAJADOS, DIAS_PERIODO As Double
        Dim DIAS_BONO, BONO_PUNTUALIDAD As Double

        Try

            With mCONCEPTOS
                If .Item("40A").Capturado = True Then
                    .Item("40A").Total = .Item("40A").Cap1
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("40A").Total
                .Item("40A").Exento = 0
                .Item("40A").Gravado = .Item("40A").Total - .Item("40A").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_40A_DESPENSA_C_MONTO : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same day count as p_40, but the base is the daily UMA or the minimum wage
    ''' instead of the worker's salary, and DIASF and DIASS do not cancel it. For example, a base of
    ''' 100, 15 days and a rate of 0.1 give 150. The result is fully taxable and is not accumulated.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                           ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                           ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Dim UMA As Double
        Dim UMA_DIARIA As Double
        Dim EXENTO As Double
        Dim SUELDO_FACTOR As Double
        Dim DIAS_TRABAJADOS, DIAS_PERIODO As Double
        Dim DIAS_BONO, BONO_PUNTUALIDAD As Double

        Try

            ' AplicaUma must be exactly "SI" to use the daily UMA; any other value uses the
            ' minimum wage.
            UMA_DIARIA = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            With mCONCEPTOS.Item("41")
                DIAS_PERIODO = mPERIODO.Dias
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
                    DIAS_TRABAJADOS = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + _
                                      mCONCEPTOS.Item("DIASC").Total + mCONCEPTOS.Item("DIASZ").Total + mCONCEPTOS.Item("SEPD").Total

                    DIAS_TRABAJADOS = IIf(DIAS_TRABAJADOS > DIAS_PERIODO, DIAS_PERIODO, DIAS_TRABAJADOS)

                    DIAS_TRABAJADOS = DIAS_TRABAJADOS + mCONCEPTOS.Item("DPEND").Total
                    DIAS_TRABAJADOS = IIf(DIAS_TRABAJADOS < 0, 0, DIAS_TRABAJADOS)

                    SUELDO_FACTOR = UMA_DIARIA * DIAS_TRABAJADOS

                    .Cap3 = DIAS_TRABAJADOS

                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        .Total = SUELDO_FACTOR * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = SUELDO_FACTOR * gPARAMS02.PremioAsistenciaSp
                    End If

                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes the savings-fund contribution and its exempt part. CNV caps the computed
    ''' contribution, and CNV_EX caps the exempt amount after subtracting what was already exempted
    ''' this month. A captured Cap1 is taken as the amount. Otherwise the contribution is the days
    ''' worked times SueldoDiario, plus the Total of concept 14, times a rate. The taxable remainder
    ''' goes to PSGR.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                      ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION,
                                      ByVal MOD_CALCULO As String)

        Dim Sueldo_Factor As Double
        Dim CNV, CNV_EX As Double
        Dim Uma, Exento, Exento_Calculado As Double
        Dim DIAS_TRABAJADOS, DIAS_PERIODO, DIAS_VAR As Double
        Dim DIAS_F, DIAS_A As Double
        Dim Dias_Aux As Double
        Dim DIAS_INASISTENCIAS As Double
        Dim PORCENTAJE_APORTACION As Double

        DIAS_F = 0
        DIAS_A = 0

        Try

            ' Inside the nested With blocks the innermost one wins: between the mANUALES With and
            ' its End With, ".Item" reads mANUALES; after it, ".Item" reads mCONCEPTOS.
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            Uma = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Exento = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' For example, Uma=100 gives 100 × 30.4166 × 10 × 0.13 = 3954.158,
                            ' halved to a CNV of 1977.079.
                            CNV = Uma * 30.4166 * 10 * 0.13
                            CNV = CNV / 2

                            CNV_EX = Exento * 30 * 10 * 0.13
                            ' EX42's monthly accumulation in mANUALES is subtracted, and the
                            ' result is floored at zero. For example, 100 × 30 × 10 × 0.13 = 3900,
                            ' less 1000 already exempted, leaves 2900.
                            CNV_EX = CNV_EX - .Item("EX42").AcumuladoMensual
                            CNV_EX = IIf(CNV_EX <= 0, 0, CNV_EX)

                        End With

                        DIAS_PERIODO = mPERIODO.Dias

                        If mCONCEPTOS.Item("42").Capturado = True Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                Exento_Calculado = mCONCEPTOS.Item("42").Total
                            Else
                                Exento_Calculado = 0
                                mCONCEPTOS.Item("42").Total = Exento_Calculado
                            End If

                            ' In calculation mode "F", a concept not flagged IsFiniquito has all
                            ' its captures wiped and Capturado cleared. The captured value is
                            ' therefore discarded, and any later call on the same object takes the
                            ' computed branch.
                            If (MOD_CALCULO = "F") And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                Exento_Calculado = 0
                                mCONCEPTOS.Item("42").Cap1 = Exento_Calculado
                                mCONCEPTOS.Item("42").Cap2 = Exento_Calculado
                                mCONCEPTOS.Item("42").Cap3 = Exento_Calculado
                                mCONCEPTOS.Item("42").Total = Exento_Calculado
                                mCONCEPTOS.Item("42").Capturado = False
                            End If


                            ' In the captured branch only CNV_EX limits the exempt part; CNV is
                            ' not applied, so Total stays the captured amount.
                            If Exento_Calculado > CNV_EX Then
                                .Item("42").Exento = CNV_EX
                            Else
                                .Item("42").Exento = Exento_Calculado
                            End If

                        Else
                            DIAS_VAR = .Item("DVIG").Total + .Item("DVAC").Total + .Item("SEPD").Total + .Item("DFXV").Total

                            DIAS_F = .Item("DVAC").Total + .Item("DIASC").Total + .Item("DPEND").Total + .Item("DDESC").Total + .Item("SEPD").Total
                            DIAS_A = .Item("DAUS").Total

                            ' For example, DNOM=15, DVAC=2, DPEND=1 and DAUS=3, with the other day
                            ' concepts at zero, give DIAS_F=3 and 15 days worked. Any negative
                            ' result is floored at zero.
                            DIAS_TRABAJADOS = .Item("DNOM").Total + DIAS_F - DIAS_A 'Dias de Faltas

                            If DIAS_TRABAJADOS <= 0 Then
                                DIAS_TRABAJADOS = 0
                            End If

                            ' The first character of the trimmed TipoTrabajador decides the rate:
                            ' "S" selects FondoAhorroSp, and anything else, including an empty
                            ' value, selects FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                PORCENTAJE_APORTACION = gPARAMS02.FondoAhorroSp
                            Else
                                PORCENTAJE_APORTACION = gPARAMS02.FondoAhorroCp
                            End If
                            ' For example, SueldoDiario=400, 15 days, a concept 14 Total of 500
                            ' and a rate of 0.1 give (6000 + 500) × 0.1 = 650.
                            Exento_Calculado = ((mTRABAJADOR.SueldoDiario * DIAS_TRABAJADOS) + mCONCEPTOS.Item("14").Total) * PORCENTAJE_APORTACION

                            .Item("42").Cap1 = DIAS_TRABAJADOS
                            .Item("42").Total = Exento_Calculado
                            If (MOD_CALCULO = "F") And (mCONCEPTOS.Item("42").IsFiniquito = False) Then
                                Exento_Calculado = 0
                                mCONCEPTOS.Item("42").Cap1 = Exento_Calculado
                                mCONCEPTOS.Item("42").Cap2 = Exento_Calculado
                                mCONCEPTOS.Item("42").Cap3 = Exento_Calculado
                                mCONCEPTOS.Item("42").Total = Exento_Calculado
                                mCONCEPTOS.Item("42").Capturado = False
                            End If

                            ' CNV caps the computed contribution itself, before the exempt split.
                            If Exento_Calculado > CNV Then
                                Exento_Calculado = CNV
                            End If

                            If Exento_Calculado > CNV_EX Then
                                .Item("42").Exento = CNV_EX
                            Else
                                .Item("42").Exento = Exento_Calculado
                            End If

                        End If

                        ' Total is overwritten in both branches. In the computed branch this
                        ' replaces the uncapped amount set earlier with the CNV-capped one.
                        .Item("42").Total = Exento_Calculado
                        .Item("EX42").Total = .Item("42").Exento
                        ' PSGR gains only the part of Total above the exempt amount, so a fully
                        ' exempt contribution adds zero.
                        .Item("PSGR").Total = .Item("PSGR").Total + (.Item("42").Total - .Item("EX42").Total)

                    End With
                End With
            End With


        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' When captured, the first non-zero of Cap1, Cap2 and Cap3 is used, or zero if none; when not
    ''' captured, Total keeps its prior value. Exento and Gravado are both zero, so the amount feeds
    ''' no accumulator.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
                                             ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
                                             ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS.Item("42A")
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
                End If

                .Exento = 0
                .Gravado = 0.0#
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' No Capturado check is made: the first non-zero of Cap1, Cap2 and Cap3 sets Total. When all
    ''' three are zero, the prior Total is kept and still added to PGR1. The amount is fully
    ''' taxable.
    ''' </summary>
    Public Function p_43_ValesGasolina_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("43").Cap1 <> 0 Then
                    .Item("43").Total = .Item("43").Cap1
                ElseIf .Item("43").Cap2 <> 0 Then
                    .Item("43").Total = .Item("43").Cap2
                ElseIf .Item("43").Cap3 <> 0 Then
                    .Item("43").Total = .Item("43").Cap3
                End If

                .Item("PGR1").Total = .Item("PGR1").Total + .Item("43").Total
                .Item("43").Exento = 0
                .Item("43").Gravado = .Item("43").Total - .Item("43").Exento
            End With

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("p_43_ValesGasolina_ : " & ex.Message)
        End Try

    End Function

End Class
