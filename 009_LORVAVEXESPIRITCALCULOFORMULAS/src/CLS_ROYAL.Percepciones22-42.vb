' Computes a series of payroll perception concepts for one worker and period, from code 22 through
' code 42. Each method reads and writes entries of a shared concept collection by key. Many of
' them take the first nonzero of Cap1, Cap2 and Cap3 as the concept's Total, add it to the running
' PGR1 total, and mark all of it as taxable. Aguinaldo and PTU work differently: they cap an
' exempt share using UMA or the minimum wage from gPARAMS02, store it in EX30 or EX31, and add the
' taxable rest to PGR2. The savings-fund method writes EX42, 54, 54A and PSGR. Several methods
' read totals such as DVIG, DPEND, DVAC, 01, 05 and 14, so those must already be filled in the
' collection, and every method shows any exception in a message box instead of raising it.
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports LORVAVEX.ESPIRIT.MOD_CALCULOS
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES

Partial Public Class CLS_ROYAL
    Implements I_FORMULARIO


    ''' <summary>
    ''' Total takes Cap1 if it is nonzero, otherwise Cap2, otherwise Cap3. If all three are zero,
    ''' Total keeps whatever value it already held. The amount is fully taxable.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'como su nombre lo indica son los premios de productividad
        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' PGR1 is a running sum across concepts, so calling this method twice in one run
                ' adds the amount twice.
                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills concept 23 either from captured values or from a per-position daily rate. The result
    ''' is fully taxable and, unlike p_22, it is not added to PGR1.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'Cambio calculo otras percepciones para fundidora y acero
        Dim lTrabajador As CLS_TRABAJADORc
        Dim lConceptos As CLS_COLLECTION_CONCEPTOS
        Dim mIva As Double = 0
        Try
            lTrabajador = mTRABAJADOR
            lConceptos = mCONCEPTOS
            With lConceptos
                If .Item("23").Capturado = True Then
                    If .Item("23").Cap1 <> 0 Then
                        ' Cap1 is multiplied by the combined DVIG and DPEND totals. For example,
                        ' Cap1 = 50 with DVIG 14 and DPEND 1 gives 750. If all three captured
                        ' values are zero, Total is forced to 0 instead of keeping its old value.
                        .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                    ElseIf .Item("23").Cap2 <> 0 Then
                        .Item("23").Total = .Item("23").Cap2
                    ElseIf .Item("23").Cap3 <> 0 Then
                        .Item("23").Total = .Item("23").Cap3
                    Else
                        .Item("23").Total = 0
                    End If
                Else
                    ' Position keys are compared after trimming. The rate is 37.37 for 0601, 0606
                    ' and 0644, 13.26 for 0608A and 0609, and 16.66 for 0638. Any other position
                    ' leaves the rate at 0, so Total becomes 0. For example, position 0638 with
                    ' DVIG 15 and DPEND 0 gives 15 × 16.66 = 249.9.
                    If lTrabajador.ClavePuesto.Trim = "0601" Or lTrabajador.ClavePuesto.Trim = "0606" Or lTrabajador.ClavePuesto.Trim = "0644" Then
                        mIva = 37.37
                    ElseIf lTrabajador.ClavePuesto.Trim = "0608A" Or lTrabajador.ClavePuesto.Trim = "0609" Then
                        mIva = 13.26
                    ElseIf lTrabajador.ClavePuesto.Trim = "0638" Then
                        mIva = 16.66
                    End If
                    .Item("23").Total = (.Item("DVIG").Total + .Item("DPEND").Total) * mIva
                End If

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule and PGR1 accumulation as p_22, applied to concept
    ''' 24.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If
                .Item("PGR1").Total += .Item("24").Total

                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule and PGR1 accumulation as p_22, applied to concept
    ''' 24A.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If
                .Item("PGR1").Total += .Item("24A").Total

                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule and PGR1 accumulation as p_22, applied to concept
    ''' 27.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            'se ajusta ayuda renta de fundidora y acero
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If
                .Item("PGR1").Total += .Item("27").Total

                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total is set to Cap1 only when the concept is marked as captured, even if Cap1 is zero.
    ''' Otherwise Total keeps its prior value. Nothing is added to PGR1, and the whole amount is
    ''' taxable.
    ''' </summary>
    Public Function p_28_Remuneracion_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("28").Capturado Then
                    .Item("28").Total = .Item("28").Cap1
                End If

                .Item("28").Exento = 0
                .Item("28").Gravado = .Item("28").Total - .Item("28").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_28_Remuneracion_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule and PGR1 accumulation as p_22, applied to concept
    ''' 29.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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

                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 is a multiplier of the daily wage, Cap2 is a direct amount, and
    ''' otherwise the Total is 0. When not captured, Cap1 × SueldoDiario is used anyway. The exempt
    ''' share is then limited by the yearly amount still available, taken from the EX30 annual
    ''' accumulation in mANUALES.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

                ' The yearly exempt ceiling is 30 daily UMA when Exento_UMA is set, otherwise 30
                ' daily minimum wages. For example, a UMA of 100 gives 3000. If 1000 was already
                ' exempted this year, 2000 remains.
                Dim mMontoAguinaldo# = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' The values are compared as text, so a ceiling and an accumulation that print
                ' alike produce exactly 0 remaining, even if their binary values differ in the
                ' last bits.
                If CStr(mMontoAguinaldo) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    mMontoAguinaldo = 0.0
                Else
                    mMontoAguinaldo = mMontoAguinaldo - mANUALES("EX30").AcumuladoAnual
                End If
                ' If the year's exemption is already used up or exceeded, the remaining amount is
                ' floored at zero, so the whole payment becomes taxable.
                mMontoAguinaldo = IIf(mMontoAguinaldo <= 0.0, 0, mMontoAguinaldo)

                ' Continuing the example with 2000 remaining, a Total of 2500 gives EX30 = 2000,
                ' Exento = 2000, Gravado = 500, and adds 500 to PGR2. A Total of 1500 is fully
                ' exempt and adds 0 to PGR2.
                If .Item("30").Total > mMontoAguinaldo Then
                    .Item("EX30").Total = mMontoAguinaldo
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = mMontoAguinaldo
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)

                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Total uses the first-nonzero capture rule. The exempt cap is then applied to this single
    ''' payment only, because no annual accumulation is passed in. The taxable excess goes to PGR2
    ''' rather than PGR1.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If

                ' The cap is 15 daily UMA or 15 daily minimum wages. For example, a UMA of 100
                ' gives 1500, so a Total of 2000 yields EX31 = 1500 and Gravado = 500, and adds
                ' 500 to PGR2.
                Dim mMontoPTU# = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > mMontoPTU Then
                    .Item("EX31").Total = mMontoPTU
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = mMontoPTU
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)

                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Uses the same first-nonzero capture rule and PGR1 accumulation as p_22, applied to concept
    ''' 31A.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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
    ''' Uses the same first-nonzero capture rule and PGR1 accumulation as p_22, applied to concept
    ''' 31B.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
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

    ''' <summary>
    ''' Total is set to Cap1 only when captured, but it is added to PGR1 in every case. An
    ''' uncaptured concept therefore contributes whatever Total it already held.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If
                .Item("PGR1").Total += .Item("31C").Total

                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Only copies Cap1 into Total when captured. Exento, Gravado and all accumulators are left
    ''' unchanged by this method.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured Cap1 wins first. Otherwise, if fnGetFaltasPremioPuntualidadAsistencia40 reports a
    ''' positive amount for the cut dates, the bonus is 0. Otherwise the bonus is computed from
    ''' gPARAMS02, using one pair of parameters for worker types SA and SB and another pair for
    ''' everyone else. If both parameters of the applicable pair are zero, Total keeps its prior
    ''' value. The result is fully taxable.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mMontoFaltas# = 0

        Dim gMontoFaltas#
        Dim gFaltas As Integer = 0
        Try
            With mCONCEPTOS
                gCONCEPTOS = mCONCEPTOS
                gTRABAJADOR = mTRABAJADOR
                gPERIODO = mPERIODO

                Dim sWhere As String
                ' Single quotes in the worker key are doubled so the DataTable.Select filter stays
                ' a valid literal. The filter counts the type 'O' absence rows whose fha194 falls
                ' within the period's cut dates.
                sWhere = "(cve146='" & Replace(gTRABAJADOR.Clave, "'", "''") & "') and (fha194>='" & Format(gPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(gPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                gFaltas = MOD_TABLAS.gdtFALTAS.Select(sWhere).Length

                mMontoFaltas = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia40(gTRABAJADOR.Clave, gPERIODO.FechaCorteInicial, gPERIODO.FechaCorteFinal)

                ' The daily wage times the counted absences is added to the base used by the
                ' percentage formula below. For example, one absence at a daily wage of 200 adds
                ' 200.
                gMontoFaltas = mTRABAJADOR.SueldoDiario * gFaltas

                If .Item("40").Capturado = True Then
                    .Item("40").Total = .Item("40").Cap1
                ElseIf mMontoFaltas > 0 Then
                    .Item("40").Total = 0
                Else
                    Dim mMontoUMA_SMDF# = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If gTRABAJADOR.TipoTrabajador.Trim = "SA" Or gTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If gPARAMS02.PremioPuntualidadSc <> 0 Then
                            ' The fixed amount is prorated by the period's days. For example, Sc =
                            ' 200, Dias = 15 and DVIG + DVAC + DPXP = 15 gives 200.
                            .Item("40").Total = gPARAMS02.PremioPuntualidadSc / gPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                            ' The percentage option applies to 01 + 02P + 05 plus the absence
                            ' amount. For example, 3000 + 0 + 0 + 200 at 0.1 gives 320.
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + gMontoFaltas) * gPARAMS02.PremioPuntualidadSp
                        End If
                        'se le cambio el ultimo sueldo a sueldo diario
                    Else
                        If gPARAMS02.PremioPuntualidadCc <> 0 Then
                            .Item("40").Total = gPARAMS02.PremioPuntualidadCc / gPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                            .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + gMontoFaltas) * gPARAMS02.PremioPuntualidadCp
                        End If
                    End If
                End If


                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same order as p_40: a captured Cap1 first, then zero when the absence function
    ''' reports a positive amount, then the computation from gPARAMS02. It uses the PremioAsistencia
    ''' parameters.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gPERIODO As CLS_PERIODO
        Dim gCONCEPTOS As CLS_COLLECTION_CONCEPTOS
        Dim mMontoFaltas# = 0

        Dim mTotalFaltas#
        Dim gFaltas As Integer = 0
        Try
            With mCONCEPTOS
                gCONCEPTOS = mCONCEPTOS
                gTRABAJADOR = mTRABAJADOR
                gPERIODO = mPERIODO

                Dim sWhere As String
                sWhere = "(cve146='" & Replace(gTRABAJADOR.Clave, "'", "''") & "') and (fha194>='" & Format(gPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(gPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='O')"
                gFaltas = MOD_TABLAS.gdtFALTAS.Select(sWhere).Length

                mMontoFaltas = MOD_FUNCIONES.fnGetFaltasPremioPuntualidadAsistencia40(gTRABAJADOR.Clave, gPERIODO.FechaCorteInicial, gPERIODO.FechaCorteFinal)

                mTotalFaltas = mTRABAJADOR.SueldoDiario * gFaltas

                If .Item("41").Capturado = True Then
                    .Item("41").Total = .Item("41").Cap1
                ElseIf mMontoFaltas > 0 Then
                    .Item("41").Total = 0
                Else
                    Dim mMontoUMA_SMDF# = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                    If gTRABAJADOR.TipoTrabajador.Trim = "SA" Or gTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        If gPARAMS02.PremioAsistenciaSc <> 0 Then
                            .Item("41").Total = gPARAMS02.PremioAsistenciaSc / gPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + mTotalFaltas) * gPARAMS02.PremioAsistenciaSp
                        End If
                        'se le cambio el ultimo sueldo a sueldo diario
                    Else
                        ' Unlike p_40, the Cc amount for workers who are not SA or SB is used as a
                        ' flat value, without prorating it by the period's days.
                        If gPARAMS02.PremioAsistenciaCc <> 0 Then
                            .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                        ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                            .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + mTotalFaltas) * gPARAMS02.PremioAsistenciaCp
                        End If
                    End If
                End If


                .Item("41").Exento = 0
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Computes the savings-fund contribution and its exempt share. It then copies the amount into
    ''' the deduction concepts and adds the taxable part to PSGR rather than PGR1 or PGR2.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)

        Dim gPERIODO As CLS_PERIODO
        Dim gTRABAJADOR As CLS_TRABAJADORc
        Dim gCONCEPTOS, gANUALES As CLS_COLLECTION_CONCEPTOS
        Dim SalarioDiario#, MontoMaximoNoGravableAnual#, MontoMaximoNoGravableMensual#
        Dim mTotalDiasAOportunidad#, mQNAFondoAhorro#
        Dim mMontoFondoAproTrabajador#
        Dim mMontoFondoAproTrabajadorVac#
        Dim mMontoFondoAproTrabajadorPrima#
        Dim mPorcentajeFondoAhorro#

        Try
            With mCONCEPTOS
                gPERIODO = mPERIODO
                gTRABAJADOR = mTRABAJADOR
                gCONCEPTOS = mCONCEPTOS
                gANUALES = mANUALES

                SalarioDiario = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                ' The exempt ceiling is 13% of ten months of 30 days at UMA or the minimum wage,
                ' which is 39 daily units. For example, a UMA of 100 gives 3900. The per-period
                ' cap is half of that same formula, but its base is chosen by AplicaUma, so with
                ' 100 it is 1950.
                MontoMaximoNoGravableAnual = (IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)) * 30 * 10 * 0.13
                mQNAFondoAhorro = (SalarioDiario * 30 * 10 * 0.13) / 2
                ' The EX42 monthly accumulation from mANUALES is subtracted from the ceiling. A
                ' negative result is floored at zero, which makes the whole contribution taxable.
                MontoMaximoNoGravableMensual = MontoMaximoNoGravableAnual - gANUALES("EX42").AcumuladoMensual
                MontoMaximoNoGravableMensual = IIf(MontoMaximoNoGravableMensual <= 0.0, 0, MontoMaximoNoGravableMensual)

                Dim mDias = gPERIODO.Dias

                mTotalDiasAOportunidad = gCONCEPTOS("DVIG").Total + gCONCEPTOS("DVAC").Total + gCONCEPTOS("DPXP").Total

                ' A captured Cap1 is used as-is and is not limited by the per-period cap. Only its
                ' exempt share is bounded.
                If mCONCEPTOS.Item("42").Capturado = True Then
                    mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                    mMontoFondoAproTrabajador = mCONCEPTOS.Item("42").Total
                    If mMontoFondoAproTrabajador > MontoMaximoNoGravableMensual Then
                        mCONCEPTOS.Item("42").Exento = MontoMaximoNoGravableMensual
                    Else
                        mCONCEPTOS.Item("42").Exento = mMontoFondoAproTrabajador
                    End If
                Else
                    If gTRABAJADOR.TipoTrabajador.Trim = "SA" Or gTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                        mPorcentajeFondoAhorro = gPARAMS02.FondoAhorroSp

                    Else
                        mPorcentajeFondoAhorro = gPARAMS02.FondoAhorroCp
                    End If
                    ' The percentage is FondoAhorroSp for SA and SB workers and FondoAhorroCp for
                    ' everyone else. For example, a daily wage of 300, 15 days and 0.13 give 585.
                    mMontoFondoAproTrabajador = gTRABAJADOR.SueldoDiario * mTotalDiasAOportunidad * mPorcentajeFondoAhorro

                    'FONDO DE AHORRO DE PRIMA
                    If mCONCEPTOS("05").Total >= 0 Then
                        ' The 05 share is computed only when its total is not negative. Otherwise
                        ' this variable stays at 0.
                        mMontoFondoAproTrabajadorPrima = mCONCEPTOS("05").Total * mPorcentajeFondoAhorro
                    End If

                    'FONDO DE AHORRO COMISIONES
                    If mCONCEPTOS("14").Total <> 0 Then
                        ' The concept 14 share is added only when that total is nonzero.
                        mMontoFondoAproTrabajadorVac = mCONCEPTOS("14").Total * mPorcentajeFondoAhorro
                    End If

                    mMontoFondoAproTrabajador += mMontoFondoAproTrabajadorPrima
                    mMontoFondoAproTrabajador += mMontoFondoAproTrabajadorVac

                    ' Continuing the example, 585 is below the 1950 per-period cap, so it stands.
                    ' Exento then becomes the smaller of 585 and the remaining ceiling.
                    If mMontoFondoAproTrabajador > mQNAFondoAhorro Then
                        mMontoFondoAproTrabajador = mQNAFondoAhorro
                    End If
                    If mMontoFondoAproTrabajador > MontoMaximoNoGravableMensual Then
                        mCONCEPTOS.Item("42").Exento = MontoMaximoNoGravableMensual
                    Else
                        mCONCEPTOS.Item("42").Exento = mMontoFondoAproTrabajador
                    End If
                End If
                mCONCEPTOS.Item("42").Total = mMontoFondoAproTrabajador
                mCONCEPTOS.Item("54A").Total = mMontoFondoAproTrabajador 'para que descuente la aportacion del fondo de ahorro
                mCONCEPTOS.Item("54").Total = mMontoFondoAproTrabajador 'para que descuente la aportacion del fondo de ahorro
                ' EX42 records this period's exempt share, and PSGR receives the difference
                ' between the contribution and that exempt share.
                gCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                mCONCEPTOS.Item("42").Gravado = mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("42").Exento

                gCONCEPTOS.Item("PSGR").Total += (gCONCEPTOS.Item("42").Total - gCONCEPTOS.Item("EX42").Total)
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function

End Class
