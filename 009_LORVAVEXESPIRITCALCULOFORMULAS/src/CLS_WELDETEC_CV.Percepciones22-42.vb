' Computes payroll perception concepts for one worker and period by reading and writing entries of
' a concept collection keyed by code strings. Each method picks a Total from the captured values
' Cap1, Cap2 and Cap3 or from rates in gPARAMS02, splits it into Exento and Gravado, and adds
' amounts into shared accumulator entries such as PGR1, PGR2, PERC and PSGR. Those accumulators
' grow with +=, so running a method twice on the same collection adds its amount twice. Methods
' that read other concepts (01, 02P, 05, 14, DVIG, DVAC, DPXP, DIASO, DINCAP) need those to be
' filled in first. The aguinaldo and savings-fund methods also read an accumulated collection to
' cap the exempt part.
#Region "IMPORTS"
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Procnasa.Utileria
Imports Procnasa.Utileria.Fechas
Imports System.Math
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL.FUNCIONES_COMUNES
Imports LORVAVEX.ESPIRIT.MOD_FUNCIONES
Imports PriteLio
#End Region
Partial Public Class CLS_WELDETEC_CV
    Implements I_FORMULARIO
    ''' <summary>
    ''' Total is the first non-zero of Cap1, Cap2 and Cap3; for example Cap1 = 0, Cap2 = 500 and
    ''' Cap3 = 300 gives 500. If all three are zero, Total keeps the value it already had. The whole
    ''' Total is added to PGR1 and is fully gravado.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("22").Cap1 <> 0 Then : .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then : .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then : .Item("22").Total = .Item("22").Cap3
                End If

                .Item("PGR1").Total += .Item("22").Total

                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento

            End With

        Catch ex As Exception
            ' Execution continues after the message, and any fields written before the exception
            ' keep their new values.
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same first-non-zero choice among Cap1, Cap2 and Cap3 as concept 22. The result is
    ''' added to PGR1 and taxed in full.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("23").Cap1 <> 0 Then : .Item("23").Total = .Item("23").Cap1
                ElseIf .Item("23").Cap2 <> 0 Then : .Item("23").Total = .Item("23").Cap2
                ElseIf .Item("23").Cap3 <> 0 Then : .Item("23").Total = .Item("23").Cap3
                End If

                .Item("PGR1").Total += .Item("23").Total

                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento

            End With

        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Uses the same first-non-zero capture choice. The amount goes entirely to PGR1 and to
    ''' Gravado.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then : .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then : .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then : .Item("24").Total = .Item("24").Cap3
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
    ''' Concept 24A follows the same pattern: first non-zero capture, added to PGR1, exempt part
    ''' zero.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then : .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then : .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then : .Item("24A").Total = .Item("24A").Cap3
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
    ''' Same capture chain. The amount goes into PGR1 and is fully gravado.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then : .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then : .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then : .Item("27").Total = .Item("27").Cap3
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
    ''' Total is replaced by Cap1 only when Capturado is set; otherwise it keeps its earlier value.
    ''' Unlike the capture-chain methods, nothing is added to PGR1 here.
    ''' </summary>
    Public Function p_28_Remuneracion_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Same first-non-zero capture choice, added to PGR1, with Exento forced to zero.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then : .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then : .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then : .Item("29").Total = .Item("29").Cap3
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
    ''' Gets the aguinaldo amount, then limits its exempt part to what remains of the limit after
    ''' the annual EX30 accumulation. Only the part above that remainder is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try

            If mCONCEPTOS.Item("30").Capturado Then
                ' When captured, Cap1 is multiplied by SueldoDiario and Cap2 is taken as a direct
                ' amount. For example, Cap1 = 15 and SueldoDiario = 400 give 6000. If both are
                ' zero, Total is 0.
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then : mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then : mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else : mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                ' A concept that is not captured still uses Cap1 × SueldoDiario, so Cap2 only
                ' matters for captured entries.
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If


            Dim LimiteExento As Double

            ' The Exento_UMA flag chooses whether 30 times UMA_Diario or 30 times SalarioMinimoDf
            ' is the annual base.
            LimiteExento = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)

            ' When the string forms of the limit and of the annual accumulation match, the
            ' remainder is set to exactly zero. Otherwise the accumulation is subtracted; for
            ' example, 3000 − 1000 leaves 2000.
            If CStr(LimiteExento) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then : LimiteExento = 0
            Else : LimiteExento -= mANUALES.Item("EX30").AcumuladoAnual
            End If

            ' A negative remainder, from an accumulation already past the limit, becomes zero, so
            ' Exento never goes negative.
            LimiteExento = IIf(LimiteExento <= 0, 0, LimiteExento)

            ' Example: Total 6000 and remainder 2000 give EX30 = 2000, PGR2 += 4000 and Gravado =
            ' 4000. In the Else branch the whole Total is exempt and PGR2 gains 0.
            If mCONCEPTOS.Item("30").Total > LimiteExento Then
                mCONCEPTOS.Item("EX30").Total = LimiteExento
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = LimiteExento
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If

        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same capture chain as the flat-rate concepts, but splits the amount against a limit
    ''' of 15 times UMA_Diario or SalarioMinimoDf. This limit is not reduced by any accumulation.
    ''' Nothing goes to PGR1; the taxable excess goes to PGR2.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31").Cap1 <> 0 Then : .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then : .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then : .Item("31").Total = .Item("31").Cap3
                End If
                Dim LimiteExento As Double

                LimiteExento = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                ' Example: UMA_Diario = 100 gives a limit of 1500, so a Total of 2000 yields EX31
                ' = 1500, PGR2 += 500 and Gravado = 500.
                If mCONCEPTOS.Item("31").Total > LimiteExento Then
                    mCONCEPTOS.Item("EX31").Total = LimiteExento
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)
                    mCONCEPTOS.Item("31").Exento = LimiteExento
                    mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
                Else
                    mCONCEPTOS.Item("EX31").Total = mCONCEPTOS.Item("31").Total
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)
                    mCONCEPTOS.Item("31").Exento = mCONCEPTOS.Item("31").Total
                    mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
                End If

            End With

        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-non-zero capture choice, added to PGR1 and fully gravado.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31A").Cap1 <> 0 Then : .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then : .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then : .Item("31A").Total = .Item("31A").Cap3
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
    ''' Same capture chain, added to PGR1 with no exempt part.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                If .Item("31B").Cap1 <> 0 Then : .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then : .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then : .Item("31B").Total = .Item("31B").Cap3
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
    ''' Total is set from Cap1 only when captured. Whatever Total holds is then added to PGR1 and
    ''' taxed in full.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' Only Total is set here, from Cap1 when Capturado. Exento, Gravado and the accumulators are
    ''' left unchanged.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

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
    ''' A captured Cap1 wins. Otherwise any absence zeroes the premium. With no absences, the amount
    ''' depends on worker type (SA or SB versus all others) and on which gPARAMS02 rate is non-zero:
    ''' a fixed amount prorated by days, or a percentage of earnings. The result is fully gravado
    ''' and is not added to PGR1 here.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                Dim Exento As Double
                With mTRABAJADOR
                    With mPERIODO
                        ' Absences are counted for the worker's Clave between the period's cut-off
                        ' dates.
                        Dim Faltas As Double = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, mPERIODO.FechaCorteInicial, mPERIODO.FechaCorteFinal)
                        ' Despite its name, this local holds an amount, daily wage × DIASO days,
                        ' which the percentage formulas subtract from earnings.
                        Dim SueldoDiario As Double = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("DIASO").Total

                        If mCONCEPTOS.Item("40").Capturado Then
                            mCONCEPTOS.Item("40").Total = mCONCEPTOS.Item("40").Cap1
                        Else
                            If Faltas > 0 Then
                                mCONCEPTOS.Item("40").Total = 0
                            Else
                                Exento = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                    If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                        ' Inside the innermost With, .Dias is mPERIODO.Dias.
                                        ' Example: PremioPuntualidadSc = 1000, Dias = 15 and 12
                                        ' days in DVIG + DVAC + DPXP give 800. With Dias = 0,
                                        ' Double division gives Infinity or NaN rather than
                                        ' raising an exception.
                                        mCONCEPTOS.Item("40").Total = (gPARAMS02.PremioPuntualidadSc / .Dias) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                                    ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                        ' Example: 01 = 3000, 02P = 500, 05 = 200, local
                                        ' SueldoDiario = 300 and rate 0.1 give (3700 − 300) × 0.1
                                        ' = 340.
                                        mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total - SueldoDiario) * gPARAMS02.PremioPuntualidadSp
                                    Else : mCONCEPTOS.Item("40").Total = 0
                                    End If
                                Else
                                    ' If both the Cc and Cp rates are zero, no branch runs and
                                    ' Total keeps its earlier value.
                                    If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                        mCONCEPTOS.Item("40").Total = (gPARAMS02.PremioPuntualidadCc / .Dias) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                                    ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                        mCONCEPTOS.Item("40").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total - SueldoDiario) * gPARAMS02.PremioPuntualidadCp
                                    End If
                                End If
                            End If
                        End If

                        ' Every path ends fully gravado, including the captured and zeroed cases.
                        mCONCEPTOS.Item("40").Exento = 0
                        mCONCEPTOS.Item("40").Gravado = mCONCEPTOS.Item("40").Total - mCONCEPTOS.Item("40").Exento

                    End With
                End With

            End With

        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Like the punctuality premium, except that incapacity days count as absences. Captured
    ''' amounts are also added to PGR1 and PERC, while computed amounts are not.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)

        Try
            With mCONCEPTOS
                With mTRABAJADOR
                    With mPERIODO
                        Dim Faltas As Double = fnGetFaltasPremioPuntualidadAsistencia40(mTRABAJADOR.Clave, .FechaCorteInicial, .FechaCorteFinal)
                        ' Adding DINCAP means a single incapacity day, with no other absences, is
                        ' enough to reach the Faltas >= 1 cutoff below.
                        Faltas += mCONCEPTOS.Item("DINCAP").Total
                        Dim SueldoDiario As Double = mTRABAJADOR.SueldoDiario * mCONCEPTOS.Item("DIASO").Total
                        Dim DiasMes As Integer = System.DateTime.DaysInMonth(Year(.FechaInicial), Month(.FechaInicial))
                        Dim Exento As Double

                        ' A set Capturado flag selects Cap1 even when Cap1 is zero, which yields a
                        ' zero premium.
                        If mCONCEPTOS.Item("41").Cap1 <> 0 Or mCONCEPTOS.Item("41").Capturado Then
                            mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap1
                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41").Total
                            mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("41").Total
                            mCONCEPTOS.Item("41").Exento = 0
                            mCONCEPTOS.Item("41").Gravado = mCONCEPTOS.Item("41").Total - mCONCEPTOS.Item("41").Exento
                        ElseIf mCONCEPTOS.Item("41").Cap2 <> 0 Then
                            mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap2
                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41").Total
                            mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("41").Total
                            mCONCEPTOS.Item("41").Exento = 0
                            mCONCEPTOS.Item("41").Gravado = mCONCEPTOS.Item("41").Total - mCONCEPTOS.Item("41").Exento
                        ElseIf mCONCEPTOS.Item("41").Cap3 <> 0 Then
                            mCONCEPTOS.Item("41").Total = mCONCEPTOS.Item("41").Cap3
                            mCONCEPTOS.Item("PGR1").Total += mCONCEPTOS.Item("41").Total
                            mCONCEPTOS.Item("PERC").Total += mCONCEPTOS.Item("41").Total
                            mCONCEPTOS.Item("41").Exento = 0
                            mCONCEPTOS.Item("41").Gravado = mCONCEPTOS.Item("41").Total - mCONCEPTOS.Item("41").Exento
                        Else
                            ' Only a total of one or more zeroes the premium, so a fractional
                            ' total below 1 still pays.
                            If Faltas >= 1 Then : mCONCEPTOS.Item("41").Total = 0
                            Else
                                Exento = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                    If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                        mCONCEPTOS.Item("41").Total = (gPARAMS02.PremioAsistenciaSc / .Dias) * (mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total)
                                    ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                        mCONCEPTOS.Item("41").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total - SueldoDiario) * gPARAMS02.PremioAsistenciaSp
                                    End If
                                Else
                                    If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                        ' For workers who are not SA or SB, PremioAsistenciaCc is
                                        ' used as the full amount without proration. The SA/SB
                                        ' branch divides its rate by .Dias and multiplies by
                                        ' worked days.
                                        mCONCEPTOS.Item("41").Total = gPARAMS02.PremioAsistenciaCc
                                    ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                        mCONCEPTOS.Item("41").Total = (mCONCEPTOS.Item("01").Total + mCONCEPTOS.Item("02P").Total + mCONCEPTOS.Item("05").Total - SueldoDiario) * gPARAMS02.PremioAsistenciaCp
                                    End If
                                End If
                                ' Computed premiums get their Exento and Gravado split here, but
                                ' PGR1 and PERC are left untouched on this path.
                                mCONCEPTOS.Item("41").Exento = 0
                                mCONCEPTOS.Item("41").Gravado = mCONCEPTOS.Item("41").Total - mCONCEPTOS.Item("41").Exento
                            End If
                        End If
                    End With

                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Computes the savings-fund contribution and its exempt part. One base, chosen by AplicaUma,
    ''' sets the cap on the contribution; another, chosen by Exento_UMA, sets the exempt room left
    ''' after the monthly EX42 accumulation. The same amount is written to concepts 42, 54A and 54,
    ''' and the non-exempt part goes to PSGR.
    ''' </summary>
    Public Function p_42_FONDO_AHORRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)

        Try
            With mPERIODO

                With mTRABAJADOR
                    With mCONCEPTOS
                        With mANUALES

                            Dim IDFA As Double = IIf(mCONCEPTOS.Item("42").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            Dim Exento As Double = IIf(mCONCEPTOS.Item("42").Exento_UMA, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

                            ' Example: IDFA = 100 gives 100 × 30 × 10 × 0.13 = 3900, halved to
                            ' 1950 as the contribution cap.
                            Dim LimiteExento As Double = (IDFA * 30 * 10 * 0.13)
                            LimiteExento /= 2 'CAMBIO 15 DE DICIEMBRE DEL 2022
                            ' Example: Exento base 100 gives 3900; after subtracting an
                            ' accumulated 1000, Resta is 2900. A result at or below zero becomes
                            ' 0.
                            Dim Resta As Double = (Exento * 30 * 10 * 0.13)
                            Resta -= .Item("EX42").AcumuladoMensual

                            Resta = IIf(Resta <= 0, 0, Resta)

                            Dim DiasMes As Integer = mPERIODO.Dias
                            Dim DiasPeriodo As Double = mCONCEPTOS.Item("DVIG").Total + mCONCEPTOS.Item("DVAC").Total + mCONCEPTOS.Item("DPXP").Total

                            Dim Aporte As Double

                            ' A captured Cap1 is taken as the contribution without applying
                            ' LimiteExento; only its exempt part is limited, to Resta.
                            If mCONCEPTOS.Item("42").Capturado Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                                Aporte = mCONCEPTOS.Item("42").Total

                                If Aporte > Resta Then
                                    mCONCEPTOS.Item("42").Exento = Resta
                                Else
                                    mCONCEPTOS.Item("42").Exento = Aporte
                                End If
                            Else
                                Dim PorcentajeFonacot As Double

                                If mTRABAJADOR.TipoTrabajador.Trim = "SA" Or mTRABAJADOR.TipoTrabajador.Trim = "SB" Then
                                    PorcentajeFonacot = gPARAMS02.FondoAhorroSp
                                Else
                                    PorcentajeFonacot = gPARAMS02.FondoAhorroCp
                                End If

                                ' The base contribution is daily wage × days in DVIG + DVAC + DPXP
                                ' × the rate chosen by worker type.
                                Aporte = mTRABAJADOR.SueldoDiario * DiasPeriodo * PorcentajeFonacot
                                Dim AportePrestamo As Double
                                Dim AporteFacultad As Double

                                ' The rate share of concept 05 is capped at LimiteExento before
                                ' being added. The final Exento comes from the assignment after
                                ' the totals are combined below.
                                If mCONCEPTOS.Item("05").Total >= 0 Then
                                    AportePrestamo = (mCONCEPTOS.Item("05").Total * PorcentajeFonacot)
                                    If AportePrestamo > LimiteExento Then AportePrestamo = LimiteExento
                                    If AportePrestamo > Resta Then mCONCEPTOS.Item("42").Exento += Resta Else mCONCEPTOS.Item("42").Exento += AportePrestamo
                                End If

                                ' When concept 14 is zero, AporteFacultad stays at its default of
                                ' zero.
                                If mCONCEPTOS.Item("14").Total <> 0 Then
                                    AporteFacultad = (mCONCEPTOS.Item("14").Total * PorcentajeFonacot)
                                End If

                                Aporte += AportePrestamo
                                Aporte += AporteFacultad

                                ' Example: 500 × 15 × 0.13 = 975, plus 1000 × 0.13 = 130 from
                                ' concept 05, gives 1105. That is under the 1950 cap and under a
                                ' Resta of 2900, so the exempt part is 1105.
                                If Aporte > LimiteExento Then Aporte = LimiteExento
                                If Aporte > Resta Then mCONCEPTOS.Item("42").Exento = Resta Else mCONCEPTOS.Item("42").Exento = Aporte
                            End If

                            ' On both paths Aporte becomes the total of 42 and is mirrored into
                            ' 54A and 54. EX42 copies the exempt part.
                            mCONCEPTOS.Item("42").Total = Aporte

                            mCONCEPTOS.Item("54A").Total = Aporte

                            mCONCEPTOS.Item("54").Total = Aporte
                            mCONCEPTOS.Item("EX42").Total = mCONCEPTOS.Item("42").Exento
                            ' Only the non-exempt remainder accumulates into PSGR; in the example
                            ' above, 1105 − 1105 adds 0.
                            mCONCEPTOS.Item("PSGR").Total += (mCONCEPTOS.Item("42").Total - mCONCEPTOS.Item("EX42").Total)
                        End With
                    End With
                End With
            End With

        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try

    End Function
End Class
