' Computes a series of payroll income concepts for one worker and one period by reading and
' writing entries of a shared concept collection keyed by code strings such as "23", "30" or "42".
' Each method picks an amount, either from the captured values Cap1, Cap2 and Cap3 or from a
' formula over the worker, the period, global parameter tables and other concepts. Most methods
' then split that amount into Exento and Gravado. Several methods also add to running totals kept
' in the same collection (PGR1, PGR2, PGR3, EX30, EX31, EXEN), so each call changes state that
' later calls and the caller read. Methods that use other concepts' totals, such as "01", "02",
' "DVIG" or "54", depend on those being filled first. Every method catches its own exceptions,
' shows the message in a MessageBox and returns, leaving any updates already made in place.
Imports MINETRA.GLOBAL
Imports MinetraCore.v5._2._5._2
Imports LORVAVEX.ESPIRIT.ADMINISTRAR.CLS_SALDOS
Imports LORVAVEX.ESPIRIT.H_EMPLEADOs.CLS_H_EMPLEADO

Partial Public Class CLS_SYVILIA
    Implements I_FORMULARIO

    ''' <summary>
    ''' Computes concept "23" as a per-day amount times the days in concept "DVIG". The period
    ''' amount comes from the capture when there is one, otherwise from the worker's row in the
    ''' global table gdtDATOsEXTRAS. The result is wholly taxed and added to PGR1.
    ''' </summary>
    Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                ' A period whose Categoria starts with "S" divides by 7, any other by 15; for
                ' example Cap1 = 700 in an "S" period with DVIG = 5 gives 700 / 7 * 5 = 500.
                Dim dias As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)

                If .Item("23").Capturado Then
                    ' A nonzero Cap1 counts as True; when Cap1 is zero the captured concept keeps
                    ' whatever Total it already had.
                    If .Item("23").Cap1 Then
                        .Item("23").Total = .Item("23").Cap1 / dias * .Item("DVIG").Total
                    End If
                Else
                    ' Single quotes in the key are doubled so the DataTable filter expression
                    ' stays a valid string literal; only the first matching row is used.
                    Dim dts() As DataRow = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                    ' With no matching row Total is left as it was, and that value still feeds
                    ' PGR1 below.
                    If dts.Length > 0 Then
                        ' A DBNull value becomes 0, so the concept totals 0.
                        Dim capt As Double = IIf(IsDBNull(dts(0)("vales_despensa")), 0, dts(0)("vales_despensa"))
                        capt = capt / dias
                        .Item("23").Total = capt * .Item("DVIG").Total
                    End If
                End If
                ' PGR1 accumulates, so calling this method twice on the same collection adds the
                ' amount twice.
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Takes the first nonzero of Cap1, Cap2, Cap3 as the Total of concept "24", adds it to PGR1
    ''' and marks it fully taxed. If all three are zero, Total keeps its previous value, which is
    ''' still added to PGR1.
    ''' </summary>
    Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("24").Cap1 Then
                    .Item("24").Total = .Item("24").Cap1
                Else
                    If .Item("24").Cap2 Then
                        .Item("24").Total = .Item("24").Cap2
                    Else
                        If .Item("24").Cap3 Then
                            .Item("24").Total = .Item("24").Cap3
                        End If
                    End If
                End If


                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as concept "24", applied to "24A": first nonzero capture wins, the amount is
    ''' added to PGR1 and is wholly Gravado.
    ''' </summary>
    Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("24A").Cap1 Then
                    .Item("24A").Total = .Item("24A").Cap1
                Else
                    If .Item("24A").Cap2 Then
                        .Item("24A").Total = .Item("24A").Cap2
                    Else
                        If .Item("24A").Cap3 Then
                            .Item("24A").Total = .Item("24A").Cap3
                        End If
                    End If
                End If


                .Item("PGR1").Total += .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Applies the same first-nonzero-capture rule to concept "27", adds the result to PGR1 and
    ''' leaves nothing exempt.
    ''' </summary>
    Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("27").Cap1 Then
                    .Item("27").Total = .Item("27").Cap1
                Else
                    If .Item("27").Cap2 Then
                        .Item("27").Total = .Item("27").Cap2
                    Else
                        If .Item("27").Cap3 Then
                            .Item("27").Total = .Item("27").Cap3
                        End If
                    End If
                End If


                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Applies the first-nonzero-capture rule to concept "29", adds it to PGR1 and marks all of it
    ''' Gravado.
    ''' </summary>
    Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("29").Cap1 Then
                    .Item("29").Total = .Item("29").Cap1
                Else
                    If .Item("29").Cap2 Then
                        .Item("29").Total = .Item("29").Cap2
                    Else
                        If .Item("29").Cap3 Then
                            .Item("29").Total = .Item("29").Cap3
                        End If
                    End If
                End If


                .Item("PGR1").Total += .Item("29").Total

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Sets concept "30" either from a capture (Cap1 as a count of daily wages, or Cap2 as an
    ''' amount) or from Cap1 times SueldoDiario. It then caps the exempt part at 30 minimum wages
    ''' less what EX30 has already accumulated in the year.
    ''' </summary>
    Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 Then
                        ' Cap1 is multiplied by the daily wage, so Cap1 = 15 with SueldoDiario =
                        ' 300 gives 4500.
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If .Item("30").Cap2 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If

                ' Example: a minimum wage of 200 gives 6000; with 2000 already accumulated in EX30
                ' the limit is 4000, and it never drops below 0.
                Dim Valmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                Valmin -= mANUALES("EX30").AcumuladoAnual
                Valmin = IIf(Valmin < 0, 0, Valmin)

                ' Over the limit, EX30 and Exento take the limit and the rest goes to Gravado and
                ' PGR2: a Total of 5000 against 4000 gives 1000 taxed. Otherwise everything is
                ' exempt and PGR2 gains 0.
                If .Item("30").Total > Valmin Then
                    .Item("EX30").Total = Valmin
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Valmin
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Like the concept "30" calculation, but a captured Cap1 is used directly as an amount. When
    ''' nothing is captured, it prorates the worker's PrestacionAguinaldo over the days from the
    ''' later of January 1 of the FechaBaja year and FechaIngreso up to FechaBaja, less counted
    ''' absences.
    ''' </summary>
    Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                      ByVal mPERIODO As CLS_PERIODO,
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                      ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim MyTrab As CLS_TRABAJADOR = mTRABAJADOR

                If .Item("30").Capturado Then
                    If .Item("30").Cap1 Then
                        .Item("30").Total = .Item("30").Cap1
                    Else
                        If .Item("30").Cap2 Then
                            .Item("30").Total = .Item("30").Cap2
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    ' The count starts on January 1 of the termination date's year. The date
                    ' is built from a string and parsed with
                    ' the current culture, which is unambiguous only because day and month are
                    ' both 01.
                    Dim deFecha As Date = "01/" & "01/" & MyTrab.FechaBaja.Year.ToString
                    ' A worker hired within the termination year is counted from the hire date
                    ' instead.
                    If MyTrab.FechaIngreso >= deFecha Then deFecha = MyTrab.FechaIngreso

                    Dim dias As Integer
                    Dim numAusen As Integer = 0

                    'Se saca el número de Faltas
                    Dim dtsAusent As DataTable = MyTrab.GetAusentismos
                    ' When GetAusentismos returns Nothing no absences are subtracted.
                    If dtsAusent IsNot Nothing Then
                        ' Counts absences of types F, P, X and S whose date falls within the
                        ' counted range, both ends included.
                        Dim filtro As String = "(fecha_ausentismo>=#" & Format(deFecha, "MM/dd/yyyy") & "#) AND " &
                                               "(fecha_ausentismo<=#" & Format(MyTrab.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                                               "(tipo_ausentismo IN ('F','P','X','S'))"
                        numAusen = dtsAusent.Select(filtro).Length
                    End If

                    ' DateDiff counts the days between the dates without the start day; the +1
                    ' below makes the range inclusive. Example: from January 1 to March 1 of a
                    ' non-leap year gives 59, minus 2 absences is 57, plus 1 is 58.
                    dias = DateDiff(DateInterval.Day, deFecha, MyTrab.FechaBaja)

                    dias -= numAusen

                    ' A termination date before the start date yields zero days instead of a
                    ' negative count.
                    If MyTrab.FechaBaja >= deFecha Then
                        dias += 1
                    Else
                        dias = 0
                    End If

                    ' Example: PrestacionAguinaldo = 15 and 58 days give 15 / 365 * 58 ≈ 2.3836
                    ' days, which at SueldoDiario = 300 is about 715.07.
                    Dim totAux As Double = (MyTrab.PrestacionAguinaldo / 365)
                    Dim aux As Integer = dias
                    Dim total As Double = (totAux * aux * MyTrab.SueldoDiario)

                    ' Cap1 is overwritten with the prorated day count, so after this call it holds
                    ' days, not the captured value.
                    .Item("30").Cap1 = (totAux * aux)
                    .Item("30").Total = total
                End If

                ' The exempt limit and the split into EX30, PGR2, Exento and Gravado follow the
                ' same rules as the non-proportional concept "30" method.
                Dim Valmin As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                Valmin -= mANUALES("EX30").AcumuladoAnual
                Valmin = IIf(Valmin < 0, 0, Valmin)

                If .Item("30").Total > Valmin Then
                    .Item("EX30").Total = Valmin
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = Valmin
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Takes concept "31" from the first nonzero capture, zeroing it if none. It then exempts up to
    ''' 15 minimum wages, recording the exempt part in EX31 and adding the excess to PGR3.
    ''' </summary>
    Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                            ByVal mPERIODO As CLS_PERIODO,
                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim MyTrab As CLS_TRABAJADORc = mTRABAJADOR
                Dim MyPeriodo As CLS_PERIODO = mPERIODO

                ' When "31" is not captured its Total is not set here and the existing value is
                ' split below.
                If .Item("31").Capturado Then
                    If .Item("31").Cap1 Then
                        .Item("31").Total = .Item("31").Cap1
                    Else
                        If .Item("31").Cap2 Then
                            .Item("31").Total = .Item("31").Cap2
                        Else
                            If .Item("31").Cap3 Then
                                .Item("31").Total = .Item("31").Cap3
                            Else
                                .Item("31").Total = 0
                            End If
                        End If
                    End If
                End If

                ' Unlike concept "30", the limit is not reduced by any annual accumulation; a
                ' minimum wage of 200 gives 3000 per call.
                Dim Valmin As Double = GetSalarioMinimo_(MyTrab, MyPeriodo) * 15

                ' Example: a Total of 5000 against 3000 puts 3000 in EX31 and Exento and adds 2000
                ' to PGR3 and Gravado; a Total at or below the limit is wholly exempt.
                If .Item("31").Total > Valmin Then
                    .Item("EX31").Total = Valmin
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = Valmin
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR3").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero capture of "31A" becomes its Total, which is added to PGR1 and fully
    ''' taxed; with no nonzero capture the previous Total is kept and added.
    ''' </summary>
    Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("31A").Cap1 Then
                    .Item("31A").Total = .Item("31A").Cap1
                Else
                    If .Item("31A").Cap2 Then
                        .Item("31A").Total = .Item("31A").Cap2
                    Else
                        If .Item("31A").Cap3 Then
                            .Item("31A").Total = .Item("31A").Cap3
                        End If
                    End If
                End If


                .Item("PGR1").Total += .Item("31A").Total

                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' The first nonzero capture of "31B" becomes its Total, which is added to PGR1 and fully
    ''' taxed; with no nonzero capture the previous Total is kept and added.
    ''' </summary>
    Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("31B").Cap1 Then
                    .Item("31B").Total = .Item("31B").Cap1
                Else
                    If .Item("31B").Cap2 Then
                        .Item("31B").Total = .Item("31B").Cap2
                    Else
                        If .Item("31B").Cap3 Then
                            .Item("31B").Total = .Item("31B").Cap3
                        End If
                    End If
                End If


                .Item("PGR1").Total += .Item("31B").Total

                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Copies Cap1 into the Total of "32B" only when the concept is captured; Exento, Gravado and
    ''' the running totals are not touched here.
    ''' </summary>
    Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                        ByVal mPERIODO As CLS_PERIODO,
                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try

            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message())
        End Try

    End Function

    ''' <summary>
    ''' Sets concept "40" from the first nonzero capture or, if not captured, as a rate from
    ''' gPARAMS02 applied to the totals of concepts "01" and "02". The result is marked wholly
    ''' taxed.
    ''' </summary>
    Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                    ByVal mPERIODO As CLS_PERIODO,
                                    ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                    ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("40")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Concepts "01" and "02" must already hold their totals for this period. A
                    ' worker whose TipoTrabajador starts with "C" gets PremioPuntualidadCp, any
                    ' other PremioPuntualidadSp. Example: base 3000 at 0.10 gives 300.
                    Dim base As Double = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = base * gPARAMS02.PremioPuntualidadCp
                    Else
                        .Total = base * gPARAMS02.PremioPuntualidadSp
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same structure as concept "40" for concept "41", using the PremioAsistencia rates from
    ''' gPARAMS02.
    ''' </summary>
    Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                   ByVal mPERIODO As CLS_PERIODO,
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS("41")

                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' The base again relies on "01" and "02" being computed beforehand; "C"
                    ' workers get PremioAsistenciaCp, the rest PremioAsistenciaSp.
                    Dim base As Double = mCONCEPTOS("01").Total + mCONCEPTOS("02").Total
                    If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "C" Then
                        .Total = base * gPARAMS02.PremioAsistenciaCp
                    Else
                        .Total = base * gPARAMS02.PremioAsistenciaSp
                    End If
                End If

                .Exento = 0
                .Gravado = .Total - .Exento
            End With

        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Computes concept "42" from a captured Cap1, or from the daily wage times a rate, limited by
    ''' a ceiling derived from the minimum wage and scaled by days worked. The computed amount is
    ''' entirely exempt and added to EX42 and EXEN.
    ''' </summary>
    Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                              ByVal mPERIODO As CLS_PERIODO,
                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                              ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                              ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                              ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try

            Dim MyTrab As CLS_TRABAJADORc = mTRABAJADOR
            Dim MyPeriodo As CLS_PERIODO = mPERIODO
            Dim MyConceptos As CLS_COLLECTION_CONCEPTOS = mCONCEPTOS

            ' The captured branch sets only Total; Exento, Gravado, EX42 and EXEN are left as they
            ' were.
            If mCONCEPTOS("42").Capturado Then
                If mCONCEPTOS("42").Cap1 Then
                    mCONCEPTOS("42").Total = mCONCEPTOS("42").Cap1
                Else
                    mCONCEPTOS("42").Total = 0
                End If
            Else
                ' Example: a minimum wage of 200 gives 200 * 30.4166 * 10 * 0.13 ≈ 7908.32, halved
                ' to about 3954.16.
                Dim totalRama As Double = CDbl(GetSalarioMinimo_(MyTrab, MyPeriodo)) * 30.4166 * 10 * 0.13
                totalRama = totalRama / 2

                Dim diasPeriodo As Integer = MyPeriodo.Dias
                ' The Double totals are converted to Integer on assignment, so fractional days are
                ' rounded.
                Dim diasTrabajados As Integer = MyConceptos("DVIG").Total + MyConceptos("DVAC").Total + MyConceptos("02").Total
                Dim diaAportacion As Double
                ' Here a TipoTrabajador starting with "S" picks FondoAhorroSp and any other picks
                ' FondoAhorroCp, a different letter test from the one in concepts "40" and "41".
                If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                    diaAportacion = gPARAMS02.FondoAhorroSp
                Else
                    diaAportacion = gPARAMS02.FondoAhorroCp
                End If

                ' Example with a 15-day period, rate 0.13 and 14 days worked: SueldoDiario 500
                ' gives 975, under the ceiling, so 500 * 0.13 * 14 = 910. SueldoDiario 3000 gives
                ' 5850, over it, so 3954.16 / 15 * 14 ≈ 3690.55.
                Dim Total As Double = MyTrab.SueldoDiario * diasPeriodo * diaAportacion
                If Total <= totalRama Then
                    Total = MyTrab.SueldoDiario * diaAportacion * diasTrabajados
                Else
                    Total = (totalRama / diasPeriodo) * diasTrabajados
                End If

                MyConceptos("42").Total = Total
                MyConceptos("EX42").Total = Total
                ' EXEN accumulates across concepts, so a repeated call adds this amount again.
                MyConceptos("EXEN").Total += MyConceptos("EX42").Total

                MyConceptos("42").Exento = Total
                MyConceptos("42").Gravado = MyConceptos("42").Total - MyConceptos("42").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try


    End Function


    ''' <summary>
    ''' Takes concept "42A" from the first nonzero capture when captured, otherwise keeps its Total.
    ''' Both Exento and Gravado are always set to 0.
    ''' </summary>
    Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                        ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                        ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("42A")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Same as concept "42A" for concept "44": capture priority Cap1, Cap2, Cap3, and Exento and
    ''' Gravado forced to 0 whatever the Total.
    ''' </summary>
    Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                  ByVal mPERIODO As CLS_PERIODO,
                                                  ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                  ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                  ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)


        Try
            With mCONCEPTOS("44")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If

                .Exento = 0
                .Gravado = 0
            End With

        Catch ex As Exception
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "44A" from the first nonzero capture when captured; Exento and Gravado are not
    ''' set here.
    ''' </summary>
    Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                ByVal mPERIODO As CLS_PERIODO,
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try

            With mCONCEPTOS("44A")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message())
        End Try
    End Function

    ''' <summary>
    ''' Sets concept "43" from the first nonzero capture. When not captured, it uses the annual
    ''' accumulation of concept "54" minus half the total of concept "71".
    ''' </summary>
    Function p_43_LiquidacionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                   ByVal mPERIODO As CLS_PERIODO,
                                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                                   ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                                   ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)

        Try
            With mCONCEPTOS("43")
                If .Capturado Then
                    If .Cap1 Then
                        .Total = .Cap1
                    Else
                        If .Cap2 Then
                            .Total = .Cap2
                        Else
                            If .Cap3 Then
                                .Total = .Cap3
                            Else
                                .Total = 0
                            End If
                        End If
                    End If
                Else
                    ' Concept "71" must already be computed for this period; example: 12000
                    ' accumulated in "54" and 1000 in "71" give 12000 - 500 = 11500.
                    .Total = mCONCEPTOS("54").AcumuladoAnual - (mCONCEPTOS("71").Total / 2)
                End If
            End With

        Catch ex As Exception
            MessageBox.Show("p_43_LiquidacionFondoAhorroTrabajador : " & ex.Message())
        End Try
    End Function


End Class
