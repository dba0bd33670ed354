' Calculates payroll perception concepts for one worker in one period. Each method takes a concept
' from mCONCEPTOS by its code, sets its Total from captured values (Cap1, Cap2, Cap3) or from a
' formula, and splits that Total into Exento and Gravado. Most methods also add the Total, or its
' taxable part, to the PGR1 or PGR2 accumulators in the same collection. Caps come from the global
' gPARAMS02 values for daily UMA and minimum wage, and earlier exempt amounts come from mANUALES.
' The day counts these methods read (DNOM, DPEND, DVIG, DAUS, DIAST) must already be set, and any
' exception stops the method after showing a message box.
Imports LORVAVEX.ESPIRIT.CLS_UTILERIAS
Imports System.Windows.Forms
Imports System.Data
Imports System.Math
Imports ESPIROW = LORVAVEX.ESPIRIT.ESPIRIT_DataEntities
Imports CONPROC = LORVAVEX.ESPIRIT

Imports LORVAVEX.ESPIRIT.CLS_TABLAS.TABLAS01
Imports LORVAVEX.ESPIRIT.MOD_TABLAS

Partial Public Class CLS_CRYSTAL_SFO_028
    Implements I_FORMULARIO

    ''' <summary>
    ''' Total is not reset first, so when the concept is not captured its previous Total stays and
    ''' is still added to PGR1. Exento is always 0, so Cap1 = 500 gives Total 500, Gravado 500 and
    ''' PGR1 + 500. The function returns no value; its results are written into the concepts.
    ''' </summary>
    Public Function p_27B_AYUDA_GASOLINA_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("27B").Capturado Then
                    .Item("27B").Total = .Item("27B").Cap1
                End If
                .Item("PGR1").Total += .Item("27B").Total
                .Item("27B").Exento = 0
                .Item("27B").Gravado = .Item("27B").Total - .Item("27B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27B_AYUDA_GASOLINA_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Total is reset to 0 before the capture check, so an uncaptured concept adds nothing to PGR1.
    ''' Otherwise it follows the same pattern as p_27B_AYUDA_GASOLINA_, with the whole amount
    ''' taxable.
    ''' </summary>
    Public Function p_27D_AYUDA_TRANSPORTE_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_27D_AYUDA_TRANSPORTE_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture and PGR1 pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 27E.
    ''' </summary>
    Public Function p_27E_UTILES_ESCOLARES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_27E_UTILES_ESCOLARES_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture and PGR1 pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 28.
    ''' </summary>
    Public Function p_28_AYUDA_DEFUNCION_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_28_AYUDA_DEFUNCION_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Writes concept 29, the same concept p_29_OTRAS_PERCEPCIONES_ writes. Both methods add its
    ''' Total to PGR1, so calling both in one run adds it twice.
    ''' </summary>
    Public Function p_29_BONO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_29_BONO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same reset, capture and PGR1 pattern as p_27D_AYUDA_TRANSPORTE_, applied to concept 29B.
    ''' </summary>
    Public Function p_29B_BONO_PRODUCTIVIDAD_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_29B_BONO_PRODUCTIVIDAD_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Ignores Capturado and takes the first nonzero of Cap1, Cap2 and Cap3. For example, Cap1 = 0
    ''' and Cap2 = 800 gives a Total of 800. If all three are zero, Total keeps its previous value.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
    ''' When Cap1 is nonzero it counts days and is multiplied by the daily salary: Cap1 = 15 with
    ''' SueldoDiario = 400 gives 6000. A captured Cap2 is used as an amount. An uncaptured concept
    ''' always uses Cap1 * SueldoDiario.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            If mCONCEPTOS.Item("30").Capturado Then
                If mCONCEPTOS.Item("30").Cap1 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                ElseIf mCONCEPTOS.Item("30").Cap2 <> 0 Then
                    mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap2
                Else
                    mCONCEPTOS.Item("30").Total = 0
                End If
            Else
                mCONCEPTOS.Item("30").Total = mCONCEPTOS.Item("30").Cap1 * mTRABAJADOR.SueldoDiario
            End If
            Dim EXENTO As Double
            With mCONCEPTOS
                ' The yearly exempt cap is 30 days of UMA or of minimum wage, chosen by the
                ' concept's Exento_UMA flag.
                EXENTO = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Removes the exempt amount already accumulated this year. If the text forms of
                ' the two values match, the remainder is set to 0.
                If CStr(EXENTO) = CStr(mANUALES("EX30").AcumuladoAnual) Then
                    EXENTO = 0
                Else
                    EXENTO -= mANUALES("EX30").AcumuladoAnual
                End If
                ' Clamps the remainder at 0. Example: a daily UMA of 100 gives a cap of 3000;
                ' minus 1000 already exempt leaves 2000. A Total of 6000 then gives Exento 2000,
                ' Gravado 4000 and PGR2 + 4000.
                EXENTO = IIf(EXENTO <= 0, 0, EXENTO)
                If .Item("30").Total > EXENTO Then
                    .Item("EX30").Total = CDbl(EXENTO)
                    .Item("PGR2").Total += (.Item("30").Total - .Item("EX30").Total)
                    .Item("30").Exento = EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    ' When the Total fits under the remaining cap, it is all exempt, so PGR2 gains
                    ' 0 in this branch.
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
    ''NOMINA
    Public Overridable Function p_30_AGUINALDONOM_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                     mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' These locals are aliases of the parameters and refer to the same objects.
                Dim mTrabajador1 As CLS_TRABAJADORc = mTRABAJADOR
                Dim mPeriodo1 As CLS_PERIODO = mPERIODO

                ' Cap of 30 days of UMA or minimum wage, reduced by the exempt amount already
                ' accumulated this year in EX30, as in p_30_AGUINALDO_. Nothing is added to PGR2
                ' here; c_PGR1_PERCEPCION_GRAVADA_ sums it from Gravado later in the run.
                Dim EXENTO As Double = IIf(.Item("30").Exento_UMA = True, gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf) * 30
                EXENTO -= mANUALES("EX30").AcumuladoAnual
                EXENTO = IIf(EXENTO <= 0, 0, EXENTO)
                Dim Anos As Integer

                Dim dias_aguinaldo As Double
                ' Counts the days in the month of the period's start date. A value of 31 is one of
                ' the conditions for the extra day below.
                Dim _days As Integer = DateTime.DaysInMonth(Year(mPeriodo1.FechaInicial), Month(mPeriodo1.FechaInicial))

                ' In this method a captured Cap1 is an amount, not a count of days as in
                ' p_30_AGUINALDO_.
                If .Item("30").Capturado Then
                    .Item("30").Total = .Item("30").Cap1
                    ' When the cap is larger than the Total, the whole Total is exempt. When they
                    ' are equal, the else branch also leaves Gravado at 0.
                    If EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = EXENTO
                        .Item("30").Gravado = .Item("30").Total - EXENTO
                    End If

                    ' EX30 records only this run's exempt part, which is the value later runs find
                    ' in the yearly EX30 accumulation.
                    .Item("EX30").Total = .Item("30").Exento
                Else
                    Dim AGUINALDO_MES_31 As Integer = 0
                    ' Adds one day only when all five conditions hold: a 31-day month, a category
                    ' starting with Q, a month-end period, a worker type starting with C, and the
                    ' PagoConfianza setting. Because And is used, every operand is evaluated.
                    If _days = 31 And Mid(mPeriodo1.Categoria, 1, 1) = "Q" And mPeriodo1.IsMesFin = True And Mid(mTrabajador1.TipoTrabajador.Trim, 1, 1) = "C" And gPARAMS02.PagoConfianza = True Then
                        AGUINALDO_MES_31 = 1
                    End If
                    ' Completed years of service plus 1, so the first year counts as 1. Someone
                    ' hired in December with a period ending the next January gets 0 + 1 = 1.
                    Anos = AniosCumplidos(mTRABAJADOR.FechaIngreso, mPERIODO.FechaFinal) + 1
                    Dim oTipos As DataRow()
                    ' Looks up the integration row for the worker type and seniority year. Quotes
                    ' in the type are doubled to keep the filter valid, and antiguedad is compared
                    ' as text.
                    Dim oFilter As String = "CLAVE_FACTOR = '" & mTRABAJADOR.TipoTrabajador.Trim.Replace("'", "''") & "' AND antiguedad = '" & Anos & "'"
                    oTipos = dbTIPOSINTEGRACION.Select(oFilter)
                    ' If no row matches, dias_aguinaldo stays 0, so Total, Exento, Gravado and
                    ' EX30 all become 0.
                    If oTipos.Length > 0 Then
                        ' Turns the yearly bonus days into a per-day factor. For example, 15 days
                        ' gives 15 / 365 ≈ 0.0411.
                        dias_aguinaldo = CInt(oTipos(0).Item("dias_aguinaldo")) / 365
                    End If

                    ''aguinaldos 
                    .Item("30").Cap1 = dias_aguinaldo
                    ' Example: a factor of 15 / 365, with DNOM 15, DPEND 0 and the extra day 1 (16
                    ' days), and a SueldoDiario of 365, gives 15 / 365 * 16 * 365 = 240.
                    .Item("30").Total = dias_aguinaldo * (.Item("DNOM").Total + .Item("DPEND").Total + AGUINALDO_MES_31) * mTrabajador1.SueldoDiario
                    If EXENTO > .Item("30").Total Then
                        .Item("30").Exento = .Item("30").Total
                        .Item("30").Gravado = 0
                    Else
                        .Item("30").Exento = EXENTO
                        .Item("30").Gravado = .Item("30").Total - EXENTO
                    End If
                    .Item("EX30").Total = .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDONOM_ : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured concept takes the first nonzero of Cap1, Cap2 and Cap3, or 0. An uncaptured one
    ''' keeps its previous Total.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
                ' The exempt cap is 15 days of UMA or of minimum wage, and unlike aguinaldo it is
                ' not reduced by any yearly accumulation. Example: a daily UMA of 100 gives 1500,
                ' so a Total of 4000 gives EX31 1500 and PGR2 + 2500.
                Dim EXENTO As Double = IIf(.Item("31").Exento_UMA = True, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If .Item("31").Total > EXENTO Then
                    .Item("EX31").Total = CDbl(EXENTO)
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += (.Item("31").Total - .Item("EX31").Total)
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as p_27B_AYUDA_GASOLINA_: no reset, a captured Cap1 becomes Total, and the whole amount
    ''' goes to PGR1 as taxable.
    ''' </summary>
    Public Function p_31A_GRATIFICACION_ESPECIAL_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
            MessageBox.Show("p_31A_GRATIFICACION_ESPECIAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Cap1 is preferred over Cap2 when captured. The full Total is added to PGR2 rather than PGR1,
    ''' with no exempt part.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO, mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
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
#Region "FALTAS ASISTENCIAS"
    ''' <summary>
    ''' The ceiling is one daily UMA or minimum wage, per AplicaUma = "SI", for each DNOM day. It
    ''' limits only the computed Total, never a captured one. This method does not add to PGR1.
    ''' </summary>
    Function p_40_PremioPuntualidad(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SBC_Dia As Double
            Dim SBC_DiaUMA As Double = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SBC_Dia = IIf(mCONCEPTOS.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasPago As Double = mCONCEPTOS.Item("DNOM").Total
            Dim EXENTO As Double = SBC_DiaUMA * DiasPago
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("40")
            With mCONCEPTO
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
                    ' Workers in category C use the Cp factor per UMA day first and otherwise the
                    ' fixed Cc amount. Other workers use Sp first and otherwise Sc spread over 15
                    ' days. Days worked are DVIG minus DAUS. If no setting is positive, Total
                    ' keeps its previous value.
                    If mTRABAJADOR.CategoriaFactor.Trim = "C" Then
                        If gPARAMS02.PremioPuntualidadCp > 0 Then
                            ' Example: a UMA of 100, Cp = 0.1, DVIG = 15 and DAUS = 2 give 100 *
                            ' 0.1 * 13 = 130.
                            .Total = SBC_DiaUMA * gPARAMS02.PremioPuntualidadCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadCc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadCc
                        End If
                    Else
                        If gPARAMS02.PremioPuntualidadSp > 0 Then
                            .Total = SBC_DiaUMA * gPARAMS02.PremioPuntualidadSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioPuntualidadSc > 0 Then
                            .Total = gPARAMS02.PremioPuntualidadSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Applies the ceiling. With a UMA of 100 and DNOM = 15 it is 1500, so 130
                    ' stays unchanged. Even when capped, Exento is set to 0 and the whole Total is
                    ' taxable.
                    If .Total >= EXENTO Then
                        .Total = EXENTO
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
    ''' A captured Cap1 is used directly. Otherwise the amount comes from rules on company, branch
    ''' and position prefix, and a worker who matches no rule keeps the previous Total.
    ''' </summary>
    Function p_40B_PREMIO_PUNTUALIDAD_A_(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                    mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                    mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mCONCEPTOS
                If .Item("40B").Capturado Then
                    .Item("40B").Total = .Item("40B").Cap1
                Else
                    Dim AUSENTISMO As Double
                    With mTRABAJADOR
                        ' Absence days minus DIAST days, with negative results clamped to 0. For
                        ' example, DAUS = 2 and DIAST = 2 gives 0, so the premium is kept.
                        AUSENTISMO = mCONCEPTOS.Item("DAUS").Total - mCONCEPTOS.Item("DIAST").Total
                        AUSENTISMO = IIf(AUSENTISMO < 0, 0, AUSENTISMO)
                        ' These rules run in order and a later match overwrites an earlier one.
                        ' For company 001, prefix 188 gives 300, and prefixes 187 and 32 give 200.
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 300
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 3) = "187" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        If .ClaveCompania.Trim = "001" And Mid(.ClavePuesto.Trim, 1, 2) = "32" Then
                            mCONCEPTOS.Item("40B").Total = 200
                        End If
                        ' Any remaining absence sets the company 001 premium to 0. This runs after
                        ' the amounts and before the company 005 rule, which does not depend on
                        ' absence.
                        If .ClaveCompania.Trim = "001" And (Mid(.ClavePuesto.Trim, 1, 3) = "188" Or Mid(.ClavePuesto.Trim, 1, 2) = "32" Or Mid(.ClavePuesto.Trim, 1, 3) = "187") Then
                            If AUSENTISMO > 0 Then
                                mCONCEPTOS.Item("40B").Total = 0
                            End If
                        End If
                        If .ClaveCompania.Trim = "005" And .ClaveSucursal.Trim = "012" And Mid(.ClavePuesto.Trim, 1, 3) = "188" Then
                            mCONCEPTOS.Item("40B").Total = 100
                        End If
                    End With
                End If
                ' Unlike p_40_PremioPuntualidad and p_41_PremioAsistencia, this premium is added
                ' to PGR1.
                .Item("PGR1").Total += .Item("40B").Total
                .Item("40B").Exento = 0
                .Item("40B").Gravado = .Item("40B").Total - .Item("40B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40B_PREMIO_PUNTUALIDAD_A_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Follows p_40_PremioPuntualidad, with the same ceiling and capture order, using the
    ''' PremioAsistencia settings.
    ''' </summary>
    Function p_41_PremioAsistencia(mTRABAJADOR As CLS_TRABAJADORc, mPERIODO As CLS_PERIODO,
                                   mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS,
                                   mSALDOS As CLS_SALDOS_COLLECTION, mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            Dim SBC_Dia As Double
            Dim SBC_DiaUMA As Double = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
            SBC_Dia = IIf(mCONCEPTOS.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)

            Dim DiasPago As Double = mCONCEPTOS.Item("DNOM").Total
            Dim EXENTO As Double = SBC_DiaUMA * DiasPago
            Dim mCONCEPTO As CLS_CONCEPTO = mCONCEPTOS.Item("41")
            With mCONCEPTO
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
                            .Total = SBC_DiaUMA * gPARAMS02.PremioAsistenciaCp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaCc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaCc
                        End If
                    Else
                        ' For workers outside category C, the Sc amount spread over 15 days is
                        ' checked before the Sp UMA factor, which is the reverse of the
                        ' punctuality order. Example: Sc = 150, DVIG = 15 and DAUS = 1 give 150 /
                        ' 15 * 14 = 140.
                        If gPARAMS02.PremioAsistenciaSc > 0 Then
                            .Total = gPARAMS02.PremioAsistenciaSc / 15 * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        ElseIf gPARAMS02.PremioAsistenciaSp > 0 Then
                            .Total = SBC_DiaUMA * gPARAMS02.PremioAsistenciaSp * (mCONCEPTOS.Item("DVIG").Total - mCONCEPTOS.Item("DAUS").Total)
                        End If
                    End If
                    ' Caps the computed Total at one daily UMA or minimum wage per DNOM day.
                    ' Exento is then set to 0, so the whole Total is taxable.
                    If .Total >= EXENTO Then
                        .Total = EXENTO
                    End If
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
