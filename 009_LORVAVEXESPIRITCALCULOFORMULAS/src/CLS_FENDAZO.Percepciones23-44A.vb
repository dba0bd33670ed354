' Computes a set of payroll concepts for one worker and period. Each method fills Total, Exento
' and Gravado on entries of the concept collection, looked up by code, and usually prefers the
' captured values Cap1, Cap2 and Cap3 over a calculation. Taxable amounts are rolled into the
' running entries PGR1, PGR2, PGR3 and EXEN with +=, so a method that runs twice in one
' calculation counts its amount twice. Some methods read the totals of DIASF, RETA, DVIG, DVAC and
' 02, and gdtDATOsEXTRAS and gPARAMS02, so those must already hold this worker's values. Any
' exception is shown in a message box and not rethrown, so values written before the failure stay
' as they are.
Partial Public Class CLS_FENDAZO
    Implements I_FORMULARIO

    ''' <summary>
    ''' Zeroes Total first, so an uncaptured 23 always ends at 0 and never keeps an earlier value. A
    ''' captured 23 takes Cap1 only. The whole amount is then added to PGR1 and treated as taxable;
    ''' for example, Cap1 850 gives PGR1 +850, Exento 0 and Gravado 850.
    ''' </summary>
    Public Function p_23_OTRAS_PERCEPCIONES_F_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        ' p_23_OTRAS_PERCEPCIONES_F_()
        Try
            With mCONCEPTOS
                Dim mPGR1 As Integer = IIf(Mid(mPERIODO.Categoria, 1, 1) = "S", 7, 15)
                '--- F
                .Item("23").Total = 0
                If (.Item("23").Capturado) Then
                    .Item("23").Total = .Item("23").Cap1
                End If

                ' PGR1 is the running total shared by concepts 23, 24, 24A, 27, 29, 31A, 31B and
                ' 34. Each of them adds its full Total here.
                Dim mPGR1_NOM As CLS_CONCEPTO = .Item("PGR1")
                mPGR1_NOM.Total += .Item("23").Total
                .Item("23").Exento = 0
                .Item("23").Gravado = .Item("23").Total - .Item("23").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_23_OTRAS_PERCEPCIONES_F_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Takes the first non-zero of Cap1, Cap2 and Cap3, in that order, without checking Capturado.
    ''' For example, Cap1 0, Cap2 400 and Cap3 900 give 400. When all three are zero, Total keeps
    ''' whatever value it already had, and that value is still added to PGR1.
    ''' </summary>
    Public Function p_24_LIDER_DE_SERVICIO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_24_LIDER_DE_SERVICIO_()
        Try
            With mCONCEPTOS
                If .Item("24").Cap1 <> 0 Then
                    .Item("24").Total = .Item("24").Cap1
                ElseIf .Item("24").Cap2 <> 0 Then
                    .Item("24").Total = .Item("24").Cap2
                ElseIf .Item("24").Cap3 <> 0 Then
                    .Item("24").Total = .Item("24").Cap3
                End If


                ' The full amount goes into PGR1 and is fully taxable, because Exento is fixed at
                ' 0.
                Dim mPGR1_NOM As CLS_CONCEPTO = .Item("PGR1")
                mPGR1_NOM.Total += .Item("24").Total
                .Item("24").Exento = 0
                .Item("24").Gravado = .Item("24").Total - .Item("24").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24_LIDER_DE_SERVICIO_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same rule as concept 24: the first non-zero captured value wins, and otherwise the prior
    ''' Total is kept and added to PGR1 as fully taxable.
    ''' </summary>
    Public Function p_24A_LIDER_DE_CALIDAD_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'P_24A_LIDER_DE_CALIDAD_()
        Try
            With mCONCEPTOS
                If .Item("24A").Cap1 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap1
                ElseIf .Item("24A").Cap2 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap2
                ElseIf .Item("24A").Cap3 <> 0 Then
                    .Item("24A").Total = .Item("24A").Cap3
                End If


                Dim mPGR1_NOM As CLS_CONCEPTO = .Item("PGR1")
                mPGR1_NOM.Total += .Item("24A").Total
                .Item("24A").Exento = 0
                .Item("24A").Gravado = .Item("24A").Total - .Item("24A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_24A_LIDER_DE_CALIDAD_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero rule as 24, applied to concept 27, with the result added in full to PGR1
    ''' as taxable.
    ''' </summary>
    Public Function p_27_AYUDA_RENTA_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_27_AYUDA_RENTA_()
        Try
            With mCONCEPTOS
                If .Item("27").Cap1 <> 0 Then
                    .Item("27").Total = .Item("27").Cap1
                ElseIf .Item("27").Cap2 <> 0 Then
                    .Item("27").Total = .Item("27").Cap2
                ElseIf .Item("27").Cap3 <> 0 Then
                    .Item("27").Total = .Item("27").Cap3
                End If

                Dim mPGR1_NOM As CLS_CONCEPTO = .Item("PGR1")
                mPGR1_NOM.Total += .Item("27").Total
                .Item("27").Exento = 0
                .Item("27").Gravado = .Item("27").Total - .Item("27").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_27_AYUDA_RENTA_() : " & ex.Message)
        End Try

    End Function
    ''' <summary>
    ''' Same first-non-zero rule as 24, applied to concept 29, with the result added in full to PGR1
    ''' as taxable.
    ''' </summary>
    Public Function p_29_OTRAS_PERCEPCIONES_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_29_OTRAS_PERCEPCIONES_()
        Try
            With mCONCEPTOS
                If .Item("29").Cap1 <> 0 Then
                    .Item("29").Total = .Item("29").Cap1
                ElseIf .Item("29").Cap2 <> 0 Then
                    .Item("29").Total = .Item("29").Cap2
                ElseIf .Item("29").Cap3 <> 0 Then
                    .Item("29").Total = .Item("29").Cap3
                End If

                Dim mPGR1_NOM As CLS_CONCEPTO = .Item("PGR1")
                mPGR1_NOM.Total += .Item("29").Total
                .Item("29").Exento = 0
                .Item("29").Gravado = .Item("29").Total - .Item("29").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_29_OTRAS_PERCEPCIONES_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Computes concept 30 as a number of days times SueldoDiario, or as a captured amount. It then
    ''' splits that amount into an exempt part, capped by a yearly allowance, and a taxable part.
    ''' The exempt part is written to EX30 and the taxable excess is added to PGR2.
    ''' </summary>
    Public Overridable Function p_30_AGUINALDO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                                 ByVal mPERIODO As CLS_PERIODO,
                                                 ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS, mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                '---
                If .Item("30").Capturado Then
                    ' When captured, Cap1 is read as a count of days to multiply by SueldoDiario,
                    ' while Cap2 is read as a ready amount. If both are zero, Total is 0. For
                    ' example, Cap1 15 with SueldoDiario 300 gives 4500.
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2
                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    ' When not captured, Cap1 is still read as days. If Cap1 is zero, Total is 0.
                    .Item("30").Total = .Item("30").Cap1 * mTRABAJADOR.SueldoDiario
                End If
                '--
                Dim mEXENTO As Double
                ' The allowance is 30 times the GetSalarioMinimo_ result, minus what EX30 has
                ' already accumulated this year in mANUALES, floored at 0. For example, 200 × 30 =
                ' 6000, minus an accumulated 1000, leaves 5000.
                mEXENTO = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mEXENTO = mEXENTO - mANUALES("EX30").AcumuladoAnual
                mEXENTO = IIf(mEXENTO < 0, 0, mEXENTO)
                '--
                If .Item("30").Total > mEXENTO Then
                    .Item("EX30").Total = mEXENTO
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTO
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("p_30_AGUINALDO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Without a capture, concept 30 is prorated from the later of 1 January of the FechaBaja year
    ''' and FechaIngreso, up to FechaBaja. Absence days are subtracted. The exempt and taxable split
    ''' then follows the same allowance rule as p_30_AGUINALDO_. Unlike there, a captured Cap1 is
    ''' taken as an amount, not as days.
    ''' </summary>
    Public Function p_30_AguinaldoProporcion(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                              mPERIODO As CLS_PERIODO,
                                              ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                              mANUALES As CLS_COLLECTION_CONCEPTOS)
        Try
            With mCONCEPTOS
                If .Item("30").Capturado Then
                    If .Item("30").Cap1 <> 0 Then
                        .Item("30").Total = .Item("30").Cap1
                    ElseIf .Item("30").Cap2 <> 0 Then
                        .Item("30").Total = .Item("30").Cap2

                    Else
                        .Item("30").Total = 0
                    End If
                Else
                    'INICIO DEL CALCULO
                    Dim mFECHA_INICIO As Date = New Date(mTRABAJADOR.FechaBaja.Year, 1, 1)
                    Dim mFechaIngreso As Date = mTRABAJADOR.FechaIngreso
                    If mFechaIngreso >= mFECHA_INICIO Then
                        mFECHA_INICIO = mFechaIngreso
                    End If

                    Dim mDiasFaltados As Integer
                    '---
                    Dim mTABLA As DataTable = mTRABAJADOR.GetAusentismos
                    Dim mSQL As String

                    Dim n As Integer
                    If Not mTABLA Is Nothing Then
                        ' DataTable.Select reads dates inside # in month/day/year form, which is
                        ' why MM/dd/yyyy is used here regardless of the machine's culture.
                        mSQL = "(fecha_ausentismo>=#" & Format(mFECHA_INICIO, "MM/dd/yyyy") & "#) AND " &
                                "(fecha_ausentismo<=#" & Format(mTRABAJADOR.FechaBaja, "MM/dd/yyyy") & "#) AND " &
                                "(tipo_ausentismo IN ('F','P','X','S'))"
                        n = mTABLA.Select(mSQL).Length
                    End If
                    mDiasFaltados = n

                    '--
                    Dim mDIAS As Integer
                    ' DateDiff does not count the start day, so 1 is added back. For example, 1
                    ' January to 31 March in a non-leap year gives 89. With 4 absences that
                    ' becomes 85, and adding 1 gives 86. If FechaBaja is before the start, the
                    ' days are forced to 0 rather than left negative.
                    mDIAS = DateDiff(DateInterval.Day, mFECHA_INICIO, mTRABAJADOR.FechaBaja)
                    mDIAS = mDIAS - mDiasFaltados
                    If CDate(mTRABAJADOR.FechaBaja) >= mFECHA_INICIO Then
                        mDIAS = mDIAS + 1
                    Else
                        mDIAS = 0
                    End If
                    '----
                    Dim mPrestacionAguinaldoDiaria As Double
                    Dim mPrestacionAguinaldo As Double
                    Dim mDiasAguinaldo As Integer
                    mDiasAguinaldo = mDIAS
                    ' PrestacionAguinaldo is spread over 365 days. For example, 15 / 365 × 86 days
                    ' = 3.534 days of pay, which is stored in Cap1. With SueldoDiario 300 this
                    ' gives a Total of 1060.27.
                    mPrestacionAguinaldoDiaria = mTRABAJADOR.PrestacionAguinaldo / 365
                    mPrestacionAguinaldo = mPrestacionAguinaldoDiaria * mDiasAguinaldo * mTRABAJADOR.SueldoDiario
                    ' Cap1 is overwritten with the prorated day count, not with the amount, so
                    ' after this runs it holds days while Total holds money.
                    .Item("30").Cap1 = mPrestacionAguinaldoDiaria * mDiasAguinaldo
                    .Item("30").Total = mPrestacionAguinaldo
                End If
                '-----------------------------------------------------------------------------
                '<<INICIO: EXENTO para efectos de UIF(1 SMG) LFT Articulo 87.>>
                '-----------------------------------------------------------------------------
                Dim mEXENTO_SMG As Double
                ' Same allowance as in p_30_AGUINALDO_: 30 times the GetSalarioMinimo_ result,
                ' minus the year's accumulated EX30, never below 0. The amount above it goes to
                ' PGR2.
                mEXENTO_SMG = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 30
                mEXENTO_SMG = mEXENTO_SMG - mANUALES("EX30").AcumuladoAnual
                mEXENTO_SMG = IIf(mEXENTO_SMG < 0, 0, mEXENTO_SMG)
                '--
                If .Item("30").Total > mEXENTO_SMG Then
                    .Item("EX30").Total = mEXENTO_SMG
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = mEXENTO_SMG
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                Else
                    .Item("EX30").Total = .Item("30").Total
                    .Item("PGR2").Total += .Item("30").Total - .Item("EX30").Total
                    .Item("30").Exento = .Item("30").Total
                    .Item("30").Gravado = .Item("30").Total - .Item("30").Exento
                End If
            End With
        Catch ex As Exception
            MessageBox.Show("CLS_GARDAZO_fin.p_30_AguinaldoProporcion : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 31 takes the first non-zero of Cap1, Cap2 and Cap3, or 0 if all three are zero.
    ''' An uncaptured 31 keeps its existing Total. The nested With blocks only change what a leading
    ''' dot refers to; inside them a dot refers to mCONCEPTOS.
    ''' </summary>
    Public Function p_31_PTU_PAGO_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_31_PTU_PAGO_()
        Try
            With mTRABAJADOR
                With mPERIODO
                    With mCONCEPTOS
                        '---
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

                        ' The exemption here is 15 times the GetSalarioMinimo_ result and, unlike
                        ' concept 30, is not reduced by any yearly accumulation. For example, 200
                        ' × 15 = 3000, so a Total of 5000 gives EX31 3000, PGR3 +2000 and Gravado
                        ' 2000.
                        Dim mEXENTO As Double = GetSalarioMinimo_(mTRABAJADOR, mPERIODO) * 15
                        If .Item("31").Total > mEXENTO Then
                            .Item("EX31").Total = mEXENTO
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = mEXENTO
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        Else
                            .Item("EX31").Total = .Item("31").Total
                            .Item("PGR3").Total += .Item("31").Total - .Item("EX31").Total
                            .Item("31").Exento = .Item("31").Total
                            .Item("31").Gravado = .Item("31").Total - .Item("31").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_31_PTU_PAGO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero rule as 24, applied to 31A, with no Capturado check. If all three
    ''' captures are zero, the prior Total is kept. The amount is added to PGR1 and is fully
    ''' taxable.
    ''' </summary>
    Public Function p_31A_COMPENSACION_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                        ByVal mPERIODO As CLS_PERIODO,
                                        ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_31A_COMPENSACION_PTU_()
        Try
            With mCONCEPTOS
                '--- F
                If .Item("31A").Cap1 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap1
                ElseIf .Item("31A").Cap2 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap2
                ElseIf .Item("31A").Cap3 <> 0 Then
                    .Item("31A").Total = .Item("31A").Cap3
                End If

                Dim mPGR1_NOM As CLS_CONCEPTO = .Item("PGR1")
                mPGR1_NOM.Total += .Item("31A").Total
                .Item("31A").Exento = 0
                .Item("31A").Gravado = .Item("31A").Total - .Item("31A").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31A_COMPENSACION_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same first-non-zero rule as 24, applied to 31B, with the amount added to PGR1 as fully
    ''' taxable. If all three captures are zero, the prior Total is kept.
    ''' </summary>
    Public Function p_31B_GARANTIA_PTU_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_31B_GARANTIA_PTU_()
        Try
            With mCONCEPTOS
                '--- F
                If .Item("31B").Cap1 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap1
                ElseIf .Item("31B").Cap2 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap2
                ElseIf .Item("31B").Cap3 <> 0 Then
                    .Item("31B").Total = .Item("31B").Cap3
                End If


                Dim mPGR1_NOM As CLS_CONCEPTO = .Item("PGR1")
                mPGR1_NOM.Total += .Item("31B").Total
                .Item("31B").Exento = 0
                .Item("31B").Gravado = .Item("31B").Total - .Item("31B").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_31B_GARANTIA_PTU_() : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Only copies Cap1 into Total when captured. It does not set Exento or Gravado and adds to no
    ''' running total, so those fields keep whatever values they already had.
    ''' </summary>
    Public Function p_32B_GRATIF_RETIRO_FIN_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_32B_GRATIF_RETIRO_FIN_()
        Try
            With mCONCEPTOS
                '---
                If .Item("32B").Capturado Then
                    .Item("32B").Total = .Item("32B").Cap1
                End If
                '----
            End With
        Catch ex As Exception
            MessageBox.Show("p_32B_GRATIF_RETIRO_FIN_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 34 takes Cap1; otherwise Total keeps its existing value. Either way the amount is
    ''' added to PGR1 and is fully taxable.
    ''' </summary>
    Public Function p_34_BONO_ANUAL_(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                ByVal mPERIODO As CLS_PERIODO,
                                ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS)
        'p_34_BONO_ANUAL_()
        Try
            With mCONCEPTOS
                If .Item("34").Capturado Then
                    .Item("34").Total = .Item("34").Cap1
                End If

                Dim mPGR1_NOM As CLS_CONCEPTO = .Item("PGR1")
                mPGR1_NOM.Total += .Item("34").Total
                .Item("34").Exento = 0
                .Item("34").Gravado = .Item("34").Total - .Item("34").Exento
            End With
        Catch ex As Exception
            MessageBox.Show("p_34_BONO_ANUAL_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A capture takes priority, using the first non-zero of Cap1, Cap2 and Cap3, or 0. Without a
    ''' capture, the amount comes from the p_puntualidad column of the worker's row in
    ''' gdtDATOsEXTRAS and is dropped to 0 when DIASF or RETA is positive. The result is fully
    ''' taxable and, unlike concepts 23 to 34, is not added to PGR1.
    ''' </summary>
    Public Function p_40_PremioPuntualidad(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS.Item("40")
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
                        Dim mROW() As DataRow
                        ' The worker key is trimmed and any single quote is doubled so that it
                        ' stays one literal inside the Select filter. Only the first matching row
                        ' is used.
                        mROW = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim mCAP_T_puntualidad As Double
                        If mROW.Length > 0 Then
                            ' A missing row or a DBNull cell leaves the amount at 0.
                            mCAP_T_puntualidad = IIf(IsDBNull(mROW(0)("p_puntualidad")) = False, mROW(0)("p_puntualidad"), 0)
                        End If
                        ' Any value above zero in DIASF or RETA cancels the amount, so those
                        ' concepts must be computed before this one in each calculation.
                        If mCONCEPTOS.Item("DIASF").Total > 0 Or mCONCEPTOS.Item("RETA").Total > 0 Then
                            mCAP_T_puntualidad = 0
                        End If
                        .Total = mCAP_T_puntualidad
                    End If


                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
                '----
            End With
        Catch ex As Exception
            MessageBox.Show("p_40_PremioPuntualidad : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Works like p_40_PremioPuntualidad but reads the p_asistencia column, and only DIASF above
    ''' zero cancels it. RETA has no effect here.
    ''' </summary>
    Public Function p_41_PremioAsistencia(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        Try
            With mTRABAJADOR
                With mCONCEPTOS.Item("41")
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
                        Dim mROW() As DataRow
                        mROW = gdtDATOsEXTRAS.Select("CLAVE_TRABAJADOR = '" & mTRABAJADOR.Clave.Trim.Replace("'", "''") & "'")
                        Dim mCAP_T_asistencia As Double
                        If mROW.Length > 0 Then
                            mCAP_T_asistencia = IIf(IsDBNull(mROW(0)("p_asistencia")) = False, mROW(0)("p_asistencia"), 0)
                        End If
                        If mCONCEPTOS.Item("DIASF").Total > 0 Then
                            mCAP_T_asistencia = 0
                        End If
                        .Total = mCAP_T_asistencia
                    End If

                    .Exento = 0
                    .Gravado = .Total - .Exento
                End With
                '----
            End With
        Catch ex As Exception
            MessageBox.Show("p_41_PremioAsistencia : " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' A captured 42 takes Cap1 or 0, ignores Cap2 and Cap3, and leaves the exempt and taxable
    ''' fields and EXEN untouched. Otherwise it computes a contribution for the days paid at the
    ''' worker-type percentage, capped per period. The whole result is treated as exempt and added
    ''' to EXEN.
    ''' </summary>
    Public Function p_42_FondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'p_42_FondoAhorro()
        Try
            With mPERIODO
                With mTRABAJADOR
                    With mCONCEPTOS
                        If mCONCEPTOS.Item("42").Capturado Then
                            If mCONCEPTOS.Item("42").Cap1 <> 0 Then
                                mCONCEPTOS.Item("42").Total = mCONCEPTOS.Item("42").Cap1
                            Else
                                mCONCEPTOS.Item("42").Total = 0
                            End If
                        Else
                            '----------------------------------
                            Dim mTOPE As Double
                            ' The cap is the GetSalarioMinimo_ result × 30.4166 × 10 × 0.13, then
                            ' halved. For example, 200 gives 7908.316 / 2 = 3954.158.
                            mTOPE = CDbl(GetSalarioMinimo_(mTRABAJADOR, mPERIODO)) * 30.4166 * 10 * 0.13
                            mTOPE = mTOPE / 2
                            '--- <<F>> :
                            Dim mDIAS_PERIODO As Integer = mPERIODO.Dias
                            Dim mDIAS_PAGO As Integer
                            ' The days paid are the sum of the DVIG, DVAC and 02 totals, so those
                            ' concepts must be computed first. Dias, the length of the period, is
                            ' only used to test the cap and to prorate it.
                            mDIAS_PAGO = .Item("DVIG").Total + .Item("DVAC").Total + .Item("02").Total

                            Dim mPORCENTAJE As Double
                            ' The first character of TipoTrabajador selects the percentage: "S"
                            ' uses FondoAhorroSp, and any other value uses FondoAhorroCp.
                            If Mid(mTRABAJADOR.TipoTrabajador.Trim, 1, 1) = "S" Then
                                mPORCENTAJE = gPARAMS02.FondoAhorroSp
                            Else
                                mPORCENTAJE = gPARAMS02.FondoAhorroCp
                            End If
                            Dim mCALCULO_DIAS As Double
                            ' The cap is tested against a full period. For example, SueldoDiario
                            ' 500 × 15 days × 0.13 = 975, which is within 3954.158, so the days
                            ' paid are used: 500 × 0.13 × 14 = 910.
                            mCALCULO_DIAS = mTRABAJADOR.SueldoDiario * mDIAS_PERIODO * mPORCENTAJE
                            If mCALCULO_DIAS <= mTOPE Then
                                mCALCULO_DIAS = mTRABAJADOR.SueldoDiario * mPORCENTAJE * mDIAS_PAGO
                            Else
                                ' Above the cap, the cap is prorated by the days paid. For
                                ' example, with SueldoDiario 3000, the full period gives 5850,
                                ' which exceeds 3954.158, so the result is 3954.158 / 15 × 14 =
                                ' 3690.55.
                                mCALCULO_DIAS = (mTOPE / mDIAS_PERIODO) * mDIAS_PAGO
                            End If
                            .Item("42").Total = mCALCULO_DIAS
                            '----------------------------------
                            .Item("EX42").Total = mCALCULO_DIAS
                            .Item("EXEN").Total += .Item("EX42").Total
                            .Item("42").Exento = mCALCULO_DIAS
                            .Item("42").Gravado = .Item("42").Total - .Item("42").Exento
                        End If
                    End With
                End With
            End With
        Catch ex As Exception
            MessageBox.Show("p_42_FONDO_AHORRO_ : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' A captured 42A takes the first non-zero of Cap1, Cap2 and Cap3, or 0. An uncaptured 42A
    ''' keeps its Total.
    ''' </summary>
    Public Function p_42A_InteresesFondoAhorro(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'p_42A_InteresesFondoAhorro()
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
                ' Exento and Gravado are both forced to 0 whatever the Total is, so this amount
                ' counts toward neither the exempt nor the taxable part.
                .Exento = 0
                .Gravado = 0
            End With
        Catch ex As Exception
            MessageBox.Show("p_42A_InteresesFondoAhorro : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture rule as 42A, applied to 44. Exento and Gravado are both set to 0, so the amount
    ''' adds to neither split.
    ''' </summary>
    Public Function p_44_DevolucionFondoAhorroTrabajador(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'p_44_DevolucionFondoAhorroTrabajador()
        Try
            With mCONCEPTOS.Item("44")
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
            MessageBox.Show("p_44_DevolucionFondoAhorroTrabajador : " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same capture rule as 42A, applied to 44A. Unlike 42A and 44, it leaves Exento and Gravado at
    ''' whatever values they already had.
    ''' </summary>
    Public Function p_44A_DevolucionFondoAhorroEmpresa(ByVal mTRABAJADOR As CLS_TRABAJADORc,
                                          ByVal mPERIODO As CLS_PERIODO,
                                          ByVal mCONCEPTOS As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mANUALES As CLS_COLLECTION_CONCEPTOS,
                                          ByVal mSALDOS As CLS_SALDOS_COLLECTION,
                                          ByVal mTIEMPoEXTRA As CLS_TIEMPoEXTRA_COLLECTION)
        'p_44A_DevolucionFondoAhorroEmpresa()
        Try
            With mCONCEPTOS.Item("44A")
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
            MessageBox.Show("p_44A_DevolucionFondoAhorroEmpresa : " & ex.Message)
        End Try
    End Function
End Class
