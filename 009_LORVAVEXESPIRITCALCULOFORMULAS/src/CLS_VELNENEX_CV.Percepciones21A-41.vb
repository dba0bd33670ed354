' Computes one payroll perception concept per function for a worker and a period. Each reads the
' captured amounts Cap1 to Cap3 of its concept, keyed by code in the shared concept collection,
' and writes that concept's Total, Exento and Gravado. Most functions add the whole Total into the
' PGR1 accumulator, while those for 30 and 31 split it into an exempt part stored in EX30 or EX31
' and a taxable part added to PGR2, and those for 40 and 41 also add into PERC. Accumulators grow
' with += and several functions read totals of other concepts, so those inputs must already be set
' and calling a function twice adds its total twice. Global gPARAMS02 supplies exemption bases and
' premium settings, gdtFALTAS supplies absence rows, and every function reports any exception in a
' message box instead of rethrowing.
Imports LORVAVEX.ESPIRIT.ESPIRIT_NOMINAConn
Partial Public Class CLS_VELNENEX_CV
    Implements I_FORMULARIO

    '******************************************************************************************************************
    '   CONCEPTO: 21A    PRIMA VACACIONAL                    ORDEN: 2     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_21A_PRIMA_VACACIONAL_CAPTURADA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                      ByVal mPERIODO As CLS_PERIODO, _
                                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' Any exception raised while reading or writing concepts is caught below and shown with
        ' the function name, and the remaining steps are skipped, so PGR1 may or may not already
        ' include this concept when that happens.
        Try
            With mCONCEPTOS
                Dim eTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR

                ' Only captured values change Total; when the concept is not captured, Total keeps
                ' the value it had on entry and still flows into PGR1.
                If .Item("21A").Capturado Then
                    ' Cap1 and Cap2 must both be nonzero and act as a multiplier on the daily
                    ' salary and a percentage. For example, Cap1 6, SueldoDiario 500 and Cap2 25
                    ' give 6 * 500 * 0.25 = 750. If either is zero the fixed amount in Cap3 is
                    ' used, and if Cap3 is also zero Total is left unchanged.
                    If .Item("21A").Cap1 <> 0 And .Item("21A").Cap2 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap1 * eTRABAJADOR.SueldoDiario * (.Item("21A").Cap2 / 100)
                    ElseIf .Item("21A").Cap3 <> 0 Then
                        .Item("21A").Total = .Item("21A").Cap3
                    End If
                End If

                ' The total is added to PGR1 whether it was just computed or carried in unchanged.
                .Item("PGR1").Total += .Item("21A").Total
                ' No exempt part is allowed, so Gravado always equals Total.
                .Item("21A").Exento = 0
                .Item("21A").Gravado = .Item("21A").Total - .Item("21A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_21A_PRIMA_VACACIONAL_CAPTURADA_: " & ex.Message)
        End Try
    End Function

    '******************************************************************************************************************
    '   CONCEPTO: 22     PREMIO x PRODUCTIVIDAD                    ORDEN: 3     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_22_PREMIOxPRODUCTIVIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins, in the order Cap1, Cap2, Cap3, without checking
                ' Capturado. For example, Cap1 0, Cap2 200 and Cap3 50 give 200. If all three are
                ' zero, Total keeps its incoming value.
                If .Item("22").Cap1 <> 0 Then
                    .Item("22").Total = .Item("22").Cap1
                ElseIf .Item("22").Cap2 <> 0 Then
                    .Item("22").Total = .Item("22").Cap2
                ElseIf .Item("22").Cap3 <> 0 Then
                    .Item("22").Total = .Item("22").Cap3
                End If
                ' The whole total is taxable and counted in PGR1.
                .Item("PGR1").Total += .Item("22").Total
                .Item("22").Exento = 0
                .Item("22").Gravado = .Item("22").Total - .Item("22").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_22_PREMIOxPRODUCTIVIDAD_() : " & ex.Message)
        End Try
    End Function

    '******************************************************************************************************************
    '   CONCEPTO: 23     OTRAS PERCEPCIONES F/                    ORDEN: 4     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                               ByVal mPERIODO As CLS_PERIODO, _
                                               ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Without a capture Total is left as it came in. With one, Cap1 is a per-day rate
                ' over DVIG plus DPEND, so both concepts must already hold their totals. For
                ' example, Cap1 100, DVIG 14 and DPEND 1 give 1500.
                If .Item("23").Capturado Then
                    If .Item("23").Cap1 <> 0 Then
                        .Item("23").Total = .Item("23").Cap1 * (.Item("DVIG").Total + .Item("DPEND").Total)
                    ElseIf .Item("23").Cap2 <> 0 Then
                        .Item("23").Total = .Item("23").Cap2
                    ElseIf .Item("23").Cap3 <> 0 Then
                        .Item("23").Total = .Item("23").Cap3
                    Else
                        ' Unlike the first-nonzero concepts, a capture with all three values zero
                        ' resets Total to 0 instead of keeping its incoming value.
                        .Item("23").Total = 0
                    End If
                End If
                .Item("PGR1").Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function

    '******************************************************************************************************************
    '   CONCEPTO: 24     LIDER DE SERVICIO                    ORDEN: 5     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The same first-nonzero rule as concept 22 applies, with no Capturado check and
                ' no change to Total when Cap1 to Cap3 are all zero.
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

    '******************************************************************************************************************
    '   CONCEPTO: 24A     LIDER DE CALIDAD                    ORDEN: 6     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The amount is taken from the first nonzero of Cap1, Cap2 and Cap3; all zeros
                ' keep the previous Total.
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

    '******************************************************************************************************************
    '   CONCEPTO: 27     AYUDA RENTA                    ORDEN: 10     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                      ByVal mPERIODO As CLS_PERIODO, _
                                      ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture becomes Total, and the whole amount is treated as
                ' taxable below.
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

    '******************************************************************************************************************
    '   CONCEPTO: 29     OTRAS PERCEPCIONES                    ORDEN: 12     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first-nonzero rule applies again; with all captures zero, whatever Total
                ' held on entry is what gets added to PGR1.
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

    '******************************************************************************************************************
    '   CONCEPTO: 30     AGUINALDO                    ORDEN: 13     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                                ByVal mPERIODO As CLS_PERIODO, _
                                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, _
                                                ByVal mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            ' A captured concept uses Cap1 as a number of daily salaries or, when Cap1 is zero,
            ' Cap2 as an amount, falling back to 0. An uncaptured one always uses Cap1 times
            ' SueldoDiario and ignores Cap2. For example, Cap1 15 and SueldoDiario 400 give 6000.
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
            ' The yearly exemption cap is 30 times UMA_Diario when the concept's Exento_UMA flag
            ' is set, otherwise 30 times SalarioMinimoDf. For example, UMA_Diario 100 gives a cap
            ' of 3000.
            Dim eEXCENTO_UMA_30 As Double = IIf(mCONCEPTOS.Item("30").Exento_UMA, gPARAMS02.UMA_Diario * 30, gPARAMS02.SalarioMinimoDf * 30)
            'EXENTO UMA 30
            If CStr(eEXCENTO_UMA_30) = CStr(mANUALES.Item("EX30").AcumuladoAnual) Then
                ' The year-to-date exempt amount in EX30 of the annual collection is compared with
                ' the cap through their string forms; when they match, nothing is left to exempt.
                eEXCENTO_UMA_30 = 0
            Else

                ' Otherwise the remaining exemption is the cap minus what was already exempted
                ' this year. For example, a cap of 3000 with 1200 accumulated leaves 1800.
                eEXCENTO_UMA_30 = eEXCENTO_UMA_30 - mANUALES.Item("EX30").AcumuladoAnual

            End If
            ' An accumulated amount above the cap would make the remainder negative, so it is
            ' clamped to 0.
            eEXCENTO_UMA_30 = IIf(eEXCENTO_UMA_30 <= 0, 0, eEXCENTO_UMA_30)


            ' Only the part above the remaining exemption is taxable. For example, a Total of 6000
            ' with 1800 remaining sets EX30 and Exento to 1800 and Gravado to 4200, and adds 4200
            ' to PGR2. This concept never adds to PGR1.
            If mCONCEPTOS.Item("30").Total > eEXCENTO_UMA_30 Then
                mCONCEPTOS.Item("EX30").Total = eEXCENTO_UMA_30
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = eEXCENTO_UMA_30
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            Else
                ' A Total within the remaining exemption is fully exempt: EX30 and Exento equal
                ' Total, Gravado is 0 and PGR2 grows by 0.
                mCONCEPTOS.Item("EX30").Total = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("EX30").Total)
                mCONCEPTOS.Item("30").Exento = mCONCEPTOS.Item("30").Total
                mCONCEPTOS.Item("30").Gravado = mCONCEPTOS.Item("30").Total - mCONCEPTOS.Item("30").Exento
            End If
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function

    '******************************************************************************************************************
    '   CONCEPTO: 31     PTU /PAGO                    ORDEN: 14     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                   ByVal mPERIODO As CLS_PERIODO, _
                                   ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The amount is the first nonzero of Cap1, Cap2 and Cap3, with no Capturado check.
                If .Item("31").Cap1 <> 0 Then
                    .Item("31").Total = .Item("31").Cap1
                ElseIf .Item("31").Cap2 <> 0 Then
                    .Item("31").Total = .Item("31").Cap2
                ElseIf .Item("31").Cap3 <> 0 Then
                    .Item("31").Total = .Item("31").Cap3
                End If

                'PRIMER INCISO APLICA EXENCION TRABAJADOR
                Dim eEXCENTO_UMA_31 As Double = IIf(.Item("31").Exento_UMA, gPARAMS02.UMA_Diario * 15, gPARAMS02.SalarioMinimoDf * 15)

                ' The exemption is 15 times UMA_Diario or SalarioMinimoDf, chosen by the
                ' Exento_UMA flag. Unlike concept 30, no year-to-date amount is subtracted. For
                ' example, UMA_Diario 100 gives 1500, so a Total of 4000 sets EX31 to 1500 and
                ' adds 2500 to PGR2 as Gravado.
                If .Item("31").Total > eEXCENTO_UMA_31 Then
                    mCONCEPTOS.Item("EX31").Total = eEXCENTO_UMA_31
                    mCONCEPTOS.Item("PGR2").Total += (mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("EX31").Total)
                    mCONCEPTOS.Item("31").Exento = eEXCENTO_UMA_31
                    mCONCEPTOS.Item("31").Gravado = mCONCEPTOS.Item("31").Total - mCONCEPTOS.Item("31").Exento
                Else
                    ' When Total does not exceed the exemption it is all exempt, and nothing is
                    ' added to PGR2.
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

    '******************************************************************************************************************
    '   CONCEPTO: 31A     COMPENSACION PTU                    ORDEN: 15     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The first nonzero capture wins, and the full amount goes to PGR1 as taxable.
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

    '******************************************************************************************************************
    '   CONCEPTO: 31B     GARANTIA PTU                    ORDEN: 16     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                        ByVal mPERIODO As CLS_PERIODO, _
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' The same first-nonzero selection applies; all-zero captures leave Total
                ' unchanged before it is accumulated.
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

    '******************************************************************************************************************
    '   CONCEPTO: 31C     COMPENSACION PTU                    ORDEN: 17     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_31C_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Cap1 is used, and only when captured; Cap2 and Cap3 are ignored, and an
                ' uncaptured concept keeps its incoming Total.
                If .Item("31C").Capturado Then
                    .Item("31C").Total = .Item("31C").Cap1
                End If

                ' The total is taxable in full and added to PGR1.
                .Item("PGR1").Total += .Item("31C").Total
                .Item("31C").Exento = 0
                .Item("31C").Gravado = .Item("31C").Total - .Item("31C").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31C_COMPENSACION_PTU_ : " & ex.Message)
        End Try
    End Function

    '******************************************************************************************************************
    '   CONCE6: 32B     GRATIF.RETIRO FIN ANIO                    ORDEN: 18     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                ' Only Total is set here, from Cap1 when captured. Exento, Gravado and the
                ' accumulators are not touched by this function.
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function

    '******************************************************************************************************************
    '   CONCEPTO: 40     PREMIO PUNTUALIDAD                    ORDEN: 31     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_40_PREMIO_PUNTUALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                             ByVal mPERIODO As CLS_PERIODO, _
                                             ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim eTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ePERIODO As CLS_PERIODO = mPERIODO
                ' Builds a DataTable.Select filter for gdtFALTAS that matches this worker's Clave,
                ' with single quotes doubled to keep the filter literal valid. It also requires
                ' fha194 to fall between the period's cut dates, written as dd/MM/yyyy text, and
                ' tipo to be F or S.
                Dim eBAJAS_LINQ As String = "" & _
                                                      "(cve146='" & Replace(eTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                                                      "(fha194>='" & Format(ePERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " & _
                                                      "fha194<='" & Format(ePERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                                      "(tipo='F' or tipo='S')"
                ' Only the number of matching rows is used; a single match is enough to cancel the
                ' premium when it is computed rather than captured.
                Dim eFALTAS_LINQ As Double = gdtFALTAS.Select(eBAJAS_LINQ).Length

                ' A captured premium ignores absences and takes the first nonzero of Cap1, Cap2
                ' and Cap3.
                If .Item("40").Capturado Then
                    If .Item("40").Cap1 <> 0 Then
                        .Item("40").Total = .Item("40").Cap1
                    ElseIf .Item("40").Cap2 <> 0 Then
                        .Item("40").Total = .Item("40").Cap2
                    ElseIf .Item("40").Cap3 <> 0 Then
                        .Item("40").Total = .Item("40").Cap3
                    End If
                Else
                    If eFALTAS_LINQ >= 1 Then
                        .Item("40").Total = 0
                    Else
                        Dim eSALARIO_BASE As Double = IIf(.Item("40").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' A TipoTrabajador starting with S uses the Sc and Sp parameters, any
                        ' other type uses Cc and Cp. The fixed amount has priority; otherwise the
                        ' rate multiplies the sum of concepts 01, 02P, 05 and 20. For example,
                        ' 3000 + 0 + 200 + 300 = 3500 at a rate of 0.1 gives 350. With both
                        ' parameters zero, Total keeps its incoming value.
                        If Mid(eTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            If gPARAMS02.PremioPuntualidadSc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadSc
                            ElseIf gPARAMS02.PremioPuntualidadSp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + _
                                                     .Item("05").Total + .Item("20").Total) * _
                                                    gPARAMS02.PremioPuntualidadSp
                            End If
                        Else
                            ' The same fixed-then-rate choice applies, using the Cc and Cp
                            ' parameters.
                            If gPARAMS02.PremioPuntualidadCc <> 0 Then
                                .Item("40").Total = gPARAMS02.PremioPuntualidadCc
                            ElseIf gPARAMS02.PremioPuntualidadCp <> 0 Then
                                .Item("40").Total = (.Item("01").Total + .Item("02P").Total + _
                                                     .Item("05").Total + .Item("20").Total) * _
                                                    gPARAMS02.PremioPuntualidadCp
                            End If
                        End If
                        ' A fixed amount of the worker's type is prorated by days paid. For
                        ' example, a fixed 300 over a 15-day period with DVIG 12, DVAC 2 and DPXP
                        ' 0 gives 300 / 15 * 14 = 280. A rate already follows the days' pay.
                        If (Mid(eTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And gPARAMS02.PremioPuntualidadSc <> 0) Or (Mid(eTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" And gPARAMS02.PremioPuntualidadCc <> 0) Then
                            ' DVIG, DVAC and DPXP must already hold their totals for this period,
                            ' together with the period's Dias.
                            .Item("40").Total = (.Item("40").Total / ePERIODO.Dias) * (.Item("DVIG").Total + _
                                                                                       .Item("DVAC").Total + _
                                                                                       .Item("DPXP").Total)
                        End If
                    End If
                End If
                ' Unlike most concepts in this class, this premium is added to PERC as well as
                ' PGR1.
                .Item("PGR1").Total += .Item("40").Total
                .Item("PERC").Total += .Item("40").Total
                ' The premium is fully taxable, whichever path produced it.
                .Item("40").Exento = 0
                .Item("40").Gravado = .Item("40").Total - .Item("40").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PREMIO_PUNTUALIDAD_() : " & ex.Message)
        End Try
    End Function

    '******************************************************************************************************************
    '   CONCEPTO: 41     PREMIO ASISTENCIA                    ORDEN: 32     IMPRIMIR: S     PARA: NO.AUTO.CAP. CASES: 1
    Public Function p_41_PREMIO_ASISTENCIA_(ByVal mTRABAJADOR As CLS_TRABAJADORc, _
                                            ByVal mPERIODO As CLS_PERIODO, _
                                            ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                Dim eTRABAJADOR As CLS_TRABAJADORc = mTRABAJADOR
                Dim ePERIODO As CLS_PERIODO = mPERIODO
                ' The filter is the same one used for the punctuality premium: this worker's
                ' absence rows of tipo F or S within the period's cut dates.
                Dim eBAJAS_LINQ As String = "" & _
                                            "(cve146='" & Replace(eTRABAJADOR.Clave.Trim, "'", "''") & "') and " & _
                                            "(fha194>='" & Format(ePERIODO.FechaCorteInicial, "dd/MM/yyyy") & "' and " & _
                                            "fha194<='" & Format(ePERIODO.FechaCorteFinal, "dd/MM/yyyy") & "') and " & _
                                            "(tipo='F' or tipo='S')"
                ' Any matching row zeroes the computed premium; only the count of rows matters.
                Dim eFALTAS_LINQ As Double = gdtFALTAS.Select(eBAJAS_LINQ).Length
                ' A captured value overrides the absence check and takes the first nonzero of
                ' Cap1, Cap2 and Cap3.
                If .Item("41").Capturado Then
                    If .Item("41").Cap1 <> 0 Then
                        .Item("41").Total = .Item("41").Cap1
                    ElseIf .Item("41").Cap2 <> 0 Then
                        .Item("41").Total = .Item("41").Cap2
                    ElseIf .Item("41").Cap3 <> 0 Then
                        .Item("41").Total = .Item("41").Cap3
                    End If
                Else
                    If eFALTAS_LINQ >= 1 Then
                        .Item("41").Total = 0
                    Else
                        Dim eSALARIO_BASE As Double = IIf(.Item("41").AplicaUma = "SI", gPARAMS02.UMA_Diario, gPARAMS02.SalarioMinimoDf)
                        ' The type rule mirrors the punctuality premium, using the
                        ' PremioAsistencia parameters. A fixed Sc or Cc amount wins over a rate
                        ' applied to the sum of concepts 01, 02P, 05 and 20, and Total is left
                        ' unchanged when both parameters are zero.
                        If Mid(eTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                            If gPARAMS02.PremioAsistenciaSc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaSc
                            ElseIf gPARAMS02.PremioAsistenciaSp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + _
                                                                     .Item("05").Total + .Item("20").Total) * _
                                                                    gPARAMS02.PremioAsistenciaSp
                            End If
                        Else
                            ' Non-S workers use Cc as the fixed amount, or else Cp as the rate.
                            If gPARAMS02.PremioAsistenciaCc <> 0 Then
                                .Item("41").Total = gPARAMS02.PremioAsistenciaCc
                            ElseIf gPARAMS02.PremioAsistenciaCp <> 0 Then
                                .Item("41").Total = (.Item("01").Total + .Item("02P").Total + _
                                                                     .Item("05").Total + .Item("20").Total) * _
                                                                    gPARAMS02.PremioAsistenciaCp
                            End If
                        End If
                        ' Only a fixed amount is prorated. For example, 500 over a 14-day period
                        ' with DVIG 10, DVAC 0 and DPXP 2 gives 500 / 14 * 12, about 428.57. A
                        ' rate result already follows the pay of those days.
                        If (Mid(eTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" And gPARAMS02.PremioAsistenciaSc <> 0) Or (Mid(eTRABAJADOR.TipoTrabajador.Trim, 1, 1) <> "S" And gPARAMS02.PremioAsistenciaCc <> 0) Then
                            .Item("41").Total = (.Item("41").Total / ePERIODO.Dias) * (.Item("DVIG").Total + _
                                                                                       .Item("DVAC").Total + _
                                                                                       .Item("DPXP").Total)
                        End If
                    End If
                End If
                ' The total feeds both PGR1 and PERC, and no exempt part is allowed.
                .Item("PGR1").Total += .Item("41").Total
                .Item("PERC").Total += .Item("41").Total
                .Item("41").Exento = 0
                .Item("41").Gravado = .Item("41").Total - .Item("41").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PREMIO_ASISTENCIA_() : " & ex.Message)
        End Try
    End Function
End Class
