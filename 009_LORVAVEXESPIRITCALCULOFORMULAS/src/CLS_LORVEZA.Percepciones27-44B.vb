' Computes the payroll perceptions from chapter 27 to chapter 44B for one worker and period, and
' writes each result's Total, Exento and Gravado back into the shared concept collection. Most
' methods take a captured amount, fully taxable, and add it to the group accumulators PGR1, PGR2
' or PGR3, and in some cases to PERC or EXEN; because these accumulators are added to, running a
' method twice counts its amount twice. The year-end bonus and the savings fund cap their exempt
' part using GetSalarioMinimo_, and the bonus also subtracts annual accumulations read from
' mANUALES. Awards 40 and 41 depend on an absence count and the gPARAMS02 settings. Awards 40 and
' 41 and the savings fund read day concepts such as DVIG, DVAC and DPEND, and the fund also reads
' concepts 01, 20, 05 and 14, so those must already be computed. Every method returns Nothing and
' reports any exception in a message box instead of throwing it.
Option Infer Off
Imports System.Data.SqlClient
Imports LORVAVEX.ESPIRIT
Imports Core.BaseDeDatos
Partial Public Class CLS_LORVEZA
    Implements I_FORMULARIO

    'Capitulo 28. Percepciones asimiladas a salarios
    '_____________________________________________________________________________

    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Takes the first nonzero of Cap1, Cap2 and Cap3 as the amount, so Cap1 0, Cap2
                ' 500 and Cap3 800 give Total 500. When all three are zero, Total keeps whatever
                ' value it already held, and that value is still added to PGR1 below.
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2

                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                ' PGR1 is a running total shared with the other perception methods, so this adds
                ' to it instead of assigning it.
                .Item("PGR1").Total += .Item("27").Total
                ' Exento is set to zero before Gravado is derived, so the whole Total ends up
                ' taxable.
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With

        Catch ex As Exception
            ' The exception is shown and then swallowed, so the caller cannot tell failure from
            ' success, and any fields written before the failure keep their new values.
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    'Capitulo 29. Percepciones asimiladas a salarios
    '_____________________________________________________________________________

    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Uses the same first-nonzero selection as concept 27, is fully taxable and is
                ' added to PGR1. An all-zero capture leaves the previous Total in place.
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

    'Capitulo 29.A Nómina no cobrada
    '_____________________________________________________________________________

    Public Function p_29A_NOMINA_NO_COBRADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Uses the same first-nonzero selection and PGR1 accumulation as concepts 27 and
                ' 29, with no exempt part.
                If .Item("29A").Cap1 <> 0 Then
                    .Item("29A").Total = .Item("29A").Cap1
                ElseIf .Item("29A").Cap2 <> 0 Then
                    .Item("29A").Total = .Item("29A").Cap2

                ElseIf .Item("29A").Cap3 <> 0 Then
                    .Item("29A").Total = .Item("29A").Cap3
                End If
                .Item("PGR1").Total += .Item("29A").Total
                .Item("29A").Exento = 0
                .Item("29A").Gravado = .Item("29A").Total - .Item("29A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29A_NOMINA_NO_COBRADA_() : " & ex.Message)
        End Try
    End Function

    'Capitulo 30. AGUINALDO
    '_____________________________________________________________________________

    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                     ByVal mANUALES As CLS_COLLECTION_CONCEPTOS) As Object

        Try
            Dim mSalarioMinimo As Double

            With mCONCEPTOS

                ' In captured mode, Cap1 is a number of days multiplied by the daily wage and Cap2
                ' is a direct amount; when neither is set, Total is zeroed. In uncaptured mode,
                ' Cap1 days times the daily wage is always used, so a Cap1 of 0 gives 0.
                If .Item("30").Capturado = True Then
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

                ' The exemption cap is 30 daily minimum wages less the annual accumulation of EX30
                ' read from mANUALES. A minimum wage of 100 gives 3000, and with 1000 already
                ' exempt this year, 2000 remains.
                mSalarioMinimo = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30

                mSalarioMinimo -= mANUALES.Item("EX30").AcumuladoAnual

                ' The floor at zero keeps a cap that is already used up from turning negative. IIf
                ' yields an Object, which is converted back into the Double.
                mSalarioMinimo = IIf(mSalarioMinimo < 0, 0, mSalarioMinimo)

                '----------------------------------------------------------------------------------------------
                'Se cambio 21/02/2011, se pidió que el exento del AGUinaldo se hiciera igual al salario minimo
                '----------------------------------------------------------------------------------------------

                If .Item("30").Total >= mSalarioMinimo Then
                    ' This branch handles a Total at or above the remaining cap. With a cap of
                    ' 2000 and a Total of 3000 (15 days at 200), EX30 and Exento become 2000,
                    ' while Gravado and the amount added to PGR2 are 1000. A Total of 0 against a
                    ' cap of 0 also lands here and leaves everything at 0.
                    .Item("EX30").Total = mSalarioMinimo
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mSalarioMinimo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ' This branch handles a positive Total within a positive cap, such as 1500 against
                ' 2000: all of it is exempt and PGR2 grows by 0. When Total is 0 and the cap is
                ' positive, no branch matches, so EX30, Exento and Gravado keep their earlier
                ' values.
                ElseIf .Item("30").Total > 0 And mSalarioMinimo > 0 And .Item("30").Total <= mSalarioMinimo Then
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                ElseIf .Item("30").Total > 0 And mSalarioMinimo <= 0 Then
                    .Item("EX30").Total = 0
                    .Item("PGR2").Total += .Item("30").Total
                    .Item("30").Exento = 0
                    .Item("30").Gravado = .Item("30").Total
                End If

            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    'Capitulo 31 Reparto de utilidades (PTU)
    '_____________________________________________________________________________

    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            ' Uses the same first-nonzero selection as concept 27, but the amount is added to PGR3
            ' instead of PGR1. An all-zero capture leaves Total unchanged.
            With mCONCEPTOS

                'Pagado por separado
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If
                .Item("PGR3").Total += .Item("31").Total
                .Item("31").Exento = 0
                .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try

    End Function


    ''' <summary>
    ''' Uses the first-nonzero capture and is fully taxable, but unlike concept 31 it is added to
    ''' PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
           ByVal mPERIODO As CLS_PERIODO, _
           ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                'Pagado por separado
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as concept 31A: the first nonzero capture, no exempt part, and the
    ''' amount added to PGR1.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
       ByVal mPERIODO As CLS_PERIODO, _
       ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                'Pagado por separado
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    'Capitulo 32 Percepciones Gratificaciones Adicionales por el retiro de la empresa
    '_____________________________________________________________________________
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Only a captured Cap1 sets Total; Cap2 and Cap3 are ignored. No accumulator,
                ' Exento or Gravado is written here, and when the concept is not captured, Total
                ' keeps its previous value.
                If .Item("32B").Capturado = True Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function


    'Capitulo 40. PREMIO DE PUNTUALIDAD
    '_____________________________________________________________________________

    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS


                '--PARA VER SI EL TRABAJADOR TIENE DERECHO A BONO DE PUNTUALIDAD Y ASISTENCIA
                Dim Faltas As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                ' The absence count matters only in the uncaptured path. When the award is
                ' captured, Cap1 becomes Total exactly as entered, zero included.
                If .Item("40").Capturado = True Then
                    If .Item("40").Cap1 <> 0 Or .Item("40").Cap1 = 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    End If
                Else
                    ' Two or more absences between the period's cut-off dates forfeit the award
                    ' for this period.
                    If Faltas >= 2 Then
                        .Item("40").Total = 0
                    Else
                        'Si tiene menos de 2 faltas tiene derecho al bono de puntualidad
                        Dim SMG2 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                        ' The first character of the trimmed worker type picks the parameters: "S"
                        ' uses PremioPuntualidadSc and PremioPuntualidadSp, and any other value
                        ' uses the Cc and Cp pair. A nonzero fixed amount takes precedence over
                        ' the rate, and when both are zero Total keeps its earlier value.
                        If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadSc
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                ' Rate mode pays the daily minimum wage times the rate for each
                                ' paid day, where paid days are DVIG, DVAC, DPEND plus 05A.Cap1. A
                                ' minimum wage of 100, a rate of 0.1 and 15 days give 150.
                                .Item("40").Total = (SMG2 * gPARAMS02.PremioPuntualidadSp) * (.Item("DVIG").Total + .Item("DVAC").Total + _
                            .Item("DPEND").Total + .Item("05A").Cap1)
                            End If
                        Else
                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadCc
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Item("40").Total = (SMG2 * gPARAMS02.PremioPuntualidadCp) * (.Item("DVIG").Total + .Item("DVAC").Total + _
                            .Item("DPEND").Total + .Item("05A").Cap1)
                            End If
                        End If

                        ' This runs only when the fixed amount for the worker's type is set.
                        ' It prorates the amount to paid days: 300 over a 15-day period with 12
                        ' paid days gives 240.
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And gPARAMS02.PremioPuntualidadSc <> 0) Or (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" And gPARAMS02.PremioPuntualidadCc <> 0) Then
                            .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("05A").Cap1)
                        End If

                    End If
                End If
                ' The award is added to both PGR1 and PERC, in captured and calculated modes
                ' alike.
                .Item("PGR1").Total += .Item("40").Total
                .Item("PERC").Total += .Item("40").Total

                ' No part of the award is exempt, so Gravado equals Total.
                .Item("40").Exento = 0

                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try

    End Function

    'Capitulo 41. PREMIO DE ASISTENCIA
    '_____________________________________________________________________________

    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS

                '--PARA VER SI EL TRABAJADOR TIENE DERECHO A BONO DE PUNTUALIDAD Y ASISTENCIA
                Dim Faltas As Double = fnGetFaltasPremioPuntualidadAsistencia_WELDETEC2(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)

                With mCONCEPTOS

                    ' Mirrors the punctuality award, using the PremioAsistencia parameters and the
                    ' same two-absence rule. Captured mode again takes Cap1 as entered.
                    If .Item("41").Capturado = True Then
                        If .Item("41").Cap1 <> 0 Or .Item("41").Cap1 = 0 Then
                            .Item("41").Total = .Item("41").Cap1
                        ElseIf .Item("41").Cap2 <> 0 Then
                            .Item("41").Total = .Item("41").Cap2
                        ElseIf .Item("41").Cap3 <> 0 Then
                            .Item("41").Total = .Item("41").Cap3
                        End If
                    Else
                        If Faltas >= 2 Then
                            .Item("41").Total = 0
                        Else
                            'Si tiene menos de 2 faltas tiene derecho al premio de asistencia
                            Dim SMG2 As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO)

                            ' An empty worker type has an empty first character, so it takes the
                            ' non-"S" parameters.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                    .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                                ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                    .Item("41").Total = (SMG2 * gPARAMS02.PremioAsistenciaSp) * (.Item("DVIG").Total + .Item("DVAC").Total + _
                                    .Item("DPEND").Total + .Item("05A").Cap1)
                                End If
                            Else
                                If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                    .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                                ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                    ' Rate mode gives the daily minimum wage times
                                    ' PremioAsistenciaCp for each paid day, counting the same four
                                    ' day concepts used for the punctuality award.
                                    .Item("41").Total = (SMG2 * gPARAMS02.PremioAsistenciaCp) * (.Item("DVIG").Total + .Item("DVAC").Total + _
                                    .Item("DPEND").Total + .Item("05A").Cap1)
                                End If
                            End If

                            ' The same proration applies as for the punctuality award, and it also
                            ' runs only when the fixed amount for the worker's type is set.
                            If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And gPARAMS02.PremioAsistenciaSc <> 0) Or (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" And gPARAMS02.PremioAsistenciaCc <> 0) Then
                                .Item("41").Total = .Item("41").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPEND").Total + .Item("05A").Cap1)
                            End If
                        End If

                    End If

                    ' As with concept 40, the award is added to both PGR1 and PERC and is fully
                    ' taxable.
                    .Item("PGR1").Total += .Item("41").Total
                    .Item("PERC").Total += .Item("41").Total

                    .Item("41").Exento = 0

                    .Item("41").Gravado = .Item("41").Total - .Item("41").Exento

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

    'Capitulo 42. FONDO DE AHORRO
    '_____________________________________________________________________________

    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            Dim mSalarioMinimo, mTopeExentoQuincenal, mTotalFondo As Double
            Dim mDiasMes As Integer
            Dim mDiasPeriodo As Integer
            Dim mDiasVig As Integer
            Dim mPorcentajeAplicado As Double
            Dim mExtra, mBono As Double

            'Calculamos el minimo de 10 salarios minimo QUINCENAL
            mSalarioMinimo = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4 * 10 * 0.13

            ' The monthly cap computed above is 10 minimum wages over 30.4 days at 13%, so a
            ' minimum wage of 100 gives 3952. The calendar length of the period's starting month
            ' is then used to prorate it.
            mDiasMes = DateTime.DaysInMonth(Year(mPERIODO.FechaInicial), _
                                            Month(mPERIODO.FechaInicial))

            mDiasPeriodo = mPERIODO.Dias

            ' Spreads the monthly cap over the month's days and then multiplies by the period's
            ' days: a 30-day month and a 15-day period turn 3952 into 1976.
            mTopeExentoQuincenal = mSalarioMinimo
            mTopeExentoQuincenal /= mDiasMes
            mTopeExentoQuincenal *= mPERIODO.Dias

            ' Paid days here exclude 05A.Cap1, unlike in the awards. CInt rounds halves to the
            ' nearest even integer, so 12.5 days becomes 12.
            mDiasVig = CInt(mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPEND").Total)

            With mCONCEPTOS
                ' Captured mode uses the first nonzero of Cap1 to Cap3, or 0 when none is set, and
                ' skips the calculated extras from concepts 05 and 14.
                If mCONCEPTOS.Item("42").Capturado = True Then
                    If .Item("42").Cap1 <> 0 Then
                        .Item("42").Total = .Item("42").Cap1
                    ElseIf .Item("42").Cap2 <> 0 Then
                        .Item("42").Total = .Item("42").Cap2
                    ElseIf .Item("42").Cap3 <> 0 Then
                        .Item("42").Total = .Item("42").Cap3
                    Else
                        .Item("42").Total = 0
                    End If
                    mTotalFondo = .Item("42").Total
                Else

                    '----------------------------------------------------------------------------------------------
                    'Se cambio 21/02/2011, se pidió que tomara los conceptos para el cálculo del Fondo de Ahorro:
                    ' 01, 20 en lugar del sueldo diario como se estaba haciendo.
                    '----------------------------------------------------------------------------------------------

                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                        ' The fund rate follows the first character of the worker type, as the
                        ' awards do.
                        mPorcentajeAplicado = gPARAMS02.FondoAhorroSp
                    Else
                        mPorcentajeAplicado = gPARAMS02.FondoAhorroCp
                    End If

                    ' This estimate from the daily wage only decides which formula applies. A
                    ' daily wage of 400, 15 days and 13% give 780, which is below a cap of 1976.
                    mTotalFondo = mTRABAJADOR.SueldoDiario * mDiasPeriodo * mPorcentajeAplicado

                    If mTotalFondo <= mTopeExentoQuincenal Then
                        ' When under the cap, the fund is the rate applied to concepts 01 and 20.
                        ' With 6000 between them and a rate of 13%, the fund is 780.
                        mTotalFondo = (.Item("01").Total + .Item("20").Total) * mPorcentajeAplicado
                    Else
                        ' When over the cap, the fund is the period cap prorated by paid days:
                        ' 1976 over 15 period days times 12 paid days gives about 1580.8.
                        mTotalFondo = mTopeExentoQuincenal / mPERIODO.Dias * mDiasVig
                    End If

                    'En el caso de vacaciones o servicios multiples
                    If .Item("05").Total >= 0 Then
                        ' Concept 05 contributes its own share at the same rate. When that share
                        ' exceeds the period cap, it is replaced by the cap per period day times
                        ' the number of days concept 05 represents, found as its Total divided by
                        ' the daily wage.
                        mExtra = .Item("05").Total * mPorcentajeAplicado
                        If mExtra > mTopeExentoQuincenal Then
                            mExtra = mTopeExentoQuincenal / mDiasPeriodo * (.Item("05").Total / mTRABAJADOR.SueldoDiario)
                        End If
                    End If

                    'Considerar Prima dominical 
                    If .Item("14").Total <> 0 Then
                        ' Concept 14 contributes at the same rate, with no cap applied.
                        mBono = (.Item("14").Total * mPorcentajeAplicado)
                    End If

                    ' mExtra and mBono start at 0 on every call, so a branch that is skipped adds
                    ' nothing.
                    mTotalFondo += mExtra
                    mTotalFondo += mBono
                End If

                ' The same value goes into concepts 42, 54A, 54 and EX42, and methods 44 and 44A
                ' later read the annual accumulations of 54 and 54A.
                .Item("42").Total = mTotalFondo
                .Item("54A").Total = mTotalFondo
                .Item("54").Total = mTotalFondo
                .Item("EX42").Total = mTotalFondo
                ' EXEN is a running total that grows by the whole fund each call.
                .Item("EXEN").Total += mCONCEPTOS.Item("EX42").Total
                ' Exento equals Total, so the fund's Gravado is always 0.
                .Item("42").Exento = mTotalFondo
                .Item("42").Gravado = .Item("42").Total - .Item("42").Exento

            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function


    'Capitulo 42 A FACULTATIVO y 42 A INTERES DEL FONDO DE AHORRO
    '_____________________________________________________________________________

    Public Function p_42A_FONDO_AHORRO_DIC_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                     ByVal mPERIODO As CLS_PERIODO, _
                                     ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                ' Uses the same first-nonzero selection as concept 27, is fully taxable and is
                ' added to PGR1.
                If .Item("42A").Cap1 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap1
                ElseIf .Item("42A").Cap2 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap2
                ElseIf .Item("42A").Cap3 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap3
                End If
                .Item("PGR1").Total += .Item("42A").Total
                .Item("42A").Exento = 0
                .Item("42A").Gravado = .Item("42A").Total - .Item("42A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_FONDO_AHORRO_DIC_() : " & ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Computes and accumulates concept 42A with the same steps as p_42A_FONDO_AHORRO_DIC_.
    ''' </summary>
    Public Function p_42A_INTERES_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS) As Object
        Try
            With mCONCEPTOS
                If .Item("42A").Cap1 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap1
                ElseIf .Item("42A").Cap2 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap2
                ElseIf .Item("42A").Cap3 <> 0 Then
                    .Item("42A").Total = .Item("42A").Cap3
                End If
                .Item("PGR1").Total += .Item("42A").Total
                .Item("42A").Exento = 0
                .Item("42A").Gravado = .Item("42A").Total - .Item("42A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_42A_INTERES_FONDO_AHORRO_() : " & ex.Message)
        End Try

    End Function

    Public Function p_43_DevolucionFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("43")
                ' Captured mode takes the first nonzero of Cap1 to Cap3, or 0. When the concept is
                ' not captured, Total is left as it was. Exento and Gravado are both zeroed, and
                ' no accumulator is updated.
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
            MessageBox.Show("p_43_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44")
                ' When captured with all three values zero, Total is left unchanged rather than
                ' zeroed.
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If
                Else
                    ' The refund is the annual accumulation of concept 54 minus half of the annual
                    ' accumulation of concept 71. With 5000 and 1200, the refund is 4400.
                    .Total = (mANUALES.Item("54").AcumuladoAnual - (mANUALES.Item("71").AcumuladoAnual / 2))
                End If
                ' The refund is neither exempt nor taxable here, and it is not added to any group
                ' accumulator.
                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try

    End Function


    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
          ByVal mPERIODO As CLS_PERIODO, _
          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
          ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44A")
                If .Capturado Then
                    If .Cap1 <> 0 Then
                        .Total = .Cap1
                    ElseIf .Cap2 <> 0 Then
                        .Total = .Cap2
                    ElseIf .Cap3 <> 0 Then
                        .Total = .Cap3
                    End If

                Else
                    ' Same as concept 44 but based on the annual accumulation of 54A. Exento and
                    ' Gravado are not set here, so they keep their earlier values.
                    .Total = (mANUALES.Item("54A").AcumuladoAnual - (mANUALES.Item("71").AcumuladoAnual / 2))
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try

    End Function

    Public Function p_44B_LiquidacionEjercicioAntFondoTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
              ByVal mPERIODO As CLS_PERIODO, _
              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS, _
              ByVal mSALDOS As CLS_SALDOS_COLLECTION, _
              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION) As Object
        Try
            With mCONCEPTOS.Item("44B")
                ' Only captured values count, with 0 when none is set. When the concept is not
                ' captured, Total is untouched, and Exento, Gravado and the accumulators are never
                ' written.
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
            End With

        Catch ex As Exception
            MessageBox.Show("p_44B_LiquidacionEjercicioAntFondoTrabajador : " & ex.Message)
        End Try

    End Function

End Class
