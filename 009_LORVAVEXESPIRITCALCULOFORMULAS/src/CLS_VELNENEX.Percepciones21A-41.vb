' Computes one worker's earning concepts for a period. Each method reads the capture fields of its
' own entry in the concept collection and writes that entry's Total, Exento and Gravado. Most
' methods take the first nonzero of Cap1, Cap2 and Cap3 as the amount and add all of it to the
' PGR1 accumulator as taxable. Concepts 30 and 31 instead split the amount against a cap of days
' times the UMA or minimum daily wage, record the exempt part in EX30 or EX31, and add only the
' taxed remainder to PGR2. Concepts 40 and 41 check absence rows in gdtFALTAS and build a bonus
' from gPARAMS02 and earlier concept totals, so those totals must already be computed.
' Accumulators grow with +=, so each method should run once per calculation, and Option Strict Off
' lets the Object results of IIf be assigned to Double without casts.
Option Strict Off
Imports LORVAVEX.ESPIRIT.MOD_GLOBAL
Imports LORVAVEX.ESPIRIT.MOD_CALCULO
Imports LORVAVEX.ESPIRIT.MOD_TABLAS
Imports System.Math

Partial Public Class CLS_VELNENEX : Implements I_FORMULARIO

    ''' <summary>
    ''' When captured, nonzero Cap1 and Cap2 give Cap1 times the daily wage times Cap2 percent, e.g.
    ''' 7 × 500 × (25 / 100) = 875; failing that, a nonzero Cap3 is taken as the amount. If neither
    ''' case applies, or the concept is not captured, Total keeps whatever value it already held.
    ''' </summary>
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("21A").Capturado) Then
                    If (.Item("21A").Cap1 <> 0 And .Item("21A").Cap2 <> 0) Then
                        .Item("21A").Total = .Item("21A").Cap1 * mTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf (.Item("21A").Cap3 <> 0) Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If
                ' Runs whether or not the concept was captured, so a Total carried in from before
                ' is still added to PGR1.
                .Item("PGR1").Total += .Item("21A").Total
                ' No exemption applies, so Gravado equals Total; the same closing steps recur in
                ' most methods here.
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            ' Any exception is only reported in a message box; assignments made before it stay in
            ' place and the caller receives no signal.
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Not gated on Capturado: the first nonzero of Cap1, Cap2 and Cap3, checked in that order,
    ''' becomes Total, e.g. Cap1 = 0, Cap2 = 150, Cap3 = 900 gives 150. With all three zero, Total
    ''' is left as it was.
    ''' </summary>
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("22").Cap1 <> 0) Then
                    .Item("22").Total = .Item("22").Cap1                    'DIAS
                Else
                    If (.Item("22").Cap2 <> 0) Then
                        .Item("22").Total = .Item("22").Cap2                'IMPORTE 
                    ElseIf (.Item("22").Cap3 <> 0) Then
                        .Item("22").Total = .Item("22").Cap3                'IMPORTE TOTAL
                    End If
                End If
                ' Adds rather than assigns, so running this method twice without resetting PGR1
                ' counts the amount twice.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, a nonzero Cap1 is multiplied by the sum of the DVIG and DPEND totals, e.g. 80
    ''' × (12 + 3) = 1200, so those entries must already hold this period's values. Unlike the
    ''' similar methods, all-zero captures reset Total to 0, while an uncaptured concept keeps its
    ''' prior Total.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("23").Capturado) Then
                    If (.Item("23").Cap1 <> 0) Then
                        .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                    Else
                        If (.Item("23").Cap2 <> 0) Then
                            .Item("23").Total = .Item("23").Cap2
                        ElseIf (.Item("23").Cap3 <> 0) Then
                            .Item("23").Total = .Item("23").Cap3
                        Else
                            .Item("23").Total = 0
                        End If
                    End If
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Applies the same first-nonzero rule as concept 22 to concept 24 and adds the whole amount to
    ''' PGR1 as taxable.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("24").Cap1 <> 0) Then
                    .Item("24").Total = .Item("24").Cap1                    'DIAS
                Else
                    If (.Item("24").Cap2 <> 0) Then
                        .Item("24").Total = .Item("24").Cap2                'IMPORTE
                    ElseIf (.Item("24").Cap3 <> 0) Then
                        .Item("24").Total = .Item("24").Cap3                'IMPORTE TOTAL
                    End If
                End If
                .Item("PGR1").Total += .Item("24").Total
                .Item("24").Exento = 0     'importe
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-nonzero capture rule for concept 24A, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("24A").Cap1 <> 0) Then
                    .Item("24A").Total = .Item("24A").Cap1                    'DIAS
                Else
                    If (.Item("24A").Cap2 <> 0) Then
                        .Item("24A").Total = .Item("24A").Cap2                'IMPORTE
                    ElseIf (.Item("24A").Cap3 <> 0) Then
                        .Item("24A").Total = .Item("24A").Cap3                'IMPORTE TOTAL
                    End If
                End If
                .Item("PGR1").Total += .Item("24A").Total
                .Item("24A").Exento = 0     'importe
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule for concept 27; Total is untouched when all three captures are zero.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("27").Cap1 <> 0) Then
                    .Item("27").Total = .Item("27").Cap1                    'DIAS
                Else
                    If (.Item("27").Cap2 <> 0) Then
                        .Item("27").Total = .Item("27").Cap2                'IMPORTE 
                    ElseIf (.Item("27").Cap3 <> 0) Then
                        .Item("27").Total = .Item("27").Cap3                'IMPORTE TOTAL
                    End If
                End If
                .Item("PGR1").Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule for concept 29, with no Capturado check and no exemption.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'parametrizado
                If (.Item("29").Cap1 <> 0) Then
                    .Item("29").Total = .Item("29").Cap1                    'DIAS
                Else
                    If (.Item("29").Cap2 <> 0) Then
                        .Item("29").Total = .Item("29").Cap2                'IMPORTE 
                    ElseIf (.Item("29").Cap3 <> 0) Then
                        .Item("29").Total = .Item("29").Cap3                'IMPORTE TOTAL
                    End If
                End If
                .Item("PGR1").Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Overridable, so a derived formula class can replace this rule. The amount is Cap1 days times
    ''' the daily wage, or, when captured with Cap1 zero, Cap2 as an amount, else 0. The exemption
    ''' cap is 30 daily units, reduced by what EX30 has already accumulated for the year in
    ''' mANUALES. Only the part of Total above the remaining cap is taxed and added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("30").Capturado) Then
                    If (.Item("30").Cap1 <> 0) Then        'DIAS 
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    Else
                        If (.Item("30").Cap2 <> 0) Then
                            .Item("30").Total = .Item("30").Cap2            'IMPORTE
                        Else
                            .Item("30").Total = 0
                        End If
                    End If
                Else
                    ' Uncaptured entries are still computed from Cap1, which gives 0 when Cap1 is
                    ' 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                ' Exento_UMA picks the base, e.g. a daily UMA of 100 gives a cap of 3000.
                Dim mEXENTO_GLOBAL As Double = IIf(.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
                ' Comparing the text forms treats two values that print identically as fully used,
                ' giving exactly 0 instead of a tiny floating-point remainder from the
                ' subtraction.
                If (CStr(mEXENTO_GLOBAL) = CStr(mANUALES.Item("EX30").AcumuladoAnual)) Then
                    mEXENTO_GLOBAL = 0
                Else
                    mEXENTO_GLOBAL -= mANUALES.Item("EX30").AcumuladoAnual
                End If
                ' Clamps to zero when the accumulated exemption already exceeds the cap, e.g. 3000
                ' − 3200 becomes 0, so the whole amount is taxed.
                mEXENTO_GLOBAL = IIf(mEXENTO_GLOBAL <= 0, 0, mEXENTO_GLOBAL)
                ' Example: a remaining cap of 3000 − 1200 = 1800 with a Total of 2500 gives EX30 =
                ' 1800, Exento 1800 and Gravado 700, and PGR2 grows by 700.
                If (.Item("30").Total > mEXENTO_GLOBAL) Then
                    .Item("EX30").Total = mEXENTO_GLOBAL
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTO_GLOBAL                             'EXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento        'GRAVADO
                Else
                    ' Total fits inside the remaining cap, so all of it is exempt and PGR2 grows
                    ' by 0.
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Takes the first nonzero capture as for concept 22, then exempts up to 15 daily units of UMA
    ''' or minimum wage. Unlike concept 30, this cap is not reduced by any accumulated amount, so
    ''' each call can exempt the full cap again.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'criterio 66
                If (.Item("31").Cap1 <> 0) Then
                    .Item("31").Total = .Item("31").Cap1                    'DIAS
                Else
                    If (.Item("31").Cap2 <> 0) Then
                        .Item("31").Total = .Item("31").Cap2                'IMPORTE 
                    ElseIf (.Item("31").Cap3 <> 0) Then
                        .Item("31").Total = .Item("31").Cap3                'IMPORTE TOTAL
                    End If
                End If

                ' For example, a daily UMA of 100 gives 1500; a Total of 2000 then yields Exento
                ' and EX31 of 1500, and 500 is added to PGR2.
                Dim mEXENTO_GLOBAL As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)
                If (.Item("31").Total > mEXENTO_GLOBAL) Then
                    .Item("EX31").Total = mEXENTO_GLOBAL
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = mEXENTO_GLOBAL                             'EXENTO
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento        'GRAVADO
                Else
                    .Item("EX31").Total = .Item("31").Total
                    .Item("PGR2").Total += .Item("31").Total - .Item("EX31").Total
                    .Item("31").Exento = .Item("31").Total
                    .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_() : " + ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Same first-nonzero capture rule for concept 31A, fully taxable and added to PGR1.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("31A").Cap1 <> 0) Then
                    .Item("31A").Total = .Item("31A").Cap1                    'DIAS
                Else
                    If (.Item("31A").Cap2 <> 0) Then
                        .Item("31A").Total = .Item("31A").Cap2                'IMPORTE 
                    ElseIf (.Item("31A").Cap3 <> 0) Then
                        .Item("31A").Total = .Item("31A").Cap3                'IMPORTE TOTAL
                    End If
                End If
                .Item("PGR1").Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same capture rule for concept 31B; nothing is exempted.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If (.Item("31B").Cap1 <> 0) Then
                    .Item("31B").Total = .Item("31B").Cap1                    'DIAS
                Else
                    If (.Item("31B").Cap2 <> 0) Then
                        .Item("31B").Total = .Item("31B").Cap2                'IMPORTE 
                    ElseIf (.Item("31B").Cap3 <> 0) Then
                        .Item("31B").Total = .Item("31B").Cap3                'IMPORTE TOTAL
                    End If
                End If
                .Item("PGR1").Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 alone is the amount and Cap2 and Cap3 are ignored; an uncaptured concept
    ''' keeps its prior Total.
    ''' </summary>
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'parametrizado
                If (.Item("31C").Capturado) Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If

                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' When captured, Cap1 becomes Total; this method touches no accumulator and sets neither
    ''' Exento nor Gravado.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                'parametrizado
                If (.Item("32B").Capturado) Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured value replaces the computed one, taking the first nonzero capture. Otherwise the
    ''' bonus is granted only when the worker has no absence rows of type F or S between the
    ''' period's cutoff dates; a single such row sets Total to 0. The computed amount comes from
    ''' gPARAMS02, using the S parameters when TipoTrabajador starts with S and the C parameters
    ''' otherwise.
    ''' </summary>
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Doubling single quotes keeps the worker key a literal inside the DataTable
                ' filter expression; the cutoff dates are written as dd/MM/yyyy text.
                Dim mCRITERIO As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                ' Only the count of matching rows is used, never the rows themselves.
                Dim mFILTRADOS As Double = gdtFALTAS.Select(mCRITERIO).Length
                If (.Item("40").Capturado) Then
                    If (.Item("40").Cap1 <> 0) Then
                        .Item("40").Total = .Item("40").Cap1
                    Else
                        If (.Item("40").Cap2 <> 0) Then
                            .Item("40").Total = .Item("40").Cap2
                        ElseIf (.Item("40").Cap3 <> 0) Then
                            .Item("40").Total = .Item("40").Cap3
                        End If
                    End If
                Else
                    If (mFILTRADOS < 1) Then
                        Dim mBASE As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' Looks at the first character after trimming; an empty type falls to the
                        ' non-S branch.
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S") Then
                            ' A nonzero Sc is used directly as the amount and takes precedence.
                            ' Otherwise Sp multiplies the sum of concepts 01, 02P, 05 and 20, e.g.
                            ' 3000 × 0.1 = 300, so those concepts must already be computed. With
                            ' both zero, Total keeps its prior value.
                            If (gPARAMS02.PremioPuntualidadSc <> 0) Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadSc
                            ElseIf (gPARAMS02.PremioPuntualidadSp <> 0) Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadSp
                            End If
                        Else
                            If (gPARAMS02.PremioPuntualidadCc <> 0) Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadCc
                            ElseIf (gPARAMS02.PremioPuntualidadCp <> 0) Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioPuntualidadCp
                            End If
                        End If
                        ' Only the direct-amount case is prorated: it is divided by the period's
                        ' days and multiplied by DVIG + DVAC + DPXP, e.g. 300 / 15 × 12 = 240. The
                        ' product from Sp or Cp is left as is.
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And Not gPARAMS02.PremioPuntualidadSc = 0) Or (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" And Not gPARAMS02.PremioPuntualidadCc = 0) Then
                            .Item("40").Total = .Item("40").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        End If
                    Else
                        .Item("40").Total = 0
                    End If
                End If
                ' Besides PGR1, this concept is also added to PERC.
                .Item("PGR1").Total += .Item("40").Total
                .Item("PERC").Total += .Item("40").Total
                .Item("40").Exento = 0    'importe
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " + ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors the punctuality bonus rule for entry 41, using the PremioAsistencia parameters with
    ''' the same absence filter, precedence and proration.
    ''' </summary>
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, ByVal mPERIODO As CLS_PERIODO, ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim mCRITERIO As String = "(cve146='" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "') and (fha194>='" & Format(mPERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and fha194<='" & Format(mPERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and (tipo='F' or tipo='S')"
                Dim mFILTRADOS As Double = gdtFALTAS.Select(mCRITERIO).Length
                If (.Item("41").Capturado) Then
                    If (.Item("41").Cap1 <> 0) Then
                        .Item("41").Total = .Item("41").Cap1
                    Else
                        If (.Item("41").Cap2 <> 0) Then
                            .Item("41").Total = .Item("41").Cap2
                        ElseIf (.Item("41").Cap3 <> 0) Then
                            .Item("41").Total = .Item("41").Cap3
                        End If
                    End If
                Else
                    ' Any absence row of type F or S in the cutoff range cancels the bonus by
                    ' setting Total to 0.
                    If (mFILTRADOS < 1) Then
                        Dim mBASE As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S") Then
                            If (gPARAMS02.PremioAsistenciaSc <> 0) Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf (gPARAMS02.PremioAsistenciaSp <> 0) Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaSp
                            End If
                        Else
                            If (gPARAMS02.PremioAsistenciaCc <> 0) Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf (gPARAMS02.PremioAsistenciaCp <> 0) Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + .Item("05").Total + .Item("20").Total) * gPARAMS02.PremioAsistenciaCp
                            End If
                        End If
                        ' Proration example: 400 / 14 × 7 = 200; the product from Sp or Cp is not
                        ' prorated.
                        If (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And Not gPARAMS02.PremioAsistenciaSc = 0) Or (Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" And Not gPARAMS02.PremioAsistenciaCc = 0) Then
                            .Item("41").Total = .Item("41").Total / mPERIODO.Dias * (.Item("DVIG").Total + .Item("DVAC").Total + .Item("DPXP").Total)
                        End If
                    Else
                        .Item("41").Total = 0
                    End If
                End If
                ' PERC also receives this amount, as it does for concept 40.
                .Item("PGR1").Total += .Item("41").Total
                .Item("PERC").Total += .Item("41").Total
                .Item("41").Exento = 0    'importe
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " + ex.Message)
        End Try
    End Function


End Class
